' Replacement for Telerik UI for ASP.NET AJAX, which no registry serves: the grid's columns, with
' only the members that the project calls. Each column fills its cell of a data row, makes the
' editor of an edited row and reads the edited value back.
Imports System.Web.UI.HtmlControls

Namespace Telerik.Web.UI

    ''' <summary>
    ''' Imitates the Telerik grid's columns for a table view that builds its rows.
    ''' GridColumnCollection.Add sets each column's OwnerTableView, and the drop-down column needs
    ''' it to reach the grid's DataSet for its list rows. BindCell writes values through ValueText.
    ''' Each CreateEditor returns an editor whose Value reads its control back, and GridEditManager
    ''' keeps these editors by unique name.
    ''' </summary>
    Public Enum GridButtonColumnType
        LinkButton
        ImageButton
        PushButton
    End Enum

    Public Enum GridConfirmDialogType
        Classic
        RadWindow
    End Enum

    Public Enum GridDropDownColumnControlType
        RadComboBox
        DropDownList
    End Enum

    Public Enum GridDateTimeColumnPickerType
        None
        DatePicker
        DateTimePicker
        TimePicker
    End Enum

    ''' <summary>A column of a grid's table view.</summary>
    Public MustInherit Class GridColumn
        Public Property UniqueName As String = ""
        Public Property HeaderText As String = ""
        Public Property Visible As Boolean = True
        Public Property Groupable As Boolean = True
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
        Public Property OwnerTableView As GridTableView

        ''' <summary>The data field whose value the column shows; "" for a command column.</summary>
        Friend Overridable ReadOnly Property ValueField As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>Puts the controls of a data row's cell (buttons, check box) into the cell.</summary>
        Friend Overridable Sub InitializeCell(ByVal cell As TableCell, ByVal item As GridItem)
        End Sub

        ''' <summary>Shows the row's value in the cell.</summary>
        Friend Overridable Sub BindCell(ByVal cell As TableCell, ByVal value As Object)
        End Sub

        ''' <summary>Puts the editor of an edited row into the cell; Nothing for a column that is not edited.</summary>
        Friend Overridable Function CreateEditor(ByVal cell As TableCell, ByVal value As Object) As GridColumnEditorBase
            Return Nothing
        End Function

        Friend Shared Function ValueText(ByVal value As Object, ByVal format As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return "&nbsp;"
            If format > "" Then Return String.Format(format, value)
            Return value.ToString
        End Function
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn
        Public Property DataField As String = ""
        Public Property DataFormatString As String = ""

        Friend Overrides ReadOnly Property ValueField As String
            Get
                Return DataField
            End Get
        End Property

        Friend Overrides Sub BindCell(ByVal cell As TableCell, ByVal value As Object)
            cell.Text = ValueText(value, DataFormatString)
        End Sub

        Friend Overrides Function CreateEditor(ByVal cell As TableCell, ByVal value As Object) As GridColumnEditorBase
            Dim tb As New TextBox With {.ID = "TB_" & UniqueName}
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then tb.Text = String.Format(If(DataFormatString > "", DataFormatString, "{0}"), value)
            cell.Controls.Add(tb)
            Return New GridTextBoxColumnEditor(tb)
        End Function
    End Class

    Public Class GridDateTimeColumn
        Inherits GridBoundColumn
        ''' <summary>
        ''' PickerType and MinDate are only stored: this stub edits the date in the plain text box
        ''' inherited from GridBoundColumn, unlike Telerik, which shows a date picker.
        ''' </summary>
        Public Property PickerType As GridDateTimeColumnPickerType = GridDateTimeColumnPickerType.DatePicker
        Public Property MinDate As Date
    End Class

    Public Class GridCheckBoxColumn
        Inherits GridColumn
        Public Property DataField As String = ""

        Friend Overrides ReadOnly Property ValueField As String
            Get
                Return DataField
            End Get
        End Property

        Friend Overrides Sub InitializeCell(ByVal cell As TableCell, ByVal item As GridItem)
            cell.Controls.Add(New CheckBox With {.Enabled = False})
        End Sub

        Friend Overrides Sub BindCell(ByVal cell As TableCell, ByVal value As Object)
            CType(cell.Controls(0), CheckBox).Checked = ToBoolean(value)
        End Sub

        Friend Overrides Function CreateEditor(ByVal cell As TableCell, ByVal value As Object) As GridColumnEditorBase
            Dim cb As New CheckBox With {.ID = "CB_" & UniqueName, .Checked = ToBoolean(value)}
            cell.Controls.Add(cb)
            Return New GridCheckBoxColumnEditor(cb)
        End Function

        Friend Shared Function ToBoolean(ByVal value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            If TypeOf value Is Boolean Then Return CBool(value)
            Dim d As Double
            If Double.TryParse(value.ToString, d) Then Return d <> 0
            Return String.Equals(value.ToString, "True", StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class GridDropDownColumn
        Inherits GridColumn
        Public Property DataField As String = ""
        Public Property ListDataMember As String = ""
        Public Property ListValueField As String = ""
        Public Property ListTextField As String = ""
        ''' <summary>
        ''' DropDownControlType is ignored: the editor is always an ASP.NET DropDownList, unlike
        ''' Telerik, where the RadComboBox setting gives a combo box.
        ''' </summary>
        Public Property DropDownControlType As GridDropDownColumnControlType

        Friend Overrides ReadOnly Property ValueField As String
            Get
                Return DataField
            End Get
        End Property

        ''' <summary>The list's rows: the table ListDataMember of the grid's data set.</summary>
        Private Function ListRows() As IEnumerable(Of DataRow)
            Dim ds As DataSet = TryCast(OwnerTableView.OwnerGrid.DataSource, DataSet)
            If ds Is Nothing OrElse Not ds.Tables.Contains(ListDataMember) Then Return New DataRow() {}
            Return ds.Tables(ListDataMember).Rows.Cast(Of DataRow)()
        End Function

        Friend Overrides Sub BindCell(ByVal cell As TableCell, ByVal value As Object)
            Dim text As String = ValueText(value, "")
            For Each r As DataRow In ListRows()
                If String.Equals(CStr(r(ListValueField)), CStr(If(IsDBNull(value), "", value))) Then text = CStr(r(ListTextField))
            Next
            cell.Text = text
        End Sub

        Friend Overrides Function CreateEditor(ByVal cell As TableCell, ByVal value As Object) As GridColumnEditorBase
            Dim dd As New DropDownList With {.ID = "DD_" & UniqueName}
            For Each r As DataRow In ListRows()
                dd.Items.Add(New ListItem(CStr(r(ListTextField)), CStr(r(ListValueField))))
            Next
            If value IsNot Nothing AndAlso dd.Items.FindByValue(value.ToString) IsNot Nothing Then dd.SelectedValue = value.ToString
            cell.Controls.Add(dd)
            Return New GridDropDownListColumnEditor(dd)
        End Function
    End Class

    Public Class GridButtonColumn
        Inherits GridColumn
        Public Property CommandName As String = ""
        Public Property Text As String = ""
        Public Property ButtonType As GridButtonColumnType
        Public Property ImageUrl As String = ""
        Public Property ConfirmText As String = ""
        ''' <summary>
        ''' ConfirmDialogType, ConfirmDialogHeight and ConfirmDialogWidth are only stored. The
        ''' confirmation always uses the browser's confirm box, unlike Telerik, which can show it in
        ''' a RadWindow.
        ''' </summary>
        Public Property ConfirmDialogType As GridConfirmDialogType
        Public Property ConfirmDialogHeight As Unit
        Public Property ConfirmDialogWidth As Unit

        Friend Overrides Sub InitializeCell(ByVal cell As TableCell, ByVal item As GridItem)
            Dim confirm As String = If(ConfirmText > "", String.Format("if(!confirm('{0}'))return false;", ConfirmText.Replace("'", "\'")), "")
            Select Case ButtonType
                Case GridButtonColumnType.ImageButton
                    cell.Controls.Add(New ImageButton With {.CommandName = CommandName, .ImageUrl = ImageUrl, .ToolTip = Text, .AlternateText = Text, .OnClientClick = confirm})
                Case GridButtonColumnType.PushButton
                    cell.Controls.Add(New Button With {.CommandName = CommandName, .Text = Text, .OnClientClick = confirm})
                Case Else
                    cell.Controls.Add(New LinkButton With {.CommandName = CommandName, .Text = Text, .OnClientClick = confirm})
            End Select
        End Sub
    End Class

    Public Class GridEditCommandColumn
        Inherits GridColumn
        Public Property ButtonType As GridButtonColumnType
        Public Property EditText As String = "Edit"
        Public Property EditImageUrl As String = ""
        Public Property InsertImageUrl As String = ""
        Public Property UpdateImageUrl As String = ""
        Public Property CancelImageUrl As String = ""

        Friend Overrides Sub InitializeCell(ByVal cell As TableCell, ByVal item As GridItem)
            If item.IsInEditMode Then
                Dim isInsert As Boolean = item.ItemIndex < 0
                cell.Controls.Add(NewButton(If(isInsert, "PerformInsert", "Update"), If(isInsert, "Insert", "Update"), If(isInsert, InsertImageUrl, UpdateImageUrl)))
                cell.Controls.Add(NewButton("Cancel", "Cancel", CancelImageUrl))
            Else
                cell.Controls.Add(NewButton("Edit", EditText, EditImageUrl))
            End If
        End Sub

        Friend Function NewButton(ByVal command As String, ByVal text As String, ByVal image As String) As WebControl
            If ButtonType = GridButtonColumnType.ImageButton Then Return New ImageButton With {.CommandName = command, .ImageUrl = image, .ToolTip = text, .AlternateText = text}
            If ButtonType = GridButtonColumnType.PushButton Then Return New Button With {.CommandName = command, .Text = text}
            Return New LinkButton With {.CommandName = command, .Text = text}
        End Function
    End Class

    ''' <summary>
    ''' In this stub the column renders no drag handle and gives no row dragging, unlike Telerik.
    ''' </summary>
    Public Class GridDragDropColumn
        Inherits GridColumn
    End Class

    ''' <summary>The columns of a table view.</summary>
    Public Class GridColumnCollection
        Implements IEnumerable(Of GridColumn)
        Private ReadOnly pOwner As GridTableView
        Private ReadOnly pList As New List(Of GridColumn)

        Friend Sub New(ByVal owner As GridTableView)
            pOwner = owner
        End Sub

        Public Sub Add(ByVal column As GridColumn)
            column.OwnerTableView = pOwner
            pList.Add(column)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return pList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GridColumn
            Get
                Return pList(index)
            End Get
        End Property

        ''' <summary>The column of that unique name, or Nothing.</summary>
        Public Function FindByUniqueNameSafe(ByVal uniqueName As String) As GridColumn
            Return pList.Find(Function(c) c.UniqueName = uniqueName)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of GridColumn) Implements IEnumerable(Of GridColumn).GetEnumerator
            Return pList.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pList.GetEnumerator
        End Function
    End Class

    ''' <summary>The editor of a column in an edited row.</summary>
    Public MustInherit Class GridColumnEditorBase
        Friend MustOverride ReadOnly Property Value As Object
    End Class

    Public Class GridTextBoxColumnEditor
        Inherits GridColumnEditorBase
        Public ReadOnly Property TextBoxControl As TextBox
        Friend Sub New(ByVal tb As TextBox)
            TextBoxControl = tb
        End Sub
        Friend Overrides ReadOnly Property Value As Object
            Get
                Return TextBoxControl.Text
            End Get
        End Property
    End Class

    Public Class GridCheckBoxColumnEditor
        Inherits GridColumnEditorBase
        Public ReadOnly Property CheckBoxControl As CheckBox
        Friend Sub New(ByVal cb As CheckBox)
            CheckBoxControl = cb
        End Sub
        Friend Overrides ReadOnly Property Value As Object
            Get
                Return CheckBoxControl.Checked
            End Get
        End Property
    End Class

    Public Class GridDropDownListColumnEditor
        Inherits GridColumnEditorBase
        Public ReadOnly Property DropDownListControl As DropDownList
        Friend Sub New(ByVal dd As DropDownList)
            DropDownListControl = dd
        End Sub
        Friend Overrides ReadOnly Property Value As Object
            Get
                Return DropDownListControl.SelectedValue
            End Get
        End Property
    End Class

    ''' <summary>The editors of an edited row, by column.</summary>
    Public Class GridEditManager
        Friend ReadOnly Editors As New Dictionary(Of String, GridColumnEditorBase)

        Public Function GetColumnEditor(ByVal uniqueName As String) As GridColumnEditorBase
            Dim ed As GridColumnEditorBase = Nothing
            Editors.TryGetValue(uniqueName, ed)
            Return ed
        End Function
    End Class

End Namespace
