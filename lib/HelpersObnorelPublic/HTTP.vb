Namespace HelpersObnorelPublic

    Public Class HTTP

        ''' <summary>The names under which the pages ask for a download; all give the same download.</summary>
        Public Enum ResponseType
            DownloadBinary
            binary
            ResponseTypeDownload
            attachement
        End Enum

        ''' <summary>
        ''' Sends the bytes as a file download (the content type from the file name where none is
        ''' given, or shown inline) and, with endResponse, ends the response.
        ''' </summary>
        Public Shared Sub ResponseBYTE(ByVal data As Byte(), ByVal fileName As String, ByVal type As ResponseType, Optional ByVal contentType As String = Nothing,
                                       Optional ByVal openInline As Boolean = False, Optional ByVal endResponse As Boolean = True)
            Dim r As HttpResponse = HttpContext.Current.Response
            r.Clear()
            r.ContentType = If(contentType, MimeMapping.GetMimeMapping(fileName))
            r.AddHeader("Content-Disposition", String.Format("{0}; filename=""{1}""", If(openInline, "inline", "attachment"), fileName))
            r.BinaryWrite(data)
            If endResponse Then r.End()
        End Sub

        ''' <summary>
        ''' Puts the host that the browser asked for (the HTTP_HOST header) into an URL built from the
        ''' request, so that a redirect behind a proxy goes back to the browser's host.
        ''' </summary>
        Public Shared Function Replace_HTTP_HOST(ByVal url As String) As String
            Dim c As HttpContext = HttpContext.Current
            If c Is Nothing Then Return url
            Dim host As String = c.Request.ServerVariables("HTTP_HOST")
            If String.IsNullOrEmpty(host) Then Return url
            Dim u As New UriBuilder(url)
            Dim hostUri As New Uri(u.Scheme & "://" & host)
            u.Host = hostUri.Host
            u.Port = hostUri.Port
            Return u.Uri.AbsoluteUri
        End Function

    End Class

End Namespace
