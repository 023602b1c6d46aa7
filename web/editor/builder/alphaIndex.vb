Namespace ASP

    ''' <summary>
    ''' The alphabetical index of the editor's lists: a link for each letter (and one for all) that
    ''' opens the page again with ?alphaIndex=LETTER.
    ''' </summary>
    Public Class editor_builder_alphaindex_ascx
        Inherits System.Web.UI.UserControl

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim current As String = Request.QueryString("alphaIndex")
            writer.Write("<div class=""alphaIndex"">")
            For Each letter As String In New String() {""}.Concat(Enumerable.Range(AscW("A"c), 26).Select(Function(c) ChrW(c).ToString))
                writer.Write(If(letter = If(current, ""), "<b>{1}</b> ", "<a href=""?alphaIndex={0}"">{1}</a> "), letter, If(letter = "", "*", letter))
            Next
            writer.Write("</div>")
        End Sub

    End Class

End Namespace
