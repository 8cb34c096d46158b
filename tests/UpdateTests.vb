Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

Public Class UpdateTests

    ''' <summary>
    ''' A listener on 127.0.0.1 is the proxy of every web request, so it answers the program's own
    ''' address with a version list and nothing leaves the machine. An HttpListener refuses a
    ''' request for another host, so this one answers any request.
    ''' </summary>
    <Fact>
    Public Sub CheckUpdateReportsOnlyANewerListedVersion()
        ' Port 0 lets the system pick a free port, read back on the next line.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim served As New Thread(Sub()
                                     Try
                                         ' Stopping the listener makes AcceptTcpClient throw a
                                         ' SocketException, which ends this loop; as a background
                                         ' thread it cannot keep the test process alive.
                                         Do
                                             Using client As TcpClient = listener.AcceptTcpClient()
                                                 Dim stream As NetworkStream = client.GetStream()
                                                 Dim reader As New StreamReader(stream)
                                                 ' Reads the request up to the blank line after its
                                                 ' headers without checking it, so every URL gets the
                                                 ' same list; in VB Nothing equals "", so a closed
                                                 ' stream also ends this loop.
                                                 Do While reader.ReadLine() <> String.Empty
                                                 Loop
                                                 Dim body As String = "JaldeTro 1.2.3" & vbLf & "Other 2.0.0" & vbLf
                                                 Dim writer As New StreamWriter(stream)
                                                 ' The body is ASCII, so its character count is also
                                                 ' its byte count; Connection: close and disposing
                                                 ' the client give each request a fresh connection.
                                                 writer.Write($"HTTP/1.1 200 OK{vbCrLf}Content-Length: {body.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}{body}")
                                                 writer.Flush()
                                             End Using
                                         Loop
                                     Catch ex As SocketException
                                     End Try
                                 End Sub) With {.IsBackground = True}
        served.Start()
        Dim oldProxy As IWebProxy = WebRequest.DefaultWebProxy
        ' The default proxy is process-wide, so the Finally puts the old one back.
        WebRequest.DefaultWebProxy = New WebProxy($"http://127.0.0.1:{port}/")
        Try
            Assert.Equal("1.2.3", clsUpdate.CheckUpdate("JaldeTro", "1.1.9"))
            Assert.Equal("1.2.3", clsUpdate.CheckUpdate("JaldeTro", "1.2.2"))
            Assert.Equal("", clsUpdate.CheckUpdate("JaldeTro", "1.2.3"))
            ' 1.10.0 is newer than 1.2.3 only when the parts are compared as numbers, so no update
            ' is reported; compared as text it would be older.
            Assert.Equal("", clsUpdate.CheckUpdate("JaldeTro", "1.10.0"))
            ' A name missing from the list gives "".
            Assert.Equal("", clsUpdate.CheckUpdate("Unlisted", "0.0.1"))
        Finally
            WebRequest.DefaultWebProxy = oldProxy
            listener.Stop()
        End Try
    End Sub

End Class
