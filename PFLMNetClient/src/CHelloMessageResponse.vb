''' <summary>
''' Holds the reply to a hello message as an old and a new passkey. Both are plain settable strings
''' that start empty rather than Nothing, so a freshly built reply always returns text.
''' </summary>
Friend Class CHelloMessageResponse
    Private m_strOldPasskey As String
    Private m_strNewPasskey As String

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

        m_strOldPasskey = ""
        m_strNewPasskey = ""
    End Sub
End Class
