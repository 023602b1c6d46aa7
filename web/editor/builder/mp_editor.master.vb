''' <summary>The master page of the editor's pages: the same as the pop-up pages'.</summary>
Public Class editor_builder_mp_editor
    Inherits editor_builder_mp_popup
End Class
