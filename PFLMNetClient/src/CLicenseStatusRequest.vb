''' <summary>
''' Identifies one status request by a GUID string generated in the constructor, so each instance
''' has a distinct value unless GUID is overwritten.
''' </summary>
Friend Class CLicenseStatusRequest
    Private m_strGUID As String

    Public Property GUID() As String
        Get
            GUID = m_strGUID
        End Get
        Set(ByVal Value As String)
            m_strGUID = Value
        End Set
    End Property

    Public Sub New()
        m_strGUID = System.Guid.NewGuid.ToString()
    End Sub
End Class
