Namespace HelpersObnorelPublic

    ''' <summary>jQuery UI dialogs of the page.</summary>
    Public Class jQueryUI

        ''' <summary>Makes the element a closed dialog in the form; width 0 sizes it to its content.</summary>
        Public Shared Sub RegisterDialogControl(ByVal controlClientID As String, ByVal formClientID As String, ByVal title As String, ByVal width As Integer, ByVal buttonsScript As String)
            Scripts.RegStartupScript(String.Format("$(function(){{$('#{0}').dialog({{autoOpen:false,modal:true,title:{1},width:{2}{3}}}).parent().appendTo($('#{4}'));}});",
                controlClientID, New Web.Script.Serialization.JavaScriptSerializer().Serialize(title), If(width > 0, width.ToString, "'auto'"),
                If(buttonsScript > "", ",buttons:" & buttonsScript, ""), formClientID), "dlg_" & controlClientID)
        End Sub

        ''' <summary>
        ''' Asks the message in a dialog before the control posts back; OK posts back, Cancel stays.
        ''' With htmlMessage the message is HTML. The title, the dialog's width and modal are the
        ''' remaining settings.
        ''' </summary>
        Public Shared Sub RegisterDialogConfirm(ByVal control As Web.UI.Control, ByVal message As String, ByVal okText As String, ByVal cancelText As String,
                                                ByVal htmlMessage As Boolean, ByVal title As String, ByVal width As String, ByVal modal As Boolean)
            Dim js As New Web.Script.Serialization.JavaScriptSerializer
            Scripts.RegStartupScript(String.Format(
                "$(function(){{$('#{0}').click(function(e){{var b=this;if(b._ok){{b._ok=false;return true;}}e.preventDefault();" &
                "var d=$('<div></div>').appendTo('body')[{1}]({2}).dialog({{modal:{3},title:{4}{5},buttons:[{{text:{6},click:function(){{d.dialog('close');b._ok=true;b.click();}}}},{{text:{7},click:function(){{d.dialog('close');}}}}]}});}});}});",
                control.ClientID, If(htmlMessage, "'html'", "'text'"), js.Serialize(message), modal.ToString.ToLower, js.Serialize(title),
                If(width > "", ",width:" & js.Serialize(width), ""), js.Serialize(If(okText > "", okText, "OK")), js.Serialize(If(cancelText > "", cancelText, "Cancel"))), "confirm_" & control.ClientID)
        End Sub

    End Class

End Namespace
