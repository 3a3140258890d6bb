''' <summary>
''' Holds the reply to a license request: a numeric error code with its description, an old and a
''' new passkey, a handle, and a customer number. The constructor zeroes the error code and customer
''' number and empties the error text and both passkeys.
''' </summary>
Friend Class CLicenseRequestResponse
    Private m_lErrorCode As Long
    Private m_strError As String
    Private m_strOldPasskey As String
    Private m_strNewPasskey As String
    Private m_strHandle As String
    Private m_lCustomerNumber As String

    Public Property ErrorCode() As Long
        Get
            ErrorCode = m_lErrorCode
        End Get

        Set(ByVal Value As Long)
            m_lErrorCode = Value
        End Set
    End Property

    Public Property ErrorDescription() As String
        Get
            ErrorDescription = m_strError
        End Get

        Set(ByVal Value As String)
            m_strError = Value
        End Set
    End Property
    Public Property OldPasskey() As String
        Get
            OldPasskey = m_strOldPasskey
        End Get

        Set(ByVal Value As String)
            m_strOldPasskey = Value
        End Set
    End Property

    Public Property NewPasskey() As String
        Get
            NewPasskey = m_strNewPasskey
        End Get

        Set(ByVal Value As String)
            m_strNewPasskey = Value
        End Set
    End Property

    ''' <summary>
    ''' Handle is not set in the constructor, so it reads Nothing until it is assigned, unlike the
    ''' other string properties.
    ''' </summary>
    Public Property Handle() As String
        Get
            Handle = m_strHandle
        End Get
        Set(ByVal Value As String)
            m_strHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as a Long even though it starts at 0 like the error code; callers read it as a
    ''' number.
    ''' </summary>
    Public Property CustomerNumber() As Long
        Get
            CustomerNumber = m_lCustomerNumber
        End Get
        Set(ByVal Value As Long)
            m_lCustomerNumber = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        m_lErrorCode = 0
        m_strError = ""
        m_strOldPasskey = ""
        m_strNewPasskey = ""
        m_lCustomerNumber = 0
    End Sub
End Class
