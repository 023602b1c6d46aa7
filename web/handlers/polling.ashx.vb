' Serves polling statistics as JSON to a session with a logged-in agent, taking the start time
' from the query-string period and the aggregation interval from the device's scheme when one is
' found.
Imports AutoprovLibs.v2.Structures.DB
Imports AutoprovLibs.v2.Structures.DB.poll_counter
Imports AutoprovLibs.v2.Structures

Public Class polling : Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState


    Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest


        Dim sessionVariables As SessionVars = Nothing
        Try
            sessionVariables = CType(context.Session("SessionVariables"), SessionVars)
        Catch
        End Try

        ' Without session variables or an agent GUID, the request ends with no body written.
        If (sessionVariables Is Nothing) OrElse (sessionVariables.agent.GUID = "") Then Exit Sub

        Dim sDeviceID As String = context.Request.QueryString("sid")
        Dim iAggrPeriod As Integer = 1
        Dim iAggrInterval As Integer = 300
        Dim dtStart As DateTime

        ' TryParse sets the target to zero on failure, so the default must be set again.
        If Not Integer.TryParse(context.Request.QueryString("period"), iAggrPeriod) Then iAggrPeriod = 1
        If Not Integer.TryParse(context.Request.QueryString("interval"), iAggrInterval) Then iAggrInterval = 300

        Dim dtNow As DateTime = Now()
        ' Reaches back the period in hours plus ten seconds; for example, period=2 at 12:00:00
        ' gives 09:59:50.
        dtStart = dtNow.AddHours(iAggrPeriod * -1).AddSeconds(-10)
        If sDeviceID > "" Then
            Dim oScheme As Scheme = AutoprovLibs.v2.Queries.Scheme.GetScheme(sDeviceID, False, False)
            If oScheme.GUID > "" Then
                ' A found scheme's poll timer overrides any interval from the query string.
                iAggrInterval = oScheme.pollTimer
            End If
        End If
        Dim lResult As List(Of poll_counter) = Queries2.Stats.Polling.GetStats(sDeviceID, dtStart, iAggrInterval)
        HelpersObnorelPublic.json.ResponseJSonObject(lResult)

    End Sub

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
