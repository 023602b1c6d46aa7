Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports HelpersObnorelPublic
Imports HelpersObnorelPublic.Common
Imports HelpersLanbeVia
Imports HelpersLanbeVia.RadGrid

''' <summary>
''' Code-behind for the license-key editor page. It shows a three-level grid: license keys, the
''' phone IDs registered to each key, and the logs for each phone. It has a filter bar, a pop-up
''' calendar for changing a key's valid-until date, and row commands to toggle, unregister and
''' delete. Setup runs once from the grid's Init, before Page_Load. Page_Load then registers the
''' Ajax wiring, and NeedDataSource loads one filtered page of data.
''' </summary>
Public Class editor_licensing_licenseKeys
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Holds the GUIDs of expanded master rows as "guid;guid;". Page_Load writes it on postback and
    ''' rGrid_PreRender reads it back after a rebind.
    ''' </summary>
    Protected WithEvents hid_gridExpands As HiddenField
    ''' <summary>
    ''' Client script fills this with the GUID of the key whose calendar icon was clicked.
    ''' rCal_ValidUntil_SelectionChanged reads it from the posted form.
    ''' </summary>
    Protected WithEvents hid_guid As HiddenField
    Protected WithEvents rCal_ValidUntil As RadCalendar
    Protected WithEvents div_datePicker As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents lbl_FilterSchemes As Label
    Protected WithEvents dd_FilterSchemes As DropDownList
    Protected WithEvents lbl_FilterCustomerNumber As Label
    Protected WithEvents tBox_FilterCustomerNumber As TextBox
    Protected WithEvents lbl_FilterInvoiceNumber As Label
    Protected WithEvents tBox_FilterInvoiceNumber As TextBox
    Protected WithEvents lbl_FilterLicenseKey As Label
    Protected WithEvents tBox_FilterLicenseKey As TextBox
    Protected WithEvents lbl_FilterPhoneID As Label
    Protected WithEvents tBox_FilterPhoneID As TextBox
    Protected WithEvents rad_TestKey As RadioButtonList
    Protected WithEvents btn_FilterSet As ImageButton
    Protected WithEvents btn_FilterClear As ImageButton
    Protected WithEvents div_filter As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_stats As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid
    ''' <summary>
    ''' Session state for the current agent. It is loaded in _initPage and written back to the
    ''' session in Page_Unload.
    ''' </summary>
    Protected vars As SessionVars
    ''' <summary>
    ''' Guards _initPage so its work runs once per page instance, even if it is called again.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    Private _rAjaxManager As RadAjaxManager
    Private _rAjaxLoadPanel As RadAjaxLoadingPanel
    Private _rAjaxLoadPanelSmall As RadAjaxLoadingPanel
    'rights
    Private _rightShow As Boolean = False
    Private _rightEdit As Boolean = False
    Private _license As HelpersAutoprov.XLicense.Lic
    ''' <summary>
    ''' Column definitions for the master, phone-ID and log tables. rGrid_Init fills them, and they
    ''' are reused in rGrid_ColumnCreated to finish each table's generated columns.
    ''' </summary>
    Private _gridCols As New List(Of HelpersLanbeVia.RadGrid.GridColumn)
    Private _gridColsP As New List(Of HelpersLanbeVia.RadGrid.GridColumn)
    Private _gridColsL As New List(Of HelpersLanbeVia.RadGrid.GridColumn)

    ''' <summary>
    ''' Each of these names does two jobs. It names a table in the data set returned by
    ''' GetLicenseKeys, and it is the DataMember that tells the grid's table views apart in the
    ''' event handlers.
    ''' </summary>
    Private Const _dmLicenseKeys As String = "LicenseKeys"
    Private Const _dmPhoneIDs As String = "PhoneIDs"
    Private Const _dmLogs As String = "Logs"
    Private Const _dmSchemes As String = "Schemes"

    'Command Identifiers
    Private Const _c_edit As String = "COMMAND_Edit"
    Private Const _c_setIsActive As String = "COMMAND_SETISACTIVE"
    Private Const _c_unregister As String = "COMMAND_UNREGISTER"
    Private Const _c_delete As String = "COMMAND_DELETE"
    Private Const _c_showErrorLogs As String = "SHOW_ERROR_LOGS"
    'Others dBase Identifiers
    Private Const _i_GUID As String = "GUID"
    Private Const _i_isActive As String = "IsActive"
    Private Const _i_isTestKey As String = "IsTestKey"
    Private Const _i_schemeGUID As String = "SchemeGUID"
    Private Const _i_customerNumber As String = "CustomerNumber"
    Private Const _i_invoiceNumber As String = "InvoiceNumber"
    Private Const _i_licenseDate As String = "LicenseDate"
    Private Const _i_licenseKey As String = "LicenseKey"
    Private Const _i_licenseCounter As String = "LicenseCounter"
    Private Const _i_factor As String = "Factor"
    Private Const _i_createdDate As String = "CreatedDate"
    Private Const _i_validUntil As String = "ValidUntil"
    Private Const _i_phoneId As String = "PhoneId"
    Private Const _i_phoneIdMD5 As String = "PhoneIdMD5"
    Private Const _i_phoneStatusIcon As String = "PhoneStatusIcon"
    Private Const _i_phoneStatus As String = "PhoneStatus"
    Private Const _i_reason As String = "Reason"
    Private Const _i_softwareVersion As String = "SoftwareVersion"
    Private Const _i_localIP As String = "LocalIP"
    Private Const _i_winUser As String = "WinUser"

    ''' <summary>
    ''' Page size set on the master table in rGrid_Init. The filter buttons and paging events take
    ''' the current size from the grid rather than from this constant.
    ''' </summary>
    Private Const pDefaultPageSize As Integer = 20

    'Properties
    Private pFilter As Structures.Licensing.Filter
    Private _t_pageTitle As String
    Private _t_istestKeyFalse As String
    Private _t_istestKeyTrue As String
    Private _t_addNew As String
    Private _t_edit As String
    Private _t_showErrorLogs As String
    Private _t_setActivated As String
    Private _t_setDesactivated As String
    Private _t_delete As String
    Private _t_duplicate As String
    Private _a_duplicate As String
    Private _t_restore As String
    Private _t_remove As String
    Private _a_delete As String
    Private _a_remove As String
    Private _a_dataSaved As String
    Private _t_noRecords As String
    Private _h_SchemeGUID As String
    Private _h_isActive As String
    Private _h_customerNumber As String
    Private _h_invoiceNumber As String
    Private _h_licenseDate As String
    Private _h_validUntil As String
    Private _h_licenseKey As String
    Private _h_licenseCounter As String
    Private _h_createdDate As String
    Private _h_phoneId As String
    Private _h_phoneIdMD5 As String
    Private _h_phoneStatus As String
    Private _h_reason As String
    Private _h_softwareVersion As String
    Private _h_localIP As String
    Private _h_winUser As String
    Private _t_unregister As String
    Private _a_unregister As String
    ''' <summary>
    ''' Decides whether the edit column is shown. It is set in _initPage from the license's customer
    ''' GUID and the agent type.
    ''' </summary>
    Private _IsWwwMyProvisioningSuperAdmin As Boolean = False
    ''' <summary>
    ''' CSS class shared by the calendar icons rendered in rGridItemDataBound and the click handler
    ''' that LoadJS attaches by this class.
    ''' </summary>
    Private Const _css_EditValidUntil As String = "css_edit_valid_until"


    ''' <summary>
    ''' One-time setup called from rGrid_Init. Grid Init fires before the page's Load, so session,
    ''' rights, labels and Ajax controls are ready when Page_Load calls LoadAjax. Order inside
    ''' matters: LoadLabels needs vars.Language, and LoadJS and the grid columns use the loaded
    ''' strings.
    ''' </summary>
    Private Sub _initPage()
        If Not _pageInitialized Then
            _pageInitialized = True
            '-------------------------------------
            vars = CType(Session("SessionVariables"), SessionVars)
            ' With no session object, or an agent whose GUID is empty, the request is sent to the
            ' error page. Redirect with only a URL ends the response, so the lines below do not
            ' run for that request.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then
                Response.Redirect("../../editor/builder/error.aspx")
            End If
            _license = CType(Application("AppVarName_License"), HelpersAutoprov.XLicense.Lic)
            With vars.agent
                ' Each flag needs both the license's Licensing.Enabled and the agent's right
                ' number. With licensing disabled, both are False whatever the agent's rights are.
                _rightShow = CBool(_license.Licensing.Enabled And PageRights.HasRight(vars.agent, 121))
                _rightEdit = CBool(_license.Licensing.Enabled And PageRights.HasRight(vars.agent, 122))
                ' Both flags are passed together with the message text for a denied agent.
                PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
            End With
            _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, vars.agent.AgentType)

            ' LoadLabels must run before rGrid_Init builds the columns below, because headers and
            ' tooltips come from the fields it fills.
            LoadLabels()
            '--
            Helpers.Common.SetPageTitle(_t_pageTitle)
            LoadJS()
            '-------------------------------------
            _rAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
            _rAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
            _rAjaxLoadPanelSmall = CType(Master.FindControl("rAjaxLoadPanelSmall"), RadAjaxLoadingPanel)
        End If
    End Sub

    ''' <summary>
    ''' LoadAjax runs on every request, because Ajax settings added in code are not kept between
    ''' requests. Filter controls are filled only on the first load; after that, list items come
    ''' back from view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadAjax()
        If Not IsPostBack Then
            LoadObjects()
        Else
            Dim gridExpands As New System.Text.StringBuilder
            ' On postback, this records which master rows were expanded before any rebind can
            ' collapse them. Only top-level items are read, so expanded phone rows are not
            ' tracked.
            For Each vItem As Telerik.Web.UI.GridDataItem In Me.rGrid.MasterTableView.Items 'for nested views, items can fail
                If vItem.Expanded Then
                    gridExpands.AppendFormat("{0};", GetKeyValue(vItem, _i_GUID))
                End If
            Next
            hid_gridExpands.Value = gridExpands.ToString
        End If
    End Sub

    ''' <summary>
    ''' Writes the session object back at the end of every request, so changes to vars made during
    ''' the request are kept.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    ''' <summary>
    ''' Maps Ajax triggers to the controls they refresh. The grid refreshes itself, and the calendar
    ''' and both filter buttons also refresh the grid. The filter buttons refresh div_filter without
    ''' a loading panel, so the cleared or current inputs are redrawn.
    ''' </summary>
    Private Sub LoadAjax()
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rGrid, rGrid, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rCal_ValidUntil, rGrid, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_FilterSet, rGrid, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_FilterClear, rGrid, _rAjaxLoadPanel)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_FilterSet, div_filter, Nothing)
        _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_FilterClear, div_filter, Nothing)
        ' Raises the async postback timeout to 60 seconds, so grid reloads have longer to finish.
        DirectCast(Me.Master.FindControl("sm"), System.Web.UI.ScriptManager).AsyncPostBackTimeout = 60 '1 minut
    End Sub

    Private Sub LoadLabels()
        Dim _rm As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        Const pageName As String = "editor_builder_licensing_licenseKeys"
        Dim prefix As String = ""
        ' Strings are fetched by page name and numeric index. Headers (the True calls) are kept
        ' apart from tooltips and text (the False calls).
        Dim rmString = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 1, False)
        HelpersObnorelPublic.Resources.SetGridStrings(_rm, rmString, _t_addNew, _t_edit, _t_duplicate, _a_duplicate, _t_delete, _a_delete, _t_restore, _t_remove, _a_remove, _t_setActivated, _t_setDesactivated, _a_dataSaved, _t_noRecords)
        _t_pageTitle = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 2, True)
        _t_showErrorLogs = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 5, False)
        _t_istestKeyFalse = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 6, False)
        _t_istestKeyTrue = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 7, False)

        _h_isActive = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 11, True)
        _h_SchemeGUID = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 12, True)
        _h_customerNumber = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 13, True)
        _h_invoiceNumber = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 14, True)
        _h_licenseCounter = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 15, True)
        _h_licenseDate = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 16, True)
        _h_licenseKey = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 17, True)
        _h_validUntil = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 18, True)
        _h_createdDate = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 19, True)
        _h_phoneId = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 20, True)
        _h_phoneIdMD5 = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 21, True)
        _h_phoneStatus = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 22, True)
        _h_reason = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 25, True)
        _h_softwareVersion = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 26, True)
        _h_localIP = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 27, True)
        _h_winUser = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 28, True)
        _t_unregister = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 31, False)
        _a_unregister = HelpersObnorelPublic.Resources.GetString(_rm, pageName, prefix, 32, False)

        ' Each filter button and label gets its own text from the same page resources.
        HelpersObnorelPublic.Resources.GetControlString(_rm, pageName, prefix, True, btn_FilterSet)
        HelpersObnorelPublic.Resources.GetControlString(_rm, pageName, prefix, True, btn_FilterClear)
        HelpersObnorelPublic.Resources.GetControlString(_rm, pageName, prefix, True, lbl_FilterSchemes)
        HelpersObnorelPublic.Resources.GetControlString(_rm, pageName, prefix, True, lbl_FilterCustomerNumber)
        HelpersObnorelPublic.Resources.GetControlString(_rm, pageName, prefix, True, lbl_FilterInvoiceNumber)
        HelpersObnorelPublic.Resources.GetControlString(_rm, pageName, prefix, True, lbl_FilterLicenseKey)
        HelpersObnorelPublic.Resources.GetControlString(_rm, pageName, prefix, True, lbl_FilterPhoneID)
    End Sub

    ''' <summary>
    ''' Runs only on the first GET. It sets the filter icons, the client check, the scheme list and
    ''' the test-key radios; postbacks restore these from view state.
    ''' </summary>
    Private Sub LoadObjects()
        btn_FilterSet.ImageUrl = Consts.URLs.Images.Icons.x16.filter
        btn_FilterClear.ImageUrl = Consts.URLs.Images.Icons.x16.filter_
        '--
        Dim ctrlIds As String() = {dd_FilterSchemes.ClientID, _
                                   tBox_FilterCustomerNumber.ClientID, _
                                   tBox_FilterInvoiceNumber.ClientID, _
                                   tBox_FilterLicenseKey.ClientID, _
                                   tBox_FilterPhoneID.ClientID, _
                                   rad_TestKey.ClientID}
        ' Client guard on the filter button. The postback goes ahead only if at least one text box
        ' or the scheme list has a non-empty value, or a test-key radio is checked. Clicking with
        ' everything empty does nothing.
        btn_FilterSet.OnClientClick = String.Format("return ($('#{0}').val()>'' || $('#{1}').val()>'' || $('#{2}').val()>'' || $('#{3}').val()>'' || $('#{4}').val()>'' || $('#{5} input[type=radio]:checked').val()!=null)", ctrlIds)

        'FilterSchemes
        Dim dt As DataTable = Queries2.Schemes.getSchemesList(vars.agent.AgentType = HelpersObnorelPublic.Enums.AgentType.SuperAdmin Or vars.agent.AgentType = HelpersObnorelPublic.Enums.AgentType.Queries, vars.agent.Schemes)
        '-- frontier
        For Each dr As DataRow In dt.Select("IsBrand=0")
            dd_FilterSchemes.Items.Add(New ListItem(CStr(dr.Item("Description")), CStr(dr.Item(_i_GUID))))
        Next
        If dt.Select("IsBrand=1").Length > 0 Then
            dd_FilterSchemes.Items.Add(New ListItem(" ----- Brands ----- ", ""))
            '-- brands
            For Each dr As DataRow In dt.Select("IsBrand=1")
                dd_FilterSchemes.Items.Add(New ListItem(CStr(dr.Item("Description")), CStr(dr.Item(_i_GUID))))
            Next
        End If
        ' A blank first entry makes "no scheme" the default. ResetFilterValues selects it by index
        ' 0.
        dd_FilterSchemes.Items.Insert(0, New ListItem("", ""))

        'colVars
        tBox_FilterCustomerNumber.Columns = 16
        tBox_FilterInvoiceNumber.Columns = 16
        tBox_FilterLicenseKey.Columns = 20
        tBox_FilterPhoneID.Columns = 24
        '
        With rad_TestKey
            .CellPadding = 0
            .CellSpacing = 0
            .RepeatDirection = RepeatDirection.Horizontal
            ' Radio values are "0" and "1". SetFilter maps "no radio checked" to -1, so the filter
            ' has three states.
            .Items.Add(New ListItem(_t_istestKeyFalse, CStr(0)))
            .Items.Add(New ListItem(_t_istestKeyTrue, CStr(1)))
        End With
    End Sub

    ''' <summary>
    ''' Builds the page script once per request; it is registered under a fixed key. It holds the
    ''' stats-window opener, the outside-click hide for the date picker, the client-side clearing of
    ''' the filter inputs, and the calendar-icon handler that links the grid cells to
    ''' rCal_ValidUntil. It also defines the global functions called from grid cells.
    ''' </summary>
    Private Sub LoadJS()
        Dim sb As New System.Text.StringBuilder()
        Dim nl As String = Environment.NewLine
        Dim hid_AjaxRequestArgsClientID As String = CType(Master.FindControl("hid_AjaxRequestArgs"), HiddenField).ClientID
        sb.Append(nl & "$(function(){;")

        sb.AppendFormat(nl & "  $('#{0}').click(function(){{ radWin_Open('{1}', '', 1600, 900, null) }});", div_stats.ClientID, "../../editor/licensing/licenseStats.aspx")
        ' Any mouse-up outside div_datePicker hides the picker, so clicking anywhere else closes
        ' it.
        sb.Append(nl & "        $(document).mouseup(function(e){")
        sb.AppendFormat(nl & "      var div_datePicker = $('#{0}');", div_datePicker.ClientID)
        sb.Append(nl & "            if (div_datePicker.has(e.target).length == 0) {")
        sb.Append(nl & "                div_datePicker.hide();")
        sb.Append(nl & "            }")
        sb.Append(nl & "        });")

        ' Clears the scheme list and text boxes in the browser before the postback. The test-key
        ' radios are not touched here; ResetFilterValues clears them on the server.
        sb.AppendFormat(nl & "  $('#{0}').click(function(){{", btn_FilterClear.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').val('');", dd_FilterSchemes.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').val('');", tBox_FilterCustomerNumber.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').val('');", tBox_FilterInvoiceNumber.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').val('');", tBox_FilterLicenseKey.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').val('');", tBox_FilterPhoneID.ClientID)
        sb.Append(nl & "        });")

        ' Binds to every calendar icon that rGridItemDataBound renders. It reads the guid and date
        ' attributes written there, so the attribute names must match on both sides.
        sb.AppendFormat(nl & "  $('.{0}')", _css_EditValidUntil)
        sb.Append(nl & "        .css({'padding-right':'1px', 'cursor':'hand', 'vertical-align':'middle'})")
        sb.Append(nl & "        .click(function() {")
        ' Saves the clicked key's GUID into hid_guid. The picker is then placed just below the
        ' icon and shown.
        sb.AppendFormat(nl & "      $('#{0}').val($(this).attr('guid'))", hid_guid.ClientID)
        sb.AppendFormat(nl & "      $('#{0}').css({{", div_datePicker.ClientID)
        sb.Append(nl & "                'top':$(this).position().top + $(this).height(),")
        sb.Append(nl & "                'left':$(this).position().left,")
        sb.Append(nl & "                'position':'absolute'")
        sb.Append(nl & "            }).show();")
        sb.Append(nl & "            var validDate = new Date($(this).attr('validYear'), $(this).attr('validMonth'), $(this).attr('validDay'));")
        sb.Append(nl & "            var licenseDate = new Date($(this).attr('licenseYear'), $(this).attr('licenseMonth'), $(this).attr('licenseDay'));")
        sb.Append(nl & "            var validTriplet = [validDate.getFullYear(), validDate.getMonth(), validDate.getDate()];")
        sb.Append(nl & "            var licenseTripletMin = [licenseDate.getFullYear(), licenseDate.getMonth(), licenseDate.getDate()];")
        sb.Append(nl & "            var licenseTripletMax = [licenseDate.getFullYear(), licenseDate.getMonth() + 1, licenseDate.getDate()];")
        sb.AppendFormat(nl & "      var rCal_ValidUntil = $find('{0}');", rCal_ValidUntil.ClientID)
        ' Autopostback is turned off while the current date is pre-selected, so this selectDates
        ' call does not post back. rCal_ValidUntil_OnDateClick turns it back on before the user's
        ' own pick.
        sb.Append(nl & "            rCal_ValidUntil.set_autoPostBack(false);")
        sb.Append(nl & "            rCal_ValidUntil.selectDates([validTriplet]) ;")
        sb.Append(nl & "        });")
        sb.Append(nl & "});")

        ' Client handler wired in rCal_ValidUntil_Init. It enables autopostback so the user's date
        ' click posts back to SelectionChanged, then hides the picker.
        sb.Append(nl & "function rCal_ValidUntil_OnDateClick(sender, eventArgs) {")
        sb.Append(nl & "        sender.set_autoPostBack(true);")
        sb.AppendFormat(nl & "  $('#{0}').hide();", div_datePicker.ClientID)
        sb.Append(nl & "}")

        ' Called from the edit icon's click. It first puts the grid's UniqueID into the master
        ' page's hidden Ajax-args field, then opens the single-key editor in a window, passing the
        ' grid.
        sb.Append(nl & "function editLicenseKey(guid){")
        sb.AppendFormat(nl & "$('#{0}').val('{1}');", hid_AjaxRequestArgsClientID, rGrid.UniqueID)
        sb.AppendFormat(nl & "radWin_Open('{0}'+guid, '{1}', 720, null, $('#{2}'));", "../../editor/licensing/licenseKey.aspx?guid=", _t_edit, rGrid.ClientID)
        sb.Append(nl & "}")

        ' Called from the logs icon. The raw key goes in the URL and the formatted key in the
        ' window title.
        sb.Append(nl & "function showErrorLogs(key, formatedKey){")
        sb.AppendFormat(nl & "radWin_Open('{0}'+key, '{1} '+formatedKey, 880, null, $('#{2}'));", "../../editor/licensing/licenseErrorLogs.aspx?key=", _t_showErrorLogs, rGrid.ClientID)
        sb.Append(nl & "}")
        System.Web.UI.ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType, "js_editor_licensing_license_keys", sb.ToString(), True)
    End Sub

    ''' <summary>
    ''' Builds pFilter from the posted form values read directly by UniqueID, not from control
    ''' properties, together with the page index and size the caller supplies.
    ''' </summary>
    Private Sub SetFilter(pageIndex As Integer, pageSize As Integer)
        Dim selectedSC As String = Request.Form(dd_FilterSchemes.UniqueID)
        Dim customerNumber As String = Request.Form(tBox_FilterCustomerNumber.UniqueID)
        Dim invoiceNumber As String = Request.Form(tBox_FilterInvoiceNumber.UniqueID)
        Dim licensekey As String = Request.Form(tBox_FilterLicenseKey.UniqueID)
        Dim phoneId As String = Request.Form(tBox_FilterPhoneID.UniqueID)
        ' No checked radio posts no value, which maps to -1. Otherwise the posted "0" or "1"
        ' becomes 0 or 1.
        Dim isTestKey = If(Request.Form(rad_TestKey.UniqueID) IsNot Nothing, CInt(Request.Form(rad_TestKey.UniqueID)), -1)

        pFilter = New Structures.Licensing.Filter(selectedSC, customerNumber, invoiceNumber, licensekey, phoneId, isTestKey, pageIndex, pageSize)
    End Sub

    ''' <summary>
    ''' Creates a filter holding only the grid's current page size and clears every filter input on
    ''' the server. This covers the test-key radios, which the client clear script leaves alone.
    ''' </summary>
    Private Sub ResetFilterValues()
        pFilter = New Structures.Licensing.Filter(rGrid.MasterTableView.PageSize)
        dd_FilterSchemes.SelectedIndex = 0
        tBox_FilterCustomerNumber.Text = ""
        tBox_FilterInvoiceNumber.Text = ""
        tBox_FilterLicenseKey.Text = ""
        tBox_FilterPhoneID.Text = ""
        rad_TestKey.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Configured in code so the calendar never posts back on its own. Postback is switched on only
    ''' from the client date-click handler.
    ''' </summary>
    Protected Sub rCal_ValidUntil_Init(sender As Object, e As EventArgs) Handles rCal_ValidUntil.Init
        With Me.rCal_ValidUntil
            .Skin = "Default"
            .RenderMode = RenderMode.Lightweight
            .AutoPostBack = False
            .EnableMultiSelect = False
            .ClientEvents.OnDateClick = "rCal_ValidUntil_OnDateClick"
        End With
    End Sub

    ''' <summary>
    ''' Builds the whole grid structure on each request. It runs _initPage first, because the column
    ''' headers, edit rights and super-admin flag used below come from there.
    ''' </summary>
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        _initPage()
        '-- grid style
        HelpersLanbeVia.RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)

        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        '----------

        HelpersLanbeVia.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        HelpersLanbeVia.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersLanbeVia.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersLanbeVia.RadGrid.ImgURLCancel = "ico16_cancel.png"

        With rGrid.MasterTableView
            ' The data keys are read later through GetKeyValue and DataKeyValues. GUID is the
            ' command target, IsActive drives the toggle, LicenseKey links to phone rows, and both
            ' dates feed the calendar icon.
            .DataKeyNames = {_i_GUID, _i_isActive, _i_isTestKey, _i_licenseKey, _i_licenseDate, _i_validUntil}
            .DataMember = _dmLicenseKeys
            .AllowPaging = True
            ' Custom paging: the grid does not slice the rows itself. NeedDataSource passes the
            ' page index and size in the filter, and VirtualItemCount supplies the total for the
            ' pager.
            .AllowCustomPaging = True
            .PageSize = pDefaultPageSize
            .PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
            .PagerStyle.Position = GridPagerPosition.Top
            ' Child tables are rendered with the page and expanded in the browser, so expanding a
            ' row needs no server round trip.
            .HierarchyLoadMode = GridChildLoadMode.Client
        End With

        'master
        With Me.rGrid
            .ShowGroupPanel = True
            .MasterTableView.GroupLoadMode = GridGroupLoadMode.Client
            .MasterTableView.GroupsDefaultExpanded = False
            .GroupingSettings.ShowUnGroupButton = True
            .ClientSettings.AllowDragToGroup = True
        End With 'rGrid

        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_GUID, False))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_isTestKey, False))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_isActive, False))
        ' The toggle column is added with the edit right as its visibility flag. Without the
        ' right, agents cannot switch a key on or off.
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_c_setIsActive, _rightEdit, _h_isActive, 0, GridButtonColumnType.ImageButton, _t_setActivated, "", ""))
        ' The edit column depends on the super-admin flag, not on _rightEdit.
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_c_edit, _IsWwwMyProvisioningSuperAdmin, , 16))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_c_showErrorLogs, True, , 16))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_licenseKey, , _h_licenseKey))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_customerNumber, , _h_customerNumber))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_invoiceNumber, , _h_invoiceNumber))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_licenseCounter, , _h_licenseCounter, 60, HorizontalAlign.Center, HorizontalAlign.Center))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_factor, True, , 40, , HorizontalAlign.Center))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_licenseDate, , _h_licenseDate))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_validUntil, , _h_validUntil))
        ' The scheme column is a lookup column. It shows the Description from the Schemes table,
        ' matched on GUID.
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_schemeGUID, True, _h_SchemeGUID, 0, _dmSchemes, _i_GUID, "Description", HorizontalAlign.NotSet, HorizontalAlign.NotSet))

        '- phones (1 child lvl)
        Dim gridTable_PhoneIDs As New GridTableView(rGrid)
        rGrid.MasterTableView.DetailTables.Add(gridTable_PhoneIDs)
        With gridTable_PhoneIDs
            .DataMember = _dmPhoneIDs
            .DataKeyNames = {_i_GUID, _i_phoneId, _i_phoneStatus, _i_licenseKey}
            .Width = Unit.Percentage(75)
            .HierarchyLoadMode = GridChildLoadMode.Client
            '
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_GUID, False))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_licenseKey, False, _h_licenseKey))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_createdDate, , _h_createdDate))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_phoneId, , _h_phoneId))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_phoneIdMD5, , _h_phoneIdMD5))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_softwareVersion, , _h_softwareVersion))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_localIP, , _h_localIP))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_winUser, , _h_winUser))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_phoneStatusIcon, , , 16, HorizontalAlign.Right, HorizontalAlign.Right))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_phoneStatus, , _h_phoneStatus))
            ' Unregister and delete also depend on the edit right. rGrid_ItemCreated additionally
            ' hides unregister for phones whose status is already 1.
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_c_unregister, _rightEdit, "", 0, GridButtonColumnType.ImageButton, _t_unregister, _a_unregister, "ico16_unregister.png"))
            _gridColsP.Add(New HelpersLanbeVia.RadGrid.GridColumn(_c_delete, _rightEdit, "", 0, GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))
        End With

        '- logs (2 child lvl)
        Dim gridTable_Logs As New GridTableView(rGrid)
        gridTable_PhoneIDs.DetailTables.Add(gridTable_Logs)
        With gridTable_Logs
            .DataMember = _dmLogs
            .DataKeyNames = {_i_phoneId, _i_phoneStatus, _i_reason}
            .Width = Unit.Percentage(100)
            '
            _gridColsL.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_phoneId, False))
            _gridColsL.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_createdDate, , _h_createdDate))
            _gridColsL.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_phoneStatus, , _h_phoneStatus))
            _gridColsL.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_reason, , _h_reason))
        End With

        'columns
        HelpersLanbeVia.RadGrid.RenderTableView(Me.rGrid.MasterTableView, _gridCols)
        HelpersLanbeVia.RadGrid.RenderTableView(gridTable_PhoneIDs, _gridColsP)
        HelpersLanbeVia.RadGrid.RenderTableView(gridTable_Logs, _gridColsL)

        'Relations
        Dim relationField_1 = New Telerik.Web.UI.GridRelationFields With {.MasterKeyField = _i_licenseKey, _
                                                                          .DetailKeyField = _i_licenseKey}
        gridTable_PhoneIDs.ParentTableRelation.Add(relationField_1)

        Dim relationField_2 = New Telerik.Web.UI.GridRelationFields With {.MasterKeyField = _i_phoneId, _
                                                                          .DetailKeyField = _i_phoneId}
        gridTable_Logs.ParentTableRelation.Add(relationField_2)

    End Sub

    ''' <summary>
    ''' Fetches the data set for every table in one call. On the first load the filter is reset. On
    ''' later binds it is built from the form only if no event handler already set pFilter in this
    ''' request.
    ''' </summary>
    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        '--
        Dim recCount As Integer = 0
        If e.RebindReason = GridRebindReason.InitialLoad Then
            ResetFilterValues()
        ElseIf pFilter Is Nothing Then
            SetFilter(rGrid.MasterTableView.CurrentPageIndex, rGrid.MasterTableView.PageSize)
        End If
        ' recCount goes into the query call and is then used as the virtual item count. With
        ' custom paging, the pager uses that count to work out the number of pages, for example 45
        ' rows at size 20 gives 3 pages.
        rGrid.DataSource = Queries2.Licensing.GetLicenseKeys(recCount, _dmLicenseKeys, _dmPhoneIDs, _dmLogs, _dmSchemes, pFilter)
        rGrid.MasterTableView.VirtualItemCount = recCount
    End Sub

    ''' <summary>
    ''' Re-expands the master rows recorded in Page_Load, which keeps them open across rebinds.
    ''' GUIDs that are no longer on the current page are skipped.
    ''' </summary>
    Protected Sub rGrid_PreRender(sender As Object, e As EventArgs) Handles rGrid.PreRender
        '--
        Dim expandedGriIds() As String = Split(hid_gridExpands.Value, ";")
        Dim expandedGridItem As GridDataItem
        For Each gridID As String In expandedGriIds
            If gridID > "" Then
                expandedGridItem = rGrid.MasterTableView.FindItemByKeyValue(_i_GUID, gridID)
                If expandedGridItem IsNot Nothing Then
                    expandedGridItem.Expanded = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Called for each generated column in any table, so the owning table is identified by its
    ''' DataMember. The matching definition list is then applied to finish the column.
    ''' </summary>
    Protected Sub rGrid_ColumnCreated(sender As Object, e As GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        If e.OwnerTableView.DataMember = _dmLicenseKeys Then
            '-----------------------------------------------------------------------
            RenderColumnCreated(_gridCols, e.OwnerTableView.Columns, True)
            ' On the master table, grouping stays allowed except on the toggle, key, counter and
            ' date columns.
            e.OwnerTableView.Columns.FindByUniqueNameSafe(_c_setIsActive).Groupable = False
            e.OwnerTableView.Columns.FindByUniqueNameSafe(_i_licenseKey).Groupable = False
            e.OwnerTableView.Columns.FindByUniqueNameSafe(_i_licenseCounter).Groupable = False
            e.OwnerTableView.Columns.FindByUniqueNameSafe(_i_licenseDate).Groupable = False
            e.OwnerTableView.Columns.FindByUniqueNameSafe(_i_validUntil).Groupable = False
            '--
        ElseIf e.OwnerTableView.DataMember = _dmPhoneIDs Then
            '-----------------------------------------------------------------------
            RenderColumnCreated(_gridColsP, e.OwnerTableView.Columns, True)
            ' Both child tables allow no grouping on any column.
            For Each col As Telerik.Web.UI.GridColumn In e.OwnerTableView.Columns
                col.Groupable = False
            Next
            '--
        ElseIf e.OwnerTableView.DataMember = _dmLogs Then
            '-----------------------------------------------------------------------
            RenderColumnCreated(_gridColsL, e.OwnerTableView.Columns, True)
            For Each col As Telerik.Web.UI.GridColumn In e.OwnerTableView.Columns
                col.Groupable = False
            Next
            '---
        End If
    End Sub

    ''' <summary>
    ''' ItemCreated also runs when items are rebuilt from view state, so the unregister button stays
    ''' hidden on postbacks without a rebind.
    ''' </summary>
    Protected Sub rGrid_ItemCreated(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemCreated
        If TypeOf e.Item Is GridDataItem Then
            Dim item As GridDataItem = CType(e.Item, GridDataItem)
            If item.OwnerTableView.DataMember = _dmPhoneIDs Then
                Dim phoneStatus As Integer = CType(GetKeyValue(item, _i_phoneStatus), Integer)
                ' Status 1 is the value the unregister command writes, so a phone already in that
                ' state shows no unregister button. The checks make sure the button column exists
                ' and holds an ImageButton.
                If phoneStatus = 1 AndAlso _
                   item(_c_unregister).HasControls AndAlso _
                   TypeOf item(_c_unregister).Controls(0) Is ImageButton Then
                    Dim btnUnregister As ImageButton = CType(item(_c_unregister).Controls(0), ImageButton)
                    btnUnregister.Visible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rows in edit mode are left out, so only display rows get the HTML built in
    ''' rGridItemDataBound.
    ''' </summary>
    Protected Sub rGrid_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemDataBound
        'Total only once called. if confirmation alert is being presenting then triggered twice
        If TypeOf e.Item Is GridDataItem Then
            Dim dItem As GridDataItem = CType(e.Item, GridDataItem)
            If Not dItem.IsInEditMode Then
                rGridItemDataBound(dItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles grid commands for both levels. The target GUID comes from the clicked row's own
    ''' table view: a license key's GUID for the toggle, a phone record's GUID for unregister and
    ''' delete. The grid is rebound only when the database reports a change.
    ''' </summary>
    Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim hasChange As Boolean = False
        Dim keyString As String = ""
        ' Header, pager and other non-data items have ItemIndex -1 and leave keyString empty.
        If e.Item IsNot Nothing AndAlso e.Item.ItemIndex > -1 Then
            keyString = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_GUID), String)
        End If
        Select Case e.CommandName
            Case _c_edit
                ' The edit command only clears insert mode. Editing itself happens in the window
                ' opened by editLicenseKey.
                e.Item.OwnerTableView.IsItemInserted = False
            Case _c_setIsActive
                ' Flips 0 and 1: (0+1) Mod 2 = 1 and (1+1) Mod 2 = 0.
                Dim newIsActive As Integer = CInt((CDbl(GetKeyValue(e.Item, _i_isActive)) + 1) Mod 2)
                hasChange = Queries2.Common.SetSingleValue(AutoprovConsts.dbTables.LicenseKeys, keyString, _i_isActive, newIsActive)

            Case _c_unregister
                ' Sets the phone's status to 1, the same value that rGrid_ItemCreated uses to hide
                ' the unregister button.
                hasChange = Queries2.Common.SetSingleValue(AutoprovConsts.dbTables.PhoneIds, keyString, _i_phoneStatus, 1)

            Case _c_delete
                ' The phone row is deleted first. Only when that succeeds is
                ' SetLicensePhoneIdDelete called with the GUID, license key and phone ID taken
                ' from the row's data keys.
                If Queries2.Common.DELETE_FROM_TABLE("editor_licensing_licenseKeys.rGrid_ItemCommand()" _
                                                , AutoprovConsts.dbTables.PhoneIds, keyString, _i_GUID) Then
                    Dim phoneId As String = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_phoneId), String)
                    Dim licenseKey As String = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_licenseKey), String)
                    Queries2.Licensing.SetLicensePhoneIdDelete(keyString, licenseKey, phoneId)
                    hasChange = True
                End If

        End Select
        If hasChange Then
            e.Item.OwnerTableView.OwnerGrid.Rebind()
        End If
    End Sub

    ''' <summary>
    ''' Turns raw field values into display HTML. A license-key row gets the active toggle, edit
    ''' icon, formatted key, filter highlights, factor text, calendar icon and logs icon. Phone and
    ''' log rows get status names and icons. The page-level pFilter must already be set, which
    ''' NeedDataSource ensures before binding.
    ''' </summary>
    Private Sub rGridItemDataBound(dItem As GridDataItem)
        If dItem.OwnerTableView.DataMember = _dmLicenseKeys Then
            '-------------------------------------
            Dim keyString As String = GetKeyValue(dItem, _i_GUID)
            Dim licenseKey As String = GetKeyValue(dItem, _i_licenseKey)
            Dim dCustomerNumber As String
            Dim dInvoiceNumber As String
            Dim dLicenseKeyFormated As String
            Dim dFactor As Double
            '------
            SetActivateButton(dItem, _c_setIsActive, _i_isActive, Consts.URLs.Images.Icons.x16.true_false, _t_setActivated, _t_setDesactivated, _rAjaxManager, _rAjaxLoadPanelSmall)
            dItem(_c_edit).Text = HTML.ImageTag(Consts.URLs.Images.Icons.x16.edit, _t_edit, String.Format("return editLicenseKey('{0}')", keyString))
            '-- visual
            dItem(_i_licenseCounter).Text = Format(CInt(dItem(_i_licenseCounter).Text), "00")
            ' Spaces in the scheme name become non-breaking spaces, which keeps the name on one
            ' line.
            dItem(_i_schemeGUID).Text = Replace(dItem(_i_schemeGUID).Text, " ", "&nbsp;")
            dCustomerNumber = dItem(_i_customerNumber).Text
            dInvoiceNumber = dItem(_i_invoiceNumber).Text
            ' The key is formatted for display. The raw value is kept in licenseKey for the logs
            ' URL.
            dLicenseKeyFormated = AutoprovLibs.v1.JugglerLicenser.Formating.FormatCode(licenseKey)
            dItem(_i_licenseKey).Text = dLicenseKeyFormated
            '
            'filtering
            '
            If pFilter.CustomerNumber > "" Then
                Dim encCustomerNumber As String = System.Web.HttpUtility.HtmlEncode(pFilter.CustomerNumber)
                dItem(_i_customerNumber).Text = Replace(dCustomerNumber, encCustomerNumber, String.Format("<span class=""{0}"">{1}</span>", "filterResultCuNr", encCustomerNumber))
            End If
            If pFilter.InvoiceNumber > "" Then
                Dim encInvoiceNumber As String = System.Web.HttpUtility.HtmlEncode(pFilter.InvoiceNumber)
                dItem(_i_invoiceNumber).Text = Replace(dInvoiceNumber, encInvoiceNumber, String.Format("<span class=""{0}"">{1}</span>", "filterResultInvNr", encInvoiceNumber))
            End If
            If pFilter.LicenseKey > "" Then
                ' The key filter is upper-cased before matching, so lower-case input still
                ' highlights within the formatted key.
                Dim encLicenseKey As String = System.Web.HttpUtility.HtmlEncode(pFilter.LicenseKey.ToUpper)
                dItem(_i_licenseKey).Text = Replace(dLicenseKeyFormated, encLicenseKey, String.Format("<span class=""{0}"">{1}</span>", "filterResultLicenseKey", encLicenseKey))
            End If

            'nachkonfiguration
            'x0.00
            dFactor = CDbl(dItem(_i_factor).Text)
            If IsNumeric(dFactor) Then
                dFactor = HelpersObnorelPublic.Common.StringToDouble(CStr(dFactor))
                dItem(_i_factor).Text = String.Format("(x{0})", HelpersObnorelPublic.Formatting.FormatDouble(CDbl(dFactor), 2))
            End If

            'licence dates
            Dim dValidUntil As Date = CDate(GetKeyValue(dItem, _i_validUntil))
            ' A valid-until year of 1899 is shown as the infinity sign, and that row gets no
            ' calendar icon, so its date cannot be edited here.
            If dValidUntil.Year = 1899 Then
                dItem(_i_validUntil).Text = "&infin;"
            Else
                Dim dLicenseDate As Date = CDate(GetKeyValue(dItem, _i_licenseDate))
                Dim sb As New Text.StringBuilder()
                ' Builds the calendar icon whose attributes the LoadJS click handler reads: class,
                ' guid, and the valid-until and license dates split into year, month and day. The
                ' formatted date follows the icon.
                sb.Append("<img")
                sb.AppendFormat(" src=""{0}""", Consts.URLs.Images.Icons.x12.calendar)
                sb.AppendFormat(" alt=""{0}""", _t_edit)
                sb.AppendFormat(" title=""{0}""", _t_edit)
                sb.AppendFormat(" class=""{0}""", _css_EditValidUntil)
                sb.AppendFormat(" guid=""{0}""", keyString)
                sb.AppendFormat(" validYear=""{0}""", dValidUntil.Year)
                sb.AppendFormat(" validMonth=""{0}""", dValidUntil.Month)
                sb.AppendFormat(" validDay=""{0}""", dValidUntil.Day)
                sb.AppendFormat(" licenseYear=""{0}""", dLicenseDate.Year)
                sb.AppendFormat(" licenseMonth=""{0}""", dLicenseDate.Month)
                sb.AppendFormat(" licenseDay=""{0}""", dLicenseDate.Day)
                sb.AppendFormat(" />{0}", HelpersObnorelPublic.Formatting.FormatDate(dValidUntil, vars.Language, False, False, False, True))
                dItem(_i_validUntil).Text = sb.ToString
            End If

            'logs
            dItem(_c_showErrorLogs).Text = HTML.ImageTag(Consts.URLs.Images.Icons.x16.logs, _t_showErrorLogs, String.Format("return showErrorLogs('{0}','{1}')", licenseKey, dLicenseKeyFormated))

            '-------------------------------------
        ElseIf dItem.OwnerTableView.DataMember = _dmPhoneIDs Then 'phones
            '-------------------------------------
            Dim phoneStatus As AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus = CType(CInt(GetKeyValue(dItem, _i_phoneStatus)), AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus)
            Dim phone As String = dItem(_i_phoneId).Text
            ' The MD5 column is computed here from the phone ID text, not read from the data.
            Dim phoneId_MD5 As String = Crypt.MD5.MD5Hash(phone)
            dItem(_i_phoneStatus).Text = System.Enum.GetName(GetType(AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus), phoneStatus)
            dItem(_i_phoneStatusIcon).Text = HTML.ImageTag(String.Format(Consts.URLs.Images.Icons.x16.true_false, (phoneStatus = AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus.Ok).ToString.ToLower))
            dItem(_i_phoneIdMD5).Text = phoneId_MD5

            '-- filtering
            If pFilter.PhoneID > "" Then
                Dim encPhoneID As String = System.Web.HttpUtility.HtmlEncode(pFilter.PhoneID)
                dItem(_i_phoneId).Text = Replace(phone, encPhoneID, String.Format("<span class=""{0}"">{1}</span>", "filterResultPhoneId", encPhoneID))
                dItem(_i_phoneIdMD5).Text = Replace(phoneId_MD5, encPhoneID, String.Format("<span class=""{0}"">{1}</span>", "filterResultPhoneId", encPhoneID))
            End If
            ' This runs after highlighting, so hyphens inside highlighted text are converted too.
            dItem(_i_phoneId).Text = Replace(dItem(_i_phoneId).Text, "-", "&#45;")

            '-------------------------------------
        ElseIf dItem.OwnerTableView.DataMember = _dmLogs Then 'logs
            '-------------------------------------
            Dim phoneStatus As AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus = CType(CInt(GetKeyValue(dItem, _i_phoneStatus)), AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus)
            ' The status and reason codes are shown by enum name. The status is colored green for
            ' Ok and red otherwise.
            Dim reason As HelpersAutoprov.Enums.RegUnregReason = CType(CInt(GetKeyValue(dItem, _i_reason)), HelpersAutoprov.Enums.RegUnregReason)
            Dim phone As String = dItem(_i_phoneId).Text
            dItem(_i_phoneStatus).Text = System.Enum.GetName(GetType(AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus), phoneStatus)
            dItem(_i_reason).Text = System.Enum.GetName(GetType(HelpersAutoprov.Enums.RegUnregReason), reason)
            dItem(_i_phoneStatus).Style.Add("color", CStr(IIf(phoneStatus = AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus.Ok, "green", "red")))
            '
        End If
    End Sub

    'events
    Protected Sub btn_FilterSet_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_FilterSet.Click
        ' A new filter always starts at page 0, keeping the current page size. The explicit Rebind
        ' fetches the data with that filter.
        SetFilter(0, Me.rGrid.MasterTableView.PageSize)
        rGrid.Rebind()
    End Sub

    Protected Sub btn_FilterClear_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_FilterClear.Click
        ' Clears both pFilter and the inputs. The Ajax setting on div_filter redraws the cleared
        ' controls.
        ResetFilterValues()
        rGrid.Rebind()
    End Sub

    ''' <summary>
    ''' The posted hid_guid holds the key GUID set by the icon click. The chosen day is stored as
    ''' its last second: day D becomes D plus one day minus one second, which is D at 23:59:59.
    ''' </summary>
    Protected Sub rCal_ValidUntil_SelectionChanged(sender As Object, e As Telerik.Web.UI.Calendar.SelectedDatesEventArgs) Handles rCal_ValidUntil.SelectionChanged
        Dim selectedDates As String = Request.Form(Me.hid_guid.UniqueID)
        Dim selectedDate As Telerik.Web.UI.RadDate = e.SelectedDates(0)
        Dim validUntil As Date = selectedDate.Date.AddDays(1).AddSeconds(-1)
        Queries2.Licensing.SetLicenseValidUntil(selectedDates, validUntil)
        rGrid.Rebind()
    End Sub

    ''' <summary>
    ''' Fires before the grid rebinds. Setting pFilter here with the new page index stops
    ''' NeedDataSource from building it with the old index.
    ''' </summary>
    Protected Sub rGrid_PageIndexChanged(sender As Object, e As GridPageChangedEventArgs) Handles rGrid.PageIndexChanged
        SetFilter(e.NewPageIndex, Me.rGrid.MasterTableView.PageSize)
    End Sub

    Protected Sub rGrid_PageSizeChanged(sender As Object, e As GridPageSizeChangedEventArgs) Handles rGrid.PageSizeChanged
        ' A page-size change returns to page 0 with the new size.
        SetFilter(0, e.NewPageSize)
    End Sub
End Class
