''' <summary>
''' handlers/removeCalculation.ashx?guid=: removes a month's calculation hard copy (so that the month
''' is calculated again); answers 1 where it was removed, else 0.
''' </summary>
Public Class handlers_removeCalculation
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>Whether the request comes from a super admin of a licensed installation, as the licensing handlers require.</summary>
    Friend Shared Function IsSuperAdmin(ByVal context As HttpContext) As Boolean
        Dim vars As SessionVars = TryCast(context.Session("SessionVariables"), SessionVars)
        Dim lic As HelpersAutoprov.XLicense.Lic = TryCast(context.Application("AppVarName_License"), HelpersAutoprov.XLicense.Lic)
        Return vars IsNot Nothing AndAlso vars.agent.GUID > "" AndAlso lic IsNot Nothing AndAlso HelpersAutoprov.Common.IsMelvaRexSuperAdmin(lic.customerGUID, vars.agent.AgentType)
    End Function

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim removed As Boolean = IsSuperAdmin(context) AndAlso
            HelpersObnorelPublic.SQL2.DELETE_FROM_TABLE("ninja_keys_request_license_calculation_hardcopy", context.Request.QueryString("guid"), "GUID")
        context.Response.Write(If(removed, "1", "0"))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
