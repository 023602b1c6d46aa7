Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

''' <summary>A page that sets up a grid as the project's pages do, through HelpersLanbeVia.</summary>
Public Class GridTestPage
    Inherits Page

    Private ReadOnly pGrid As New Telerik.Web.UI.RadGrid With {.ID = "rGrid"}
    Private ReadOnly pCommand As New Label With {.ID = "lbl_command"}
    Private ReadOnly pExport As New Button With {.ID = "btn_export"}
    Private ReadOnly pColumns As New List(Of HelpersLanbeVia.RadGrid.GridColumn)

    Protected Overrides Sub OnInit(e As EventArgs)
        Dim form As New HtmlForm With {.ID = "form1"}
        Controls.Add(New LiteralControl("<html><body>"))
        Controls.Add(form)
        Controls.Add(New LiteralControl("</body></html>"))
        form.Controls.Add(pGrid)
        form.Controls.Add(pCommand)
        form.Controls.Add(pExport)
        ' Each request gets two rows, with keys g1 and g2. The Secret values let the test check
        ' that a hidden column is not rendered.
        AddHandler pGrid.NeedDataSource, Sub(s, a)
                                             Dim dt As New DataTable
                                             dt.Columns.Add("GUID") : dt.Columns.Add("Name") : dt.Columns.Add("Secret")
                                             dt.Rows.Add("g1", "Alpha", "hidden1")
                                             dt.Rows.Add("g2", "Beta", "hidden2")
                                             pGrid.DataSource = dt
                                         End Sub
        ' Every column the grid reports goes through the helper together with pColumns. The list
        ' is filled further down in OnInit, before the grid's first bind in OnLoad or OnPreRender
        ' raises ColumnCreated.
        AddHandler pGrid.ColumnCreated, Sub(s, a) HelpersLanbeVia.RadGrid.RenderColumnCreated(pColumns, a.OwnerTableView.Columns, True)
        ' The label shows the command name and the GUID key of the row, so the test can read which
        ' row's button was posted.
        AddHandler pGrid.ItemCommand, Sub(s, a) pCommand.Text = a.CommandName & ":" & HelpersLanbeVia.RadGrid.GetKeyValue(a.Item, "GUID")
        AddHandler pExport.Click, Sub(s, a) pGrid.MasterTableView.ExportToCSV()
        HelpersLanbeVia.RadGrid.SetGeneralSettings(pGrid, True, "Default", 0, 0)
        pColumns.Add(New HelpersLanbeVia.RadGrid.GridColumn("Name", True, "Name", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pColumns.Add(New HelpersLanbeVia.RadGrid.GridColumn("Secret", False, "Secret", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        pColumns.Add(New HelpersLanbeVia.RadGrid.GridColumn("delete", True, "", 1, GridButtonColumnType.ImageButton, "Delete", "", "del.png"))
        HelpersLanbeVia.RadGrid.RenderTableView(pGrid.MasterTableView, pColumns)
        ' DataKeyNames names the GUID column that GetKeyValue reads in the ItemCommand handler.
        pGrid.MasterTableView.DataKeyNames = New String() {"GUID"}
        HelpersLanbeVia.RadWindow.SetRadWindowScripts()
        MyBase.OnInit(e)
    End Sub

End Class

''' <summary>Job 9: the grid and window helpers of HelpersLanbeVia on the grid replacement.</summary>
Public Class GridTests

    <Fact>
    Public Sub GridRendersTheRowsHidesColumnsAndRaisesItemCommand()
        ' The type name is given with its assembly for SiteHost.RunPage. The URL's path is not
        ' used when PageType is set.
        Dim b As New Browser With {.PageType = "GridTestPage, Tests"}
        Dim page As String = b.Get("test.aspx").Text
        Assert.Contains("Alpha", page)
        Assert.Contains("Beta", page)
        Assert.DoesNotContain("hidden1", page)
        ' i1 is the second data row (Beta, key g2). The button is the image whose src is del.png,
        ' and posting its .x and .y fields is how a browser submits an image button.
        Dim button As String = Text.RegularExpressions.Regex.Match(page, "name=""([^""]*i1\$[^""]*)""[^>]*src=""[^""]*del.png").Groups(1).Value
        Assert.NotEqual("", button)
        Dim answer As SiteHost.Answer = b.Post("test.aspx", New Dictionary(Of String, String) From {{button & ".x", "1"}, {button & ".y", "1"}})
        Assert.Contains(">delete:g2<", answer.Text)
    End Sub

    <Fact>
    Public Sub CsvExportWritesTheRows()
        Dim b As New Browser With {.PageType = "GridTestPage, Tests"}
        b.Get("test.aspx")
        Dim answer As SiteHost.Answer = b.Post("test.aspx", New Dictionary(Of String, String) From {{"btn_export", "x"}})
        ' The expected CSV begins with the header Name and the two names, each quoted and followed
        ' by CR LF as the default settings give. The hidden Secret column does not appear.
        Assert.StartsWith("""Name""" & vbCrLf & """Alpha""" & vbCrLf & """Beta""" & vbCrLf, answer.Text)
        Assert.Contains("attachment; filename=RadGridExport.csv", answer.Headers("Content-Disposition"))
    End Sub

    <Fact>
    Public Sub RefreshParentPageSetsTheParamsInTheOpenersQuery()
        Dim page As String = New Browser With {.PageType = "GridTestPage, Tests"}.Get("test.aspx").Text
        Dim js As New Jint.Engine
        ' A minimal window object for Jint, in which radWindow.BrowserWindow plays the opener,
        ' with the query a=1&b=2.
        js.Execute("var window = { radWindow: { BrowserWindow: { location: { href: 'http://h/list.aspx?a=1&b=2', search: '?a=1&b=2' } } } };")
        ' Runs the page's script block that starts with function GetRadWindow; it defines
        ' radWin_RefreshParentPage.
        js.Execute(Text.RegularExpressions.Regex.Match(page, "<script type=""text/javascript"">(\s*function GetRadWindow.*?)</script>", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value)
        js.Execute("radWin_RefreshParentPage('b=9&c=3');")
        ' b keeps its place with the new value 9, c is appended and a stays, so a=1&b=2 merged
        ' with b=9&c=3 gives a=1&b=9&c=3.
        Assert.Equal("http://h/list.aspx?a=1&b=9&c=3", js.Evaluate("window.radWindow.BrowserWindow.location.href").ToString)
    End Sub

End Class
