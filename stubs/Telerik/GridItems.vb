' Replacement for Telerik UI for ASP.NET AJAX, which no registry serves: the rows of the grid.
' Each row is a naming container, so that the controls in its cells keep the same names from one
' request to the next, and it hands the commands of its buttons to the grid.

Namespace Telerik.Web.UI

    ''' <summary>A row of a grid's table view.</summary>
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer

        Public ReadOnly Property OwnerTableView As GridTableView
        Public ReadOnly Property ItemIndex As Integer
        Public Property DataItem As Object
        Friend ReadOnly CellsByName As New Dictionary(Of String, TableCell)

        Friend Sub New(ByVal owner As GridTableView, ByVal index As Integer)
            OwnerTableView = owner
            ItemIndex = index
        End Sub

        Public Overridable ReadOnly Property IsInEditMode As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Whether the row's detail tables are shown.</summary>
        Public Property Expanded As Boolean

        ''' <summary>A button's command in the row becomes the grid's ItemCommand.</summary>
        Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal args As EventArgs) As Boolean
            If TypeOf args Is CommandEventArgs Then
                OwnerTableView.OwnerGrid.HandleCommand(Me, source, CType(args, CommandEventArgs))
                Return True
            End If
            Return False
        End Function
    End Class

    ''' <summary>A row that has editors when it is edited.</summary>
    Public Class GridEditableItem
        Inherits GridItem
        Public ReadOnly Property EditManager As New GridEditManager
        Friend InEdit As Boolean

        Friend Sub New(ByVal owner As GridTableView, ByVal index As Integer)
            MyBase.New(owner, index)
        End Sub

        Public Overrides ReadOnly Property IsInEditMode As Boolean
            Get
                Return InEdit
            End Get
        End Property

        ''' <summary>The cell of the column of that unique name.</summary>
        Default Public ReadOnly Property Item(ByVal columnUniqueName As String) As TableCell
            Get
                Dim c As TableCell = Nothing
                CellsByName.TryGetValue(columnUniqueName, c)
                Return c
            End Get
        End Property
    End Class

    ''' <summary>A row of data.</summary>
    Public Class GridDataItem
        Inherits GridEditableItem
        Friend Sub New(ByVal owner As GridTableView, ByVal index As Integer)
            MyBase.New(owner, index)
        End Sub
    End Class

    ''' <summary>The new row of an in-place insert.</summary>
    Public Class GridDataInsertItem
        Inherits GridDataItem
        Friend Sub New(ByVal owner As GridTableView)
            MyBase.New(owner, -1)
        End Sub
    End Class

    ''' <summary>The edit form below an edited row (EditMode EditForms).</summary>
    Public Class GridEditFormItem
        Inherits GridEditableItem
        Friend Sub New(ByVal owner As GridTableView, ByVal index As Integer)
            MyBase.New(owner, index)
            InEdit = True
        End Sub
    End Class

    ''' <summary>The edit form of a new row.</summary>
    Public Class GridEditFormInsertItem
        Inherits GridEditFormItem
        Friend Sub New(ByVal owner As GridTableView)
            MyBase.New(owner, -1)
        End Sub
    End Class

    ''' <summary>The command row above or below the rows; its first control holds its content.</summary>
    Public Class GridCommandItem
        Inherits GridItem
        Friend Sub New(ByVal owner As GridTableView)
            MyBase.New(owner, -1)
        End Sub
    End Class

    Public Class GridHeaderItem
        Inherits GridItem
        Friend Sub New(ByVal owner As GridTableView)
            MyBase.New(owner, -1)
        End Sub
    End Class

    Public Class GridPagerItem
        Inherits GridItem
        Friend Sub New(ByVal owner As GridTableView)
            MyBase.New(owner, -1)
        End Sub
    End Class

    ''' <summary>The row that holds a row's detail tables.</summary>
    Public Class GridNestedViewItem
        Inherits GridItem
        Friend ParentItem As GridDataItem
        Friend Sub New(ByVal owner As GridTableView, ByVal parent As GridDataItem)
            MyBase.New(owner, parent.ItemIndex)
            ParentItem = parent
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            If Not ParentItem.Expanded Then Style("display") = "none"
            MyBase.Render(writer)
        End Sub
    End Class

    Public Class GridDataItemCollection
        Inherits List(Of GridDataItem)
    End Class

    ''' <summary>The key values of the rows, by row index.</summary>
    Public Class GridDataKeyArray
        Inherits List(Of Hashtable)
    End Class

End Namespace
