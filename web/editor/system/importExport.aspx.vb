' This page lets an agent with edit rights back up and restore the autoprov data. It can export
' chosen data sets to a downloadable .bin file, re-import such a file, and pull or push the whole
' database from or to a primary or fallback server over HTTP. _initPage runs once per request,
' from whichever Init event fires first. It loads the session variables, license, rights,
' localized strings and client script. Page_Load then wires the Ajax settings and shows the
' primary and fallback panels according to the license. Every import path goes through ImportData,
' whose counts ShowReport turns into a jQuery UI dialog, and the session variables are stored back
' on unload.
Option Explicit On

Imports Devart.Data.Universal
Imports Helpers
Imports HelpersAutoprov
Imports Telerik.Web.UI

Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls
Imports ObnorelPublic

''' <summary>
''' Code-behind page; IRequiresSessionState ensures Session is available, since both the agent data
''' and the primary-server info are read from it.
''' </summary>
Public Class editor_system_importExport
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Upload progress controls; the area is configured in rPogressArea_Init and positioned by the
    ''' script built in LoadJS.
    ''' </summary>
    Protected WithEvents rPogressManager As Global.Telerik.Web.UI.RadProgressManager
    Protected WithEvents lbl_Export As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cBox_Agents As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cBox_Schemes As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cBox_ParamsError As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cBox_Messages As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btn_Export As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbl_Import As Global.System.Web.UI.WebControls.Label
    Protected WithEvents upl_Import As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btn_Import As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents div_import As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents info_AutobackupPrimary As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btn_ImportFromPrimary As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btn_ExportToPrimary As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbl_ImportFromPrimary As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_ExportToPrimary As Global.System.Web.UI.WebControls.Label
    Protected WithEvents div_primary As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents info_AutobackupFallback As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btn_ImportFromFallback As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btn_ExportToFallback As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbl_ImportFromFallback As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_ExportToFallback As Global.System.Web.UI.WebControls.Label
    Protected WithEvents div_fallback As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rPogressArea As Global.Telerik.Web.UI.RadProgressArea
    Protected WithEvents div_progressArea As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Agent session data, read in _initPage and written back to Session in Page_Unload so changes
    ''' made during the request persist.
    ''' </summary>
    Protected vars As SessionVars
    ''' <summary>
    ''' Guards _initPage so it runs only once per request, although both rPogressArea_Init and
    ''' Page_Init call it.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' Set from the AgentsEdit right and used for both rights arguments of HasPageRights.
    ''' </summary>
    Private _rightEdit As Boolean

    Private _rAjaxManager As RadAjaxManager
    Private _rAjaxLoadPanel As RadAjaxLoadingPanel
    ''' <summary>
    ''' License from application state; its serverType and enableFallback decide which sync panels
    ''' appear and which sync buttons do anything.
    ''' </summary>
    Private _license As XLicense.Lic


#Region " Init "
    ''' <summary>
    ''' Localized texts filled by LoadLabels; they must be loaded before LoadJS, which bakes them
    ''' into the confirm dialogs and the client-side upload check.
    ''' </summary>
    Private _dialogBtnOk As String
    Private _dialogBtnCancel As String

    Private _e_uploadEmpty As String
    Private _e_uploadExtension As String
    Private _t_pageTitle As String

    Private _dialogConfirmExport As String
    Private _dialogConfirmExportToPrimary As String
    Private _dialogConfirmImportFromPrimary As String
    Private _dialogConfirmExportToFallback As String
    Private _dialogConfirmImportFromFallback As String

    ''' <summary>
    ''' Format string with one placeholder, filled with the formatted date of the last automatic
    ''' backup in LoadObjects.
    ''' </summary>
    Private _t_lastBackupFormat As String
#End Region

#Region " Page Load/Unload "
    '' Verrify rigts after autoprovInit in global.asax. Initialize Variables, 
    Private Sub _initPage()
        ' The flag is set before any work so that a second call in the same request returns at
        ' once.
        If Not _pageInitialized Then
            _pageInitialized = True

            vars = CType(Session("SessionVariables"), SessionVars)
            ' Without a session object or with an empty agent GUID, the request is sent to the
            ' error page; Response.Redirect ends the response, so the code below never sees a
            ' missing agent.
            If (vars Is Nothing) OrElse (vars.agent.GUID = "") Then
                Response.Redirect("../../editor/builder/error.aspx")
            End If

            Dim agent As HelpersObnorelPublic.Structures.Agent = vars.agent

            Me._rightEdit = HelpersObnorelPublic.PageRights.HasRight(agent, Enums.Rights.AgentsEdit)
            Me._license = DirectCast(Application("AppVarName_License"), XLicense.Lic)
            ' Checks page access with the edit right passed for both right arguments, using the
            ' given message for agents who lack it.
            HelpersObnorelPublic.PageRights.HasPageRights(agent, Me._rightEdit, Me._rightEdit, "You are not allowed to see this page!")

            ' Order matters: the page title and the script in LoadJS both use strings that
            ' LoadLabels has just loaded.
            LoadLabels()
            Helpers.Common.SetPageTitle(Me._t_pageTitle)
            LoadJS()
        End If
    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Disables caching so the browser always fetches a fresh page after long import or export
        ' runs.
        Response.Cache.SetCacheability(HttpCacheability.NoCache) '' avoid Highest priority: This could take upost to 5 minutes, be sure to reset browsercashe 
        ' Runs on every request, postbacks included, so the Ajax settings and the longer async
        ' timeout are in place before the button click events fire.
        LoadAjax()
        ' Images, checkbox visibility and backup info are set only on the first load; on postbacks
        ' these control properties come back from view state.
        If Not Me.IsPostBack Then
            LoadObjects()
        End If

        ' The pull/push-to-primary panel is shown only when this server is licensed as a fallback;
        ' the fallback panel only when the license enables a fallback.
        Me.div_primary.Visible = (Me._license.serverType = XLicense.Enums.ServerType.fallback) '' solo se Backup Server
        Me.div_fallback.Visible = Me._license.enableFallback
    End Sub

    ''' <summary>
    ''' Stores the possibly changed session object back under the same key used in _initPage.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If Not vars Is Nothing Then
            Session("SessionVariables") = vars
        End If
    End Sub
#End Region

#Region " Private Subs "
    ''' <summary>
    ''' Loads resource strings by numeric index under the page key, then sets label and checkbox
    ''' texts, and finally sets the default export selection.
    ''' </summary>
    Private Sub LoadLabels()
        Dim lang As Integer = vars.Language
        Dim rm As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(lang)

        Dim pageName As String = "editor_builder_system_importExport"
        Dim suffix As String = ""

        ' Indices 2 to 10 map to the title, the two upload errors, the five confirm texts and the
        ' backup date format.
        Me._t_pageTitle = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 2, True)
        Me._dialogBtnOk = HelpersObnorelPublic.Resources.GetGeneralString(rm, HelpersObnorelPublic.Resources.GeneralStrings.btnOk, "", True)
        Me._dialogBtnCancel = HelpersObnorelPublic.Resources.GetGeneralString(rm, HelpersObnorelPublic.Resources.GeneralStrings.btnCancel, "", True)

        Me._e_uploadEmpty = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 3, False)
        Me._e_uploadExtension = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 4, False)

        Me._dialogConfirmExport = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 5, False)
        Me._dialogConfirmExportToPrimary = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 6, False)
        Me._dialogConfirmImportFromPrimary = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 7, False)
        Me._dialogConfirmExportToFallback = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 8, False)
        Me._dialogConfirmImportFromFallback = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 9, False)
        Me._t_lastBackupFormat = HelpersObnorelPublic.Resources.GetString(rm, pageName, suffix, 10, False)

        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.lbl_Export)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.lbl_Import)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.lbl_ImportFromPrimary)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.lbl_ExportToPrimary)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.lbl_ImportFromFallback)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.lbl_ExportToFallback)

        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.cBox_Agents)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.cBox_Schemes)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.cBox_ParamsError)
        HelpersObnorelPublic.Resources.GetControlString(rm, pageName, suffix, True, Me.cBox_Messages)

        ' These fixed English texts overwrite whatever GetControlString just put on the same
        ' controls, so the resource texts for these controls never show.
        Me.lbl_Import.Text = "Import schemes, groups, accounts, params and messages from text file to database:"
        Me.lbl_ImportFromPrimary.Text = "Import database from primary"
        Me.lbl_ExportToPrimary.Text = "Export database to primary"
        Me.lbl_ImportFromFallback.Text = "Import database from fallback"
        Me.lbl_ExportToFallback.Text = "Export database to fallback"

        Me.cBox_Agents.Text = "Agents"
        Me.cBox_Schemes.Text = "Schemes"
        Me.cBox_ParamsError.Text = "ErrorParams"
        Me.cBox_Messages.Text = "Messages"

        ' Default selection: everything except agents is exported unless the user changes it.
        Me.cBox_Schemes.Checked = True
        Me.cBox_ParamsError.Checked = True
        Me.cBox_Messages.Checked = True

    End Sub

    ' Function to find controls on Master Page and hook event 
    Private Sub LoadAjax()
        ' Both controls must exist on the master page under these IDs; they are found again on
        ' every request.
        Me._rAjaxManager = DirectCast(Master.FindControl("rAjaxManager"), RadAjaxManager)
        Me._rAjaxLoadPanel = DirectCast(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)

        ' Each server sync button is its own Ajax trigger and target and shows the loading panel;
        ' btn_Export and btn_Import are left out so they do full postbacks, which the file
        ' download and file upload need.
        Me._rAjaxManager.AjaxSettings.AddAjaxSetting(btn_ImportFromPrimary, btn_ImportFromPrimary, Me._rAjaxLoadPanel)
        Me._rAjaxManager.AjaxSettings.AddAjaxSetting(btn_ImportFromFallback, btn_ImportFromFallback, Me._rAjaxLoadPanel)
        Me._rAjaxManager.AjaxSettings.AddAjaxSetting(btn_ExportToPrimary, btn_ExportToPrimary, Me._rAjaxLoadPanel)
        Me._rAjaxManager.AjaxSettings.AddAjaxSetting(btn_ExportToFallback, btn_ExportToFallback, Me._rAjaxLoadPanel)

        '' Set Timeout to 6 minutes (from 90 seconds) 
        Dim scriptMgr As ScriptManager = Nothing

        ' Any error while looking up the script manager is swallowed; the timeout is then just
        ' left unchanged.
        Try
            scriptMgr = DirectCast(Master.FindControl("sm"), ScriptManager)
        Catch ex As Exception
        End Try

        If scriptMgr IsNot Nothing Then
            ' 6 * 60 = 360 seconds for async postbacks, long enough for the server sync buttons.
            scriptMgr.AsyncPostBackTimeout = 6 * 60
        End If
    End Sub

    ''' <summary>
    ''' Registers confirm dialogs for the export and sync buttons, styles the holder boxes, adds
    ''' client-side checks for the upload, and positions the progress area.
    ''' </summary>
    Private Sub LoadJS()
        Dim js As New StringBuilder
        Dim n As String = Environment.NewLine

        ' Each registration attaches the localized confirm text and the OK/Cancel captions to its
        ' button, so the action only runs after the user confirms.
        HelpersObnorelPublic.jQueryUI.RegisterDialogConfirm(Me.btn_Export, Me._dialogConfirmExport, _dialogBtnOk, _dialogBtnCancel, True, "", "", True)

        HelpersObnorelPublic.jQueryUI.RegisterDialogConfirm(Me.btn_ImportFromPrimary, Me._dialogConfirmImportFromPrimary, _dialogBtnOk, _dialogBtnCancel, True, "", "", True)
        HelpersObnorelPublic.jQueryUI.RegisterDialogConfirm(Me.btn_ImportFromFallback, Me._dialogConfirmImportFromFallback, _dialogBtnOk, _dialogBtnCancel, True, "", "", True)

        HelpersObnorelPublic.jQueryUI.RegisterDialogConfirm(Me.btn_ExportToPrimary, Me._dialogConfirmExportToPrimary, _dialogBtnOk, _dialogBtnCancel, True, "", "", True)
        HelpersObnorelPublic.jQueryUI.RegisterDialogConfirm(Me.btn_ExportToFallback, Me._dialogConfirmExportToFallback, _dialogBtnOk, _dialogBtnCancel, True, "", "", True)

        '' ------------------------------------------------------------------------------------------------
        '' Controls layout

        js.Append(n & "$(function(){")
        ' Styles every .div_holder box as a fixed 420px wide rounded panel; the progress area
        ' position below depends on this width.
        js.Append(n & "        $('.div_holder').css({ 'width':'420px', 'padding':'10px', 'margin':'10px', 'border':'solid 1px gray', '-webkit-border-radius':'7px', '-moz-border-radius':'7px', 'border-radius':'7px','background':'#ddd' });")
        js.Append(n & "        $('.div_holder table td').css({ 'text-align':'center' });")

        '' ------------------------------------------------------------------------------------------------
        '' Controls fucntions
        js.AppendFormat(n & "  $('#{0}').click(function() {{", btn_Import.ClientID)
        ' Client-side check before upload: an empty path or a name not ending in the accepted
        ' extension cancels the postback and shows the extension error for 5000 ms.
        js.AppendFormat(n & "      var uplImportValue = $('#{0}').val();", upl_Import.ClientID)
        js.Append(n & "            var retValue = true;")
        js.Append(n & "            if (uplImportValue.length==0) retValue = false;")
        ' The lowercased extension is used as a regular expression anchored with $, compared with
        ' the lowercased file path; for example "C:\Data\Backup.BIN" becomes "c:\data\backup.bin"
        ' and matches.
        js.AppendFormat(n & "      if (!uplImportValue.toLowerCase().match('{0}$')) retValue = false;", _acceptedFileExtension.ToLower)
        js.AppendFormat(n & "      if (!retValue) showInfobox('{0}',1,5000);", Me._e_uploadExtension)
        js.Append(n & "            return retValue;")
        js.Append(n & "        });")


        ' Places the progress area absolutely at the top of the import box and to the right of the
        ' holders; with the 420px holder width the left offset is 420 + 60 = 480px.
        js.AppendFormat(n & "  $('#{0}').css({{ 'position':'absolute', 'top':$('#{1}').offset().top+'px', 'left':($('.div_holder').width() + 60)+'px' }})", Me.div_progressArea.ClientID, Me.div_import.ClientID)

        js.Append(n & "});")

        ' The whole script runs on document ready, after the controls referenced by their
        ' ClientIDs exist.
        HelpersObnorelPublic.Scripts.RegisterBlockHeader(js.ToString, "")

    End Sub

    ''' <summary>
    ''' Sets the button icons, limits the export choices by agent type, and shows the date of the
    ''' last automatic backup.
    ''' </summary>
    Private Sub LoadObjects()
        Me.btn_Export.ImageUrl = Consts.URLs.Images.Icons.x48.export
        Me.btn_Import.ImageUrl = Consts.URLs.Images.Icons.x48.import

        Me.btn_ExportToFallback.ImageUrl = Consts.URLs.Images.Icons.x48.dbToServer
        Me.btn_ExportToPrimary.ImageUrl = Consts.URLs.Images.Icons.x48.dbToServer

        Me.btn_ImportFromFallback.ImageUrl = Consts.URLs.Images.Icons.x48.serverToDb
        Me.btn_ImportFromPrimary.ImageUrl = Consts.URLs.Images.Icons.x48.serverToDb

        '' Sales and Operators do not have rights on messages, lang and params!
        If vars.agent.AgentType >= HelpersObnorelPublic.Enums.AgentType.Sales Then
            ' AgentType is compared by value, so Sales and every higher type are affected; the
            ' boxes are unchecked as well as hidden because btn_Export reads Checked regardless of
            ' visibility.
            Me.cBox_Messages.Visible = False
            Me.cBox_ParamsError.Visible = False
            Me.cBox_Messages.Checked = False
            Me.cBox_ParamsError.Checked = False
        End If

        ' Backup info matters only where server sync is possible: when fallback is enabled or this
        ' server is itself the fallback.
        If (Me._license.enableFallback Or Me._license.serverType = XLicense.Enums.ServerType.fallback) Then
            Dim lastBackup As DateTime = Queries2.ImportExport.GetLastAutoBackup
            ' A year of 1899 or earlier, for example DateTime.MinValue with year 1, is treated as
            ' no backup, and the labels keep their markup text.
            If lastBackup.Year > 1899 Then
                ' The date is always formatted with the de_DE code, whatever the user's language,
                ' and both panels show the same text.
                Me.info_AutobackupPrimary.Text = String.Format(Me._t_lastBackupFormat, HelpersObnorelPublic.Formatting.FormatDate(lastBackup, HelpersObnorelPublic.LanguageCodes.de_DE, True, True, True, True))
                Me.info_AutobackupFallback.Text = Me.info_AutobackupPrimary.Text
                Me.info_AutobackupPrimary.CssClass = "alertGreen"
                Me.info_AutobackupFallback.CssClass = "alertGreen"
            End If
        End If
    End Sub

    '' Backup Database
    Protected Sub btn_Export_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Export.Click
        ' Each checkbox decides whether its data set goes into the export file.
        Dim exportAgents As Boolean = HelpersObnorelPublic.Controls.GetCheckBoxValue(Me.cBox_Agents)
        Dim exportSchemes As Boolean = HelpersObnorelPublic.Controls.GetCheckBoxValue(Me.cBox_Schemes)
        Dim exportParams As Boolean = HelpersObnorelPublic.Controls.GetCheckBoxValue(Me.cBox_ParamsError)
        Dim exportMessages As Boolean = HelpersObnorelPublic.Controls.GetCheckBoxValue(Me.cBox_Messages)
        ' Nothing is sent when the export yields null or no bytes; the page then simply renders
        ' again.
        Dim dataByte() As Byte = Queries2.ImportExport.ExportData(exportAgents, exportSchemes, exportParams, exportMessages)

        If Not dataByte Is Nothing AndAlso dataByte.Length > 0 Then
            ' The name carries the server's local time as yyyyMMdd_HHmmss and ends in .bin, so the
            ' downloaded file passes the import extension check.
            Dim fileName As String = String.Format("export_ninja_autoprov_{0}.bin", Format(Now, "yyyyMMdd_HHmmss"))
            HelpersObnorelPublic.HTTP.ResponseBYTE(dataByte, fileName, HelpersObnorelPublic.HTTP.ResponseType.binary, Nothing)
        End If
    End Sub

    '' Restore backup database
    Protected Sub btn_Import_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Import.Click
        ' The server repeats the client checks, since the client script can be bypassed.
        Dim cntFiles As HttpFileCollection = Request.Files
        If cntFiles.Count = 0 Then
            ShowReport(1, Me._e_uploadEmpty, Nothing, True)
            Exit Sub
        End If

        ' GetFileName drops any client-side directory part that some browsers send with the name.
        Dim fileName As String = Path.GetFileName(cntFiles(0).FileName)
        ' Lowercasing makes the comparison case-insensitive; "DUMP.BIN" gives ".bin" and is
        ' accepted, while "dump.bin.txt" gives ".txt" and is rejected.
        Dim fileExtension As String = Path.GetExtension(fileName).ToLower

        If fileExtension <> _acceptedFileExtension Then
            ShowReport(1, Me._e_uploadExtension, Nothing, True)
            Exit Sub
        End If

        ' Reads exactly ContentLength bytes from the uploaded stream.
        Dim fileBytes() As Byte = HelpersObnorelPublic.InOut.StreamToByteArray(cntFiles(0).InputStream, cntFiles(0).ContentLength)
        Dim cntErrors As Integer = 0
        Dim report As String = ""
        ' A manual upload neither clears tables first nor records an automatic backup.
        ImportData(fileBytes, False, False, cntErrors, report)
        ' Passing the bytes makes the report end with the uploaded size.
        ShowReport(cntErrors, report, fileBytes, True)
    End Sub


    '' Import from primary to local
    Protected Sub btn_ImportFromPrimary_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_ImportFromPrimary.Click
        '' No Clear - No autobackup
        If Me._license.serverType = XLicense.Enums.ServerType.primary Then
            ' A primary server has no primary to pull from.
            Exit Sub
        End If
        ' The primary server data is expected in the session under this key.
        Dim licPrimary As XLicense.LicPrimaryServer = DirectCast(Session("Session_PrimaryServer"), XLicense.LicPrimaryServer)
        ' In VB string comparison Nothing counts as empty, so this is false for a missing or empty
        ' URL and nothing happens then.
        If licPrimary.AutoprovURL > "" Then
            Dim url As String = HelpersAutoprov.Services.BuildServiceURL(licPrimary.AutoprovURL, HelpersAutoprov.Services.Service.export, "", "", "")
            Dim requestError As String = ""
            ' 20 * 60 = 1200 seconds download timeout; if no bytes arrive, ImportData reports an
            ' empty buffer.
            Dim fileBytes() As Byte = HelpersObnorelPublic.HTTP.RequestBytes(url, "", "", "", 20 * 60, requestError) '' 20 minutes

            Dim cntErrors As Integer = 0
            Dim report As String = ""
            ' A server pull clears the tables before import and records an automatic backup, so
            ' the local data becomes a copy of the primary.
            ImportData(fileBytes, True, True, cntErrors, report)
            ShowReport(cntErrors, report, fileBytes, True)
        End If
    End Sub

    '' Export from local to primary
    Protected Sub btn_ExportToPrimary_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_ExportToPrimary.Click
        '' No Clear on primary!
        If Me._license.serverType = XLicense.Enums.ServerType.primary Then
            ' Pushing is only done from a non-primary server toward the primary.
            Exit Sub
        End If

        ' Tables sent to the other server; btn_ExportToFallback uses the same list, so a table
        ' added to one push should be added to the other as well.
        Dim dbTablesToExport() As AutoprovConsts.dbTables =
            New AutoprovConsts.dbTables() {AutoprovConsts.dbTables.messages, AutoprovConsts.dbTables.problemsType,
                AutoprovConsts.dbTables.params, AutoprovConsts.dbTables.langs, AutoprovConsts.dbTables.licenses,
                AutoprovConsts.dbTables.agents, AutoprovConsts.dbTables.accounts, AutoprovConsts.dbTables.accountsAuth2,
                AutoprovConsts.dbTables.accountsSrvSubscribers, AutoprovConsts.dbTables.maillists, AutoprovConsts.dbTables.maillistsDetailNumbers
            }

        Dim licPrimary As XLicense.LicPrimaryServer = DirectCast(Session("Session_PrimaryServer"), XLicense.LicPrimaryServer)
        If licPrimary.AutoprovURL > "" Then
            ' The local export is built only after the URL check passes.
            Dim fileBytes() As Byte = Queries2.ImportExport.ExportDatabase(dbTablesToExport, Nothing)
            Dim url As String = HelpersAutoprov.Services.BuildServiceURL(licPrimary.AutoprovURL, HelpersAutoprov.Services.Service.import, "", "", "")
            Dim answer As String = ""
            ' The remote server's text answer is shown with line breaks turned into <br>; unlike
            ' imports, no redirect follows.
            HelpersObnorelPublic.HTTP.PostBytes(url, fileBytes, answer)
            HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(Replace(answer, Environment.NewLine, "<br>"), False, 0)
        End If
    End Sub


    '' Import from fallback to local
    Protected Sub btn_ImportFromFallback_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_ImportFromFallback.Click
        ' A fallback server does not pull from a fallback.
        If Me._license.serverType = XLicense.Enums.ServerType.fallback Then
            Exit Sub
        End If

        ' Requires both the enable flag and a non-empty fallback URL in the license.
        If (Me._license.enableFallback = True) AndAlso (Me._license.fallbackAutoprovURL <> "") Then
            ' Unlike the primary calls, this server's GUID is passed when building the service
            ' URL.
            Dim url As String = HelpersAutoprov.Services.BuildServiceURL(Me._license.fallbackAutoprovURL, HelpersAutoprov.Services.Service.export, "", Me._license.serverGUID, "")
            Dim requestError As String = ""
            Dim fileBytes() As Byte = HelpersObnorelPublic.HTTP.RequestBytes(url, "", "", "", 20 * 60, requestError) '' 20 minutes

            Dim cntErrors As Integer = 0
            Dim report As String = ""
            ImportData(fileBytes, True, True, cntErrors, report)
            ShowReport(cntErrors, report, fileBytes, True)
        End If
    End Sub

    '' Export from local to fallback
    Protected Sub btn_ExportToFallback_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_ExportToFallback.Click
        ' A fallback server does not push to a fallback.
        If Me._license.serverType = XLicense.Enums.ServerType.fallback Then
            Exit Sub
        End If

        If (Me._license.enableFallback = True) AndAlso (Me._license.fallbackAutoprovURL <> "") Then
            Dim dbTablesToExport() As AutoprovConsts.dbTables =
                New AutoprovConsts.dbTables() {AutoprovConsts.dbTables.messages, AutoprovConsts.dbTables.problemsType,
                    AutoprovConsts.dbTables.params, AutoprovConsts.dbTables.langs, AutoprovConsts.dbTables.licenses,
                    AutoprovConsts.dbTables.agents, AutoprovConsts.dbTables.accounts, AutoprovConsts.dbTables.accountsAuth2,
                    AutoprovConsts.dbTables.accountsSrvSubscribers, AutoprovConsts.dbTables.maillists, AutoprovConsts.dbTables.maillistsDetailNumbers
                }

            ' Same table list as the push to primary, built only once the license checks pass.
            Dim fileBytes() As Byte = Queries2.ImportExport.ExportDatabase(dbTablesToExport, Nothing)
            ' The import service URL also carries this server's GUID.
            Dim url As String = HelpersAutoprov.Services.BuildServiceURL(Me._license.fallbackAutoprovURL, HelpersAutoprov.Services.Service.import, "", Me._license.serverGUID, "")
            Dim answer As String = ""
            HelpersObnorelPublic.HTTP.PostBytes(url, fileBytes, answer)
            HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(Replace(answer, Environment.NewLine, "<br>"), False, 0)
        End If
    End Sub


#End Region

#Region " Import "
    ''' <summary>
    ''' Imports a backup buffer and returns its results through cntErrors and report.
    ''' clearBeforeImport empties tables first, and autobackup records the run. A required restart
    ''' schedules a redirect to the login page.
    ''' </summary>
    Private Sub ImportData(ByVal data() As Byte, ByVal clearBeforeImport As Boolean, ByVal autobackup As Boolean, ByRef cntErrors As Integer, ByRef report As String)
        ' An empty or missing buffer counts as one error, so ShowReport keeps the user on the page
        ' instead of redirecting.
        If data Is Nothing OrElse data.Length = 0 Then
            report = "Imported data buffer seems to be empty!"
            cntErrors = 1
            Exit Sub
        End If

        Dim recMain As Integer = 0
        Dim recCleared As Integer = 0
        Dim recIns As Integer = 0
        Dim restart As Boolean = False
        Dim reloadAgentSchemes As Boolean = False

        ' When the import returns False, report stays as the caller passed it, and cntErrors holds
        ' whatever the import left in it.
        If Queries2.ImportExport.ImportData(data, clearBeforeImport, recMain, recCleared, recIns, cntErrors, restart, reloadAgentSchemes) Then

            If autobackup Then
                ' Records the buffer size and the main, insert and error counts as the latest
                ' automatic backup.
                Queries2.ImportExport.SaveAutoBackup(data.Length, recMain, recIns, cntErrors)
            End If

            If reloadAgentSchemes Then
                ' The flag is replaced by the result of rewriting the agent's schemes joined with
                ' ";", so the "reloaded" line below appears only if that update returned True.
                reloadAgentSchemes = Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersObnorelPublic.Common.ArrayToString(vars.agent.Schemes, ";"))
            End If

            Dim sb As New StringBuilder
            ' For example 5 affected tables, 5 cleared, 1200 inserts and 0 errors give four lines
            ' joined by <br>, which ShowReport places as HTML into the dialog.
            sb.AppendFormat("{0} tables affected", recMain) : sb.Append("<br>")
            sb.AppendFormat("{0} tables cleared", recCleared) : sb.Append("<br>")
            sb.AppendFormat("{0} inserts done", recIns) : sb.Append("<br>")
            sb.AppendFormat("{0} skip errors", cntErrors)

            If reloadAgentSchemes Then
                sb.Append("<br>")
                sb.AppendFormat("Application schemes reloaded: {0}", reloadAgentSchemes.ToString)
            End If

            report = sb.ToString

            ' After a restart-requiring import, the script sends the browser to the login page
            ' after 10000 ms, that is 10 seconds.
            If restart Then '' Avoid the page to go further
                Dim sbs As New StringBuilder
                sbs.AppendFormat("setTimeout(""document.location='{0}'"", 10000)", "../../editor/builder/login.aspx")
                Me._rAjaxManager.ResponseScripts.Add(sbs.ToString)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a modal jQuery UI dialog from the report, appends the data size when data is given,
    ''' and registers it as a startup script.
    ''' </summary>
    Private Sub ShowReport(ByVal cntErrors As Integer, ByVal report As String, ByVal data() As Byte, ByVal useScriptManager As Boolean)
        Dim js As New StringBuilder
        Dim n As String = Environment.NewLine

        '' Add the data size 
        If Not data Is Nothing Then
            ' Appends the size in human-readable form; the manual upload and both server pulls
            ' pass their bytes, so their reports all end with it.
            report &= String.Format("<br>Total: <b>{0}</b> bytes", HelpersObnorelPublic.Common.GetFileSize(data.Length, True))
        End If

        '' Write the dialogBox
        js.Append(n & "$(document).ready(function(){")
        js.Append(n & "        $('<div></div>')")
        js.Append(n & "        .appendTo('body')")
        js.Append(n & "        .empty()")
        js.Append(n & "        .css({'text-align':'center'})")
        js.AppendFormat(n & "  .html('{0}')", report)
        js.Append(n & "        .dialog({")
        js.Append(n & "            bgiframe: true,")
        js.Append(n & "            autoOpen: true,")
        js.Append(n & "            modal: true,")

        ' With no errors, both OK and closing the dialog go to the login page. location.replace
        ' leaves no history entry to go back to. With errors, OK only closes the dialog and the
        ' user stays.
        If cntErrors = 0 Then
            js.AppendFormat(n & "  close: function() {{ window.location.replace('{0}') }},", "../../editor/builder/login.aspx")
            js.Append(n & "        buttons: {")
            js.AppendFormat(n & "      OK: function() {{ window.location.replace('{0}') }}", "../../editor/builder/login.aspx")
            js.Append(n & "        }")
        Else
            js.Append(n & "        buttons: {")
            js.Append(n & "            OK: function() { $(this).dialog('close'); }")
            js.Append(n & "        }")
        End If
        js.Append(n & "        });")
        js.Append(n & "});")

        If useScriptManager Then
            ' ScriptManager registration also works for the partial postbacks of the Ajax-enabled
            ' sync buttons, which a plain header block would not reach.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "", js.ToString, True)
        Else
            HelpersObnorelPublic.Scripts.RegisterBlockHeader(js.ToString, False)
        End If
    End Sub
#End Region

#Region " Upload File "
    ''' <summary>
    ''' Must stay lowercase: the server compares it with a lowercased extension and the client
    ''' script lowercases the path before matching.
    ''' </summary>
    Private Const _acceptedFileExtension As String = ".bin"
    Private _acceptedFileExtensions() As String = {_acceptedFileExtension}
#End Region

#Region " Progress Area "
    ''' <summary>
    ''' A child control's Init fires before the page's Init, so _initPage is called here first to
    ''' make vars available for the language choice.
    ''' </summary>
    Protected Sub rPogressArea_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rPogressArea.Init
        _initPage()
        '' example: http://docs.telerik.com/devtools/aspnet-ajax/controls/progressarea/examples/uploadprogressindication/defaultcs.aspx
        '' http://www.telerik.com/help/aspnet-ajax/progress-sample-usages.html

        Dim _language As String = IIf(Me.vars.Language = HelpersObnorelPublic.Enums.Language.German, "de-DE", "en-US")

        ' German users get the de-DE culture for the progress texts; every other language gets
        ' en-US.
        With Me.rPogressArea
            .Skin = "Default"
            .Culture = System.Globalization.CultureInfo.CreateSpecificCulture(_language)
            .DisplayCancelButton = True
            ' The indicator flags are combined with Or, so the area shows the total bar, the
            ' percent, the elapsed and estimated time, and the transfer speed.
            .ProgressIndicators = Telerik.Web.UI.Upload.ProgressIndicators.TotalProgressBar Or Telerik.Web.UI.Upload.ProgressIndicators.TotalProgressPercent Or Telerik.Web.UI.Upload.ProgressIndicators.TimeElapsed Or Telerik.Web.UI.Upload.ProgressIndicators.TimeEstimated Or Telerik.Web.UI.Upload.ProgressIndicators.TransferSpeed
        End With
    End Sub
#End Region

End Class
