' Shared helpers for Telerik web controls and for sample data. DataBase builds an in-memory
' DataTable of three customer rows, and a private helper fills each row by column name.
' DropDownTree finds a node by value with a recursive walk of the embedded tree, then copies that
' value onto the drop-down that owns the tree. RadComboBox reads the selected item's value or
' text, returning Nothing when no item is selected, and selects an item by its value.
Imports System.Data
Imports Telerik.Web.UI

#Region "Ajax"
Public Class Ajax

End Class
#End Region 'Ajax

#Region "DataBase"
Public Class DataBase

#Region "DataTable"
    ''' <summary>
    ''' Each call returns a new table. The five columns must be added before the rows, because
    ''' addDbRow1 writes cells by these column names.
    ''' </summary>
    Public Shared Function dbTable1() As DataTable
        Dim dbTable As New DataTable
        dbTable.Columns.Add(New DataColumn("GUID", GetType(String)))
        dbTable.Columns.Add(New DataColumn("CuNr", GetType(String)))
        dbTable.Columns.Add(New DataColumn("Company", GetType(String)))
        dbTable.Columns.Add(New DataColumn("Firstname", GetType(String)))
        dbTable.Columns.Add(New DataColumn("Lastname", GetType(String)))

        addDbRow1(dbTable, "GUID1", "1234-56789", "Alpha Company Ltd.", "Alpha", "Schnick")
        addDbRow1(dbTable, "GUID2", "1234-45678", "Beta Company Ltd.", "Beta", "Schnack")
        addDbRow1(dbTable, "GUID3", "1234-12548", "Gamma Company Ltd.", "Gamma", "Schnuck")
        Return dbTable
    End Function

    Private Shared Sub addDbRow1(ByRef dTable As DataTable, GUID As String, CuNr As String, Company As String, Firstname As String, Lastname As String)
        ' NewRow gives a row with the table's schema but does not attach it. The Rows.Add call at
        ' the end attaches it.
        Dim dRow As DataRow = dTable.NewRow()
        dRow.Item("GUID") = GUID
        dRow.Item("CuNr") = CuNr
        dRow.Item("Company") = Company
        dRow.Item("Firstname") = Firstname
        dRow.Item("Lastname") = Lastname
        dTable.Rows.Add(dRow)
    End Sub
#End Region
End Class
#End Region 'DataBase

#Region "DropDownTree"
Public Class DropDownTree

    Public Shared Sub SetSelectedItem(value As String, dropDownTree As RadDropDownTree)
        Dim radTreeView As RadTreeView = dropDownTree.EmbeddedTree
        SelectTreeNode(value, radTreeView.Nodes)
    End Sub

    Private Shared Sub SelectTreeNode(value As String, nodes As RadTreeNodeCollection)
        ' The walk is depth-first and does not stop early, so every node with a matching value is
        ' selected. The children of a matched node are not searched.
        For Each node As RadTreeNode In nodes
            If node.Value = value Then
                node.Selected = True
                ' The matched node stays collapsed while its ancestors are expanded, so the node
                ' is visible without its subtree opening.
                node.Expanded = False
                node.ExpandParentNodes()
                Dim dropDownTree = TryCast(node.TreeView.NamingContainer, RadDropDownTree)
                ' The drop-down is found through the tree's naming container so that its
                ' SelectedValue matches the selected node.
                dropDownTree.SelectedValue = value
            Else
                SelectTreeNode(value, node.Nodes)
            End If
        Next
    End Sub
End Class
#End Region 'DropDownTree

#Region "RadComboBox"
Public Class RadComboBox
    Public Shared Function GetSelectedValue(radCombo As Telerik.Web.UI.RadComboBox) As Object
        Dim selectedVal As Object = Nothing
        Dim selectedItem As Telerik.Web.UI.RadComboBoxItem = radCombo.SelectedItem

        ' When no item is selected, the result stays Nothing, and callers must allow for that.
        If selectedItem IsNot Nothing Then
            selectedVal = selectedItem.Value
        End If

        Return selectedVal
    End Function

    Public Shared Function GetSelectedText(radCombo As Telerik.Web.UI.RadComboBox) As Object
        Dim selectedText As Object = Nothing
        Dim selectedItem As Telerik.Web.UI.RadComboBoxItem = radCombo.SelectedItem

        If selectedItem IsNot Nothing Then
            selectedText = selectedItem.Text
        End If

        Return selectedText
    End Function

    Public Shared Sub SetSelectedItemList(ByRef radCombo As Telerik.Web.UI.RadComboBox, value As Object)
        Dim selectedItem As Telerik.Web.UI.RadComboBoxItem = Nothing
        selectedItem = radCombo.FindItemByValue(CStr(value))
        ' If no item has the value, the combo box is left unchanged.
        If Not selectedItem Is Nothing Then
            selectedItem.Selected = True
        End If
    End Sub
End Class
#End Region 'RadComboBox

 
