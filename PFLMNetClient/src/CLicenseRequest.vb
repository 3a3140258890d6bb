''' <summary>
''' Gathers the values sent when asking for a license: passkey, serial number, access code, and the
''' requesting machine's name, user name and IP address. Every field is a plain string whose setter
''' does no validation. The constructor sets all six to String.Empty, so a field that is never
''' filled holds empty text, not Nothing.
''' </summary>
Friend Class CLicenseRequest
    Private m_strPasskey As String
    Private m_strSerialNumber As String
    Private m_strAccessCode As String
    Private m_strPCName As String
    Private m_strUserName As String
    Private m_strIPAddress As String

    Public Property Passkey() As String
        Get
            Passkey = m_strPasskey
        End Get
        Set(ByVal Value As String)
            m_strPasskey = Value
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            SerialNumber = m_strSerialNumber
        End Get
        Set(ByVal Value As String)
            m_strSerialNumber = Value
        End Set
    End Property

    Public Property AccessCode() As String
        Get
            AccessCode = m_strAccessCode
        End Get
        Set(ByVal Value As String)
            m_strAccessCode = Value
        End Set
    End Property

    Public Property PCName() As String
        Get
            PCName = m_strPCName
        End Get
        Set(ByVal Value As String)
            m_strPCName = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_strUserName
        End Get
        Set(ByVal Value As String)
            m_strUserName = Value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            IPAddress = m_strIPAddress
        End Get

        Set(ByVal Value As String)
            m_strIPAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' These six properties share their names with six of CActiveLicense's properties.
    ''' CActiveLicense also holds the product name, heartbeat time and two handles, which this
    ''' request does not carry.
    ''' </summary>
    Public Sub New()
        MyBase.new()

        m_strPasskey = String.empty
        m_strSerialNumber = String.empty
        m_strAccessCode = String.empty
        m_strPCName = String.empty
        m_strUserName = String.empty
        m_strIPAddress = String.empty
    End Sub
End Class
