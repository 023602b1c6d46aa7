Imports System.IO
Imports HelpersObnorelPublic

Namespace HelpersAutoprov.Queries

    ''' <summary>The database check that Global runs once while config.ini asks for it (AppCheckDB).</summary>
    Public Class CheckDB

        Private Shared Function AppDataFile(ByVal name As String) As String
            Return Path.Combine(ConfigIni.AppRoot, "App_Data", name)
        End Function

        ''' <summary>
        ''' Creates the tables that are missing from the schema files in App_Data: schema.sql always,
        ''' schema_licensing.sql with licensing, schema_request.sql with the intern licence requests.
        ''' </summary>
        Public Shared Sub CheckDbTables(ByVal serverType As XLicense.Enums.ServerType, ByVal licensingEnabled As Boolean, ByVal useInternRequest As Boolean)
            Dim files As New List(Of String) From {"schema.sql"}
            If licensingEnabled Then files.Add("schema_licensing.sql")
            If licensingEnabled AndAlso useInternRequest Then files.Add("schema_request.sql")
            For Each f As String In files
                If File.Exists(AppDataFile(f)) Then SQL2.ExecuteNonQuery(File.ReadAllText(AppDataFile(f)))
            Next
        End Sub

        ''' <summary>The base configuration (App_Data/baseConfiguration.xml) as an export's bytes.</summary>
        Public Shared ReadOnly Property BaseConfigurationData As Byte()
            Get
                Dim ds As New DataSet
                ds.ReadXml(AppDataFile("baseConfiguration.xml"), XmlReadMode.ReadSchema)
                Return Data.SerializeDataset(ds, False, "")
            End Get
        End Property

        ''' <summary>True while every table of the base configuration is still empty.</summary>
        Public Shared ReadOnly Property ImportBaseConfiguration As Boolean
            Get
                If Not File.Exists(AppDataFile("baseConfiguration.xml")) Then Return False
                Dim ds As New DataSet
                ds.ReadXmlSchema(AppDataFile("baseConfiguration.xml"))
                For Each t As DataTable In ds.Tables
                    If CInt(SQL2.ExecuteScalar(String.Format("SELECT COUNT(*) FROM `{0}`", t.TableName.Replace("`", "")))) > 0 Then Return False
                Next
                Return True
            End Get
        End Property

        ''' <summary>The application configuration's defaults, for the names the config table lacks.</summary>
        Public Shared Sub CheckDefaultConfig()
            Dim defaults As New Dictionary(Of String, String) From {
                {"SoftwareFolderPath", "App_Data/software/"}, {"SoftwareTemplatesFolderPath", "App_Data/software/templates/"},
                {"EditMaxImages", "10"}, {"EditMaxSize", "512"}, {"SOE_Features", "0"}, {"SysLanguage", "0"},
                {"MassiveUploadHashRows", "1000"}, {"SyncResponseTimeout", "60"}}
            For Each d As KeyValuePair(Of String, String) In defaults
                SQL2.ExecuteNonQuery("INSERT IGNORE INTO config (Name, Value) VALUES (@p0, @p1)", d.Key, d.Value)
            Next
        End Sub

        ''' <summary>
        ''' Where no agent exists, creates the owner agent with the user name and password of
        ''' config.ini's [DefaultAgent].
        ''' </summary>
        Public Shared Sub CheckDefaultAgent()
            If CInt(SQL2.ExecuteScalar("SELECT COUNT(*) FROM agents")) > 0 Then Exit Sub
            SQL2.ExecuteNonQuery("INSERT INTO agents (GUID, Username, Password, Firstname, Lastname, AgentType) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                 Guid.NewGuid.ToString("N"), ConfigIni.ReadValue("DefaultAgent", "Username", "admin"),
                                 Crypt.MD5.MD5Hash(ConfigIni.ReadValue("DefaultAgent", "Password")), "Default", "Agent", CInt(HelpersObnorelPublic.Enums.AgentType.Owner))
        End Sub

    End Class

    Public Class GlobalQueries

        ''' <summary>The GUID of the first agent, "" where none exists; fails where the database does.</summary>
        Public Shared Function GetFirstAgentGUID() As String
            Dim o As Object = SQL2.ExecuteScalar("SELECT GUID FROM agents ORDER BY ID LIMIT 1")
            Return If(o Is Nothing OrElse IsDBNull(o), "", CStr(o))
        End Function

    End Class

End Namespace
