Imports System.IO
Imports System.Web
Imports System.Web.Hosting

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the laid-out test site (.run/testsite) in its own application domain, as a web server does,
''' and answers requests made by the tests.
''' </summary>
Public Class SiteHost
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Answers cross from the site's application domain back to the tests, so the class must be
    ''' serializable to be passed by value.
    ''' </summary>
    <Serializable>
    Public Class Answer
        Public Status As Integer = 200
        ''' <summary>
        ''' Case-insensitive keys let tests read Content-Disposition or Location whatever casing the
        ''' site sent.
        ''' </summary>
        Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Only the name=value part of each Set-Cookie, without path or expiry attributes.
        ''' </summary>
        Public Cookies As New List(Of String)
        Public Body As Byte()
        Public ReadOnly Property Text As String
            Get
                ' Body is Nothing until EndOfRequest or Finish fills it, and decoding Nothing
                ' throws ArgumentNullException.
                Return System.Text.Encoding.UTF8.GetString(Body)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Feeds one in-memory request to ASP.NET and captures status, headers and body into Answer
    ''' instead of writing to a connection.
    ''' </summary>
    Private Class WorkerRequest
        Inherits SimpleWorkerRequest
        Private ReadOnly pPage As String, pVerb As String, pBody As Byte(), pHeaders As Dictionary(Of String, String)
        Private ReadOnly pOut As New MemoryStream
        Public ReadOnly Answer As New Answer

        Public Sub New(page As String, query As String, verb As String, body As Byte(), headers As Dictionary(Of String, String))
            ' Output goes to TextWriter.Null because SendResponseFromMemory captures the bytes
            ' into pOut instead.
            MyBase.New(page, query, TextWriter.Null)
            pPage = page : pVerb = verb : pBody = body : pHeaders = headers
        End Sub
        Public Overrides Function GetUriPath() As String
            ' The application is rooted at "/", so login.aspx under editor/builder becomes
            ' /editor/builder/login.aspx.
            Return "/" & pPage
        End Function
        Public Overrides Function GetFilePath() As String
            Return "/" & pPage
        End Function
        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function
        Public Overrides Function GetFilePathTranslated() As String
            ' Maps the page to its file under the site folder the runtime was started on.
            Return IO.Path.Combine(HttpRuntime.AppDomainAppPath, pPage)
        End Function
        Public Overrides Function GetHttpVerbName() As String
            Return pVerb
        End Function
        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            Dim v As String = Nothing
            ' Known headers are looked up by the runtime's header name, such as Content-Type, in
            ' the caller's dictionary; a missing entry returns Nothing, meaning the header was not
            ' sent.
            pHeaders.TryGetValue(GetKnownRequestHeaderName(index), v)
            Return v
        End Function
        Public Overrides Function GetUnknownRequestHeader(name As String) As String
            Dim v As String = Nothing
            pHeaders.TryGetValue(name, v)
            Return v
        End Function
        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return pBody
        End Function
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            ' The whole body is handed over at once, so the runtime never asks to read more.
            Return True
        End Function
        Public Overrides Function GetTotalEntityBodyLength() As Integer
            Return If(pBody Is Nothing, 0, pBody.Length)
        End Function
        Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
            Answer.Status = statusCode
        End Sub
        Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
            ' Known headers take the same path as unknown ones, so Set-Cookie is caught either
            ' way.
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
        End Sub
        Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
            If name.Equals("Set-Cookie", StringComparison.OrdinalIgnoreCase) Then Answer.Cookies.Add(value.Split(";"c)(0))
            ' A later header of the same name overwrites the entry, so with several Set-Cookie
            ' headers Headers keeps the last one while Cookies keeps all.
            Answer.Headers(name) = value
        End Sub
        Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
            pOut.Write(data, 0, length)
        End Sub
        Public Overrides Sub EndOfRequest()
            Answer.Body = pOut.ToArray
        End Sub
        Friend Function Finish() As Answer
            ' RunPage does not pass through HttpRuntime.ProcessRequest, so the body is copied here
            ' as well as in EndOfRequest.
            Answer.Body = pOut.ToArray
            Return Answer
        End Function
    End Class

    ''' <summary>
    ''' One host per test run, created lazily by Current; the assembly attribute above keeps tests
    ''' serial, so they share it in turn.
    ''' </summary>
    Private Shared pHost As SiteHost

    ''' <summary>The site's folder: .run/testsite at the top of the work tree.</summary>
    Public Shared ReadOnly Property SiteFolder As String
        Get
            ' Walks up from the test binaries until a folder holds .run/testsite; if none does, d
            ' becomes Nothing and d.FullName throws.
            Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until d Is Nothing OrElse Directory.Exists(Path.Combine(d.FullName, ".run", "testsite"))
                d = d.Parent
            Loop
            Return Path.Combine(d.FullName, ".run", "testsite")
        End Get
    End Property

    ''' <summary>The one host of the test run.</summary>
    Public Shared Function Current() As SiteHost
        If pHost Is Nothing Then
            ' The site's domain loads SiteHost from its own bin folder, so the current test
            ' assembly is copied there, overwriting the copy of an earlier run.
            File.Copy(GetType(SiteHost).Assembly.Location, Path.Combine(SiteFolder, "bin", "Tests.dll"), True)
            ' CreateApplicationHost returns a proxy; every later call on it runs inside the site's
            ' domain.
            pHost = CType(ApplicationHost.CreateApplicationHost(GetType(SiteHost), "/", SiteFolder), SiteHost)
        End If
        Return pHost
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        ' Nothing gives the proxy an unlimited remoting lease, so it does not expire between tests
        ' and fail later calls.
        Return Nothing
    End Function

    ''' <summary>Runs one request through the site; path is relative to the site, e.g. "editor/builder/login.aspx".</summary>
    Public Function Request(verb As String, page As String, query As String, body As Byte(), headers As Dictionary(Of String, String)) As Answer
        Dim wr As New WorkerRequest(page, query, verb, body, headers)
        ' ProcessRequest runs the request through the site; the returned Answer gets its body in
        ' EndOfRequest.
        HttpRuntime.ProcessRequest(wr)
        Return wr.Answer
    End Function

    ''' <summary>Runs a page class of the tests (no markup) as the handler of a request.</summary>
    Public Function RunPage(pageType As String, verb As String, query As String, body As Byte(), headers As Dictionary(Of String, String)) As Answer
        ' The page class is run directly, so the path is a fixed placeholder and no markup file is
        ' needed.
        Dim wr As New WorkerRequest("test.aspx", query, verb, body, headers)
        Dim ctx As New HttpContext(wr)
        ' Set so code reading HttpContext.Current sees this request; Finally clears it again.
        HttpContext.Current = ctx
        Try
            ' Type.GetType with True throws if the name cannot be resolved; a name without its
            ' assembly resolves only in the calling assembly or mscorlib.
            ctx.Handler = CType(Activator.CreateInstance(Type.GetType(pageType, True)), IHttpHandler)
            ctx.Handler.ProcessRequest(ctx)
            ' Flush pushes buffered output through SendResponseFromMemory before the body is
            ' taken.
            ctx.Response.Flush()
        Catch ex As Threading.ThreadAbortException
            ' Response.End and redirects abort the thread; ResetAbort lets this method carry on
            ' and return the answer.
            Threading.Thread.ResetAbort()
        Finally
            HttpContext.Current = Nothing
        End Try
        Return wr.Finish()
    End Function

    ''' <summary>Runs SQL against the site's database; the rows of a query come back as a table.</summary>
    Public Function Sql(query As String, ParamArray values() As Object) As DataTable
        ' Callers name their values @p0, @p1 and so on in the order passed.
        Return HelpersObnorelPublic.SQL2.GetDataTable(query, values)
    End Function

    ''' <summary>Imports an export's bytes as the program's import does (Queries2.ImportExport.ImportData).</summary>
    ''' <returns>Its result and counts: "result tables cleared inserted errors restart reload".</returns>
    Public Function ImportData(data As Byte(), clearBeforeImport As Boolean) As String
        Dim main, cleared, inserted, errors As Integer, restart, reload As Boolean
        ' The counts come back through ByRef arguments; String.Join then gives, for example, "True
        ' 3 2 40 0 False True".
        Dim result As Boolean = Queries2.ImportExport.ImportData(data, clearBeforeImport, main, cleared, inserted, errors, restart, reload)
        Return String.Join(" ", result, main, cleared, inserted, errors, restart, reload)
    End Function

    ''' <summary>Sets AppCheckDB, so that the next .aspx request checks the database.</summary>
    Public Sub SetCheckDb()
        Dim c As AutoprovLibs.v2.Structures.Config = AutoprovLibs.v2.Config.GetConfig(True)
        c.AppCheckDB = True
        ' Saving writes the flag into the site's configuration, where the next request reads it.
        AutoprovLibs.v2.Config.SaveConfig(c)
    End Sub

    ''' <summary>Sets an application variable of the site, as a handed-in licence.</summary>
    Public Sub SetApplication(name As String, value As Object)
        ' A throwaway context is enough: Application state belongs to the whole application, and
        ' this method runs inside the site's domain.
        Dim c As New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(TextWriter.Null))
        c.Application(name) = value
    End Sub

End Class
