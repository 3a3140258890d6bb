''' <summary>
''' Records one active license: the product, serial number and access code it was issued under, its
''' passkey, the requesting PC's name, IP address and user name, when its last heartbeat arrived,
''' and two handle strings, its own and a parent one. All ten values come in through the
''' constructor. Every property is a plain get/set with no checks, so any code holding the object
''' can change any of them, including LastHeartbeat.
''' </summary>
Friend Class CActiveLicense
    Private m_strPasskey As String
    Private m_strSerialNumber As String
    Private m_strAccessCode As String
    Private m_strPCName As String
    Private m_strUserName As String
    Private m_strProductName As String
    ''' <summary>
    ''' Time of the most recent heartbeat; as a Date value type it can never be Nothing, and the
    ''' constructor always sets it from its argument.
    ''' </summary>
    Private m_dtLastHeartbeat As Date
    Private m_strHandle As String
    ''' <summary>
    ''' Kept separate from Handle; this class never links or compares the two.
    ''' </summary>
    Private m_strParentHandle As String
    Private m_strIPAddress As String

    Public Property Passkey() As String
        Get
            Passkey = m_strPasskey
        End Get

        Set(ByVal Value As String)
            m_strPasskey = Value
        End Set
    End Property

    Public Property ParentHandle() As String
        Get
            ParentHandle = m_strParentHandle
        End Get
        Set(ByVal Value As String)
            m_strParentHandle = Value
        End Set
    End Property

    Public Property Handle() As String
        Get
            Handle = m_strHandle
        End Get
        Set(ByVal Value As String)
            m_strHandle = Value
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

    Public Property ProductName() As String
        Get
            ProductName = m_strProductName
        End Get

        Set(ByVal Value As String)
            m_strProductName = Value
        End Set
    End Property

    Public Property LastHeartbeat() As Date
        Get
            LastHeartbeat = m_dtLastHeartbeat
        End Get

        Set(ByVal Value As Date)
            m_dtLastHeartbeat = Value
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
    ''' Parameter order differs from field order: IP address comes sixth, between PC name and user
    ''' name, and parent handle comes before handle. Callers must pass arguments in exactly this
    ''' sequence, because every parameter except the date is a String and a swapped pair would still
    ''' compile and land in the wrong fields.
    ''' </summary>
    Public Sub New(ByVal strPasskey As String, ByVal strProductName As String, ByVal strSerialNumber As String, ByVal strAccessCode As String, ByVal strPCName As String, ByVal strIPAddress As String, ByVal strUserName As String, ByVal dtLastHeartbeat As Date, ByVal strParentHandle As String, ByVal strHandle As String)
        MyBase.New()

        m_strPasskey = strPasskey
        m_strProductName = strProductName
        m_strSerialNumber = strSerialNumber
        m_strAccessCode = strAccessCode
        m_strPCName = strPCName
        m_strUserName = strUserName
        m_dtLastHeartbeat = dtLastHeartbeat
        m_strParentHandle = strParentHandle
        m_strHandle = strHandle
        m_strIPAddress = strIPAddress
    End Sub
End Class
