''' <summary>
''' handlers/licensing/licenseCalcDownloadPDF.ashx?guid=&amp;y=&amp;m=: the PDF of a calculation's hard copy as a
''' download, for a super admin of a licensed installation.
''' </summary>
Public Class handlers_licensing_licenseCalcDownloadPDF
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If Not handlers_removeCalculation.IsSuperAdmin(context) Then Exit Sub
        Dim q As NameValueCollection = context.Request.QueryString
        Dim pdf As Byte() = CType(HelpersObnorelPublic.SQL2.ExecuteScalar("SELECT PDF FROM ninja_keys_request_license_calculation_hardcopy WHERE GUID = @p0", q("guid")), Byte())
        If pdf Is Nothing Then Exit Sub
        HelpersObnorelPublic.HTTP.ResponseBYTE(pdf, String.Format("calculation_{0}_{1}.pdf", Val(q("y")), Val(q("m"))), HelpersObnorelPublic.HTTP.ResponseType.attachement)
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
