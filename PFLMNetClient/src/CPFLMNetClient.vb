Option Explicit On
Imports System
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml

Public Class CPFLMNetClient
    Implements IDisposable

    Const INITIAL_PASSKEY As String = "YOUR-INITIAL-PASSKEY"

    Private m_lCustomerNumber As Long
    Private m_strPasskey As String

    Private m_strServer As String
    Private m_lPort As Long
    Private m_lTimeout As Long

    Private m_strHandle As String

    Private m_bHasValidLicense As Boolean

    ' Public Properties

    ReadOnly Property CustomerNumber() As Long
        Get
            CustomerNumber = m_lCustomerNumber
        End Get
    End Property

' Object Constructor

    Public Sub New(ByVal strServer As String, _
                   ByVal lPort As Long, _
                   ByVal lTimeout As Long)

        m_bHasValidLicense = False
        m_strPasskey = INITIAL_PASSKEY
        m_lCustomerNumber = 0
        m_lTimeout = 0
        m_strHandle = ""

        m_strServer = strServer
        m_lPort = lPort
        m_lTimeout = lTimeout

    End Sub ' End Constructor

    Public Function SendHelloMessage(ByRef lErrorCode As Long, _
                                     ByRef strError As String) _
                                     As Boolean

        ' Initialize the error information
        lErrorCode = PErrorType.PERROR_SUCCESS
        strError = "The license was retrieved successfully"

        ' Check if we already have a license
        If m_bHasValidLicense = True Then
            lErrorCode = PErrorType.PERROR_LICENSE_ALREADY_EXISTS
            strError = "A license has already been granted for this product on this PC."
            SendHelloMessage = False
            Exit Function
        End If

        ' Declare our local varables
        Dim Data As Byte()
        Dim Buffer As Byte()

        Dim MsgType As PMsgType

        Dim strPasskey As String
        Dim strOldPasskey As String
        Dim strXmlResults As String
        Dim strXMLInput As String

        Dim bDone As Boolean
        Dim started As DateTime

        Dim HelloMsg As CHelloMessage
        Dim HelloMsgRes As CHelloMessageResponse

        Dim tcpClient As TcpClient
        Dim stream As NetworkStream
        Dim xmlUtil As CPXML
        Dim Encrypt As CEncrypt

        Dim lo As Net.Sockets.LingerOption

        Dim bytes As Int32

        tcpClient = Nothing
        stream = Nothing
        Try

            ' Create an instance of our CPXML object
            xmlUtil = New CPXML

            ' Create our hello message
            HelloMsg = New CHelloMessage

            ' Instantiat our Encrypt object
            Encrypt = New CEncrypt

            ' Set the Message Properties
            HelloMsg.Passkey = INITIAL_PASSKEY

            ' Create our XMLInput string
            strXMLInput = xmlUtil.BuildHelloMessage(HelloMsg)

            ' Add the checksum and encrypt the data
            strXMLInput = Encrypt.EncryptEnhancedMD53DES(strXMLInput)

            ' Translate the passed message into ASCII and store it as a Byte array that will be sent
            Data = System.Text.Encoding.ASCII.GetBytes(strXMLInput)

            ' Connect to the server...
            tcpClient = New TcpClient(m_strServer, m_lPort)

            ' Set our linger option
            lo = New Net.Sockets.LingerOption(False, 0)
            tcpClient.LingerState = lo

            ' Get the NetworkStream object 
            stream = tcpClient.GetStream

            ' Send the connection request to the server
            stream.Write(Data, 0, Data.Length)
            stream.Flush()

            ' Buffer to store the response bytes.
            ' Read the first batch of the TcpServer response bytes.
            ReDim Buffer(1024)
            bytes = 0
            strXmlResults = String.Empty
            bDone = True
            started = Now()

            While (bDone = True)

                ' Verify there is pending data
                If (stream.DataAvailable = True) Then

                    ' Loop to receive all the data sent by the server.
                    Do
                        ' Read the response from the server
                        bytes = stream.Read(Buffer, 0, Buffer.Length)
                        strXmlResults = strXmlResults & System.Text.ASCIIEncoding.ASCII.GetString(Buffer, 0, bytes)

                    Loop While stream.DataAvailable
                    bDone = False
                Else
                    ' Check for a timeout
                    If DateDiff(DateInterval.Second, started, Now) > m_lTimeout Then

                        ' We have reached the timeout set by the client
                        bDone = False

                        lErrorCode = PErrorType.PERROR_TIMEOUT
                        strError = "The CPFLMNetClient object timed out while waiting for a response from the server."

                        ' Close everything.
                        stream.Close()
                        tcpClient.Close()

                        SendHelloMessage = False
                        Exit Function
                    End If
                End If
            End While

            ' Close out the connection
            stream.Close()
            tcpClient.Close()

            ' Decrypt the response
            strXMLInput = Encrypt.DecryptEnhancedMD53DES(strXmlResults)

            ' Parse the response into a valid XML Document
            Dim Doc As New XmlDocument
            Doc.LoadXml(strXMLInput)

            ' Get the type of the response message from the server
            MsgType = xmlUtil.DetermineMessageType(Doc)
            If MsgType <> PMsgType.PMSG_HELLO_RESPONSE Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not a valid response."
                SendHelloMessage = False
                Exit Function
            End If
            HelloMsgRes = New CHelloMessageResponse

            If xmlUtil.ValidateXMLConformsToSchema(Doc, "PHelloMsgResponseSchema.xsd", lErrorCode, strError) = False Then
                SendHelloMessage = False
                Exit Function
            End If


            ' Parse the Response into a valid Hello Response Object
            If xmlUtil.ParseHelloMessageResponse(Doc, HelloMsgRes) = False Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not a valid response."
                SendHelloMessage = False
                Exit Function
            End If

            ' Retrieve the Passkeys from the Response
            strOldPasskey = HelloMsgRes.OldPasskey
            strPasskey = HelloMsgRes.NewPasskey

            ' Check if the Old Passkey from the Response matches
            If m_strPasskey <> strOldPasskey Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not a valid response."
                SendHelloMessage = False
                Exit Function
            End If

            ' Process of sending the Hello message was a success. 
            lErrorCode = PErrorType.PERROR_SUCCESS
            strError = ""
            m_strPasskey = strPasskey

            SendHelloMessage = True
            Exit Function

        Catch ex As Exception
            lErrorCode = PErrorType.PERROR_WINDOWS_ERROR
            strError = ex.ToString
            ' Close everything.
            If stream IsNot Nothing Then
                stream.Close()
            End If

            If tcpClient IsNot Nothing Then
                tcpClient.Close()
            End If

            SendHelloMessage = False
            Exit Function
        End Try

    End Function ' End SendHelloMessage()

    Public Function SendLicenseRequestMessage(ByVal strSerialNumber As String, _
                                              ByVal strAccessCode As String, _
                                              ByVal strPCName As String, _
                                              ByVal strUserName As String, _
                                              ByRef lErrorCode As Long, _
                                              ByRef strError As String) _
                                              As Boolean


        ' Verify we do not already have a license
        If m_bHasValidLicense = True Then
            lErrorCode = PErrorType.PERROR_LICENSE_ALREADY_EXISTS
            strError = "A license has already been granted for this product on this PC."
            SendLicenseRequestMessage = False
            Exit Function
        End If

        ' Define our local variables
        Dim tcpClient As TcpClient
        Dim stream As NetworkStream
        Dim xmlUtil As CPXML
        Dim Encrypt As CEncrypt

        Dim LicenseRequest As CLicenseRequest
        Dim LicenseRequestResponse As CLicenseRequestResponse

        Dim lo As Net.Sockets.LingerOption

        Dim Data As Byte()
        Dim Buffer As Byte()
        Dim bytes As Int32

        Dim lCustomerNumber As Long
        Dim strHandle As String
        Dim strOldPasskey As String
        Dim strNewPasskey As String
        Dim strXmlResults As String
        Dim strXMLInput As String

        Dim MsgType As PMsgType

        Dim bDone As Boolean
        Dim started As DateTime
        Dim XmlDoc As XmlDocument

        tcpClient = Nothing
        stream = Nothing

        Dim ex As Exception


        Try

            ' Define and create our local objects
            xmlUtil = New CPXML
            LicenseRequest = New CLicenseRequest
            Encrypt = New CEncrypt

            ' Set the License Request Properties
            With LicenseRequest
                .SerialNumber = strSerialNumber
                .AccessCode = strAccessCode
                .PCName = strPCName
                .UserName = strUserName
                .Passkey = m_strPasskey
            End With


            ' Create our Input Stream
            strXMLInput = xmlUtil.BuildLicenseRequest(LicenseRequest)

            ' Process the Message for Encryption
            strXMLInput = Encrypt.EncryptEnhancedMD53DES(strXMLInput)

            ' Setup our byte array for the data to be sent
            Data = System.Text.Encoding.ASCII.GetBytes(strXMLInput)

            ' TcpClient objects connects to the server with hostname and port data specified
            ' to create a server connection
            tcpClient = New TcpClient(m_strServer, m_lPort)

            ' Set our Network Stream settings
            lo = New Net.Sockets.LingerOption(False, 0)
            tcpClient.LingerState = lo

            ' Create Network Stream object to send data
            stream = tcpClient.GetStream

            ' Send the connection request to the server
            stream.Write(Data, 0, Data.Length)
            stream.Flush()

            ' Buffer to store the response bytes.
            ' Read the first batch of the TcpServer response bytes.
            ReDim Buffer(1024)
            bytes = 0
            strXmlResults = String.Empty
            bDone = True
            started = Now()
            While (bDone = True)

                ' Verify that there is pending data
                If (stream.DataAvailable = True) Then
                    ' Loop to receive all the data sent by the server.
                    Do
                        ' Read the response from the server
                        bytes = stream.Read(Buffer, 0, Buffer.Length)
                        strXmlResults = strXmlResults & System.Text.ASCIIEncoding.ASCII.GetString(Buffer, 0, bytes)

                    Loop While stream.DataAvailable
                    bDone = False
                Else
                    ' Check for a timeout
                    If DateDiff(DateInterval.Second, started, Now) > m_lTimeout Then

                        bDone = False
                        lErrorCode = PErrorType.PERROR_TIMEOUT
                        strError = "The CPFLMNetClient object timed out while waiting for a response from the server."

                        ' Close everything.
                        stream.Close()
                        tcpClient.Close()

                        SendLicenseRequestMessage = False
                        Exit Function
                    End If
                End If
            End While

            ' Close everything
            stream.Close()
            tcpClient.Close()

            ' Process the input
            strXMLInput = Encrypt.DecryptEnhancedMD53DES(strXmlResults)

            XmlDoc = New XmlDocument
            XmlDoc.LoadXml(strXMLInput)
            ' Get the type of the response message from the server
            MsgType = xmlUtil.DetermineMessageType(XmlDoc)
            If MsgType <> PMsgType.PMSG_LICENSE_REQUEST_RESPONSE Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not a valid response."
                SendLicenseRequestMessage = False
                Exit Function
            End If
            LicenseRequestResponse = New CLicenseRequestResponse

            If xmlUtil.ValidateXMLConformsToSchema(XmlDoc, "PLicenseRequestResponseSchema.xsd", lErrorCode, strError) = False Then
                SendLicenseRequestMessage = False
                Exit Function
            End If

            If xmlUtil.ParseLicenseRequestResponse(XmlDoc, LicenseRequestResponse) = False Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not a valid response."
                SendLicenseRequestMessage = False
                Exit Function
            End If

            ' Retrieve the Return Values from the Response
            lErrorCode = LicenseRequestResponse.ErrorCode
            strError = LicenseRequestResponse.ErrorDescription
            strOldPasskey = LicenseRequestResponse.OldPasskey
            strNewPasskey = LicenseRequestResponse.NewPasskey
            lCustomerNumber = LicenseRequestResponse.CustomerNumber
            strHandle = LicenseRequestResponse.Handle

            ' If our error code is any value other than 0, return with an error
            If lErrorCode <> PErrorType.PERROR_SUCCESS Then
                m_bHasValidLicense = False
                SendLicenseRequestMessage = False
                Exit Function
            End If

            ' Check if the Old Passkey from the Response matches
            If m_strPasskey <> strOldPasskey Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not a valid response."
                SendLicenseRequestMessage = False
                Exit Function
            End If

            ' License was successfully retrieved
            lErrorCode = PErrorType.PERROR_SUCCESS
            strError = ""

            m_strPasskey = strNewPasskey
            m_lCustomerNumber = lCustomerNumber
            m_strHandle = strHandle

            m_bHasValidLicense = True

            SendLicenseRequestMessage = True
            Exit Function

        Catch ex
            lErrorCode = PErrorType.PERROR_WINDOWS_ERROR
            strError = ex.ToString
            m_bHasValidLicense = False

            ' Close everything.
            If stream IsNot Nothing Then
                stream.Close()
            End If

            If tcpClient IsNot Nothing Then
                tcpClient.Close()
            End If
            SendLicenseRequestMessage = False
            Exit Function

        End Try
    End Function

    Public Function SendHeartbeatMessage(ByRef lErrorCode As Long, _
                                          ByRef strError As String) _
                                          As Boolean

        If m_bHasValidLicense = False Then
            lErrorCode = PErrorType.PERROR_NO_LICENSE_EXISTS
            strError = "No license has been granted for this product on this PC for hbm."
            SendHeartbeatMessage = False
            Exit Function
        End If

        ' Set our object variables
        Dim tcpClient As TcpClient
        Dim stream As NetworkStream
        Dim xmlUtil As CPXML
        Dim Encrypt As CEncrypt

        Dim HeartbeatMessage As CHeartbeatMessage
        Dim HeartbeatMessageRes As CHeartbeatMessageResponse

        Dim lo As Net.Sockets.LingerOption

        Dim Data As Byte()
        Dim Buffer As Byte()
        Dim bytes As Int32

        Dim strOldPasskey As String
        Dim strPasskey As String
        Dim strXmlResults As String
        Dim strXMLInput As String
        Dim MsgType As PMsgType
        Dim lValidationCode As Long
        Dim bDone As Boolean
        Dim started As DateTime

        Dim ex As Exception

        Dim XmlDoc As XmlDocument

        tcpClient = Nothing
        stream = Nothing
        Try

            ' Create our XML Object
            xmlUtil = New CPXML

            ' Create the Heartbeat object
            HeartbeatMessage = New CHeartbeatMessage

            ' Create the Encrypt Object
            Encrypt = New CEncrypt

            ' Set the Heartbeat Message Properties
            With HeartbeatMessage
                .Passkey = m_strPasskey
            End With

            ' Build the XMLInput stream
            strXMLInput = xmlUtil.BuildHeartbeatMessage(HeartbeatMessage)

            ' Encrypt our Data
            strXMLInput = Encrypt.EncryptEnhancedMD53DES(strXMLInput)

            ' Translate the passed message into ASCII and store it as a Byte array that will be sent
            Data = System.Text.ASCIIEncoding.ASCII.GetBytes(strXMLInput)

            ' Connect to the server
            ' TcpClient objects connects to the server with hostname and port data specified
            ' to create a server connection
            tcpClient = New TcpClient(m_strServer, m_lPort)

            ' Set our Network Stream settings
            lo = New Net.Sockets.LingerOption(False, 0)
            tcpClient.LingerState = lo

            ' Create Network Stream object to send data
            stream = tcpClient.GetStream

            ' Send the connection request to the server
            stream.Write(Data, 0, Data.Length)
            stream.Flush()

            ' Buffer to store the response bytes.
            ' Read the first batch of the TcpServer response bytes.
            ReDim Buffer(1024)
            bytes = 0
            strXmlResults = String.Empty
            bDone = True
            started = Now()
            While (bDone = True)

                ' Verify that there is pending data
                If (stream.DataAvailable = True) Then
                    bDone = False
                    ' Loop to receive all the data sent by the server.
                    Do
                        ' Read the response from the server
                        bytes = stream.Read(Buffer, 0, Buffer.Length)
                        strXmlResults = strXmlResults & System.Text.ASCIIEncoding.ASCII.GetString(Buffer, 0, bytes)

                    Loop While stream.DataAvailable
                Else
                    ' Check for a timeout
                    If DateDiff(DateInterval.Second, started, Now) > m_lTimeout Then

                        bDone = False
                        lErrorCode = PErrorType.PERROR_TIMEOUT
                        strError = "The CPFLMNetClient object timed out while waiting for a response from the server."

                        ' Close everything.
                        stream.Close()
                        tcpClient.Close()

                        SendHeartbeatMessage = False
                        Exit Function

                    End If
                End If
            End While

            ' Close out our connection
            stream.Close()
            tcpClient.Close()

            ' Verify the server responded
            If bytes = 0 Then
                lErrorCode = PErrorType.PERROR_TIMEOUT
                strError = "The server did not respond to this request."
                SendHeartbeatMessage = False
                Exit Function
            End If

            ' Decrypt the response
            strXMLInput = Encrypt.DecryptEnhancedMD53DES(strXmlResults)

            ' Parse the response into a valid XML Data object
            XmlDoc = New XmlDocument
            XmlDoc.LoadXml(strXMLInput)

            ' Get the type of the response message from the server
            MsgType = xmlUtil.DetermineMessageType(XmlDoc)
            If MsgType <> PMsgType.PMSG_HEARTBEAT_RESPONSE Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not a valid heartbeat response."
                SendHeartbeatMessage = False
                Exit Function
            End If

            HeartbeatMessageRes = New CHeartbeatMessageResponse

            If xmlUtil.ValidateXMLConformsToSchema(XmlDoc, "PHeartbeatMsgResponseSchema.xsd", lErrorCode, strError) = False Then
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server did not conform to a heartbeat response."
                SendHeartbeatMessage = False
                Exit Function
            End If


            If xmlUtil.ParseHeartbeatMessageResponse(XmlDoc, HeartbeatMessageRes) = False Then
                ' Invalid message received
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was not parsable."
                SendHeartbeatMessage = False
                Exit Function
            End If

            ' Retrieve the values from the heartbeat response
            lValidationCode = HeartbeatMessageRes.ValidationCode
            strOldPasskey = HeartbeatMessageRes.OldPasskey
            strPasskey = HeartbeatMessageRes.NewPasskey

            If lValidationCode = 0 Then
                ' We have not validated correctly
                lErrorCode = PErrorType.PERROR_NO_LICENSE_EXISTS
                strError = "The validation from the server response is incorrect."
                SendHeartbeatMessage = False
                Exit Function
            End If

            If m_strPasskey <> strOldPasskey Then
                ' Passkey is not the same
                lErrorCode = PErrorType.PERROR_INVALID_MESSAGE
                strError = "The response from the server was from a different request."
                SendHeartbeatMessage = False
                Exit Function
            End If

            ' Heartbeat message sent successfully
            lErrorCode = PErrorType.PERROR_SUCCESS
            strError = ""

            m_strPasskey = strPasskey

            SendHeartbeatMessage = True
            Exit Function

        Catch ex
            lErrorCode = PErrorType.PERROR_WINDOWS_ERROR
            strError = ex.ToString
            ' Close everything.
            If stream IsNot Nothing Then
                stream.Close()
            End If

            If tcpClient IsNot Nothing Then
                tcpClient.Close()
            End If
            SendHeartbeatMessage = False
            Exit Function
        End Try
    End Function

    Public Function SendLicenseReleaseMessage(ByRef lErrorCode As Long, _
                                                ByRef strError As String) _
                                                As Boolean

        ' Verify we have a license to release
        If m_bHasValidLicense = False Then
            lErrorCode = PErrorType.PERROR_NO_LICENSE_EXISTS
            strError = "No license has been granted for this product on this PC."

            SendLicenseReleaseMessage = False
            Exit Function
        End If

        Dim tcpClient As TcpClient
        Dim stream As NetworkStream
        Dim xmlUtil As CPXML
        Dim Encrypt As CEncrypt

        Dim LicenseReleaseMessage As CLicenseReleaseMessage

        Dim lo As Net.Sockets.LingerOption

        Dim Data As Byte()
        Dim strXMLInput As String
        Dim ex As Exception

        tcpClient = Nothing
        stream = Nothing
        Try


            ' Define various objects
            xmlUtil = New CPXML
            LicenseReleaseMessage = New CLicenseReleaseMessage
            Encrypt = New CEncrypt


            ' Populate the values into the license release message
            With LicenseReleaseMessage
                .Handle = m_strHandle
            End With

            ' Create the XMLInput stream
            strXMLInput = xmlUtil.BuildLicenseReleaseMessage(LicenseReleaseMessage)

            ' Encrypt our data
            strXMLInput = Encrypt.EncryptEnhancedMD53DES(strXMLInput)

            ' Setup our byte array for the data
            Data = System.Text.Encoding.ASCII.GetBytes(strXMLInput)

            ' TcpClient objects connects to the server with host name and port data specified
            ' to create a server connection
            tcpClient = New TcpClient(m_strServer, m_lPort)

            ' Set our Network Stream settings
            lo = New Net.Sockets.LingerOption(False, 0)
            tcpClient.LingerState = lo

            ' Create Network Stream object to send data
            stream = tcpClient.GetStream

            ' Send the connection request to the server
            stream.Write(Data, 0, Data.Length)
            stream.Flush()
            stream.Close()
            tcpClient.Close()

            lErrorCode = PErrorType.PERROR_SUCCESS
            strError = ""

            ' Release our license
            ReleaseLicense()

            ' Set our variable for if we have a license now
            m_bHasValidLicense = False

            SendLicenseReleaseMessage = True
            Exit Function

        Catch ex
            lErrorCode = PErrorType.PERROR_WINDOWS_ERROR
            strError = ex.ToString
            m_bHasValidLicense = False

            ' Close everything.
            If stream IsNot Nothing Then
                stream.Close()
            End If

            If tcpClient IsNot Nothing Then
                tcpClient.Close()
            End If

            SendLicenseReleaseMessage = False
            Exit Function

        End Try
    End Function

    Private Sub ReleaseLicense()

        If m_bHasValidLicense = True Then
            m_bHasValidLicense = False
            m_strPasskey = INITIAL_PASSKEY
            m_lCustomerNumber = 0
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)

    End Sub
End Class
