Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>Job 7: licence pricing, statistics and the monthly calculation, behind the licence.</summary>
Public Class LicenseCalculationTests
    Implements IDisposable

    Private ReadOnly pHost As SiteHost = SiteHost.Current
    Private ReadOnly pBrowser As New Browser

    ''' <summary>
    ''' A licence with licensing and intern requests handed in (the database check makes their tables);
    ''' the customer Acme with the scheme Phones (sc1): a licence created on 16 June 2026 for 10 phones,
    ''' lowered to 4 on 10 July, cancelled on 5 August; a price of 3 from June on.
    ''' </summary>
    Public Sub New()
        ' The licence has licensing and intern requests enabled and goes into the application
        ' before the database check and the first request.
        Dim lic As New HelpersAutoprov.XLicense.Lic With {.customerGUID = "customer"}
        lic.Licensing.Enabled = True
        lic.Licensing.UseInternRequest = True
        pHost.SetApplication("AppVarName_License", lic)
        pHost.SetCheckDb()
        ' This first request comes after SetCheckDb and before the DELETEs below, which need the
        ' request tables that the check makes.
        pHost.Request("GET", "editor/builder/login.aspx", "", Nothing, New Dictionary(Of String, String))
        ' All six request tables are emptied so each test starts from the same history.
        For Each t As String In New String() {"history", "calculation", "calculation_updates", "calculation_cancellations", "calculation_hardcopy", "security_client_crm"}
            pHost.Sql("DELETE FROM ninja_keys_request_license_" & t)
        Next
        pHost.Sql("DELETE FROM licensing_prices")
        pHost.Sql("DELETE FROM licensekeys")
        pHost.Sql("DELETE FROM schemes WHERE GUID = 'sc1'")
        pHost.Sql("INSERT INTO schemes (GUID, Description) VALUES ('sc1', 'Phones')")
        pHost.Sql("INSERT INTO ninja_keys_request_license_security_client_crm (GUID, Company) VALUES ('cu1', 'Acme')")
        ' Three history rows for one licence key: RequestType 0 with 10 phones, 1 lowering the
        ' count to 4, and 2 with quantity 0.
        pHost.Sql("INSERT INTO ninja_keys_request_license_history (GUID, CustomerGUID, SchemeGUID, InvoiceNumber, CustomerNumber, LicenseKey, CreatedDate, Quantity, RequestType) VALUES " &
                  "('h1', 'cu1', 'sc1', 'I1', 'C1', 'K1', '2026-06-16', 10, 0), ('h2', 'cu1', 'sc1', 'I1', 'C1', 'K1', '2026-07-10', 4, 1), ('h3', 'cu1', 'sc1', 'I1', 'C1', 'K1', '2026-08-05', 0, 2)")
        pHost.Sql("INSERT INTO licensing_prices (GUID, CustomerGUID, SchemeGUID, CalculationStart, UnitPrice) VALUES ('pr1', 'cu1', 'sc1', '2026-06-01', 3)")
        File.WriteAllText(Path.Combine(SiteHost.SiteFolder, "App_Data", "extern_scheme_definitions.xml"),
                          "<extern_schemes><customer guid=""cu1""><scheme guid=""sc1"" description=""Phones"" /><scheme guid=""sc2"" description=""Desk's"" /></customer></extern_schemes>")
        pBrowser.SignIn("admin", "admin")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the licence after each test so later tests run without it.
        pHost.SetApplication("AppVarName_License", Nothing)
    End Sub

    Private Function PdfText(month As Integer) As String
        ' Reads the stored PDF of a month, found by the month's first day. ISO-8859-1 maps each
        ' byte to one character, so the PDF's text can be matched with a pattern.
        Dim pdf As Byte() = CType(pHost.Sql("SELECT PDF FROM ninja_keys_request_license_calculation_hardcopy WHERE CalculationMonth = @p0", New Date(2026, month, 1)).Rows(0)(0), Byte())
        Return Text.Encoding.GetEncoding("ISO-8859-1").GetString(pdf)
    End Function

    ''' <summary>The months from June 2026 to the last complete month.</summary>
    Private Shared ReadOnly Months As Integer = Today.Year * 12 + Today.Month - (2026 * 12 + 6)

    Private Function Calculate() As String
        Const url As String = "editor/licensing/licenseCalculation.aspx"
        ' The first GET checks that the client-side input check is in place and gives the form
        ' whose hidden fields the posts reuse.
        Assert.Contains("if(!checkInputs()) return false;", pBrowser.Get(url).Text)
        ' The customer is posted alone first, then again together with the scheme and with btn_get
        ' as __EVENTTARGET to run the calculation.
        pBrowser.Post(url, New Dictionary(Of String, String) From {{"ctl00$cph_01$cmb_customers", "cu1"}})
        Return pBrowser.Post(url, New Dictionary(Of String, String) From {{"ctl00$cph_01$cmb_customers", "cu1"}, {"ctl00$cph_01$cmb_schemes", "sc1"}, {"__EVENTTARGET", "ctl00$cph_01$btn_get"}}).Text
    End Function

    <Fact>
    Public Sub MonthlyCalculationAppliesDaysUpdatesAndCancellations()
        Dim page As String = Calculate()
        ' Months counts the finished months since June. With year 2026 and month 10, 2026*12+10 =
        ' 24322, less 24318 gives 4 links, June to September.
        Assert.Equal(Months, Regex.Matches(page, "\?pdf=").Count)
        ' The amounts fit quantity times price times days over 30. June from the 16th gives 10 × 3
        ' × 15 / 30 = 15, and September gives 4 × 3 × 30 / 30 = 12.
        Assert.Matches("I1 K1 10 \S*3\.000 15 \S*15\.000", PdfText(6))
        Assert.Matches("I1 K1 10 \S*3\.000 30 \S*30\.000", PdfText(7))
        Assert.Matches("I1 K1 10 \S*3\.000 30 \S*30\.000", PdfText(8))
        ' The lowering to 4 first shows in September; October, after the cancellation, has no
        ' rows.
        Assert.Matches("I1 K1 04 \S*3\.000 30 \S*12\.000", PdfText(9))
        Assert.Contains("No data to display", PdfText(10))
        ' A second calculation has to reuse the stored hard copies rather than add new ones.
        Dim copies As Long = CLng(pHost.Sql("SELECT COUNT(*) FROM ninja_keys_request_license_calculation_hardcopy").Rows(0)(0))
        Calculate()
        Assert.Equal(copies, CLng(pHost.Sql("SELECT COUNT(*) FROM ninja_keys_request_license_calculation_hardcopy").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub AMonthWithoutPriceGivesItsMessage()
        ' Prices now start in July, so June has none: it gets its message and one link fewer.
        pHost.Sql("UPDATE licensing_prices SET CalculationStart = '2026-07-01'")
        Dim page As String = Calculate()
        Assert.Contains("Could not generate calculation for month: 06/2026. No pricing found this month.", page)
        Assert.Equal(Months - 1, Regex.Matches(page, "\?pdf=").Count)
    End Sub

    <Fact>
    Public Sub ClientSidePageHandlersCalculateListDownloadAndRemove()
        Dim page As String = pBrowser.Get("editor/licensing/licenseCalculationBIS.aspx").Text
        Assert.Contains("arrSchemes.push({ cid:'cu1', sid:'sc1', sdesc:'Phones' });", page)
        Assert.Contains("arrSchemes.push({ cid:'cu1', sid:'sc2', sdesc:'Desk\u0027s' });", page)
        Assert.Contains("arrFirstEntries.push({ cid:'cu1', sid:'sc1', date:'2026-06-01' });", page)
        ' May lies before the first price month, so the handler answers nothing.
        Assert.Equal("", pBrowser.Get("handlers/licensing/licenseCalculation.ashx?y=2026&m=5&cid=cu1&cdesc=Acme&sid=sc1&sdesc=Phones").Text)
        Dim guid As String = pBrowser.Get("handlers/licensing/licenseCalculation.ashx?y=2026&m=7&cid=cu1&cdesc=Acme&sid=sc1&sdesc=Phones").Text
        ' The handler answers the key of the new hard copy, 32 characters long, which the
        ' following handlers use.
        Assert.Equal(32, guid.Length)
        Assert.Contains("{""GUID"":""" & guid & """,""Year"":2026,""Month"":7", pBrowser.Get("handlers/licensing/licenseCalcHardCopies.ashx?cid=cu1&sid=sc1").Text)
        Dim pdf As SiteHost.Answer = pBrowser.Get("handlers/licensing/licenseCalcDownloadPDF.ashx?guid=" & guid & "&y=2026&m=7")
        Assert.StartsWith("%PDF-1.4", pdf.Text)
        Assert.Contains("filename=""calculation_2026_7.pdf""", pdf.Headers("Content-Disposition"))
        ' Removing the copy answers 1 and leaves the customer's scheme with an empty list.
        Assert.Equal("1", pBrowser.Get("handlers/removeCalculation.ashx?guid=" & guid).Text)
        Assert.Equal("[]", pBrowser.Get("handlers/licensing/licenseCalcHardCopies.ashx?cid=cu1&sid=sc1").Text)
        ' A licence without licensing enabled closes both the handler, which then answers empty,
        ' and the page.
        pHost.SetApplication("AppVarName_License", New HelpersAutoprov.XLicense.Lic)
        Assert.Equal("", pBrowser.Get("handlers/licensing/licenseCalcHardCopies.ashx?cid=cu1&sid=sc1").Text)
        Assert.Equal("You are not allowed to see this page!", pBrowser.Get("editor/licensing/licenseCalculationBIS.aspx").Text)
    End Sub

    ''' <summary>
    ''' A stand-in for the jQuery calls of the page's script: the selections, the hard copies that the
    ''' first request answers, and the query strings of the calculation requests, as jQuery sends them.
    ''' </summary>
    Private Const JQueryOfTheScript As String =
        "var sel = { '#ctl00_cph_01_dd_customers': 'cu1', '#ctl00_cph_01_dd_customers option:selected': 'Smith & Sons', '#ctl00_cph_01_dd_schemes': 'sc1', '#ctl00_cph_01_dd_schemes option:selected': 'Phones' };" &
        "var window = {}, clicks = [], calls = [], hrefs = [], copies = [];" &
        "function $(s) { if (typeof s == 'function') { s(); return; }" &
        "  var o = { val: function () { return sel[s]; }, text: function () { return sel[s]; }, find: function () { return { length: 0 }; }," &
        "            click: function (h) { clicks.push(h); return o; }, attr: function (n, v) { if (n == 'href') hrefs.push(v); return o; } };" &
        "  ['addClass', 'removeClass', 'prependTo', 'append', 'html', 'remove', 'change', 'empty'].forEach(function (n) { o[n] = function () { return o; }; });" &
        "  return o; }" &
        "$.ajax = function (o) { if (o.success) { o.success(copies); return; }" &
        "  var d = o.data; if (typeof d != 'string') d = Object.keys(d).map(function (k) { return k + '=' + encodeURIComponent(d[k]); }).join('&');" &
        "  calls.push(d); return { responseText: 'g' + calls.length }; };"

    <Fact>
    Public Sub ClientSideCalculationStartsAtTheFirstMonthWestOfUtcAndTakesTheCustomersOwnCopies()
        Dim page As String = pBrowser.Get("editor/licensing/licenseCalculationBIS.aspx").Text
        ' Jint runs in a zone five hours west of UTC. A date-only string such as 2026-06-01 parses
        ' as UTC midnight, which is still the previous month there, so the script has to start at
        ' June and not at May.
        Dim js As New Jint.Engine(Sub(o) o.TimeZone = TimeZoneInfo.CreateCustomTimeZone("West", TimeSpan.FromHours(-5), "West", "West"))
        js.Execute(JQueryOfTheScript)
        ' Only the script from var arrHardCopies up to the CDATA end marker is run, against the $
        ' defined in JQueryOfTheScript.
        js.Execute(Regex.Match(page, "(var arrHardCopies.*?)//\]\]>", RegexOptions.Singleline).Groups(1).Value)
        ' The success call answers one stored June copy, then the first registered click handler
        ' runs.
        js.Execute("copies = [{ Year: 2026, Month: 6, GUID: 'stored' }]; clicks[0]({ preventDefault: function () {} });")
        ' June being stored, the first calculation asked for is July. The customer's text Smith &
        ' Sons is sent encoded as Smith%20%26%20Sons.
        Assert.Equal("y=2026&m=7&cid=cu1&cdesc=Smith%20%26%20Sons&sid=sc1&sdesc=Phones", js.Evaluate("calls[0]").ToString)
        ' The June download link uses the stored copy's GUID.
        Assert.Contains("?guid=stored&y=2026&m=6", js.Evaluate("hrefs[0]").ToString)
        ' The next choice has no stored copies: June is calculated, and every month is listed once.
        js.Execute("copies = []; calls = []; hrefs = []; clicks[0]({ preventDefault: function () {} });")
        Assert.Equal("y=2026&m=6&cid=cu1&cdesc=Smith%20%26%20Sons&sid=sc1&sdesc=Phones", js.Evaluate("calls[0]").ToString)
        ' Without stored copies, every month from June to the last complete one is requested
        ' exactly once.
        Assert.Equal(Months, CInt(js.Evaluate("calls.length").ToObject))
    End Sub

    <Fact>
    Public Sub PricingListsTheSchemesAndSavesAndDeletesPrices()
        Const url As String = "editor/licensing/licensePricing.aspx"
        Dim page As String = pBrowser.Get(url).Text
        Assert.Contains("<tr customerGUID=""cu1"" schemeGUID=""sc1"">", page)
        Assert.Contains(">Acme<", page)
        ' Choosing the customer and scheme through the hidden fields and btn_dummy shows that
        ' scheme's prices in the grid.
        pBrowser.Post(url, New Dictionary(Of String, String) From {{"ctl00$cph_01$hid_customerGUID", "cu1"}, {"ctl00$cph_01$hid_schemeGUID", "sc1"}, {"ctl00$cph_01$btn_dummy", "Show prices"}})
        Const grid As String = "ctl00$cph_01$rGrid"
        ' A FireCommand with an empty third part names no data row, so the grid runs InitInsert
        ' for its command row and opens the insert row, whose fields carry $ctl00$ins$.
        page = pBrowser.Post(url, New Dictionary(Of String, String) From {{"__EVENTTARGET", grid}, {"__EVENTARGUMENT", "FireCommand:" & grid & "$ctl00;InitInsert;"}}).Text
        Dim row As String = grid & "$ctl00$ins$"
        Dim insert As String = Regex.Match(page, "name=""(" & Regex.Escape(row) & "[^""]+)""[^>]*alt=""Insert""").Groups(1).Value
        ' The price is typed with a decimal comma and the start as a year and month. The row read
        ' below expects 2.5, stored from the first day of March.
        pBrowser.Post(url, New Dictionary(Of String, String) From {{row & "TB_UnitPrice", "2,5"}, {row & "CalculationStart", "2026-03"}, {insert & ".x", "1"}, {insert & ".y", "1"}})
        Dim saved As DataRow = pHost.Sql("SELECT * FROM licensing_prices WHERE CalculationStart = '2026-03-01'").Rows(0)
        Assert.Equal(2.5, CDbl(saved("UnitPrice")))
        Assert.Equal("cu1", saved("CustomerGUID"))
        page = pBrowser.Get(url).Text
        pBrowser.Post(url, New Dictionary(Of String, String) From {{"ctl00$cph_01$hid_customerGUID", "cu1"}, {"ctl00$cph_01$hid_schemeGUID", "sc1"}, {"ctl00$cph_01$btn_dummy", "Show prices"}})
        ' The page is fetched and the prices are shown again; the delete button of row i0 is the
        ' image with ico16_delete.png.
        Dim delete As String = Regex.Match(pBrowser.Last.Text, "name=""([^""]+\$i0\$[^""]+)""[^>]*src=""[^""]*ico16_delete.png").Groups(1).Value
        pBrowser.Post(url, New Dictionary(Of String, String) From {{delete & ".x", "1"}, {delete & ".y", "1"}})
        ' Of the earlier price and the inserted one, only one remains.
        Assert.Equal(1L, CLng(pHost.Sql("SELECT COUNT(*) FROM licensing_prices").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub StatisticsAnswerTheLicencesPerDayOfTheChosenSchemes()
        ' Two keys of sc1 on the same day at different hours, with counters 2 and 3, and one key
        ' of sc9, which the query does not ask for.
        pHost.Sql("INSERT INTO licensekeys (GUID, SchemeGUID, LicenseKey, LicenseCounter, LicenseDate) VALUES ('q1', 'sc1', 'A', 2, '2026-11-02 10:00'), ('q2', 'sc1', 'B', 3, '2026-11-02 12:00'), ('q3', 'sc9', 'C', 1, '2026-11-02')")
        Dim page As String = pBrowser.Get("editor/licensing/licenseStats.aspx").Text
        Assert.Matches("<option value=""sc1"">\s*Phones\s*</option>", page)
        ' The chart's data source reads the day as a date.
        Assert.Matches("schema: \{\s*model: \{\s*fields: \{\s*LicenseDay: \{\s*type: 'date'", page)
        ' The day's counters of sc1 are summed, 2 + 3 = 5, the hours are dropped and sc9 is left
        ' out; single-digit days in the query are accepted.
        Assert.Equal("[{""SchemeGUID"":""sc1"",""LicenseDay"":""2026-11-02"",""LicenseCounter"":5}]",
                     pBrowser.Get("handlers/licensing/licenseStats.ashx?schemes=sc1&date_start=2026-11-1&date_end=2026-11-2").Text)
    End Sub

End Class
