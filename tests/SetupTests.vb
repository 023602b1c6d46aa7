Imports System.IO
Imports System.IO.Compression

''' <summary>Job 8: the essential setup page (temp_dev/setup.aspx) behind the licence, and temp_dev/xxxxxxx.aspx.</summary>
Public Class SetupTests
    Implements IDisposable

    ''' <summary>
    ''' The page under test; Post sends every form to this same address, and each test opens it with
    ''' a GET first.
    ''' </summary>
    Private Const Url As String = "temp_dev/setup.aspx"
    ''' <summary>
    ''' One scheme key shared by the scheme row, its two params, the SchemeGUID line of the .apr and
    ''' the Setups folder that the build test checks.
    ''' </summary>
    Private Const SchemeGUID As String = "b45c9d00c8b7478083eb4c58fb73e6bf"
    Private ReadOnly pHost As SiteHost = SiteHost.Current
    Private ReadOnly pBrowser As New Browser
    ''' <summary>
    ''' Folder for brand 1's template files, named version_build.exe; its last part matches the
    ''' brand name that the licence below gives brand 1.
    ''' </summary>
    Private ReadOnly pTemplates As String = Path.Combine(SiteHost.SiteFolder, "App_Data", "software", "templates", "Ninja")

    ''' <summary>The agent and scheme that the page names, templates of two brands, a template file, a licence with the brand.</summary>
    Public Sub New()
        ' A request runs first so that the site is started before its data is reset.
        pHost.Request("GET", "editor/builder/login.aspx", "", Nothing, New Dictionary(Of String, String))
        ' Each row is deleted before it is inserted, because xUnit builds a fresh instance for
        ' every test and a second insert would otherwise meet an existing key.
        pHost.Sql("DELETE FROM agents WHERE GUID = 'f75c9779fe594111b43e43f2cf8a9ce7'")
        pHost.Sql("INSERT INTO agents (GUID, Username, Firstname, Lastname) VALUES ('f75c9779fe594111b43e43f2cf8a9ce7', 'dev', 'Dev', 'Agent')")
        pHost.Sql("DELETE FROM schemes WHERE GUID = @p0", SchemeGUID)
        ' SetupTemplate 8.5.0/123 matches one setuptemplates row below and the one template file
        ' written below.
        pHost.Sql("INSERT INTO schemes (GUID, Description, brandId, SetupTemplate) VALUES (@p0, 'Setup scheme', 1, '8.5.0/123')", SchemeGUID)
        pHost.Sql("DELETE FROM params WHERE SchemeGUID = @p0", SchemeGUID)
        ' These params supply the names the download test expects: MyPhone becomes MyPhone.exe and
        ' myarchive becomes myarchive.apr.
        pHost.Sql("INSERT INTO params (GUID, SchemeGUID, ParamPath, ParamValue) VALUES ('s1', @p0, @p1, 'MyPhone'), ('s2', @p0, @p2, 'myarchive')",
                  SchemeGUID, "\CompilerValue\BrandFileName", "\CompilerValue\ArchiveName")
        ' Clearing the whole table leaves exactly three templates: two of brand 1, which the page
        ' must list, and 9.0.0 of brand 2, which it must not.
        pHost.Sql("DELETE FROM setuptemplates")
        pHost.Sql("INSERT INTO setuptemplates (BrandID, Version, Build) VALUES (1, '8.5.0', '123'), (1, '8.4.0', '7'), (2, '9.0.0', '1')")
        Directory.CreateDirectory(pTemplates)
        ' Only 8.5.0/123 gets a file, so choosing 8.4.0/7 produces the not-found message.
        File.WriteAllText(Path.Combine(pTemplates, "8.5.0_123.exe"), "TEMPLATE")
        ' FetchURL in the .apr starts with this provisioning address, and brand 1 is enabled under
        ' the name Ninja.
        Dim lic As New HelpersAutoprov.XLicense.Lic With {.autoprovURL = "http://provisioning.invalid/"}
        lic.Brands.Add(New HelpersAutoprov.XLicense.LicBrand With {.BrandID = 1, .BrandName = "Ninja", .Enabled = True})
        pHost.SetApplication("AppVarName_License", lic)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The licence sits in the site's application state, which outlives this instance, so it is
        ' cleared before other tests run.
        pHost.SetApplication("AppVarName_License", Nothing)
    End Sub

    Private Function Post(button As String, template As String) As SiteHost.Answer
        ' An image button's click arrives as name.x and name.y coordinates, so both are sent; the
        ' dropdown value is the chosen version/build.
        Return pBrowser.Post(Url, New Dictionary(Of String, String) From {{"dd_directSetupTemplates", template}, {button & ".x", "1"}, {button & ".y", "1"}})
    End Function

    <Fact>
    Public Sub PageListsTheTemplatesOfTheSchemesBrand()
        Dim page As String = pBrowser.Get(Url).Text
        Assert.Contains(">8.5.0/123<", page)
        Assert.Contains(">8.4.0/7<", page)
        Assert.DoesNotContain("9.0.0", page)
        Assert.Contains("service.ashx?service=GenerateSoftware", page)
        ' Without the licence's URL the links take the installation's own address.
        pHost.SetApplication("AppVarName_License", New HelpersAutoprov.XLicense.Lic)
        Assert.Matches("href=""http://[^/""]+/NinjaAutoprov/service\.ashx\?service=GenerateSoftware", pBrowser.Get(Url).Text)
    End Sub

    <Fact>
    Public Sub ExeDownloadHoldsTheTemplateAndTheSchemesApr()
        pBrowser.Get(Url)
        Dim download As SiteHost.Answer = Post("btn_directSetupEXE", "8.5.0/123")
        Assert.Contains("filename=""MyPhone.exe""", download.Headers("Content-Disposition"))
        ' The EXE answer is a zip holding the template under its own file name plus the generated
        ' .apr.
        Using zip As New ZipArchive(New MemoryStream(download.Body))
            Assert.Equal("TEMPLATE", New StreamReader(zip.GetEntry("8.5.0_123.exe").Open).ReadToEnd)
            Dim apr As String = New StreamReader(zip.GetEntry("myarchive.apr").Open).ReadToEnd
            Assert.Contains("SchemeGUID=" & SchemeGUID, apr)
            Assert.Contains("FetchURL=http://provisioning.invalid/xwcg.aspx?wu=%%winuser%%", apr)
            Assert.Contains("CheckExeName=MyPhone.exe", apr)
        End Using
    End Sub

    <Fact>
    Public Sub MissingTemplateGivesItsMessageAndBuildStoresTheSetups()
        pBrowser.Get(Url)
        ' The chosen 8.4.0/7 is looked up as 8.4.0_7.exe, and the message quotes that name.
        Assert.Contains("8.4.0_7.exe\"" could not be found!", Post("btn_directSetupEXE", "8.4.0/7").Text)
        ' The build posts an empty template choice, and the asserts show it builds 8.5.0/123, the
        ' scheme's own SetupTemplate, into Setups under the scheme key.
        Dim page As String = Post("btn_buildIt", "").Text
        Assert.Contains("EXE software pack generated successfuly!", page)
        Assert.Contains("Last generated setup version: <b>8.5.0</b> - build: <b>123</b>", page)
        Assert.True(File.Exists(Path.Combine(SiteHost.SiteFolder, "App_Data", "software", "Setups", SchemeGUID, "8.5.0_123.msi")))
    End Sub

    <Fact>
    Public Sub PageWithoutLicensedBrandFails()
        ' With no licence there is no licensed brand, and the same post that works above ends in
        ' status 500.
        pHost.SetApplication("AppVarName_License", Nothing)
        pBrowser.Get(Url)
        Assert.Equal(500, Post("btn_directSetupEXE", "8.5.0/123").Status)
    End Sub

    <Fact>
    Public Sub DragAndDropPageOpens()
        Dim page As SiteHost.Answer = pBrowser.Get("temp_dev/xxxxxxx.aspx")
        Assert.Equal(200, page.Status)
        Assert.Contains("<table id=""table-2"" class=""tableDND""", page.Text)
    End Sub

End Class
