Partial Class temp_dev_setup
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The agent row loaded with this GUID supplies the GUID, first name and last name of the
    ''' session agent that InitSession builds; the agent type is set to Owner whatever the row
    ''' holds.
    ''' </summary>
    Private Const pAgentGUID As String = "f75c9779fe594111b43e43f2cf8a9ce7"
    ''' <summary>
    ''' Every setup build, template list and permalink on this page is for the scheme with this
    ''' GUID, which InitPage loads into gScheme.
    ''' </summary>
    Private Const pSchemeGUID As String = "b45c9d00c8b7478083eb4c58fb73e6bf"

    ''' <summary>
    ''' Each request creates a new page instance, so this field starts as Nothing and InitPage calls
    ''' InitSession, which rebuilds the session from the fixed agent.
    ''' </summary>
    Protected vars As SessionVars
    Private pInitPage As Boolean
    Private pLicense As HelpersAutoprov.XLicense.Lic
    Private gScheme As AutoprovLibs.v2.Structures.DB.Scheme

    ''' <summary>
    ''' The loading text shown while software is generated; LoadLabels fills it and LoadJS embeds it
    ''' in the script, so LoadLabels has to run first.
    ''' </summary>
    Private pt_generateSoftware As String

#Region " Init Page "
    Private Sub temp_dev_setup_Init(sender As Object, e As EventArgs) Handles Me.Init
        If pInitPage = False Then
            pInitPage = True
            InitPage()
        End If
    End Sub

    ''' <summary>
    ''' The order matters. The session comes first because LoadLabels reads vars.Language and
    ''' LoadValues reads vars.sys_softwareFolderPath. The licence and scheme are needed by
    ''' LoadValues for the template filter and the permalinks. LoadLabels must run before LoadJS.
    ''' </summary>
    Private Sub InitPage()
        If vars Is Nothing Then InitSession()
        ' The licence supplies the brands, the branding, signing and ACS flags and the autoprov
        ' URL used by the rest of the page.
        pLicense = CType(Application("AppVarName_License"), HelpersAutoprov.XLicense.Lic)

        gScheme = AutoprovLibs.v2.Queries.Scheme.GetScheme(pSchemeGUID, False, False)

        HelpersObnorelPublic.Notification.DialogBox.InitDialogBox()
        HelpersObnorelPublic.Notification.LoadingBox.InitLoadingBox()

        LoadLabels()
        LoadObjects()
        LoadValues()

        LoadJS()
    End Sub

    ''' <summary>
    ''' Builds SessionVars with German as the language, the configured software folder path and the
    ''' fixed agent, then stores them in the session that other handlers read.
    ''' </summary>
    Private Sub InitSession()
        Dim pAgent As DataRow
        pAgent = Queries2.Agents.GetAgent(pAgentGUID)

        '### Get app vars
        Dim vSoftwareFolderPath As String = ""
        Dim vSoftwareTemplatesFolderPath As String = ""
        Dim vEditMaxImages As Integer
        Dim vEditMaxSize As Integer
        Dim vSOE_Features As Integer
        Dim vSysLanguage As Integer
        Dim vMassiveUploadHashRows As Integer
        Dim vSyncResponseTimeout As Integer
        ' GetAppConfiguration fills all the locals, but only the software folder path is carried
        ' into vars.
        HelpersAutoprov.Config.GetAppConfiguration(vSoftwareFolderPath, vSoftwareTemplatesFolderPath, vEditMaxImages, vEditMaxSize, vSOE_Features, vSysLanguage, vMassiveUploadHashRows, vSyncResponseTimeout)
        '###

        vars = New SessionVars
        vars.Language = HelpersObnorelPublic.Enums.Language.German
        vars.sys_softwareFolderPath = vSoftwareFolderPath

        vars.agent = New HelpersObnorelPublic.Structures.Agent(CStr(pAgent.Item("GUID")), HelpersObnorelPublic.Enums.AgentType.Owner, "", "", CStr(pAgent.Item("Firstname")), CStr(pAgent.Item("Lastname")), "", System.DateTime.MinValue)

        Session("SessionVariables") = vars
        Session.Timeout = Consts.ConfigManager.SESSION_TIMEOUT_MINUTES
    End Sub
#End Region

#Region " Load Inits "
    ''' <summary>
    ''' Registers a jQuery ready script. The build and EXE buttons show the loading box before their
    ''' postback. The MSI button first turns the selected "major.minor.patch/build" into one
    ''' integer, major*1000000 + minor*1000 + patch.
    ''' </summary>
    Private Sub LoadJS()
        Dim strScript As New System.Text.StringBuilder
        Dim crlf = System.Environment.NewLine
        strScript.Append(crlf & "$(function() {")
        ' Doubled braces are AppendFormat escapes and come out as single braces in the JavaScript.
        strScript.AppendFormat(crlf & "  $('#{0}').click(function(e){{ akLoadingShow('{1}'); }});", btn_buildIt.ClientID, pt_generateSoftware)
        strScript.AppendFormat(crlf & "  $('#{0}').click(function(e){{ akLoadingShow('{1}', 5); }});", btn_directSetupEXE.ClientID, pt_generateSoftware)
        strScript.AppendFormat(crlf & "  $('#{0}').click(function(e){{", btn_directSetupMSI.ClientID, pt_generateSoftware)
        strScript.AppendFormat(crlf & "      setupTemplate = $('#{0}').val();", dd_directSetupTemplates.ClientID)
        strScript.Append(crlf & "            splSetupTemplate = setupTemplate.split('/')[0].split('.');")
        strScript.Append(crlf & "            intVersion = 0;")
        ' For example, "8.4.12/301" gives 8*1000000 + 4*1000 + 12 = 8004012. That is below
        ' 8005000, so a dialog appears and preventDefault cancels the postback. "8.5.0/10" gives
        ' exactly 8005000 and passes.
        strScript.Append(crlf & "            if (splSetupTemplate.length>0) intVersion += parseInt(splSetupTemplate[0]) * 1000000;")
        strScript.Append(crlf & "            if (splSetupTemplate.length>1) intVersion += parseInt(splSetupTemplate[1]) * 1000;")
        strScript.Append(crlf & "            if (splSetupTemplate.length>2) intVersion += parseInt(splSetupTemplate[2]);")
        strScript.Append(crlf & "            if (intVersion<8005000) {")
        strScript.Append(crlf & "                akDialogShow('Cannot create MSI pack for versions below 8.5.0...!', false, 10);")
        strScript.Append(crlf & "                e.preventDefault();")
        strScript.Append(crlf & "            } else {")
        strScript.AppendFormat(crlf & "          akLoadingShow('{0}', 5);", pt_generateSoftware)
        strScript.Append(crlf & "            }")
        strScript.Append(crlf & "        });")
        strScript.Append(crlf & "});")
        HelpersObnorelPublic.Scripts.RegStartupScript(strScript.ToString, "")

    End Sub

    ''' <summary>
    ''' All labels come from the resource entry editor_builder_phone_params_brandSetup in the
    ''' session language; the build label and the permalinks caption are fixed English text.
    ''' </summary>
    Private Sub LoadLabels()
        Dim tmpString As String, resKey As String
        Dim rm As System.Resources.ResourceManager = HelpersObnorelPublic.Resources.GetResourceManager(vars.Language)

        resKey = "editor_builder_phone_params_brandSetup"
        Dim resPrefix As String = ""
        tmpString = HelpersObnorelPublic.Resources.GetString(rm, resKey, resPrefix, 1, False)
        HelpersObnorelPublic.Resources.GetControlString(rm, resKey, resPrefix, True, lbl_directSetup)
        pt_generateSoftware = HelpersObnorelPublic.Resources.GetString(rm, resKey, resPrefix, 31, False)
        lbl_builtIt.Text = "Build Setup"
        div_permalinksText.InnerHtml = "Permalinks:"
    End Sub

    Private Sub LoadObjects()
        ' The icon paths in Consts begin with "../../". They are shortened to "../" to fit this
        ' page's folder depth.
        btn_directSetupEXE.ImageUrl = Replace(Consts.URLs.Images.Icons.x32.exe, "../../", "../")
        btn_directSetupMSI.ImageUrl = Replace(Consts.URLs.Images.Icons.x32.msi, "../../", "../")

        btn_buildIt.ImageUrl = Replace(Consts.URLs.Images.Icons.x32.software, "../../", "../")

    End Sub

    ''' <summary>
    ''' The template list is filled only on the first load, so view state keeps the user's choice
    ''' across postbacks. The version info and permalinks are rebuilt on every call, including the
    ''' call at the end of GenerateSoftware.
    ''' </summary>
    Private Sub LoadValues()
        If Not IsPostBack Then
            Dim ver As String
            Dim templates As List(Of Structures.SetupTemplate)
            templates = Queries2.Schemes.GetSetupTemplates(pLicense.Brands)
            ' Only templates of the scheme's brand are listed. Each item's text and value are
            ' "Version/Build", which the MSI check in LoadJS splits on "/".
            For Each t As Structures.SetupTemplate In templates.FindAll(Function(x) x.BrandID = gScheme.brandId)
                ver = String.Format("{0}/{1}", t.Version, t.Build)
                dd_directSetupTemplates.Items.Add(New System.Web.UI.WebControls.ListItem(ver, ver))
            Next
        End If

        ' These texts are set on Helpers.BrandSetups before getBuildVersionNumber fills BuildInfo,
        ' which is read next, so they must stay ahead of that call.
        Helpers.BrandSetups.NoVersionInfoText = "No version data available!"
        Helpers.BrandSetups.VersionInfoFormat = "Last generated setup version: <b>{0}</b> - build: <b>{1}</b> from <b>{2}</b>"

        Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, gScheme.GUID, False)
        val_versionInfo.Text = Helpers.BrandSetups.BuildInfo

        BuildDownloadLink(div_permalink_exe, ".exe")
        BuildDownloadLink(div_permalink_msi, ".msi")

    End Sub

    ''' <summary>
    ''' Builds one permalink into parentObject: a link that opens in a new window, wrapping a div
    ''' with the file icon, the extension and the URL as text. Clearing the parent first lets
    ''' repeated LoadValues calls replace the link instead of adding another.
    ''' </summary>
    Private Sub BuildDownloadLink(parentObject As System.Web.UI.Control, fileExtension As String)
        Dim aController As New System.Web.UI.WebControls.HyperLink
        Dim staticController As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Dim staticController_logo As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Dim staticController_text As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Dim staticController_URL As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Dim pAutoprovURL As String = IIf(pLicense.autoprovURL > "", pLicense.autoprovURL, String.Format("http://{0}/NinjaAutoprov/", HelpersObnorelPublic.HTTP.GetLocalHostAddress))

        ' The service URL for GenerateSoftware carries the coded scheme for the given extension,
        ' so the .exe and .msi links differ only in that argument.
        Dim exeFileDownloadURI = HelpersAutoprov.Services.BuildServiceURL(pAutoprovURL, HelpersAutoprov.Services.Service.GenerateSoftware, "", "", Helpers.BrandSetups.getCodedScheme(gScheme.GUID, fileExtension))

        With aController
            .Controls.Add(staticController)
            .Target = "_blank"
            .NavigateUrl = exeFileDownloadURI
        End With

        With staticController
            .Controls.Add(staticController_logo)
            .Controls.Add(staticController_text)
            .Controls.Add(staticController_URL)
        End With

        ' The comparison ignores case, and any extension other than .exe gets the MSI icon.
        Dim exeLogo As String = IIf(fileExtension.ToLower = ".exe", Consts.URLs.Images.Icons.x32.exe, Consts.URLs.Images.Icons.x32.msi)
        exeLogo = Replace(exeLogo, "../../", "../")

        With staticController_logo
            .Controls.Add(New System.Web.UI.WebControls.Image() With {.ImageUrl = exeLogo})
        End With

        staticController_text.InnerHtml = fileExtension

        staticController_URL.InnerHtml = exeFileDownloadURI

        parentObject.Controls.Clear()
        parentObject.Controls.Add(aController)

    End Sub

#End Region

    Private Sub btn_directSetupEXE_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_directSetupEXE.Click
        ' The template is read straight from the posted form by the dropdown's UniqueID, so the
        ' value the user picked is used.
        GenerateSoftware(AutoprovLibs.v2.Setup.OutputSotwareType.Single_EXE, Request.Form(dd_directSetupTemplates.UniqueID))
    End Sub

    Private Sub btn_directSetupMSI_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_directSetupMSI.Click
        GenerateSoftware(AutoprovLibs.v2.Setup.OutputSotwareType.Single_MSI, Request.Form(dd_directSetupTemplates.UniqueID))
    End Sub

    Private Sub btn_buildIt_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_buildIt.Click
        ' Unknown with an empty template means a plain build; GenerateSoftware then uses the
        ' scheme's own setup template.
        GenerateSoftware(AutoprovLibs.v2.Setup.OutputSotwareType.Unknown, "")
    End Sub

    ''' <summary>
    ''' Gathers the scheme's parameters and naming, generates the APR, then either zips it or builds
    ''' the setup. The setup is sent as a download for an EXE or MSI request; a plain build ends
    ''' with a message. Every failure shows a dialog and exits early, skipping the refresh.
    ''' </summary>
    Private Sub GenerateSoftware(downloadType As AutoprovLibs.v2.Setup.OutputSotwareType, setupTemplate As String)
        ' The non-short-circuit And evaluates both sides; ACS counts only when the scheme has it
        ' active and the licence enables the module.
        Dim isACS As Boolean = gScheme.ACSActive And HelpersAutoprov.XLicense.ModuleIsenabled(pLicense, HelpersAutoprov.XLicense.Enums.Modules.ACS)
        Dim fetchUrlSequence As AutoprovConsts.fetchUrlSequence = gScheme.fetchUrlSequence
        ' A scheme is treated as branded only when it is a brand and the licence allows branding;
        ' GenerateAPR gets this combined flag.
        Dim crtSchemeBranded As Boolean = gScheme.isBrand And pLicense.enableBranding
        Dim crtBrandID As Integer = gScheme.brandId, crtCheckExeName As String = "", crtArchiveName As String = "", crtBrandFileName As String = ""

        If downloadType = AutoprovLibs.v2.Setup.OutputSotwareType.Unknown Then
            setupTemplate = gScheme.setupTemplate
        End If

        Dim allParams As String = Queries2.Params.getParams(gScheme.GUID, AutoprovConsts.ParamsTypes.ALL)
        If (crtSchemeBranded) Then
            crtCheckExeName = HelpersAutoprov.Params.GetParamValue(allParams, "\Brand\CheckExeName")
            ' The extension is stripped only when it is four characters including the dot. For
            ' "Phone.exe" the length is 9 and the last dot is at 5, so Right takes 4 characters,
            ' ".exe", and the name becomes "Phone". For "Phone.setup", ".setup" has 6 characters
            ' and the name is kept.
            If crtCheckExeName > "" AndAlso crtCheckExeName.IndexOf(".") > -1 Then
                Dim checkExe_extension As String = Microsoft.VisualBasic.Right(crtCheckExeName, crtCheckExeName.Length - crtCheckExeName.LastIndexOf("."))
                If checkExe_extension > "" AndAlso checkExe_extension.Length = 4 Then crtCheckExeName = Microsoft.VisualBasic.Left(crtCheckExeName, crtCheckExeName.LastIndexOf("."))
            End If
        Else
            ' For an unbranded scheme, BrandFileName serves both as the check exe name and, with
            ' ".exe" added, as the file name passed to GenerateAPR; branded schemes leave that
            ' file name empty.
            crtCheckExeName = HelpersAutoprov.Params.GetParamValue(allParams, "\CompilerValue\BrandFileName")
            If crtCheckExeName > "" Then crtBrandFileName = String.Format("{0}.exe", crtCheckExeName)
        End If


        crtArchiveName = HelpersAutoprov.Params.GetParamValue(allParams, "\CompilerValue\ArchiveName")
        Dim schemeWebAppParamSalt As String = HelpersAutoprov.Params.GetParamValue(allParams, "\WebApp\ParamSalt")
        ' These flags are true only when the parameter value is exactly "1".
        Dim skipSIPuserData As Boolean = "1" = HelpersAutoprov.Params.GetParamValue(allParams, "\CompilerValue\SkipSIPUserDatainFetchURL")
        Dim skipSIPuserPwd As Boolean = "1" = HelpersAutoprov.Params.GetParamValue(allParams, "\CompilerValue\SkipSIPUserPWDinFetchURL")
        Dim licenseValidation As Boolean = "1" = HelpersAutoprov.Params.GetParamValue(allParams, "\CompilerValue\LicenseValidation\Enabled")

        Dim strBrandName As String = "", strBrandURL_onDemand As String = ""
        Dim PHPTemplateLogicAlternativeSetup As String, hasAlternativeSetup As Boolean

        ' A second licence brand counts only when there is more than one brand and the second is
        ' enabled with a positive ID. Brands(0) is read below either way, so the licence needs at
        ' least one brand.
        If pLicense.Brands.Count > 1 AndAlso pLicense.Brands(1).Enabled AndAlso pLicense.Brands(1).BrandID > 0 Then hasAlternativeSetup = True
        ' The brand name comes from whichever licence brand matches the scheme's brand ID. With no
        ' match it stays empty, and the empty-name fallbacks below then give empty names.
        If crtBrandID = pLicense.Brands(0).BrandID Then
            strBrandName = pLicense.Brands(0).BrandName
            strBrandURL_onDemand = pLicense.Brands(0).TemplateURL
        ElseIf hasAlternativeSetup AndAlso crtBrandID = pLicense.Brands(1).BrandID Then
            strBrandName = pLicense.Brands(1).BrandName
            strBrandURL_onDemand = pLicense.Brands(1).TemplateURL
        End If

        ' An empty check exe name or archive name falls back to the brand name.
        If crtCheckExeName = "" Then crtCheckExeName = strBrandName
        If crtArchiveName = "" Then crtArchiveName = strBrandName

        Dim err As String = ""
        ' The enterprise ZIP path builds the APR with template version 0 and needs no template
        ' file.
        If downloadType = AutoprovLibs.v2.Setup.OutputSotwareType.EnterpriseZIP Then
            Dim aprBuffer As Byte() = GenerateAPR(err, 0, gScheme.GUID, crtSchemeBranded, crtBrandID, skipSIPuserData, skipSIPuserPwd, isACS, fetchUrlSequence, crtBrandFileName, schemeWebAppParamSalt, licenseValidation)
            If aprBuffer Is Nothing OrElse aprBuffer.Length = 0 Then
                err = IIf(err > "", err, "Empty APR buffer")
                HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(err, False, 0)
                Exit Sub
            Else
                If Not HelpersAutoprov.Software.GenerateNinjaEnterpriseZip(err, crtCheckExeName, aprBuffer) Then
                    HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(err, False, 10)
                End If
            End If
        Else
            '### COMMON SETUP CODE
            PHPTemplateLogicAlternativeSetup = HelpersAutoprov.Params.GetParamValue(allParams, "\CompilerValue\AlternativeSetup")
            ' Only branded schemes pass their own SetupTemplate parameter to the template lookup;
            ' unbranded schemes pass "".
            Dim schemeSetupTemplate As String = IIf(crtSchemeBranded, HelpersAutoprov.Params.GetParamValue(allParams, "\CompilerValue\SetupTemplate"), "")

            Dim softwareTemplate As AutoprovLibs.v2.Structures.SoftwareTemplateFileInfo = HelpersAutoprov.SoftwareNEW.GetVersionInfo(strBrandName, setupTemplate, PHPTemplateLogicAlternativeSetup, schemeSetupTemplate)
            ' A missing template file stops the build before any APR is generated.
            If Not System.IO.File.Exists(softwareTemplate.FilePath) Then
                err = String.Format("Software template: ""{0}"" could not be found!", softwareTemplate.FilePath)
                HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(err, False, 0)
                Exit Sub
            End If

            ' The template's version number is passed to the APR generation.
            Dim templateVersion As Integer = softwareTemplate.SoftwareVersionInt

            Dim aprBuffer As Byte() = GenerateAPR(err, templateVersion, gScheme.GUID, crtSchemeBranded, crtBrandID, skipSIPuserData, skipSIPuserPwd, isACS, fetchUrlSequence, crtBrandFileName, schemeWebAppParamSalt, licenseValidation)
            If aprBuffer Is Nothing OrElse aprBuffer.Length = 0 Then
                err = IIf(err > "", err, "Empty APR buffer")
                err = "Exception while trying to generate APR<br><br>" & err
                HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(err, False, 0)
                Exit Sub
            Else
                Dim buildMSI As Boolean = False, outputSoftwareFileName As String = "", enableSignSoftware As Boolean = pLicense.enableSignSoftware
                Dim softwareFolderPath As String = vars.sys_softwareFolderPath
                Dim outputSoftwareBuffer As Byte() = Nothing
                ' An empty err after this call counts as success. The code then sends
                ' outputSoftwareBuffer under outputSoftwareFileName and reads buildMSI for the
                ' message.
                AutoprovLibs.v2.Setup.BuildPhoneSfx(err, outputSoftwareBuffer, outputSoftwareFileName, buildMSI, aprBuffer, softwareFolderPath, softwareTemplate, gScheme.GUID, strBrandName, crtSchemeBranded, crtCheckExeName, crtArchiveName, allParams, downloadType, enableSignSoftware)
                If err = "" Then
                    ' This depends on the enum order: Single_EXE and Single_MSI rank above Unknown
                    ' and get the file as a download, while the plain build from btn_buildIt only
                    ' shows a message.
                    If downloadType > AutoprovLibs.v2.Setup.OutputSotwareType.Unknown Then
                        HelpersObnorelPublic.HTTP.ResponseBYTE(outputSoftwareBuffer, outputSoftwareFileName, HelpersObnorelPublic.HTTP.ResponseType.ResponseTypeDownload)
                    Else
                        Dim msg As New System.Text.StringBuilder
                        msg.Append("EXE software pack generated successfuly!")
                        msg.Append("<br>")
                        If buildMSI Then msg.Append("MSI software pack also created successfuly!")
                        HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(msg.ToString, True, 3)
                    End If
                Else
                    HelpersObnorelPublic.Notification.DialogBox.ShowDialogBox(err, False, 10)
                End If
            End If
        End If

        ' Rebuilds the version info and permalinks after the build. The template list is not
        ' refilled because this is a postback.
        LoadValues()

    End Sub

    ''' <summary>
    ''' Returns the APR bytes, with err set by the helper. Branded schemes build their parameter
    ''' list from the scheme's full parameters and variables; the rest pass the individual settings.
    ''' checkExeName receives the brand file name from GenerateSoftware.
    ''' </summary>
    Private Function GenerateAPR(ByRef err As String, templateVersion As Integer, schemeGUID As String, isBrand As Boolean, schemeBrandID As Integer, skipSIPUserData As Boolean,
                                skipSIPUserPWD As Boolean, acsActive As Boolean, fetchUrlSequence As AutoprovConsts.fetchUrlSequence, checkExeName As String, webAppParamSalt As String, licenseValidation As Boolean) As Byte()
        Dim crtBrandID As Integer = schemeBrandID
        Dim aprBuffer As Byte() = Nothing

        '### Generate apr :
        If pLicense.enableBranding And isBrand Then
            '### Generate apr :
            Dim schemeParamList As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.ALL)
            ' The second getParams call, without a parameter type, supplies the variables list
            ' that GetDbAprParams combines with the full parameter list.
            Dim varslist As String = Queries2.Params.getParams(schemeGUID)
            Dim schemeApr As List(Of HelpersAutoprov.PhoneParams.AprParam) = HelpersAutoprov.PhoneParams.GetDbAprParams(schemeParamList, varslist)
            aprBuffer = HelpersAutoprov.Software.GenerateAPR(err, templateVersion, False, schemeGUID, schemeApr, pLicense)
        Else
            aprBuffer = HelpersAutoprov.Software.GenerateAPR(err, templateVersion, False, schemeGUID, crtBrandID, pLicense, fetchUrlSequence, checkExeName, licenseValidation, webAppParamSalt, skipSIPUserData, skipSIPUserPWD, acsActive)
        End If

        Return aprBuffer
    End Function

End Class
