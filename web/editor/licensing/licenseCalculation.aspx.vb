Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports HelpersObnorelPublic
Imports HelpersAutoprov
Imports AutoprovLibs
Imports AutoprovLibs.v2.Structures
Imports Telerik.Web.UI
Imports System.IO
Imports System.Text

Partial Class editor_licensing_licenseCalculation
  Inherits System.Web.UI.Page
  Implements System.Web.SessionState.IRequiresSessionState

  ''' <summary>
  ''' The signed-in agent's session state, read by _initPage from Session("SessionVariables"), where
  ''' the login page puts it.
  ''' </summary>
  Protected vars As SessionVars

#Region "members"
  ''' <summary>
  ''' Guards _initPage. It is called from the Init handlers of both combo boxes and from Page_Init,
  ''' and in ASP.NET a child control's Init fires before the page's. The first caller does the work
  ''' and later calls return at once.
  ''' </summary>
  Private _pageInitialized As Boolean = False

  ''' <summary>
  ''' Found on the master page by ID, so these IDs must match the master's rAjaxManager,
  ''' rAjaxLoadPanel and rAjaxLoadPanelSmall.
  ''' </summary>
  Private _rAjaxManager As RadAjaxManager
  Private _rAjaxLoadPanel As RadAjaxLoadingPanel
  Private _rAjaxLoadPanelSmall As RadAjaxLoadingPanel

  ''' <summary>
  ''' Each right needs both the license's Licensing module enabled and the agent's own right; both
  ''' values are computed in _initPage and handed to PageRights.HasPageRights.
  ''' </summary>
  Private _rightShow As Boolean = False
  Private _rightEdit As Boolean = False

  ''' <summary>
  ''' The license object kept in application state under "AppVarName_License", shared by all
  ''' requests; this page only reads from it.
  ''' </summary>
  Private _license As XLicense.Lic
  ''' <summary>
  ''' Set once in _initPage from the license's customerGUID and the agent's type.
  ''' </summary>
  Private _IsWwwMyProvisioningSuperAdmin As Boolean = False

#End Region

#Region "page load/init"

  ''' <summary>
  ''' Runs once per page instance. It sends the user to the error page when there is no session or
  ''' no agent GUID, works out and checks the rights, registers the page's script and style blocks,
  ''' and finds the Ajax manager and loading panels on the master.
  ''' </summary>
  Private Sub _initPage()
    If Not _pageInitialized Then
      ' set initialized  
      _pageInitialized = True

      ' load session vars
      vars = CType(Session("SessionVariables"), SessionVars)
      ' OrElse keeps vars.agent from being read when the session holds no vars.
      If vars Is Nothing OrElse vars.agent.GUID = "" Then
        ' Response.Redirect(url) ends the response, so the rest of the setup only runs for a
        ' signed-in agent.
        Response.Redirect("../../editor/builder/error.aspx")
      End If
      _license = CType(Application("AppVarName_License"), XLicense.Lic)
      ' rights
      With vars.agent
        ' The operator is And, not AndAlso, so HasRight is called even when licensing is disabled;
        ' the result is False either way.
        _rightShow = _license.Licensing.Enabled And PageRights.HasRight(vars.agent, 131)
        _rightEdit = _license.Licensing.Enabled And PageRights.HasRight(vars.agent, 132)
        ' check page rights
        HelpersObnorelPublic.PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
        'global superadmin
        _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, .AgentType)
      End With
      ' load js/css
      LoadJS()
      LoadCSS()
      ' find ajax mgr, panels
      _rAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
      ' LoadAjax repeats the same three lookups on every Load.
      _rAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
      _rAjaxLoadPanelSmall = CType(Master.FindControl("rAjaxLoadPanelSmall"), RadAjaxLoadingPanel)
    End If
  End Sub

  ''' <summary>
  ''' Serves two kinds of request. With ?pdf=GUID, the query string that Rendering.DrawPDFIcon puts
  ''' on each link, it sends the stored PDF of that hard copy as a download. Otherwise it makes sure
  ''' the page is set up.
  ''' </summary>
  Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    Dim theGUID As String = Request.QueryString("pdf")
    ' A missing query value is Nothing, and VB string comparison treats Nothing as "", so only a
    ' non-empty GUID takes the download path.
    If (theGUID > "") Then
      ' The GUID comes straight from the query string and goes through EscapeSql before it is
      ' placed inside the quoted WHERE text.
      Dim pdfContent() As Byte = SQL2.SELECT_SCALAR_FROM_TABLE(DBTables.requestCalculationHardcopy, "PDF", String.Format("GUID='{0}'", EscapeSql(theGUID)), GetType(Byte))
      Dim pdfName As String
      Dim year As String = Request.QueryString("y")
      Dim month As String = Request.QueryString("m")
      Dim customer As String = Request.QueryString("cus")
      Dim scheme As String = Request.QueryString("sch")
      ' The name is built from y, m, cus and sch and then cleaned. For month 3, customer "A/B" and
      ' scheme "S" the file is calculation_<y>_3_A_B_S.pdf, since the link passes the month
      ' without a leading zero.
      pdfName = RemoveInvalidFileNameChars(String.Format("calculation_{0}_{1}_{2}_{3}.pdf", year, month, customer, scheme))
      HTTP.ResponseBYTE(pdfContent, pdfName, HelpersObnorelPublic.HTTP.ResponseType.attachement, Nothing, False, True)
    Else
      ' init page
      _initPage()
      ' load objects anyway not fully inited yet
      LoadObjects()
    End If
  End Sub

  ''' <summary>
  ''' LoadAjax runs on every Load, postbacks included, so the Ajax settings are registered again for
  ''' each request.
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    'the subs: LoadAjax() are called here because of the Ajax framework is loaded twice during post, and some issue quickly disappears  
    LoadAjax()
  End Sub

  ''' <summary>
  ''' Replaces each character that Path.GetInvalidFileNameChars reports with an underscore, one
  ''' Replace per character.
  ''' </summary>
  Private Function RemoveInvalidFileNameChars(ByVal fileName As String) As String
    For Each ch In Path.GetInvalidFileNameChars
      fileName = fileName.Replace(ch, "_")
    Next
    Return fileName
  End Function

  ''' <summary>
  ''' Prepares a value for a single-quoted SQL literal. Backslashes are doubled, then single quotes,
  ''' so O'Brien becomes O''Brien and a\b becomes a\\b; Nothing comes back as Nothing.
  ''' </summary>
  Private Shared Function EscapeSql(ByVal value As String) As String
    If value Is Nothing Then Return value
    Return value.Replace("\", "\\").Replace("'", "''")
  End Function

#End Region

#Region "class UI render: ajax, js, css & objects"

  ''' <summary>
  ''' Wires the Ajax updates. Picking a customer refreshes the profile combo box, with the small
  ''' loading panel, and the Get button. Clicking Get refreshes the results table, with the large
  ''' panel, and the console div where DoCalculation writes its messages.
  ''' </summary>
  Private Sub LoadAjax()
    ' find ajax mgr, panels
    _rAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
    _rAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
    _rAjaxLoadPanelSmall = CType(Master.FindControl("rAjaxLoadPanelSmall"), RadAjaxLoadingPanel)
    _rAjaxManager.AjaxSettings.AddAjaxSetting(Me.cmb_customers, Me.cmb_schemes, _rAjaxLoadPanelSmall)
    _rAjaxManager.AjaxSettings.AddAjaxSetting(Me.cmb_customers, Me.btn_get, Nothing)
    _rAjaxManager.AjaxSettings.AddAjaxSetting(Me.btn_get, Me.tbl_pdfResults, _rAjaxLoadPanel)
    _rAjaxManager.AjaxSettings.AddAjaxSetting(Me.btn_get, Me.div_licenseCalculation_console, Nothing)
  End Sub

  Private Sub LoadObjects()

  End Sub

  ''' <summary>
  ''' CSS class of the delete boxes. Rendering.DrawPDFIcon puts it on each box and the
  ''' document-ready script from LoadJS binds its click handler by it, so both places must use the
  ''' same name.
  ''' </summary>
  Private Const pCss_remove As String = "css_licenseCalculation_remove"
  ''' <summary>
  ''' Builds one script block with checkInputs, appendToCosole, removeCalculation and a
  ''' document-ready handler. The ClientIDs of the combo boxes, the Get button and the console div
  ''' are written into the script text.
  ''' </summary>
  Private Sub LoadJS()
    Dim jsGoAhead As New StringBuilder
    Dim nl As String = Environment.NewLine

    With jsGoAhead
      .Append(nl & "function checkInputs() {")
      'customer
      .AppendFormat(nl & "  if ($find('{0}').get_value() == '') {{", cmb_customers.ClientID)
      ' showInfobox is defined by the master page's script: type 1 picks its error colour, and
      ' 5000 is how many milliseconds the box stays before it is removed.
      .Append(nl & "            showInfobox('Select a customer for calculation!', 1, 5000);")
      .Append(nl & "            return false;")
      .Append(nl & "        }")
      'profile
      .AppendFormat(nl & "  if ($find('{0}').get_value() == '') {{", cmb_schemes.ClientID)
      .Append(nl & "            showInfobox('Select a profile for calculation!', 1, 5000);")
      .Append(nl & "            return false;")
      .Append(nl & "        }")
      ' The Get button is disabled only after both checks pass. Of the Ajax settings in LoadAjax,
      ' only a customer change re-renders it.
      .AppendFormat(nl & "  $('#{0}').prop('disabled', true);", btn_get.ClientID)
      .Append(nl & "        return true;")
      .Append(nl & "}")
      .Append(nl & "function appendToCosole(html, isWarning) {")
      ' prepend puts the newest message at the top; warnings are red and all others green.
      .AppendFormat(nl & "  $('#{0}').prepend( $('<div>').html(html).css({{ color:(isWarning)?'red':'green' }}) );", div_licenseCalculation_console.ClientID)
      .Append(nl & "}")
      ' The relative path is resolved from this page's folder into a URL the browser can use.
      Dim pageURL As String = Me.ResolveUrl("../../handlers/removeCalculation.ashx")
      Dim err As String = "appendToCosole('Handler request error: ' + xhr.statusText, true);"
      Dim query As String = "guid:guid"
      Dim result As New System.Text.StringBuilder
      ' Success script for the handler call. A response that parses to 1 fades out and removes the
      ' month's cell; any other response logs a red message. Both messages read the globals $month
      ' and $year set by the click handler below, and they use the String.prototype.format that
      ' the master page defines.
      result.Append("if (parseInt(data)==1) {")
      result.Append("    caller.closest('td').fadeOut('slow', function(){")
      result.Append("            $(this).remove();")
      result.Append("            appendToCosole('Calculation for month {0}/{1} removed successfuly'.format($month, $year), false);")
      result.Append("        });")
      result.Append("} else {")
      result.Append("    appendToCosole('Could not remove calculation for month {0}/{1}'.format($month, $year), true)")
      result.Append("}")
      .Append(nl & "function removeCalculation(guid, caller) {")
      ' jQuery.jQueryAjax builds the GET request around the handler URL, the success script and
      ' err, which reports xhr.statusText in the console.
      .Append(jQuery.jQueryAjax(pageURL, jQuery.ajaxType.GET_result, query, result.ToString(), err, ""))
      .Append(nl & "}")
      .Append(nl & "$(function(){")
      ' Binds only to delete boxes present when the document is ready. $month and $year are set as
      ' globals before the call because the success script reads them only after the response
      ' arrives.
      .AppendFormat(nl & "$('.{0}').click(function(){{", pCss_remove)
      .Append(nl & "        $month = $(this).attr('month');")
      .Append(nl & "        $year = $(this).attr('year');")
      .Append(nl & "        removeCalculation($(this).attr('guid'), $(this));")
      .Append(nl & "    });")
      .Append(nl & "});")
    End With
    ' The same block goes under the same key both to Scripts.RegisterBlockHeader and to
    ' ScriptManager, whose registration ASP.NET AJAX also carries in partial-page responses.
    Scripts.RegisterBlockHeader(jsGoAhead.ToString, "js_editor_licensing_licenseCalculation")
    ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "js_editor_licensing_licenseCalculation", jsGoAhead.ToString, True)
  End Sub

  ''' <summary>
  ''' Styles of the header table and the results strip: each month is a 64-pixel bordered box that
  ''' turns silver under the mouse, using the class names that Rendering.DrawPDFIcon sets.
  ''' </summary>
  Private Sub LoadCSS()
    Dim cssLayout As New StringBuilder
    cssLayout.Append(".tbl_header {border-collapse:collapse;}")
    cssLayout.Append(".tbl_header td {white-space:nowrap; padding-right:16px;}")
    ' command control  
    cssLayout.Append(".tbl_PdfResults {margin-top:24px; border-collapse:collapse; font: bold 12px tahoma}")
    cssLayout.Append(".tbl_PdfResults td .div_month { border:solid 1px gray; width:64px; padding:8px; margin:0px; position:relative; }")
    cssLayout.Append(".tbl_PdfResults td .div_month:hover { background:silver; }")
    cssLayout.Append(".tbl_PdfResults td .div_month a { width:64px; height:100%; }")
    Styles.RegisterStyleBlock(cssLayout, "css_editor_licensing_calculation")
  End Sub

#End Region

#Region "class controls: header/command controls filter"

  ''' <summary>
  ''' Fires before Page_Init, so it calls _initPage itself. Customers are bound on every request,
  ''' postbacks included, and an empty item whose value is "" goes in at index 0; DoCalculation and
  ''' checkInputs treat that value as no choice.
  ''' </summary>
  Protected Sub cmb_customers_Init(ByVal sender As Object, ByVal e As EventArgs) Handles cmb_customers.Init
    ' init page
    _initPage()
    Dim dtCustomers As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCustomers, "", "")
    With cmb_customers
      .Width = Unit.Pixel(220)
      .DataSource = dtCustomers
      .DataValueField = "GUID"
      .DataTextField = "Company"
      .DataBind()
      .Items.Insert(0, New RadComboBoxItem)
      ' AutoPostBack makes each new choice post back, which raises
      ' cmb_customers_SelectedIndexChanged and, through the settings in LoadAjax, refreshes the
      ' profile list by Ajax.
      .AutoPostBack = True
    End With
  End Sub

  ''' <summary>
  ''' Fills the profile combo box for the chosen customer. The distinct scheme GUIDs in the request
  ''' history are looked up in the extern scheme definitions read from the XML file in the app data
  ''' folder. Each match becomes an item with the definition's description as text and the GUID as
  ''' value.
  ''' </summary>
  Protected Sub cmb_customers_SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles cmb_customers.SelectedIndexChanged
    Dim customerGUID As String = cmb_customers.SelectedItem.Value
    Dim sql As New StringBuilder
    sql.AppendFormat("SELECT DISTINCT(SchemeGUID) FROM {0} WHERE CustomerGUID='{1}'", DBTables.requestHistory, EscapeSql(customerGUID))
    Dim schemeGUIDs As ArrayList = SQL2.GetArrayList(sql)
    Dim txt As String = ""
    Dim xmlFilename As String = Path.Combine(AutoprovLibs.v2.Config.GetConfig(False).AppDataFolder, "extern_scheme_definitions.xml")
    Dim xml As String = InOut.ReadTextData(xmlFilename, txt)
    ' The XML is turned into ExternSchemesDefinition with "extern_schemes" as the element name.
    Dim externSchemes As ExternSchemesDefinition = HelpersObnorelPublic.Data.XMLtoGeneric(Of ExternSchemesDefinition)(xml, "extern_schemes")
    cmb_schemes.Items.Clear()
    ' A scheme with no definition in the XML gets no item, and a GUID defined under several
    ' customers is added once per customer. With history S1 and S2, and S1 defined under two
    ' customers, the list is the empty item, S1, S1.
    For Each guid As String In schemeGUIDs
      For Each c As ExternSchemesDefinition.Customer In externSchemes.Customers
        Dim es As ExternSchemesDefinition.Customer.ExternScheme = c.ExternSchemes.Find(Function(x) x.SchemeGUID = guid)
        If es Is Nothing Then Continue For
        'found
        cmb_schemes.Items.Add(New RadComboBoxItem(es.Description, guid))
      Next
    Next
    'empty item
    Me.cmb_schemes.Items.Insert(0, New RadComboBoxItem)
  End Sub

  ''' <summary>
  ''' Also fires before Page_Init, so it calls _initPage too; the list holds only the empty item
  ''' until a customer is chosen.
  ''' </summary>
  Protected Sub cmb_schemes_Init(ByVal sender As Object, ByVal e As EventArgs) Handles cmb_schemes.Init
    ' init page
    _initPage()
    With cmb_schemes
      .Width = Unit.Pixel(280)
      .Items.Insert(0, New RadComboBoxItem)
    End With
  End Sub

#End Region

#Region "class controls: command controls"

  ''' <summary>
  ''' An exception from DoCalculation is thrown again as a new Exception with the same message; its
  ''' inner exception is the original's InnerException, not the original exception itself.
  ''' </summary>
  Protected Sub btn_get_Click(sender As Object, e As EventArgs) Handles btn_get.Click
    Try
      DoCalculation()
    Catch ex As Exception
      Throw New Exception(ex.Message, ex.InnerException)
    Finally
    End Try
  End Sub

  ''' <summary>
  ''' Builds the result icons on the page and the HTML that goes into the PDF; all its members are
  ''' Shared and get what they need as arguments.
  ''' </summary>
  Private Class Rendering
    ''' <summary>
    ''' Each call adds one cell to the first row, creating that row when the table is empty, so all
    ''' months sit side by side in call order. The cell holds a delete box whose guid, month and
    ''' year attributes the LoadJS click script reads. It also holds a link that opens ?pdf=... in a
    ''' new window, which Page_Init answers with the stored file.
    ''' </summary>
    Friend Shared Sub DrawPDFIcon(ByVal tbl_pdfResults As Table, ByVal hardcopyGUID As String, ByVal year As Integer, ByVal month As Integer, ByVal customerDesc As String, ByVal schemeDesc As String)
      Dim divResults As HtmlGenericControl
      tbl_pdfResults.CssClass = "tbl_PdfResults"
      If (tbl_pdfResults.Rows.Count = 0) Then tbl_pdfResults.Rows.Add(New TableRow())
      Dim td As New TableCell
      tbl_pdfResults.Rows(0).Cells.Add(td)
      td.HorizontalAlign = HorizontalAlign.Center
      'container
      Dim divContainer As New HtmlGenericControl("div")
      td.Controls.Add(divContainer)
      divContainer.Attributes.Add("class", "div_month")
      'delete
      Dim divDelete As New HtmlGenericControl("div")
      divContainer.Controls.Add(divDelete)
      divDelete.Attributes.Add("class", pCss_remove)
      divDelete.Attributes.Add("guid", hardcopyGUID)
      ' Two digits for the delete script's messages: month 3 gives "03".
      divDelete.Attributes.Add("month", Format(month, "00"))
      divDelete.Attributes.Add("year", year)
      'delete-icon
      Dim imgDeleteIcon As New System.Web.UI.WebControls.Image
      divDelete.Controls.Add(imgDeleteIcon)
      imgDeleteIcon.ImageUrl = Consts.URLs.Images.Icons.x16.delete
      'icon + link
      Dim hlPDF As New HyperLink
      divContainer.Controls.Add(hlPDF)
      ' The descriptions are free text, so they are URL-encoded; Page_Init reads them back as cus
      ' and sch to name the download.
      hlPDF.NavigateUrl = String.Format("?pdf={0}&y={1}&m={2}&cus={3}&sch={4}", hardcopyGUID, year, month, HttpUtility.UrlEncode(customerDesc), HttpUtility.UrlEncode(schemeDesc))
      hlPDF.Target = "_blank"
      'icon container
      Dim divIconContainer As New HtmlGenericControl("div")
      hlPDF.Controls.Add(divIconContainer)
      'pdf icon
      Dim imgPDFicon As New System.Web.UI.WebControls.Image
      divIconContainer.Controls.Add(imgPDFicon)
      imgPDFicon.ImageUrl = Consts.URLs.Images.Icons.x48.pdf
      'text
      divResults = New HtmlGenericControl("div")
      hlPDF.Controls.Add(divResults)
      Dim lbl As New Literal
      divResults.Controls.Add(lbl)
      ' Caption under the icon: month 3 shows as 03/ followed by the year.
      lbl.Text = String.Format("{0:00}/{1}", month, year)
    End Sub

#Region "utilities"

    ''' <summary>
    ''' Style sheet of the PDF, set as PDF.Layout.CSS.Content by Queries.HardcopySave. Its classes
    ''' are the ones that WriteDocumentHeader and WriteCalculation put on their cells, and .comment
    ''' wraps its text in square brackets.
    ''' </summary>
    Friend Shared Function WriteCSS() As String
      Dim css As New StringBuilder

      ' computed styles
      css.Append(" table          { width:100%; border-collapse:collapse; }")
      css.Append(" .docheader     { font-size:10pt; font-family:'consolas'; color:gray; }")
      css.Append(" .docheader td  { padding-right:10pt; }")
      css.Append(" .docheadervalue { font-weight:bold; color:black; }")
      css.Append(" .comment       { font-style:italic; font-size:66%; }")
      css.Append(" .comment:before { content:""[""; }")
      css.Append(" .comment:after { content:']'; }")
      css.Append(" .result        { font-size:8pt; font-family:'consolas'; }")
      css.Append(" .result td     { padding:3pt 6pt; }")
      css.Append(" .nodata        { font-weight:bold; font-size:125%; color:gray; font-style:italic; }")
      css.Append(" .overheader    { font-weight:bold; font-size:150%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")
      css.Append(" .header        { font-weight:bold; font-size:125%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")
      css.Append(" .right         { text-align:right; }")
      css.Append(" .red           { color:red; }")
      WriteCSS = css.ToString
    End Function

#End Region
    ''' <summary>
    ''' Adds a cell to the last row, or to a new row when the table has none or newRow is True. The
    ''' text goes to TableCell.Text, which is written out without HTML encoding, so &amp;nbsp; in
    ''' the header labels renders as a space.
    ''' </summary>
    Friend Shared Sub AddTD(ByVal tbl As Table, ByVal newRow As Boolean, ByVal text As String, Optional ByVal cssClass As String = "", Optional ByVal colspan As Integer = 1)
      Dim tr As TableRow
      If ((tbl.Rows.Count = 0) Or newRow) Then
        tr = New TableRow
        tbl.Rows.Add(tr)
      Else
        tr = tbl.Rows(tbl.Rows.Count - 1)
      End If

      Dim td As New TableCell
      tr.Cells.Add(td)
      td.ColumnSpan = colspan
      ' The class attribute is written even when cssClass is empty.
      td.Attributes.Add("class", cssClass)
      td.Text = text
    End Sub

    ''' <summary>
    ''' Three rows of five cells. The first holds the month, in the culture's year-month pattern,
    ''' and ends with today's date. The next two hold the partner's and the profile's text, each
    ''' followed by its GUID value in comment style. The empty cells keep the columns aligned.
    ''' </summary>
    Friend Shared Function WriteDocumentHeader(ByVal calculationDate As DateTime, ByVal customerItem As RadComboBoxItem, ByVal schemeItem As RadComboBoxItem) As Table
      Dim tbl As New Table
      tbl.CssClass = "docheader"
      AddTD(tbl, True, "Calculation&nbsp;for:", "", 1)
      AddTD(tbl, False, calculationDate.ToString("y"), "docheadervalue", 1)
      AddTD(tbl, False, "", "", 1)
      AddTD(tbl, False, "", "", 1)
      AddTD(tbl, False, Date.Today.ToString("d"), "", 1)
      AddTD(tbl, True, "Partner:", "", 1)
      AddTD(tbl, False, customerItem.Text, "docheadervalue", 1)
      AddTD(tbl, False, customerItem.Value, "comment", 1)
      AddTD(tbl, False, "", "", 1)
      AddTD(tbl, False, "", "", 1)
      AddTD(tbl, True, "Profile:", "", 1)
      AddTD(tbl, False, schemeItem.Text, "docheadervalue", 1)
      AddTD(tbl, False, schemeItem.Value, "comment", 1)
      AddTD(tbl, False, "", "", 1)
      AddTD(tbl, False, "", "", 1)
      Return tbl
    End Function

    ''' <summary>
    ''' A null or empty list gives a single "No data to display" row. Otherwise row 0 is the total
    ''' line: a title over 4 columns and a cell over 2 that is filled after the loop. Row 1 holds
    ''' the six headings, followed by one row per item.
    ''' </summary>
    Friend Shared Function WriteCalculation(ByVal licenseRequestCalculation As List(Of Objects.objLicenseRequestCalculation)) As Table
      Dim tbl As New Table
      tbl.CssClass = "result"
      If (licenseRequestCalculation Is Nothing) OrElse (licenseRequestCalculation.Count = 0) Then
        AddTD(tbl, True, "No data to display", "nodata", 1)
      Else
        AddTD(tbl, True, "Total amount for this month", "overheader", 4)
        AddTD(tbl, False, "", "overheader right red", 2)
        AddTD(tbl, True, "Invoice number", "header", 1)
        AddTD(tbl, False, "License key", "header", 1)
        AddTD(tbl, False, "Quantity", "header right", 1)
        AddTD(tbl, False, "Unit price", "header right", 1)
        AddTD(tbl, False, "Calculation days", "header right", 1)
        AddTD(tbl, False, "Total amount", "header right", 1)
        Dim gTotal As Double = 0
        Dim totalPrice As Double
        For Each lrc As Objects.objLicenseRequestCalculation In licenseRequestCalculation
          ' Prices are per 30 days: quantity 2 for 15 days at unit price 10 gives 2*15*10/30 = 10,
          ' and 30 days charges exactly quantity times unit price.
          totalPrice = (lrc.Quantity * lrc.CalculationDays) * lrc.UnitPrice / 30
          gTotal += totalPrice
          'row
          AddTD(tbl, True, lrc.InvoiceNumber)
          AddTD(tbl, False, lrc.LicenseKey)
          AddTD(tbl, False, Format(lrc.Quantity, "00"), "right")
          AddTD(tbl, False, FormatCurrency(lrc.UnitPrice, 3), "right")
          AddTD(tbl, False, Format(lrc.CalculationDays, "00"), "right")
          AddTD(tbl, False, FormatCurrency(totalPrice, 3), "right")
        Next
        ' Cells(1) of row 0 is the empty cell spanning two columns; it receives the sum once all
        ' items are added.
        tbl.Rows(0).Cells(1).Text = FormatCurrency(gTotal, 3)
      End If
      WriteCalculation = tbl
    End Function
  End Class

  ''' <summary>
  ''' Table names resolved through DB.GetTableName when the class is first used, then shared by all
  ''' requests.
  ''' </summary>
  Private Class DBTables
    Friend Shared requestCustomers As String = DB.GetTableName(AutoprovConsts.dbTables.TblLicenseRequestHistoryDistinctCustomerTMP)
    Friend Shared requestHistory As String = DB.GetTableName(AutoprovConsts.dbTables.TblLicensingRequestHistory)
    Friend Shared requestCalculation As String = DB.GetTableName(AutoprovConsts.dbTables.TblLicenseRequestCalculation)
    Friend Shared requestCalculationHardcopy As String = DB.GetTableName(AutoprovConsts.dbTables.TblLicenseRequestCalculationHardcopy)
    Friend Shared requestCalculationUpdates As String = DB.GetTableName(AutoprovConsts.dbTables.TblLicenseRequestCalculationUpdatesTMP)
    Friend Shared requestCalculationCancellations As String = DB.GetTableName(AutoprovConsts.dbTables.TblLicenseRequestCalculationCancellationsTMP)
  End Class

  Private Class Queries
    ''' <summary>
    ''' Lays out and prints the month's PDF and stores it as a new hard-copy row. The new GUID is
    ''' written to theGUID before the save, so the caller gets it whatever the save returns;
    ''' CalculateMonth returns it without reading the Boolean.
    ''' </summary>
    Friend Shared Function HardcopySave(ByRef theGUID As String, _
                                        ByVal customerGUID As String, _
                                        ByVal schemeGUID As String, _
                                        ByVal calculationMonth As DateTime, _
                                        ByVal licenseRequestCalculation As List(Of Objects.objLicenseRequestCalculation), _
                                        ByVal customerItem As RadComboBoxItem, _
                                        ByVal schemeItem As RadComboBoxItem) As Boolean
      ' All layout settings are assigned again on each call before PDF.PrintPDF uses them.
      PDF.Layout.CSS.Content = Rendering.WriteCSS()
      'document header
      PDF.Layout.Header.Show = True
      PDF.Layout.Header.ShowOnEveryPage = False
      PDF.Layout.Header.Height = 16 * 1.5
      PDF.Layout.Header.Content = HTML.RenderControl(Rendering.WriteDocumentHeader(calculationMonth, customerItem, schemeItem))
      PDF.Layout.Footer.Show = False
      'contents   
      PDF.Layout.Content.AddBlankPageForDuplex = True
      PDF.Layout.Content.Content = HTML.RenderControl(Rendering.WriteCalculation(licenseRequestCalculation))
      'build pdf
      Dim pdfBytes() As Byte
      ' PrintPDF renders the header and the content set above and returns the document as bytes.
      pdfBytes = PDF.PrintPDF()

      'save pdf to db
      theGUID = HelpersObnorelPublic.Common.NewGUID(32)
      Dim fields As New List(Of SQL2.FieldValue)
      fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
      fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
      fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
      fields.Add(New SQL2.FieldValue("PDF", pdfBytes))
      'save
      Return SQL2.SaveRow(DBTables.requestCalculationHardcopy, fields, "GUID", theGUID, False)
    End Function

    ''' <summary>
    ''' Stores one line of a month as a new calculation row. When the following month is calculated,
    ''' GetData loads these rows as last month's sum.
    ''' </summary>
    Friend Shared Function SaveCalculation(ByVal customerGUID As String, _
                                           ByVal schemeGUID As String, _
                                           ByVal invoiceNumber As String, _
                                           ByVal customerNumber As String, _
                                           ByVal licenseKey As String, _
                                           ByVal unitPrice As Double, _
                                           ByVal quantity As Integer, _
                                           ByVal calculationDays As Integer, _
                                           ByVal calculationMonth As DateTime) As Boolean
      Dim fields As New List(Of SQL2.FieldValue)
      fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
      fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
      fields.Add(New SQL2.FieldValue("InvoiceNumber", invoiceNumber))
      fields.Add(New SQL2.FieldValue("CustomerNumber", customerNumber))
      fields.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
      fields.Add(New SQL2.FieldValue("UnitPrice", unitPrice))
      fields.Add(New SQL2.FieldValue("Quantity", quantity))
      fields.Add(New SQL2.FieldValue("CalculationDays", calculationDays))
      fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
      'save
      Return SQL2.SaveRow(DBTables.requestCalculation, fields, "GUID", "", True)
    End Function

    ''' <summary>
    ''' Rewrites a carried row's price, quantity and days and moves its CalculationMonth to the
    ''' month being calculated. That move lets the next month's GetData find the row again, so each
    ''' license line rolls forward one month per calculated month.
    ''' </summary>
    Friend Shared Function UpdateCalculation(ByVal theGUID As String, _
                                                ByVal unitPrice As Double, _
                                                ByVal quantity As Integer, _
                                                ByVal calculationDays As Integer, _
                                                ByVal calculationMonth As DateTime) As Boolean
      Dim fields As New List(Of SQL2.FieldValue)
      fields.Add(New SQL2.FieldValue("UnitPrice", unitPrice))
      fields.Add(New SQL2.FieldValue("Quantity", quantity))
      fields.Add(New SQL2.FieldValue("CalculationDays", calculationDays))
      fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
      'save
      Return SQL2.SaveRow(DBTables.requestCalculation, fields, "GUID", theGUID, False)
    End Function

    ''' <summary>
    ''' Deleting the row stops its line from being carried into later months.
    ''' </summary>
    Friend Shared Function RemoveCalculation(ByVal theGUID As String) As Boolean
      Return SQL2.DELETE_FROM_TABLE(DBTables.requestCalculation, theGUID, "GUID")
    End Function

    ''' <summary>
    ''' Records a quantity change for later. The CalculationMonth given is the month whose GetData
    ''' loads it and whose CalculateThisMonth applies it.
    ''' </summary>
    Friend Shared Function SaveCalculationUpdate(ByVal customerGUID As String, _
                                                 ByVal schemeGUID As String, _
                                                 ByVal invoiceNumber As String, _
                                                 ByVal customerNumber As String, _
                                                 ByVal licenseKey As String, _
                                                 ByVal quantity As Integer, _
                                                 ByVal calculationMonth As DateTime) As Boolean
      Dim fields As New List(Of SQL2.FieldValue)
      fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
      fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
      fields.Add(New SQL2.FieldValue("InvoiceNumber", invoiceNumber))
      fields.Add(New SQL2.FieldValue("CustomerNumber", customerNumber))
      fields.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
      fields.Add(New SQL2.FieldValue("Quantity", quantity))
      fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
      'save
      Return SQL2.SaveRow(DBTables.requestCalculationUpdates, fields, "GUID", "", True)
    End Function

    ''' <summary>
    ''' Records a cancellation in the same way, for the month whose calculation drops the line.
    ''' </summary>
    Friend Shared Function SaveCalculationCancellation(ByVal customerGUID As String, _
                                                       ByVal schemeGUID As String, _
                                                       ByVal invoiceNumber As String, _
                                                       ByVal customerNumber As String, _
                                                       ByVal licenseKey As String, _
                                                       ByVal calculationMonth As DateTime) As Boolean
      Dim fields As New List(Of SQL2.FieldValue)
      fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
      fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
      fields.Add(New SQL2.FieldValue("InvoiceNumber", invoiceNumber))
      fields.Add(New SQL2.FieldValue("CustomerNumber", customerNumber))
      fields.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
      fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
      'save
      Return SQL2.SaveRow(DBTables.requestCalculationCancellations, fields, "GUID", "", True)
    End Function

    ''' <summary>
    ''' Deletes this pair's updates and cancellations dated strictly before calculationMonth, using
    ''' one condition for both tables; it returns True whatever the deletes do.
    ''' </summary>
    Friend Shared Function RemoveCalculationUpdatesAndCancellations(ByVal customerGUID As String, _
                                                                    ByVal schemeGUID As String, _
                                                                    ByVal calculationMonth As DateTime) As Boolean
      Dim chk As New StringBuilder
      chk.AppendFormat("CustomerGUID='{0}'", EscapeSql(customerGUID))
      chk.AppendFormat(" AND SchemeGUID='{0}'", EscapeSql(schemeGUID))
      chk.AppendFormat(" AND CalculationMonth<'{0}'", HelpersObnorelPublic.Common.MySqlDate(calculationMonth, True))
      SQL2.DELETE_FROM_TABLE(DBTables.requestCalculationUpdates, chk)
      SQL2.DELETE_FROM_TABLE(DBTables.requestCalculationCancellations, chk)
      Return True
    End Function

  End Class

  ''' <summary>
  ''' Plain holders for the rows that DoCalculation and GetData load, and for the lines that go into
  ''' the PDF.
  ''' </summary>
  Private Class Objects
    Friend Class objLicenseRequestCalculationHardcopy
      Public GUID As String
      Public CalculationMonth As DateTime
      Public DataLength As Integer
      Public Month As Integer
      Public Year As Integer
      ''' <summary>
      ''' _dataLength is declared as String and converted to the Integer field on assignment; Year
      ''' and Month are taken from CalculationMonth so DoCalculation can find a hard copy by month.
      ''' </summary>
      Public Sub New(ByVal _guid As String, ByVal _calculationMonth As DateTime, ByVal _dataLength As String)
        GUID = _guid
        CalculationMonth = _calculationMonth
        DataLength = _dataLength
        Year = CalculationMonth.Year
        Month = CalculationMonth.Month
      End Sub
    End Class
    Friend Class objLicenseRequestHistory
      Public InvoiceNumber As String
      Public CustomerNumber As String
      Public LicenseKey As String
      Public CreatedDate As DateTime
      Public Quantity As Integer
      Public RequestType As HelpersAutoprov.Enums.ServiceRequestType
      ''' <summary>
      ''' The Integer from the RequestType column is cast to ServiceRequestType, the value
      ''' CalculateThisMonth branches on.
      ''' </summary>
      Public Sub New(ByVal _invoiceNumber As String, ByVal _customerNumber As String, ByVal _licenseKey As String, ByVal _createdDate As DateTime, ByVal _quantity As Integer, ByVal _requestType As Integer)
        InvoiceNumber = _invoiceNumber
        CustomerNumber = _customerNumber
        LicenseKey = _licenseKey
        CreatedDate = _createdDate
        Quantity = _quantity
        RequestType = CType(_requestType, HelpersAutoprov.Enums.ServiceRequestType)
      End Sub
    End Class
    ''' <summary>
    ''' One line of a month. For rows loaded from the database GUID is the row's key; lines built
    ''' for the PDF get an empty GUID.
    ''' </summary>
    Friend Class objLicenseRequestCalculation
      Public GUID As String
      Public InvoiceNumber As String
      Public CustomerNumber As String
      Public LicenseKey As String
      Public UnitPrice As Double
      Public Quantity As Integer
      Public CalculationDays As Integer
      Public CalculationMonth As DateTime
      Public Sub New(ByVal _guid As String, ByVal _invoiceNumber As String, ByVal _customerNumber As String, ByVal _licenseKey As String, ByVal _unitPrice As Double, ByVal _quantity As Integer, ByVal _calculationDays As Integer, ByVal _calculationMonth As DateTime)
        GUID = _guid
        InvoiceNumber = _invoiceNumber
        CustomerNumber = _customerNumber
        LicenseKey = _licenseKey
        UnitPrice = _unitPrice
        Quantity = _quantity
        CalculationDays = _calculationDays
        CalculationMonth = _calculationMonth
      End Sub
    End Class
    Friend Class objLicenseRequestCalculationUpdates
      Public InvoiceNumber As String
      Public CustomerNumber As String
      Public LicenseKey As String
      Public Quantity As Integer
      Public CalculationMonth As DateTime
      Public Sub New(ByVal _invoiceNumber As String, ByVal _customerNumber As String, ByVal _licenseKey As String, ByVal _quantity As Integer, ByVal _calculationMonth As DateTime)
        InvoiceNumber = _invoiceNumber
        CustomerNumber = _customerNumber
        LicenseKey = _licenseKey
        Quantity = _quantity
        CalculationMonth = _calculationMonth
      End Sub
    End Class
    Friend Class objLicenseRequestCalculationCancellations
      Public InvoiceNumber As String
      Public CustomerNumber As String
      Public LicenseKey As String
      Public CalculationMonth As DateTime
      Public Sub New(ByVal _invoiceNumber As String, ByVal _customerNumber As String, ByVal _licenseKey As String, ByVal _calculationMonth As DateTime)
        InvoiceNumber = _invoiceNumber
        CustomerNumber = _customerNumber
        LicenseKey = _licenseKey
        CalculationMonth = _calculationMonth
      End Sub
    End Class
  End Class

  ''' <summary>
  ''' Walks from the month of the pair's earliest request up to the month before the current one and
  ''' shows a PDF icon for each. Months with a stored hard copy are shown as they are; the others
  ''' are calculated and stored. The ascending order matters, because each month's calculation reads
  ''' the rows that the previous month's calculation left.
  ''' </summary>
  Private Sub DoCalculation()
    Dim customerGUID As String = cmb_customers.SelectedItem.Value
    Dim customerItem As RadComboBoxItem = cmb_customers.SelectedItem
    Dim dt As DataTable
    Dim lrc As List(Of Objects.objLicenseRequestCalculationHardcopy)
    Dim pricing As List(Of LicensePricing)
    Dim schemeGUID As String = cmb_schemes.SelectedItem.Value
    Dim schemeItem As RadComboBoxItem = cmb_schemes.SelectedItem
    ' The icons are redrawn from nothing on each click.
    tbl_pdfResults.Rows.Clear()
    With cmb_customers
      ' With an empty choice only the dialog is shown.
      If (.SelectedItem.Value = "") Then
        HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox("Select a customer first!", False, 5)
      ElseIf (cmb_schemes.SelectedItem.Value = "") Then
        HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox("Select a profile first!", False, 5)
      Else
        'select first day, calculation start period
        Dim chk As String = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' ORDER BY CreatedDate ASC LIMIT 1", EscapeSql(customerGUID), EscapeSql(schemeGUID))
        ' The earliest CreatedDate of the pair in the request history; the check below treats a
        ' year of 1899 as no rows found.
        Dim dFirst As DateTime = SQL2.SELECT_SCALAR_FROM_TABLE(DBTables.requestHistory, "CreatedDate", chk, GetType(DateTime))
        'now
        Dim dLast As DateTime = New Date(Date.Today.Year, Date.Today.Month, 1)
        Dim dThis As DateTime = dLast.AddSeconds(-1) 'last second of the month before 'dLast'   
        'checks
        If dFirst.Year = 1899 Then
          HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox("No data found for this customer/profile combination!", False, 5)
        Else
          'load data already calculated
          lrc = New List(Of Objects.objLicenseRequestCalculationHardcopy)()
          chk = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}'", EscapeSql(customerGUID), EscapeSql(schemeGUID))
          Dim fields As String = "GUID, CalculationMonth, LENGTH(PDF) AS DataLength"
          ' Only GUID and CalculationMonth of the stored hard copies are used; the PDF length
          ' comes along with them.
          dt = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationHardcopy, fields, "", SQL2.OrderBY.NONE, chk, 0)
          For Each row As DataRow In dt.Rows
            lrc.Add(New Objects.objLicenseRequestCalculationHardcopy(row("GUID"), row("CalculationMonth"), row("DataLength")))
          Next
          'License pricing
          pricing = Queries2.Licensing.GetLicensePricing(schemeGUID)
          'calculate between
          Dim y As Integer
          Dim mStart, mEnd As Integer
          Dim guid As String
          ' For the first year the range starts at dFirst's month, for the last year it ends at
          ' dThis's month, and years between run from 1 to 12. When the first request is in the
          ' current month the range is empty: first request and today both in month 5 of one year
          ' give months 5 to 4, so no icon is drawn.
          For y = dFirst.Year To dThis.Year
            mStart = IIf(y = dFirst.Year, dFirst.Month, 1)
            mEnd = IIf(y = dThis.Year, dThis.Month, 12)
            For m As Integer = mStart To mEnd
              guid = ""
              'we have data already rendered
              Dim lrcFind As Objects.objLicenseRequestCalculationHardcopy = lrc.Find(Function(x) (x.Year = y) And (x.Month = m))
              If (lrcFind Is Nothing) Then
                'do the calculation
                Dim lp As LicensePricing = pricing.Find(Function(x) x.CalculationStart <= New DateTime(y, m, 1))
                ' Without a price the month gets a message at the top of the console div and no
                ' icon, and its rows are not rolled forward. The next month's GetData looks
                ' exactly one month back, so it does not load rows left at an earlier month.
                If (lp Is Nothing) Then
                  Dim div As HtmlGenericControl = New HtmlGenericControl("div")
                  div.InnerHtml = String.Format("Could not generate calculation for month: {0:00}/{1}. No pricing found this month.", m, y)
                  Me.div_licenseCalculation_console.Controls.AddAt(0, div)
                Else
                  ' CalculateMonth returns the new hard copy's GUID, which is drawn just like a
                  ' stored one.
                  guid = CalculateMonth(customerGUID, schemeGUID, New DateTime(y, m, 1), lp.UnitPrice, customerItem, schemeItem)
                End If
              Else
                'found in db
                guid = lrcFind.GUID
              End If
              'render even if found or added into db
              If (guid > "") Then Rendering.DrawPDFIcon(tbl_pdfResults, guid, y, m, cmb_customers.SelectedItem.Text, cmb_schemes.SelectedItem.Text)
            Next
          Next
        End If
      End If
    End With

  End Sub

  ''' <summary>
  ''' Calculates the month at the unit price and saves its hard copy; the hard copy's GUID. The
  ''' server-side page and the calculation handler of the client-side page both calculate through it.
  ''' </summary>
  Friend Shared Function CalculateMonth(ByVal customerGUID As String, ByVal schemeGUID As String, ByVal mMonth As DateTime, ByVal unitPrice As Double,
                                        ByVal customerItem As RadComboBoxItem, ByVal schemeItem As RadComboBoxItem) As String
                  ' Filled by Queries.HardcopySave through its ByRef parameter.
                  Dim guid As String = ""
                  Dim licenseRequestCalculation As New List(Of Objects.objLicenseRequestCalculation)()
                  ' The calculation itself writes to the calculation, update and cancellation
                  ' tables. Its lines are then sorted by invoice number with String.CompareTo, a
                  ' culture-sensitive comparison, and saved in that order in the PDF.
                  licenseRequestCalculation = CalculateThisMonth(customerGUID, schemeGUID, mMonth, unitPrice)
                  'sort it out correctly
                  licenseRequestCalculation.Sort(Function(first, second) first.InvoiceNumber.CompareTo(second.InvoiceNumber))
                  'save into hardcopy
                  Queries.HardcopySave(guid, customerGUID, schemeGUID, mMonth, licenseRequestCalculation, customerItem, schemeItem)
                  Return guid
  End Function

  ''' <summary>
  ''' Builds a month's lines in two passes. First each row of last month's sum is carried for 30
  ''' days at this month's unit price: a cancellation due this month deletes the row instead, and an
  ''' update due this month changes its quantity. Then each request created this month is handled by
  ''' type. A cancel request is saved for two months ahead and charges nothing now, so its line is
  ''' carried in full next month and deleted the month after.
  ''' </summary>
  Private Shared Function CalculateThisMonth(ByVal customerGUID As String, _
                                     ByVal schemeGUID As String, _
                                     ByVal thisMonth As DateTime, _
                                     ByVal unitPrice As Double) As List(Of Objects.objLicenseRequestCalculation)
    Dim licenseRequestCalculation As New List(Of Objects.objLicenseRequestCalculation)()
    Dim lastMonthCalculations As New List(Of Objects.objLicenseRequestCalculation)()
    Dim calculationUpdates As New List(Of Objects.objLicenseRequestCalculationUpdates)()
    Dim calculationCancellations As New List(Of Objects.objLicenseRequestCalculationCancellations)()
    Dim thisMonthHistory As New List(Of Objects.objLicenseRequestHistory)()
    GetData(customerGUID, schemeGUID, thisMonth, unitPrice, lastMonthCalculations, calculationUpdates, calculationCancellations, thisMonthHistory)
    'sum up last month calculations - first
    For Each lmc As Objects.objLicenseRequestCalculation In lastMonthCalculations
      Dim lmc_canc As Objects.objLicenseRequestCalculationCancellations
      Dim lmc_upd As Objects.objLicenseRequestCalculationUpdates
      'check for cancellations and updates
      lmc_canc = calculationCancellations.Find(Function(x) (x.InvoiceNumber = lmc.InvoiceNumber) And (x.CustomerNumber = lmc.CustomerNumber) And (x.LicenseKey = lmc.LicenseKey))
      lmc_upd = calculationUpdates.Find(Function(x) (x.InvoiceNumber = lmc.InvoiceNumber) And (x.CustomerNumber = lmc.CustomerNumber) And (x.LicenseKey = lmc.LicenseKey))
      Dim calculationGUID As String = lmc.GUID
      Dim invoiceNumber As String = lmc.InvoiceNumber
      Dim customerNumber As String = lmc.CustomerNumber
      Dim licenseKey As String = lmc.LicenseKey
      Dim quantity As Integer = lmc.Quantity
      ' 30 days charges the full unit price per unit, through the /30 in WriteCalculation.
      Dim calculationDays As Integer = 30
      ' A cancellation wins over an update for the same line. Lines match on invoice number,
      ' customer number and license key together, and only the first match in each list is used.
      If (Not lmc_canc Is Nothing) Then
        'skip and remove from db - too late changes
        Queries.RemoveCalculation(calculationGUID)
      ElseIf (Not lmc_upd Is Nothing) Then
        'update in db     
        Queries.UpdateCalculation(calculationGUID, unitPrice, lmc_upd.Quantity, calculationDays, thisMonth)
        'render in this sum
        licenseRequestCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber, customerNumber, licenseKey, unitPrice, lmc_upd.Quantity, calculationDays, thisMonth))
      Else
        'update in db        
        Queries.UpdateCalculation(calculationGUID, unitPrice, quantity, calculationDays, thisMonth)
        'render in this sum
        licenseRequestCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber, customerNumber, licenseKey, unitPrice, quantity, calculationDays, thisMonth))
      End If
    Next
    'sum up this month new calculations - last
    For Each rh As Objects.objLicenseRequestHistory In thisMonthHistory
      Dim rh_canc As Objects.objLicenseRequestCalculationCancellations
      Dim rh_upd As Objects.objLicenseRequestCalculationUpdates
      'check first
      rh_canc = calculationCancellations.Find(Function(x) (x.InvoiceNumber = rh.InvoiceNumber) And (x.CustomerNumber = rh.CustomerNumber) And (x.LicenseKey = rh.LicenseKey))
      rh_upd = calculationUpdates.Find(Function(x) (x.InvoiceNumber = rh.InvoiceNumber) And (x.CustomerNumber = rh.CustomerNumber) And (x.LicenseKey = rh.LicenseKey))
      Dim invoiceNumber As String = rh.InvoiceNumber
      Dim customerNumber As String = rh.CustomerNumber
      Dim licenseKey As String = rh.LicenseKey
      ' quantity is a String here. VB converts it for the Integer parameters, and the comparison
      ' with lmc_prev.Quantity below is numeric because the other operand is a number.
      Dim quantity As String = rh.Quantity
      ' Create: charged from the creation day to the month's end, both included, so day 10 of a
      ' 30-day month gives 30 - 10 + 1 = 21 days. The stored row is carried in full next month.
      If (rh.RequestType = HelpersAutoprov.Enums.ServiceRequestType.Create) Then
        'render in this sum
        Dim calculationDays As Integer = (Date.DaysInMonth(rh.CreatedDate.Year, rh.CreatedDate.Month) - rh.CreatedDate.Day + 1)
        'save it into db
        Queries.SaveCalculation(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, unitPrice, quantity, calculationDays, thisMonth)
        licenseRequestCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber, customerNumber, licenseKey, unitPrice, quantity, calculationDays, thisMonth))
      ElseIf (rh.RequestType = HelpersAutoprov.Enums.ServiceRequestType.Cancel) Then
        'save it into cancellations into db if not exist there
        Queries.SaveCalculationCancellation(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, thisMonth.AddMonths(2))
        'not render, new or updated by 'last month update' > 'first month create (this update)'
      ElseIf (rh.RequestType = HelpersAutoprov.Enums.ServiceRequestType.Update) Then
        'not in 'last month', we have just a 'first month update', or
        'this licence was in the 'last month sum', and we have, that's OK, but may be updated :-/        
        Dim lmc_prev As Objects.objLicenseRequestCalculation = lastMonthCalculations.Find(Function(x) (x.InvoiceNumber = invoiceNumber) And (x.CustomerNumber = customerNumber) And (x.LicenseKey = licenseKey))
        ' An update with no line in last month's sum, even for a license created earlier this
        ' month, or with a lower quantity. The change is saved for two months ahead and nothing
        ' extra is charged now, so next month still carries the quantity from before the update.
        If (lmc_prev Is Nothing) OrElse (quantity < lmc_prev.Quantity) Then
          'but not in the updates, registering updates, but rendering the last day calculation
          Queries.SaveCalculationUpdate(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, rh.Quantity, thisMonth.AddMonths(2))
        Else
          'in 'last month', and we have a 'first month update'           
          'register updates
          Queries.SaveCalculationUpdate(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, rh.Quantity, thisMonth.AddMonths(1))
          'but not in the updates, and rendering a partial calculation of the last days
          Dim calculationDays As Integer = (Date.DaysInMonth(rh.CreatedDate.Year, rh.CreatedDate.Month) - rh.CreatedDate.Day + 1)
          ' A higher or equal quantity: the change is saved for next month, and only the
          ' difference is charged for the remaining days, marked with * on invoice, customer
          ' number and key. Raising 5 to 8 on day 21 of a 30-day month gives 3 units for 10 days;
          ' an equal quantity gives a 0-unit line.
          Dim quantityRest As String = quantity - lmc_prev.Quantity
          licenseRequestCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber & "*", customerNumber & "*", licenseKey & "*", unitPrice, quantityRest, calculationDays, thisMonth))
        End If
      End If
    Next
    Return licenseRequestCalculation
  End Function

  ''' <summary>
  ''' Fills the lists the caller created. First it drops this pair's updates and cancellations dated
  ''' before thisMonth. It then loads last month's calculation rows, the updates and cancellations
  ''' due this month, and this month's requests from the history, oldest first.
  ''' </summary>
  Private Shared Sub GetData(ByVal customerGUID As String, _
                      ByVal schemeGUID As String, _
                      ByVal thisMonth As DateTime, _
                      ByVal unitPrice As Double, _
                      ByRef lastMonthCalculations As List(Of Objects.objLicenseRequestCalculation), _
                      ByRef calculationUpdates As List(Of Objects.objLicenseRequestCalculationUpdates), _
                      ByRef calculationCancellations As List(Of Objects.objLicenseRequestCalculationCancellations), _
                      ByRef thisMonthHistory As List(Of Objects.objLicenseRequestHistory))
    'Drop all previous updates - but not the last month sum
    Queries.RemoveCalculationUpdatesAndCancellations(customerGUID, schemeGUID, thisMonth)
    'load the last month sum
    Dim chk As String = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'", EscapeSql(customerGUID), EscapeSql(schemeGUID), HelpersObnorelPublic.Common.MySqlDate(thisMonth.AddMonths(-1), False))
    ' Last month's sum is the rows whose CalculationMonth is thisMonth minus one month, the rows
    ' that the previous month's calculation wrote or rolled forward.
    Dim lmc_db As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculation, chk, "")
    For Each r As DataRow In lmc_db.Rows
      lastMonthCalculations.Add(New Objects.objLicenseRequestCalculation(r("GUID"), r("InvoiceNumber"), r("CustomerNumber"), r("LicenseKey"), r("UnitPrice"), r("Quantity"), r("CalculationDays"), r("CalculationMonth")))
    Next
    'load updates
    chk = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'", EscapeSql(customerGUID), EscapeSql(schemeGUID), HelpersObnorelPublic.Common.MySqlDate(thisMonth, False))
    ' Due this month: updates and cancellations saved one or two months earlier with this month as
    ' their CalculationMonth.
    Dim lmcu_db As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationUpdates, chk, "")
    For Each r As DataRow In lmcu_db.Rows
      calculationUpdates.Add(New Objects.objLicenseRequestCalculationUpdates(r("InvoiceNumber"), r("CustomerNumber"), r("LicenseKey"), r("Quantity"), r("CalculationMonth")))
    Next
    'load cancellations
    chk = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'", EscapeSql(customerGUID), EscapeSql(schemeGUID), HelpersObnorelPublic.Common.MySqlDate(thisMonth, False))
    Dim lmcc_db As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationCancellations, chk, "")
    For Each r As DataRow In lmcc_db.Rows
      calculationCancellations.Add(New Objects.objLicenseRequestCalculationCancellations(r("InvoiceNumber"), r("CustomerNumber"), r("LicenseKey"), r("CalculationMonth")))
    Next
    'load this month licence
    Dim chk2 As New StringBuilder
    chk2.AppendFormat("CustomerGUID='{0}'", EscapeSql(customerGUID))
    chk2.AppendFormat(" AND SchemeGUID='{0}'", EscapeSql(schemeGUID))
    ' From the first second of thisMonth to one second before the next month, with both ends
    ' included by BETWEEN: day 1 at 00:00:00 to the last day at 23:59:59.
    chk2.AppendFormat(" AND CreatedDate BETWEEN '{0}' AND '{1}'", HelpersObnorelPublic.Common.MySqlDate(thisMonth, True), HelpersObnorelPublic.Common.MySqlDate(thisMonth.AddMonths(1).AddSeconds(-1), True))
    Dim tmh_db As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestHistory, "*", "CreatedDate", SQL2.OrderBY.ASC, chk2.ToString, 0)
    For Each r As DataRow In tmh_db.Rows
      thisMonthHistory.Add(New Objects.objLicenseRequestHistory(r("InvoiceNumber"), r("CustomerNumber"), r("LicenseKey"), r("CreatedDate"), r("Quantity"), r("RequestType")))
    Next

  End Sub

#End Region

End Class
