''' <summary>The page temp_dev/xxxxxxx.aspx: its markup only (tabs and tables whose rows can be dragged).</summary>
Public Class temp_dev_xxxxxxx
    Inherits System.Web.UI.Page
End Class
