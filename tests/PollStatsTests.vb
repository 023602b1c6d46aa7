Imports System.Text.RegularExpressions

''' <summary>Job 2 and 3: the poll statistics pages and polling.ashx.</summary>
Public Class PollStatsTests

    ''' <summary>
    ''' Each test uses its own Browser; the host is used only for seeding and clearing tables.
    ''' </summary>
    Private ReadOnly pHost As SiteHost = SiteHost.Current

    ''' <summary>Two schemes with poll rows 10 minutes and 2 hours ago; the other rows are removed.</summary>
    Public Sub New()
        ' The login request runs before the SQL so the site is started against the database the
        ' statements below prepare.
        pHost.Request("GET", "editor/builder/login.aspx", "", Nothing, New Dictionary(Of String, String))
        pHost.Sql("DELETE FROM poll_counter")
        pHost.Sql("DELETE FROM schemes WHERE GUID IN ('ps1', 'ps2')")
        ' ps1 has a licence limit of 5, which the chart draws as a zone; ps2 has 0, shown as no
        ' limit and no zone.
        pHost.Sql("INSERT INTO schemes (GUID, Description, pollTimer, maxLicences) VALUES ('ps1', 'Poll one', 60, 5), ('ps2', 'Poll two', 60, 0)")
        ' Rows 10 minutes old fall in the default period; the 2-hour-old row of 4 appears only
        ' with period 3.
        pHost.Sql("INSERT INTO poll_counter (SchemeGUID, CreatedDate, PollCount) VALUES ('ps1', NOW() - INTERVAL 10 MINUTE, 30), ('ps1', NOW() - INTERVAL 2 HOUR, 4), ('ps2', NOW() - INTERVAL 10 MINUTE, 3)")
    End Sub

    Private Shared Function ChartValues(html As String) As String
        ' Takes the second cell of each two-cell row in the chart's value table and joins them
        ' with commas in page order, e.g. 4,30; without such a table the result is empty.
        Return String.Join(",", Regex.Matches(Regex.Match(html, "<table class=""chartValues"">.*?</table>").Value, "<td>([^<]*)</td><td>([^<]*)</td>").Cast(Of Match).Select(Function(m) m.Groups(2).Value))
    End Function

    <Fact>
    Public Sub SchemePageShowsTheCountsOfThePeriodAndTheLicenceZone()
        Dim b As New Browser
        b.SignIn("admin", "admin")
        Dim page As String = b.Get("editor/phone_params/pollStats.aspx?sid=ps1").Text
        ' The default period holds only the 10-minute row, 30.
        Assert.Equal("30", ChartValues(page))
        ' A peak of 30 gives an axis top of 130 in steps of 6.5, the labels rounded; the zone starts at the limit 5.
        Assert.Contains(">0 6 13 20 26 32 39 46 52 58 65 72 78 84 91 98 104 110 117 124 130<", page)
        ' The marked zone's label starts at the scheme's maxLicences of 5.
        Assert.Contains(">5 - 143<", page)
        page = b.Post("editor/phone_params/pollStats.aspx?sid=ps1", New Dictionary(Of String, String) From {{"ctl00$cph_01$rad_period", "3"}}).Text
        ' With period 3 both of ps1's rows are charted, the older 4 before the newer 30.
        Assert.Equal("4,30", ChartValues(page))
    End Sub

    <Fact>
    Public Sub SchemeWithoutLimitDrawsNoZoneAndPageWithoutSchemeIsEmpty()
        Dim b As New Browser
        b.SignIn("admin", "admin")
        Dim page As String = b.Get("editor/phone_params/pollStats.aspx?sid=ps2").Text
        Assert.Equal("3", ChartValues(page))
        ' maxLicences 0 is shown as an infinity sign and draws no marked zone.
        Assert.Contains("&infin;", page)
        Assert.DoesNotContain("chartMarkedZone", page)
        ' Without a sid the scheme page renders no chart at all.
        Assert.DoesNotContain("chartValues", b.Get("editor/phone_params/pollStats.aspx").Text)
    End Sub

    <Fact>
    Public Sub SystemPageAddsUpTheSchemes()
        Dim b As New Browser
        b.SignIn("admin", "admin")
        ' The system page sums the schemes in the default period: 30 from ps1 plus 3 from ps2
        ' gives 33.
        Assert.Equal("33", ChartValues(b.Get("editor/system/pollStats.aspx").Text))
    End Sub

    <Fact>
    Public Sub CsvExportWritesTheGridRows()
        Dim b As New Browser
        b.SignIn("admin", "admin")
        ' The page is opened first, then the export is posted with period 3.
        b.Get("editor/phone_params/pollStats.aspx?sid=ps1")
        Dim csv As SiteHost.Answer = b.Post("editor/phone_params/pollStats.aspx?sid=ps1", New Dictionary(Of String, String) From {{"ctl00$cph_01$rad_period", "3"}, {"ctl00$cph_01$btn_export.x", "1"}, {"ctl00$cph_01$btn_export.y", "1"}})
        Dim lines() As String = csv.Text.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        ' One header line and the two grid rows of ps1 in period 3.
        Assert.Equal(3, lines.Length)
        ' Rows carry a day.month.year time stamp and the count; here the newest row, 30, comes
        ' first, unlike the chart order.
        Assert.Matches("^\d\d\.\d\d\.\d{4} \d\d:\d\d:\d\d,30$", lines(1))
        Assert.EndsWith(",4", lines(2))
    End Sub

    <Fact>
    Public Sub PollingHandlerAnswersJsonForASignedInAgentOnly()
        Dim b As New Browser
        ' Without a sign-in the handler answers an empty body.
        Assert.Equal("", b.Get("handlers/polling.ashx?sid=&period=3").Text)
        b.SignIn("admin", "admin")
        ' An empty sid covers all schemes: period 3 returns all three seeded rows.
        Dim all As String = b.Get("handlers/polling.ashx?sid=&period=3&interval=60").Text
        Assert.Equal(3, Regex.Matches(all, """PollCount""").Count)
        Assert.Contains("""SchemeGUID"":""ps2""", all)
        ' Period 1 for ps1 returns only the 10-minute row of 30 and nothing of ps2.
        Dim one As String = b.Get("handlers/polling.ashx?sid=ps1&period=1").Text
        Assert.Equal(1, Regex.Matches(one, """PollCount"":30").Count)
        Assert.DoesNotContain("ps2", one)
    End Sub

End Class
