' Returns, as JSON, the stored license-calculation hard copies for one customer and scheme,
' listing each row's GUID, calculation year and month, and PDF byte length. Three checks come
' first: a session with an agent GUID, a license in application state, and a super-admin check. If
' any check fails, the handler ends without writing a response. Query-string values are escaped
' before they go into the row filter.
Imports Libraries
Imports ObnorelPublic
Imports AutoprovLibs
Imports HelpersObnorelPublic
Imports HelpersAutoprov
Imports HelpersAutoprov.DB
Imports AutoprovConsts
Imports AutoprovLibs.v2.Structures
Imports System.Web
Imports System.Web.SessionState

Public Class licenseCalcHardCopies
    Implements System.Web.IHttpHandler, IRequiresSessionState
    ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
    Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim SV As SessionVars = context.Current.Session("SessionVariables")

        If SV Is Nothing OrElse SV.agent.GUID = "" Then
            Exit Sub
        End If

        Dim ATv2 As XLicense.Lic = context.Current.Application("AppVarName_License")
        If ATv2 Is Nothing Then
            Exit Sub
        End If

        If Not IsMelvaRexSuperAdmin(ATv2.customerGUID, SV.agent.AgentType) Then
            Exit Sub
        End If

        Dim R As HttpRequest = context.Current.Request
        Dim cid As String = R.QueryString("cid")
        Dim sid As String = R.QueryString("sid")
        Dim _keys_license_calculation_hardcopy_tbl_name As String = HelpersAutoprov.DB.GetTableName(dbTables.ninja_keys_request_license_calculation_hardcopy)
        ' A missing cid or sid becomes an empty string in EscapeSqlValue, so the filter matches
        ' empty GUIDs rather than throwing.
        Dim whereClause = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}'", EscapeSqlValue(cid), EscapeSqlValue(sid))
        ' LENGTH(PDF) returns only the size of each document, not its contents.
        Dim fields As String = "GUID, YEAR(CalculationMonth) AS Year, Month(CalculationMonth) AS Month, LENGTH(PDF) AS DataLength"
        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(_keys_license_calculation_hardcopy_tbl_name, fields, "", SQL2.OrderBY.ASC, whereClause, 0)
        Dim l = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_request_license_calculation_hardcopy)(dt)
        json.ResponseJSonObject(l)
    End Sub

    Private Shared Function EscapeSqlValue(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        ' Backslashes are doubled before quotes are doubled. For example, O'Brien becomes O''Brien
        ' and a\ becomes a\\.
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function
End Class
