Imports HelpersObnorelPublic

Namespace AutoprovLibs.v2

    Namespace Structures

        ''' <summary>The application settings of config.ini's [Application] section.</summary>
        Public Class Config
            ''' <summary>While True, Global checks the database on the next .aspx request.</summary>
            Public AppCheckDB As Boolean
            ''' <summary>The least refresh time of the poll statistics, in seconds.</summary>
            Public PollCounterTimer As Integer
            ''' <summary>The folder of the application's data files (AppDataFolder, in the site's folder where it is relative).</summary>
            Public AppDataFolder As String = ""
        End Class

    End Namespace

    Public Class Config

        Private Shared pConfig As Structures.Config

        ''' <summary>The settings, read from config.ini the first time or with reload.</summary>
        Public Shared Function GetConfig(ByVal reload As Boolean) As Structures.Config
            If pConfig Is Nothing OrElse reload Then
                Dim c As New Structures.Config
                c.AppCheckDB = ConfigIni.ReadValue("Application", "AppCheckDB", "True").Equals("True", StringComparison.OrdinalIgnoreCase)
                c.PollCounterTimer = CInt(Val(ConfigIni.ReadValue("Application", "PollCounterTimer", "60")))
                c.AppDataFolder = IO.Path.Combine(ConfigIni.AppRoot, ConfigIni.ReadValue("Application", "AppDataFolder", "App_Data"))
                pConfig = c
            End If
            Return pConfig
        End Function

        Public Shared Sub SaveConfig(ByVal config As Structures.Config)
            ConfigIni.WriteValue("Application", "AppCheckDB", config.AppCheckDB.ToString)
            ConfigIni.WriteValue("Application", "PollCounterTimer", config.PollCounterTimer.ToString)
            pConfig = config
        End Sub

    End Class

End Namespace
