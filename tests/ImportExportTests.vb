''' <summary>Job 5: the import/export page.</summary>
Public Class ImportExportTests

    Private Const Url As String = "editor/system/importExport.aspx"
    Private ReadOnly pHost As SiteHost = SiteHost.Current
    Private ReadOnly pBrowser As New Browser

    ''' <summary>Two schemes with a parameter each; the admin signed in.</summary>
    Public Sub New()
        pHost.Request("GET", "editor/builder/login.aspx", "", Nothing, New Dictionary(Of String, String))
        ' Each test starts from the two schemes ie1 and ie2, each with one parameter, and an empty
        ' autobackup table.
        pHost.Sql("DELETE FROM schemes")
        pHost.Sql("DELETE FROM params")
        pHost.Sql("DELETE FROM autobackup")
        pHost.Sql("INSERT INTO schemes (GUID, Description) VALUES ('ie1', 'First'), ('ie2', 'Second')")
        pHost.Sql("INSERT INTO params (GUID, SchemeGUID, ParamPath, ParamValue) VALUES ('q1', 'ie1', '\A', '1'), ('q2', 'ie2', '\B', '2')")
    End Sub

    ''' <summary>
    ''' COUNT(*) comes back as an object and is converted to Long so it compares with 2L and 0L.
    ''' </summary>
    Private Function Count(table As String) As Long
        Return CLng(pHost.Sql("SELECT COUNT(*) FROM " & table).Rows(0)(0))
    End Function

    Private Function Click(button As String, Optional checked As String = "") As SiteHost.Answer
        ' The button is an image button under the prefix ctl00$cph_01$ and is posted as its .x and
        ' .y coordinates. A named checkbox is sent as on, the way a browser sends a ticked box.
        Dim fields As New Dictionary(Of String, String) From {{"ctl00$cph_01$" & button & ".x", "1"}, {"ctl00$cph_01$" & button & ".y", "1"}}
        If checked > "" Then fields("ctl00$cph_01$" & checked) = "on"
        Return pBrowser.Post(Url, fields)
    End Function

    <Fact>
    Public Sub ExportedBackupImportsBackTheDeletedRows()
        pBrowser.SignIn("admin", "admin")
        pBrowser.Get(Url)
        Dim backup As SiteHost.Answer = Click("btn_Export", "cBox_Schemes")
        ' The file name carries the export's date as eight digits and its time as six.
        Assert.Matches("attachment; filename=""export_ninja_autoprov_\d{8}_\d{6}\.bin""", backup.Headers("Content-Disposition"))
        ' One scheme and both parameters are removed, so the import has rows to put back.
        pHost.Sql("DELETE FROM schemes WHERE GUID = 'ie2'")
        pHost.Sql("DELETE FROM params")
        pBrowser.Get(Url)
        Dim report As String = pBrowser.PostFile(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$btn_Import.x", "1"}, {"ctl00$cph_01$btn_Import.y", "1"}},
                                                 "ctl00$cph_01$upl_Import", "backup.bin", backup.Body).Text
        ' The import restores both tables to two rows each.
        Assert.Contains("4 tables affected<br>0 tables cleared<br>4 inserts done<br>0 skip errors", report)
        Assert.Equal(2L, Count("schemes"))
        Assert.Equal(2L, Count("params"))
    End Sub

    <Fact>
    Public Sub ASalesAgentExportsNoParamsOrMessages()
        pHost.Sql("DELETE FROM agents WHERE GUID = 'sales1'")
        ' An agent with AgentType 3 and rights 12. The Finally block deletes it again so other
        ' tests find the agents table as before.
        pHost.Sql("INSERT INTO agents (GUID, Username, Password, AgentType, Rights) VALUES ('sales1', 'sales', MD5('sales'), 3, '12')")
        Try
            pBrowser.SignIn("sales", "sales")
            Assert.DoesNotContain("cBox_Messages", pBrowser.Get(Url).Text)
            ' Even without the Messages choice, the sales agent's scheme export is a file that
            ' ImportData accepts, and its answer begins with True 4.
            Assert.StartsWith("True 4 ", pHost.ImportData(Click("btn_Export", "cBox_Schemes").Body, False))
        Finally
            pHost.Sql("DELETE FROM agents WHERE GUID = 'sales1'")
        End Try
    End Sub

    <Fact>
    Public Sub AFileThatIsNotAnExportIsRefused()
        pBrowser.SignIn("admin", "admin")
        pBrowser.Get(Url)
        Dim answer As String = pBrowser.PostFile(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$btn_Import.x", "1"}, {"ctl00$cph_01$btn_Import.y", "1"}},
                                                 "ctl00$cph_01$upl_Import", "notes.txt", Text.Encoding.UTF8.GetBytes("DELETE")).Text
        Assert.Contains("Only export files (.bin) can be imported.", answer)
        ' Apart from the page's refusal, ImportData itself answers False, with 1 as its fourth
        ' number, for bytes that are not an export. No scheme is lost.
        Assert.Equal("False 0 0 0 1 False False", pHost.ImportData(Text.Encoding.UTF8.GetBytes("not an export"), False))
        Assert.Equal(2L, Count("schemes"))
    End Sub

    <Fact>
    Public Sub ExportToThePrimaryAndImportBackFromIt()
        ' A primary server listening on port 18091, the port of the licence's AutoprovURL. The
        ' licence makes this site a fallback server with one enabled primary.
        Dim primary As New PrimaryServer.StandIn(18091)
        Dim lic As New HelpersAutoprov.XLicense.Lic With {.serverType = HelpersAutoprov.XLicense.Enums.ServerType.fallback}
        lic.PrimaryServers.Add(New HelpersAutoprov.XLicense.LicPrimaryServer With {.Enabled = True, .AutoprovURL = "http://127.0.0.1:18091/"})
        pHost.SetApplication("AppVarName_License", lic)
        Try
            pBrowser.SignIn("admin", "admin")
            pBrowser.Get(Url)
            Assert.Contains("bytes received", Click("btn_ExportToPrimary").Text)
            pHost.Sql("DELETE FROM schemes")
            pBrowser.Get(Url)
            Dim report As String = Click("btn_ImportFromPrimary").Text
            Assert.Contains("0 skip errors", report)
            ' After the import from the primary, the schemes table stays empty and one automatic
            ' backup row exists, which the page then reports.
            Assert.Equal(0L, Count("schemes"))
            Assert.Equal(1L, Count("autobackup"))
            Assert.Contains("Last automatic backup: ", pBrowser.Get(Url).Text)
        Finally
            ' The licence is removed and the server stopped even when an assertion fails.
            pHost.SetApplication("AppVarName_License", Nothing)
            primary.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ImportClearsBeforeImportAndFlagsAgentsAndSchemes()
        ' The backup is taken before ie3 exists. An import with True as its second argument leaves
        ' two schemes and drops ie3.
        Dim backup As Byte() = Queries2ExportOf("schemes")
        pHost.Sql("INSERT INTO schemes (GUID, Description) VALUES ('ie3', 'Third')")
        Assert.Equal("True 4 4 4 0 False True", pHost.ImportData(backup, True))
        Assert.Equal(2L, Count("schemes"))
        ' For the agents backup, the third number is expected to equal the current agent count,
        ' and the two flags read True False where the scheme import gave False True.
        Assert.Equal("True 1 0 " & Count("agents") & " 0 True False", pHost.ImportData(Queries2ExportOf("agents"), False))
    End Sub

    ''' <summary>A backup made by the page's export: the agents, or the schemes with their parameters.</summary>
    Private Function Queries2ExportOf(part As String) As Byte()
        pBrowser.SignIn("admin", "admin")
        pBrowser.Get(Url)
        ' Posts the Export button with one checkbox ticked; the body of the answer is the export
        ' file.
        Return Click("btn_Export", If(part = "agents", "cBox_Agents", "cBox_Schemes")).Body
    End Function

End Class
