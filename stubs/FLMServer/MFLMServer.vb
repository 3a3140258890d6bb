' Stand-in for the licence server, which is outside this repository and can't be had.
' It listens on 127.0.0.1 at the port given as its argument, answers a hello with a new passkey
' and, being a licence-server stand-in, always refuses a seat. Anything else is closed unanswered.
' It uses the library's own CEncrypt and CPXML. Start: mono FLMServer.exe <port>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml

Public Module MFLMServer
    Sub Main(ByVal args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Licence server stand-in listening on 127.0.0.1:" & args(0))
        Serve(listener, AddressOf Answer)
    End Sub

    ' Answers each connection in turn with what answerFor gives for its message, encrypted;
    ' where it gives Nothing, the connection is closed unanswered. It ends when the listener is stopped.
    Public Sub Serve(ByVal listener As TcpListener, ByVal answerFor As Func(Of XmlDocument, String))
        Do
            Dim client As TcpClient
            Try
                client = listener.AcceptTcpClient()
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
                Exit Sub                            ' The listener was stopped
            End Try

            Using client
                Try
                    Dim stream As NetworkStream = client.GetStream()
                    Dim strAnswer As String = answerFor(ReadMessage(stream))
                    If strAnswer IsNot Nothing Then
                        Dim Data As Byte() = Encoding.ASCII.GetBytes(New CEncrypt().EncryptEnhancedMD53DES(strAnswer))
                        stream.Write(Data, 0, Data.Length)
                    End If
                Catch ex As Exception
                    Console.Error.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    ' Reads one encrypted message: the bytes that come until they decrypt to an XML document.
    Private Function ReadMessage(ByVal stream As NetworkStream) As XmlDocument
        Dim Buffer As Byte() = New Byte(1023) {}
        Dim strMessage As String = ""
        stream.ReadTimeout = 5000

        Do
            Dim bytes As Integer = stream.Read(Buffer, 0, Buffer.Length)
            If bytes = 0 Then
                Throw New IOException("The connection closed before a whole message came.")
            End If
            strMessage &= Encoding.ASCII.GetString(Buffer, 0, bytes)

            Try
                Dim Doc As New XmlDocument
                Doc.LoadXml(New CEncrypt().DecryptEnhancedMD53DES(strMessage))
                Return Doc
            Catch ex As Exception
                ' Not the whole message yet
            End Try
        Loop
    End Function

    ' The stand-in's answers: a hello gets a new passkey, a licence request a refusal.
    Public Function Answer(ByVal Doc As XmlDocument) As String
        Dim xmlUtil As New CPXML

        Select Case xmlUtil.DetermineMessageType(Doc)
            Case PMsgType.PMSG_HELLO
                ' Not ParseHelloMessage: it admits only a fixed passkey that the client's own initial one is not.
                Dim HelloMsgRes As New CHelloMessageResponse
                HelloMsgRes.OldPasskey = Doc.GetElementsByTagName("Passkey")(0).InnerText
                HelloMsgRes.NewPasskey = Guid.NewGuid().ToString()
                Return xmlUtil.BuildHelloMessageResponse(HelloMsgRes)

            Case PMsgType.PMSG_LICENSE_REQUEST
                Dim LicenseRequest As New CLicenseRequest
                If xmlUtil.ParseLicenseRequest(Doc, LicenseRequest) = False Then
                    Return Nothing
                End If

                Dim LicenseRequestResponse As New CLicenseRequestResponse
                With LicenseRequestResponse
                    .ErrorCode = PErrorType.PERROR_NO_LICENSE_AVAILABLE
                    .ErrorDescription = "No license is available for serial number " & LicenseRequest.SerialNumber & "."
                    .OldPasskey = LicenseRequest.Passkey
                    .NewPasskey = Guid.NewGuid().ToString()
                    .CustomerNumber = 0
                    .Handle = ""
                End With
                Return xmlUtil.BuildLicenseRequestResponse(LicenseRequestResponse)
        End Select

        Return Nothing
    End Function
End Module
