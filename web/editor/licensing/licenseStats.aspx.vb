' Serves the license statistics screen. It checks the session, fills the scheme picker from
' Queries2, and emits three script blocks that together drive a stacked column chart. Picking a
' scheme adds a removable tag, and moving the date slider updates two hidden fields. Both actions
' call rebindDataSource, which reloads the chart from licenseStats.ashx using the scheme GUIDs
' from the tags and the dates from the hidden fields. Server and scripts share state only through
' control client IDs, data-scheme-guid attributes and hidden field values, so renaming any of
' these requires matching changes on both sides.
Imports System.Web
Imports System.Web.UI
Imports Telerik.Web.UI

Public Class editor_licensing_licenseStats
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Holds the selected start and end dates; the server seeds them with defaults and the slider
    ''' script overwrites them.
    ''' </summary>
    Protected WithEvents hid_dateStart As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hid_dateEnd As System.Web.UI.WebControls.HiddenField
    Protected WithEvents div_rangeSlider As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmb_schemes As Telerik.Web.UI.RadComboBox
    Protected WithEvents div_schemes As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_stats As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Loaded from session by InitPage, which redirects when it is absent.
    ''' </summary>
    Protected vars As SessionVars

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' InitPage is called from both the combo box's Init handler and Page_Init, and child controls
    ''' raise Init before the page does, so this flag makes it run only once.
    ''' </summary>
    Private pageInitialized As Boolean = False
    Private Sub InitPage()

        If pageInitialized Then Exit Sub

        pageInitialized = True

        ' A failure reading or casting the session value is ignored, which leaves vars as Nothing
        ' so the check below redirects.
        Try
            vars = Session("SessionVariables")
        Catch : End Try

        If vars Is Nothing OrElse vars.agent.GUID = "" Then
            ' Runs when vars is missing or its agent GUID is an empty string; Response.Redirect
            ' ends the request by default, so the rest of initialization does not run.
            Response.Redirect("../../editor/builder/error.aspx")
        End If

    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        InitPage()

        ' The Kendo and range slider libraries are registered before the inline blocks that call
        ' them.
        HelpersObnorelPublic.Scripts.RegisterFileHeader(Me.Page, "~/js/kendo.all.min.js", "")
        HelpersObnorelPublic.Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoCommon, "")
        HelpersObnorelPublic.Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoSilver, "")

        HelpersObnorelPublic.Scripts.RegisterFileHeader(Me.Page, "~/js/jQAllRangeSliders-min.js", "")
        HelpersObnorelPublic.Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.jQRangeSliders, "")

        ' The functions these blocks define are global, so rebindDataSource from the chart block
        ' can be called by the other blocks at run time.
        LoadJS()
        LoadJS_Slider()
        LoadJS_Chart()

    End Sub

    ''' <summary>
    ''' Runs during the combo box's own Init, before Page_Init, which is why InitPage is also called
    ''' here.
    ''' </summary>
    Protected Sub cmb_schemes_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_schemes.Init
        InitPage()

        With cmb_schemes
            .Label = "Schemes:"
            .DataSource = Queries2.Licensing.Stats.GetSchemes
            .DataValueField = "SchemeGUID"
            .DataTextField = "Description"
            ' The blank item is inserted after DataBind so binding does not discard it; the client
            ' handler returns early on its empty value, so choosing it adds no tag.
            .DataBind()
            ' This must match the function name emitted in LoadJS.
            .OnClientSelectedIndexChanging = "cmb_schemes_OnClientSelectedIndexChanging"
            .Items.Insert(0, New RadComboBoxItem("", ""))
        End With
    End Sub

    Private Sub LoadJS()

        Dim sb As New System.Text.StringBuilder
        Dim crlf As String = System.Environment.NewLine


        ' The client handler ignores the blank item and skips a scheme that already has a tag.
        ' Otherwise it appends a tag div carrying the GUID in data-scheme-guid, adds a remove
        ' button, and reloads the chart.
        sb.Append(crlf & "function cmb_schemes_OnClientSelectedIndexChanging(sender, eventArgs) {")
        sb.Append(crlf & "        var schemeGUID = eventArgs.get_item().get_value();")
        sb.Append(crlf & "        if ( schemeGUID=='' ) return;")
        sb.Append(crlf & "        var schemeExists = false;")
        ' Doubled braces in AppendFormat produce a single literal brace in the script.
        sb.AppendFormat(crlf & "  $('#{0} .div_scheme').each(function(){{", div_schemes.ClientID)
        sb.Append(crlf & "            if ( $(this).attr('data-scheme-guid')==schemeGUID ) {schemeExists=true; return};")
        sb.Append(crlf & "        });")
        sb.Append(crlf & "        if ( schemeExists ) return;")
        sb.Append(crlf & "        var schemeDesc = eventArgs.get_item().get_text();")
        sb.Append(crlf & "        var divRemove = $('<div/>')")
        sb.Append(crlf & "                            .addClass('div_remove')")
        ' Removing a tag also reloads the chart, so the series match the remaining tags.
        sb.Append(crlf & "                            .click(function(){ $(this).parent().remove(); rebindDataSource(); })")
        sb.Append(crlf & "        var divScheme = $('<div/>')")
        sb.Append(crlf & "                            .addClass('div_scheme')")
        sb.Append(crlf & "                            .html(schemeDesc)")
        sb.Append(crlf & "                            .attr('data-scheme-guid', schemeGUID)")
        sb.Append(crlf & "                            .append(divRemove)")
        sb.AppendFormat(crlf & "                      .appendTo($('#{0}'));", div_schemes.ClientID)
        sb.Append(crlf & "        rebindDataSource();")
        sb.Append(crlf & "}")

        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "js_editor_licensing_licenseStats")

    End Sub

    Private Sub LoadJS_Slider()

        Dim sb As New System.Text.StringBuilder
        Dim crlf As String = System.Environment.NewLine

        ' The slider can reach one year back, with the lower bound snapped to the first day of
        ' that month; the default selection runs from one month ago to today.
        Dim dateMin As Date = Today.AddYears(-1)
        Dim dateMax As Date = Today
        Dim dateDefaultMin As Date = Today.AddMonths(-1)
        Dim dateDefaultMax As Date = Today

        ' The hidden fields start with the default range, so the first chart load uses it before
        ' the slider is ever moved.
        hid_dateStart.Value = HelpersObnorelPublic.Common.MySqlDate(dateDefaultMin, False)
        hid_dateEnd.Value = HelpersObnorelPublic.Common.MySqlDate(dateDefaultMax, False)

        sb.Append(crlf & "$(function(){")
        sb.AppendFormat(crlf & "  $('#{0}').dateRangeSlider({{", div_rangeSlider.ClientID)
        sb.Append(crlf & "            bounds:{")
        ' JavaScript Date months count from zero, so Month - 1 is passed; for example, .NET month
        ' 3 becomes 2.
        sb.AppendFormat(crlf & "          min: new Date({0}, {1}, {2}),", dateMin.Year, dateMin.Month - 1, 1)
        sb.AppendFormat(crlf & "          max: new Date({0}, {1}, {2})", dateMax.Year, dateMax.Month - 1, dateMax.Day)
        sb.Append(crlf & "            },")
        sb.Append(crlf & "            defaultValues:{")
        sb.AppendFormat(crlf & "          min: new Date({0}, {1}, {2}),", dateDefaultMin.Year, dateDefaultMin.Month - 1, dateDefaultMin.Day)
        sb.AppendFormat(crlf & "          max: new Date({0}, {1}, {2})", dateDefaultMax.Year, dateDefaultMax.Month - 1, dateDefaultMax.Day)
        sb.Append(crlf & "            },")
        sb.Append(crlf & "            step:{")
        sb.Append(crlf & "                days: 1")
        sb.Append(crlf & "            },")
        sb.Append(crlf & "            formatter:function(val){")
        sb.Append(crlf & "                var days = val.getDate(), month = val.getMonth()+1, year = val.getFullYear();")
        sb.Append(crlf & "                return days +'.'+ month +'.'+ year;")
        sb.Append(crlf & "            }")
        sb.Append(crlf & "        });")
        ' After each completed slider change, both hidden fields are rewritten with formatDate and
        ' the chart reloads.
        sb.AppendFormat(crlf & "  $('#{0}').on('valuesChanged', function(e,data) {{", div_rangeSlider.ClientID)
        sb.AppendFormat(crlf & "      $('#{0}').val(formatDate(data.values.min));", hid_dateStart.ClientID)
        sb.AppendFormat(crlf & "      $('#{0}').val(formatDate(data.values.max));", hid_dateEnd.ClientID)
        sb.Append(crlf & "            rebindDataSource();")
        sb.Append(crlf & "        });")
        sb.Append(crlf & "});")

        sb.Append(crlf & "function formatDate(date) {")
        ' Produces year-month-day without zero padding; for example, month index 2 and day 5 give
        ' year-3-5.
        sb.Append(crlf & "    return date.getFullYear() +'-'+ parseInt(date.getMonth()+1) +'-'+ date.getDate();")
        sb.Append(crlf & "}")


        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "js_editor_licensing_licenseStats_slider")

    End Sub

    Private Sub LoadJS_Chart()

        Dim sb As New System.Text.StringBuilder
        Dim crlf As String = System.Environment.NewLine

        ' Reading the data source fetches fresh rows, and redraw and refresh then repaint the
        ' chart.
        sb.Append(crlf & "function rebindDataSource() {")
        sb.AppendFormat(crlf & "  $('#{0}').data('kendoChart').dataSource.read();", div_stats.ClientID)
        sb.AppendFormat(crlf & "  $('#{0}').data('kendoChart').redraw();", div_stats.ClientID)
        sb.AppendFormat(crlf & "  $('#{0}').data('kendoChart').refresh();", div_stats.ClientID)
        sb.Append(crlf & "}")


        sb.Append(crlf & "availColors = ['crimson', 'steelblue', 'hotpink', 'dodgerblue', 'coral', 'skyblue', 'darkkhaki', 'cadetblue', 'darkorchid', 'darkturquoise', 'forestgreen', '', '', '', '', '', ''];")
        sb.Append(crlf & "var dataSource = new kendo.data.DataSource({")
        sb.Append(crlf & "    transport: {")
        sb.Append(crlf & "        read: {")
        sb.Append(crlf & "            dataType: 'json',")
        sb.Append(crlf & "            cache: false,")
        ' ResolveUrl turns the relative handler path into a URL the browser can request.
        sb.AppendFormat(crlf & "      url: '{0}',", Me.ResolveUrl("../../handlers/licensing/licenseStats.ashx"))
        sb.Append(crlf & "            data: {")
        ' The data values are functions, so each read picks up the current tags and hidden field
        ' values; tags with GUIDs a and b send schemes as a;b.
        sb.Append(crlf & "                schemes: function() {")
        sb.Append(crlf & "                    var schemes = [];")
        sb.AppendFormat(crlf & "              $('#{0} .div_scheme').each(function(){{ schemes.push($(this).attr('data-scheme-guid')) }});", div_schemes.ClientID)
        sb.Append(crlf & "                    return schemes.join(';')")
        sb.Append(crlf & "                },")
        sb.AppendFormat(crlf & "          date_start: function() {{ return $('#{0}').val() }},", hid_dateStart.ClientID)
        sb.AppendFormat(crlf & "          date_end: function() {{ return $('#{0}').val() }}", hid_dateEnd.ClientID)
        sb.Append(crlf & "            }")
        sb.Append(crlf & "        }")
        sb.Append(crlf & "    },")
        ' Grouping by SchemeGUID splits the rows into one stacked series per scheme.
        sb.Append(crlf & "    group: {")
        sb.Append(crlf & "        field: 'SchemeGUID',")
        sb.Append(crlf & "        name: 'SchemeDescription'")
        sb.Append(crlf & "    },")
        sb.Append(crlf & "    schema: {")
        sb.Append(crlf & "        model: {")
        sb.Append(crlf & "            fields: {")
        sb.Append(crlf & "                LicenseDay: {")
        ' LicenseDay is parsed as a date so the category axis can bucket the rows by day.
        sb.Append(crlf & "                    type: 'date'")
        sb.Append(crlf & "                }")
        sb.Append(crlf & "            }")
        sb.Append(crlf & "        }")
        sb.Append(crlf & "    }")
        sb.Append(crlf & "});")

        sb.Append(crlf & "function dataBound(e) {")
        sb.AppendFormat(crlf & "  var chart = $('#{0}').data('kendoChart');", div_stats.ClientID)
        ' Aims for about 30 axis labels: 90 rows give a step of 3, while fewer than 30 rows give
        ' 0.
        sb.Append(crlf & "        chart.options.categoryAxis.labels.step = parseInt(e.sender.dataSource._data.length / 30 );")
        sb.Append(crlf & "        var series = e.sender.options.series;")
        sb.Append(crlf & "        e.sender.options.seriesColors = availColors;")
        sb.Append(crlf & "}")

        sb.Append(crlf & "function getSchemeDesc(value) {")
        ' Finds the combo box's client object to map a group GUID back to its description; returns
        ' '???' when the combo box or the item is not found.
        sb.AppendFormat(crlf & "  var cmb = $find('{0}');", cmb_schemes.ClientID)
        sb.Append(crlf & "        if (cmb) {")
        sb.Append(crlf & "            var item = cmb.findItemByValue(value);")
        sb.Append(crlf & "            if (item) {")
        sb.Append(crlf & "                return item.get_text();")
        sb.Append(crlf & "            }")
        sb.Append(crlf & "        }")
        sb.Append(crlf & "        return '???'")
        sb.Append(crlf & "}")

        sb.Append(crlf & "function creatChart() {")
        sb.AppendFormat(crlf & "  $('#{0}').kendoChart({{", div_stats.ClientID)
        sb.Append(crlf & "            seriesDefaults: {")
        sb.Append(crlf & "                type: 'column',")
        sb.Append(crlf & "                stack: true,")
        ' A day with no row for a scheme is drawn as a gap.
        sb.Append(crlf & "                missingValues: 'gap'")
        sb.Append(crlf & "            },")
        sb.Append(crlf & "            series: [")
        ' Each group series plots LicenseCounter per LicenseDay and is named by getSchemeDesc; the
        ' tooltip template shows that name as series.name.
        sb.Append(crlf & "                {field: 'LicenseCounter', categoryField: 'LicenseDay', groupNameTemplate: '#= getSchemeDesc(group.value) #'}")
        sb.Append(crlf & "            ],")
        sb.Append(crlf & "            valueAxis: {")
        sb.Append(crlf & "                labels: { format:'{0}', skip:1, step:2 }")
        sb.Append(crlf & "            },")
        sb.Append(crlf & "            categoryAxis: {")
        sb.Append(crlf & "                baseUnit: 'days',")
        sb.Append(crlf & "                labels: { format: 'dd.MM.yyyy', rotation:-60 },")
        sb.Append(crlf & "                crosshair: { visible:true }")
        sb.Append(crlf & "            },")
        sb.Append(crlf & "            tooltip: {")
        sb.Append(crlf & "                visible: true,")
        sb.Append(crlf & "                shared: false,")
        sb.Append(crlf & "                template: '#= series.name #: #= value #'")
        sb.Append(crlf & "            },")
        sb.Append(crlf & "            title: { text: 'Outgoing licenses' },")
        sb.Append(crlf & "            legend: { position: 'bottom' },")
        sb.Append(crlf & "            dataSource: dataSource,")
        sb.Append(crlf & "            dataBound: dataBound")
        sb.Append(crlf & "        });")
        sb.Append(crlf & "}")


        ' The chart is created once the DOM is ready, and binding it to dataSource starts the
        ' first read.
        sb.Append(crlf & "$(function(){")
        sb.Append(crlf & "    creatChart();")
        sb.Append(crlf & "});")

        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "js_editor_licensing_licenseStats_chart")

    End Sub

End Class
