' Registers a startup script with a drop handler that cancels a row drag in the grid with the
' given client ID unless the drop target lies inside that grid. isChildOf walks from the target
' element up through its ancestors, accepting any whose id contains the grid's ID as a substring,
' e.g. "RadGrid1_ctl00__3" for "RadGrid1".
Imports System.Text
Imports HelpersObnorelPublic

Partial Public Class Scripts
  Public Class RadGrid
    Public Shared Sub RowsDragAndDrop(gridClientID As String)
      Dim theScript As New StringBuilder
      theScript.Append(" function onRowDropping(sender, args) {")
      ' Only drags that start from this grid are checked; drops from other grids pass untouched.
      theScript.Append("     if (sender.get_id() == '" & gridClientID & "') {")
      theScript.Append("         var node = args.get_destinationHtmlElement();")
      theScript.Append("         if(!isChildOf('" & gridClientID & "', node)) {")
      theScript.Append("             args.set_cancel(true);")
      theScript.Append("         }")
      theScript.Append("     }")
      theScript.Append(" }")

      theScript.Append(" function isChildOf(parentId, element) {")
      theScript.Append("     while(element) {")
      theScript.Append("         if (element.id && element.id.indexOf(parentId) > -1) {")
      theScript.Append("             return true;")
      theScript.Append("         }")
      theScript.Append("         element = element.parentNode;")
      theScript.Append("     }")
      theScript.Append("     return false;")
      theScript.Append(" }")
      HelpersObnorelPublic.Scripts.RegStartupScript(theScript.ToString, "")
    End Sub
  End Class
End Class
