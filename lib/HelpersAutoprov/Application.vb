Imports System.IO
Imports HelpersObnorelPublic

Namespace HelpersAutoprov

    ''' <summary>The application variables that every request relies on.</summary>
    Partial Public Class Application

        ''' <summary>Sets the named application variable where it is empty, or always with force.</summary>
        Public Shared Sub SetApplicationGlobalVariable(ByVal name As String, ByVal force As Boolean)
            Dim app As HttpApplicationState = HttpContext.Current.Application
            If app(name) IsNot Nothing AndAlso Not force Then Exit Sub
            Select Case name
                Case "AppVarName_License"
                    app.Lock()
                    app(name) = XLicense.GetLicense()
                    app.UnLock()
                Case "Application_BaseURL"
                    Dim r As HttpRequest = HttpContext.Current.Request
                    app(name) = r.Url.GetLeftPart(UriPartial.Authority) & r.ApplicationPath.TrimEnd("/"c) & "/"
            End Select
        End Sub

        ''' <summary>Keeps the database connections of config.ini in Application("AppDbConnections").</summary>
        Public Shared Sub SetDbConnectionsII(ByVal force As Boolean)
            Dim app As HttpApplicationState = HttpContext.Current.Application
            If app("AppDbConnections") IsNot Nothing AndAlso Not force Then Exit Sub
            Dim connections As New List(Of SQL2.DB_Connection)
            If SQL2.GetDbType() <> SQL2.DataBaseType.NotDefined Then connections.Add(SQL2.GetConnectionDefinition())
            app("AppDbConnections") = connections
        End Sub

    End Class

    Public Class Log

        ''' <summary>Appends a line to App_Data/log.txt.</summary>
        Public Shared Sub WriteLog(ByVal source As String, ByVal message As String)
            Try
                Dim folder As String = Path.Combine(ConfigIni.AppRoot, "App_Data")
                Directory.CreateDirectory(folder)
                File.AppendAllText(Path.Combine(folder, "log.txt"), String.Format("{0:yyyy-MM-dd HH:mm:ss}  {1}  {2}{3}", Now, source, message, Environment.NewLine))
            Catch
            End Try
        End Sub

    End Class

    Partial Public Class Services

        ''' <summary>The services that the autoprovisioning application answers at its service URL.</summary>
        Public Enum Service
            None = 0
            Profiles_Builder
            Polling
            GenerateSoftware
            export
            import
            ADPropertyMapper
        End Enum

    End Class

    Public Class Service

        ''' <summary>The service that the current request asks for (?service=), None for the editor's pages.</summary>
        Public Shared Function GetServiceType() As Services.Service
            Dim name As String = HttpContext.Current.Request.QueryString("service")
            Dim s As Services.Service
            If name > "" AndAlso [Enum].TryParse(name, True, s) Then Return s
            Return Services.Service.None
        End Function

    End Class

End Namespace
