Imports System.IO

''' <summary>Job 1: the start (Global) and the sign-in.</summary>
Public Class StartTests

    <Fact>
    Public Sub DbCheckCreatesTheTablesOnAnEmptyDatabase()
        Dim host As SiteHost = SiteHost.Current
        ' A first request starts the site before its tables are dropped.
        host.Request("GET", "editor/builder/login.aspx", "", Nothing, New Dictionary(Of String, String))
        For Each r As DataRow In host.Sql("SHOW TABLES").Rows
            ' Every table is dropped, leaving the database empty.
            host.Sql("DROP TABLE `" & CStr(r(0)) & "`")
        Next
        host.SetCheckDb()
        Dim b As New Browser
        Assert.Equal(200, b.Get("editor/builder/login.aspx").Status)
        Dim tables As List(Of String) = host.Sql("SHOW TABLES").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList
        Assert.Contains("agents", tables)
        ' The check seeds two languages and one admin account.
        Assert.Equal(2L, host.Sql("SELECT COUNT(*) FROM langs").Rows(0)(0))
        Assert.Equal(1L, host.Sql("SELECT COUNT(*) FROM agents WHERE Username='admin'").Rows(0)(0))
        Assert.Contains("no-store", b.Last.Headers("Cache-Control"))
    End Sub

    <Fact>
    Public Sub AnInaccessibleDatabaseGivesTheErrorPage()
        Dim ini As String = Path.Combine(SiteHost.SiteFolder, "config.ini")
        Dim text As String = File.ReadAllText(ini)
        Try
            ' Prefixing the port value with 1 turns, for example, Port=3306 into Port=13306, so
            ' the database cannot be reached; Finally restores the file.
            File.WriteAllText(ini, text.Replace("Port=", "Port=1"))
            Dim answer As SiteHost.Answer = New Browser().Get("editor/builder/login.aspx")
            Assert.Contains("Data base is not accessible!", answer.Text)
        Finally
            File.WriteAllText(ini, text)
        End Try
        ' Once the database is back, a later error no longer shows the database's message.
        Assert.DoesNotContain("Data base is not accessible!", New Browser().Get("handlers/missing.ashx").Text)
    End Sub

    <Fact>
    Public Sub SignInRefusesAWrongPasswordAndTakesTheRightOne()
        Dim b As New Browser
        Assert.Contains("Wrong user name or password.", b.SignIn("admin", "wrong").Text)
        Dim answer As SiteHost.Answer = b.SignIn("admin", "admin")
        ' A correct sign-in answers with a redirect instead of a page.
        Assert.Equal(302, answer.Status)
        Assert.EndsWith("/editor/phone_params/schemes.aspx", answer.Headers("Location"))
    End Sub

End Class
