Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>A user's browser on the hosted test site: keeps the cookies and posts forms back.</summary>
Public Class Browser

    ''' <summary>
    ''' Cookies are kept by name, replaced by a later value of the same name and sent with every
    ''' following request; nothing removes them.
    ''' </summary>
    Private ReadOnly pCookies As New Dictionary(Of String, String)
    ''' <summary>
    ''' The answer to the latest request. Post and PostFile read its hidden fields, so a page has to
    ''' be fetched before it is posted back.
    ''' </summary>
    Public Last As SiteHost.Answer
    ''' <summary>Where set, the requests run this page class of the tests (SiteHost.RunPage).</summary>
    Public PageType As String

    Private Function Send(verb As String, url As String, body As Byte(), contentType As String) As SiteHost.Answer
        ' The URL splits at the first ? only, so a query that holds a further ? stays whole in the
        ' query part.
        Dim parts() As String = url.Split(New Char() {"?"c}, 2)
        Dim headers As New Dictionary(Of String, String)
        If pCookies.Count > 0 Then headers("Cookie") = String.Join("; ", pCookies.Select(Function(c) c.Key & "=" & c.Value))
        If contentType IsNot Nothing Then headers("Content-Type") = contentType
        If body IsNot Nothing Then headers("Content-Length") = body.Length.ToString
        Dim query As String = If(parts.Length > 1, parts(1), "")
        ' With PageType set, the path is dropped and only the verb, query, body and headers reach
        ' RunPage.
        Last = If(PageType Is Nothing, SiteHost.Current.Request(verb, parts(0), query, body, headers), SiteHost.Current.RunPage(PageType, verb, query, body, headers))
        For Each c As String In Last.Cookies
            ' A cookie's name is the text before its first = and its value is everything after it,
            ' so a=b=c stores the value b=c under a.
            pCookies(c.Split("="c)(0)) = c.Substring(c.IndexOf("=") + 1)
        Next
        Return Last
    End Function

    Public Function [Get](url As String) As SiteHost.Answer
        Return Send("GET", url, Nothing, Nothing)
    End Function

    ''' <summary>The last page's hidden fields with the given fields.</summary>
    Private Function FormFields(fields As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim all As New Dictionary(Of String, String)
        ' The pattern wants the attributes in the order type, name, id, value. An input written
        ' with id before name, as the grid writes its expanded field, is not carried into the
        ' post.
        For Each m As Match In Regex.Matches(Last.Text, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            all(m.Groups(1).Value) = HttpUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' Given fields override hidden fields of the same name.
        For Each f In fields
            all(f.Key) = f.Value
        Next
        Return all
    End Function

    ''' <summary>Posts the last page's form (its hidden fields) back with the given fields.</summary>
    Public Function Post(url As String, fields As Dictionary(Of String, String)) As SiteHost.Answer
        Dim all As Dictionary(Of String, String) = FormFields(fields)
        Dim body As String = String.Join("&", all.Select(Function(f) HttpUtility.UrlEncode(f.Key) & "=" & HttpUtility.UrlEncode(f.Value)))
        Return Send("POST", url, Text.Encoding.UTF8.GetBytes(body), "application/x-www-form-urlencoded")
    End Function

    ''' <summary>Posts the last page's form as multipart/form-data with a file in the file field.</summary>
    Public Function PostFile(url As String, fields As Dictionary(Of String, String), fileField As String, fileName As String, content As Byte()) As SiteHost.Answer
        Dim boundary As String = "----b" & Guid.NewGuid.ToString("N")
        Dim all As Dictionary(Of String, String) = FormFields(fields)
        Dim ms As New IO.MemoryStream
        ' The byte count comes from the same UTF-8 encoding as the bytes, so non-ASCII text is
        ' written whole.
        Dim write As Action(Of String) = Sub(t) ms.Write(Text.Encoding.UTF8.GetBytes(t), 0, Text.Encoding.UTF8.GetByteCount(t))
        For Each f In all
            write(String.Format("--{0}{1}Content-Disposition: form-data; name=""{2}""{1}{1}{3}{1}", boundary, vbCrLf, f.Key, f.Value))
        Next
        write(String.Format("--{0}{1}Content-Disposition: form-data; name=""{2}""; filename=""{3}""{1}Content-Type: application/octet-stream{1}{1}", boundary, vbCrLf, fileField, fileName))
        ms.Write(content, 0, content.Length)
        ' The closing boundary starts on its own line after the file's bytes and ends with -- to
        ' close the body.
        write(String.Format("{1}--{0}--{1}", boundary, vbCrLf))
        Return Send("POST", url, ms.ToArray, "multipart/form-data; boundary=" & boundary)
    End Function

    ''' <summary>Signs in on the login page.</summary>
    Public Function SignIn(user As String, password As String) As SiteHost.Answer
        ' Fetching the login page first gives Post the hidden fields of its form.
        [Get]("editor/builder/login.aspx")
        Return Post("editor/builder/login.aspx", New Dictionary(Of String, String) From {{"txt_Username", user}, {"txt_Password", password}, {"btn_Login", "Sign in"}})
    End Function

End Class
