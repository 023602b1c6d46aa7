Imports System.IO
Imports System.Text
Imports HelpersObnorelPublic

Namespace HelpersAutoprov

    ''' <summary>The application configuration of the config table (CheckDB.CheckDefaultConfig writes its defaults).</summary>
    Public Class Config

        Private Shared Function Value(ByVal name As String) As String
            Return CStr(If(SQL2.ExecuteScalar("SELECT Value FROM config WHERE Name = @p0", name), ""))
        End Function

        ''' <summary>The software folder (a path in the site's folder where it is relative).</summary>
        Friend Shared ReadOnly Property SoftwareFolder As String
            Get
                Return Path.Combine(ConfigIni.AppRoot, Value("SoftwareFolderPath"))
            End Get
        End Property

        Public Shared Sub GetAppConfiguration(ByRef softwareFolderPath As String, ByRef softwareTemplatesFolderPath As String, ByRef editMaxImages As Integer,
                                              ByRef editMaxSize As Integer, ByRef soeFeatures As Integer, ByRef sysLanguage As Integer,
                                              ByRef massiveUploadHashRows As Integer, ByRef syncResponseTimeout As Integer)
            softwareFolderPath = SoftwareFolder
            softwareTemplatesFolderPath = Path.Combine(ConfigIni.AppRoot, Value("SoftwareTemplatesFolderPath"))
            editMaxImages = CInt(Val(Value("EditMaxImages")))
            editMaxSize = CInt(Val(Value("EditMaxSize")))
            soeFeatures = CInt(Val(Value("SOE_Features")))
            sysLanguage = CInt(Val(Value("SysLanguage")))
            massiveUploadHashRows = CInt(Val(Value("MassiveUploadHashRows")))
            syncResponseTimeout = CInt(Val(Value("SyncResponseTimeout")))
        End Sub

    End Class

    Public Class Params

        ''' <summary>The value of the parameter of that path in a list of "path=value" lines, "" where there is none.</summary>
        Public Shared Function GetParamValue(ByVal paramList As String, ByVal paramPath As String) As String
            For Each line As String In If(paramList, "").Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                If line.StartsWith(paramPath & "=", StringComparison.OrdinalIgnoreCase) Then Return line.Substring(paramPath.Length + 1)
            Next
            Return ""
        End Function

    End Class

    Public Class PhoneParams

        ''' <summary>A parameter of an APR file.</summary>
        Public Class AprParam
            Public Name As String = ""
            Public Value As String = ""
        End Class

        ''' <summary>The parameters of a list of "path=value" lines, the variables' %NAME% replaced by their values.</summary>
        Public Shared Function GetDbAprParams(ByVal paramList As String, ByVal variables As String) As List(Of AprParam)
            Dim vars As List(Of String()) = If(variables, "").Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).
                Where(Function(l) l.Contains("=")).Select(Function(l) New String() {l.Substring(0, l.IndexOf("=")), l.Substring(l.IndexOf("=") + 1)}).ToList
            Dim result As New List(Of AprParam)
            For Each line As String In If(paramList, "").Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Contains("="))
                Dim p As New AprParam With {.Name = line.Substring(0, line.IndexOf("=")), .Value = line.Substring(line.IndexOf("=") + 1)}
                For Each v As String() In vars
                    p.Value = p.Value.Replace("%" & v(0).TrimStart("\"c) & "%", v(1))
                Next
                result.Add(p)
            Next
            Return result
        End Function

    End Class

    Public Class SoftwareNEW

        ''' <summary>
        ''' The template of a setup ("VERSION/BUILD", else the scheme's): the file VERSION_BUILD.exe in
        ''' the brand's folder (the alternative setup's, where one is set) of the templates folder.
        ''' </summary>
        Public Shared Function GetVersionInfo(ByVal brandName As String, ByVal setupTemplate As String, ByVal alternativeSetup As String, ByVal schemeSetupTemplate As String) As AutoprovLibs.v2.Structures.SoftwareTemplateFileInfo
            Dim softwareFolder As String = "", templatesFolder As String = "", n As Integer
            Config.GetAppConfiguration(softwareFolder, templatesFolder, n, n, n, n, n, n)
            Dim parts() As String = If(setupTemplate > "", setupTemplate, If(schemeSetupTemplate, "")).Split("/"c)
            Dim info As New AutoprovLibs.v2.Structures.SoftwareTemplateFileInfo With {.Version = parts(0), .Build = If(parts.Length > 1, parts(1), "")}
            Dim v() As String = info.Version.Split("."c)
            For i As Integer = 0 To Math.Min(2, v.Length - 1)
                info.SoftwareVersionInt += CInt(Val(v(i))) * CInt(10 ^ (6 - 3 * i))
            Next
            info.FilePath = Path.Combine(templatesFolder, If(alternativeSetup > "", alternativeSetup, brandName), String.Format("{0}_{1}.exe", info.Version, info.Build))
            Return info
        End Function

    End Class

    Partial Public Class Software

        ''' <summary>The APR (the setup's parameters) of a brand scheme: its parameters as "name=value" lines.</summary>
        Public Shared Function GenerateAPR(ByRef err As String, ByVal templateVersion As Integer, ByVal forEnterprise As Boolean, ByVal schemeGUID As String,
                                           ByVal schemeApr As List(Of PhoneParams.AprParam), ByVal license As XLicense.Lic) As Byte()
            If schemeApr.Count = 0 Then
                err = "The scheme has no parameters."
                Return Nothing
            End If
            Return Encoding.UTF8.GetBytes(String.Join(vbCrLf, schemeApr.Select(Function(p) p.Name & "=" & p.Value)) & vbCrLf)
        End Function

        ''' <summary>
        ''' The APR of an auto-provisioning scheme: the scheme, its brand and template version, the
        ''' fetch URL of the licence's autoprovisioning application (without the SIP user data or its
        ''' password where they are skipped), the fetch URLs' sequence and the fallback, the check EXE,
        ''' the licence validation, the parameters' salt and ACS.
        ''' </summary>
        Public Shared Function GenerateAPR(ByRef err As String, ByVal templateVersion As Integer, ByVal forEnterprise As Boolean, ByVal schemeGUID As String,
                                           ByVal brandID As Integer, ByVal license As XLicense.Lic, ByVal sequence As AutoprovConsts.fetchUrlSequence,
                                           ByVal checkExeName As String, ByVal licenseValidation As Boolean, ByVal paramSalt As String,
                                           ByVal skipSIPUserData As Boolean, ByVal skipSIPUserPwd As Boolean, ByVal acsActive As Boolean) As Byte()
            Dim fetch As New StringBuilder
            BuildFetchUrlQS(fetch, AutoprovConsts.Software.FetchURL.Names.Base, AutoprovConsts.Software.FetchURL.Values.Base)
            If Not skipSIPUserData Then BuildFetchUrlQS(fetch, AutoprovConsts.Software.FetchURL.Names.SipUserData, AutoprovConsts.Software.FetchURL.Values.SipUserData)
            If Not skipSIPUserPwd Then BuildFetchUrlQS(fetch, AutoprovConsts.Software.FetchURL.Names.SipUserPwd, AutoprovConsts.Software.FetchURL.Values.SipUserPwd)
            Dim sb As New StringBuilder
            sb.AppendLine("SchemeGUID=" & schemeGUID)
            sb.AppendLine("BrandID=" & brandID)
            sb.AppendLine("TemplateVersion=" & templateVersion)
            sb.AppendLine("FetchURL=" & license.autoprovURL & "xwcg.aspx" & fetch.ToString)
            sb.AppendLine("FetchUrlSequence=" & CInt(sequence))
            sb.AppendLine("FallbackURL=" & license.fallbackAutoprovURL)
            sb.AppendLine("CheckExeName=" & checkExeName)
            sb.AppendLine("LicenseValidation=" & If(licenseValidation, 1, 0))
            sb.AppendLine("ParamSalt=" & paramSalt)
            sb.AppendLine("ACS=" & If(acsActive, 1, 0))
            Return Encoding.UTF8.GetBytes(sb.ToString)
        End Function

    End Class

End Namespace
