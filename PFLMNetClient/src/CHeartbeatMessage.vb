''' <summary>
''' Carries a single passkey for a heartbeat message; it holds an empty string until Passkey is set.
''' </summary>
Friend Class CHeartbeatMessage
    Private m_strPasskey As String

    Public Property Passkey() As String
        Get
            Passkey = m_strPasskey
        End Get

        Set(ByVal Value As String)
            m_strPasskey = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        m_strPasskey = ""
    End Sub
End Class
