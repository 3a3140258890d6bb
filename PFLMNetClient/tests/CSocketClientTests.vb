Imports System.Net
Imports System.Net.Sockets
Imports Xunit

Public Class CSocketClientTests
    <Fact>
    Public Sub ShutdownEndsTheConnectionSoTheServerReadsTheEndOfTheStream()
        ' Port 0 lets the OS pick a free port, which is read back from LocalEndpoint.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim lPort As Long = CType(listener.LocalEndpoint, IPEndPoint).Port
            ' The client connects in its constructor; the pending connection waits in the backlog
            ' until it is accepted below.
            Dim client As New CSocketClient("127.0.0.1", lPort)
            Using server As TcpClient = listener.AcceptTcpClient()
                ' Without a shutdown, the 5000 ms timeout makes Read throw instead of hanging the
                ' test.
                server.ReceiveTimeout = 5000
                client.Shutdown()
                ' Read returns 0 only at the end of the stream, which the client's Shutdown must
                ' cause.
                Assert.Equal(0, server.GetStream().Read(New Byte(15) {}, 0, 16))
            End Using
        Finally
            ' Finally frees the port even when an assert throws.
            listener.Stop()
        End Try
    End Sub
End Class
