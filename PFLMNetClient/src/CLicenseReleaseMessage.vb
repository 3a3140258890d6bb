''' <summary>
''' Carries the handle of a license to release; Handle stays an empty string until it is set.
''' </summary>
Friend Class CLicenseReleaseMessage
    Private m_strHandle As String

    Public Property Handle() As String
        Get
            Handle = m_strHandle
        End Get
        Set(ByVal Value As String)
            m_strHandle = Value
        End Set
    End Property

    Public Sub New()
        MyBase.new()

        m_strHandle = ""
    End Sub
End Class
