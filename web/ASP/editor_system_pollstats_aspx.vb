' Builds the control tree for a poll statistics page. It points the page at the editor master page
' and fills that master's "cph_01" placeholder with a chart, several labels, a period radio list,
' a grid, an export image button and a timer, set between literal HTML that lays them out in
' tables. The constructor records the page's file dependencies once, in shared state.
' FrameworkInitialize then builds the tree and attaches those dependencies. Each control builder
' stores its control in an inherited field so the base page's code can reach it, and reports it to
' an optional tracing helper that is found by reflection and skipped when absent.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Extends the base page class, so every control field assigned below is declared there; this
    ''' class only constructs and wires up the tree.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope>
    Public Class editor_system_pollstats_aspx
        Inherits Global.editor_system_pollStats

        ''' <summary>
        ''' Shared across all instances: the first constructed page sets it, so the dependency list
        ''' is built once per application domain.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Wrapped form of the four dependency paths, reused by every instance in
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object
        ''' <summary>
        ''' Resolved once when the type initializes; stays Nothing when the tracing assembly or
        ''' method cannot be found, which turns every trace call into a no-op.
        ''' </summary>
        Private Shared __PageInspector_SetTraceDataMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")

        <DebuggerNonUserCode>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/editor/system/pollStats.aspx"
            If Not __initialized Then
                ' An upper bound of 3 gives four slots: the page markup, the master markup and
                ' code, and the page code.
                Dim dependencies(3) As String
                dependencies(0) = "~/editor/system/pollStats.aspx"
                dependencies(1) = "~/editor/builder/mp_editor.master"
                dependencies(2) = "~/editor/builder/mp_editor.master.vb"
                dependencies(3) = "~/editor/system/pollStats.aspx.vb"
                ' Wrapping these paths lets the runtime watch the listed files for changes.
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs on every construction, not only the first; ScriptTimeout is measured in
            ' seconds.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means handlers such as Page_Load are not bound by name, so the base
        ''' class must wire its page events explicitly.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode>
        Private Function __BuildControl__control2() As LiteralControl
            ' Opens the outer two-column layout table and its first cell. The chart added next
            ' sits in that cell and __control3 closes it, so these fragments form valid HTML only
            ' in the order __BuildControlContent1 adds them.
            Dim literal As New LiteralControl(vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td>")
            literal.TemplateControl = Me
            ' Literal builders pass True as the last trace argument, while control builders pass
            ' False.
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 343, 84, True})
            Return literal
        End Function

        Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As System.Reflection.MethodInfo
            ' Looks the helper type up by assembly-qualified name with throwOnError and ignoreCase
            ' both False, so a missing assembly yields Nothing instead of an exception.
            Dim helperType As Type = Type.GetType("Microsoft.VisualStudio.Web.PageInspector.Runtime.WebForms.TraceHelpers, Microsoft.VisualStudio.Web.PageInspector.Tracing, Version=14.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperType IsNot Nothing Then
                ' GetMethod also returns Nothing if the type has no public method of that name,
                ' which leaves tracing disabled.
                Return helperType.GetMethod(helperName)
            End If
            Return Nothing
        End Function

        Private Sub __PageInspector_SetTraceData(ByVal parameters As Object())
            If __PageInspector_SetTraceDataMethod IsNot Nothing Then
                ' Invoked as a shared method with a Nothing target; the parameters array is passed
                ' through unchanged.
                __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        <DebuggerNonUserCode>
        Private Function __BuildControlrChr_PollCount() As Telerik.Web.UI.RadChart
            Dim chart As New Telerik.Web.UI.RadChart()
            ' Assigned to the inherited field before the skin and ID are set, so the base page
            ' sees the same instance that is added to the tree.
            Me.rChr_PollCount = chart
            chart.TemplateControl = Me
            ' Applies any theme skin that matches this control type, using the page as the source
            ' of the theme.
            chart.ApplyStyleSheetSkin(Me)
            chart.ID = "rChr_PollCount"
            Me.__PageInspector_SetTraceData(New Object() {chart, Nothing, 427, 55, False})
            Return chart
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControl__control3() As LiteralControl
            ' Closes the chart cell and opens the right-hand, top-aligned cell with a nested table
            ' whose first row holds the two labels built next.
            Dim literal As New LiteralControl("</td>" & vbCrLf & "        <td style=""text-align:right; vertical-align:top;"">" & vbCrLf & "            <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left;"">")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 482, 191, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControllbl_maxLicenses() As Label
            Dim lbl As New Label()
            Me.lbl_maxLicenses = lbl
            lbl.TemplateControl = Me
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "lbl_maxLicenses"
            Me.__PageInspector_SetTraceData(New Object() {lbl, Nothing, 673, 49, False})
            Return lbl
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControlval_maxLicenses() As Label
            Dim lbl As New Label()
            Me.val_maxLicenses = lbl
            lbl.TemplateControl = Me
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "val_maxLicenses"
            Me.__PageInspector_SetTraceData(New Object() {lbl, Nothing, 722, 49, False})
            Return lbl
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControl__control4() As LiteralControl
            ' Starts a second nested row, bold and enlarged with top padding, which will contain
            ' lbl_period.
            Dim literal As New LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left; font-weight:bold; font-size:150%; padding-top:16px;"">")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 771, 153, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControllbl_period() As Label
            Dim lbl As New Label()
            Me.lbl_period = lbl
            lbl.TemplateControl = Me
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "lbl_period"
            Me.__PageInspector_SetTraceData(New Object() {lbl, Nothing, 924, 44, False})
            Return lbl
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControl__control5() As LiteralControl
            ' Starts the third nested row, which holds the radio list.
            Dim literal As New LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left"">")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 968, 100, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControlrad_period() As RadioButtonList
            Dim list As New RadioButtonList()
            Me.rad_period = list
            list.TemplateControl = Me
            list.ApplyStyleSheetSkin(Me)
            list.ID = "rad_period"
            Me.__PageInspector_SetTraceData(New Object() {list, Nothing, 1068, 54, False})
            Return list
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControl__control6() As LiteralControl
            ' Closes the nested table, the right cell and the whole first layout table, then opens
            ' a centered second table whose first cell receives the grid.
            Dim literal As New LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & "<table cellpadding=""10"" cellspacing=""0"" align=""center"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""vertical-align:top"">")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1122, 194, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControlrGrid() As Telerik.Web.UI.RadGrid
            Dim grid As New Telerik.Web.UI.RadGrid()
            Me.rGrid = grid
            grid.TemplateControl = Me
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "rGrid"
            Me.__PageInspector_SetTraceData(New Object() {grid, Nothing, 1316, 45, False})
            Return grid
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControl__control7() As LiteralControl
            ' Moves to the second cell of that row, where the export button goes.
            Dim literal As New LiteralControl("</td>" & vbCrLf & "        <td style=""vertical-align:top"">")
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1361, 46, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControlbtn_export() As ImageButton
            Dim button As New ImageButton()
            Me.btn_export = button
            button.TemplateControl = Me
            button.ApplyStyleSheetSkin(Me)
            button.ID = "btn_export"
            Me.__PageInspector_SetTraceData(New Object() {button, Nothing, 1407, 50, False})
            Return button
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControl__control8() As LiteralControl
            ' Closes the second layout table, so the timer that follows sits outside both tables.
            Dim literal As New LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf)
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1457, 28, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControltimer01() As System.Web.UI.Timer
            ' Unlike the other controls, the timer gets no theme skin, only its ID.
            Dim refreshTimer As New System.Web.UI.Timer()
            Me.timer01 = refreshTimer
            refreshTimer.TemplateControl = Me
            refreshTimer.ID = "timer01"
            Me.__PageInspector_SetTraceData(New Object() {refreshTimer, Nothing, 1485, 41, False})
            Return refreshTimer
        End Function

        <DebuggerNonUserCode>
        Private Function __BuildControl__control9() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf)
            literal.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1526, 2, True})
            Return literal
        End Function

        <DebuggerNonUserCode>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            Dim literal2 As LiteralControl = Me.__BuildControl__control2()
            ' Each child is added through IParserAccessor, the same route markup parsing uses, so
            ' it joins the Controls collection of __ctrl.
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(literal2)
            Dim chart As Telerik.Web.UI.RadChart = Me.__BuildControlrChr_PollCount()
            parser.AddParsedSubObject(chart)
            Dim literal3 As LiteralControl = Me.__BuildControl__control3()
            parser.AddParsedSubObject(literal3)
            Dim maxLicensesLabel As Label = Me.__BuildControllbl_maxLicenses()
            parser.AddParsedSubObject(maxLicensesLabel)
            Dim maxLicensesValue As Label = Me.__BuildControlval_maxLicenses()
            parser.AddParsedSubObject(maxLicensesValue)
            Dim literal4 As LiteralControl = Me.__BuildControl__control4()
            parser.AddParsedSubObject(literal4)
            Dim periodLabel As Label = Me.__BuildControllbl_period()
            parser.AddParsedSubObject(periodLabel)
            Dim literal5 As LiteralControl = Me.__BuildControl__control5()
            parser.AddParsedSubObject(literal5)
            Dim periodList As RadioButtonList = Me.__BuildControlrad_period()
            parser.AddParsedSubObject(periodList)
            Dim literal6 As LiteralControl = Me.__BuildControl__control6()
            parser.AddParsedSubObject(literal6)
            Dim grid As Telerik.Web.UI.RadGrid = Me.__BuildControlrGrid()
            parser.AddParsedSubObject(grid)
            Dim literal7 As LiteralControl = Me.__BuildControl__control7()
            parser.AddParsedSubObject(literal7)
            Dim exportButton As ImageButton = Me.__BuildControlbtn_export()
            parser.AddParsedSubObject(exportButton)
            Dim literal8 As LiteralControl = Me.__BuildControl__control8()
            parser.AddParsedSubObject(literal8)
            Dim refreshTimer As System.Web.UI.Timer = Me.__BuildControltimer01()
            parser.AddParsedSubObject(refreshTimer)
            Dim literal9 As LiteralControl = Me.__BuildControl__control9()
            parser.AddParsedSubObject(literal9)
        End Sub

        <DebuggerNonUserCode>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_system_pollstats_aspx)
            ' The title is set on the instance passed in, which FrameworkInitialize always
            ' supplies as Me.
            __ctrl.Title = ""
            __ctrl.MasterPageFile = "~/editor/builder/mp_editor.master"
            ' Runs before the content template is registered, so culture settings are in place
            ' before any template control is built.
            Me.InitializeCulture()
            ' Registers the builder instead of calling it; the controls are created only when the
            ' master page's placeholder instantiates the template.
            Me.AddContentTemplate("cph_01", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As IParserAccessor = __ctrl
            ' Only this blank literal is added directly to the page, because a page with a master
            ' page takes its visible content through content templates.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <DebuggerNonUserCode>
        Protected Overrides Sub FrameworkInitialize()
            ' Base initialization runs first, then the tree is built, then the dependencies are
            ' attached; the constructor has already run, so __fileDependencies is set by this
            ' point.
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns the same constant for every instance of the type.
            Return 328755243
        End Function

        <DebuggerNonUserCode>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Delegates straight to the base page pipeline, which calls FrameworkInitialize and
            ' drives the control lifecycle.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
