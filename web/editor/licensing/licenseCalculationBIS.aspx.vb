' Serves a licensing page that, for a chosen customer and scheme, shows one PDF link per month.
' The months run from the month of the first recorded history entry up to the month before the
' current one. On Init the page checks the session agent and rights once, and LoadJS then binds
' the customer list and writes a client script that holds the scheme and first-entry data as
' JavaScript arrays. In the browser, choosing a customer refills the scheme list, and the get
' button validates both lists and fetches stored hard copies through the AJAX call built by
' LoadJS_AjaxHardCopies. That call's script then runs doCalculation, which uses a stored GUID per
' month where one exists and otherwise asks a calculation handler synchronously.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports LanbeVia.Common
Imports HelpersObnorelPublic
Imports HelpersObnorelPublic.SQL2
Imports HelpersObnorelPublic.jQuery
Imports HelpersObnorelPublic.Data

Partial Class editor_licensing_licenseCalculationBIS
    Inherits Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Taken from session state in _initPage and is Nothing when the session holds no such entry.
    ''' </summary>
    Protected vars As SessionVars

    ''' <summary>
    ''' Guard flag that lets the body of _initPage run only once per page instance.
    ''' </summary>
    Private pPageInitialized As Boolean = False
    ''' <summary>
    ''' Read from application state; Licensing.Enabled gates both rights, and customerGUID feeds the
    ''' super admin check.
    ''' </summary>
    Private pLicense As HelpersAutoprov.XLicense.Lic

    Private pIsWwwMyProvisioningSuperAdmin As Boolean = False
    Private pRightShow As Boolean = False, pRightEdit As Boolean = False

    ''' <summary>
    ''' Shared fields get their table names from GetTableName once, when the class is first used.
    ''' </summary>
    Private Class DBTables
        Friend Shared requestCustomers As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninjaKeysRequestLicenseSecurityClientCRM)
        Friend Shared requestHistory As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninjaKeysRequestLicenseHistory)
        Friend Shared requestCalculation As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculation)
        Friend Shared requestCalculationHardcopy As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculationHardcopy)
        Friend Shared requestCalculationUpdates As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculationUpdates)
        Friend Shared requestCalculationCancellations As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculationCancellations)
    End Class


    Private Sub _initPage()
        If Not pPageInitialized Then
            pPageInitialized = True

            Me.vars = Session("SessionVariables")
            ' Response.Redirect with a single argument ends the response, so the lines below never
            ' run without session variables or an agent GUID.
            If Me.vars Is Nothing OrElse Me.vars.agent.GUID = "" Then
                Response.Redirect("../../editor/builder/error.aspx")
            End If

            Me.pLicense = Me.Application("AppVarName_License")

            With Me.vars.agent
                ' With And rather than AndAlso, HasRight is called even when licensing is
                ' disabled, but each flag is true only when licensing is enabled and the agent
                ' holds that right number.
                Me.pRightShow = Me.pLicense.Licensing.Enabled And HelpersObnorelPublic.PageRights.HasRight(Me.vars.agent, 131)
                Me.pRightEdit = Me.pLicense.Licensing.Enabled And HelpersObnorelPublic.PageRights.HasRight(Me.vars.agent, 132)
                ' HasPageRights is given both flags and the text to show when access is refused.
                HelpersObnorelPublic.PageRights.HasPageRights(Me.vars.agent, 
                                                              Me.pRightShow, Me.pRightEdit, _
                                                              "You are not allowed to see this page!")

                Me.pIsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(Me.pLicense.customerGUID, Me.vars.agent.AgentType)
            End With

            Me.LoadJS()
        End If
    End Sub

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        Me._initPage()
    End Sub

    Private Sub LoadJS()
        Dim sb As New Text.StringBuilder
        Dim CRLF As String = Environment.NewLine


        # Region "extern schemes: read extern_scheme_definitions.xml"

        Dim errorInfo As String = ""
        Dim filename As String = "extern_scheme_definitions.xml"
        ' The file is read from the configured AppDataFolder and deserialised with the root
        ' element extern_schemes, and each customer in it lists its schemes.
        Dim fPath As String = IO.Path.Combine(AutoprovLibs.v2.Config.GetConfig(False).AppDataFolder, filename)
        Dim fXML As String = InOut.ReadTextData(fPath, errorInfo)
        Dim extern_schemes As AutoprovLibs.v2.Structures.ExternSchemesDefinition = XMLtoGeneric(Of AutoprovLibs.v2.Structures.ExternSchemesDefinition)(fXML, "extern_schemes")

        # End Region

        With Me.dd_customers
            .DataSource = AutoprovLibs.v2.Queries.Licencing.GetRequestCustomers()
            .DataTextField = "Company"
            .DataValueField = "GUID"
            .DataBind()
            ' The blank item goes in after DataBind so it stays first, and its empty value is what
            ' the client check for a missing customer tests.
            .Items.Insert(0, New ListItem("", ""))
        End With


        sb.Append(CRLF & "var arrHardCopies = new Array();")
        sb.Append(CRLF & "var arrSchemes = new Array();")
        For Each eS As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer In extern_schemes.Customers
            For Each cal_scheme As AutoprovLibs.v2.Structures.ExternSchemesDefinition.Customer.ExternScheme In eS.ExternSchemes
                ' Doubled braces become literal braces in AppendFormat output; the description is
                ' JavaScript-encoded because it sits inside single quotes.
                sb.AppendFormat(CRLF & "arrSchemes.push({{ cid:'{0}', sid:'{1}', sdesc:'{2}' }});", eS.CustomerGUID, cal_scheme.SchemeGUID, HttpUtility.JavaScriptStringEncode(cal_scheme.Description))
            Next
        Next

        # Region "get first calculation month"

        ' Returns one row per customer and scheme pair, holding that pair's earliest history
        ' entry.
        Dim sqlFirstMonth As String = "SELECT CustomerGUID, SchemeGUID, MIN(CreatedDate) AS FirstEntry FROM ninja_keys_request_license_history GROUP BY CustomerGUID, SchemeGUID"
        Dim dt As DataTable = GetDataTable(sqlFirstMonth)
        sb.Append(CRLF & "var arrFirstEntries = new Array();")
        For Each dr As DataRow In dt.Rows
            ' The day is forced to 01, so an entry on the 17th of a month becomes the first of
            ' that month, and the client loop always steps from a first day.
            sb.AppendFormat(CRLF & "arrFirstEntries.push({{ cid:'{0}', sid:'{1}', date:'{2}' }});", dr("CustomerGUID"), dr("SchemeGUID"), Format(dr("FirstEntry"), "yyyy-MM-01"))
        Next


        # End Region


        ' Only event bindings go inside the ready handler; doCalculation and its helpers are
        ' written as globals so the AJAX script can call them.
        sb.Append(CRLF & "$(function(){")

        sb.AppendFormat(CRLF & "  var dd_schemes = $('#{0}');", Me.dd_schemes.ClientID)

        sb.AppendFormat(CRLF & "  $('#{0}').change(function(e){{", Me.dd_customers.ClientID)
        sb.Append(CRLF & "            dd_schemes.empty();")
        sb.Append(CRLF & "            dd_schemes.append( $('<option/>') );")
        ' The leading blank option leaves the scheme value empty until the user picks one, which
        ' the click check then rejects.
        sb.Append(CRLF & "            for (var i=0; i<arrSchemes.length; i++) if (arrSchemes[i].cid == $(this).val()) dd_schemes.append( $('<option/>').val(arrSchemes[i].sid).html(arrSchemes[i].sdesc) );")
        sb.Append(CRLF & "        });")


        sb.AppendFormat(CRLF & "  $('#{0}').click(function(e){{", btn_get.ClientID)
        ' Stops the button's postback so the whole calculation stays in the browser.
        sb.Append(CRLF & "            e.preventDefault();")
        sb.AppendFormat(CRLF & "      if ( $('#{0}').val()=='' ) {{ akDialogShow('Select a customer first!', false); return; }}", Me.dd_customers.ClientID)
        sb.AppendFormat(CRLF & "      if ( $('#{0}').val()=='' ) {{ akDialogShow('Select a scheme for calculation!', false); return; }}", Me.dd_schemes.ClientID)
        ' Clears the year blocks left by a previous run.
        sb.AppendFormat(CRLF & "      $('#{0} div').remove();", Me.div_results.ClientID)

        ' The hard-copy AJAX call is appended here, inside the click handler and after both
        ' checks.
        Me.LoadJS_AjaxHardCopies(sb)

        sb.Append(CRLF & "        });")
        sb.Append(CRLF & "});")

        Dim dtNow As Date = Today

        sb.Append(CRLF & "function doCalculation(){")
        sb.AppendFormat(CRLF & "  var cid = $('#{0}').val(), cdesc = $('#{0} option:selected').text();", Me.dd_customers.ClientID)
        sb.AppendFormat(CRLF & "  var sid = $('#{0}').val(), sdesc = $('#{0} option:selected').text();", Me.dd_schemes.ClientID)

        sb.Append(CRLF & "    var firstDate=null;")
        ' The SQL groups by customer and scheme, so at most one entry matches. With a time the date
        ' is read as local time, not as UTC midnight.
        sb.Append(CRLF & "    for (var i=0; i<arrFirstEntries.length; i++) if (cid==arrFirstEntries[i].cid && sid==arrFirstEntries[i].sid) firstDate=new Date(arrFirstEntries[i].date + 'T00:00');")
        sb.Append(CRLF & "    if (firstDate==null) return;")

        sb.AppendFormat(CRLF & "  var $results = $('#{0}');", Me.div_results.ClientID)

        sb.Append(CRLF & "        var calcDate = firstDate;")
        ' JavaScript months are zero-based, so Month - 1 gives the first day of the current month,
        ' and the loop stops before it; with a January first entry in the same year and today in
        ' April, the loop yields January, February and March.
        sb.AppendFormat(CRLF & "  var dateEnd = new Date({0}, {1}, 1);", dtNow.Year, dtNow.Month - 1, 1)

        sb.AppendFormat(CRLF & "  var uri_download = '{0}';", Me.ResolveUrl("~/handlers/licensing/licenseCalcDownloadPDF.ashx"))
        ' Plain Append keeps these placeholders for the browser, where the client-side format
        ' fills them per month.
        sb.Append(CRLF & "        uri_download += '?guid={0}&y={1}&m={2}'")

        sb.Append(CRLF & "        while(calcDate<dateEnd) {")
        sb.Append(CRLF & "            var calcYear = calcDate.getFullYear();")
        sb.Append(CRLF & "            var calcMonth = calcDate.getMonth()+1;")

        sb.Append(CRLF & "            var selector_div_result = 'div.div_result_' + calcYear;")
        ' :eq is zero-based, so month 1 maps to cell 0 and month 12 to cell 11.
        sb.Append(CRLF & "            var selector_div_month_td = selector_div_result + ' table td:eq('+ parseInt(calcMonth-1) +')';")

        sb.Append(CRLF & "            if ( $results.find(selector_div_result).length == 0 ) {")
        ' The loop runs forward in time and prependTo puts each new year before the earlier ones,
        ' so the latest year ends up on top.
        sb.Append(CRLF & "                var $result = $('<div/>').addClass('div_result_'+calcYear).prependTo($results);")
        sb.Append(CRLF & "                $result.append( $('<div/>').html(calcYear) );")
        sb.Append(CRLF & "                $result.append( $('<table><tr><td/><td/><td/><td/><td/><td/><td/><td/><td/><td/><td/><td/></tr></table>') );")
        sb.Append(CRLF & "            }")

        sb.Append(CRLF & "            $(selector_div_month_td).addClass('td_loading');")

        sb.Append(CRLF & "            var $link = $('<a/>').prependTo($(selector_div_month_td));")

        ' get_guid_from_array returns undefined when no hard copy matches, which the !guid test
        ' catches before the handler is asked.
        sb.Append(CRLF & "            var guid = get_guid_from_array(calcYear, calcMonth);")
        sb.Append(CRLF & "            if (!guid || guid.length==0) {")
        sb.Append(CRLF & "                guid = get_guid_from_handler(calcYear, calcMonth, cid, cdesc, sid, sdesc);")
        sb.Append(CRLF & "            }")
        ' An empty handler response means no GUID, so the month is shown without a link and marked
        ' td_error.
        sb.Append(CRLF & "            if (guid.length>0) {")
        sb.AppendFormat(CRLF & "          $link.append( $('<div/>').append( $('<img/>').attr('src', '{0}') ) );", Me.ResolveUrl(Consts.URLs.Images.Icons.x48.pdf))
        sb.Append(CRLF & "                $link.append( $('<div/>').html( '{0}{1}.{2}'.format(calcMonth<10?'0':'', calcMonth, calcYear) ) );")
        sb.Append(CRLF & "                $link.attr('href', uri_download.format(guid, calcYear, calcMonth));")
        sb.Append(CRLF & "                $link.attr('target', '_blank')")
        sb.Append(CRLF & "            } else {")
        sb.Append(CRLF & "                $link.append( $('<div/>').html( '{0}{1}.{2}'.format(calcMonth<10?'0':'', calcMonth, calcYear) ) );")
        sb.Append(CRLF & "                $(selector_div_month_td).addClass('td_error');")
        sb.Append(CRLF & "            }")

        sb.Append(CRLF & "            $(selector_div_month_td).removeClass('td_loading');")

        ' calcDate is always the first of a month, so adding one month never overflows a short
        ' month, and month 12 rolls into January of the next year.
        sb.Append(CRLF & "            calcDate.setMonth(calcDate.getMonth()+1);")
        sb.Append(CRLF & "        }")
        sb.Append(CRLF & "}")

        sb.Append(CRLF & "function get_guid_from_array(y, m){")
        sb.Append(CRLF & "    for (var i=0; i<arrHardCopies.length; i++) if (arrHardCopies[i].y==y && arrHardCopies[i].m==m) return arrHardCopies[i].guid;")
        sb.Append(CRLF & "}")

        sb.Append(CRLF & "function get_guid_from_handler(y, m, cid, cdesc, sid, sdesc){")
        sb.Append(CRLF & "    return $.ajax({")
        sb.Append(CRLF & "        type: 'GET',")
        ' async: false makes $.ajax return after the response arrives, so responseText can be read
        ' directly and months are handled one after another.
        sb.Append(CRLF & "        async: false,")
        sb.AppendFormat(CRLF & "  url: '{0}',", Me.ResolveUrl("~/handlers/licensing/licenseCalculation.ashx"))
        sb.Append(CRLF & "        data: { y:y, m:m, cid:cid, cdesc:cdesc, sid:sid, sdesc:sdesc }")
        sb.Append(CRLF & "    }).responseText;")
        sb.Append(CRLF & "}")

        ' The key keeps the block from being registered twice, and True wraps it in script tags.
        ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "js_editor_licensing_licenseCalculation", sb.ToString, True)
    End Sub

    ''' <summary>
    ''' Appends to the caller's builder, so the AJAX script lands exactly where LoadJS calls this,
    ''' inside the click handler.
    ''' </summary>
    Private Sub LoadJS_AjaxHardCopies(ByRef js As Text.StringBuilder)
        Dim CRLF As String = Environment.NewLine

        Dim uri_ajaxHandler As String = Me.ResolveUrl("~/handlers/licensing/licenseCalcHardCopies.ashx")
        ' Written as object-literal text, so the list values are read in the browser when the
        ' request is sent.
        Dim ajaxData As String = String.Format("cid:$('#{0}').val(), sid:$('#{1}').val()", Me.dd_customers.ClientID, Me.dd_schemes.ClientID)
        Dim errFunction As String = ""
        Dim sucFunction As String = ""
        Dim sb As New Text.StringBuilder

        # Region "error, success"

        ' Setting length to 0 empties the array from a previous click, and each row's Year, Month
        ' and GUID become the y, m and guid that get_guid_from_array matches.
        sb.Append("arrHardCopies.length = 0;")
        sb.Append("if (data) {")
        sb.Append("  for (var i=0; i<data.length; i++) arrHardCopies.push({ y:data[i].Year, m:data[i].Month, guid:data[i].GUID })")
        sb.Append("}")

        ' doCalculation is called only here, after arrHardCopies has been refilled, because it
        ' reads that array.
        sb.Append("doCalculation();")

        # End Region

        js.AppendLine()
        js.Append(jQueryAjax(uri_ajaxHandler, 10, ajaxData, sb.ToString, errFunction, sucFunction))
        js.AppendLine()
    End Sub

End Class
