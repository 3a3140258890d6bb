''' <summary>
''' Carries the passkey for a hello message, pre-filled from the class constant so a new instance
''' already holds it until Passkey is set.
''' </summary>
Friend Class CHelloMessage
    Private Const INITIAL_PASSKEY As String = "YOUR_INITIAL_PASSKEY"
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
        MyBase.new()

        m_strPasskey = INITIAL_PASSKEY
    End Sub
End Class
