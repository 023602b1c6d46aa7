Namespace HelpersObnorelPublic

    Public Class HTTP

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
