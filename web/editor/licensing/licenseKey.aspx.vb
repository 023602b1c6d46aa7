' Lets an admin agent view, regenerate and save the license key record named by the "guid" query
' string. Init reads the session and the application-wide license, sets the admin flag, and loads
' the localized labels and client script. Load then either clears the page or fills the controls
' from the database on the first request. The generate button builds a new key from the hidden
' brand and date fields and sends it back through an AJAX update of the key label. Save writes
' that shown key with the posted counter, date and parameters, and the session object is written
' back on unload.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Imports AutoprovConsts
Imports AutoprovLibs.v1
Imports HelpersAutoprov
Imports HelpersAutoprov.XLicense
Imports HelpersObnorelPublic
Imports HelpersObnorelPublic.Notification

''' <summary>
''' License key.
''' </summary>
Public Class editor_licensing_licenseKey
  Inherits System.Web.UI.Page
  Implements System.Web.SessionState.IRequiresSessionState

#Region "Controls"
  ''' <summary>
  ''' The hidden GUID, brand and date fields carry the record's values across postbacks, because the
  ''' click handlers read them instead of querying the record again.
  ''' </summary>
  Protected WithEvents hid_GUID As HiddenField
  Protected WithEvents hid_update As HiddenField
  Protected WithEvents hid_BrandID As HiddenField
  Protected WithEvents hid_LicenseDate As HiddenField
  Protected WithEvents lbl_customerNumber As Label
  Protected WithEvents val_customerNumber As Label
  Protected WithEvents lbl_invoiceNumber As Label
  Protected WithEvents val_invoiceNumber As Label
  Protected WithEvents lbl_licenseKey As Label
  Protected WithEvents val_licenseKey As Label
  Protected WithEvents btn_generateCode As ImageButton
  Protected WithEvents lbl_licenseDate As Label
  Protected WithEvents tbox_licenseDate As TextBox
  Protected WithEvents lbl_licenseCounter As Label
  Protected WithEvents tbox_licenseCounter As TextBox
  Protected WithEvents btn_save As ImageButton
  Protected WithEvents lbl_params As Label
  Protected WithEvents tbox_params As TextBox
#End Region

#Region "Local vars"
  ''' <summary>
  ''' Session variables.
  ''' </summary>
  Protected vars As SessionVars

  ''' <summary>
  ''' Local var for preveting page be initialized twice.
  ''' </summary>
  Private pageInitialized As Boolean = False

  ''' <summary>
  ''' Common license.
  ''' </summary>
  Private _license As Lic

  ''' <summary>
  ''' Label for "Saved".
  ''' </summary>
  Private _t_saved As String

  ''' <summary>
  ''' Label for "license date".
  ''' </summary>
  Private _a_licenseDate As String

  ''' <summary>
  ''' Local var for Super Admin.
  ''' </summary>
  Private _IsWwwMyProvisioningSuperAdmin As Boolean = False
#End Region

#Region "Page events"

#Region "Init"
  ''' <summary>
  ''' The pageInitialized guard makes repeated calls do the work only once.
  ''' </summary>
  Private Sub InitPage()
    If Not Me.pageInitialized Then
      Me.pageInitialized = True

      Try
        ' A missing or mistyped session entry leaves vars as Nothing, and the next check then
        ' redirects to the error page.
        vars = DirectCast(Session("SessionVariables"), SessionVars)
      Catch
      End Try

      If vars Is Nothing OrElse vars.agent.GUID = "" Then
        Response.Redirect("../../editor/builder/error.aspx")
      End If

      ' The license is taken from application state, so it is shared by all requests. Its
      ' customerGUID, together with the agent type, decides the admin flag that Load and both
      ' click handlers check.
      _license = DirectCast(Application("AppVarName_License"), Lic)
      _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, vars.agent.AgentType)

      LoadLabels()
      LoadJS()
    End If
  End Sub
  ''' <summary>
  ''' Init runs before Load and before postback click events, so vars, _license, the admin flag and
  ''' the labels are ready for them.
  ''' </summary>
  Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
    InitPage()
  End Sub
#End Region

#Region "Load"
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    ' AJAX settings are registered on every request, postbacks included, so the generate button
    ' keeps its partial update of the key label.
    LoadAjax()

    If Not IsPostBack Then
      ' Get GUID.
      Me.hid_GUID.Value = Request.QueryString("guid")

      ' Without a guid or without the admin flag, the controls are cleared and no record is
      ' loaded. On postbacks, the fields keep their view state instead.
      If Me.hid_GUID.Value = "" Or Not _IsWwwMyProvisioningSuperAdmin Then
        PageRights.ClearPageControls("")
      Else
        LoadObjects()
        LoadValues()
      End If
    End If
  End Sub
#End Region

#Region "Unload"
  Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
    ' Stores vars back into the session so that changes made during the request are kept.
    If Not vars Is Nothing Then Session("SessionVariables") = vars
  End Sub
#End Region

#End Region

  ''' <summary>
  ''' Registers a header script that finds the hosting RadWindow. On document ready, it sets both
  ''' value labels to the wider of their two widths plus 4 pixels; for example, widths 120 and 90
  ''' give 124 for each.
  ''' </summary>
  Private Sub LoadJS()
    Dim sb As New StringBuilder
    Dim nl As String = Environment.NewLine
    With sb
      .Append(nl + "    function GetRadWindow() { ")
      .Append(nl + "        var oWindow = null;")
      .Append(nl + "        if (window.radWindow)")
      .Append(nl + "            oWindow = window.radWindow;")
      .Append(nl + "        else if (window.frameElement.radWindow)")
      .Append(nl + "            oWindow = window.frameElement.radWindow;")
      .Append(nl + "        return oWindow;")
      .Append(nl + "    }")
      '--------------------------------------------------------------------------
      .Append(nl + "$(document).ready(function(){")
      .AppendFormat(nl + "  var inMaxWidth = Math.max($('#{0}').width(), $('#{1}').width());", val_customerNumber.ClientID, val_invoiceNumber.ClientID)
      .AppendFormat(nl + "  $('#{0}').width(inMaxWidth+4);", val_customerNumber.ClientID)
      .AppendFormat(nl + "  $('#{0}').width(inMaxWidth+4);", val_invoiceNumber.ClientID)

      .Append(nl + "    var oWin = GetRadWindow();")
      .Append(nl + "    oWin.arguments = 'a=1&b=2';")
      .Append(nl + "});")
    End With
    HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString, "editor_builder_licensing_licenseKey")
  End Sub

#Region "LoadLabels + AJAX + obj props"
  ''' <summary>
  ''' Texts come from the resource manager for the session language, under this page's name. Strings
  ''' 11 and 21 are kept for the save handler's success and invalid-date dialogs.
  ''' </summary>
  Private Sub LoadLabels()
    Dim title As String
    Dim rm As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(CInt(vars.Language))
    Dim pageName As String = "editor_builder_licensing_licenseKey"
    Dim ctlName As String = ""

    title = HelpersObnorelPublic.Resources.GetString(rm, pageName, ctlName, 1, False)

    HelpersObnorelPublic.Resources.GetControlString(rm, pageName, ctlName, False, Me.btn_save)
    HelpersObnorelPublic.Resources.GetControlString(rm, pageName, ctlName, True, Me.lbl_customerNumber)
    HelpersObnorelPublic.Resources.GetControlString(rm, pageName, ctlName, True, Me.lbl_invoiceNumber)
    HelpersObnorelPublic.Resources.GetControlString(rm, pageName, ctlName, True, Me.lbl_licenseKey)
    HelpersObnorelPublic.Resources.GetControlString(rm, pageName, ctlName, True, Me.lbl_licenseDate)
    HelpersObnorelPublic.Resources.GetControlString(rm, pageName, ctlName, True, Me.lbl_licenseCounter)
    HelpersObnorelPublic.Resources.GetControlString(rm, pageName, ctlName, True, Me.lbl_params)

    Me._t_saved = HelpersObnorelPublic.Resources.GetString(rm, pageName, ctlName, 11, True)
    Me._a_licenseDate = HelpersObnorelPublic.Resources.GetString(rm, pageName, ctlName, 21, True)
  End Sub

  ''' <summary>
  ''' The master page must contain these three controls by name. The first setting shows the small
  ''' loading panel on the button while it refreshes, and the second refreshes the key label with
  ''' the generated value.
  ''' </summary>
  Private Sub LoadAjax()
    Dim rAjaxManager As RadAjaxManager = DirectCast(Master.FindControl("rAjaxManager"), RadAjaxManager)
    Dim rAjaxLoadPanel As RadAjaxLoadingPanel = DirectCast(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
    Dim rAjaxLoadPanelSmall As RadAjaxLoadingPanel = DirectCast(Master.FindControl("rAjaxLoadPanelSmall"), RadAjaxLoadingPanel)

    rAjaxManager.AjaxSettings.AddAjaxSetting(Me.btn_generateCode, Me.btn_generateCode, rAjaxLoadPanelSmall)
    rAjaxManager.AjaxSettings.AddAjaxSetting(Me.btn_generateCode, val_licenseKey, Nothing)
  End Sub

  Private Sub LoadObjects()
    val_customerNumber.CssClass = "valInputSimul"
    val_invoiceNumber.CssClass = "valInputSimul"
    val_licenseKey.CssClass = "valInputSimul"

    tbox_licenseDate.Columns = 10
    tbox_licenseDate.MaxLength = 10

    tbox_licenseCounter.Columns = 2
    tbox_licenseCounter.MaxLength = 2

    btn_generateCode.ImageUrl = Consts.URLs.Images.Icons.x16.unregister
    btn_save.ImageUrl = Consts.URLs.Images.Icons.x48.save

    ' The browser does not post the save when the counter box is empty.
    btn_save.OnClientClick = String.Format("return ($('#{0}').val().length > 0)", tbox_licenseCounter.ClientID)

    ' Client filters limit the date box to date input and the counter box to digits, alongside the
    ' maximum lengths of 10 and 2 set above.
    Helpers.Scripts.RegisterInputFilterAJAX(tbox_licenseDate.ClientID, Helpers.Scripts.InputFilterType.[Date])
    Helpers.Scripts.RegisterInputFilterAJAX(tbox_licenseCounter.ClientID, Helpers.Scripts.InputFilterType.Numbers)

    tbox_params.TextMode = TextBoxMode.MultiLine
    tbox_params.Rows = 12
    tbox_params.Columns = 50
  End Sub

#End Region

  Private Sub LoadValues()
    ' When no row exists for the GUID, the hidden and display fields stay empty, but the parameter
    ' text is still loaded.
    Dim row As DataRow = Queries2.Licensing.GetLicenseKey(Me.hid_GUID.Value)

    If Not row Is Nothing Then
      Me.hid_BrandID.Value = CStr(row("BrandID"))

      ' The stored date is kept in the hidden field in MySqlDate form, and the generate handler
      ' parses it back with StringToDate.
      Me.hid_LicenseDate.Value = HelpersObnorelPublic.Common.MySqlDate(CDate(row("LicenseDate")), True)

      val_customerNumber.Text = CStr(row("CustomerNumber"))
      val_invoiceNumber.Text = CStr(row("InvoiceNumber"))
      val_licenseKey.Text = JugglerLicenser.Formating.FormatCode(CStr(row("LicenseKey")))

      tbox_licenseDate.Text = Formatting.FormatDate(CDate(row("LicenseDate")), LanguageCodes.German, False, False, False, False)

      tbox_licenseCounter.Text = CStr(row("LicenseCounter"))
    End If

    Dim params As String = Queries2.Licensing.GetLicenseKeyParams(hid_GUID.Value)
    tbox_params.Text = params
  End Sub

#Region "Event handlers"
  Protected Sub btn_generateCode_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_generateCode.Click
    If Not _IsWwwMyProvisioningSuperAdmin Then Exit Sub

    ' The generator is built from the license's trial days and the table names for licensing,
    ' licensing parameters and web server credentials.
    Dim licenseKeyGen As New KeysLicense(_license.Licensing.TrialDays, "0000000000000000", DB.GetTableName(dbTables.Licensing), DB.GetTableName(dbTables.LicensingParams), DB.GetTableName(dbTables.WebServerCredentials))
    Dim isBrandID As Boolean = False
    Dim licenseDate As Date = HelpersObnorelPublic.Common.StringToDate(Me.hid_LicenseDate.Value)

    ' isBrandID is set only for a numeric brand of 100 or more: "150" gives True, while "42" or an
    ' empty value gives False.
    If IsNumeric(Me.hid_BrandID.Value) AndAlso CDbl(Me.hid_BrandID.Value) >= 100 Then isBrandID = True
    ' A parsed year of 1899 is treated as having no stored date, so the key is generated for
    ' today.
    If licenseDate.Year = 1899 Then licenseDate = Today

    ' The new key is only shown here, not stored; the save handler later reads it back from the
    ' label.
    Dim licenseKey As String = licenseKeyGen.GenerateLicenseKey(isBrandID, licenseDate, False)
    licenseKey = JugglerLicenser.Formating.FormatCode(licenseKey)
    Me.val_licenseKey.Text = licenseKey
  End Sub

  Protected Sub btn_save_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_save.Click
    If Not _IsWwwMyProvisioningSuperAdmin OrElse Me.hid_GUID.Value = "" Then Exit Sub

    ' The formatted key in the label is reduced with GetClearCode before it is stored.
    Dim licenseKey As String = AutoprovLibs.v1.JugglerLicenser.GetClearCode(Me.val_licenseKey.Text)

    ' Counter, date and parameters are read from Request.Form by UniqueID. The factor is derived
    ' from the counter by KeysLicense.GetFactor.
    Dim licenseCounter As Integer = CInt(Request.Form(tbox_licenseCounter.UniqueID))
    Dim licenseFactor As Double = KeysLicense.GetFactor(False, licenseCounter)
    Dim licenseDate As Date = HelpersObnorelPublic.Common.StringToDate(Request.Form(tbox_licenseDate.UniqueID))
    Dim params As String = Request.Form(tbox_params.UniqueID)

    ' A date whose parsed year is 1899 shows the date warning dialog and returns before anything
    ' is written.
    If licenseDate.Year = 1899 Then
      DialogBox.ShowDialogBox(_a_licenseDate, False, 10)
      Exit Sub
    End If

    If Queries2.Licensing.SetLicenseNewValues(Me.hid_GUID.Value, licenseKey, licenseCounter, licenseFactor, licenseDate) Then
      DialogBox.ShowDialogBox(_t_saved, True, 3)

      ' The master page's hid_update is set to 1 only when SetLicenseNewValues reports success.
      DirectCast(Master.FindControl("hid_update"), HiddenField).Value = "1"
    End If

    ' Parameters are handled whatever the main update returned: an empty box removes the stored
    ' parameters, and any other text is saved.
    If params = "" Then
      Queries2.Licensing.RemoveLicenseParams(Me.hid_GUID.Value)
    Else
      Queries2.Licensing.SaveLicenseParams(Me.hid_GUID.Value, params)
    End If
  End Sub
#End Region

End Class
