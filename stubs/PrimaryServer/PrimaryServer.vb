' Stand-in for the primary (or fallback) server: another installation of this program, which can't
' be had here. It answers the two service URLs that the import/export page calls, on 127.0.0.1:
' service.ashx?service=import stores the posted export file, service.ashx?service=export answers
' the last one stored, so that what is exported to it can be imported back from it.
Imports System.IO
Imports System.Net

Namespace PrimaryServer

    Public Class StandIn

        Private ReadOnly pListener As New HttpListener
        Private pStored As Byte()

        ''' <summary>Starts answering at http://127.0.0.1:PORT/.</summary>
        Public Sub New(ByVal port As Integer)
            pListener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
            pListener.Start()
            pListener.BeginGetContext(AddressOf Answer, Nothing)
        End Sub

        Public Sub [Stop]()
            pListener.Stop()
        End Sub

        Private Sub Answer(ByVal result As IAsyncResult)
            Dim c As HttpListenerContext
            Try
                c = pListener.EndGetContext(result)
            Catch
                Exit Sub
            End Try
            pListener.BeginGetContext(AddressOf Answer, Nothing)
            Dim body As Byte() = New Byte() {}
            Select Case c.Request.QueryString("service")
                Case "import"
                    Using ms As New MemoryStream
                        c.Request.InputStream.CopyTo(ms)
                        pStored = ms.ToArray
                    End Using
                    body = Text.Encoding.UTF8.GetBytes(String.Format("Import done" & Environment.NewLine & "{0} bytes received", pStored.Length))
                Case "export"
                    If pStored Is Nothing Then c.Response.StatusCode = 404 Else body = pStored
                Case Else
                    c.Response.StatusCode = 404
            End Select
            c.Response.OutputStream.Write(body, 0, body.Length)
            c.Response.Close()
        End Sub

    End Class

    Module Program

        ''' <summary>PrimaryServer.exe PORT: runs the stand-in until Enter is pressed.</summary>
        Sub Main(ByVal args As String())
            Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8090)
            Dim server As New StandIn(port)
            Console.WriteLine("Primary server stand-in at http://127.0.0.1:{0}/ - Enter stops it.", port)
            Console.ReadLine()
            server.Stop()
        End Sub

    End Module

End Namespace
