' Shows how many polls have been counted over a chosen recent period, as an area chart and a grid
' that are redrawn on each period change and timer tick, with the licensed seat count marked as a
' shaded band on the chart. The Init handlers of the period list, the chart and the grid all call
' _initPage, and the _pageInitialized flag makes only the first call do the work. That work checks
' the session, applies page rights, reads the license from Application state and loads the
' translated labels. Page_Load registers the Ajax settings and then calls DrawChart, which queries
' the stats into _dtStats and rebinds the grid, whose NeedDataSource reads that same table.
' Page_Unload writes the session variables back to the session.
Partial Public Class editor_system_pollStats
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    'general
    Protected vars As SessionVars
    ''' <summary>
    ''' Child control Init events fire before the page's own Init, so several Init handlers call
    ''' _initPage; this flag keeps the session check, rights check and label loading to one run per
    ''' request.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' Filled from Application state in _initPage; LoadValues reads its seats count for the
    ''' max-licenses label.
    ''' </summary>
    Private _license As HelpersAutoprov.XLicense.Lic

    'ajax
    Private _rAjaxManager As Telerik.Web.UI.RadAjaxManager
    ''' <summary>
    ''' Both Ajax controls live on the master page and are looked up by LoadAjax on every request.
    ''' </summary>
    Private _rAjaxLoadPanel As Telerik.Web.UI.RadAjaxLoadingPanel

    'rights
    Private _rightShow As Boolean
    Private _rightEdit As Boolean

    'data
    Private _dtStats As DataTable

    'grid
    Private _gridCols As New List(Of HelpersLanbeVia.RadGrid.GridColumn)
    ''' <summary>
    ''' Column names in the stats table, shared by the chart loop, the grid column definitions and
    ''' the grid's sort expression.
    ''' </summary>
    Private Const _i_CreatedDate As String = "CreatedDate"
    Private Const _i_PollCount As String = "PollCount"

    'translations
    Private _t_pageTitle As String
    'period
    Private _t_period_hour As String
    Private _t_period_threeHours As String
    Private _t_period_sixHours As String
    Private _t_period_twelveHours As String
    Private _t_period_day As String
    Private _t_period_threeDays As String
    Private _t_period_week As String

    'inner
    Private Enum Period_
        ''' <summary>
        ''' Each value is the period length in hours, so DrawChart can use it directly as an hour
        ''' offset, e.g. ThreeDays = 72 starts the chart 72 hours before now.
        ''' </summary>
        Hour = 1
        ThreeHours = 3
        SixHours = 6
        TwelveHours = 12
        Day = 24
        ThreeDays = 72
        Week = 168
    End Enum

#Region "Initializations"

    ''' <summary>
    ''' Must run before any control builds its items or labels, because the translated strings are
    ''' only set here through LoadLabels.
    ''' </summary>
    Protected Sub _initPage()
        If _pageInitialized Then
            Exit Sub
        End If
        _pageInitialized = True
        vars = Session("SessionVariables")
        ' A missing session object, or an agent with no GUID, sends the user to the error page;
        ' Response.Redirect ends the response, so the rest of the method does not run for them.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then
            Response.Redirect("../../editor/builder/error.aspx")
        End If

        With vars.agent
            'rights
            _rightShow = True
            _rightEdit = True
            HelpersObnorelPublic.PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")

            'license
            _license = Application("AppVarName_License")

            ' LoadLabels comes before SetPageTitle because it fills _t_pageTitle, and before
            ' rad_period_Init adds its items from the _t_period_* strings.
            LoadLabels()

            Helpers.Common.SetPageTitle(_t_pageTitle)
        End With
    End Sub

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Ajax settings are registered on every request, postbacks included, so period changes and
        ' timer ticks keep refreshing the chart and grid through the loading panel.
        LoadAjax()
        ' The max-licenses label is only filled on the first request; DrawChart reads its text on
        ' every request, so on postbacks it relies on the label keeping that text.
        If Not IsPostBack Then
            LoadObjects()
            LoadValues()
        End If
        ' Runs on every request so the chart always reflects the currently selected period.
        DrawChart()
    End Sub

    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        'SAVE SESSION VARIABLES
        If Not vars Is Nothing Then
            ' Stores the session variables back so changes made during the request carry over to
            ' the next one.
            Session("SessionVariables") = vars
        End If
    End Sub

#End Region

#Region "Loading"

    Private Sub LoadAjax()
        _rAjaxManager = Master.FindControl("rAjaxManager")
        _rAjaxLoadPanel = Master.FindControl("rAjaxLoadPanel")

        With _rAjaxManager.AjaxSettings
            'period
            .AddAjaxSetting(rad_period, rad_period, Nothing)
            ' A period change updates the list itself, the chart and the grid; the timer only
            ' updates the chart and the grid.
            .AddAjaxSetting(rad_period, rChr_PollCount, _rAjaxLoadPanel)
            .AddAjaxSetting(rad_period, rGrid, _rAjaxLoadPanel)
            'timer
            .AddAjaxSetting(timer01, rChr_PollCount, _rAjaxLoadPanel)
            .AddAjaxSetting(timer01, rGrid, _rAjaxLoadPanel)
        End With
    End Sub

    Private Sub LoadLabels()
        Dim rm As Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        Dim pageName As String = "editor_builder_phone_params_pollStats"
        Dim prefix As String = ""
        'page
        HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 1, False)
        ' Resource entries are addressed by page name, prefix and index; index 2 gives the page
        ' title.
        _t_pageTitle = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 2, True)
        'period
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, prefix, True, lbl_period)
        'max licenses
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, prefix, True, lbl_maxLicenses)
        ' Indexes 11 to 17 give the period captions in the same order as the Period_ values.
        _t_period_hour = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 11, True)
        _t_period_threeHours = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 12, True)
        _t_period_sixHours = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 13, True)
        _t_period_twelveHours = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 14, True)
        _t_period_day = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 15, True)
        _t_period_threeDays = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 16, True)
        _t_period_week = HelpersObnorelPublic.Resources.GetString(rm, pageName, prefix, 17, True)
    End Sub

    Private Sub LoadObjects()
        btn_export.ImageUrl = Consts.URLs.Images.Icons.x32.export
    End Sub

    Private Sub LoadValues()
        Dim lic1 As Integer = CType(Application("AppVarName_License"), HelpersAutoprov.XLicense.Lic).seats
        ' If the cached license reports 0 seats, the seat count read directly from Application
        ' state is used instead.
        Dim lic As Integer = _license.seats
        If lic = 0 Then
            lic = lic1
        End If

        ' A positive seat count shows as a number, e.g. 25 gives "25"; otherwise the infinity
        ' entity is shown, which DrawChart's IsNumeric check rejects, so no license zone is drawn.
        val_maxLicenses.Text = IIf(lic > 0, lic, "&infin;")
        With val_maxLicenses.Style
            .Add("font-weight", "bold")
            .Add("font-size", "150%")
            .Add("color", "gray")
        End With
    End Sub

#End Region

#Region "Period"

    ''' <summary>
    ''' Items are rebuilt in Init on every request with view state off; the posted selection is
    ''' applied after Init, so the first item (one hour) is only the default for the first load.
    ''' </summary>
    Protected Sub rad_period_Init(sender As Object, e As System.EventArgs) Handles rad_period.Init
        _initPage()

        With rad_period
            .EnableViewState = False
            .CellPadding = 0
            .CellSpacing = 0
            ' The enum value becomes the item's value string, e.g. "24" for Day, which DrawChart
            ' converts back to Period_.
            .Items.Add(New System.Web.UI.WebControls.ListItem(_t_period_hour, Period_.Hour))
            .Items.Add(New System.Web.UI.WebControls.ListItem(_t_period_threeHours, Period_.ThreeHours))
            .Items.Add(New System.Web.UI.WebControls.ListItem(_t_period_sixHours, Period_.SixHours))
            .Items.Add(New System.Web.UI.WebControls.ListItem(_t_period_twelveHours, Period_.TwelveHours))
            .Items.Add(New System.Web.UI.WebControls.ListItem(_t_period_day, Period_.Day))
            .Items.Add(New System.Web.UI.WebControls.ListItem(_t_period_threeDays, Period_.ThreeDays))
            .Items.Add(New System.Web.UI.WebControls.ListItem(_t_period_week, Period_.Week))
            .Items(0).Selected = True
            .AutoPostBack = True
        End With
    End Sub

#End Region

#Region "Chart"

    ''' <summary>
    ''' Sets up the fixed look of the chart once per request and adds the single series that
    ''' DrawChart fills through Series(0).
    ''' </summary>
    Protected Sub rChr_PollCount_Init(sender As Object, e As System.EventArgs) Handles rChr_PollCount.Init
        _initPage()

        With rChr_PollCount
            'set some properties controls through code instead of in the markup
            .IntelligentLabelsEnabled = False
            'chart
            .Width = System.Web.UI.WebControls.Unit.Pixel(1200)
            .Height = System.Web.UI.WebControls.Unit.Pixel(380)
            .ChartTitle.Visible = False
            .ChartTitle.Appearance.Visible = False
            'legend
            .Legend.Visible = False
            .Legend.Appearance.Visible = False
            'plot area
            With .PlotArea
                With .Appearance
                    'dimensions
                    With .Dimensions.Margins
                        .Top = Telerik.Charting.Styles.Unit.Pixel(10)
                        .Bottom = Telerik.Charting.Styles.Unit.Pixel(50)
                        .Left = Telerik.Charting.Styles.Unit.Pixel(50)
                        .Right = Telerik.Charting.Styles.Unit.Pixel(10)
                    End With
                    'fill style
                    With .FillStyle
                        .FillType = Telerik.Charting.Styles.FillType.Solid
                        .MainColor = System.Drawing.Color.White
                    End With
                End With

                'X axis
                With .XAxis
                    .AutoScale = False
                    .IsZeroBased = False
                    .Appearance.LabelAppearance.RotationAngle = 315
                    .Appearance.MajorGridLines.Visible = False
                End With

                'Y axis
                With .YAxis
                    .AutoScale = False
                    .IsZeroBased = True
                    .Appearance.MajorGridLines.Color = System.Drawing.Color.LightGray
                    .Appearance.MinorGridLines.Visible = False
                End With
            End With

            'series
            Dim ser As New Telerik.Charting.ChartSeries()
            ser.Type = Telerik.Charting.ChartSeriesType.Area
            With ser.Appearance
                'border
                .Border.Color = System.Drawing.Color.Black
                'fill
                .FillStyle.FillType = Telerik.Charting.Styles.FillType.Solid
                .FillStyle.MainColor = System.Drawing.Color.Gainsboro
                'point mark
                .PointMark.Dimensions.SetDimensions(1, 1)
                .PointMark.Dimensions.AutoSize = True
                .PointMark.FillStyle.MainColor = System.Drawing.Color.Gainsboro
                .PointMark.Border.Color = System.Drawing.Color.Black
            End With
            .Series.Add(ser)

            'value format
            .PlotArea.YAxis.Appearance.ValueFormat = Telerik.Charting.Styles.ChartValueFormat.Numeric
            ' Y labels are numeric with no decimals; BeforeLayout also rewrites their text as
            ' integers.
            .PlotArea.YAxis.Appearance.CustomFormat = "#Y{N0}"
        End With
    End Sub

    ''' <summary>
    ''' Each Y axis label is replaced by its value converted to Int32, which rounds half to even,
    ''' e.g. 6.5 becomes 6 and 19.5 becomes 20.
    ''' </summary>
    Protected Sub rChr_PollCount_BeforeLayout(sender As Object, e As System.EventArgs) Handles rChr_PollCount.BeforeLayout
        'issue: non-integral values apear on the Y axis
        Dim i, val As Integer
        For i = 0 To rChr_PollCount.PlotArea.YAxis.Items.Count - 1
            val = Convert.ToInt32(rChr_PollCount.PlotArea.YAxis.Items(i).Value)
            rChr_PollCount.PlotArea.YAxis.Items(i).TextBlock.Text = val
        Next
    End Sub

    Private Sub DrawChart()
        ' The selected item's value string, e.g. "72", is converted to the matching Period_
        ' member.
        Dim period As Period_ = rad_period.SelectedItem.Value
        Dim valFormat As Telerik.Charting.Styles.ChartValueFormat = Nothing
        Dim maxPointY, LicY2, ystep As Double
        Dim customLicenses As Integer
        'period
        Dim timeFrom As DateTime = Now.AddHours(-period)
        Dim xStep As Double = 1
        'show labels only for up to 12 hours period
        rChr_PollCount.Series(0).Appearance.ShowLabels = False 'not enough space

        ' Only ThreeDays and Week are longer than a day and show dates; shorter periods show
        ' times.
        If period > Period_.Day Then
            valFormat = Telerik.Charting.Styles.ChartValueFormat.ShortDate1 'dd/MM
        Else
            valFormat = Telerik.Charting.Styles.ChartValueFormat.ShortTimeLong 'display week day and time hh:mm am/pm
        End If

        ' X values are OLE Automation dates counted in days, so 7.5 / 60 / 24 is about 0.0052 day,
        ' i.e. 7.5 minutes; Hour, ThreeHours and SixHours use it, TwelveHours uses 15 minutes, Day
        ' uses 1 hour, and ThreeDays and Week keep the initial step of 1 day.
        If period < Period_.TwelveHours Then '2. <12 hours = data entry step to 7.5 minutes
            xStep = 7.5 / 60 / 24
            rChr_PollCount.Series(0).Appearance.ShowLabels = True 'few items, enough space
        ElseIf period < Period_.Day Then '3. <24 hours = data entry step to 15 minuts
            xStep = 15 / 60 / 24
        ElseIf period < Period_.ThreeDays Then '4. <72 hours = data entry step to 1 hour
            xStep = 1 / 24
        End If

        ' DrawChart runs twice on a timer postback (Page_Load, then Tick), so the series, both axes
        ' and the marked zones are cleared first, or points, ranges and zones would be added twice.
        rChr_PollCount.Series(0).Clear()
        rChr_PollCount.PlotArea.XAxis.Clear()
        rChr_PollCount.PlotArea.YAxis.Clear()
        rChr_PollCount.PlotArea.MarkedZones.Clear()

        rChr_PollCount.PlotArea.XAxis.Appearance.ValueFormat = valFormat
        ' The X range runs from the period start to the current time, both as OA dates.
        rChr_PollCount.PlotArea.XAxis.AddRange(timeFrom.ToOADate(), Now.ToOADate(), xStep)
        maxPointY = 0

        ' The larger of the two poll timer settings is passed to the query; timer01_Init uses the
        ' same value for the refresh interval.
        Dim max As Integer = Math.Max(Queries2.Schemes.GetMaxPollTimer(), AutoprovLibs.v2.Config.GetConfig(False).PollCounterTimer)
        _dtStats = Queries2.PollStats.GetPollStats(timeFrom, max)
        ' _dtStats must be assigned before Rebind, since the grid's NeedDataSource reads it.
        rGrid.Rebind()
        Dim r As DataRow
        Dim dTime As Date
        Dim oTime, pollCount As Double
        ' Each row becomes one chart point at its creation time, and the highest count is kept to
        ' size the Y axis.
        For Each r In _dtStats.Rows
            dTime = r(_i_CreatedDate)
            oTime = dTime.ToOADate()
            pollCount = r(_i_PollCount)
            maxPointY = Math.Max(maxPointY, pollCount)
            rChr_PollCount.Series(0).AddItem(New Telerik.Charting.ChartSeriesItem(oTime, pollCount))
        Next
        ' The label holds either a seat count or the infinity entity, so a non-numeric text gives
        ' 0 and turns the license zone off.
        customLicenses = CInt(IIf(IsNumeric(val_maxLicenses.Text), val_maxLicenses.Text, 0))

        ' Headroom above the highest point: a max of 30 gives 130, 80 gives 130 and 400 gives 500;
        ' with no rows the axis runs to 100.
        LicY2 = maxPointY
        If maxPointY < 50 Then
            LicY2 += 100
        ElseIf LicY2 < 100 Then
            LicY2 += 50 '25% visible
        Else
            LicY2 += (maxPointY / 4) '25% visible
        End If

        ' Aims for about 20 Y steps, e.g. 500 / 20 = 25 and 130 / 20 = 6.5, never below 1.
        ystep = Math.Max(1, (LicY2 / 20))
        rChr_PollCount.PlotArea.YAxis.AddRange(0, LicY2, ystep)

        ' The zone shades from the seat count up past the top of the axis, e.g. 100 seats with
        ' LicY2 = 130 gives 100 to 143; with 200 seats both ends are 200.
        If customLicenses > 0 Then
            Dim markZone As New Telerik.Charting.ChartMarkedZone()
            rChr_PollCount.PlotArea.MarkedZones.Add(markZone)
            'define marked zone
            markZone.ValueStartY = customLicenses
            markZone.ValueEndY = Math.Max(customLicenses, LicY2 * 1.1)
            'define marked zone appearance
            markZone.Appearance.FillStyle.MainColor = System.Drawing.Color.MistyRose
            markZone.Appearance.Border.Color = System.Drawing.Color.Salmon
        End If
    End Sub

#End Region

#Region "Timer"

    ''' <summary>
    ''' Does not need _initPage because it only reads the poll timer settings; the value is in
    ''' seconds, e.g. 60 gives 60000 ms.
    ''' </summary>
    Protected Sub timer01_Init(sender As Object, e As System.EventArgs) Handles timer01.Init
        'in ms
        Dim max As Integer = Math.Max(Queries2.Schemes.GetMaxPollTimer(), AutoprovLibs.v2.Config.GetConfig(False).PollCounterTimer)
        timer01.Interval = CInt(max * 1000) 'convert to milliseconds
    End Sub

    ''' <summary>
    ''' A tick redraws after Page_Load has already drawn once on the same postback.
    ''' </summary>
    Protected Sub timer01_Tick(sender As Object, e As System.EventArgs) Handles timer01.Tick
        DrawChart()
    End Sub

#End Region

#Region "Grid"

    ''' <summary>
    ''' Builds the column list that ColumnCreated later uses; _initPage runs first in case the grid
    ''' is the first control to initialise.
    ''' </summary>
    Protected Sub rGrid_Init(sender As Object, e As System.EventArgs) Handles rGrid.Init
        _initPage()

        HelpersLanbeVia.RadGrid.SetGeneralSettings(rGrid, True, "Default", 320, 320)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        HelpersLanbeVia.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        HelpersLanbeVia.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersLanbeVia.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersLanbeVia.RadGrid.ImgURLCancel = "ico16_cancel.png"
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_CreatedDate, True, "", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_PollCount, True, "", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))

        HelpersLanbeVia.RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)

        With rGrid.MasterTableView
            .CommandItemDisplay = Telerik.Web.UI.GridCommandItemDisplay.None
            .ShowHeader = False
        End With
    End Sub

    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' An empty filter selects every row, sorted newest first, so the grid lists rows in the
        ' reverse of the chart's time order.
        rGrid.DataSource = _dtStats.Select("", String.Format("{0} DESC", _i_CreatedDate))
    End Sub

    Protected Sub rGrid_ColumnCreated(sender As Object, e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        HelpersLanbeVia.RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns, True)
    End Sub

    ''' <summary>
    ''' The date cell text is parsed back to a Date and rewritten with the shared date formatter.
    ''' </summary>
    Protected Sub rGrid_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim d As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)
            Dim dtm As Date = d(_i_CreatedDate).Text
            d(_i_CreatedDate).Text = HelpersObnorelPublic.Common.FormatDate(dtm, True)
        End If
    End Sub

    ''' <summary>
    ''' Exports the grid's current rows as CSV, comma separated, one row per line and without
    ''' quotes.
    ''' </summary>
    Protected Sub btn_export_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_export.Click
        rGrid.ExportSettings.Csv.EncloseDataWithQuotes = False
        rGrid.ExportSettings.Csv.RowDelimiter = Telerik.Web.UI.GridCsvDelimiter.NewLine
        rGrid.ExportSettings.Csv.ColumnDelimiter = Telerik.Web.UI.GridCsvDelimiter.Comma
        rGrid.MasterTableView.ExportToCSV()
    End Sub

#End Region

End Class
