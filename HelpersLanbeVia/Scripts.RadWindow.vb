' Builds the onclick JavaScript that opens a page in the shared RadWindow through radWin_Open,
' resolving the URL against the current page.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Partial Public Class Scripts
  Public Class RadWindow
    Public Shared Function OpenWindow(URL As String, windowTitle As String,
                             Optional width As String = "",
                             Optional height As String = "",
                             Optional AjaxRequestArgs As HiddenField = Nothing,
                             Optional WindowOpener As WebControls.WebControl = Nothing,
                             Optional AnchorObj_clientID As String = "") As Object
      Dim theScript As New StringBuilder
      ' Quotes are removed because the title is placed inside a single-quoted JavaScript literal.
      windowTitle = Replace(windowTitle, """", "")
      windowTitle = Replace(windowTitle, "'", "")
      ' The opener's UniqueID is written to the hidden field on the client before opening, but
      ' only when both the field and the opener are given.
      If AjaxRequestArgs IsNot Nothing And WindowOpener IsNot Nothing Then
        theScript.AppendFormat("$('#{0}').val('{1}');", AjaxRequestArgs.ClientID, WindowOpener.UniqueID)
      End If
      theScript.Append("radWin_Open(")
      theScript.AppendFormat("'{0}',", CType(HttpContext.Current.Handler, Page).ResolveUrl(URL))
      theScript.AppendFormat("'{0}',", windowTitle)
      ' Empty sizes become JavaScript null, so radWin_Open applies its defaults. Any non-empty
      ' text, including "0", is emitted as is.
      theScript.AppendFormat("{0},", IIf(width > "", width, "null"))
      theScript.AppendFormat("{0},", IIf(height > "", height, "null"))
      theScript.AppendFormat("{0}", IIf(AnchorObj_clientID > "",
                                               String.Format("$('#{0}')", AnchorObj_clientID),
                                               "null"))
      theScript.Append(");")
      theScript.Append("return false;")
      Return theScript.ToString
    End Function
  End Class
End Class
