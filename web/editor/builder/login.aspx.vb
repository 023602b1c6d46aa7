Imports HelpersObnorelPublic

''' <summary>Signs an agent in: puts SessionVars with the agent into Session("SessionVariables").</summary>
Public Class editor_builder_login
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The text boxes, the button and the label are filled from the page markup by ID;
    ''' btn_Login_Click reads the first two and writes its message to the label.
    ''' </summary>
    Protected WithEvents txt_Username As TextBox
    Protected WithEvents txt_Password As TextBox
    Protected WithEvents btn_Login As Button
    Protected WithEvents lbl_Message As Label

    Private Sub btn_Login_Click(sender As Object, e As EventArgs) Handles btn_Login.Click
        ' The typed password goes through Crypt.MD5.MD5Hash first, so the Password column is
        ' matched against that hash, and rows with Deleted set are never returned.
        Dim dt As DataTable = SQL2.GetDataTable("SELECT GUID, Firstname, Lastname, AgentType, Schemes FROM agents WHERE Username = @p0 AND Password = @p1 AND Deleted = 0",
                                                txt_Username.Text, Crypt.MD5.MD5Hash(txt_Password.Text))
        ' A wrong name, a wrong password and a deleted agent all give the same message, and the
        ' session is left as it was.
        If dt.Rows.Count = 0 Then
            lbl_Message.Text = "Wrong user name or password."
            Exit Sub
        End If
        Dim r As DataRow = dt.Rows(0)
        Dim vars As New SessionVars
        ' Only the first matching row is used; GUID, type and names come from it, and the user
        ' name comes from the text box.
        vars.agent = New HelpersObnorelPublic.Structures.Agent(CStr(r("GUID")), CType(r("AgentType"), HelpersObnorelPublic.Enums.AgentType), txt_Username.Text, "", CStr(r("Firstname")), CStr(r("Lastname")), "", Now)
        ' Schemes holds semicolon-separated values with empty entries dropped, so "a;;b;" adds two
        ' schemes.
        vars.agent.Schemes.AddRange(CStr(r("Schemes")).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
        Dim softwareFolderPath As String = "", softwareTemplatesFolderPath As String = "", config(5) As Integer
        ' The call fills all six config slots, but only the software folder path is kept in the
        ' session.
        HelpersAutoprov.Config.GetAppConfiguration(softwareFolderPath, softwareTemplatesFolderPath, config(0), config(1), config(2), config(3), config(4), config(5))
        vars.sys_softwareFolderPath = softwareFolderPath
        Session("SessionVariables") = vars
        Dim lic As HelpersAutoprov.XLicense.Lic = CType(Application("AppVarName_License"), HelpersAutoprov.XLicense.Lic)
        ' The first enabled primary server of the application's license, or a new empty
        ' LicPrimaryServer when none is enabled.
        Session("Session_PrimaryServer") = If(lic.PrimaryServers.Find(Function(p) p.Enabled), New HelpersAutoprov.XLicense.LicPrimaryServer)
        ' Goes to ReturnUrl when the query has one, otherwise to the schemes page.
        Response.Redirect(If(Request.QueryString("ReturnUrl"), "../phone_params/schemes.aspx"))
    End Sub

End Class
