Namespace HelpersObnorelPublic.Notification

    ''' <summary>The kinds of the events of a scheme that a message is sent on.</summary>
    Public Enum enuEventType
        NONE = 0
        FETCH = 1
    End Enum

    ''' <summary>A message dialog on the page (jQuery UI), shown when the page has loaded.</summary>
    Public Class DialogBox

        Public Enum enuDialogBoxTimers
            Unlimited = 0
            sec3 = 3
            sec5 = 5
            sec10 = 10
        End Enum

        ''' <summary>Registers the page's function akDialogShow(html, autoClose, seconds).</summary>
        Public Shared Sub InitDialogBox()
            RegisterJQueryUI()
            Scripts.RegisterClientScriptBlock("function akDialogShow(html, autoClose, seconds){" &
                "var d=$('<div></div>').appendTo('body').html(html).dialog({modal:true,buttons:{OK:function(){$(this).dialog('close');}}});" &
                "if(autoClose&&seconds>0)setTimeout(function(){d.dialog('close');},seconds*1000);}", "akDialogShow")
        End Sub

        ''' <summary>The jQuery UI script and style that the dialogs use, also on a page that loads only jQuery.</summary>
        Friend Shared Sub RegisterJQueryUI()
            Scripts.RegisterFileHeader(Scripts.CurrentPage, "~/js/jquery-ui.js", "jquery-ui")
            Styles.RegisterStyleFile(Scripts.CurrentPage, "~/js/jquery-ui.css", "jquery-ui-css")
        End Sub

        ''' <summary>Shows the message (HTML) when the page has loaded; with autoClose it closes after the seconds.</summary>
        Public Shared Sub ShowDialogBox(ByVal message As String, ByVal autoClose As Boolean, ByVal seconds As Integer)
            InitDialogBox()
            Scripts.RegStartupScript(String.Format("$(function(){{akDialogShow({0}, {1}, {2});}});",
                New Web.Script.Serialization.JavaScriptSerializer().Serialize(message), autoClose.ToString.ToLower, seconds), "")
        End Sub

    End Class

    ''' <summary>A loading box on the page.</summary>
    Public Class LoadingBox

        ''' <summary>Registers the page's function akLoadingShow(text, seconds).</summary>
        Public Shared Sub InitLoadingBox()
            DialogBox.RegisterJQueryUI()
            Scripts.RegisterClientScriptBlock("function akLoadingShow(text, seconds){" &
                "var d=$('<div></div>').appendTo('body').text(text).dialog({modal:true});" &
                "if(seconds>0)setTimeout(function(){d.dialog('close');},seconds*1000);}", "akLoadingShow")
        End Sub

    End Class

End Namespace
