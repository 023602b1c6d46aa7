Imports System.IO

Imports AutoprovConsts
Imports HelpersAutoprov
Imports HelpersObnorelPublic
Imports HelpersLanbeVia
Imports Telerik.Web.UI
Imports Consts

Partial Class editor_phone_params_schemes
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "VARIABLES"
    ''' <summary>
    ''' Session-held state for the signed-in agent. It is loaded in _initPage and written back in
    ''' Page_Unload, so changes made during a request, such as the brand mode or the agent's scheme
    ''' list, carry over to the next request.
    ''' </summary>
    Protected vars As SessionVars
    ''' <summary>
    ''' Guards _initPage so its setup runs once per request. rGrid_Init calls it before Page_Load
    ''' runs.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' Show and edit rights for schemes, both set in _initPage. _rightEdit later decides whether
    ''' the command row and the edit, duplicate, delete and remove columns appear.
    ''' </summary>
    Private _rightShow As Boolean = False
    Private _rightEdit As Boolean = False
    ''' <summary>
    ''' License read from application state. Its flags decide which grid columns show, and it also
    ''' supplies the default poll timer, the brand list and the salt used for the echo link.
    ''' </summary>
    Private _license As XLicense.Lic
    ''' <summary>
    ''' Module flags from the license. Contacts gates the contacts column; ACS provisioning gates
    ''' the ACS detail columns and the detail table width.
    ''' </summary>
    Private _enableContacts As Boolean = False
    Private _enableACSProvisioning As Boolean = False
    ''' <summary>
    ''' Set from the license customer GUID and the agent type, and used only to show or hide the
    ''' per-row brand toggle column.
    ''' </summary>
    Private _IsWwwMyProvisioningSuperAdmin As Boolean = False

    Private Const _modalPopUpID As String = "ajax_popup"
    Private Const _modalEditorID As String = "ajax_editor"
    ''' <summary>
    ''' Column definitions for the master table. rGrid_Init fills the list, and rGrid_ColumnCreated
    ''' applies it to each column the master table creates.
    ''' </summary>
    Private pGridCols As List(Of HelpersLanbeVia.RadGrid.GridColumn) = New List(Of HelpersLanbeVia.RadGrid.GridColumn)
    ''' <summary>
    ''' Column definitions for the per-scheme detail table. rGrid_ColumnCreated applies them when
    ''' the owning table view has no detail tables of its own.
    ''' </summary>
    Private pGridColsBis As List(Of HelpersLanbeVia.RadGrid.GridColumn) = New List(Of HelpersLanbeVia.RadGrid.GridColumn)

    ''' <summary>
    ''' Detail kinds shared with the generated client script. Their integer values, from scheme as 0
    ''' to brandSetups as 9, are emitted both into getUrl, getTitle and showDetails and into each
    ''' row's showDetails calls, so both sides must agree.
    ''' </summary>
    Private Enum enuShowDetailTypes
        scheme
        schemeExtend
        params
        paramsEditor
        accounts
        logs
        contacts
        pollStats
        brandFiles
        brandSetups
    End Enum

    ''' <summary>
    ''' Choices offered in the duplicate dialog; each deeper level copies one more kind of data.
    ''' NotSet is never added as a dialog item.
    ''' </summary>
    Private Enum enuDuplicateSchemeMethod
        NotSet
        Schemes_Params
        Schemes_Params_Groups
        Schemes_Params_Groups_Accounts
    End Enum

    ''' <summary>
    ''' Command names double as grid column unique names. A row cell can therefore be reached as
    ''' dItem(_commDelete), and a button click arrives in rGrid_ItemCommand under the same name.
    ''' </summary>
    Private Const _commEdit As String = "COMMAND_Edit"
    Private Const _commEditExtend As String = "COMMAND_EditExtend"
    Private Const _commToggleBrand As String = "COMMAND_ToggleBrand"
    Private Const _commDuplicate As String = "COMMAND_Duplicate"
    Private Const _commExport As String = "COMMAND_Export"
    Private Const _commDelete As String = "COMMAND_Delete"
    Private Const _commRestore As String = "COMMAND_Restore"
    Private Const _commRemove As String = "COMMAND_Remove"
    Private Const _commPollReload As String = "COMMAND_PollReload"
    Private Const _commSendMessage As String = "COMMAND_SendMessage"
    Private Const _commEcho As String = "COMMAND_Echo"

    ''' <summary>
    ''' Data field and column names. GUID, Deleted and hasAlternativeSetupTemplate are also the data
    ''' keys of the master table.
    ''' </summary>
    Private Const _i_GUID As String = "GUID"
    Private Const _i_Deleted As String = "Deleted"
    Private Const _i_showActions As String = "ShowActions"
    Private Const _i_ShowParams As String = "ShowParams"
    Private Const _i_ShowParamsEditor As String = "ShowParamsEditor"
    Private Const _i_ShowAccounts As String = "ShowAccounts"
    Private Const _i_ShowContacts As String = "ShowContacts"
    Private Const _i_ShowLogs As String = "ShowLogs"
    Private Const _i_ShowBrandFiles As String = "ShowBrandFiles"
    Private Const _i_ShowSetup As String = "ShowSetup"
    Private Const _i_ShowStats As String = "ShowStats"
    Private Const _i_Active As String = "active"
    Private Const _i_Description As String = "Description"
    Private Const _i_DisablePoll As String = "disablePoll"
    Private Const _i_pollTimer As String = "pollTimer"
    Private Const _i_ACSActive As String = "ACSActive"
    Private Const _i_ACSServer As String = "ACSServer"
    Private Const _i_PriorPoll As String = "priorPoll"
    Private Const _i_pollIndex As String = "pollIndex"
    Private Const _i_brandId As String = "brandId"
    Private Const _i_maxLicences As String = "maxLicences"
    Private Const _i_pollCount As String = "pollCount"
    Private Const _i_validUntil As String = "validUntil"
    Private Const _i_ForceDisplayName As String = "forceDisplayName"
    Private Const _i_ForceUsername As String = "forceUsername"
    Private Const _i_ForceAuthUsername As String = "forceAuthUsername"
    Private Const _i_ForcePassword As String = "forcePassword"
    Private Const _i_fetchUrlSequence As String = "fetchUrlSequence"
    Private Const _i_setupTemplate As String = "SetupTemplate"
    Private Const _i_compiledVersion As String = "CompiledVersion"
    Private Const _i_compiledOn As String = "CompiledOn"
    Private Const _i_hasAlternativeSetupTemplate As String = "hasAlternativeSetupTemplate"

    ''' <summary>
    ''' Pixel width of the scheme and scheme-extend popups, emitted into the client showDetails
    ''' function.
    ''' </summary>
    Private Const pPopupWidthScheme As Integer = 640
#End Region

#Region "Labels"
    ''' <summary>
    ''' Label fields filled by loadLabels: _t_ holds texts, _a_ messages, _h_ column headers and _e_
    ''' validation errors.
    ''' </summary>
    Private _t_pageTitle As String
    Private _t_addNew, _t_edit, _t_setActivated, _t_setDesactivated As String
    Private _t_delete, _t_duplicate, _a_duplicate, _t_restore, _t_remove, _a_delete, _a_remove, _a_dataSaved, _t_noRecords As String
    Private _t_export, _a_export, _t_sendMessage, _a_schemeDuplicated As String
    Private _t_PollReload, _a_PollReload As String
    Private _h_active, _h_setupTemplate, _h_compiledVersion, _h_compiledOn, _h_description, _h_phoneId, _h_disablePoll, _h_pollTimer, _h_priorPoll, _h_pollIndex As String
    Private _h_brandId, _h_ACSActive, _h_ACSServer, _h_fetchUrlSequence As String
    Private _h_maxLicences, _h_validUntil, _h_force As String
    Private _h_forceDisplayName, _h_forceUsername, _h_forceAuthUsername, _h_forcePassword As String
    Private _e_checkInput, _e_emptyDescription, _e_emptyPhoneID, _e_invalidmMaxLicences, _e_invalidDate As String
    Private _e_existingDescription, _e_existingPhoneId, _e_emptyParams As String
    Private _t_params, _t_paramsEditor, _t_accounts, _t_logs, _t_contacts, _t_brandSetups, _t_pollStats, _t_echo, _t_brandFiles As String
    Private _t_activeScheme, _t_notActiveScheme As String
    Private _t_duplicateSchemesParams, _t_duplicateSchemesParamsGroups, _t_duplicateSchemesParamsGroupsAccounts As String
    Private _t_toggleBrand, _a_toggleBrand As String
#End Region

#Region "PAGE LOAD"
    ''' <summary>
    ''' Loads session, rights and license once per request. A missing session, or an agent with an
    ''' empty GUID, is redirected to the builder error page before any of that state is used.
    ''' </summary>
    Private Sub _initPage()
        If _pageInitialized = False Then
            _pageInitialized = True
            vars = CType(Session("SessionVariables"), SessionVars)
            If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

            With vars.agent
                _rightShow = PageRights.HasRight(vars.agent, Enums.Rights.SchemesShow)
                _rightEdit = PageRights.HasRight(vars.agent, Enums.Rights.SchemesEdit)
                ' Both rights are read first and then checked together, with the message shown to
                ' agents who may not see the page.
                PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
                _license = CType(Application("AppVarName_License"), XLicense.Lic)
                ' Inside the With block, .AgentType refers to vars.agent.AgentType.
                _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, .AgentType)
                _enableContacts = XLicense.ModuleIsEnabled(_license, XLicense.Enums.Modules.Contacts)
                _enableACSProvisioning = XLicense.ModuleIsEnabled(_license, XLicense.Enums.Modules.ACSProvisioning)
            End With

            ' Labels must be loaded here, because rGrid_Init builds its column headers from these
            ' strings right after this call.
            loadLabels()
            Helpers.Common.SetPageTitle(_t_pageTitle)
        End If
    End Sub

    ''' <summary>
    ''' loadAjax and loadJS run on every request, so the script blocks and Ajax settings exist after
    ''' partial postbacks too. loadObjects fills controls only on the first load and relies on view
    ''' state afterwards.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        loadAjax()
        If Not IsPostBack Then loadObjects()
        loadJS()
        Helpers.RadWindow.RegisterShowMessageEditor(True)
    End Sub

    ''' <summary>
    ''' Writes the possibly changed vars back to the session at the end of each request.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then
            Session("SessionVariables") = vars
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds client functions that open detail pages in a RadWindow. getUrl maps a detail type to
    ''' its page, getTitle builds the window caption, showDetails picks the width and opens the
    ''' window, and showDuplicateScheme fills and opens the duplicate dialog.
    ''' </summary>
    Private Sub loadJS()
        Dim sbJS As New System.Text.StringBuilder
        Dim pCRLF As String = Environment.NewLine
        Dim rAjaxRequestArgsHid, rWinID As String

        ' Client IDs taken from the master page: the hidden field whose value names the control to
        ' refresh, and the first window of the window manager.
        rAjaxRequestArgsHid = CType(Master.FindControl("hid_AjaxRequestArgs"), HiddenField).ClientID
        rWinID = CType(Master.FindControl("rWinManager"), RadWindowManager).Windows(0).ClientID
        '----------------------------------------------------
        sbJS.Append(pCRLF & "function getUrl(type, sid){")
        sbJS.Append(pCRLF & "    var url = '';")
        ' Each appended statement compares the client type with an enum value emitted as a number,
        ' for example if (type==2) url = '../../editor/phone_params/params.aspx'.
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.scheme), "../../editor/phone_params/scheme.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.schemeExtend), "../../editor/phone_params/scheme.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.params), "../../editor/phone_params/params.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.paramsEditor), "../../editor/phone_params/paramsEditor.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.accounts), "../../editor/phone_params/accounts.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.contacts), "../../editor/phone_params/contacts.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.logs), "../../editor/logs/logsScheme.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.brandFiles), "../../editor/phone_params/brandFiles.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.brandSetups), "../../editor/phone_params/setup.aspx")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url = '{1}';", CInt(enuShowDetailTypes.pollStats), ResolveUrl("~/editor/stats/statsPollingScheme.aspx"))
        ' Every detail page receives the scheme GUID as sid and the browser width as top_width.
        ' For example, type 2 with sid abc in a 1280-pixel window gives
        ' params.aspx?sid=abc&top_width=1280.
        sbJS.Append(pCRLF & "    url = url + '?sid=' + sid + '&top_width=' + $(window).width();")
        ' Scheme and scheme-extend share one page and are told apart only by this type argument, 0
        ' or 1.
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url += '&type=0';", CInt(enuShowDetailTypes.scheme))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) url += '&type=1';", CInt(enuShowDetailTypes.schemeExtend))
        sbJS.Append(pCRLF & "    return url;")
        sbJS.Append(pCRLF & "}")
        '----------------------------------------------------
        sbJS.Append(pCRLF & "function getTitle(type, desc){")
        sbJS.Append(pCRLF & "    var title = '';")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Profile';", CInt(enuShowDetailTypes.scheme))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Profile Extend';", CInt(enuShowDetailTypes.schemeExtend))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Params';", CInt(enuShowDetailTypes.params))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Params editor';", CInt(enuShowDetailTypes.paramsEditor))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Groups/Accounts';", CInt(enuShowDetailTypes.accounts))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Contacts';", CInt(enuShowDetailTypes.contacts))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Logs';", CInt(enuShowDetailTypes.logs))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Brand files';", CInt(enuShowDetailTypes.brandFiles))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Setup builder';", CInt(enuShowDetailTypes.brandSetups))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) title = 'Poll statistics';", CInt(enuShowDetailTypes.pollStats))
        ' The caption joins the type's title and the row description into two styled spans. The
        ' description arrives here already encoded by rGridItemDataBound.
        sbJS.Append(pCRLF & "    title = ""<span class='subTitle2'>""+ title +""</span><span class='description2'>""+ desc +""</span>"";")
        sbJS.Append(pCRLF & "    return title;")
        sbJS.Append(pCRLF & "}")
        '----------------------------------------------------
        sbJS.Append(pCRLF & "function showDetails(type, sid, desc){")
        ' Detail windows default to the browser width minus 60 pixels, so a 1280-pixel window
        ' opens at 1220. The types listed next override this with fixed widths.
        sbJS.Append(pCRLF & "    var width = $(window).width() - 60;")
        sbJS.AppendFormat(pCRLF & "if (type=={0}) width = {1};", CInt(enuShowDetailTypes.scheme), pPopupWidthScheme)
        sbJS.AppendFormat(pCRLF & "if (type=={0}) width = {1};", CInt(enuShowDetailTypes.schemeExtend), pPopupWidthScheme)
        sbJS.AppendFormat(pCRLF & "if (type=={0}) width = 640;", CInt(enuShowDetailTypes.brandFiles))
        sbJS.AppendFormat(pCRLF & "if (type=={0}) width = 520;", CInt(enuShowDetailTypes.brandSetups))
        '-----------
        sbJS.AppendFormat(pCRLF & "$('#{0}').val('{1}');", rAjaxRequestArgsHid, rGrid.UniqueID) 'to refresh when the window is closed
        ' Opens the window with the built URL, caption and width, passing the grid element as the
        ' last argument.
        sbJS.AppendFormat(pCRLF & "radWin_Open(getUrl(type, sid), getTitle(type, desc), width, null, $('#{0}'));", rGrid.ClientID)
        sbJS.Append(pCRLF & "}")
        '----------------------------------------------------
        sbJS.Append(pCRLF & "function showDuplicateScheme(sid, desc){")
        ' Stores the chosen scheme GUID in the hidden field that btn_DuplicateScheme_Click reads
        ' from the posted form.
        sbJS.AppendFormat(pCRLF & "  $('#{0}').val(sid);", hid_ExportSchemeGUID.ClientID)
        sbJS.AppendFormat(pCRLF & "  $('#{0}').html(desc);", td_DuplicateSchemeDesc.ClientID)
        sbJS.AppendFormat(pCRLF & "  $('#{0}').dialog('open')", tbl_DuplicateScheme.ClientID)
        sbJS.Append(pCRLF & "}")

        ' Registered under a fixed type and key, so the block is emitted once per page even if
        ' registration is repeated.
        ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "js_editor_phone_params_schemes", sbJS.ToString(), True)
    End Sub

    ''' <summary>
    ''' Makes the grid refresh itself through the master page's Ajax manager with its loading panel.
    ''' It also installs a client hook that turns Ajax off for export clicks.
    ''' </summary>
    Private Sub loadAjax()
        Dim rAjaxMgr As RadAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
        Dim rAjaxLoaderPanel As RadAjaxLoadingPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)

        rAjaxMgr.AjaxSettings.AddAjaxSetting(Me.rGrid, Me.rGrid, rAjaxLoaderPanel)

        rAjaxMgr.ClientEvents.OnRequestStart = "rAjaxManager_OnRequestStart"
        Dim sbJS As New System.Text.StringBuilder
        sbJS.Append("function rAjaxManager_OnRequestStart(ajaxManager, eventArgs) {")
        ' An export answers with a binary file download, which an Ajax partial response cannot
        ' deliver. Any event whose target contains the export command name is therefore sent as a
        ' full postback instead.
        sbJS.AppendFormat("   if (eventArgs.get_eventTarget().indexOf('{0}') >= 0)", _commExport)
        sbJS.Append("             eventArgs.set_enableAjax(false);")
        sbJS.Append("}")
        HelpersObnorelPublic.Scripts.RegisterClientScriptBlock(sbJS.ToString(), "")
    End Sub

    ''' <summary>
    ''' Fills every label field from the page's resource set for the session language, addressing
    ''' each string by its position number in that set.
    ''' </summary>
    Private Sub loadLabels()
        Dim objRM As Global.System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)
        Const pAspxFile As String = "editor_builder_phone_params_schemes"
        Dim p_keyName As String
        p_keyName = ""
        ' The shared grid strings (add, edit, duplicate, delete, restore, remove, activate texts,
        ' saved message and no-records text) are all filled through this one call from entry 1.
        HelpersObnorelPublic.Resources.SetGridStrings(objRM, HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 1, False), _t_addNew, _t_edit, _t_duplicate, _a_duplicate, _t_delete, _a_delete, _t_restore, _t_remove, _a_remove, _t_setActivated, _t_setDesactivated, _a_dataSaved, _t_noRecords)

        _t_pageTitle = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 2, True)
        _h_active = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 10, True)
        _h_description = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 11, True)
        _h_phoneId = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 12, True)
        _h_disablePoll = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 13, True)
        _h_pollTimer = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 14, True)
        _h_priorPoll = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 15, True)
        _h_pollIndex = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 16, True)
        _h_brandId = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 17, True)
        _h_ACSActive = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 18, True)
        _h_ACSServer = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 19, True)
        _h_maxLicences = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 20, True)
        _h_validUntil = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 21, True)
        _h_force = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 22, True)
        _h_forceDisplayName = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 23, True)
        _h_forceUsername = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 24, True)
        _h_forceAuthUsername = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 25, True)
        _h_forcePassword = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 26, True)
        _h_fetchUrlSequence = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 27, True)
        _h_setupTemplate = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 28, True)
        _h_compiledVersion = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 29, True)
        _h_compiledOn = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 30, True)

        _t_export = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 31, False)
        _a_export = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 32, False)
        _t_sendMessage = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 33, False)
        _t_PollReload = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 34, False)
        _a_PollReload = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 35, False)
        _a_schemeDuplicated = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 36, False)

        _e_checkInput = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 37, False)
        _e_emptyDescription = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 38, False)
        _e_emptyPhoneID = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 39, False)
        _e_existingDescription = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 40, False)
        _e_existingPhoneId = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 41, False)
        _e_emptyParams = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 42, False)
        _e_invalidDate = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 43, False)
        _e_invalidmMaxLicences = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 44, False)
        _t_toggleBrand = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 47, False)
        _a_toggleBrand = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 48, False)

        _t_params = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 50, False)
        _t_paramsEditor = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 51, False)
        _t_accounts = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 52, False)
        _t_contacts = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 53, False)
        _t_logs = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 54, False)
        _t_brandSetups = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 55, False)
        _t_brandFiles = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 56, False)
        _t_activeScheme = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 57, False)
        _t_notActiveScheme = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 58, False)
        _t_echo = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 59, False)
        _t_pollStats = HelpersObnorelPublic.Resources.GetString(objRM, pAspxFile, p_keyName, 60, False)

        ' The duplicate method captions are fixed English text, not resource strings.
        _t_duplicateSchemesParams = "Schemes & params"
        _t_duplicateSchemesParamsGroups = "Schemes, params & groups"
        _t_duplicateSchemesParamsGroupsAccounts = "Schemes, params, groups & accounts"
    End Sub

    ''' <summary>
    ''' First-load setup of the alphabetic filter from the query string, the agent filter drop-down
    ''' and the duplicate dialog.
    ''' </summary>
    Private Sub loadObjects()
        Dim dt As DataTable

        setBrandButton()
        ' Kept in a hidden field so the alphabetic filter from the first request still reaches
        ' getSchemes on later postbacks.
        hid_AlphaIndex.Value = Request.QueryString("alphaIndex")

        ' Agents ranked below operatorCountry get an agent filter. When no agents are returned,
        ' the filter cell is hidden.
        If vars.agent.AgentType < HelpersObnorelPublic.Enums.AgentType.operatorCountry Then
            dt = Queries2.Agents.GetAgents_NamesList()
            If dt.Rows.Count = 0 Then
                td_agents.Visible = False
            Else
                td_agents.Visible = True
                dd_Agents.AutoPostBack = True
                dd_Agents.DataSource = dt
                dd_Agents.DataTextField = "Name"
                dd_Agents.DataValueField = _i_GUID
                dd_Agents.DataBind()
                ' The blank first item lets the user return to no agent choice, posting an empty
                ' GUID.
                dd_Agents.Items.Insert(0, New ListItem("", ""))
            End If
        Else
            td_agents.Visible = False
        End If

        With rad_DuplicateScheme
            .CellPadding = 0
            .CellSpacing = 0
            ' Item values are CStr of the enum members, the same conversion
            ' btn_DuplicateScheme_Click uses when it compares the posted value. The option that
            ' copies the least is preselected.
            .Items.Add(New ListItem(_t_duplicateSchemesParams, CStr(enuDuplicateSchemeMethod.Schemes_Params)))
            .Items.Add(New ListItem(_t_duplicateSchemesParamsGroups, CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups)))
            .Items.Add(New ListItem(_t_duplicateSchemesParamsGroupsAccounts, CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts)))
            .Items(0).Selected = True
        End With

        btn_DuplicateScheme.ImageUrl = URLs.Images.Icons.x32.duplicate
        ' Turns the duplicate table into a jQuery UI dialog attached to the form, so its button
        ' posts back with the page.
        jQueryUI.RegisterDialogControl(tbl_DuplicateScheme.ClientID, _
                                   Form.ClientID, _
                                   _t_duplicate, _
                                   0, _
                                   "")
    End Sub

    ''' <summary>
    ''' The brand toggle cell is shown only to operatorSuperAdmin agents on a license with branding.
    ''' Its icon follows the current brand mode, and its tooltip describes what a click switches to.
    ''' </summary>
    Private Sub setBrandButton()
        td_brands.Visible = (_license.enableBranding And vars.agent.AgentType = HelpersObnorelPublic.Enums.AgentType.operatorSuperAdmin)
        If _license.enableBranding Then
            If vars.Brands Then
                btn_Brands.ImageUrl = URLs.Images.Icons.x16.brandX
                btn_Brands.AlternateText = "Click to show auto-provisioning schemes"
            Else
                btn_Brands.ImageUrl = URLs.Images.Icons.x16.brand_
                btn_Brands.AlternateText = "Click to show brand schemes"
            End If
        End If
    End Sub

#Region "EVENTS"
    Protected Sub btn_Brands_Click(sender As Object, e As ImageClickEventArgs) Handles btn_Brands.Click
        ' Flipping the session flag makes getSchemes switch between brand and auto-provisioning
        ' schemes. The button is refreshed to match before the grid reloads.
        vars.Brands = Not vars.Brands
        setBrandButton()
        rGrid.Rebind()
    End Sub

    Protected Sub dd_Agents_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dd_Agents.SelectedIndexChanged
        ' Read from the posted form and kept in a hidden field, so the filter survives later
        ' postbacks that do not come from the drop-down.
        hid_AgentGUID.Value = Request.Form(dd_Agents.UniqueID)
        rGrid.Rebind()
    End Sub

    ''' <summary>
    ''' Duplicates the scheme whose GUID showDuplicateScheme placed in the hidden field, copying
    ''' groups and accounts as the radio choice asks.
    ''' </summary>
    Protected Sub btn_DuplicateScheme_Click(sender As Object, e As ImageClickEventArgs) Handles btn_DuplicateScheme.Click
        Dim pSGuid, pGuid_NEW, pRadSelection As String
        Dim pDuplicateGroups, pDuplicateAccount As Boolean

        pSGuid = Request.Form(hid_ExportSchemeGUID.UniqueID)
        ' An empty hidden field means no scheme was chosen, so nothing is duplicated and the grid
        ' is not rebound.
        If pSGuid > "" Then
            pGuid_NEW = ""
            pDuplicateGroups = False
            pDuplicateAccount = False

            ' A posted value that matches none of the choices leaves both flags false, the same as
            ' copying schemes and params only.
            pRadSelection = Request.Form(rad_DuplicateScheme.UniqueID)
            If pRadSelection = CStr(enuDuplicateSchemeMethod.Schemes_Params) Then
                pDuplicateGroups = False
                pDuplicateAccount = False
            ElseIf pRadSelection = CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups) Then
                pDuplicateGroups = True
                pDuplicateAccount = False
            ElseIf pRadSelection = CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts) Then
                pDuplicateGroups = True
                pDuplicateAccount = True
            End If

            ' On success, pGuid_NEW is read as the new scheme's GUID.
            If Queries2.Schemes.duplicateScheme(pSGuid, pGuid_NEW, pDuplicateGroups, pDuplicateAccount) Then
                ' rGrid_NeedDataSource passes vars.agent.Schemes for agents below super-admin
                ' level, so a country operator's copy is added to that list. The list is then
                ' saved as a semicolon-joined string.
                If vars.agent.AgentType = HelpersObnorelPublic.Enums.AgentType.operatorCountry Then
                    vars.agent.Schemes.Add(pGuid_NEW)
                    Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersObnorelPublic.Common.ArrayToString(vars.agent.Schemes, ";"))
                End If
                ' The confirmation appears only when duplication succeeds; the grid is rebound
                ' either way.
                Notification.DialogBox.ShowDialogBox(_a_schemeDuplicated, True, Notification.DialogBox.enuDialogBoxTimers.sec3)
            End If

            ' Clearing the GUID keeps a later postback from duplicating the same scheme again.
            hid_ExportSchemeGUID.Value = ""
            rGrid.Rebind()
        End If
    End Sub
#End Region

#Region "RADGRID"
    '********************************************************************************
    '* RADGRID
    '********************************************************************************
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        ' Grid Init runs before Page_Load, so page state is set up here first. The columns built
        ' below depend on rights, license and labels.
        _initPage()

        HelpersLanbeVia.RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        HelpersLanbeVia.RadGrid.ImgFolder = URLs.Images.FolderPath
        HelpersLanbeVia.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersLanbeVia.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersLanbeVia.RadGrid.ImgURLCancel = "ico16_cancel.png"
        'RADGRIDs
        Dim rTV, rTV_detail As GridTableView
        ' Per-right visibility flags for the icon columns. Setup and brand files share the
        ' software right, and contacts also needs the licensed module.
        Dim rVis_showParams As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.ParamsShow)
        Dim rVis_showParamsEditor As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.ParamsEditorShow)
        Dim rVis_showAccounts As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.AccountsShow)
        Dim rVis_showLogs As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.LogsShow)
        Dim rVis_showSetup As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.SoftwareShow)
        Dim rVis_showBrandFiles As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.SoftwareShow)
        Dim rVis_showContacts As Boolean = _enableContacts And PageRights.HasRight(vars.agent, Enums.Rights.ContactsShow)

        Dim rVis_activateTimer As Boolean = _license.activatePollTimer
        Dim rVis_allowDisablePoll As Boolean = _license.allowDisablePolling
        ' The brand column appears only when the license lists more than one brand and the second
        ' one is enabled.
        Dim rVis_virualClientOS As Boolean = _license.Brands.Count > 1 AndAlso _license.Brands(1).Enabled
        ' The fetch URL sequence column shows for self-hosted full editions, or when a fallback
        ' auto-provisioning URL is set.
        Dim rVis_fetchUrlSequence As Boolean = (_license.serverType = XLicense.Enums.ServerType.selfHostedFullEdition) Or _license.fallbackAutoprovURL > ""

        ' Column order here is the display order. Width 1 is used for icon cells, and the
        ' image-button overloads also take a tooltip, a message text and an icon file.
        With pGridCols
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commEdit, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowParams, rVis_showParams, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowParamsEditor, rVis_showParamsEditor, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowAccounts, rVis_showAccounts, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowContacts, rVis_showContacts, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            ' Columns given True here show for every agent, whatever their rights.
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowLogs, True, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowBrandFiles, rVis_showBrandFiles, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowSetup, rVis_showSetup, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ShowStats, True, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_Active, True, _h_active))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_brandId, rVis_virualClientOS, _h_brandId, 50, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_setupTemplate, True, _h_setupTemplate, 70, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commEditExtend, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_compiledVersion, True, _h_compiledVersion, 70, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_compiledOn, True, _h_compiledOn, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_Description, True, _h_description, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_DisablePoll, rVis_allowDisablePoll, _h_disablePoll))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_pollTimer, True, _h_pollTimer, 1, HorizontalAlign.NotSet, HorizontalAlign.Right))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_PriorPoll, True, _h_priorPoll))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_pollIndex, True, _h_pollIndex, 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            ' Poll reload appears only when the license activates the poll timer.
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commPollReload, rVis_activateTimer, "", 1, GridButtonColumnType.ImageButton, _t_PollReload, _a_PollReload, "ico16_reload.png"))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commSendMessage, _rightEdit, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_maxLicences, True, _h_maxLicences, 0, HorizontalAlign.Center, HorizontalAlign.Center))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_validUntil, True, _h_validUntil, 0, HorizontalAlign.Center, HorizontalAlign.Center))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_fetchUrlSequence, rVis_fetchUrlSequence, _h_fetchUrlSequence, 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commEcho, _license.enableXWCGEchos, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            ' Brand toggle buttons exist on every row but are visible only when the super-admin
            ' flag from _initPage is set.
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commToggleBrand, _IsWwwMyProvisioningSuperAdmin, "", 1, GridButtonColumnType.ImageButton, _t_toggleBrand, _a_toggleBrand, ""))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commDuplicate, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commExport, True, "", 1, GridButtonColumnType.ImageButton, _t_export, _a_export, "ico16_export.png"))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commDelete, _rightEdit, "", 1, GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_commRemove, _rightEdit, "", 1, GridButtonColumnType.ImageButton, _t_remove, _a_remove, "ico16_remove.png"))

        End With

        ' Applies pGridCols to the master table before its keys, edit mode and paging are set.
        HelpersLanbeVia.RadGrid.RenderTableView(rGrid.MasterTableView, pGridCols)

        rTV = rGrid.MasterTableView
        With rTV
            ' These keys are read back per row. GUID identifies the scheme for commands, Deleted
            ' swaps delete for restore in rGrid_ItemCreated, and hasAlternativeSetupTemplate marks
            ' the setup template cell.
            .DataKeyNames = New String() {_i_GUID, _i_Deleted, _i_hasAlternativeSetupTemplate}
            ' Without edit right, the command row and its add-new button are not shown.
            .CommandItemDisplay = IIf(_rightEdit, GridCommandItemDisplay.Top, GridCommandItemDisplay.None)
            .EditFormSettings.ColumnNumber = 3
            .EditMode = GridEditMode.EditForms
            .AllowPaging = True
            .PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
            .PagerStyle.Position = GridPagerPosition.Top
            ' Child rows are rendered with the page and expanded in the browser, with no postback
            ' per expand.
            .HierarchyLoadMode = GridChildLoadMode.Client
        End With

        ' The detail table under each scheme row shows the ACS and force settings of that same
        ' scheme. It is 50 percent wide when ACS provisioning is licensed and 30 percent
        ' otherwise.
        rTV_detail = New GridTableView(rGrid)
        rGrid.MasterTableView.DetailTables.Add(rTV_detail)
        With rTV_detail
            .DataKeyNames = New String() {_i_GUID}
            .CommandItemDisplay = GridCommandItemDisplay.None
            .Width = Unit.Percentage(CDbl(IIf(_enableACSProvisioning, 50, 30)))
        End With

        With pGridColsBis
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ACSActive, _enableACSProvisioning, _h_ACSActive))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ACSServer, _enableACSProvisioning, _h_ACSServer, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ForceDisplayName, True, _h_forceDisplayName))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ForceUsername, True, _h_forceUsername))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ForceAuthUsername, True, _h_forceAuthUsername))
            .Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ForcePassword, True, _h_forcePassword))
        End With

        ' Applies pGridColsBis to the detail table before the parent relation is added.
        HelpersLanbeVia.RadGrid.RenderTableView(rTV_detail, pGridColsBis)

        ' A GUID-to-GUID relation ties each detail row to the master row of the same scheme.
        Dim rRel As New GridRelationFields
        rRel.MasterKeyField = _i_GUID
        rRel.DetailKeyField = _i_GUID
        rTV_detail.ParentTableRelation.Add(rRel)
    End Sub

    ''' <summary>
    ''' Agents up to operatorSuperAdmin may narrow the list by the agent picked in the filter; all
    ''' others pass an empty agent GUID. Brand mode, the alphabetic filter and the license poll
    ''' timer and brands are passed as well.
    ''' </summary>
    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        Dim pAgentGUID As String = ""
        Dim pListIsForSuperAdmin As Boolean = vars.agent.AgentType <= HelpersObnorelPublic.Enums.AgentType.operatorSuperAdmin

        If pListIsForSuperAdmin Then pAgentGUID = hid_AgentGUID.Value

        ' The setups folder under the software folder is passed to the query together with the
        ' license data.
        Dim pSetupsFolder As String = Path.Combine(vars.sys_softwareFolderPath, "Setups\")
        rGrid.DataSource = Queries2.SchemesV2.getSchemes(pListIsForSuperAdmin, _
                                                          vars.agent.Schemes, pAgentGUID, _
                                                          vars.Brands, False, hid_AlphaIndex.Value, _
                                                          _license.pollTimer, _license.Brands, pSetupsFolder)
        ' Page size comes from the session settings and is set on every data request.
        rGrid.PageSize = vars.sys_recordsetCountSchemes
    End Sub

    ''' <summary>
    ''' Only the master table has detail tables, which is how each created column is matched to
    ''' pGridCols or pGridColsBis.
    ''' </summary>
    Protected Sub rGrid_ColumnCreated(sender As Object, e As GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        If e.OwnerTableView.HasDetailTables Then
            HelpersLanbeVia.RadGrid.RenderColumnCreated(pGridCols, e.OwnerTableView.Columns, True)
        Else
            HelpersLanbeVia.RadGrid.RenderColumnCreated(pGridColsBis, e.OwnerTableView.Columns, True)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every request before postback events fire, so the swapped buttons exist when their
    ''' clicks are dispatched. It only touches master-table items.
    ''' </summary>
    Protected Sub rGrid_ItemCreated(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemCreated
        Dim dItem As GridDataItem
        Dim cItem As GridCommandItem
        Dim showDetails As String

        If e.Item.OwnerTableView.HasDetailTables Then
            If TypeOf e.Item Is GridCommandItem Then
                ' The add-new button opens the scheme page with an empty GUID and description, as
                ' showDetails(0, '', '').
                showDetails = String.Format("showDetails({0}, '', '');", CInt(enuShowDetailTypes.scheme))
                cItem = CType(e.Item, GridCommandItem)
                HelpersLanbeVia.RadGrid.RenderCommandRow(cItem, _t_addNew, showDetails, "ico32_add.png")
            ElseIf TypeOf e.Item Is GridDataItem Then
                dItem = CType(e.Item, GridDataItem)
                ' Index -1 marks items without a data row, such as an insert form.
                If dItem.ItemIndex > -1 Then
                    Dim imgBtn As ImageButton
                    ' For a soft-deleted scheme, the delete button becomes a restore button: its
                    ' attributes are cleared, its icon, command and tooltip are replaced, and the
                    ' row is styled as deleted. For a live scheme the remove button is hidden, so
                    ' remove is offered only on deleted rows.
                    If CBool(HelpersLanbeVia.RadGrid.GetKeyValue(dItem, _i_Deleted)) Then
                        imgBtn = CType(dItem(_commDelete).Controls(0), ImageButton)
                        imgBtn.Attributes.Clear()
                        imgBtn.ImageUrl = URLs.Images.Icons.x16.restore
                        imgBtn.CommandName = _commRestore
                        imgBtn.ToolTip = _t_restore
                        dItem.CssClass = "rgRow rgRowDeleted"
                    Else
                        imgBtn = CType(dItem(_commRemove).Controls(0), ImageButton)
                        imgBtn.Visible = False
                    End If

                    ' The toggle icon shows the brand_ image in brand mode and brandX otherwise.
                    imgBtn = CType(dItem(_commToggleBrand).Controls(0), ImageButton)
                    imgBtn.ImageUrl = IIf(vars.Brands, URLs.Images.Icons.x16.brand_, URLs.Images.Icons.x16.brandX)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Master data rows get their cell markup from rGridItemDataBound; detail rows go to
    ''' rGridItemDataBoundBis.
    ''' </summary>
    Protected Sub rGrid_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is GridDataItem Then
            If e.Item.OwnerTableView.HasDetailTables Then
                rGridItemDataBound(CType(e.Item, GridDataItem))
            Else
                rGridItemDataBoundBis(CType(e.Item, GridDataItem))
            End If
        ElseIf TypeOf e.Item Is GridEditFormItem AndAlso CType(e.Item, GridEditFormItem)(_i_DisablePoll) IsNot Nothing Then
            Dim chk As CheckBox = CType(CType(e.Item, GridEditFormItem)(_i_DisablePoll).Controls(0), CheckBox)
            chk.Checked = Not chk.Checked
        End If
    End Sub

    ''' <summary>
    ''' Acts on grid commands using the clicked row's scheme GUID. Commands that change data set
    ''' pSave; the grid is then rebound, the polling and profile data are reloaded and a saved
    ''' message is shown.
    ''' </summary>
    Protected Sub rGrid_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim pTagID As String = ""
        Dim pSave As Boolean = False

        If e.Item IsNot Nothing AndAlso e.Item.ItemIndex > -1 Then
            ' The GUID comes from the data keys set in rGrid_Init. Insert forms have index -1, so
            ' pTagID stays empty and rGridSave creates a new GUID.
            pTagID = CStr(CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)(_i_GUID))
        End If

        Select Case e.CommandName
            Case "InitInsert"
                ' Closing any open edit form leaves only the insert form open.
                e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()
            Case "PerformInsert", "Update"
                Dim errors As New ArrayList
                rGridSave(pTagID, e.Item, errors)
                ' Any validation error cancels the command, so the form stays open. All messages
                ' are shown together, joined with <br>, in a dialog that stays until it is closed.
                pSave = (errors.Count = 0)
                If errors.Count > 0 Then
                    e.Canceled = True
                    Notification.DialogBox.ShowDialogBox(HelpersObnorelPublic.Common.ArrayToString(errors, "<br>"), False, Notification.DialogBox.enuDialogBoxTimers.Unlimited)
                End If
            Case _commPollReload
                ' Marks the scheme for a poll reload with the license poll timer and tells the
                ' polling service to reload its data.
                Queries2.Polling.SetReloadPoll(pTagID, "", "", _license.pollTimer)
                Notification.DialogBox.ShowDialogBox(_a_PollReload, True, Notification.DialogBox.enuDialogBoxTimers.sec3)
                HelpersAutoprov.Application.v2.ReloadAutoprovAppicationData(HelpersAutoprov.Services.Service.Polling)
            Case _commDuplicate
            Case _commExport
                Dim fileName, details As String
                Dim serializeBinary As Byte()
                Dim ds As DataSet

                details = ""
                ds = New DataSet()
                ' Fills a new dataset with the scheme's export and serialises it with a key. A
                ' non-empty result is sent as a binary download whose name ends with the current
                ' time as yyyyMMdd_HHmmss.
                Queries2.ImportExport.ExportSchemes(ds, pTagID)
                serializeBinary = HelpersObnorelPublic.Data.SerializeDataset(ds, True, "YOUR_EXPORT_ENCRYPTION_KEY")
                If serializeBinary.Length > 0 Then
                    fileName = String.Format("export_scheme_{0}_{1}.bin", details, Format(Now(), "yyyyMMdd_HHmmss"))
                    HTTP.ResponseBYTE(serializeBinary, fileName, HTTP.ResponseType.DownloadBinary, Nothing)
                End If
            Case _commToggleBrand
                ' Switches the scheme between the brand and auto-provisioning lists.
                pSave = Queries2.Schemes.ToggleIsBrand(pTagID)
            Case _commDelete
                ' Delete only flags the row and Restore clears the flag. Remove, offered only on
                ' flagged rows, calls the scheme removal query.
                pSave = Queries2.Common.SetAsDeleted(dbTables.Schemes, pTagID, _i_GUID)
            Case _commRestore
                pSave = Queries2.Common.SetAsRestored(dbTables.Schemes, pTagID, _i_GUID)
            Case _commRemove
                pSave = Queries2.Schemes.RemoveScheme(pTagID)
        End Select

        If pSave Then
            CType(e.Item.OwnerTableView, GridTableView).OwnerGrid.Rebind()
            ' Each service that reloads successfully adds a line to the saved message, so the
            ' dialog lists what was refreshed.
            If HelpersAutoprov.Application.v2.ReloadAutoprovAppicationData(HelpersAutoprov.Services.Service.Polling) Then _a_dataSaved = _a_dataSaved & "<br>Poll data reloaded... OK"
            If HelpersAutoprov.Application.v2.ReloadAutoprovAppicationData(HelpersAutoprov.Services.Service.Profiles_Builder) Then _a_dataSaved = _a_dataSaved & "<br>Profiles reloaded... OK"
            Notification.DialogBox.ShowDialogBox(_a_dataSaved, True, Notification.DialogBox.enuDialogBoxTimers.sec3)
        End If
    End Sub

    Private Sub rGridItemDataBoundBis(dItem As GridDataItem)

    End Sub

    ''' <summary>
    ''' Turns one master row into display cells. It formats the poll, brand, licence and date values
    ''' and builds the client calls for every icon column. It also builds the echo test link, the
    ''' message editor call and the setup build info.
    ''' </summary>
    Private Sub rGridItemDataBound(dItem As GridDataItem)
        Dim pTagID As String
        Dim pDesc As String
        Dim pImage, pURLqs As String
        Dim sTag(5) As String
        Dim showDetails, showMessageEditor, duplicateScheme As String
        Dim pMaxLicences As Integer
        Dim pValidUntil As Date
        Dim chk As CheckBox
        Dim pPollTimer As Integer
        Dim pPollId As AutoprovConsts.Polls
        Dim pVirtualClientBrand As XLicense.LicBrand
        Dim pVClientOS_Id As Integer
        Dim pSB As Text.StringBuilder


        pTagID = CStr(CType(dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex), Hashtable)(_i_GUID))
        ' The description as the grid rendered it into the cell text.
        pDesc = dItem(_i_Description).Text

        'formatta date/numeric
        pValidUntil = CDate(dItem(_i_validUntil).Text)
        ' Parsed before the cells are rewritten below, because those rewrites replace the raw
        ' values.
        pMaxLicences = CInt(dItem(_i_maxLicences).Text)

        ' The stored disable-poll value is the opposite of the checkbox, so it is inverted for
        ' display. A stored 1 shows unchecked, and rGridSave stores 1 when the box is left
        ' unchecked.
        If dItem(_i_DisablePoll).HasControls AndAlso TypeOf dItem(_i_DisablePoll).Controls(0) Is CheckBox Then
            chk = CType(dItem(_i_DisablePoll).Controls(0), CheckBox)
            chk.Checked = Not chk.Checked
        End If
        pPollTimer = 0
        ' A blank or non-numeric timer, like 0, falls back to the license poll timer. For example,
        ' a blank cell with a license timer of 60 shows as 60 followed by a double quote.
        Integer.TryParse(dItem(_i_pollTimer).Text, pPollTimer)
        If pPollTimer = 0 Then pPollTimer = _license.pollTimer
        dItem(_i_pollTimer).Text = String.Format("{0}""", pPollTimer)

        ' A parsed value of -1 shows as a blank cell; any other value shows as the Polls member
        ' name.
        pPollId = -1
        [Enum].TryParse(Of AutoprovConsts.Polls)(dItem(_i_pollIndex).Text, pPollId)
        If pPollId = -1 Then
            dItem(_i_pollIndex).Text = "&nbsp;"
        Else
            dItem(_i_pollIndex).Text = [Enum].GetName(GetType(AutoprovConsts.Polls), pPollId)
        End If

        ' A numeric brand id is replaced by the matching license brand name; an id with no match
        ' keeps its number.
        pVClientOS_Id = 0
        If Integer.TryParse(dItem(_i_brandId).Text, pVClientOS_Id) Then
            pVirtualClientBrand = _license.Brands.Find(Function(x) x.BrandID = pVClientOS_Id)
            If pVirtualClientBrand IsNot Nothing Then dItem(_i_brandId).Text = pVirtualClientBrand.BrandName
        End If

        ' The colour is picked from the resulting text: a name containing juggler turns steel
        ' blue, and one containing ninja turns medium sea green.
        If HelpersObnorelPublic.Common.StringsContains(dItem(_i_brandId).Text, "juggler") Then
            dItem(_i_brandId).Style.Add("color", "steelblue")
        ElseIf HelpersObnorelPublic.Common.StringsContains(dItem(_i_brandId).Text, "ninja") Then
            dItem(_i_brandId).Style.Add("color", "mediumseagreen")
        End If

        ' The description enters client strings that the window title and the dialog show as HTML;
        ' showDetails is formatted once more with the detail type, so its braces are doubled there.
        pDesc = HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(pDesc))
        ' After this format the text reads return showDetails({0}, 'guid', 'desc'). Each icon cell
        ' below then fills {0} with its own detail type, such as 3 for the params editor.
        showDetails = String.Format("return showDetails({{0}}, '{0}', '{1}')", pTagID, pDesc.Replace("{", "{{").Replace("}", "}}"))
        ' The same encoded description goes into the duplicate dialog, which writes it with .html.
        duplicateScheme = String.Format("showDuplicateScheme('{0}', '{1}')", pTagID, pDesc)

        ' Builds the echo test link from the license auto-provisioning URL plus xwcg.aspx, the
        ' base and SIP fetch query parts, and an echo flag.
        pSB = New Text.StringBuilder
        HelpersAutoprov.Software.BuildFetchUrlQS(pSB, AutoprovConsts.Software.FetchURL.Names.Base, AutoprovConsts.Software.FetchURL.Values.Base)
        HelpersAutoprov.Software.BuildFetchUrlQS(pSB, AutoprovConsts.Software.FetchURL.Names.SipUserData, AutoprovConsts.Software.FetchURL.Values.SipUserData)
        HelpersAutoprov.Software.BuildFetchUrlQS(pSB, AutoprovConsts.Software.FetchURL.Names.SipUserPwd, AutoprovConsts.Software.FetchURL.Values.SipUserPwd)
        pSB.Append("&echo")
        pURLqs = _license.autoprovURL
        pURLqs = pURLqs & "xwcg.aspx"
        pURLqs = pURLqs & pSB.ToString

        ' Each placeholder in the query is replaced with a fixed test value encrypted with the
        ' license salt. The license id gets a fresh GUID per row and tagstr gets this scheme's
        ' GUID, so the link calls the endpoint with sample data for this scheme.
        pURLqs = pURLqs.Replace("%%winuser%%", HelpersNinjaTools.EncryptString("test_winuser", _license.saltKey))
        pURLqs = pURLqs.Replace("%%winworkgroup%%", HelpersNinjaTools.EncryptString("test_workgroup", _license.saltKey))
        pURLqs = pURLqs.Replace("%%windomain%%", HelpersNinjaTools.EncryptString("test_domain", _license.saltKey))
        pURLqs = pURLqs.Replace("%%wincomputername%%", HelpersNinjaTools.EncryptString("test_computername", _license.saltKey))
        pURLqs = pURLqs.Replace("%%winlocalip%%", HelpersNinjaTools.EncryptString("192.168.0.99", _license.saltKey))
        pURLqs = pURLqs.Replace("%%license_id%%", HelpersNinjaTools.EncryptString(Guid.NewGuid.ToString, _license.saltKey))
        pURLqs = pURLqs.Replace("%%lcid%%", HelpersNinjaTools.EncryptString("1033", _license.saltKey))
        pURLqs = pURLqs.Replace("%%intusername%%", HelpersNinjaTools.EncryptString("test_intuser", _license.saltKey))
        pURLqs = pURLqs.Replace("%%intpassword%%", HelpersNinjaTools.EncryptString("test_intpass", _license.saltKey))
        pURLqs = pURLqs.Replace("%%userid%%", HelpersNinjaTools.EncryptString("test_user", _license.saltKey))
        pURLqs = pURLqs.Replace("%%authusername%%", HelpersNinjaTools.EncryptString("test_authuser", _license.saltKey))
        pURLqs = pURLqs.Replace("%%displayname%%", HelpersNinjaTools.EncryptString("test_display", _license.saltKey))
        pURLqs = pURLqs.Replace("%%password%%", HelpersNinjaTools.EncryptString("test_pass", _license.saltKey))
        pURLqs = pURLqs.Replace("%%tagstr%%", HelpersNinjaTools.EncryptString(pTagID, _license.saltKey))
        ' The download icon becomes the echo link's content, and the link opens in a new window.
        pImage = String.Format("<img src=""{0}"" alt=""{1}"" border=""0"" />", URLs.Images.Icons.x16.download, _t_echo)

        ' Each icon cell gets an image whose click calls showDetails with its own detail type. The
        ' edit cell passes 0 and the extend cell 1, and both open scheme.aspx.
        dItem(_commEdit).Text = HTML.ImageTag(URLs.Images.Icons.x16.edit, _t_edit, String.Format(showDetails, CInt(enuShowDetailTypes.scheme)), "")
        dItem(_commEditExtend).Text = HTML.ImageTag(URLs.Images.Icons.x16.compile, _t_edit, String.Format(showDetails, CInt(enuShowDetailTypes.schemeExtend)), "")
        dItem(_i_ShowParams).Text = HTML.ImageTag(URLs.Images.Icons.x16.params, _t_params, String.Format(showDetails, CInt(enuShowDetailTypes.params)), "")
        dItem(_i_ShowParamsEditor).Text = HTML.ImageTag(URLs.Images.Icons.x16.paramsEditor, _t_paramsEditor, String.Format(showDetails, CInt(enuShowDetailTypes.paramsEditor)), "")
        dItem(_i_ShowAccounts).Text = HTML.ImageTag(URLs.Images.Icons.x16.accounts, _t_accounts, String.Format(showDetails, CInt(enuShowDetailTypes.accounts)), "")
        dItem(_i_ShowContacts).Text = HTML.ImageTag(URLs.Images.Icons.x16.contacts, _t_contacts, String.Format(showDetails, CInt(enuShowDetailTypes.contacts)), "")
        dItem(_i_ShowLogs).Text = HTML.ImageTag(URLs.Images.Icons.x16.logs, _t_logs, String.Format(showDetails, CInt(enuShowDetailTypes.logs)), "")
        dItem(_i_ShowBrandFiles).Text = HTML.ImageTag(URLs.Images.Icons.x16.folder, _t_brandFiles, String.Format(showDetails, CInt(enuShowDetailTypes.brandFiles)), "")
        dItem(_i_ShowSetup).Text = HTML.ImageTag(URLs.Images.Icons.x16.setup, _t_brandSetups, String.Format(showDetails, CInt(enuShowDetailTypes.brandSetups)), "")
        dItem(_i_ShowStats).Text = HTML.ImageTag(URLs.Images.Icons.x16.stats, _t_pollStats, String.Format(showDetails, CInt(enuShowDetailTypes.pollStats)), "")
        dItem(_commEcho).Text = HTML.LinkTag(pURLqs, pImage, "", HTML.LinkTarget.blank)
        dItem(_commDuplicate).Text = HTML.ImageTag(URLs.Images.Icons.x16.duplicate, _t_duplicate, duplicateScheme, "")

        ' Zero or a negative maximum shows as the infinity sign; rGridSave stores 0 when the field
        ' is left blank.
        If pMaxLicences > 0 Then
            dItem(_i_maxLicences).Text = pMaxLicences
        Else
            dItem(_i_maxLicences).Text = "&infin;"
        End If
        ' Years up to 1899 mean no end date: rGridSave stores 1899-12-31 for a blank date, which
        ' shows blank here. A date before today is styled as an alert.
        If pValidUntil.Year > 1899 Then
            dItem(_i_validUntil).Text = HelpersObnorelPublic.Common.FormatDate(pValidUntil, False)
            dItem(_i_validUntil).CssClass = CStr(IIf(pValidUntil < Today, "lbl_alert", ""))
        Else
            dItem(_i_validUntil).Text = "&nbsp;"
        End If

        sTag(0) = "false"
        sTag(1) = Notification.enuEventType.FETCH
        sTag(2) = pTagID
        sTag(3) = ""
        sTag(4) = ""
        sTag(5) = pDesc

        ' The arguments go to showMessageEditor in order: false, the FETCH event type, the scheme
        ' GUID, two empty strings and the encoded description.
        showMessageEditor = String.Format("showMessageEditor({0}, {1}, '{2}', '{3}', '{4}', '{5}')", sTag)
        dItem(_commSendMessage).Text = HTML.ImageTag(URLs.Images.Icons.x16.sendMessage, _t_sendMessage, showMessageEditor, "")


        ' BrandSetups is used through shared settings and results. The format texts are set first,
        ' then the build lookup runs for this scheme, and BuildInfo and BuildDate are read right
        ' after it.
        Helpers.BrandSetups.NoVersionInfoText = "---/---"
        Helpers.BrandSetups.VersionInfoFormat = "{0}/{1}"
        Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, pTagID, True)
        dItem(_i_compiledVersion).Text = Helpers.BrandSetups.BuildInfo
        dItem(_i_compiledOn).Text = HelpersObnorelPublic.Common.FormatDate(Helpers.BrandSetups.BuildDate, True)

        ' Schemes with an alternative setup template show *Alt.Setup styled as an alert; others
        ' keep their template name in dark magenta.
        If CBool(HelpersLanbeVia.RadGrid.GetKeyValue(dItem, _i_hasAlternativeSetupTemplate)) Then
            dItem(_i_setupTemplate).Text = "*Alt.Setup"
            dItem(_i_setupTemplate).CssClass = "lbl_alert"
        Else
            dItem(_i_setupTemplate).Style.Add("color", "darkmagenta")
        End If
    End Sub

    ''' <summary>
    ''' Validates and saves the insert or edit form. Every failing check adds a message to errors,
    ''' and the save runs only when errors is empty; an empty schemeGUID means a new scheme.
    ''' </summary>
    Private Sub rGridSave(schemeGUID As String, gItem As GridItem, ByRef errors As ArrayList)
        Dim htValues As Hashtable = New Hashtable()
        Dim pNewValue As String
        Dim pTempDate As DateTime

        Dim pMaxLicences As Integer
        Dim pEnableBrandingValue As Integer
        Dim pActive_int As Integer
        Dim pAlphaNumeric As String
        Dim pDescription As String
        Dim pPollTimer As Integer
        Dim disablePollValue As Integer
        Dim pPriorPoll As Integer
        Dim setupTemplate As String
        Dim pPollIndex, pBrandId As Integer
        Dim pACSActive As Integer
        Dim pACSServer As String
        Dim pForceDisplayName, pForceUsername, pForceAuthUsername, pForcePassword As Integer
        Dim pFetchUrlSequence As AutoprovConsts.fetchUrlSequence


        ' Values are keyed by column unique name, the same _i_ constants the grid columns were
        ' built with.
        gItem.OwnerTableView.ExtractValuesFromItem(htValues, CType(gItem, GridEditableItem))
        pEnableBrandingValue = 0
        ' A scheme saved in brand mode on a branding license is marked as a brand scheme.
        If _license.enableBranding And vars.Brands Then pEnableBrandingValue = 1
        ' New schemes get a 32-character GUID, which is also used as the phone id below.
        If schemeGUID = "" Then schemeGUID = HelpersObnorelPublic.Common.NewGUID(32)

        setupTemplate = CStr(htValues(_i_setupTemplate))
        pDescription = CStr(htValues(_i_Description))
        pAlphaNumeric = schemeGUID

        ' Checkbox values become 1 or 0 for storage.
        pActive_int = CInt(IIf(CBool(htValues(_i_Active)), 1, 0))
        pPriorPoll = CInt(IIf(CBool(htValues(_i_PriorPoll)), 1, 0))
        pPollIndex = CInt(htValues(_i_pollIndex))
        pBrandId = CInt(htValues(_i_brandId))
        pForceDisplayName = CInt(IIf(CBool(htValues(_i_ForceDisplayName)), 1, 0))
        pForceUsername = CInt(IIf(CBool(htValues(_i_ForceUsername)), 1, 0))
        pForceAuthUsername = CInt(IIf(CBool(htValues(_i_ForceAuthUsername)), 1, 0))
        pForcePassword = CInt(IIf(CBool(htValues(_i_ForcePassword)), 1, 0))

        pFetchUrlSequence = CInt(htValues(_i_fetchUrlSequence))

        ' Max licences is kept as text so that blank input can mean 0, shown as no limit, and only
        ' non-blank text is parsed.
        pNewValue = CStr(htValues(_i_maxLicences))

        disablePollValue = 0
        pACSActive = 0
        pACSServer = ""

        ' The box is inverted on display, so a checked box stores 0 and an unchecked one stores 1.
        ' Without the license option the value is always 0.
        If _license.allowDisablePolling Then disablePollValue = CInt(IIf(CBool(htValues(_i_DisablePoll)), 0, 1))
        pPollTimer = CInt(htValues(_i_pollTimer))

        ' ACS fields are read only when the module is licensed, since their columns are hidden
        ' otherwise. Unlicensed saves store 0 and an empty server.
        If _enableACSProvisioning Then
            pACSActive = CInt(IIf(CBool(htValues(_i_ACSActive)), 1, 0))
            pACSServer = CStr(htValues(_i_ACSServer))
        End If

        pMaxLicences = 0
        ' The default for a blank date; rGridItemDataBound shows years up to 1899 as blank.
        pTempDate = New DateTime(1899, 12, 31)

        If pDescription = "" Then errors.Add(_e_emptyDescription)
        ' For example, 25 saves 25, blank saves 0, and abc adds the invalid-licences message.
        If pNewValue > "" Then
            Try
                pMaxLicences = CInt(pNewValue)
            Catch
                errors.Add(_e_invalidmMaxLicences)
            End Try
        End If

        Try
            Dim rDate As New RadCalendar
            ' The date is taken straight from the posted text box of the edit form's validUntil
            ' column and checked by assigning it to a RadCalendar. Blank text silently keeps the
            ' 1899 default; any other failure adds the invalid-date message.
            rDate.SelectedDate = CDate(Request.Form(gItem.UniqueID + "$TB_" + _i_validUntil))
            pTempDate = rDate.SelectedDate
        Catch
            If Request.Form(gItem.UniqueID + "$TB_" + _i_validUntil) > "" Then errors.Add(_e_invalidDate)
        End Try

        ' The phone id was set from the scheme GUID above, so this check fails only if that GUID
        ' is empty.
        If pAlphaNumeric = "" Then errors.Add(_e_emptyPhoneID)
        ' Description and phone id must be unique among schemes; the current scheme's GUID is
        ' passed with each check.
        If Queries2.Common.ExistingValue(schemeGUID, dbTables.Schemes, _i_Description, pDescription, GetType(String)) Then errors.Add(_e_existingDescription)
        If Queries2.Common.ExistingValue(schemeGUID, dbTables.Schemes, "phoneId", pAlphaNumeric, GetType(String)) Then errors.Add(_e_existingPhoneId)

        ' All the flags and values gathered above are saved in one call.
        If errors.Count = 0 Then
            If Queries2.Schemes.Save(schemeGUID, _
                                    pDescription, _
                                    pActive_int, _
                                    pEnableBrandingValue, _
                                    pAlphaNumeric, _
                                    disablePollValue, _
                                    pPollTimer, _
                                    pPriorPoll, _
                                    pPollIndex, _
                                    pBrandId, _
                                    setupTemplate, _
                                    pACSActive, _
                                    pACSServer, _
                                    pMaxLicences, _
                                    pTempDate, _
                                    pForceDisplayName, _
                                    pForceUsername, _
                                    pForceAuthUsername, _
                                    pForcePassword, _
                                    pFetchUrlSequence, _
                                    0, _
                                    False) Then
                ' For a country operator, the saved scheme's GUID is added to the operator's
                ' scheme list and the list is stored, so the scheme appears in their grid, as
                ' after a duplicate.
                If vars.agent.AgentType = HelpersObnorelPublic.Enums.AgentType.operatorCountry Then
                    vars.agent.Schemes.Add(schemeGUID)
                    Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersObnorelPublic.Common.ArrayToString(vars.agent.Schemes, ";"))
                End If
            End If
        End If
    End Sub
#End Region

End Class
