Namespace HelpersObnorelPublic

    ''' <summary>jQuery UI dialogs of the page.</summary>
    Public Class jQueryUI

        ''' <summary>Makes the element a closed dialog in the form; width 0 sizes it to its content.</summary>
        Public Shared Sub RegisterDialogControl(ByVal controlClientID As String, ByVal formClientID As String, ByVal title As String, ByVal width As Integer, ByVal buttonsScript As String)
            Scripts.RegStartupScript(String.Format("$(function(){{$('#{0}').dialog({{autoOpen:false,modal:true,title:{1},width:{2}{3}}}).parent().appendTo($('#{4}'));}});",
                controlClientID, New Web.Script.Serialization.JavaScriptSerializer().Serialize(title), If(width > 0, width.ToString, "'auto'"),
                If(buttonsScript > "", ",buttons:" & buttonsScript, ""), formClientID), "dlg_" & controlClientID)
        End Sub

    End Class

End Namespace
