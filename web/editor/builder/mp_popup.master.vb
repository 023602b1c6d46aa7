Imports Telerik.Web.UI

''' <summary>The master page of the editor's pop-up pages: the form, the script and Ajax managers, the content.</summary>
Public Class editor_builder_mp_popup
    Inherits System.Web.UI.MasterPage

    Protected WithEvents sm As ScriptManager
    Protected WithEvents rAjaxManager As RadAjaxManager
    Protected WithEvents rAjaxLoadPanel As RadAjaxLoadingPanel
    Protected WithEvents rAjaxLoadPanelSmall As RadAjaxLoadingPanel
    Protected WithEvents rWinManager As RadWindowManager
    Protected WithEvents hid_AjaxRequestArgs As HiddenField
    Protected WithEvents hid_update As HiddenField
    Protected WithEvents cph_01 As ContentPlaceHolder

End Class
