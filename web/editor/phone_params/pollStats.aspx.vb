' Shows poll counts over a chosen recent period for the scheme whose id arrives in the "sid" query
' string, as an area chart and a grid, with a shaded zone from the license limit upward. The
' page's Init handler and those of the period list, chart and grid all call _initPage, which loads
' session, rights, license and localized texts once per request. Page_Load registers Ajax updates,
' fills the limit label on first load, then calls DrawChart. DrawChart fetches rows into _dtStats,
' rebinds the grid from them and rebuilds the chart; a period change or a timer tick redraws both.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Telerik.Web.UI
Imports Telerik.Charting.Styles
Imports Telerik.Charting

Imports HelpersObnorelPublic

Imports AutoprovLibs
Imports Queries2
Imports HelpersLanbeVia

Partial Class editor_phone_params_pollStats
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each value is a number of hours, used directly as the look-back offset and compared by size
    ''' in DrawChart. For example, ThreeDays = 72 starts the chart 72 hours before now.
    ''' </summary>
    Private Enum Period_
        Hour = 1
        ThreeHours = 3
        SixHours = 6
        TwelveHours = 12
        Day = 24
        ThreeDays = 72
        Week = 168
    End Enum

    ''' <summary>
    ''' Session object read in _initPage and written back to the session in Page_Unload.
    ''' </summary>
    Protected vars As SessionVars

    ''' <summary>
    ''' Several Init handlers call _initPage, so this flag keeps its work to one run per request.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    Private _license As HelpersAutoprov.XLicense.Lic
    Private _rAjaxManager As RadAjaxManager
    Private _rAjaxLoadPanel As RadAjaxLoadingPanel

    Private _rightShow As Boolean
    Private _rightEdit As Boolean

    ''' <summary>
    ''' Filled by DrawChart and read by rGrid_NeedDataSource, so the grid and chart show the same
    ''' rows.
    ''' </summary>
    Private _dtStats As DataTable
    Private _gridCols As New List(Of HelpersLanbeVia.RadGrid.GridColumn)
    ''' <summary>
    ''' These names serve both as DataTable column names when reading rows and as grid column keys.
    ''' </summary>
    Private Const _i_CreatedDate As String = "CreatedDate"
    Private Const _i_PollCount As String = "PollCount"

    ''' <summary>
    ''' Localized period texts set by LoadLabels. rad_period_Init needs them to build its items.
    ''' </summary>
    Private _t_period_hour As String
    Private _t_period_threeHours As String
    Private _t_period_sixHours As String
    Private _t_period_twelveHours As String
    Private _t_period_day As String
    Private _t_period_threeDays As String
    Private _t_period_week As String

#Region "Functions"

    Protected Sub _initPage()
        If Not _pageInitialized Then
            _pageInitialized = True

            vars = Session("SessionVariables")
            ' A missing session object or empty agent GUID sends the user to the error page.
            ' Response.Redirect then ends the request.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")
            Dim _agent As HelpersObnorelPublic.Structures.Agent = vars.agent
            _rightShow = True
            _rightEdit = True
            PageRights.HasPageRights(_agent, _rightShow, _rightEdit, "You are not allowed to see this page!")

            _license = Application.Item("AppVarName_License")

            ' The scheme id is kept in a hidden field. LoadValues, DrawChart and timer01_Init read
            ' it from there.
            hid_SchemeGUID.Value = Request.QueryString("sid")

            LoadLabels()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every load, because Ajax settings are not kept between requests. A period change
    ''' refreshes the list, chart and grid. A timer tick refreshes only the chart and grid, both
    ''' behind the master page's loading panel.
    ''' </summary>
    Private Sub LoadAjax()
        _rAjaxManager = Master.FindControl("rAjaxManager")
        _rAjaxLoadPanel = Master.FindControl("rAjaxLoadPanel")

        _rAjaxManager.AjaxSettings.AddAjaxSetting(rad_period, rad_period, Nothing)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rad_period, rChr_PollCount, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rad_period, rGrid, _rAjaxLoadPanel)

        _rAjaxManager.AjaxSettings.AddAjaxSetting(timer01, rChr_PollCount, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(timer01, rGrid, _rAjaxLoadPanel)
    End Sub

    ''' <summary>
    ''' Texts come from the resource manager for the session language, keyed by this page name and a
    ''' number.
    ''' </summary>
    Private Sub LoadLabels()
        With vars
            Dim _rm As System.Resources.ResourceManager = Resources.GetResourceManager(.Language)
            Dim _page As String = "editor_builder_phone_params_pollStats"
            Dim _prefix As String = ""

            Resources.GetString(_rm, _page, _prefix, 1, False)
            Resources.GetControlString(_rm, _page, _prefix, True, lbl_period)
            Resources.GetControlString(_rm, _page, _prefix, True, lbl_maxLicenses)

            _t_period_hour = Resources.GetString(_rm, _page, _prefix, 11, True)
            _t_period_threeHours = Resources.GetString(_rm, _page, _prefix, 12, True)
            _t_period_sixHours = Resources.GetString(_rm, _page, _prefix, 13, True)
            _t_period_twelveHours = Resources.GetString(_rm, _page, _prefix, 14, True)
            _t_period_day = Resources.GetString(_rm, _page, _prefix, 15, True)
            _t_period_threeDays = Resources.GetString(_rm, _page, _prefix, 16, True)
            _t_period_week = Resources.GetString(_rm, _page, _prefix, 17, True)
        End With
    End Sub

    Private Sub LoadObjects()
        btn_export.ImageUrl = Consts.URLs.Images.Icons.x32.export
    End Sub

    ''' <summary>
    ''' The limit is the scheme's own license count, or the license seats when the scheme gives 0.
    ''' For example, a scheme value of 0 with 25 seats shows "25". When both are 0, the label shows
    ''' an infinity sign. This runs only on first load.
    ''' </summary>
    Private Sub LoadValues()
        Dim _seats As Integer = CType(Application.Item("AppVarName_License"), HelpersAutoprov.XLicense.Lic).seats
        Dim _voipAccountLicenseCount As Integer = Schemes.GetMaxLicenses(hid_SchemeGUID.Value)
        If _voipAccountLicenseCount = 0 Then _voipAccountLicenseCount = _seats

        val_maxLicenses.Text = IIf(_voipAccountLicenseCount > 0, _voipAccountLicenseCount, "&infin;")
        With val_maxLicenses.Style
            .Add("font-weight", "bold")
            .Add("font-size", "150%")
            .Add("color", "gray")
        End With
    End Sub

    Private Sub DrawChart()
        ' The list value converts straight to hours. For example, "168" becomes Week.
        Dim _period As Period_ = CType(rad_period.SelectedItem.Value, Period_)
        Dim _fromDate As DateTime = Now.AddHours(-_period)
        Dim _intervalFloat As Double = 1.0 'step
        Dim _labelFormat As ChartValueFormat = ChartValueFormat.NotSet

        rChr_PollCount.Series(0).Appearance.ShowLabels = False
        ' ThreeDays and Week show full date and time on the X axis. Day and shorter periods show
        ' only the time.
        If _period > Period_.Day Then
            _labelFormat = ChartValueFormat.FullDateTime
        Else
            _labelFormat = ChartValueFormat.ShortTimeAMPM
        End If

        ' The step is in OLE Automation days. Hour, ThreeHours and SixHours use 1/192 day and show
        ' point labels; TwelveHours uses 1/96, Day uses 1/24, and ThreeDays and Week keep 1.0, one
        ' label per day.
        If _period < Period_.TwelveHours Then
            _intervalFloat = 1.0# / 24 / 8 '7.5 minutes
            rChr_PollCount.Series(0).Appearance.ShowLabels = True
        ElseIf _period < Period_.Day Then
            _intervalFloat = 1.0# / 24 / 4 '15 minutes
        ElseIf _period < Period_.ThreeDays Then
            _intervalFloat = 1.0# / 24 '1 hour
        End If

        ' DrawChart runs on every load and every timer tick. Each draw starts from an empty series,
        ' empty axes and no marked zone.
        rChr_PollCount.Series(0).Clear()
        rChr_PollCount.PlotArea.XAxis.Clear()
        rChr_PollCount.PlotArea.YAxis.Clear()
        rChr_PollCount.PlotArea.MarkedZones.Clear()

        rChr_PollCount.PlotArea.XAxis.Appearance.ValueFormat = _labelFormat
        ' The X range runs from _fromDate to now in OA date units. Each row timestamp goes through
        ' ToOADate, so it lands on the same scale.
        rChr_PollCount.PlotArea.XAxis.AddRange(_fromDate.ToOADate, Now.ToOADate, _intervalFloat)

        Dim _maxY As Double = 0.0
        _dtStats = PollStats.GetPollStats(hid_SchemeGUID.Value, _fromDate)
        ' Rebind makes the grid raise NeedDataSource, which reads the _dtStats just fetched.
        rGrid.Rebind()

        ' _maxY starts at 0, so an empty result still gives a valid axis of 0 to 100.
        For Each _dr As DataRow In _dtStats.Rows
            Dim _dtValue As DateTime = _dr.Item(_i_CreatedDate)
            Dim _xValue As Double = _dtValue.ToOADate, _yValue As Double = _dr.Item(_i_PollCount)
            _maxY = Math.Max(_maxY, _yValue)

            rChr_PollCount.Series(0).AddItem(New ChartSeriesItem(_xValue, _yValue))
        Next
        ' The axis gets headroom above the highest count. Below 50 it adds 100, from 50 up to 100
        ' it adds 50, and above that it adds a quarter. For example, 40 gives 140, 80 gives 130
        ' and 200 gives 250.
        Dim _maxYaxis As Double = _maxY
        If _maxY < 50.0# Then
            _maxYaxis += 100.0#
        ElseIf _maxYaxis < 100.0# Then
            _maxYaxis += 50.0#
        Else
            _maxYaxis += _maxY / 4
        End If
        ' The Y axis gets about 20 steps, never finer than 1. A top of 250 gives a step of 12.5,
        ' and a top of 10 gives a step of 1.
        Dim _intervalFloatY As Double = Math.Max(1, _maxYaxis / 20)

        rChr_PollCount.PlotArea.YAxis.AddRange(0, _maxYaxis, _intervalFloatY)

        ' On postbacks LoadValues does not run, so the limit is read back from the label's
        ' restored text. The "&infin;" text is not numeric and gives 0, so no zone is drawn.
        Dim _maxLicenses As Integer = IIf(IsNumeric(val_maxLicenses.Text), val_maxLicenses.Text, 0)
        ' The zone runs from the limit to 10% above the axis top, so it fills to the chart's upper
        ' edge. For example, a limit of 100 with a top of 140 shades 100 to 154. A limit above
        ' that gives a zone with no height.
        If _maxLicenses > 0 Then
            Dim _mz As New ChartMarkedZone
            rChr_PollCount.PlotArea.MarkedZones.Add(_mz)

            _mz.ValueStartY = _maxLicenses
            _mz.ValueEndY = Math.Max(_maxLicenses, (_maxYaxis * 1.1))
            _mz.Appearance.FillStyle.MainColor = Color.MistyRose
            _mz.Appearance.Border.Color = Color.Salmon
        End If
    End Sub

    Protected Sub timer01_Init(sender As Object, e As EventArgs) Handles timer01.Init
        ' The interval uses the larger of the scheme's poll timer and the configured counter
        ' timer, in seconds. For example, 30 and 60 give 60,000 ms.
        Dim _pollTime As Integer = Math.Max(Schemes.GetPollTimer(hid_SchemeGUID.Value), AutoprovLibs.v2.Config.GetConfig(False).PollCounterTimer)
        timer01.Interval = (_pollTime * 1000) 'miliseconds
    End Sub

    Protected Sub timer01_Tick(sender As Object, e As EventArgs) Handles timer01.Tick
        DrawChart()
    End Sub

#End Region

#Region "Handlers"

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadAjax()

        ' On first load with no scheme id, the page clears its controls and skips drawing.
        ' Postbacks always redraw.
        If Not IsPostBack Then
            If hid_SchemeGUID.Value = "" Then
                PageRights.ClearPageControls("")
                Exit Sub
            End If

            LoadObjects()
            LoadValues()
        End If
        DrawChart()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Stores the session object back so changes made during the request persist.
        If vars IsNot Nothing Then Session.Item("SessionVariables") = vars
    End Sub

#Region "rad_period"

    Protected Sub rad_period_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rad_period.Init
        ' ASP.NET raises child-control Init before the page's Init, so this handler must load the
        ' texts itself before building the items.
        _initPage()

        With rad_period
            ' View state is off, so the items are rebuilt on every request. Hour is preselected,
            ' and a posted selection then replaces it.
            .EnableViewState = False
            .CellPadding = 0
            .CellSpacing = 0

            .Items.Add(New ListItem(_t_period_hour, Period_.Hour))
            .Items.Add(New ListItem(_t_period_threeHours, Period_.ThreeHours))
            .Items.Add(New ListItem(_t_period_sixHours, Period_.SixHours))
            .Items.Add(New ListItem(_t_period_twelveHours, Period_.TwelveHours))
            .Items.Add(New ListItem(_t_period_day, Period_.Day))
            .Items.Add(New ListItem(_t_period_threeDays, Period_.ThreeDays))
            .Items.Add(New ListItem(_t_period_week, Period_.Week))

            .Items(0).Selected = True
            ' AutoPostBack lets a period change reach Page_Load, and so DrawChart, through the
            ' Ajax setting for this list.
            .AutoPostBack = True
        End With
    End Sub

#End Region

#Region "rChr_PollCount"
    Protected Sub rChr_PollCount_Init(sender As Object, e As EventArgs) Handles rChr_PollCount.Init
        _initPage()

        ' The chart takes the width passed in the query string minus 240 px. It falls back to 1000
        ' px when that value is missing, non-numeric or leaves no width.
        Dim _width As Integer = IIf(IsNumeric(Request.QueryString("top_width")), Request.QueryString("top_width"), 0)
        If _width > 240 Then
            _width -= 240
        Else
            _width = 1000
        End If

        With rChr_PollCount
            .IntelligentLabelsEnabled = False
            .Width = System.Web.UI.WebControls.Unit.Pixel(_width)
            .Height = System.Web.UI.WebControls.Unit.Pixel(380)

            .ChartTitle.Visible = False
            .ChartTitle.Appearance.Visible = False
            .Legend.Visible = False
            .Legend.Appearance.Visible = False

            With .PlotArea
                With .Appearance.Dimensions.Margins
                    .Top = Telerik.Charting.Styles.Unit.Pixel(10)
                    .Bottom = Telerik.Charting.Styles.Unit.Pixel(50)
                    .Left = Telerik.Charting.Styles.Unit.Pixel(50)
                    .Right = Telerik.Charting.Styles.Unit.Pixel(10)
                End With

                With .Appearance.FillStyle
                    .FillType = FillType.Solid
                    .MainColor = Color.White
                End With

                With .XAxis
                    ' Auto-scaling is off on both axes because DrawChart sets the exact ranges.
                    ' The X axis is not zero-based, since it starts at an OA date.
                    .AutoScale = False
                    .IsZeroBased = False
                    .Appearance.LabelAppearance.RotationAngle = 315
                    .Appearance.MajorGridLines.Visible = False
                End With
                With .YAxis
                    .AutoScale = False
                    .IsZeroBased = True
                    .Appearance.MajorGridLines.Color = Color.LightGray
                    .Appearance.MinorGridLines.Visible = False
                End With
            End With

            ' The chart holds one area series, which DrawChart reaches as Series(0).
            Dim _cs As ChartSeries
            _cs = New ChartSeries
            _cs.Type = ChartSeriesType.Area
            With _cs.Appearance
                .Border.Color = Color.Black
                .FillStyle.FillType = FillType.Solid
                .FillStyle.MainColor = Color.Gainsboro
                With .PointMark
                    .Dimensions.SetDimensions(1, 1)
                    .Dimensions.AutoSize = True
                    .FillStyle.MainColor = Color.Gainsboro
                    .Border.Color = Color.Black
                End With
            End With
            .Series.Add(_cs)
            .PlotArea.YAxis.Appearance.ValueFormat = ChartValueFormat.NumericNoDecimals
            .PlotArea.YAxis.Appearance.CustomFormat = "#Y{N0}"
        End With
    End Sub

    Protected Sub rChr_PollCount_BeforeLayout(ByVal sender As Object, ByVal e As EventArgs) Handles rChr_PollCount.BeforeLayout
        ' Y labels are rewritten as whole numbers. Convert.ToInt32 rounds halves to even, so a
        ' step of 12.5 labels 12.5 as 12 and 37.5 as 38.
        For _i As Integer = 0 To rChr_PollCount.PlotArea.YAxis.Items.Count - 1
            Dim _val As Integer = Convert.ToInt32(rChr_PollCount.PlotArea.YAxis.Items(_i).Value)
            rChr_PollCount.PlotArea.YAxis.Items(_i).TextBlock.Text = _val
        Next
    End Sub

#End Region


#Region "rGrid"

    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
        _initPage()

        HelpersLanbeVia.RadGrid.SetGeneralSettings(rGrid, True, "Default", 320, 320)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()

        HelpersLanbeVia.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        HelpersLanbeVia.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersLanbeVia.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersLanbeVia.RadGrid.ImgURLCancel = "ico16_cancel.png"

        ' Two columns, keyed by the same names as the DataTable columns so each cell binds by
        ' name.
        With _gridCols
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_CreatedDate, True, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_PollCount, True, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        End With
        HelpersLanbeVia.RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)

        With rGrid.MasterTableView
            .CommandItemDisplay = GridCommandItemDisplay.None
            .ShowHeader = False
        End With
    End Sub

    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' An empty filter selects all rows, and the sort expression lists the newest first. This
        ' relies on DrawChart having set _dtStats before the grid binds.
        rGrid.DataSource = _dtStats.Select("", String.Format("{0} DESC", _i_CreatedDate))
    End Sub

    Protected Sub rGrid_ColumnCreated(ByVal sender As [Object], ByVal e As GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        HelpersLanbeVia.RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns, True)
    End Sub

    Protected Sub rGrid_ItemDataBound(ByVal sender As [Object], ByVal e As GridItemEventArgs) Handles rGrid.ItemDataBound
        Dim _dataItem As GridDataItem
        If TypeOf e.Item Is GridDataItem Then
            _dataItem = e.Item
            ' The cell's text is parsed back into a Date and then reformatted with FormatDate.
            Dim _date As Date = _dataItem(_i_CreatedDate).Text
            _dataItem(_i_CreatedDate).Text = HelpersObnorelPublic.Common.FormatDate(_date, True)
        End If
    End Sub
#End Region


    Protected Sub btn_export_Click(sender As Object, e As ImageClickEventArgs) Handles btn_export.Click
        ' Exports the grid's current rows as comma-separated lines with no quoting, so a value
        ' containing a comma would split across columns.
        rGrid.ExportSettings.Csv.EncloseDataWithQuotes = False
        rGrid.ExportSettings.Csv.RowDelimiter = GridCsvDelimiter.NewLine
        rGrid.ExportSettings.Csv.ColumnDelimiter = GridCsvDelimiter.Comma
        rGrid.MasterTableView.ExportToCSV()
    End Sub

#End Region

End Class
