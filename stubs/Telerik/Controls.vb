' Replacement for Telerik UI for ASP.NET AJAX, which no registry serves: the combo box, calendar,
' month picker and tree render plain HTML inputs and post back their values; the Ajax manager,
' loading panel, window manager and progress controls are plain stand-ins (postbacks are full
' postbacks; the Ajax manager's ResponseScripts are written as startup script).
Imports System.Collections.Specialized
Imports System.Globalization

Namespace Telerik.Web.UI

    ''' <summary>
    ''' Imitates Telerik web controls for an ASP.NET Web Forms page. The value controls render a
    ''' plain HTML select or input named by the control's UniqueID and register for postback data in
    ''' OnPreRender. LoadPostData reads the posted value back, and RaisePostDataChangedEvent then
    ''' raises the change event where one exists. The client objects that page scripts reach through
    ''' $find or the window manager are small script objects registered in OnPreRender. The Ajax,
    ''' loading-panel, window and progress controls keep their settings but render nothing.
    ''' </summary>
    Public Enum RenderMode
        Classic
        Lightweight
        Auto
    End Enum

#Region "Ajax"

    Public Class AjaxLoadingPanelSetting
        Public Property AjaxControlID As String
        Public Property UpdatedControlID As String
    End Class

    Public Class AjaxSettingsCollection
        Inherits List(Of AjaxLoadingPanelSetting)

        ''' <summary>Ajax-enables a control; here postbacks are full postbacks, so it is only recorded.</summary>
        Public Sub AddAjaxSetting(ByVal ajaxifiedControl As Control, ByVal updatedControl As Control, Optional ByVal loadingPanel As RadAjaxLoadingPanel = Nothing)
            ' The loadingPanel argument is ignored in this stub, and the updated control is never
            ' refreshed on its own, unlike Telerik, where an Ajax request updates only that
            ' control and shows the panel over it meanwhile.
            Add(New AjaxLoadingPanelSetting With {.AjaxControlID = ajaxifiedControl.ID, .UpdatedControlID = updatedControl.ID})
        End Sub
    End Class

    Public Class AjaxClientEvents
        Public Property OnRequestStart As String = ""
    End Class

    ''' <summary>Stand-in: the page posts back as a whole; ResponseScripts run when the page loads.</summary>
    Public Class RadAjaxManager
        Inherits Control
        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection
        ''' <summary>
        ''' OnRequestStart is only stored here: no Ajax request is ever made, so the client handler
        ''' it names is never called, unlike Telerik.
        ''' </summary>
        Public ReadOnly Property ClientEvents As New AjaxClientEvents
        Public ReadOnly Property ResponseScripts As New List(Of String)

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If ResponseScripts.Count > 0 Then Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), ClientID, String.Join(";" & vbCrLf, ResponseScripts) & ";", True)
        End Sub

    End Class

    ''' <summary>Stand-in: renders nothing.</summary>
    Public Class RadAjaxLoadingPanel
        Inherits WebControl
        Public Property Skin As String = ""
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

#End Region

#Region "Windows and progress"

    ''' <summary>Stand-in: a window opens its URL in a browser window (see the page script radWin shim).</summary>
    Public Class RadWindow
        Inherits WebControl
        Public Property Skin As String = ""
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

    Public Class RadWindowCollection
        Inherits List(Of RadWindow)
    End Class

    ''' <summary>
    ''' Stand-in: writes the plainest client shim of the window manager's functions that the pages'
    ''' scripts call, where a window opens its URL in a browser window.
    ''' </summary>
    <ParseChildren(True)>
    Public Class RadWindowManager
        Inherits WebControl
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Windows As New RadWindowCollection
        Public Property Skin As String = ""

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ' GetWindows gives one new blank window object on each call and ignores the Windows
            ' collection, unlike Telerik, which gives the configured windows. Its size, title,
            ' centre and move calls do nothing, and getWindowBounds always gives 0,0.
            Page.ClientScript.RegisterClientScriptBlock(GetType(RadWindowManager), "shim",
                "function GetRadWindowManager(){return {GetWindows:function(){return [{w:null,u:'',set_width:function(){},set_height:function(){},setUrl:function(u){this.u=u;}," &
                "set_title:function(){},show:function(){this.w=window.open(this.u);if(this.w)this.w.radWindow=window.__rw=this;},center:function(){},moveTo:function(){},getWindowBounds:function(){return {x:0,y:0};}}];}};}" &
                "function radopen(u){return window.open(u);}function radalert(t){alert(t);}" &
                "if(!window.radWindow&&window.opener&&window.opener.__rw&&window.opener.__rw.w==window)window.radWindow=window.opener.__rw;", True)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

    ''' <summary>Stand-in: renders nothing.</summary>
    Public Class RadProgressManager
        Inherits WebControl
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

    ''' <summary>Stand-in: renders nothing.</summary>
    Public Class RadProgressArea
        Inherits WebControl
        ''' <summary>
        ''' ProgressIndicators, Skin, Culture and DisplayCancelButton are only stored in this stub,
        ''' and no upload progress is ever shown, unlike Telerik.
        ''' </summary>
        Public Property ProgressIndicators As Upload.ProgressIndicators
        Public Property Skin As String = ""
        Public Property Culture As Globalization.CultureInfo
        Public Property DisplayCancelButton As Boolean
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

#End Region

#Region "Combo box"

    Public Class RadComboBoxItem
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property Selected As Boolean
        Public Sub New()
        End Sub
        Public Sub New(ByVal text As String)
            Me.Text = text
            Value = text
        End Sub
        Public Sub New(ByVal text As String, ByVal value As String)
            Me.Text = text
            Me.Value = value
        End Sub
    End Class

    Public Class RadComboBoxItemCollection
        Inherits List(Of RadComboBoxItem)
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>A combo box rendered as an HTML select; its selected value posts back under its UniqueID.</summary>
    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs)
        Public ReadOnly Property Items As New RadComboBoxItemCollection
        Public Property AutoPostBack As Boolean
        Public Property DataSource As Object
        Public Property DataTextField As String = ""
        Public Property DataValueField As String = ""
        Public Property Skin As String = ""
        ''' <summary>
        ''' This handler is wired only when AutoPostBack is off. The arguments passed to it offer
        ''' only get_item, so it cannot cancel the change, unlike Telerik, where the event arguments
        ''' of this changing event can cancel it.
        ''' </summary>
        Public Property OnClientSelectedIndexChanging As String = ""
        Public Property Label As String = ""

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public ReadOnly Property SelectedItem As RadComboBoxItem
            Get
                Dim s As RadComboBoxItem = Items.Find(Function(i) i.Selected)
                Return If(s, Items.FirstOrDefault)
            End Get
        End Property

        Private Sub Select1(ByVal item As RadComboBoxItem)
            For Each i As RadComboBoxItem In Items
                i.Selected = i Is item
            Next
        End Sub

        Public Function FindItemByValue(ByVal value As String) As RadComboBoxItem
            Return Items.Find(Function(i) i.Value = value)
        End Function


        Public Overrides Sub DataBind()
            MyBase.DataBind()
            Dim data As Object = DataSource
            If TypeOf data Is DataTable Then data = CType(data, DataTable).Rows
            If TypeOf data Is IEnumerable Then
                For Each r As Object In CType(data, IEnumerable)
                    Dim text As Object = If(DataTextField > "", GridTableView.FieldValue(r, DataTextField), r)
                    Dim value As Object = If(DataValueField > "", GridTableView.FieldValue(r, DataValueField), text)
                    Items.Add(New RadComboBoxItem(CStr(If(IsDBNull(text), "", text)), CStr(If(IsDBNull(value), "", value))))
                Next
            End If
        End Sub

        ''' <summary>The items and the selection are kept from one request to the next.</summary>
        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(), Items.Select(Function(i) New String() {i.Text, i.Value, CStr(i.Selected)}).ToArray}
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim s() As Object = CType(savedState, Object())
            MyBase.LoadViewState(s(0))
            Items.Clear()
            For Each i As String() In CType(s(1), String()())
                Items.Add(New RadComboBoxItem(i(0), i(1)) With {.Selected = CBool(i(2))})
            Next
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim v As String = postCollection(postDataKey)
            Dim it As RadComboBoxItem = FindItemByValue(v)
            If it Is Nothing OrElse it Is SelectedItem Then Return False
            Select1(it)
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs)
        End Sub

        ''' <summary>The client object that $find gives: get_value and findItemByValue (items with get_value and get_text).</summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
            Page.ClientScript.RegisterStartupScript(GetType(RadComboBox), ClientID, String.Format(
                "Sys.Application.addComponent({{get_id:function(){{return '{0}';}},get_value:function(){{return $('#{0}').val();}}," &
                "findItemByValue:function(v){{var o=$('#{0} option').filter(function(){{return this.value==v;}})[0];" &
                "return o?{{get_value:function(){{return o.value;}},get_text:function(){{return o.text;}}}}:null;}}}});", ClientID), True)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            If Label > "" Then writer.Write("<label for=""{0}"">{1}</label> ", ClientID, HttpUtility.HtmlEncode(Label))
            MyBase.Render(writer)
        End Sub

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            If OnClientSelectedIndexChanging > "" AndAlso Not AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange,
                String.Format("var c=$find(this.id),v=this.value;{0}(c,{{get_item:function(){{return c.findItemByValue(v);}}}});", OnClientSelectedIndexChanging))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim selected As RadComboBoxItem = SelectedItem
            For Each i As RadComboBoxItem In Items
                writer.AddAttribute(HtmlTextWriterAttribute.Value, i.Value)
                If i Is selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(i.Text)
                writer.RenderEndTag()
            Next
        End Sub
    End Class

#End Region

#Region "Dates"

    ''' <summary>A date of the calendar.</summary>
    Public Class RadDate
        Public ReadOnly Property [Date] As Date
        Public Sub New(ByVal d As Date)
            [Date] = d
        End Sub
    End Class

    Public Class DateInputSettings
        Public Property DisplayDateFormat As String = "d"
        Public Property MinDate As Date = New Date(1900, 1, 1)
        Public Property Enabled As Boolean = True
    End Class

    Public Class CalendarClientEvents
        Public Property OnDateClick As String = ""
    End Class

    ''' <summary>A text input for a date in the ISO form yyyy-MM-dd; its value posts back under its UniqueID.</summary>
    Public MustInherit Class DateInputControl
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property Skin As String = ""
        Public Property RenderMode As RenderMode
        Public Property AutoPostBack As Boolean
        Public Property RegisterWithScriptManager As Boolean
        Protected MustOverride ReadOnly Property ValueFormat As String
        Protected Changed As Boolean

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        Public Property SelectedDate As Nullable(Of Date)
            Get
                Return CType(ViewState("SelectedDate"), Nullable(Of Date))
            End Get
            Set(value As Nullable(Of Date))
                ViewState("SelectedDate") = value
            End Set
        End Property

        Public Overridable Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim v As String = postCollection(postDataKey)
            Dim d As Date
            If v Is Nothing Then Return False
            Dim newDate As Nullable(Of Date) = Nothing
            If Date.TryParseExact(v, ValueFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then newDate = d
            If Nullable.Equals(newDate, SelectedDate) Then Return False
            SelectedDate = newDate
            Changed = True
            Return True
        End Function

        Public Overridable Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Protected Overridable ReadOnly Property InputType As String
            Get
                Return "text"
            End Get
        End Property

        Protected Overridable ReadOnly Property ClientOnChange As String
            Get
                Return If(AutoPostBack, Page.ClientScript.GetPostBackEventReference(Me, ""), "")
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, InputType)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute("placeholder", ValueFormat)
            If SelectedDate.HasValue Then writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate.Value.ToString(ValueFormat, CultureInfo.InvariantCulture))
            If ClientOnChange > "" Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, ClientOnChange)
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    Namespace Calendar
        Public Class SelectedDatesEventArgs
            Inherits EventArgs
            Public ReadOnly Property SelectedDates As New List(Of RadDate)
        End Class
    End Namespace

    ''' <summary>A calendar as a date input; SelectionChanged is raised when the calendar posts a date.</summary>
    Public Class RadCalendar
        Inherits DateInputControl
        Public Event SelectionChanged(ByVal sender As Object, ByVal e As Calendar.SelectedDatesEventArgs)
        Public ReadOnly Property ClientEvents As New CalendarClientEvents
        ''' <summary>
        ''' EnableMultiSelect is only stored. This stub posts and reports at most one date, and the
        ''' client selectDates uses only the first date it is given, unlike Telerik, which selects
        ''' several dates when this is set.
        ''' </summary>
        Public Property EnableMultiSelect As Boolean = True

        Protected Overrides ReadOnly Property ValueFormat As String
            Get
                Return "yyyy-MM-dd"
            End Get
        End Property

        Protected Overrides ReadOnly Property InputType As String
            Get
                Return "date"
            End Get
        End Property

        ''' <summary>
        ''' A picked date calls the OnDateClick handler, then posts back where the client object's autoPostBack is set; a typed
        ''' date only when it is complete (Enter, or leaving the field).
        ''' </summary>
        Protected Overrides ReadOnly Property ClientOnChange As String
            Get
                Return String.Format("if(this._k){{this._c=1;return;}}var c=$find(this.id);{0}if(c._a){1}", If(ClientEvents.OnDateClick > "", ClientEvents.OnDateClick & "(c,{});", ""), Page.ClientScript.GetPostBackEventReference(Me, ""))
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute("onkeydown", "this._k=1;if(event.keyCode==13){event.preventDefault();this.blur();}")
            writer.AddAttribute("onblur", "this._k=0;if(this._c){this._c=0;this.onchange();}")
            MyBase.AddAttributesToRender(writer)
        End Sub

        ''' <summary>The client object that $find gives: set_autoPostBack and selectDates([[year, month, day]]).</summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.RegisterStartupScript(GetType(RadCalendar), ClientID, String.Format(
                "Sys.Application.addComponent({{_a:{1},get_id:function(){{return '{0}';}},set_autoPostBack:function(b){{this._a=b;}}," &
                "selectDates:function(d){{var t=new Date(d[0][0],d[0][1]-1,d[0][2]);$('#{0}').val(t.getFullYear()+'-'+('0'+(t.getMonth()+1)).slice(-2)+'-'+('0'+t.getDate()).slice(-2));}}}});", ClientID, AutoPostBack.ToString.ToLower), True)
        End Sub

        ''' <summary>Only a date that the calendar itself posted back is a selection, also where it was the last one.</summary>
        Public Overrides Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean
            MyBase.LoadPostData(postDataKey, postCollection)
            Return postCollection("__EVENTTARGET") = UniqueID
        End Function

        ''' <summary>SelectionChanged is raised only with a date, as the real calendar does.</summary>
        Public Overrides Sub RaisePostDataChangedEvent()
            If Not SelectedDate.HasValue Then Exit Sub
            Dim e As New Calendar.SelectedDatesEventArgs
            e.SelectedDates.Add(New RadDate(SelectedDate.Value))
            RaiseEvent SelectionChanged(Me, e)
        End Sub
    End Class

    ''' <summary>A month picker as a month input (yyyy-MM).</summary>
    Public Class RadMonthYearPicker
        Inherits DateInputControl
        ''' <summary>
        ''' These settings are only stored in this stub: the display format, minimum date and
        ''' Enabled flag do not change the rendered input, which stays a text input holding yyyy-MM,
        ''' unlike Telerik.
        ''' </summary>
        Public ReadOnly Property DateInput As New DateInputSettings

        Protected Overrides ReadOnly Property ValueFormat As String
            Get
                Return "yyyy-MM"
            End Get
        End Property
    End Class

#End Region

#Region "Tree"

    Public Class RadTreeNodeCollection
        Inherits List(Of RadTreeNode)
        Private ReadOnly pParent As RadTreeNode, pTree As RadTreeView
        Friend Sub New(ByVal tree As RadTreeView, ByVal parent As RadTreeNode)
            pTree = tree
            pParent = parent
        End Sub
        Public Overloads Sub Add(ByVal node As RadTreeNode)
            node.ParentNode = pParent
            node.TreeView = If(pTree, If(pParent Is Nothing, Nothing, pParent.TreeView))
            MyBase.Add(node)
        End Sub
    End Class

    Public Class RadTreeNode
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property Selected As Boolean
        Public Property Expanded As Boolean
        Public Property ParentNode As RadTreeNode
        Public Property TreeView As RadTreeView
        Public ReadOnly Property Nodes As RadTreeNodeCollection

        Public Sub New()
            Nodes = New RadTreeNodeCollection(Nothing, Me)
        End Sub

        Public Sub New(ByVal text As String, ByVal value As String)
            Me.New()
            Me.Text = text
            Me.Value = value
        End Sub

        ''' <summary>Expands the node's ancestors.</summary>
        Public Sub ExpandParentNodes()
            Dim p As RadTreeNode = ParentNode
            Do While p IsNot Nothing
                p.Expanded = True
                p = p.ParentNode
            Loop
        End Sub
    End Class

    ''' <summary>A tree; it renders nothing of its own (RadDropDownTree renders its values).</summary>
    Public Class RadTreeView
        Inherits WebControl
        Public ReadOnly Property Nodes As RadTreeNodeCollection
        Public Sub New()
            Nodes = New RadTreeNodeCollection(Me, Nothing)
        End Sub
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

    ''' <summary>A drop-down tree rendered as an HTML select of its nodes; the selected value posts back.</summary>
    Public Class RadDropDownTree
        Inherits WebControl
        Implements INamingContainer, IPostBackDataHandler
        Private ReadOnly pTree As New RadTreeView

        ''' <summary>The tree of the nodes; its naming container is this control.</summary>
        Public ReadOnly Property EmbeddedTree As RadTreeView
            Get
                EnsureChildControls()
                Return pTree
            End Get
        End Property

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public Property SelectedValue As String
            Get
                Return CStr(If(ViewState("SelectedValue"), ""))
            End Get
            Set(value As String)
                ViewState("SelectedValue") = value
            End Set
        End Property

        Protected Overrides Sub CreateChildControls()
            Controls.Add(pTree)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If postCollection(postDataKey) IsNot Nothing Then SelectedValue = postCollection(postDataKey)
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            RenderNodes(writer, EmbeddedTree.Nodes, 0)
        End Sub

        Private Sub RenderNodes(ByVal writer As HtmlTextWriter, ByVal nodes As RadTreeNodeCollection, ByVal level As Integer)
            For Each n As RadTreeNode In nodes
                writer.AddAttribute(HtmlTextWriterAttribute.Value, n.Value)
                If n.Value = SelectedValue Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(New String("-"c, level * 2) & n.Text)
                writer.RenderEndTag()
                RenderNodes(writer, n.Nodes, level + 1)
            Next
        End Sub
    End Class

#End Region

End Namespace

Namespace Telerik.Web.UI.Upload

    Public Enum ProgressIndicators
        None = 0
        TotalProgressBar = 1
        TotalProgressPercent = 4
        TimeElapsed = 512
        TimeEstimated = 1024
        TransferSpeed = 2048
    End Enum

End Namespace
