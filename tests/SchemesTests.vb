Imports System.Text.RegularExpressions

''' <summary>Job 4: the schemes page and its commands.</summary>
Public Class SchemesTests

    ''' <summary>
    ''' Url is the list every click and grid command posts to.
    ''' </summary>
    Private Const Url As String = "editor/phone_params/schemes.aspx"
    ''' <summary>
    ''' GridTarget is the postback id of the grid that FireCommand posts its commands to.
    ''' </summary>
    Private Const GridTarget As String = "ctl00$cph_01$rGrid"
    Private ReadOnly pHost As SiteHost = SiteHost.Current
    Private ReadOnly pBrowser As New Browser

    ''' <summary>Three schemes; the admin signed in on the list.</summary>
    Public Sub New()
        ' The login request runs before the tables are reset, as in the other test classes.
        pHost.Request("GET", "editor/builder/login.aspx", "", Nothing, New Dictionary(Of String, String))
        pHost.Sql("DELETE FROM schemes")
        pHost.Sql("DELETE FROM params")
        ' Beta and Bravo share the initial B for the alpha index test, and sb2 also shares the
        ' prefix sb with Beta, which the agent filter must not mix up.
        pHost.Sql("INSERT INTO schemes (GUID, Description, pollTimer) VALUES ('sa', 'Alpha', 60), ('sb', 'Beta', 0), ('sb2', 'Bravo', 0)")
        ' This one parameter of sa is what the duplicate and the export tests check for in the
        ' copy and after the import.
        pHost.Sql("INSERT INTO params (GUID, SchemeGUID, ParamPath, ParamValue) VALUES ('p1', 'sa', 'ArchiveName', 'alpha')")
        pBrowser.SignIn("admin", "admin")
    End Sub

    Private Function Value(sql As String) As Object
        ' Returns the first column of the first row and fails when the query finds no rows.
        Return pHost.Sql(sql).Rows(0)(0)
    End Function

    ''' <summary>The name of the image button of the scheme's row whose image is that file.</summary>
    Private Shared Function RowButton(html As String, schemeGUID As String, image As String) As String
        ' Only item rows are searched; the lazy .*? with Singleline stops each match at its own
        ' </tr>.
        For Each row As Match In Regex.Matches(html, "<tr id=""ctl00_cph_01_rGrid_ctl00_i\d+"".*?</tr>", RegexOptions.Singleline)
            ' A row belongs to the scheme when the GUID appears as an encoded quoted script
            ' argument, so sb does not pick the row of sb2.
            If row.Value.Contains("&#39;" & schemeGUID & "&#39;") Then
                ' The name attribute must precede src in the tag; a row without that image yields
                ' an empty name.
                Return Regex.Match(row.Value, "name=""([^""]+)""[^>]*src=""[^""]*" & image).Groups(1).Value
            End If
        Next
        ' An empty string means no row or no button, which the tests use to prove a command is
        ' hidden.
        Return ""
    End Function

    Private Function Click(button As String) As SiteHost.Answer
        ' An empty name would post a click that reaches no control, so the test stops here
        ' instead.
        Assert.NotEqual("", button)
        ' Returns the whole answer so callers can read headers and body, not only the text.
        Return pBrowser.Post(Url, New Dictionary(Of String, String) From {{button & ".x", "1"}, {button & ".y", "1"}})
    End Function

    Private Function FireCommand(command As String) As SiteHost.Answer
        ' Imitates the grid's client command: the argument names the grid's table and the command,
        ' e.g. FireCommand:ctl00$cph_01$rGrid$ctl00;Edit;0; for the edit form of item 0.
        Return pBrowser.Post(Url, New Dictionary(Of String, String) From {{"__EVENTTARGET", GridTarget}, {"__EVENTARGUMENT", "FireCommand:" & GridTarget & "$ctl00;" & command & ";"}})
    End Function

    <Fact>
    Public Sub ListShowsTheSchemesFilteredByIndexAndAgent()
        ' The doubled quote is SQL escaping; the stored description is O'Brien {1} <i>, chosen to
        ' test how the row's scripts encode it.
        pHost.Sql("INSERT INTO schemes (GUID, Description) VALUES ('sq', 'O''Brien {1} <i>')")
        Dim page As String = pBrowser.Get(Url).Text
        Assert.Contains(">Alpha<", page)
        Assert.Contains(">Bravo<", page)
        ' The seeded schemes have no dates set, and the list must not show the default date
        ' 01.01.0001 for them.
        Assert.DoesNotContain("01.01.0001", page)
        ' The description reaches the row's scripts encoded for HTML and for the script string.
        Assert.Contains("showDuplicateScheme(&#39;sq&#39;, &#39;O&amp;#39;Brien {1} &amp;lt;i&amp;gt;&#39;)", page)
        ' alphaIndex=B keeps only descriptions starting with B.
        page = pBrowser.Get(Url & "?alphaIndex=B").Text
        Assert.DoesNotContain(">Alpha<", page)
        Assert.Contains(">Beta<", page)
        ' The agents table is not reset by the constructor, so this agent is removed in the
        ' Finally even if an assertion fails.
        pHost.Sql("INSERT INTO agents (GUID, Username, Firstname, Schemes) VALUES ('ag2', 'other', 'Other', 'sa;sb')")
        Try
            page = pBrowser.Get(Url).Text
            ' Choosing the agent in the drop-down limits the list to its semicolon-separated
            ' schemes: sa and sb stay, and sb2 (Bravo) drops out although its GUID starts with sb.
            page = pBrowser.Post(Url, New Dictionary(Of String, String) From {{"__EVENTTARGET", "ctl00$cph_01$dd_Agents"}, {"ctl00$cph_01$dd_Agents", "ag2"}}).Text
            Assert.Contains(">Alpha<", page)
            Assert.DoesNotContain(">Bravo<", page)
        Finally
            pHost.Sql("DELETE FROM agents WHERE GUID = 'ag2'")
        End Try
    End Sub

    <Fact>
    Public Sub InlineInsertRefusesAnInvalidRowAndSavesAValidOne()
        pBrowser.Get(Url)
        ' InitInsert makes the grid render an empty insert row inside the returned page.
        Dim form As String = FireCommand("InitInsert").Text
        Dim prefix As String = "ctl00$cph_01$rGrid$ctl00$ins$"
        Assert.Contains(prefix & "TB_Description", form)
        ' The insert row's submit button is found by its value Insert, as its full name is not
        ' fixed in advance.
        Dim insert As String = Regex.Match(form, "name=""(" & Regex.Escape(prefix) & "[^""]+)"" value=""Insert""").Groups(1).Value
        Dim fields As New Dictionary(Of String, String) From {{prefix & "TB_Description", ""}, {prefix & "TB_pollTimer", ""}, {prefix & "TB_pollIndex", ""}, {prefix & "TB_maxLicences", "x"}, {insert, "Insert"}}
        Dim answer As String = pBrowser.Post(Url, fields).Text
        Assert.Contains("The description is empty.\u003cbr\u003eInvalid max. licences", answer)
        fields(prefix & "TB_pollTimer") = "30"
        fields(prefix & "TB_Description") = "Alpha"
        fields(prefix & "TB_maxLicences") = "7"
        ' A description already used by another scheme is refused.
        Assert.Contains("The description exists already.", pBrowser.Post(Url, fields).Text)
        fields(prefix & "TB_Description") = "Charlie"
        answer = pBrowser.Post(Url, fields).Text
        Assert.Contains("Data saved", answer)
        Dim row As DataRow = pHost.Sql("SELECT * FROM schemes WHERE Description = 'Charlie'").Rows(0)
        Assert.Equal(7, CInt(row("maxLicences")))
        Assert.Equal(30, CInt(row("pollTimer")))
        ' A new scheme gets its own GUID as its phoneId.
        Assert.Equal(row("GUID"), row("phoneId"))
        Assert.Contains(">Charlie<", answer)
    End Sub

    <Fact>
    Public Sub UpdateLeftAloneKeepsValidUntilAndThePollFlag()
        pHost.Sql("UPDATE schemes SET validUntil = '2030-05-01', disablePoll = 0 WHERE GUID = 'sa'")
        ' The licence allows disabling polling, so the edit form also offers the poll flag that
        ' must survive the save.
        pHost.SetApplication("AppVarName_License", New HelpersAutoprov.XLicense.Lic With {.customerGUID = "customer", .allowDisablePolling = True})
        Try
            pBrowser.Get(Url)
            ' Edit;0 opens the edit form of item 0, which here is sa (Alpha).
            Dim form As String = FireCommand("Edit;0").Text
            Dim fields As New Dictionary(Of String, String)
            For Each input As Match In Regex.Matches(form, "<input[^>]*name=""(ctl00\$cph_01\$rGrid\$ctl00\$e0\$[^""]+)""[^>]*>")
                Dim v As Match = Regex.Match(input.Value, "value=""([^""]*)""")
                ' Submits what a browser would: text boxes with their HTML-decoded values and the
                ' Update button.
                If input.Value.Contains("type=""text""") OrElse input.Value.Contains("value=""Update""") Then fields(input.Groups(1).Value) = Web.HttpUtility.HtmlDecode(v.Groups(1).Value)
                ' Only checked boxes are posted, as on; unchecked ones are left out, as a browser
                ' leaves them.
                If input.Value.Contains("checked=""checked""") Then fields(input.Groups(1).Value) = "on"
            Next
            Assert.Contains("Data saved", pBrowser.Post(Url, fields).Text)
            ' Saving an untouched form must keep the stored validUntil and disablePoll = 0.
            Assert.Equal(New Date(2030, 5, 1), CDate(Value("SELECT validUntil FROM schemes WHERE GUID = 'sa'")))
            Assert.Equal(0, CInt(Value("SELECT disablePoll FROM schemes WHERE GUID = 'sa'")))
        Finally
            pHost.SetApplication("AppVarName_License", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DuplicateCopiesTheSchemeWithItsParametersGroupsAndAccounts()
        pHost.Sql("DELETE FROM `groups`")
        pHost.Sql("DELETE FROM accounts")
        pHost.Sql("INSERT INTO `groups` (GUID, SchemeGUID, Name) VALUES ('g1', 'sa', 'Sales')")
        pHost.Sql("INSERT INTO accounts (GUID, SchemeGUID, GroupGUID, Name) VALUES ('a1', 'sa', 'g1', 'Ann')")
        pBrowser.Get(Url)
        ' The scheme to copy is passed in the hidden field, and the radio value 3 picks the copy
        ' with groups and accounts asserted below.
        pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$hid_ExportSchemeGUID", "sa"}, {"ctl00$cph_01$rad_DuplicateScheme", "3"},
                                                                  {"ctl00$cph_01$btn_DuplicateScheme.x", "1"}, {"ctl00$cph_01$btn_DuplicateScheme.y", "1"}})
        ' The copy is named after the original with (copy) appended.
        Dim copy As String = CStr(Value("SELECT GUID FROM schemes WHERE Description = 'Alpha (copy)'"))
        Assert.Equal("alpha", Value("SELECT ParamValue FROM params WHERE SchemeGUID = '" & copy & "'"))
        ' Like a newly inserted scheme, the copy gets its own GUID as its phoneId.
        Assert.Equal(copy, Value("SELECT phoneId FROM schemes WHERE GUID = '" & copy & "'"))
        Dim copiedGroup As Object = Value("SELECT GUID FROM `groups` WHERE SchemeGUID = '" & copy & "'")
        Dim copiedAccountsGroup As Object = Value("SELECT GroupGUID FROM accounts WHERE SchemeGUID = '" & copy & "'")
        ' The tables are cleared before the assertion so this cleanup runs even when it fails.
        pHost.Sql("DELETE FROM `groups`")
        pHost.Sql("DELETE FROM accounts")
        ' The copied account must point to the copied group, not to the original g1.
        Assert.Equal(copiedGroup, copiedAccountsGroup)
    End Sub

    <Fact>
    Public Sub ExportedSchemeImportsBack()
        Dim page As String = pBrowser.Get(Url).Text
        Dim download As SiteHost.Answer = Click(RowButton(page, "sa", "ico16_export.png"))
        ' The export answers with a file download whose name contains export_scheme__.
        Assert.Contains("export_scheme__", download.Headers("Content-Disposition"))
        ' sa and its parameters are deleted so the import below has to recreate them.
        pHost.Sql("DELETE FROM schemes WHERE GUID = 'sa'")
        pHost.Sql("DELETE FROM params")
        Assert.Equal("True 2 0 2 0 False True", pHost.ImportData(download.Body, False))
        ' The import restores the scheme under its original GUID sa.
        Assert.Equal("Alpha", Value("SELECT Description FROM schemes WHERE GUID = 'sa'"))
        Assert.Equal("alpha", Value("SELECT ParamValue FROM params WHERE SchemeGUID = 'sa'"))
    End Sub

    <Fact>
    Public Sub DeleteRestoreAndRemove()
        Dim page As String = pBrowser.Get(Url).Text
        ' Remove is offered only for a scheme already marked deleted.
        Assert.Equal("", RowButton(page, "sb", "ico16_remove.png"))
        page = Click(RowButton(page, "sb", "ico16_delete.png")).Text
        ' Delete only sets the Deleted flag; the row stays, so it can be restored.
        Assert.Equal(1, CInt(Value("SELECT Deleted FROM schemes WHERE GUID = 'sb'")))
        page = Click(RowButton(page, "sb", "ico16_restore.png")).Text
        Assert.Equal(0, CInt(Value("SELECT Deleted FROM schemes WHERE GUID = 'sb'")))
        page = Click(RowButton(page, "sb", "ico16_delete.png")).Text
        ' Removing a scheme already marked deleted erases its row.
        Click(RowButton(page, "sb", "ico16_remove.png"))
        Assert.Equal(0L, Value("SELECT COUNT(*) FROM schemes WHERE GUID = 'sb'"))
    End Sub

    <Fact>
    Public Sub LicensedCommandsToggleBrandAndReloadPoll()
        Dim page As String = pBrowser.Get(Url).Text
        ' Without a licence the reload command is not offered.
        Assert.Equal("", RowButton(page, "sa", "ico16_reload.png"))
        ' activatePollTimer makes the list show the reload button for sa, whose pollTimer is 60.
        Dim lic As New HelpersAutoprov.XLicense.Lic With {.customerGUID = "customer", .activatePollTimer = True}
        pHost.SetApplication("AppVarName_License", lic)
        Try
            page = pBrowser.Get(Url).Text
            page = Click(RowButton(page, "sa", "ico16_reload.png")).Text
            Assert.Equal(1, CInt(Value("SELECT reloadPoll FROM schemes WHERE GUID = 'sa'")))
            ' The brand button sets isBrand to 1 for a scheme that was not a brand.
            Click(RowButton(page, "sa", "ico16_brandX.png"))
            Assert.Equal(1, CInt(Value("SELECT isBrand FROM schemes WHERE GUID = 'sa'")))
        Finally
            ' The licence is cleared even if an assertion fails, so later tests start unlicensed.
            pHost.SetApplication("AppVarName_License", Nothing)
        End Try
    End Sub

End Class
