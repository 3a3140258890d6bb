Imports System.Net
Imports System.Net.Sockets
Imports System.Xml
Imports Xunit

''' <summary>
''' The client reports its outcome through the ByRef lErrorCode and strError fields. Across the
''' tests the codes checked are 0, 1, 3, 4, 5, 6 and 7.
''' </summary>
Public Class CPFLMNetClientTests
    Private lErrorCode As Long
    Private strError As String

    ''' <summary>
    ''' Takes the text of the first Passkey element and throws if there is none.
    ''' </summary>
    Private Shared Function PasskeyOf(ByVal Doc As XmlDocument) As String
        Return Doc.GetElementsByTagName("Passkey")(0).InnerText
    End Function

    ''' <summary>
    ''' Builds a hello answer with passkeys the test chooses, so a test can send a wrong old passkey
    ''' on purpose.
    ''' </summary>
    Private Shared Function HelloAnswer(ByVal strOldPasskey As String, ByVal strNewPasskey As String) As String
        Dim HelloMsgRes As New CHelloMessageResponse
        HelloMsgRes.OldPasskey = strOldPasskey
        HelloMsgRes.NewPasskey = strNewPasskey
        Return New CPXML().BuildHelloMessageResponse(HelloMsgRes)
    End Function

    ' The jobs, against the licence-server stand-in

    <Fact>
    Public Sub HelloAgainstTheStandInSucceeds()
        Using Server As New CTestServer(AddressOf MFLMServer.Answer)
            Assert.True(Server.NewClient().SendHelloMessage(lErrorCode, strError))
            Assert.Equal(0L, lErrorCode)
        End Using
    End Sub

    <Fact>
    Public Sub LicenseRequestAgainstTheStandInIsRefusedWithTheServersText()
        Using Server As New CTestServer(AddressOf MFLMServer.Answer)
            ' MFLMServer.Answer always refuses a seat. The client reports code 1 and passes on the
            ' server's description, which names the serial number.
            Assert.False(Server.NewClient().SendLicenseRequestMessage("SN-4711", "AC-1", "PC", "User", lErrorCode, strError))
            Assert.Equal(1L, lErrorCode)
            Assert.Contains("SN-4711", strError)
        End Using
    End Sub

    <Fact>
    Public Sub HeartbeatAndReleaseWithoutASeatEndWithCode3()
        ' Code 3 is expected even though nothing listens on port 1, so the missing seat is
        ' reported rather than a connection failure.
        Dim Client As New CPFLMNetClient("127.0.0.1", 1, 1)
        Assert.False(Client.SendHeartbeatMessage(lErrorCode, strError))
        Assert.Equal(3L, lErrorCode)
        Assert.False(Client.SendLicenseReleaseMessage(lErrorCode, strError))
        Assert.Equal(3L, lErrorCode)
    End Sub

    ' The passkey rule

    <Fact>
    Public Sub LicenseRequestCarriesTheNewPasskeyThatTheHelloAnswerGave()
        ' Hello gets the client's own passkey back as the old one and a fixed new one. Every other
        ' message goes to MFLMServer.Answer.
        Using Server As New CTestServer(Function(Doc) If(New CPXML().DetermineMessageType(Doc) = PMsgType.PMSG_HELLO, _
                                                         HelloAnswer(PasskeyOf(Doc), "passkey-from-hello"), _
                                                         MFLMServer.Answer(Doc)))
            Dim Client As CPFLMNetClient = Server.NewClient()
            Assert.True(Client.SendHelloMessage(lErrorCode, strError))
            Client.SendLicenseRequestMessage("SN-1", "AC-1", "PC", "User", lErrorCode, strError)

            ' Requests(1) is the second message the server got, the licence request. It must carry
            ' the new passkey from the hello answer.
            Assert.Equal("passkey-from-hello", PasskeyOf(Server.Requests(1)))
        End Using
    End Sub

    <Fact>
    Public Sub AnswerWhoseOldPasskeyIsNotTheClientsIsRefused()
        ' An old passkey that differs from the client's is refused with code 6.
        Using Server As New CTestServer(Function(Doc) HelloAnswer("not-the-clients-passkey", "new-passkey"))
            Assert.False(Server.NewClient().SendHelloMessage(lErrorCode, strError))
            Assert.Equal(6L, lErrorCode)
        End Using
    End Sub

    ' The answer schemas

    <Fact>
    Public Sub HelloAnswerThatLacksNewPasskeyFailsValidation()
        Using Server As New CTestServer(Function(Doc)
                                            Dim Answer As New XmlDocument
                                            Answer.LoadXml(HelloAnswer(PasskeyOf(Doc), "new-passkey"))
                                            ' Removes the root's last child, which this test takes
                                            ' to be NewPasskey; the client then reports code 5.
                                            Answer.DocumentElement.RemoveChild(Answer.DocumentElement.LastChild)
                                            Return Answer.OuterXml
                                        End Function)
            Assert.False(Server.NewClient().SendHelloMessage(lErrorCode, strError))
            Assert.Equal(5L, lErrorCode)
        End Using
    End Sub

    ' Error paths

    <Fact>
    Public Sub AnswerOfAnotherMessageTypeIsRefused()
        ' A heartbeat answer to a hello gets the same code 6 as a passkey mismatch.
        Using Server As New CTestServer(Function(Doc) New CPXML().BuildHeartbeatMessageResponse(New CHeartbeatMessageResponse))
            Assert.False(Server.NewClient().SendHelloMessage(lErrorCode, strError))
            Assert.Equal(6L, lErrorCode)
        End Using
    End Sub

    <Fact>
    Public Sub NoAnswerWithinTheTimeoutEndsWithCode4()
        ' Returning Nothing makes Serve close the connection unanswered, so the client with a
        ' timeout of 1 ends with code 4.
        Using Server As New CTestServer(Function(Doc) Nothing)
            Assert.False(Server.NewClient(1).SendHelloMessage(lErrorCode, strError))
            Assert.Equal(4L, lErrorCode)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedConnectionEndsWithCode7()
        ' Port 0 lets the OS pick a free port. Stopping the listener at once leaves nothing there,
        ' so the connection is refused and the client reports code 7.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim lPort As Long = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()

        Assert.False(New CPFLMNetClient("127.0.0.1", lPort, 1).SendHelloMessage(lErrorCode, strError))
        Assert.Equal(7L, lErrorCode)
    End Sub
End Class
