' Runs the web application's request events. For each .aspx request, BeginRequest clears the last
' request's error message, calls SetApplicationGlobalVariable for several application keys, and
' checks that a database connection is defined, redirecting to a setup wizard if it is not. It
' then runs the one-time database check and import under an application lock, and records an error
' message when the database is unusable. Global_Error reads that message and, when it is set,
' replaces the normal error page with its own HTML report. After the handler runs, .aspx, .ashx
' and .xml responses are marked as not cacheable.
Imports AutoprovLibs.v2
Imports HelpersAutoprov
Imports Queries2.ImportExport
Imports System.IO
Imports System.Web

Public Class [Global]
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' Error message for the current request. BeginRequest sets it and Global_Error reads it, and
    ''' only a non-empty value turns on the custom error page.
    ''' </summary>
    Private pApplicationErrorString As String = ""

    Private Sub CheckDb()
        Dim aAppConfig As AutoprovLibs.v2.Structures.Config = AutoprovLibs.v2.Config.GetConfig(False)
        ' The check runs only while AppCheckDB is still set in the config. Application.Lock makes
        ' concurrent requests wait, so only one of them creates tables or imports data at a time.
        If aAppConfig.AppCheckDB Then
            'prevent multiple sessions to check/import the database
            Application.Lock()
            Dim aConfig As XLicense.Lic = CType(Application.Item("AppVarName_License"), XLicense.Lic)
            Dim aAllGood As Boolean = True
            If aConfig.serverType = XLicense.Enums.ServerType.SQL_Server Then
                'create/check tables (if not exists)
                Try
                    Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.SQL_Server, aConfig.Licensing.Enabled, aConfig.Licensing.UseInternRequest)
                    If Queries.CheckDB.ImportBaseConfiguration Then
                        Dim aBaseConfiguration() As Byte = Queries.CheckDB.BaseConfigurationData
                        ' Declared only so ImportData has ByRef targets. The counts and flags it
                        ' returns are never read afterwards.
                        Dim performReplaceFileAssocPath, isImported, isExported As Boolean, targetVersion, updateFromCountItems, updateToCountItems, importedCountItems As New Integer
                        ImportData(aBaseConfiguration, performReplaceFileAssocPath, targetVersion, updateFromCountItems, updateToCountItems, importedCountItems, isExported, isImported)
                    End If
                Catch ex As Exception
                    aAllGood = False
                    HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDbTables()", ex.Message)
                End Try
                ' Each step has its own Try, so a failed table check still lets the default config
                ' and default agent checks run. Any failure leaves aAllGood False.
                Try
                    Queries.CheckDB.CheckDefaultConfig()
                Catch ex As Exception
                    aAllGood = False
                    HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()", ex.Message)
                End Try
                Try
                    Queries.CheckDB.CheckDefaultAgent()
                Catch ex As Exception
                    aAllGood = False
                    HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDefaultAgent()", ex.Message)
                End Try

            End If
            ' AppCheckDB is cleared only when all three steps succeeded, so a failure makes the
            ' next request run the check again. For server types other than SQL_Server, aAllGood
            ' stays True and the flag is cleared without running any step.
            If aAllGood Then
                'set config var to not check again
                aAppConfig = AutoprovLibs.v2.Config.GetConfig(True)
                aAppConfig.AppCheckDB = False
                AutoprovLibs.v2.Config.SaveConfig(aAppConfig)
            End If
            Application.UnLock()
        End If
    End Sub

    Private Sub CheckDbConnectionDefinition()
        Dim aConfig As XLicense.Lic = CType(Application.Item("AppVarName_License"), XLicense.Lic)
        ' For SQL Server, an undefined database type sends the user to the main wizard.
        If aConfig.serverType = XLicense.Enums.ServerType.SQL_Server Then
            ' import table definitions if not exist
            If HelpersObnorelPublic.SQL2.GetDbType() = HelpersObnorelPublic.SQL2.DataBaseType.NotDefined Then
                RedirectToWizard("../../editor/wizard/wizard.aspx")
                Exit Sub
            End If
        ElseIf aConfig.serverType = XLicense.Enums.ServerType.InMemoryStorage Then
            Dim aAppDbConnections As List(Of HelpersObnorelPublic.SQL2.DB_Connection) = CType(Application.Item("AppDbConnections"), List(Of HelpersObnorelPublic.SQL2.DB_Connection))
            ' For in-memory storage, the fallback wizard is used when there are more enabled
            ' primary servers than stored connections, for example 3 enabled servers and 2 entries
            ' in AppDbConnections.
            If (aConfig.PrimaryServers.FindAll(Function(x) x.Enabled).Count > aAppDbConnections.Count) Then
                RedirectToWizard("../../editor/wizard/wizard_fallback.aspx")
                Exit Sub
            End If
        End If
    End Sub

    Private Sub RedirectToWizard(ByVal wizardUrl As String)
        Dim aRedirect As String = Request.Url.AbsoluteUri
        ' The current URL is compared with the wizard URL's last segment, such as "/wizard.aspx".
        ' If the user is already on that page, nothing happens, which prevents a redirect loop.
        If aRedirect.ToLower.EndsWith(wizardUrl.Substring(wizardUrl.LastIndexOf("/"))) = False Then
            ' we are not last to the wizard page
            Dim aPos As Integer = CInt(IIf(aRedirect.LastIndexOf("/editor/wizard/") > 0, aRedirect.LastIndexOf("/editor/wizard/"), aRedirect.LastIndexOf("/")))
            aRedirect = Left(Request.Url.AbsoluteUri, aPos + 1)
            aRedirect += Replace(wizardUrl, "../", "")
            aRedirect = Replace(aRedirect, "/editor/builder/editor/", "/editor/")
            ' Response.Redirect(url) ends the response, so the rest of BeginRequest does not run
            ' for this request.
            Response.Redirect(HelpersObnorelPublic.HTTP.Replace_HTTP_HOST(aRedirect))
        End If
    End Sub

    Private Sub Global_PostRequestHandlerExecute(sender As Object, e As EventArgs) Handles Me.PostRequestHandlerExecute
        Try
            Dim aExtension As String = Path.GetExtension(HttpContext.Current.Request.Path)
            ' The match is on the file extension and ignores case. Any exception here is
            ' swallowed, so setting cache headers can never fail a request.
            If aExtension.EndsWith(".aspx", True, System.Globalization.CultureInfo.InvariantCulture) _
            Or aExtension.EndsWith(".ashx", True, System.Globalization.CultureInfo.InvariantCulture) _
            Or aExtension.EndsWith(".xml", True, System.Globalization.CultureInfo.InvariantCulture) Then
                'Page.Response control the cache of a page
                'if we set the cache ability to public it is saved on client side
                'further Data as Expires etc may be ignored by proxies.
                'NOCACHE/NOSTORE
                Response.Cache.SetCacheability(HttpCacheability.Server)
                ' An expiry one hour in the past makes the response count as already stale.
                Response.Cache.SetExpires(Now.AddHours(-1))
                Response.Cache.SetNoStore()
                Response.Cache.SetNoServerCaching()
                Response.Cache.SetAllowResponseInBrowserHistory(False)
            End If
        Catch
        End Try
    End Sub

    Private Sub Global_BeginRequest(sender As Object, e As EventArgs) Handles Me.BeginRequest
        Dim aExtension As String = Path.GetExtension(HttpContext.Current.Request.Path)
        ' The application instance serves many requests, so an earlier request's message is cleared.
        pApplicationErrorString = ""
        ' Non-.aspx requests skip every check. Because the message was cleared above, Global_Error
        ' shows no custom page for them.
        If aExtension.EndsWith(".aspx", True, System.Globalization.CultureInfo.InvariantCulture) = False Then
            'exit if page is not a aspx page
            Exit Sub
        End If

        'leere(n) Application variablen
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_BaseURL", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_NinjaToolsHelper", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("AppVarName_License", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("AppAllowCloseDbConnection", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_Context", False)
        HelpersAutoprov.Application.SetDbConnectionsII(False)

        'check connection definition
        CheckDbConnectionDefinition()

        'here we can asure that database connection is define (whether in InMemory or Database Collections)
        'check database
        CheckDb()

        If HelpersObnorelPublic.SQL2.DbIsAccessible() = False Then
            'abort if data base is not accessible
            pApplicationErrorString = "Data base is not accessible!<br>Please start the autoprovisioning editor to difine database connection or chech the config.ini file!"
        End If

        Dim aConfig As XLicense.Lic = CType(Application.Item("AppVarName_License"), XLicense.Lic)
        ' On SQL Server, an empty first agent GUID means no data could be read, and this is
        ' reported as an unregistered connector.
        If aConfig.serverType = XLicense.Enums.ServerType.SQL_Server AndAlso HelpersAutoprov.Queries.GlobalQueries.GetFirstAgentGUID() = "" Then
            pApplicationErrorString = "No data could be requested from database<br>DevArt connector is not registered!"
        End If

        'if selected service is ADPropertyMapper then we set the license to alwaysUse = true
        Dim aRunService As HelpersAutoprov.Services.Service = HelpersAutoprov.Service.GetServiceType()
        ' This repeats the license variable call from above, this time with True, only for the
        ' ADPropertyMapper service.
        If aRunService = HelpersAutoprov.Services.Service.ADPropertyMapper Then HelpersAutoprov.Application.SetApplicationGlobalVariable("AppVarName_License", True)
    End Sub

    Private Sub Global_EndRequest(sender As Object, e As EventArgs) Handles Me.EndRequest
        'at this place we can write some informations to the Application -> REALLY?
    End Sub

    Private Sub Global_Error(sender As Object, e As EventArgs) Handles Me.[Error]
        ' When no message was recorded, ASP.NET's normal error handling runs.
        If pApplicationErrorString > "" Then
            Dim C As HttpContext = HttpContext.Current
            Dim ex As Exception = C.Server.GetLastError()
            Dim sb As New Text.StringBuilder()
            ' The message is written unencoded because it contains its own <br> tags. The URL,
            ' source, message and stack trace are HTML-encoded.
            sb.AppendFormat("Error:<br>{0}", pApplicationErrorString)
            sb.AppendFormat("<br><br>URL: {0}", HttpUtility.HtmlEncode(C.Request.Url.ToString()))
            sb.AppendFormat("<br><br>Source: {0}", HttpUtility.HtmlEncode(ex.Source))
            sb.AppendFormat("<br><br>Message: {0}", HttpUtility.HtmlEncode(ex.Message))
            sb.AppendFormat("<br><br>Stack trace:<br>{0}", Replace(HttpUtility.HtmlEncode(ex.StackTrace), Environment.NewLine, "<br>"))
            C.Response.Clear()
            C.Response.Write(sb)
            ' ClearError stops ASP.NET's default error page. Response.End stops any further output
            ' after the report.
            C.Server.ClearError()
            C.Response.End()
        End If
    End Sub

    Private Sub Global_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The lock keeps other requests from reading these two entries while they are being
        ' cleared.
        Application.Lock()
        Application("Application_NinjaToolsHelper") = Nothing
        Application("AppVarName_License") = Nothing
        Application.UnLock()
    End Sub

End Class
