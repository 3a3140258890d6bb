Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml

' Serves one test on 127.0.0.1 through the stand-in's serving loop, with the stand-in's answers
' or the test's own, and keeps each message that came.
Friend Class CTestServer
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the OS pick a free port; NewClient reads the actual port from LocalEndpoint.
    ''' </summary>
    Private ReadOnly m_listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly m_thread As Thread
    ''' <summary>
    ''' Serve's thread fills this in the order the messages came, and tests read it after the client
    ''' call returns.
    ''' </summary>
    Public ReadOnly Requests As New List(Of XmlDocument)

    Public Sub New(ByVal answerFor As Func(Of XmlDocument, String))
        m_listener.Start()
        ' Wraps answerFor so that each decrypted request is recorded before it is answered.
        m_thread = New Thread(Sub() MFLMServer.Serve(m_listener, Function(Doc)
                                                                     Requests.Add(Doc)
                                                                     Return answerFor(Doc)
                                                                 End Function))
        ' A background thread cannot keep the test process alive.
        m_thread.IsBackground = True
        m_thread.Start()
    End Sub

    Public Function NewClient(Optional ByVal lTimeout As Long = 10) As CPFLMNetClient
        Return New CPFLMNetClient("127.0.0.1", CType(m_listener.LocalEndpoint, IPEndPoint).Port, lTimeout)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes AcceptTcpClient throw, which ends Serve. Join has to come
        ' after it, or it would wait forever.
        m_listener.Stop()
        m_thread.Join()
    End Sub
End Class
