' Replacement for Telerik UI for ASP.NET AJAX, which no registry serves: a table of the grid (the
' master table or a detail table). It makes its rows from the grid's data: command row, pager,
' header, the insert row, the data rows with their edit forms and detail tables.

Namespace Telerik.Web.UI

    Public Enum GridCommandItemDisplay
        None
        Top
        Bottom
        TopAndBottom
    End Enum

    Public Enum GridEditMode
        EditForms
        InPlace
        PopUp
    End Enum

    Public Enum GridPagerMode
        NextPrev
        NumericPages
        NextPrevAndNumeric
    End Enum

    Public Enum GridPagerPosition
        Bottom
        Top
        TopAndBottom
    End Enum

    Public Enum GridChildLoadMode
        ServerBind
        ServerOnDemand
        Client
    End Enum

    Public Enum GridGroupLoadMode
        Server
        Client
    End Enum

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode = GridPagerMode.NextPrevAndNumeric
        Public Property Position As GridPagerPosition = GridPagerPosition.Bottom
    End Class

    Public Class GridEditFormSettings
        Public Property ColumnNumber As Integer = 1
    End Class

    ''' <summary>Joins a detail table's rows to its parent row: DetailKeyField = MasterKeyField.</summary>
    Public Class GridRelationFields
        Public Property MasterKeyField As String = ""
        Public Property DetailKeyField As String = ""
    End Class

    Public Class GridRelationFieldsCollection
        Inherits List(Of GridRelationFields)
    End Class

    Public Class GridTableViewCollection
        Inherits List(Of GridTableView)
    End Class

    Public Class GridTableView
        Inherits WebControl
        Implements INamingContainer

        Public ReadOnly Property OwnerGrid As RadGrid
        Public ReadOnly Property Columns As GridColumnCollection
        Public ReadOnly Property DetailTables As New GridTableViewCollection
        Public ReadOnly Property ParentTableRelation As New GridRelationFieldsCollection
        Public ReadOnly Property DataKeyValues As New GridDataKeyArray
        Public ReadOnly Property Items As New GridDataItemCollection
        Public ReadOnly Property PagerStyle As New GridPagerStyle
        Public ReadOnly Property EditFormSettings As New GridEditFormSettings
        Public Property DataKeyNames As String() = New String() {}
        Public Property DataMember As String = ""
        Public Property EditMode As GridEditMode
        Public Property CommandItemDisplay As GridCommandItemDisplay
        Public Property AllowPaging As Boolean
        Public Property AllowCustomPaging As Boolean
        Public Property VirtualItemCount As Integer
        ''' <summary>
        ''' BuildItems never reads this, so every row's detail tables are always built and bound at
        ''' once, whatever the mode. The real grid defaults to ServerOnDemand, which binds a detail
        ''' table only when its row is expanded.
        ''' </summary>
        Public Property HierarchyLoadMode As GridChildLoadMode
        Public Property GroupLoadMode As GridGroupLoadMode
        Public Property GroupsDefaultExpanded As Boolean = True
        Public Property ShowHeader As Boolean = True
        ''' <summary>The row whose detail table this is; Nothing for the master table.</summary>
        Friend Property ParentItem As GridDataItem
        ''' <summary>The detail table that this one was made from for its parent row.</summary>
        Friend Template As GridTableView

        Public Sub New(ByVal ownerGrid As RadGrid)
            MyBase.New(HtmlTextWriterTag.Table)
            Me.OwnerGrid = ownerGrid
            Columns = New GridColumnCollection(Me)
            ' The real grid keeps its tables in view state by default; this stub turns it off for
            ' every table, so each table is rebuilt from the grid's data on every request.
            EnableViewState = False
        End Sub

        Private ReadOnly Property IsMaster As Boolean
            Get
                Return OwnerGrid.MasterTableView Is Me
            End Get
        End Property

        Public Property PageSize As Integer
            Get
                ' In the real grid a detail table has its own PageSize, 10 unless set. In this
                ' stub only the master table's value is kept: a detail table always reads 10, and
                ' setting it is ignored.
                Return If(IsMaster, OwnerGrid.PageSize, 10)
            End Get
            Set(value As Integer)
                If IsMaster Then OwnerGrid.PageSize = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                ' In the real grid a detail table pages on its own. In this stub it always reports
                ' page 0, and setting a page is ignored.
                Return If(IsMaster, OwnerGrid.CurrentPageIndex, 0)
            End Get
            Set(value As Integer)
                If IsMaster Then OwnerGrid.CurrentPageIndex = value
            End Set
        End Property

        ''' <summary>Whether the table shows its insert row.</summary>
        Public Property IsItemInserted As Boolean
            Get
                ' In the real grid a detail table can show its own insert row. In this stub a
                ' detail table always reads False, and setting it is ignored.
                Return IsMaster AndAlso OwnerGrid.ItemInserted
            End Get
            Set(value As Boolean)
                If IsMaster Then OwnerGrid.ItemInserted = value
            End Set
        End Property

        Public ReadOnly Property HasDetailTables As Boolean
            Get
                Return DetailTables.Count > 0
            End Get
        End Property

        Private ReadOnly Property Paged As Boolean
            Get
                ' AllowPaging on a detail table has no effect here, so a detail table always shows
                ' all of its rows. The real grid pages detail tables as well.
                Return IsMaster AndAlso AllowPaging
            End Get
        End Property

        Friend ReadOnly Property PageCount As Integer
            Get
                Return Math.Max(1, CInt(Math.Ceiling(pTotal / Math.Max(1, PageSize))))
            End Get
        End Property
        Private pTotal As Integer

        ''' <summary>The edited values of a row, by the data field of each edited column; an empty text box gives no value.</summary>
        Public Sub ExtractValuesFromItem(ByVal values As IDictionary, ByVal editedItem As GridEditableItem)
            For Each c As GridColumn In Columns
                Dim ed As GridColumnEditorBase = editedItem.EditManager.GetColumnEditor(c.UniqueName)
                If ed IsNot Nothing Then values(c.ValueField) = If(TypeOf ed Is GridTextBoxColumnEditor AndAlso "".Equals(ed.Value), Nothing, ed.Value)
            Next
        End Sub

        ''' <summary>The data row whose key field holds the value, or Nothing.</summary>
        Public Function FindItemByKeyValue(ByVal keyName As String, ByVal keyValue As Object) As GridDataItem
            For Each it As GridDataItem In Items
                If it.ItemIndex >= 0 AndAlso Object.Equals(CStr(DataKeyValues(it.ItemIndex)(keyName)), CStr(keyValue)) Then Return it
            Next
            Return Nothing
        End Function

        ''' <summary>Writes the table's rows as CSV to the response, as a download, and ends the response.</summary>
        Public Sub ExportToCSV()
            OwnerGrid.ExportCsv(Me)
        End Sub

        ''' <summary>A copy of this detail table for one parent row.</summary>
        Friend Function CopyFor(ByVal parent As GridDataItem, ByVal id As String) As GridTableView
            Dim v As New GridTableView(OwnerGrid) With {.ID = id, .Template = Me, .ParentItem = parent, .DataMember = DataMember,
                .DataKeyNames = DataKeyNames, .CommandItemDisplay = CommandItemDisplay, .ShowHeader = ShowHeader, .Width = Width}
            For Each c As GridColumn In Columns
                v.Columns.Add(c)
                c.OwnerTableView = Me
            Next
            v.DetailTables.AddRange(DetailTables)
            v.ParentTableRelation.AddRange(ParentTableRelation)
            Return v
        End Function

        ''' <summary>The value of a field of a data row (DataRow, DataRowView or object).</summary>
        Friend Shared Function FieldValue(ByVal row As Object, ByVal field As String) As Object
            If field = "" OrElse row Is Nothing Then Return Nothing
            If TypeOf row Is DataRow Then
                Dim r As DataRow = CType(row, DataRow)
                Return If(r.Table.Columns.Contains(field), r(field), Nothing)
            End If
            If TypeOf row Is DataRowView Then Return FieldValue(CType(row, DataRowView).Row, field)
            Dim p As Reflection.PropertyInfo = row.GetType.GetProperty(field)
            If p IsNot Nothing Then Return p.GetValue(row, Nothing)
            Dim f As Reflection.FieldInfo = row.GetType.GetField(field)
            Return If(f Is Nothing, Nothing, f.GetValue(row))
        End Function

        ''' <summary>The rows of the grid's data that belong to this table.</summary>
        Private Function SourceRows() As List(Of Object)
            Dim data As Object = OwnerGrid.DataSource
            If TypeOf data Is DataSet Then
                Dim ds As DataSet = CType(data, DataSet)
                Dim name As String = If(DataMember > "", DataMember, OwnerGrid.MasterTableView.DataMember)
                data = If(name > "" AndAlso ds.Tables.Contains(name), ds.Tables(name), If(ds.Tables.Count > 0, ds.Tables(0), Nothing))
            End If
            If TypeOf data Is DataTable Then data = CType(data, DataTable).Rows
            Dim rows As New List(Of Object)
            If TypeOf data Is IEnumerable Then rows.AddRange(CType(data, IEnumerable).Cast(Of Object))
            If ParentItem IsNot Nothing Then
                rows = rows.FindAll(Function(r) ParentTableRelation.TrueForAll(
                    Function(rel) Object.Equals(CStr(If(FieldValue(r, rel.DetailKeyField), "")), CStr(If(FieldValue(ParentItem.DataItem, rel.MasterKeyField), "")))))
            End If
            Return rows
        End Function

        Private Function VisibleColumnCount() As Integer
            Return Columns.Where(Function(c) c.Visible).Count + If(HasDetailTables, 1, 0)
        End Function

        ''' <summary>Makes the table's rows from the grid's data.</summary>
        Friend Sub BuildItems()
            Controls.Clear()
            Items.Clear()
            DataKeyValues.Clear()
            Dim rows As List(Of Object) = SourceRows()
            If Paged Then
                pTotal = If(AllowCustomPaging, VirtualItemCount, rows.Count)
                If CurrentPageIndex >= PageCount Then CurrentPageIndex = PageCount - 1
                If Not AllowCustomPaging Then rows = rows.Skip(CurrentPageIndex * PageSize).Take(PageSize).ToList
            Else
                pTotal = rows.Count
            End If
            For Each r As Object In rows
                Dim keys As New Hashtable
                For Each k As String In DataKeyNames
                    keys(k) = FieldValue(r, k)
                Next
                DataKeyValues.Add(keys)
            Next

            If CommandItemDisplay = GridCommandItemDisplay.Top OrElse CommandItemDisplay = GridCommandItemDisplay.TopAndBottom Then AddCommandItem("cmdTop")
            If Paged AndAlso PagerStyle.Position <> GridPagerPosition.Bottom Then AddPager("pgrTop")
            If ShowHeader Then AddHeader()
            If IsItemInserted Then
                If EditMode = GridEditMode.EditForms Then
                    AddEditForm(New GridEditFormInsertItem(Me) With {.ID = "ins"}, Nothing)
                Else
                    AddDataItem(New GridDataInsertItem(Me) With {.ID = "ins", .InEdit = True}, Nothing)
                End If
            End If
            For i As Integer = 0 To rows.Count - 1
                ' Only master rows listed in OwnerGrid.EditIndexes can be edited here. A detail
                ' table's rows never enter edit mode, although the real grid lets them.
                Dim edit As Boolean = IsMaster AndAlso OwnerGrid.EditIndexes.Contains(i)
                Dim item As New GridDataItem(Me, i) With {.ID = "i" & i, .DataItem = rows(i), .InEdit = edit AndAlso EditMode = GridEditMode.InPlace}
                AddDataItem(item, rows(i))
                ' PopUp is handled like EditForms here: the edit form is rendered as an ordinary
                ' row below the data row, not in the floating pop-up window the real grid shows.
                If edit AndAlso EditMode <> GridEditMode.InPlace Then AddEditForm(New GridEditFormItem(Me, i) With {.ID = "e" & i}, rows(i))
                If HasDetailTables Then
                    Dim nested As New GridNestedViewItem(Me, item) With {.ID = "n" & i}
                    Dim cell As New TableCell With {.ColumnSpan = VisibleColumnCount()}
                    nested.Cells.Add(cell)
                    Controls.Add(nested)
                    For d As Integer = 0 To DetailTables.Count - 1
                        Dim v As GridTableView = DetailTables(d).CopyFor(item, "d" & d)
                        cell.Controls.Add(v)
                        v.BuildItems()
                    Next
                End If
            Next
            If rows.Count = 0 AndAlso Not IsItemInserted Then
                Dim empty As New GridItem(Me, -1) With {.ID = "none"}
                Dim cell As New TableCell With {.ColumnSpan = Math.Max(1, VisibleColumnCount())}
                empty.Cells.Add(cell)
                Controls.Add(empty)
                cell.Text = "No records to display."
            End If
            If Paged AndAlso PagerStyle.Position <> GridPagerPosition.Top Then AddPager("pgrBottom")
            If CommandItemDisplay = GridCommandItemDisplay.Bottom OrElse CommandItemDisplay = GridCommandItemDisplay.TopAndBottom Then AddCommandItem("cmdBottom")
        End Sub

        Private Function NewCell(ByVal c As GridColumn) As TableCell
            Dim cell As New TableCell With {.Visible = c.Visible}
            cell.ApplyStyle(c.ItemStyle)
            Return cell
        End Function

        Private Sub AddExpandCell(ByVal item As GridItem, ByVal isData As Boolean)
            If Not HasDetailTables Then Exit Sub
            Dim cell As New TableCell
            If isData Then cell.Text = "<a href=""#"" onclick=""var r=this.parentNode.parentNode.nextSibling;while(r&&r.nodeType!=1)r=r.nextSibling;if(r)r.style.display=r.style.display=='none'?'':'none';" &
                If(IsMaster, String.Format("var f=document.getElementById('{0}_expanded');f.value=r.style.display==''?f.value+'{1};':f.value.replace(';{1};',';');", OwnerGrid.ClientID, item.ItemIndex), "") & "return false;"">+</a>"
            item.Cells.Add(cell)
        End Sub

        Private Sub AddDataItem(ByVal item As GridDataItem, ByVal row As Object)
            item.CssClass = If(item.ItemIndex Mod 2 = 0, "rgRow", "rgAltRow")
            AddExpandCell(item, True)
            For Each c As GridColumn In Columns
                Dim cell As TableCell = NewCell(c)
                item.Cells.Add(cell)
                item.CellsByName(c.UniqueName) = cell
                If item.IsInEditMode AndAlso Not TypeOf c Is GridEditCommandColumn Then
                    Dim ed As GridColumnEditorBase = c.CreateEditor(cell, GridTableView.FieldValue(row, c.ValueField))
                    If ed IsNot Nothing Then item.EditManager.Editors(c.UniqueName) = ed
                Else
                    c.InitializeCell(cell, item)
                End If
            Next
            Items.Add(item)
            Controls.Add(item)
            OwnerGrid.RaiseItemCreated(item)
            If Not item.IsInEditMode Then
                For Each c As GridColumn In Columns
                    If c.ValueField > "" Then c.BindCell(item.CellsByName(c.UniqueName), GridTableView.FieldValue(row, c.ValueField))
                Next
            End If
            OwnerGrid.RaiseItemDataBound(item)
        End Sub

        ''' <summary>The edit form: a label and an editor for each edited column, and the update and cancel buttons.</summary>
        Private Sub AddEditForm(ByVal item As GridEditFormItem, ByVal row As Object)
            Dim cell As New TableCell With {.ColumnSpan = Math.Max(1, VisibleColumnCount())}
            item.Cells.Add(cell)
            Dim form As New Table
            cell.Controls.Add(form)
            Dim perRow As Integer = Math.Max(1, EditFormSettings.ColumnNumber), formRow As TableRow = Nothing, n As Integer = 0
            Dim editColumn As GridEditCommandColumn = Nothing
            For Each c As GridColumn In Columns
                If TypeOf c Is GridEditCommandColumn Then editColumn = CType(c, GridEditCommandColumn)
                If Not c.Visible OrElse c.ValueField = "" Then Continue For
                If n Mod perRow = 0 Then
                    formRow = New TableRow
                    form.Rows.Add(formRow)
                End If
                n += 1
                formRow.Cells.Add(New TableCell With {.Text = c.HeaderText})
                Dim editorCell As New TableCell
                formRow.Cells.Add(editorCell)
                item.CellsByName(c.UniqueName) = editorCell
                Dim ed As GridColumnEditorBase = c.CreateEditor(editorCell, GridTableView.FieldValue(row, c.ValueField))
                If ed IsNot Nothing Then item.EditManager.Editors(c.UniqueName) = ed
            Next
            If editColumn Is Nothing Then editColumn = New GridEditCommandColumn With {.ButtonType = GridButtonColumnType.PushButton}
            Dim buttons As New Panel
            cell.Controls.Add(buttons)
            Dim isInsert As Boolean = item.ItemIndex < 0
            buttons.Controls.Add(editColumn.NewButton(If(isInsert, "PerformInsert", "Update"), If(isInsert, "Insert", "Update"), If(isInsert, editColumn.InsertImageUrl, editColumn.UpdateImageUrl)))
            buttons.Controls.Add(editColumn.NewButton("Cancel", "Cancel", editColumn.CancelImageUrl))
            Controls.Add(item)
            OwnerGrid.RaiseItemCreated(item)
            OwnerGrid.RaiseItemDataBound(item)
        End Sub

        Private Sub AddCommandItem(ByVal id As String)
            Dim item As New GridCommandItem(Me) With {.ID = id, .CssClass = "rgCommandRow"}
            Dim cell As New TableCell With {.ColumnSpan = Math.Max(1, VisibleColumnCount())}
            item.Cells.Add(cell)
            cell.Controls.Add(New LinkButton With {.CommandName = "InitInsert", .Text = "Add new record"})
            cell.Controls.Add(New LiteralControl(" "))
            cell.Controls.Add(New LinkButton With {.CommandName = "RebindGrid", .Text = "Refresh"})
            Controls.Add(item)
            OwnerGrid.RaiseItemCreated(item)
        End Sub

        Private Sub AddPager(ByVal id As String)
            Dim item As New GridPagerItem(Me) With {.ID = id, .CssClass = "rgPager"}
            Dim cell As New TableCell With {.ColumnSpan = Math.Max(1, VisibleColumnCount())}
            item.Cells.Add(cell)
            If PagerStyle.Mode <> GridPagerMode.NumericPages Then cell.Controls.Add(New LinkButton With {.CommandName = "Page", .CommandArgument = "Prev", .Text = "&lt;"})
            If PagerStyle.Mode <> GridPagerMode.NextPrev Then
                For p As Integer = 1 To PageCount
                    cell.Controls.Add(New LiteralControl(" "))
                    If p = CurrentPageIndex + 1 Then
                        cell.Controls.Add(New LiteralControl("<b>" & p & "</b>"))
                    Else
                        cell.Controls.Add(New LinkButton With {.CommandName = "Page", .CommandArgument = CStr(p), .Text = CStr(p)})
                    End If
                Next
            End If
            cell.Controls.Add(New LiteralControl(" "))
            If PagerStyle.Mode <> GridPagerMode.NumericPages Then cell.Controls.Add(New LinkButton With {.CommandName = "Page", .CommandArgument = "Next", .Text = "&gt;"})
            Controls.Add(item)
            OwnerGrid.RaiseItemCreated(item)
        End Sub

        Private Sub AddHeader()
            Dim item As New GridHeaderItem(Me) With {.ID = "hdr"}
            AddExpandCell(item, False)
            For Each c As GridColumn In Columns
                Dim cell As New TableHeaderCell With {.Text = c.HeaderText, .Visible = c.Visible}
                cell.ApplyStyle(c.HeaderStyle)
                item.Cells.Add(cell)
                item.CellsByName(c.UniqueName) = cell
            Next
            Controls.Add(item)
            OwnerGrid.RaiseItemCreated(item)
        End Sub

    End Class

End Namespace
