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
        ''' The bytes that a GET of the URL answers (with basic authentication where a user is given),
        ''' Nothing on failure with its message in requestError.
        ''' </summary>
        Public Shared Function RequestBytes(ByVal url As String, ByVal user As String, ByVal password As String, ByVal domain As String,
                                            ByVal timeoutSeconds As Integer, ByRef requestError As String) As Byte()
            Try
                Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
                request.Timeout = timeoutSeconds * 1000
                If user > "" Then request.Credentials = New Net.NetworkCredential(user, password, domain)
                Using response As Net.WebResponse = request.GetResponse(), s As IO.Stream = response.GetResponseStream(), ms As New IO.MemoryStream
                    s.CopyTo(ms)
                    Return ms.ToArray
                End Using
            Catch ex As Exception
                requestError = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>Posts the bytes to the URL; answer holds the text that it answers, or the error.</summary>
        Public Shared Function PostBytes(ByVal url As String, ByVal data As Byte(), ByRef answer As String) As Boolean
            Try
                Using wc As New Net.WebClient
                    answer = Text.Encoding.UTF8.GetString(wc.UploadData(url, "POST", data))
                End Using
                Return True
            Catch ex As Exception
                answer = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>This machine's name as the request reached it (host[:port]).</summary>
        Public Shared Function GetLocalHostAddress() As String
            Return HttpContext.Current.Request.Url.Authority
        End Function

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
