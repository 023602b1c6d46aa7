''' <summary>
''' handlers/licensing/licenseStats.ashx?schemes=&amp;date_start=&amp;date_end=: the licences per day of the schemes
''' (GUIDs joined by ";") between the dates, as JSON rows {SchemeGUID, LicenseDay, LicenseCounter};
''' empty without a signed-in agent.
''' </summary>
Public Class handlers_licensing_licenseStats
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim vars As SessionVars = TryCast(context.Session("SessionVariables"), SessionVars)
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Exit Sub
        Dim q As NameValueCollection = context.Request.QueryString
        Dim dt As DataTable = Queries2.Licensing.Stats.GetLicensesPerDay(If(q("schemes"), ""), HelpersObnorelPublic.Common.StringToDate(q("date_start")), HelpersObnorelPublic.Common.StringToDate(q("date_end")))
        HelpersObnorelPublic.json.ResponseJSonObject(dt.Rows.Cast(Of DataRow).Select(Function(r) New With {
            .SchemeGUID = CStr(r("SchemeGUID")), .LicenseDay = CDate(r("LicenseDay")).ToString("yyyy-MM-dd"), .LicenseCounter = CInt(r("LicenseCounter"))}).ToList)
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
