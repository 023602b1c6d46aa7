Imports System.Text.RegularExpressions

''' <summary>Job 6: the licence keys' list and the licence key page, behind the licence.</summary>
Public Class LicenseKeysTests
    Implements IDisposable

    ''' <summary>
    ''' Every post made by Click and most direct posts go to this list page; the single key page is
    ''' addressed separately by its own URL.
    ''' </summary>
    Private Const Url As String = "editor/licensing/licenseKeys.aspx"
    ''' <summary>
    ''' The host is shared, but each test class instance gets its own Browser, so every test signs
    ''' in afresh in the constructor.
    ''' </summary>
    Private ReadOnly pHost As SiteHost = SiteHost.Current
    Private ReadOnly pBrowser As New Browser

    ''' <summary>A licence with licensing handed in (the database check makes its tables); two keys, the first with a phone and its log.</summary>
    Public Sub New()
        ' The licence object is stored as an application variable; the list and key pages refuse
        ' to render without it (PagesRefuseWithoutLicence), and Dispose clears it again.
        Dim lic As New HelpersAutoprov.XLicense.Lic With {.customerGUID = "customer"}
        lic.Licensing.Enabled = True
        pHost.SetApplication("AppVarName_License", lic)
        ' SetCheckDb comes before the login request so that, as the constructor summary says, the
        ' database check creates the licensing tables before the DELETEs below touch them.
        pHost.SetCheckDb()
        pHost.Request("GET", "editor/builder/login.aspx", "", Nothing, New Dictionary(Of String, String))
        ' The four tables are emptied so each test sees only the two keys, one phone and one log
        ' seeded here, plus whatever the test itself inserts.
        For Each t As String In New String() {"licensekeys", "phoneids", "licenselogs", "licensingparams"}
            pHost.Sql("DELETE FROM " & t)
        Next
        ' Keys are stored as 12 characters without dashes; the pages are expected to show them in
        ' groups of four, e.g. AAAABBBBCCCC as AAAA-BBBB-CCCC. Both start active, and k1's counter
        ' of 3 is the value the key page test later changes.
        pHost.Sql("INSERT INTO licensekeys (GUID, CustomerNumber, InvoiceNumber, LicenseKey, LicenseCounter, LicenseDate, ValidUntil, IsActive) VALUES " &
                  "('k1', 'C-100', 'I-1', 'AAAABBBBCCCC', 3, '2026-01-01', '2026-12-31', 1), ('k2', 'C-200', 'I-2', 'DDDDEEEEFFFF', 1, '2026-02-01', '1899-12-31', 1)")
        ' The phone and its log belong to k1's key with status 0; ActivateUnregisterAndDelete
        ' drives this phone to unregistered and then deleted.
        pHost.Sql("INSERT INTO phoneids (GUID, LicenseKey, PhoneId, PhoneStatus, CreatedDate) VALUES ('ph1', 'AAAABBBBCCCC', 'PHONE-1', 0, NOW())")
        pHost.Sql("INSERT INTO licenselogs (GUID, LicenseKey, PhoneId, CreatedDate, PhoneStatus, Reason) VALUES ('lg1', 'AAAABBBBCCCC', 'PHONE-1', NOW(), 0, 0)")
        pBrowser.SignIn("admin", "admin")
    End Sub

    ''' <summary>
    ''' Removing the licence keeps it from leaking into tests of other classes, such as the schemes
    ''' tests that expect no licensed commands.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        pHost.SetApplication("AppVarName_License", Nothing)
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row; a query with no rows fails here instead of
    ''' yielding a default.
    ''' </summary>
    Private Function Value(sql As String) As Object
        Return pHost.Sql(sql).Rows(0)(0)
    End Function

    ''' <summary>The name of the image button in the row (its id ends with rowId) whose image is that file.</summary>
    Private Shared Function Button(html As String, rowId As String, image As String) As String
        ' The lazy .*? with Singleline stops at the first </tr>, so only that row is searched;
        ' rowId is matched as the end of the id, e.g. ctl00_i1 matches
        ' ctl00_cph_01_rGrid_ctl00_i1.
        Dim row As String = Regex.Match(html, "<tr id=""[^""]*" & rowId & """.*?</tr>", RegexOptions.Singleline).Value
        ' The name attribute must come before src in the same tag; when no such button exists the
        ' result is an empty string, which tests use to prove a button is absent.
        Return Regex.Match(row, "name=""([^""]+)""[^>]*src=""[^""]*" & image).Groups(1).Value
    End Function

    Private Function Click(button As String) As String
        ' An empty name means Button found nothing, so the test fails here instead of posting a
        ' click that hits no control.
        Assert.NotEqual("", button)
        ' An image button's click arrives as its name with .x and .y coordinates, so posting both
        ' fields is what raises the button's event.
        Return pBrowser.Post(Url, New Dictionary(Of String, String) From {{button & ".x", "1"}, {button & ".y", "1"}}).Text
    End Function

    <Fact>
    Public Sub PagesRefuseWithoutLicence()
        pHost.SetApplication("AppVarName_License", Nothing)
        Assert.Equal("You are not allowed to see this page!", pBrowser.Get(Url).Text)
        ' The key page gives no error text to compare, so its refusal is checked by the absence of
        ' k1's customer number.
        Assert.DoesNotContain("C-100", pBrowser.Get("editor/licensing/licenseKey.aspx?guid=k1").Text)
    End Sub

    <Fact>
    Public Sub FilterFindsOneOfTwoKeysAndClears()
        Dim page As String = pBrowser.Get(Url).Text
        Assert.Contains("AAAA-BBBB-CCCC", page)
        Assert.Contains("DDDD-EEEE-FFFF", page)
        ' The customer filter C-1 matches C-100 but not C-200; the matched part is wrapped in a
        ' highlight span, leaving the trailing 00 outside it.
        page = pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$tBox_FilterCustomerNumber", "C-1"}, {"ctl00$cph_01$btn_FilterSet.x", "1"}, {"ctl00$cph_01$btn_FilterSet.y", "1"}}).Text
        Assert.Contains("<span class=""filterResultCuNr"">C-1</span>00", page)
        Assert.DoesNotContain("DDDD-EEEE-FFFF", page)
        ' This post omits the customer number, so only the phone filter applies; PHONE matches
        ' PHONE-1, which only k1 has.
        page = pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$tBox_FilterPhoneID", "PHONE"}, {"ctl00$cph_01$btn_FilterSet.x", "1"}, {"ctl00$cph_01$btn_FilterSet.y", "1"}}).Text
        Assert.Contains("AAAA-BBBB-CCCC", page)
        Assert.DoesNotContain("DDDD-EEEE-FFFF", page)
        page = pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$btn_FilterClear.x", "1"}, {"ctl00$cph_01$btn_FilterClear.y", "1"}}).Text
        Assert.Contains("DDDD-EEEE-FFFF", page)
    End Sub

    <Fact>
    Public Sub PagingShowsTheNextKeys()
        For i As Integer = 1 To 20
            ' The 20 extra keys have a later licence date, so with 22 keys the first page holds 20
            ' of them and the second page holds the two seeded keys.
            pHost.Sql("INSERT INTO licensekeys (GUID, CustomerNumber, LicenseKey, LicenseDate) VALUES (@p0, 'C-9', 'ZZZZ', '2027-01-01')", "p" & i)
        Next
        Dim page As String = pBrowser.Get(Url).Text
        ' Only the text from the grid onward is searched, so the first page is proven not to list
        ' k1.
        Assert.DoesNotContain("AAAA-BBBB-CCCC", page.Substring(page.IndexOf("rGrid")))
        ' Captures the postback target of the top pager's link to page 2; the quotes in the script
        ' call are HTML-encoded as &#39;.
        Dim pager As String = Regex.Match(page, "__doPostBack\(&#39;([^&]*pgrTop[^&]*)&#39;,&#39;&#39;\)"">2<").Groups(1).Value
        ' Posting only __EVENTTARGET does what the link's __doPostBack call would do in a browser.
        page = pBrowser.Post(Url, New Dictionary(Of String, String) From {{"__EVENTTARGET", pager}}).Text
        Assert.Contains("AAAA-BBBB-CCCC", page)
        Assert.Equal(2, Regex.Matches(page, "<tr id=""ctl00_cph_01_rGrid_ctl00_i\d+""").Count)
        Dim filter As New Dictionary(Of String, String) From {{"ctl00$cph_01$tBox_FilterCustomerNumber", "C-1"}, {"ctl00$cph_01$btn_FilterSet.x", "1"}, {"ctl00$cph_01$btn_FilterSet.y", "1"}}
        ' After the C-1 filter only k1 is left, so it is row i0; its ico16_true button is the
        ' activation toggle.
        Dim activate As String = Button(pBrowser.Post(Url, filter).Text, "ctl00_i0", "ico16_true.png")
        ' The filter text is posted again so the filtered list, and the button's row, stay the
        ' same for the click.
        pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$tBox_FilterCustomerNumber", "C-1"}, {activate & ".x", "1"}, {activate & ".y", "1"}})
        Assert.Equal(0, CInt(Value("SELECT IsActive FROM licensekeys WHERE GUID = 'k1'")))
    End Sub

    <Fact>
    Public Sub ActivateUnregisterAndDelete()
        Dim page As String = pBrowser.Get(Url).Text
        ' Unfiltered, the newer licence date comes first, so k2 is row i0 and k1 is row i1;
        ' clicking the toggle turns k1 from active (1) to inactive (0).
        page = Click(Button(page, "ctl00_i1", "ico16_true.png"))
        Assert.Equal(0, CInt(Value("SELECT IsActive FROM licensekeys WHERE GUID = 'k1'")))
        ' n1_d0_i0 is the first phone row in the detail table under item 1, that is k1's phone
        ' PHONE-1.
        page = Click(Button(page, "n1_d0_i0", "ico16_unregister.png"))
        Assert.Equal(1, CInt(Value("SELECT PhoneStatus FROM phoneids WHERE GUID = 'ph1'")))
        ' Once the phone is unregistered (status 1), its row no longer offers the unregister
        ' button.
        Assert.Equal("", Button(page, "n1_d0_i0", "ico16_unregister.png"))
        Click(Button(page, "n1_d0_i0", "ico16_delete.png"))
        ' COUNT(*) comes back as a 64-bit value, hence the 0L.
        Assert.Equal(0L, Value("SELECT COUNT(*) FROM phoneids"))
        ' MAX is taken because the seeded log with reason 0 remains beside the logs this test
        ' adds.
        Assert.Equal(CLng(HelpersAutoprov.Enums.RegUnregReason.Deleted), CLng(Value("SELECT MAX(Reason) FROM licenselogs WHERE PhoneId = 'PHONE-1'")))
    End Sub

    <Fact>
    Public Sub ValidUntilIsSetFromTheCalendar()
        Const calendar As String = "ctl00$cph_01$rCal_ValidUntil"
        pBrowser.Get(Url)
        Dim before As Date = CDate(Value("SELECT ValidUntil FROM licensekeys WHERE GUID = 'k2'"))
        ' A filter postback carrying a calendar value must not save it: k2's ValidUntil stays as
        ' it was.
        pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$hid_guid", "k2"}, {calendar, "2027-06-30"}, {"ctl00$cph_01$btn_FilterSet.x", "1"}, {"ctl00$cph_01$btn_FilterSet.y", "1"}})
        Assert.Equal(before, CDate(Value("SELECT ValidUntil FROM licensekeys WHERE GUID = 'k2'")))
        ' Only a postback raised by the calendar itself saves the date, for the key named in
        ' hid_guid; the date is stored as the end of that day, 23:59:59.
        pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$hid_guid", "k1"}, {calendar, "2027-06-30"}, {"__EVENTTARGET", calendar}})
        Assert.Equal(New Date(2027, 6, 30, 23, 59, 59), CDate(Value("SELECT ValidUntil FROM licensekeys WHERE GUID = 'k1'")))
        ' An impossible date still yields a normal 200 page and leaves the stored value unchanged.
        Assert.Equal(200, pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$hid_guid", "k1"}, {calendar, "31.02.2035"}, {"__EVENTTARGET", calendar}}).Status)
        Assert.Equal(New Date(2027, 6, 30, 23, 59, 59), CDate(Value("SELECT ValidUntil FROM licensekeys WHERE GUID = 'k1'")))
    End Sub

    <Fact>
    Public Sub ExpandedKeyStaysExpandedOverAPostback()
        pBrowser.Get(Url)
        ' The grid's client state ;1; marks item index 1 as expanded; the page turns it into the
        ' key GUID k1 in hid_gridExpands, so the state follows the key rather than the row
        ' position.
        Dim page As String = pBrowser.Post(Url, New Dictionary(Of String, String) From {{"ctl00$cph_01$rGrid$expanded", ";1;"}, {"ctl00$cph_01$btn_FilterSet.x", "1"}, {"ctl00$cph_01$btn_FilterSet.y", "1"}}).Text
        Assert.Contains("hid_gridExpands"" value=""k1;""", page)
        Assert.Contains("<tr id=""ctl00_cph_01_rGrid_ctl00_n1"">", page)
        ' Item 0's detail row is rendered hidden, so only the expanded key shows its phones.
        Assert.Contains("<tr id=""ctl00_cph_01_rGrid_ctl00_n0"" style=""display:none;"">", page)
    End Sub

    <Fact>
    Public Sub KeyPageShowsAndSavesAndMakesNoKey()
        Const keyUrl As String = "editor/licensing/licenseKey.aspx?guid=k1"
        Dim page As String = pBrowser.Get(keyUrl).Text
        Assert.Contains(">C-100<", page)
        Assert.Contains(">AAAA-BBBB-CCCC<", page)
        Dim save As New Dictionary(Of String, String) From {{"ctl00$cph_01$tbox_licenseCounter", "5"}, {"ctl00$cph_01$tbox_licenseDate", "xx"},
            {"ctl00$cph_01$tbox_params", "a=1"}, {"ctl00$cph_01$btn_save.x", "1"}, {"ctl00$cph_01$btn_save.y", "1"}}
        ' A date that cannot be parsed stops the whole save: the counter stays 3 although 5 was
        ' posted.
        Assert.Contains("The licence date is no date", pBrowser.Post(keyUrl, save).Text)
        Assert.Equal(3, CInt(Value("SELECT LicenseCounter FROM licensekeys WHERE GUID = 'k1'")))
        ' The date box takes day.month.two-digit-year: 01.02.26 is stored as 2026-02-01.
        save("ctl00$cph_01$tbox_licenseDate") = "01.02.26"
        Assert.Contains("Saved", pBrowser.Post(keyUrl, save).Text)
        Assert.Equal(5, CInt(Value("SELECT LicenseCounter FROM licensekeys WHERE GUID = 'k1'")))
        Assert.Equal(New Date(2026, 2, 1), CDate(Value("SELECT LicenseDate FROM licensekeys WHERE GUID = 'k1'")))
        ' 20.05.31 becomes 2031-05-20, so a two-digit year of 31 lands in the 2000s.
        save("ctl00$cph_01$tbox_licenseDate") = "20.05.31"
        Assert.Contains("Saved", pBrowser.Post(keyUrl, save).Text)
        Assert.Equal(New Date(2031, 5, 20), CDate(Value("SELECT LicenseDate FROM licensekeys WHERE GUID = 'k1'")))
        ' The parameters text is saved in licensingparams under the key's GUID.
        Assert.Equal("a=1", Value("SELECT Params FROM licensingparams WHERE GUID = 'k1'"))
        ' Posting the generate button without the other fields leaves the key display span empty.
        page = pBrowser.Post(keyUrl, New Dictionary(Of String, String) From {{"ctl00$cph_01$btn_generateCode.x", "1"}, {"ctl00$cph_01$btn_generateCode.y", "1"}}).Text
        Assert.Contains("<span id=""ctl00_cph_01_val_licenseKey"" class=""valInputSimul""></span>", page)
    End Sub

End Class
