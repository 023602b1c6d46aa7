' Builds the server-side control tree for the import/export editor page and attaches it to the
' master page "~/editor/builder/mp_editor.master" through the content placeholder "cph_01". The
' page has an export panel with four checkboxes and an export button, a file-upload import panel,
' two matching panels (primary and fallback) that each pair an import and an export button with
' status labels, and a Telerik progress area. FrameworkInitialize calls BuildControlTree, which
' registers BuildContent1 as a template; BuildContent1 then calls every Build* helper in markup
' order. Each helper stores its control in an inherited field so the base class can use it by
' reference.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP
''' <summary>
''' Subclasses the page's code-behind class, so the fields assigned below (lbl_Export, btn_Import,
''' div_primary and the rest) come from that base class and are filled in here before its event code
''' runs.
''' </summary>
Public Class editor_system_importexport_aspx
    Inherits Global.editor_system_importExport

    ''' <summary>
    ''' Shared across all instances in the application domain, so the dependency list is built once
    ''' by the first constructed instance and reused by later requests.
    ''' </summary>
    Private Shared initialized As Boolean
    ''' <summary>
    ''' Holds the wrapped form of the four dependency paths, as returned by
    ''' GetWrappedFileDependencies; FrameworkInitialize hands it to AddWrappedFileDependencies on
    ''' every request.
    ''' </summary>
    Private Shared fileDependencies As Object


    Public Sub New()
        ' The app-relative path identifies this page to the framework, for example when resolving
        ' the relative master page and theme paths.
        Me.AppRelativeVirtualPath = "~/editor/system/importExport.aspx"
        ' Only the first construction fills fileDependencies; once initialized is True, later
        ' constructors skip straight to the timeout setting.
        If Not initialized Then
            ' In Visual Basic an upper bound of 3 gives four slots, one for each of the markup
            ' file, the master, the master's code file and this page's code file.
            Dim deps(3) As String
            deps(0) = "~/editor/system/importExport.aspx"
            deps(1) = "~/editor/builder/mp_editor.master"
            deps(2) = "~/editor/builder/mp_editor.master.vb"
            deps(3) = "~/editor/system/importExport.aspx.vb"
            ' Once these files are registered as dependencies, a change to any of them invalidates
            ' the compiled page.
            fileDependencies = GetWrappedFileDependencies(deps)
            initialized = True
        End If
        ' ScriptTimeout is in seconds, so 30000000 allows about 347 days (30000000 / 86400); in
        ' effect, long imports and exports are not cut off by the request timeout.
        Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False means handlers such as Page_Load are not bound by name, so the base class
    ''' must attach its event handlers explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    Private Function BuildLiteral2() As LiteralControl
        ' Only line breaks; keeps the whitespace that sits before the progress manager in the
        ' rendered output.
        Dim ctl As New LiteralControl(vbCrLf & vbCrLf)
        ctl.TemplateControl = Me
        Return ctl
    End Function

    ''' <summary>
    ''' The progress manager is added first in the content, ahead of the RadProgressArea placed near
    ''' the end, which it drives during uploads.
    ''' </summary>
    Private Function BuildRPogressManager() As Global.Telerik.Web.UI.RadProgressManager
        Dim ctl As New Global.Telerik.Web.UI.RadProgressManager()
        ' Assigning the inherited field before returning is what lets the code-behind reach this
        ' instance; if the assignment were dropped, the field would stay Nothing.
        rPogressManager = ctl
        ctl.TemplateControl = Me
        ' Applies the page's stylesheet theme skin to the control. This happens before the ID is
        ' set, so skin values act as defaults that later property settings can override.
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "rPogressManager"
        Return ctl
    End Function

    Private Function BuildLiteral3() As LiteralControl
        ' Opens div_masterHolder, the first div_holder, a four-column table and a first cell
        ' spanning all four columns. These tags are closed by later literals, so the sequence in
        ' BuildContent1 must stay in order or the HTML nesting breaks.
        Dim ctl As New LiteralControl(vbCrLf & vbCrLf & "<div class=""div_masterHolder"">" & vbCrLf & vbCrLf & "    <div class=""div_holder"">" & vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td colspan=""4"">")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildLblExport() As Label
        Dim ctl As New Label()
        lbl_Export = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_Export"
        Return ctl
    End Function

    Private Function BuildLiteral4() As LiteralControl
        ' Closes the header row and opens the first cell of the row holding the four export
        ' checkboxes.
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    ''' <summary>
    ''' The first of four checkboxes, each in its own cell: Agents, Schemes, ParamsError and
    ''' Messages fill the four columns the colspan=4 header row spans.
    ''' </summary>
    Private Function BuildCBoxAgents() As CheckBox
        Dim ctl As New CheckBox()
        cBox_Agents = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "cBox_Agents"
        Return ctl
    End Function

    Private Function BuildLiteral5() As LiteralControl
        ' Closes one checkbox cell and opens the next. BuildLiteral6 and BuildLiteral7 repeat
        ' this, giving 4 cells for 4 checkboxes.
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td>")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildCBoxSchemes() As CheckBox
        Dim ctl As New CheckBox()
        cBox_Schemes = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "cBox_Schemes"
        Return ctl
    End Function

    Private Function BuildLiteral6() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td>")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildCBoxParamsError() As CheckBox
        Dim ctl As New CheckBox()
        cBox_ParamsError = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "cBox_ParamsError"
        Return ctl
    End Function

    Private Function BuildLiteral7() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td>")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildCBoxMessages() As CheckBox
        Dim ctl As New CheckBox()
        cBox_Messages = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "cBox_Messages"
        Return ctl
    End Function

    Private Function BuildLiteral8() As LiteralControl
        ' Ends the checkbox row and opens a full-width row for the export button.
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td colspan=""4"">")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    ''' <summary>
    ''' Image button the code-behind uses to start an export; its image and click wiring are not set
    ''' here.
    ''' </summary>
    Private Function BuildBtnExport() As ImageButton
        Dim ctl As New ImageButton()
        btn_Export = ctl
        ctl.TemplateControl = Me
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_Export"
        Return ctl
    End Function

    Private Function BuildLiteral9() As LiteralControl
        ' Closes the export table and the first div_holder, but leaves div_masterHolder open for
        ' the panels that follow.
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    </div>" & vbCrLf & "    ")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildLiteral10() As LiteralControl
        ' Opens the import table inside div_import: one column, with label, upload input and
        ' button each on their own row.
        Dim ctl As New LiteralControl(vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildLblImport() As Label
        Dim ctl As New Label()
        lbl_Import = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_Import"
        Return ctl
    End Function

    Private Function BuildLiteral11() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    ''' <summary>
    ''' The file input the user picks an import file with; as an HtmlInputFile it posts the file in
    ''' the form submission.
    ''' </summary>
    Private Function BuildUplImport() As HtmlInputFile
        Dim ctl As New HtmlInputFile()
        upl_Import = ctl
        ctl.ID = "upl_Import"
        ' Sets the type attribute to "file" explicitly, as the markup does, so it is rendered on
        ' the input element.
        DirectCast(ctl, IAttributeAccessor).SetAttribute("type", "file")
        Return ctl
    End Function

    Private Function BuildLiteral12() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildBtnImport() As ImageButton
        Dim ctl As New ImageButton()
        btn_Import = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_Import"
        Return ctl
    End Function

    Private Function BuildLiteral13() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    ")
        Return ctl
    End Function

    ''' <summary>
    ''' Wraps the import section in a server-side div so the code-behind can show or hide the whole
    ''' panel through div_import. Its children are added in markup order through IParserAccessor,
    ''' just as BuildContent1 adds its own.
    ''' </summary>
    Private Function BuildDivImport() As HtmlGenericControl
        Dim ctl As New HtmlGenericControl("div")
        div_import = ctl
        ctl.TemplateControl = Me
        DirectCast(ctl, IAttributeAccessor).SetAttribute("class", "div_holder")
        ctl.ID = "div_import"
        Dim parser As IParserAccessor = ctl
        parser.AddParsedSubObject(BuildLiteral10())
        parser.AddParsedSubObject(BuildLblImport())
        parser.AddParsedSubObject(BuildLiteral11())
        parser.AddParsedSubObject(BuildUplImport())
        parser.AddParsedSubObject(BuildLiteral12())
        parser.AddParsedSubObject(BuildBtnImport())
        parser.AddParsedSubObject(BuildLiteral13())
        Return ctl
    End Function

    Private Function BuildLiteral14() As LiteralControl
        Dim ctl As New LiteralControl(vbCrLf & "    ")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildLiteral15() As LiteralControl
        ' Two-column table: row one holds the info label and an empty cell, row two holds the
        ' import and export buttons, row three holds their result labels.
        Dim ctl As New LiteralControl(vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildInfoAutobackupPrimary() As Label
        Dim ctl As New Label()
        info_AutobackupPrimary = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "info_AutobackupPrimary"
        Return ctl
    End Function

    Private Function BuildLiteral16() As LiteralControl
        ' The empty second cell keeps the info row at two columns, matching the button and label
        ' rows below.
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td></td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildBtnImportFromPrimary() As ImageButton
        Dim ctl As New ImageButton()
        btn_ImportFromPrimary = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_ImportFromPrimary"
        Return ctl
    End Function

    Private Function BuildLiteral17() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildBtnExportToPrimary() As ImageButton
        Dim ctl As New ImageButton()
        btn_ExportToPrimary = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_ExportToPrimary"
        Return ctl
    End Function

    Private Function BuildLiteral18() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildLblImportFromPrimary() As Label
        Dim ctl As New Label()
        lbl_ImportFromPrimary = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_ImportFromPrimary"
        Return ctl
    End Function

    Private Function BuildLiteral19() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildLblExportToPrimary() As Label
        Dim ctl As New Label()
        lbl_ExportToPrimary = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_ExportToPrimary"
        Return ctl
    End Function

    Private Function BuildLiteral20() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    ")
        Return ctl
    End Function

    ''' <summary>
    ''' Same structure as BuildDivFallback, but every control is bound to the Primary fields.
    ''' Keeping the two builders parallel keeps both panels the same shape.
    ''' </summary>
    Private Function BuildDivPrimary() As HtmlGenericControl
        Dim ctl As New HtmlGenericControl("div")
        div_primary = ctl
        ctl.TemplateControl = Me
        DirectCast(ctl, IAttributeAccessor).SetAttribute("class", "div_holder")
        ctl.ID = "div_primary"
        Dim parser As IParserAccessor = ctl
        parser.AddParsedSubObject(BuildLiteral15())
        parser.AddParsedSubObject(BuildInfoAutobackupPrimary())
        parser.AddParsedSubObject(BuildLiteral16())
        ' The import button sits in column one and the export button in column two, so each lines
        ' up over its label in the row below (lbl_ImportFromPrimary and lbl_ExportToPrimary).
        parser.AddParsedSubObject(BuildBtnImportFromPrimary())
        parser.AddParsedSubObject(BuildLiteral17())
        parser.AddParsedSubObject(BuildBtnExportToPrimary())
        parser.AddParsedSubObject(BuildLiteral18())
        parser.AddParsedSubObject(BuildLblImportFromPrimary())
        parser.AddParsedSubObject(BuildLiteral19())
        parser.AddParsedSubObject(BuildLblExportToPrimary())
        parser.AddParsedSubObject(BuildLiteral20())
        Return ctl
    End Function

    Private Function BuildLiteral21() As LiteralControl
        Dim ctl As New LiteralControl(vbCrLf & "    ")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildLiteral22() As LiteralControl
        Dim ctl As New LiteralControl(vbCrLf & "        <table cellpadding=""2"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildInfoAutobackupFallback() As Label
        Dim ctl As New Label()
        info_AutobackupFallback = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "info_AutobackupFallback"
        Return ctl
    End Function

    Private Function BuildLiteral23() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td></td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildBtnImportFromFallback() As ImageButton
        Dim ctl As New ImageButton()
        btn_ImportFromFallback = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_ImportFromFallback"
        Return ctl
    End Function

    Private Function BuildLiteral24() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildBtnExportToFallback() As ImageButton
        Dim ctl As New ImageButton()
        btn_ExportToFallback = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "btn_ExportToFallback"
        Return ctl
    End Function

    Private Function BuildLiteral25() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "            <tr>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildLblImportFromFallback() As Label
        Dim ctl As New Label()
        lbl_ImportFromFallback = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_ImportFromFallback"
        Return ctl
    End Function

    Private Function BuildLiteral26() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "                <td>")
        Return ctl
    End Function

    Private Function BuildLblExportToFallback() As Label
        Dim ctl As New Label()
        lbl_ExportToFallback = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "lbl_ExportToFallback"
        Return ctl
    End Function

    Private Function BuildLiteral27() As LiteralControl
        Dim ctl As New LiteralControl("</td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "    ")
        Return ctl
    End Function

    ''' <summary>
    ''' Fallback panel, built in the same order as div_primary but bound to the Fallback fields.
    ''' </summary>
    Private Function BuildDivFallback() As HtmlGenericControl
        Dim ctl As New HtmlGenericControl("div")
        div_fallback = ctl
        ctl.TemplateControl = Me
        DirectCast(ctl, IAttributeAccessor).SetAttribute("class", "div_holder")
        ctl.ID = "div_fallback"
        Dim parser As IParserAccessor = ctl
        parser.AddParsedSubObject(BuildLiteral22())
        parser.AddParsedSubObject(BuildInfoAutobackupFallback())
        parser.AddParsedSubObject(BuildLiteral23())
        parser.AddParsedSubObject(BuildBtnImportFromFallback())
        parser.AddParsedSubObject(BuildLiteral24())
        parser.AddParsedSubObject(BuildBtnExportToFallback())
        parser.AddParsedSubObject(BuildLiteral25())
        parser.AddParsedSubObject(BuildLblImportFromFallback())
        parser.AddParsedSubObject(BuildLiteral26())
        parser.AddParsedSubObject(BuildLblExportToFallback())
        parser.AddParsedSubObject(BuildLiteral27())
        Return ctl
    End Function

    Private Function BuildLiteral28() As LiteralControl
        ' Whitespace between the fallback panel and the progress area; it carries no markup.
        Dim ctl As New LiteralControl(vbCrLf & "    " & vbCrLf & "    ")
        ctl.TemplateControl = Me
        Return ctl
    End Function

    Private Function BuildLiteral29() As LiteralControl
        Dim ctl As New LiteralControl(vbCrLf & "        ")
        Return ctl
    End Function

    ''' <summary>
    ''' Progress display for long operations; the RadProgressManager added at the start of the
    ''' content feeds it.
    ''' </summary>
    Private Function BuildRPogressArea() As Global.Telerik.Web.UI.RadProgressArea
        Dim ctl As New Global.Telerik.Web.UI.RadProgressArea()
        rPogressArea = ctl
        ctl.ApplyStyleSheetSkin(Me)
        ctl.ID = "rPogressArea"
        Return ctl
    End Function

    Private Function BuildLiteral30() As LiteralControl
        Dim ctl As New LiteralControl(vbCrLf & "    ")
        Return ctl
    End Function

    ''' <summary>
    ''' Has no class attribute, unlike the three div_holder panels, so it takes no div_holder
    ''' styling. Being a server control, it lets the code-behind toggle the progress area as a unit.
    ''' </summary>
    Private Function BuildDivProgressArea() As HtmlGenericControl
        Dim ctl As New HtmlGenericControl("div")
        div_progressArea = ctl
        ctl.TemplateControl = Me
        ctl.ID = "div_progressArea"
        Dim parser As IParserAccessor = ctl
        parser.AddParsedSubObject(BuildLiteral29())
        parser.AddParsedSubObject(BuildRPogressArea())
        parser.AddParsedSubObject(BuildLiteral30())
        Return ctl
    End Function

    Private Function BuildLiteral31() As LiteralControl
        ' Closes div_masterHolder, which BuildLiteral3 opened. This must stay the last child added
        ' by BuildContent1.
        Dim ctl As New LiteralControl(vbCrLf & vbCrLf & "</div>" & vbCrLf & vbCrLf)
        ctl.TemplateControl = Me
        Return ctl
    End Function

    ''' <summary>
    ''' Fills the cph_01 content container when the master page instantiates the template. Render
    ''' order follows the order of the AddParsedSubObject calls, so literals that open tags must
    ''' come before the controls they enclose and before the literals that close them.
    ''' </summary>
    Private Sub BuildContent1(ByVal container As Control)
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(BuildLiteral2())
        parser.AddParsedSubObject(BuildRPogressManager())
        parser.AddParsedSubObject(BuildLiteral3())
        parser.AddParsedSubObject(BuildLblExport())
        parser.AddParsedSubObject(BuildLiteral4())
        parser.AddParsedSubObject(BuildCBoxAgents())
        parser.AddParsedSubObject(BuildLiteral5())
        parser.AddParsedSubObject(BuildCBoxSchemes())
        parser.AddParsedSubObject(BuildLiteral6())
        parser.AddParsedSubObject(BuildCBoxParamsError())
        parser.AddParsedSubObject(BuildLiteral7())
        parser.AddParsedSubObject(BuildCBoxMessages())
        parser.AddParsedSubObject(BuildLiteral8())
        parser.AddParsedSubObject(BuildBtnExport())
        parser.AddParsedSubObject(BuildLiteral9())
        ' The three panels are nested controls whose children are built inside their own helpers;
        ' here each panel is added as a single child.
        parser.AddParsedSubObject(BuildDivImport())
        parser.AddParsedSubObject(BuildLiteral14())
        parser.AddParsedSubObject(BuildDivPrimary())
        parser.AddParsedSubObject(BuildLiteral21())
        parser.AddParsedSubObject(BuildDivFallback())
        parser.AddParsedSubObject(BuildLiteral28())
        parser.AddParsedSubObject(BuildDivProgressArea())
        parser.AddParsedSubObject(BuildLiteral31())
    End Sub

    ''' <summary>
    ''' Runs during FrameworkInitialize, before the master page is applied, which is why setting
    ''' MasterPageFile here takes effect.
    ''' </summary>
    Private Sub BuildControlTree(ByVal page As editor_system_importexport_aspx)
        page.MasterPageFile = "~/editor/builder/mp_editor.master"
        ' Sets the request culture before any template content is built.
        InitializeCulture()
        ' Registers BuildContent1 by delegate rather than calling it. The content is created later
        ' for the master's cph_01 placeholder, so the Build* helpers and their field assignments
        ' run only then.
        AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildContent1)))
        Dim parser As IParserAccessor = page
        ' Whitespace outside the content block, added to the page itself.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
    End Sub

    ''' <summary>
    ''' The base initialization must run first; only then is the control tree built and the shared
    ''' dependency list attached to this request's page.
    ''' </summary>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
        ' Uses fileDependencies, which the constructor has filled before FrameworkInitialize runs.
        AddWrappedFileDependencies(fileDependencies)
    End Sub

    ''' <summary>
    ''' Returns a fixed constant instead of computing a value, so every instance of this page type
    ''' reports the same code.
    ''' </summary>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 1260233675
    End Function

    ''' <summary>
    ''' Only passes the request to the base page; the whole page lifecycle, including
    ''' FrameworkInitialize, runs inside that call.
    ''' </summary>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
