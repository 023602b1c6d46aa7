' Replacement for Telerik UI for ASP.NET AJAX, which no registry serves: the grid. It asks the page
' for its data (NeedDataSource), makes its rows (ItemCreated, ItemDataBound), renders them as an
' HTML table, turns the buttons of its rows into ItemCommand on postback and runs the built-in
' commands (edit, insert, update, cancel, paging), and exports its rows as CSV.
Imports System.Text

Namespace Telerik.Web.UI

    Public Enum GridRebindReason
        InitialLoad
        ExplicitRebind
        PostBackEvent
    End Enum

    Public Enum GridCsvDelimiter
        Comma
        Semicolon
        Tab
        NewLine
    End Enum

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
        Public ReadOnly Property RebindReason As GridRebindReason
        Friend Sub New(ByVal reason As GridRebindReason)
            RebindReason = reason
        End Sub
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As GridItem
        Friend Sub New(ByVal item As GridItem)
            Me.Item = item
        End Sub
    End Class

    Public Class GridColumnCreatedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property OwnerTableView As GridTableView
        Friend Sub New(ByVal column As GridColumn, ByVal owner As GridTableView)
            Me.Column = column
            OwnerTableView = owner
        End Sub
    End Class

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs
        Public ReadOnly Property Item As GridItem
        Public Property Canceled As Boolean
        ''' <summary>
        ''' The source argument is ignored, so these arguments carry no CommandSource, unlike
        ''' Telerik's GridCommandEventArgs, which exposes the control that raised the command.
        ''' </summary>
        Friend Sub New(ByVal item As GridItem, ByVal source As Object, ByVal args As CommandEventArgs)
            MyBase.New(args)
            Me.Item = item
        End Sub
    End Class

    Public Class GridPageChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property NewPageIndex As Integer
        Friend Sub New(ByVal index As Integer)
            NewPageIndex = index
        End Sub
    End Class

    Public Class GridPageSizeChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property NewPageSize As Integer
        Friend Sub New(ByVal size As Integer)
            NewPageSize = size
        End Sub
    End Class

    Public Class GridScrollingSettings
        Public Property AllowScroll As Boolean
        Public Property SaveScrollPosition As Boolean
        Public Property UseStaticHeaders As Boolean
        Public Property ScrollHeight As Unit
    End Class

    Public Class GridClientSettings
        Public ReadOnly Property Scrolling As New GridScrollingSettings
        Public Property AllowDragToGroup As Boolean
    End Class

    Public Class GridGroupingSettings
        Public Property ShowUnGroupButton As Boolean
    End Class

    Public Class GridCsvSettings
        Public Property EncloseDataWithQuotes As Boolean = True
        Public Property ColumnDelimiter As GridCsvDelimiter = GridCsvDelimiter.Comma
        Public Property RowDelimiter As GridCsvDelimiter = GridCsvDelimiter.NewLine
        Public Property FileExtension As String = "csv"
    End Class

    Public Class GridExportSettings
        Public ReadOnly Property Csv As New GridCsvSettings
        Public Property FileName As String = "RadGridExport"
    End Class

    ''' <summary>The row indexes of the edited rows.</summary>
    Public Class GridIndexCollection
        Inherits List(Of Integer)
    End Class

    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Public Event NeedDataSource(ByVal sender As Object, ByVal e As GridNeedDataSourceEventArgs)
        Public Event ColumnCreated(ByVal sender As Object, ByVal e As GridColumnCreatedEventArgs)
        Public Event ItemCreated(ByVal sender As Object, ByVal e As GridItemEventArgs)
        Public Event ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs)
        Public Event ItemCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs)
        Public Event PageIndexChanged(ByVal sender As Object, ByVal e As GridPageChangedEventArgs)
        Public Event PageSizeChanged(ByVal sender As Object, ByVal e As GridPageSizeChangedEventArgs)

        Public ReadOnly Property MasterTableView As GridTableView
        Public ReadOnly Property ClientSettings As New GridClientSettings
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings
        Public ReadOnly Property ExportSettings As New GridExportSettings
        Public Property DataSource As Object
        Public Property AutoGenerateColumns As Boolean = True
        Public Property EnableEmbeddedSkins As Boolean = True
        Public Property Skin As String = "Default"
        Public Property ShowGroupPanel As Boolean
        Private pBound As Boolean
        Private pRebindReason As GridRebindReason = GridRebindReason.InitialLoad
        Private pNeedsBind As Boolean = True

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            MasterTableView = New GridTableView(Me) With {.ID = "ctl00"}
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return MasterTableView.Columns
            End Get
        End Property

        Public Property PageSize As Integer
            Get
                Return If(ViewState("PageSize"), 10)
            End Get
            Set(value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return If(ViewState("CurrentPageIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("CurrentPageIndex") = value
            End Set
        End Property

        Friend Property ItemInserted As Boolean
            Get
                Return If(ViewState("ItemInserted"), False)
            End Get
            Set(value As Boolean)
                ViewState("ItemInserted") = value
            End Set
        End Property

        ''' <summary>The indexes of the edited rows of the master table, kept from one request to the next.</summary>
        Public ReadOnly Property EditIndexes As New GridIndexCollection

        ''' <summary>The edited rows and the master table's key values are kept from one request to the next.</summary>
        Protected Overrides Function SaveViewState() As Object
            ViewState("EditIndexes") = EditIndexes.ToArray
            ViewState("DataKeys") = MasterTableView.DataKeyValues.Cast(Of Object).ToArray
            Return MyBase.SaveViewState()
        End Function

        ''' <summary>On a postback the master table's rows are there again before the page loads, expanded as the user left them.</summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            EditIndexes.Clear()
            If ViewState("EditIndexes") IsNot Nothing Then EditIndexes.AddRange(CType(ViewState("EditIndexes"), Integer()))
            Dim keys() As Object = CType(ViewState("DataKeys"), Object())
            If keys Is Nothing Then Exit Sub
            Dim expanded() As String = Split(If(Page.Request.Form(UniqueID & "$expanded"), ""), ";")
            For i As Integer = 0 To keys.Length - 1
                MasterTableView.DataKeyValues.Add(CType(keys(i), Hashtable))
                MasterTableView.Items.Add(New GridDataItem(MasterTableView, i) With {.Expanded = expanded.Contains(CStr(i))})
            Next
        End Sub

        Protected Overrides Sub CreateChildControls()
            Controls.Add(MasterTableView)
        End Sub

        ''' <summary>Binds the grid again before it is rendered.</summary>
        Public Sub Rebind()
            pNeedsBind = True
            pRebindReason = GridRebindReason.ExplicitRebind
        End Sub

        ''' <summary>On a postback the rows are made again before the events of their buttons are raised.</summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            EnsureChildControls()
            If Page IsNot Nothing AndAlso Page.IsPostBack AndAlso Not pBound Then Bind(GridRebindReason.PostBackEvent)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            EnsureChildControls()
            If pNeedsBind Then Bind(pRebindReason)
            MyBase.OnPreRender(e)
        End Sub

        Private Sub Bind(ByVal reason As GridRebindReason)
            EnsureChildControls()
            pBound = True
            pNeedsBind = False
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs(reason))
            RaiseColumnCreated(MasterTableView)
            MasterTableView.BuildItems()
        End Sub

        Private Sub RaiseColumnCreated(ByVal view As GridTableView)
            For Each c As GridColumn In view.Columns.ToList
                RaiseEvent ColumnCreated(Me, New GridColumnCreatedEventArgs(c, view))
            Next
            For Each d As GridTableView In view.DetailTables
                RaiseColumnCreated(d)
            Next
        End Sub

        Friend Sub RaiseItemCreated(ByVal item As GridItem)
            RaiseEvent ItemCreated(Me, New GridItemEventArgs(item))
        End Sub

        Friend Sub RaiseItemDataBound(ByVal item As GridItem)
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
        End Sub

        ''' <summary>Raises ItemCommand for a button of a row, then runs the built-in command unless it was canceled.</summary>
        Friend Sub HandleCommand(ByVal item As GridItem, ByVal source As Object, ByVal args As CommandEventArgs)
            Dim e As New GridCommandEventArgs(item, source, args)
            ' Only ItemCommand is raised here. Telerik's RadGrid also raises its EditCommand,
            ' UpdateCommand, InsertCommand, DeleteCommand and CancelCommand events for these
            ' commands, and this stub has none of them.
            RaiseEvent ItemCommand(Me, e)
            If e.Canceled Then Exit Sub
            Dim view As GridTableView = item.OwnerTableView
            Select Case e.CommandName
                Case "Edit"
                    ' Edit always leaves exactly one row in edit mode, whereas Telerik keeps the
                    ' other edited rows open when AllowMultiRowEdit is set.
                    EditIndexes.Clear()
                    EditIndexes.Add(item.ItemIndex)
                Case "Cancel"
                    If item.ItemIndex < 0 Then view.IsItemInserted = False Else EditIndexes.Remove(item.ItemIndex)
                Case "InitInsert"
                    view.IsItemInserted = True
                Case "PerformInsert"
                    view.IsItemInserted = False
                Case "Update"
                    EditIndexes.Remove(item.ItemIndex)
                Case "Page"
                    Dim index As Integer = view.CurrentPageIndex
                    Select Case CStr(e.CommandArgument)
                        Case "Next" : index = Math.Min(index + 1, view.PageCount - 1)
                        Case "Prev" : index = Math.Max(index - 1, 0)
                        ' Any argument other than Next or Prev goes through CInt. First and Last,
                        ' which Telerik's paging accepts, throw an InvalidCastException in this
                        ' stub.
                        Case Else : index = CInt(e.CommandArgument) - 1
                    End Select
                    RaiseEvent PageIndexChanged(Me, New GridPageChangedEventArgs(index))
                    view.CurrentPageIndex = index
                Case "ChangePageSize"
                    RaiseEvent PageSizeChanged(Me, New GridPageSizeChangedEventArgs(CInt(e.CommandArgument)))
                    view.PageSize = CInt(e.CommandArgument)
                    view.CurrentPageIndex = 0
                Case "RebindGrid"
                Case Else
                    Exit Sub
            End Select
            Rebind()
        End Sub

        ''' <summary>
        ''' A command fired at the grid from the client ("FireCommand:TABLEVIEW;COMMAND;ARGUMENT"), for
        ''' the data row whose index the argument is, else for the table's command row.
        ''' </summary>
        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            If Not eventArgument.StartsWith("FireCommand:") Then Exit Sub
            Dim parts() As String = eventArgument.Substring(12).Split(";"c)
            Dim index As Integer
            Dim item As GridItem = Nothing
            If parts.Length > 2 AndAlso Integer.TryParse(parts(2), index) Then item = MasterTableView.Items.Find(Function(i) i.ItemIndex = index)
            If item Is Nothing Then item = New GridCommandItem(MasterTableView)
            HandleCommand(item, Me, New CommandEventArgs(parts(1), If(parts.Length > 2, parts(2), "")))
        End Sub

        ''' <summary>The rows of a table as CSV: the header texts, then the texts of the data cells.</summary>
        Friend Sub ExportCsv(ByVal view As GridTableView)
            If pNeedsBind OrElse Not pBound Then Bind(pRebindReason)
            Dim csv As GridCsvSettings = ExportSettings.Csv
            Dim colSep As String = Delimiter(csv.ColumnDelimiter), rowSep As String = Delimiter(csv.RowDelimiter)
            Dim columns As List(Of GridColumn) = view.Columns.Where(Function(c) c.ValueField > "" AndAlso c.Visible).ToList
            Dim sb As New StringBuilder
            Dim quote As Func(Of String, String) = Function(s) If(csv.EncloseDataWithQuotes, """" & s.Replace("""", """""") & """", s)
            Dim text As Func(Of String, String) = Function(s) HttpUtility.HtmlDecode(If(s, "").Replace("&nbsp;", " ")).Trim
            sb.Append(String.Join(colSep, columns.Select(Function(c) quote(If(text(c.HeaderText) > "", text(c.HeaderText), c.UniqueName))))).Append(rowSep)
            For Each it As GridDataItem In view.Items
                sb.Append(String.Join(colSep, columns.Select(Function(c) quote(text(it(c.UniqueName).Text))))).Append(rowSep)
            Next
            Dim r As HttpResponse = HttpContext.Current.Response
            r.Clear()
            r.ContentType = "text/csv"
            r.AddHeader("Content-Disposition", String.Format("attachment; filename={0}.{1}", ExportSettings.FileName, csv.FileExtension))
            r.Write(sb.ToString)
            r.End()
        End Sub

        Private Shared Function Delimiter(ByVal d As GridCsvDelimiter) As String
            Select Case d
                Case GridCsvDelimiter.Semicolon : Return ";"
                Case GridCsvDelimiter.Tab : Return vbTab
                Case GridCsvDelimiter.NewLine : Return vbCrLf
                Case Else : Return ","
            End Select
        End Function

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "RadGrid RadGrid_" & Skin)
        End Sub

        ''' <summary>The rows, and the indexes of the expanded master rows (";1;3;") that post back.</summary>
        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            MyBase.RenderContents(writer)
            writer.Write("<input type=""hidden"" id=""{0}_expanded"" name=""{1}$expanded"" value=""{2}"" />", ClientID, UniqueID,
                         String.Concat(MasterTableView.Items.Where(Function(i) i.Expanded).Select(Function(i) ";" & i.ItemIndex)) & ";")
        End Sub

    End Class

End Namespace
