Namespace HelpersAutoprov

    ''' <summary>
    ''' The licence of this installation. It comes from the maker's licence server; where the server
    ''' refuses, the installation runs unlicensed: no modules, licensing or branding.
    ''' </summary>
    Public Class XLicense

        Public Class Enums
            Public Enum ServerType
                SQL_Server = 0
                InMemoryStorage = 1
                primary = 2
                fallback = 3
                selfHostedFullEdition = 4
            End Enum

            Public Enum Modules
                Contacts = 1
                ACS = 2
                ACSProvisioning = 3
            End Enum
        End Class

        <Serializable>
        Public Class LicPrimaryServer
            Public Enabled As Boolean
            Public AutoprovURL As String = ""
        End Class

        <Serializable>
        Public Class LicBrand
            Public Enabled As Boolean
            Public BrandID As Integer
            Public BrandName As String = ""
            Public TemplateURL As String = ""
        End Class

        <Serializable>
        Public Class LicLicensing
            Public Enabled As Boolean
            Public UseInternRequest As Boolean
            Public TrialDays As Integer
        End Class

        ''' <summary>
        ''' Every nested class that Lic holds is marked Serializable too, so a whole Lic can be
        ''' serialized; a new Lic starts with empty strings, zero numbers, False flags and empty
        ''' lists.
        ''' </summary>
        <Serializable>
        Public Class Lic
            Public serverType As Enums.ServerType = Enums.ServerType.SQL_Server
            Public serverGUID As String = ""
            Public customerGUID As String = ""
            Public saltKey As String = ""
            ''' <summary>
            ''' GenerateAPR appends xwcg.aspx straight after this URL, so the value needs its
            ''' trailing slash (BuildServiceURL adds one itself); when it is empty,
            ''' ReloadAutoprovAppicationData returns False.
            ''' </summary>
            Public autoprovURL As String = ""
            Public seats As Integer
            Public pollTimer As Integer
            Public activatePollTimer As Boolean
            Public allowDisablePolling As Boolean
            Public enableBranding As Boolean
            Public enableXWCGEchos As Boolean
            Public enableSignSoftware As Boolean
            Public enableFallback As Boolean
            ''' <summary>
            ''' GenerateAPR writes this value unchanged as the APR's FallbackURL line.
            ''' </summary>
            Public fallbackAutoprovURL As String = ""
            ''' <summary>
            ''' These objects are created with the Lic, so code can read Licensing, PrimaryServers,
            ''' Brands and Modules without checking for Nothing.
            ''' </summary>
            Public Licensing As New LicLicensing
            Public PrimaryServers As New List(Of LicPrimaryServer)
            Public Brands As New List(Of LicBrand)
            Public Modules As New List(Of Enums.Modules)
        End Class

        ''' <summary>
        ''' A Nothing licence gives False, so Application("AppVarName_License") can be passed before
        ''' SetApplicationGlobalVariable has filled it; a fresh Lic gives False for every module
        ''' because its list is empty.
        ''' </summary>
        Public Shared Function ModuleIsEnabled(ByVal license As Lic, ByVal licModule As Enums.Modules) As Boolean
            Return license IsNot Nothing AndAlso license.Modules.Contains(licModule)
        End Function

        ''' <summary>
        ''' Asks the licence server for this installation's licence; refused, the licence is the
        ''' unlicensed one.
        ''' </summary>
        Friend Shared Function GetLicense() As Lic
            Dim refusal As String = ""
            Dim lic As New Lic
            ' The server GUID comes from the ServerGUID value of config.ini's [Application]
            ' section.
            lic.serverGUID = HelpersObnorelPublic.ConfigIni.ReadValue("Application", "ServerGUID")
            If Not LicenseServer.Client.RequestLicense(lic.serverGUID, refusal) Then
                ' The refusal text goes to App_Data/log.txt; WriteLog ignores its own write
                ' failures, so logging never stops the licence from being returned.
                Log.WriteLog("XLicense.GetLicense()", refusal)
            End If
            Return lic
        End Function

    End Class

End Namespace
