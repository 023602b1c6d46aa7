''' <summary>
''' handlers/licensing/licenseCalculation.ashx?y=&amp;m=&amp;cid=&amp;cdesc=&amp;sid=&amp;sdesc=: calculates the month of the
''' customer's scheme as the server-side calculation page does and answers the GUID of its hard
''' copy; "" where the month has no price, and without a super admin of a licensed installation.
''' </summary>
Public Class handlers_licensing_licenseCalculation
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If Not handlers_removeCalculation.IsSuperAdmin(context) Then Exit Sub
        Dim q As NameValueCollection = context.Request.QueryString
        Dim month As New DateTime(CInt(q("y")), CInt(q("m")), 1)
        Dim price As AutoprovLibs.v2.Structures.LicensePricing = Queries2.Licensing.GetLicensePricing(q("sid")).Find(Function(x) x.CalculationStart <= month)
        If price Is Nothing Then Exit Sub
        context.Response.Write(editor_licensing_licenseCalculation.CalculateMonth(q("cid"), q("sid"), month, price.UnitPrice,
            New Telerik.Web.UI.RadComboBoxItem(q("cdesc"), q("cid")), New Telerik.Web.UI.RadComboBoxItem(q("sdesc"), q("sid"))))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
