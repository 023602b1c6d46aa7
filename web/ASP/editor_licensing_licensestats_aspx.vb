' Builds the page's control tree for the license statistics screen. The constructor records the
' markup, master page and code-behind files the page depends on, once per application domain.
' FrameworkInitialize then places the page on the popup master page and attaches those
' dependencies. BuildControlTree registers BuildControlContent1 as the template for the master's
' "cph_01" placeholder, and that method adds the hidden date fields, slider, scheme picker and
' chart containers in render order. Each builder stores its control in the matching field
' inherited from editor_licensing_licenseStats, which is how the code-behind's handlers and client
' IDs reach those controls.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Telerik.Web.UI

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class editor_licensing_licensestats_aspx
        Inherits Global.editor_licensing_licenseStats

        ''' <summary>
        ''' Shared by all instances, so the dependency list is built only by the first page
        ''' constructed in the application domain.
        ''' </summary>
        Private Shared initialized As Boolean
        Private Shared fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/editor/licensing/licenseStats.aspx"
            ' Later instances skip this block and reuse the shared fileDependencies value.
            If Not initialized Then
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/licensing/licenseStats.aspx"
                dependencies(1) = "~/editor/builder/mp_popup.master"
                dependencies(2) = "~/editor/builder/mp_popup.master.vb"
                dependencies(3) = "~/editor/licensing/licenseStats.aspx.vb"
                fileDependencies = GetWrappedFileDependencies(dependencies)
                initialized = True
            End If
            ' ScriptTimeout is measured in seconds and is set again each time a page instance is
            ' constructed.
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                ' False means methods such as Page_Init are not bound by name, so the code-behind
                ' wires its handlers with Handles clauses.
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildLiteral(ByVal text As String, ByVal setTemplateControl As Boolean) As LiteralControl
            Dim literal As New LiteralControl(text)
            ' The whitespace literals inside div_schemes pass False and get no template control,
            ' while the top-level content literals pass True.
            If setTemplateControl Then
                literal.TemplateControl = Me
            End If
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControlHidDateStart() As HiddenField
            Dim ctrl As New HiddenField()
            ' Storing the control in the inherited field lets LoadJS_Slider set its value and read
            ' its client ID.
            hid_dateStart = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_dateStart"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControlHidDateEnd() As HiddenField
            Dim ctrl As New HiddenField()
            hid_dateEnd = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hid_dateEnd"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControlDivRangeSlider() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_rangeSlider = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "div_rangeSlider"
            ' The class is set through IAttributeAccessor, so it renders as a plain markup
            ' attribute.
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_rangeSlider")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControlCmbSchemes() As RadComboBox
            Dim ctrl As New RadComboBox()
            ' Assigning the WithEvents field attaches cmb_schemes_Init before the control joins
            ' the tree, so that handler runs when the control raises Init.
            cmb_schemes = ctrl
            ' Applies the page's stylesheet theme skin; unlike the other builders, this one sets
            ' no TemplateControl.
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "cmb_schemes"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControlDivSchemes() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_schemes = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "div_schemes"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "div_schemes clearfix")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "        ", False))
            parser.AddParsedSubObject(BuildControlCmbSchemes())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "    ", False))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildControlDivStats() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            div_stats = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "div_stats"
            ' The fixed height gives the chart drawn into this div its size.
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width:90%; height:800px; margin:0 auto;")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub BuildControlContent1(ByVal container As Control)
            ' Children render in the order they are added, and the client scripts find each one by
            ' its client ID.
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "    ", True))
            parser.AddParsedSubObject(BuildControlHidDateStart())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "    ", True))
            parser.AddParsedSubObject(BuildControlHidDateEnd())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "    ", True))
            parser.AddParsedSubObject(BuildControlDivRangeSlider())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "    ", True))
            parser.AddParsedSubObject(BuildControlDivSchemes())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf & "    ", True))
            parser.AddParsedSubObject(BuildControlDivStats())
            parser.AddParsedSubObject(BuildLiteral(vbCrLf, True))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub BuildControlTree(ByVal page As editor_licensing_licensestats_aspx)
            page.Title = ""
            page.MasterPageFile = "~/editor/builder/mp_popup.master"
            InitializeCulture()
            ' The content is passed as a template for the master's "cph_01" placeholder, so
            ' BuildControlContent1 runs when the master page instantiates it rather than at this
            ' point.
            AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildControlContent1)))
            Dim parser As IParserAccessor = page
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' Base initialization runs first, then the tree is built, then the file dependencies
            ' are attached.
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            AddWrappedFileDependencies(fileDependencies)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a fixed value that identifies this page type.
            Return -468815853
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
