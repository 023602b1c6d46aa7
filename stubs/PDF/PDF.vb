' Stand-in for the HTML-to-PDF renderer: it writes the text of the layout's header and content
' (the HTML's tags dropped, a line for each row, paragraph or break) into a plain, valid PDF.
' Compiled into the helper library (lib/AutoprovHelpers.vbproj).
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace HelpersObnorelPublic

    Public Class PDF

        Public Class Block
            Public Property Content As String = ""
            Public Property Show As Boolean = True
            Public Property ShowOnEveryPage As Boolean
            Public Property Height As Double
            Public Property AddBlankPageForDuplex As Boolean
        End Class

        Public Class PdfLayout
            Public ReadOnly Property CSS As New Block
            Public ReadOnly Property Header As New Block
            Public ReadOnly Property Footer As New Block
            Public ReadOnly Property Content As New Block
        End Class

        ''' <summary>The layout of the next document.</summary>
        Public Shared ReadOnly Property Layout As New PdfLayout

        Private Shared Function TextLines(ByVal html As String) As List(Of String)
            Dim t As String = Regex.Replace(If(html, ""), "</tr>|<br\s*/?>|</p>|</div>", vbLf, RegexOptions.IgnoreCase)
            t = Regex.Replace(t, "</td>|</th>", "   ", RegexOptions.IgnoreCase)
            t = Web.HttpUtility.HtmlDecode(Regex.Replace(t, "<[^>]*>", ""))
            Return t.Split(ControlChars.Lf).Select(Function(l) Regex.Replace(l, "[ \t\r]+", " ").Trim).Where(Function(l) l > "").ToList
        End Function

        ''' <summary>The PDF of the layout: the header's text on the first page (or every page), then the content's text.</summary>
        Public Shared Function PrintPDF() As Byte()
            Const perPage As Integer = 60
            Dim header As List(Of String) = If(Layout.Header.Show, TextLines(Layout.Header.Content), New List(Of String))
            Dim lines As List(Of String) = TextLines(Layout.Content.Content)
            Dim pages As New List(Of List(Of String))
            Dim page As New List(Of String)(header)
            For Each l As String In lines
                If page.Count >= perPage Then
                    pages.Add(page)
                    page = If(Layout.Header.ShowOnEveryPage, New List(Of String)(header), New List(Of String))
                End If
                page.Add(l)
            Next
            pages.Add(page)
            If Layout.Content.AddBlankPageForDuplex AndAlso pages.Count Mod 2 = 1 AndAlso pages.Count > 1 Then pages.Add(New List(Of String))

            Dim latin1 As Encoding = Encoding.GetEncoding("ISO-8859-1")
            Dim objects As New List(Of String)
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>")
            objects.Add("<< /Type /Pages /Kids [" & String.Join(" ", pages.Select(Function(p, i) (4 + 2 * i) & " 0 R")) & "] /Count " & pages.Count & " >>")
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            For Each p As List(Of String) In pages
                Dim stream As New StringBuilder("BT /F1 10 Tf 40 800 Td 12 TL" & vbLf)
                For Each l As String In p
                    stream.Append("(").Append(l.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")).Append(") Tj T*").Append(vbLf)
                Next
                stream.Append("ET")
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (objects.Count + 2) & " 0 R >>")
                objects.Add("<< /Length " & latin1.GetByteCount(stream.ToString) & " >>" & vbLf & "stream" & vbLf & stream.ToString & vbLf & "endstream")
            Next
            Using ms As New MemoryStream
                Dim write As Action(Of String) = Sub(s) ms.Write(latin1.GetBytes(s), 0, latin1.GetByteCount(s))
                Dim offsets As New List(Of Long)
                write("%PDF-1.4" & vbLf)
                For i As Integer = 0 To objects.Count - 1
                    offsets.Add(ms.Position)
                    write((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
                Next
                Dim xref As Long = ms.Position
                write("xref" & vbLf & "0 " & (objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each o As Long In offsets
                    write(o.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                write("trailer" & vbLf & "<< /Size " & (objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF")
                Return ms.ToArray
            End Using
        End Function

    End Class

End Namespace
