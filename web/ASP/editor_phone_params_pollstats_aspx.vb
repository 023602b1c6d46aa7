Option Strict On
Option Explicit On

Namespace ASP
    <Global.System.Runtime.CompilerServices.CompilerGlobalScopeAttribute()>
    Public Class editor_phone_params_pollstats_aspx
        Inherits Global.editor_phone_params_pollStats

        ''' <summary>
        ''' Set by the first instance in an application domain; later instances reuse the shared
        ''' dependency list built alongside it.
        ''' </summary>
        Private Shared __initialized As Boolean

        ''' <summary>
        ''' The wrapped list of the four files; FrameworkInitialize attaches it to every instance,
        ''' so a change to any of them makes ASP.NET rebuild the page.
        ''' </summary>
        Private Shared __fileDependencies As Object

        ''' <summary>
        ''' Resolved once when the type is first used; stays Nothing when the inspector's tracing
        ''' type cannot be loaded, which turns every trace call below into nothing.
        ''' </summary>
        Private Shared __PageInspector_SetTraceDataMethod As Global.System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")

        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            ' Relative paths, including the master page's, resolve against this address.
            Me.AppRelativeVirtualPath = "~/editor/phone_params/pollStats.aspx"
            If (editor_phone_params_pollstats_aspx.__initialized = False) Then
                Dim dependencies() As String
                ' New String(3) {} makes four slots, indexes 0 to 3, one for each file below.
                dependencies = New String(3) {}
                dependencies(0) = "~/editor/phone_params/pollStats.aspx"
                dependencies(1) = "~/editor/builder/mp_popup.master"
                dependencies(2) = "~/editor/builder/mp_popup.master.vb"
                dependencies(3) = "~/editor/phone_params/pollStats.aspx.vb"
                editor_phone_params_pollstats_aspx.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                editor_phone_params_pollstats_aspx.__initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30000000 is about 347 days; ASP.NET applies it only
            ' when debug compilation is off.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                ' False turns off binding of Page_Load and similar methods by their names; only
                ' Handles clauses in the base class wire them.
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Whitespace that opens the content area; literals hold the page's markup between the
            ' server controls.
            __ctrl = New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf)
            __ctrl.TemplateControl = Me
            ' Every built control is reported with four values; a literal's fourth value equals
            ' its text length, 4 here for two CRLFs, and the third grows by that length from
            ' control to control, 348 then 352.
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 348, 4, True})
            Return __ctrl
        End Function

        Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As Global.System.Reflection.MethodInfo
            ' throwOnError False makes GetType return Nothing instead of throwing when the type or
            ' its assembly is absent, so a site without the inspector runs unchanged.
            Dim helperClass As Global.System.Type = Global.System.Type.GetType("Microsoft.VisualStudio.Web.PageInspector.Runtime.WebForms.TraceHelpers, Microsoft.VisualStudio.Web.PageInspector.Tracing, Version=14.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperClass IsNot Nothing Then
                ' The helper is found by name; Nothing comes back if it has no such public method.
                Return helperClass.GetMethod(helperName)
            Else
                Return Nothing
            End If
        End Function

        Private Sub __PageInspector_SetTraceData(ByVal parameters() As Object)
            If __PageInspector_SetTraceDataMethod IsNot Nothing Then
                ' A Nothing target calls the helper as a Shared method, with the whole array as
                ' its arguments.
                __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_SchemeGUID() As Global.System.Web.UI.WebControls.HiddenField
            Dim __ctrl As Global.System.Web.UI.WebControls.HiddenField
            __ctrl = New Global.System.Web.UI.WebControls.HiddenField()
            ' Assigning the base class's field is how the code-behind reaches this control;
            ' without it the field stays Nothing.
            Me.hid_SchemeGUID = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "hid_SchemeGUID"
            ' 352 is 348 plus the 4 characters of the literal before it; True marks each literal
            ' and False each server control.
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 352, 54, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            __ctrl = New Global.System.Web.UI.LiteralControl(vbCrLf)
            __ctrl.TemplateControl = Me
            ' 406 is 352 plus 54, where the hidden field before it ends.
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 406, 2, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhid_ScreenWidth() As Global.System.Web.UI.WebControls.HiddenField
            Dim __ctrl As Global.System.Web.UI.WebControls.HiddenField
            __ctrl = New Global.System.Web.UI.WebControls.HiddenField()
            Me.hid_ScreenWidth = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "hid_ScreenWidth"
            ' 408 follows from 406 plus this literal's 2-character CRLF.
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 408, 55, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Opens the full-width outer table and its first cell, which holds the poll chart; 84
            ' is 2 + 58 + 2 + 8 + 2 + 12, the lengths of its pieces.
            __ctrl = New Global.System.Web.UI.LiteralControl(vbCrLf & "<table cellpadding=""0"" cellspacing=""0"" style=""width:100%"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td>")
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 463, 84, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlrChr_PollCount() As Global.Telerik.Web.UI.RadChart
            Dim __ctrl As Global.Telerik.Web.UI.RadChart
            __ctrl = New Global.Telerik.Web.UI.RadChart()
            Me.rChr_PollCount = __ctrl
            __ctrl.TemplateControl = Me
            ' The theme's skin is applied before the ID is set, as for every control here except
            ' the timer.
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "rChr_PollCount"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 547, 55, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Closes the chart cell and opens a right-aligned cell with a nested table whose first
            ' cell holds both licence labels.
            __ctrl = New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "        <td style=""text-align:right; vertical-align:top;"">" & vbCrLf & "            <table cellpadding=""0"" cellspacing=""0"">" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left;"">")
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 602, 191, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_maxLicenses() As Global.System.Web.UI.WebControls.Label
            Dim __ctrl As Global.System.Web.UI.WebControls.Label
            __ctrl = New Global.System.Web.UI.WebControls.Label()
            ' The caption label and the value label below it sit side by side in the same cell.
            Me.lbl_maxLicenses = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_maxLicenses"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 793, 49, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlval_maxLicenses() As Global.System.Web.UI.WebControls.Label
            Dim __ctrl As Global.System.Web.UI.WebControls.Label
            __ctrl = New Global.System.Web.UI.WebControls.Label()
            Me.val_maxLicenses = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "val_maxLicenses"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 842, 49, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Opens the next row of the nested table, styled bold at 150% for the period label.
            __ctrl = New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left; font-weight:bold; font-size:150%; padding-top:16px;"">")
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 891, 153, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllbl_period() As Global.System.Web.UI.WebControls.Label
            Dim __ctrl As Global.System.Web.UI.WebControls.Label
            __ctrl = New Global.System.Web.UI.WebControls.Label()
            Me.lbl_period = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "lbl_period"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1044, 44, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Opens the row that holds the period radio list.
            __ctrl = New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td style=""text-align:left"">")
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1088, 100, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlrad_period() As Global.System.Web.UI.WebControls.RadioButtonList
            Dim __ctrl As Global.System.Web.UI.WebControls.RadioButtonList
            __ctrl = New Global.System.Web.UI.WebControls.RadioButtonList()
            ' The base class reaches the period choices through this field.
            Me.rad_period = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "rad_period"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1188, 54, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Closes the nested and outer tables, then opens a second, centred table whose first
            ' cell holds the grid.
            __ctrl = New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & "<table cellpadding=""10"" cellspacing=""0"" align=""center"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""vertical-align:top"">")
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1242, 194, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlrGrid() As Global.Telerik.Web.UI.RadGrid
            Dim __ctrl As Global.Telerik.Web.UI.RadGrid
            __ctrl = New Global.Telerik.Web.UI.RadGrid()
            ' The grid gets the same skin treatment as the chart and labels.
            Me.rGrid = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "rGrid"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1436, 45, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Closes the grid cell and opens the cell for the export button.
            __ctrl = New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "        <td style=""vertical-align:top"">")
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1481, 46, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtn_export() As Global.System.Web.UI.WebControls.ImageButton
            Dim __ctrl As Global.System.Web.UI.WebControls.ImageButton
            __ctrl = New Global.System.Web.UI.WebControls.ImageButton()
            ' The button's click reaches the base class only if this field is assigned.
            Me.btn_export = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "btn_export"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1527, 50, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            ' Closes the second table; the timer that follows sits outside both tables.
            __ctrl = New Global.System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf)
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1577, 28, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltimer01() As Global.System.Web.UI.Timer
            Dim __ctrl As Global.System.Web.UI.Timer
            ' Timer here is the System.Web.UI control, unlike the Telerik chart and grid; it gets
            ' no skin.
            __ctrl = New Global.System.Web.UI.Timer()
            Me.timer01 = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "timer01"
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1605, 41, False})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As Global.System.Web.UI.LiteralControl
            Dim __ctrl As Global.System.Web.UI.LiteralControl
            __ctrl = New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf)
            __ctrl.TemplateControl = Me
            Me.__PageInspector_SetTraceData(New Object() {__ctrl, Nothing, 1646, 4, True})
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Global.System.Web.UI.Control)
            Dim literal2 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control2()
            Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(literal2)
            Dim schemeGuidField As Global.System.Web.UI.WebControls.HiddenField = Me.__BuildControlhid_SchemeGUID()
            parser.AddParsedSubObject(schemeGuidField)
            Dim literal3 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control3()
            parser.AddParsedSubObject(literal3)
            Dim screenWidthField As Global.System.Web.UI.WebControls.HiddenField = Me.__BuildControlhid_ScreenWidth()
            parser.AddParsedSubObject(screenWidthField)
            Dim literal4 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control4()
            parser.AddParsedSubObject(literal4)
            Dim pollCountChart As Global.Telerik.Web.UI.RadChart = Me.__BuildControlrChr_PollCount()
            parser.AddParsedSubObject(pollCountChart)
            Dim literal5 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control5()
            parser.AddParsedSubObject(literal5)
            Dim maxLicensesLabel As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_maxLicenses()
            parser.AddParsedSubObject(maxLicensesLabel)
            Dim maxLicensesValue As Global.System.Web.UI.WebControls.Label = Me.__BuildControlval_maxLicenses()
            parser.AddParsedSubObject(maxLicensesValue)
            Dim literal6 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control6()
            parser.AddParsedSubObject(literal6)
            Dim periodLabel As Global.System.Web.UI.WebControls.Label = Me.__BuildControllbl_period()
            parser.AddParsedSubObject(periodLabel)
            Dim literal7 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control7()
            parser.AddParsedSubObject(literal7)
            Dim periodList As Global.System.Web.UI.WebControls.RadioButtonList = Me.__BuildControlrad_period()
            parser.AddParsedSubObject(periodList)
            Dim literal8 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control8()
            parser.AddParsedSubObject(literal8)
            Dim grid As Global.Telerik.Web.UI.RadGrid = Me.__BuildControlrGrid()
            parser.AddParsedSubObject(grid)
            Dim literal9 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control9()
            parser.AddParsedSubObject(literal9)
            Dim exportButton As Global.System.Web.UI.WebControls.ImageButton = Me.__BuildControlbtn_export()
            parser.AddParsedSubObject(exportButton)
            Dim literal10 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control10()
            parser.AddParsedSubObject(literal10)
            Dim refreshTimer As Global.System.Web.UI.Timer = Me.__BuildControltimer01()
            parser.AddParsedSubObject(refreshTimer)
            Dim literal11 As Global.System.Web.UI.LiteralControl = Me.__BuildControl__control11()
            parser.AddParsedSubObject(literal11)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As editor_phone_params_pollstats_aspx)
            __ctrl.Title = ""
            ' The master page is named before the content template is added, because the content
            ' fills its cph_01 placeholder.
            __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
            Me.InitializeCulture()
            ' The builder calls __BuildControlContent1 later with the placeholder's container, not
            ' now.
            Me.AddContentTemplate("cph_01", New Global.System.Web.UI.CompiledTemplateBuilder(New Global.System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))
            Dim parser As Global.System.Web.UI.IParserAccessor = __ctrl
            ' The only direct child of the page is whitespace between the directive and the
            ' content block.
            parser.AddParsedSubObject(New Global.System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' The base runs first, then the tree is built, then the shared dependency list set in
            ' the constructor is attached; the constructor always runs before this.
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(editor_phone_params_pollstats_aspx.__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 1134651452
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
            ' Runs the usual page life cycle, which calls FrameworkInitialize and then the base
            ' class's handlers.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
