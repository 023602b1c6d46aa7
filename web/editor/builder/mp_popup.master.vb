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

    ''' <summary>The client functions that the pages' scripts call: radWin_Open, akDialogShow, String.format and showInfobox(text, type, milliseconds).</summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        HelpersLanbeVia.RadWindow.SetOpenWindowScript()
        HelpersObnorelPublic.Notification.DialogBox.InitDialogBox()
        HelpersObnorelPublic.Scripts.RegisterClientScriptBlock(
            "String.prototype.format=function(){var a=arguments;return this.replace(/\{(\d+)\}/g,function(m,i){return a[i]===undefined?m:a[i];});};" &
            "function showInfobox(text,type,milliseconds){var b=$('<div></div>').text(text).css({position:'fixed',top:10,right:10,padding:8,zIndex:10000," &
            "background:type==1?'#f8d7da':'#d4edda',border:'solid 1px gray'}).appendTo('body');setTimeout(function(){b.remove();},milliseconds||5000);}", "js_master")
    End Sub

End Class
