' Shows a table of license pricing schemes and, for the scheme the user clicks, an editable
' Telerik grid of its prices. During Init the page builds the scheme table and a client script.
' Clicking a scheme row copies its customer and scheme GUIDs into hidden fields and clicks a
' hidden button, whose AJAX postback rebinds the grid for that scheme. The grid handlers then
' load, format, insert, update and delete price rows. Page_Init and rGrid_Init both call
' _initPage, so session, rights, labels and AJAX controls are set before either one uses them.
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports HelpersObnorelPublic
Imports HelpersLanbeVia
Imports AutoprovConsts

Partial Public Class editor_licensing_licensePricing : Inherits System.Web.UI.Page

  Protected vars As SessionVars
  ''' <summary>
  ''' Lets _initPage run its body only once per page instance, whichever Init handler reaches it
  ''' first; child control Init events fire before the page's own Init.
  ''' </summary>
  Private _pageInitialized As Boolean = False
  Private _rAjaxManager As Telerik.Web.UI.RadAjaxManager
  Private _rAjaxLoadPanel As Telerik.Web.UI.RadAjaxLoadingPanel
  Private _rAjaxLoadPanelSmall As Telerik.Web.UI.RadAjaxLoadingPanel
  ''' <summary>
  ''' Both rights are false whenever licensing is disabled in the application license, whatever
  ''' rights the agent has.
  ''' </summary>
  Private _rightShow As Boolean = False
  Private _rightEdit As Boolean = False
  Private _license As HelpersAutoprov.XLicense.Lic
  Private _IsWwwMyProvisioningSuperAdmin As Boolean = False

  ''' <summary>
  ''' Filled in rGrid_Init and read again in rGrid_ColumnCreated, so both see the same column
  ''' definitions.
  ''' </summary>
  Private pGridCols As New List(Of HelpersLanbeVia.RadGrid.GridColumn)
  'grid column names
  Private Const pc_edit As String = "COMMAND_Edit"
  Private Const pc_delete As String = "COMMAND_Delete"
  'field names from table
  Private Const pi_GUID As String = "GUID"
  Private Const pi_CustomerGUID As String = "CustomerGUID"
  Private Const pi_SchemeGUID As String = "SchemeGUID"
  Private Const pi_CalculationStart As String = "CalculationStart"
  Private Const pi_UnitPrice As String = "UnitPrice"
  'labels
  Private ph_CalculationStart As String
  Private ph_UnitPrice As String

  Private pt_delete As String
  Private pa_delete As String

#Region "Init Page"
  Private Sub _initPage()
    If Not _pageInitialized Then
      _pageInitialized = True

      vars = Session("SessionVariables")
      ' With no session variables or an empty agent GUID the request is redirected to the error
      ' page.
      If vars Is Nothing OrElse vars.agent.GUID = "" Then
        Response.Redirect("../../editor/builder/error.aspx")
      End If

      _license = Application("AppVarName_License")
      Dim pAgent As HelpersObnorelPublic.Structures.Agent = vars.agent
      ' The non-short-circuit And evaluates both HasRight calls even when licensing is disabled.
      _rightShow = _license.Licensing.Enabled And PageRights.HasRight(pAgent, 135)
      _rightEdit = _license.Licensing.Enabled And PageRights.HasRight(pAgent, 136)
      PageRights.HasPageRights(pAgent, _rightShow, _rightEdit, "You are not allowed to see this page!")

      _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, pAgent.AgentType)

      LoadLabels()

      LoadJS()
      '-- ajax --
      _rAjaxManager = CType(Me.Master.FindControl("rAjaxManager"), Telerik.Web.UI.RadAjaxManager)
      _rAjaxLoadPanel = CType(Me.Master.FindControl("rAjaxLoadPanel"), Telerik.Web.UI.RadAjaxLoadingPanel)
      _rAjaxLoadPanelSmall = CType(Me.Master.FindControl("rAjaxLoadPanelSmall"), Telerik.Web.UI.RadAjaxLoadingPanel)
    End If
  End Sub

  Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    _initPage()  'important
    ' The scheme table is created dynamically, so it is rebuilt on every request, postbacks
    ' included.
    LoadSchemes()
  End Sub

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    LoadAjax()
  End Sub

#End Region

#Region "Scripts"

  Private Sub LoadLabels()
    ph_CalculationStart = "Calculation start"
    ph_UnitPrice = "Unit price"

    pt_delete = "Delete"
    pa_delete = "Do you want to delete this pricing"
  End Sub

  Private Sub LoadAjax()
    ' A click on the hidden button refreshes the grid, with the loading panel, and the hidden
    ' scheme field. Grid postbacks refresh only the grid.
    _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_dummy, rGrid, _rAjaxLoadPanel)
    _rAjaxManager.AjaxSettings.AddAjaxSetting(btn_dummy, hid_schemeGUID, Nothing)
    _rAjaxManager.AjaxSettings.AddAjaxSetting(rGrid, rGrid, _rAjaxLoadPanel)
  End Sub

  Private Sub LoadSchemes()
    Dim pError As String = ""
    Dim pList = Queries2.Licensing.GetLicensePricingSchemes(pError)
    ' Any non-empty error text replaces the scheme table with that message.
    If pError > "" Then
      div_licenseSchemes.InnerHtml = pError
      Exit Sub
    End If

    Dim pTable As New Table
    div_licenseSchemes.Controls.Add(pTable)
    For Each pItem In pList
      HTML.AddTD(pTable, True, pItem.CustomerDesc)
      HTML.AddTD(pTable, False, pItem.SchemeDesc)

      ' Tags the last row of the table with this item's GUIDs; the client click handler reads
      ' these attributes back.
      Dim pRow = pTable.Rows(pTable.Rows.Count - 1)
      pRow.Attributes.Add("customerGUID", pItem.CustomerGUID)
      pRow.Attributes.Add("schemeGUID", pItem.SchemeGUID)
    Next
  End Sub

  Private Sub LoadJS()
    Dim pSB As New System.Text.StringBuilder
    Dim NL = System.Environment.NewLine
    pSB.Append(NL & "$(function(){")
    ' Doubled braces are escapes in AppendFormat and come out as single braces in the script.
    pSB.AppendFormat(NL & "  $('#{0} > table tr').click(function(){{", div_licenseSchemes.ClientID)
    pSB.AppendFormat(NL & "      $('#{0}').val($(this).attr('customerGUID'));", hid_customerGUID.ClientID)
    pSB.AppendFormat(NL & "      $('#{0}').val($(this).attr('schemeGUID'));", hid_schemeGUID.ClientID)
    ' Clicking the hidden button starts the AJAX postback that rebinds the grid with the new
    ' hidden values.
    pSB.AppendFormat(NL & "      $('#{0}').click();", btn_dummy.ClientID)
    pSB.AppendFormat(NL & "      $('#{0}').show();", div_licensePricing.ClientID)
    ' Moves the 'selected' class so only the clicked row stays highlighted.
    pSB.Append(NL & "            $('.selected').removeClass('selected');")
    pSB.Append(NL & "            $(this).addClass('selected');")
    pSB.Append(NL & "        });")
    pSB.Append(NL & "")

    pSB.Append(NL & "});")
    HelpersObnorelPublic.Scripts.RegisterBlockHeader(pSB.ToString, "js_editor_licensing_licensePricing")
  End Sub

#End Region


#Region "Init"

  Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
    _initPage()  'important
    '--- general
    RadGrid.SetGeneralSettings(rGrid, True, "Default", 360, 0)
    HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()

    RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
    RadGrid.ImgURLEdit = "ico16_edit.png"
    RadGrid.ImgURLUpdate = "ico16_update.png"
    RadGrid.ImgURLCancel = "ico16_cancel.png"

    With rGrid.MasterTableView
      .DataKeyNames = New String() {pi_GUID}
      ' The command bar, which holds the add button, is shown only to agents with the edit right.
      .CommandItemDisplay = IIf(_rightEdit, Telerik.Web.UI.GridCommandItemDisplay.Top, Telerik.Web.UI.GridCommandItemDisplay.None)
      .EditMode = Telerik.Web.UI.GridEditMode.InPlace
    End With

    '--- columns ---
    With pGridCols
      ' The three GUID columns are hidden and serve only as data and keys.
      .Add(New RadGrid.GridColumn(pi_GUID, False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
      .Add(New RadGrid.GridColumn(pi_CustomerGUID, False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
      .Add(New RadGrid.GridColumn(pi_SchemeGUID, False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))

      .Add(New RadGrid.GridColumn(pc_edit, True, 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, ""))
      .Add(New RadGrid.GridColumn(pi_CalculationStart, True, ph_CalculationStart, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
      .Add(New RadGrid.GridColumn(pi_UnitPrice, True, ph_UnitPrice, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))

      .Add(New RadGrid.GridColumn(pc_delete, True, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, pt_delete, pa_delete, "ico16_delete.png"))
    End With
    RadGrid.RenderTableView(rGrid.MasterTableView, pGridCols)
  End Sub

  Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
    ' Loads prices for the scheme in the hidden field. That value stays empty until a scheme row
    ' has been clicked.
    rGrid.DataSource = Queries2.Licensing.GetLicensePricing(hid_schemeGUID.Value)
  End Sub

  Protected Sub rGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
    RadGrid.RenderColumnCreated(pGridCols, e.OwnerTableView.Columns, True)
  End Sub

  Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
    If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
      Dim dataItem As Telerik.Web.UI.GridDataItem = e.Item
      If dataItem.IsInEditMode Then
        With CType(dataItem, Telerik.Web.UI.GridEditableItem)
          Dim editMan As Telerik.Web.UI.GridEditManager = .EditManager

          ' For price editors, text length is limited and a number-only input filter is applied.
          Dim pBox As TextBox = CType(editMan.GetColumnEditor(pi_UnitPrice), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          With pBox
            .Columns = 4
            .MaxLength = 6
            ' The insert item has ItemIndex -1 and no bound text, so only existing rows are
            ' reformatted to three decimals.
            If dataItem.ItemIndex > -1 Then
              .Text = Formatting.FormatDouble(.Text, 3)
            End If

            Helpers.Scripts.RegisterInputFilterAJAX(.ClientID, Helpers.Scripts.InputFilterType.Number)
          End With

          Dim pBox2 As TextBox = CType(editMan.GetColumnEditor(pi_CalculationStart), Telerik.Web.UI.GridTextBoxColumnEditor).TextBoxControl
          ' The bound text box is hidden but kept in place, because its text supplies the picker's
          ' initial date below.
          pBox2.Visible = False
          Dim RadDate = New Telerik.Web.UI.RadMonthYearPicker
          pBox2.Parent.Controls.Add(RadDate)
          With RadDate
            ' Giving the picker the field name as its ID makes it post under the item's UniqueID
            ' plus "$CalculationStart".
            .ID = pi_CalculationStart
            .RegisterWithScriptManager = True
            .Skin = "Default"
            .DateInput.DisplayDateFormat = "MM/yyyy"
            .DateInput.MinDate = New Date(2013, 1, 1)
            ' With typing disabled, the date can only be chosen through the picker's popup.
            .DateInput.Enabled = False
            .Width = Unit.Pixel(120)
          End With

          If dataItem.ItemIndex > -1 Then
            Dim pDate As Date = CDate(pBox2.Text)
            ' Dates with a year of 1899 or earlier leave the picker without a selection.
            If pDate.Year > 1899 Then
              RadDate.SelectedDate = CDate(pBox2.Text)
            End If
          End If
        End With

      Else
        ' Read-only rows show the date as month/year and the price with three decimals.
        dataItem(pi_CalculationStart).Text = Format(CDate(dataItem(pi_CalculationStart).Text), "MM/yyyy")
        dataItem(pi_UnitPrice).Text = Formatting.FormatDouble(dataItem(pi_UnitPrice).Text, 3)
      End If
    End If
  End Sub


  Protected Sub rGrid_ItemCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
    Dim pGUID = ""
    Dim pDone As Boolean = False

    ' Write commands are cancelled for agents without the edit right, even if the command was
    ' posted.
    If Not _rightEdit AndAlso (e.CommandName = "PerformInsert" OrElse e.CommandName = "Update" OrElse e.CommandName = pc_delete) Then
      e.Canceled = True
      Exit Sub
    End If

    ' New rows have index -1, so pGUID stays "" and SaveLicensePricing receives an empty GUID when
    ' inserting.
    If e.Item IsNot Nothing AndAlso e.Item.ItemIndex > -1 Then
      pGUID = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(pi_GUID), String)
    End If

    Select Case e.CommandName
      Case "InitInsert"
        ' Starting an insert closes any open edits, and starting an edit closes the insert row, so
        ' only one editor is open at a time.
        e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()

      Case "Edit"
        e.Item.OwnerTableView.IsItemInserted = False

      Case "PerformInsert", "Update"
        Dim pValues As New Hashtable
        e.Item.OwnerTableView.ExtractValuesFromItem(pValues, CType(e.Item, Telerik.Web.UI.GridEditableItem))

        ' If the posted picker value is missing or cannot be parsed, the empty Catch keeps this
        ' default. A valid date is moved to day 1 of its month, so 17 March becomes 1 March.
        Dim pCalculationStart As Date = New Date(2000, 1, 1)
        Try
          Dim RadDate = New Telerik.Web.UI.RadCalendar
          RadDate.SelectedDate = CDate(Request.Form(e.Item.UniqueID & "$CalculationStart"))
          pCalculationStart = RadDate.SelectedDate
          pCalculationStart = New Date(pCalculationStart.Year, pCalculationStart.Month, 1)
        Catch
        End Try

        Dim pUnitPrice As Double = HelpersObnorelPublic.Common.StringToDouble(pValues(pi_UnitPrice))
        ' The customer and scheme come from the hidden fields, so the price is saved under the
        ' most recently clicked scheme row.
        pDone = Queries2.Licensing.SaveLicensePricing(pGUID, hid_customerGUID.Value, hid_schemeGUID.Value, "", pCalculationStart, pUnitPrice)

      Case pc_delete
        pDone = Queries2.Common.DELETE_FROM_TABLE("", dbTables.Licensing_Prices, pGUID, pi_GUID)

    End Select

    ' The grid is rebound only after a successful save or delete.
    If pDone Then
      e.Item.OwnerTableView.OwnerGrid.Rebind()
    End If
  End Sub

#End Region

#Region "button"

  ''' <summary>
  ''' This button is hidden and is clicked only by the scheme row script, which triggers the AJAX
  ''' refresh of the grid.
  ''' </summary>
  Protected Sub btn_dummy_Click(sender As Object, e As EventArgs) Handles btn_dummy.Click
    rGrid.Rebind()
  End Sub

#End Region

End Class
