''' <summary>
''' Holds a heartbeat reply: a numeric validation code plus an old and a new passkey. A new instance
''' starts with code 0 and both passkeys empty, so a freshly built reply never yields Nothing from
''' any property.
''' </summary>
Friend Class CHeartbeatMessageResponse
    Private m_lValidationCode As Long
    Private m_strOldPasskey As String
    Private m_strNewPasskey As String

    Public Property ValidationCode() As Long
        Get
            ValidationCode = m_lValidationCode
        End Get

        Set(ByVal Value As Long)
            m_lValidationCode = Value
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

    Public Sub New()
        MyBase.New()

        m_lValidationCode = 0
        m_strOldPasskey = ""
        m_strNewPasskey = ""
    End Sub
End Class
