''' <summary>
''' Tracks seat counts for one licensed product, identified by product name, serial number and
''' access code, under a GUID handle created at construction. Seats in use are never stored; every
''' method derives them as licensed minus available. GrantLicense takes one available seat and
''' ReleaseLicense gives one back, each logging through the global error log. The LicensedSeats
''' setter resizes the pool without disturbing seats already in use.
''' </summary>
Friend Class CLicense
    Private m_strProductName As String
    Private m_strSerialNumber As String
    Private m_strAccessCode As String
    Private m_lLicensedSeats As String
    Private m_lAvailableSeats As String
    Private m_strHandle As String

    Public Property Handle() As String
        Get
            Handle = m_strHandle
        End Get
        Set(ByVal Value As String)
            m_strHandle = Value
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

    Public Property LicensedSeats() As Long
        Get
            LicensedSeats = m_lLicensedSeats
        End Get

        Set(ByVal Value As Long)
            Dim lInUse As Long
            ' In-use is derived, not stored; for example, 5 licensed with 2 available means 3 in
            ' use.
            lInUse = m_lLicensedSeats - m_lAvailableSeats

            ' A new size smaller than the seats in use is ignored silently and both counts stay
            ' unchanged. Otherwise available moves by the same amount as the new size, so with 3
            ' in use, setting 10 leaves 7 available.
            If Value < lInUse Then
                Exit Property
            End If

            m_lLicensedSeats = Value
            m_lAvailableSeats = m_lLicensedSeats - lInUse
        End Set
    End Property

    Public ReadOnly Property AvailableSeats() As Long
        Get
            AvailableSeats = m_lAvailableSeats
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        m_strProductName = ""
        m_strSerialNumber = ""
        m_strAccessCode = ""
        m_lLicensedSeats = 0
        m_lAvailableSeats = 0
        ' Each instance gets its own GUID string as its handle, so two licenses with the same
        ' product and serial still differ by handle.
        m_strHandle = System.Guid.NewGuid.ToString()
    End Sub

    Public Sub New(ByVal strProductName As String, ByVal strSerialNumber As String, ByVal strAccessCode As String, ByVal lLicensedSeats As Long)
        MyBase.new()

        m_strProductName = strProductName
        m_strSerialNumber = strSerialNumber
        m_strAccessCode = strAccessCode

        ' A seat count below 1 is stored as 0 licensed seats.
        If lLicensedSeats < 1 Then
            m_lLicensedSeats = 0
        Else
            m_lLicensedSeats = lLicensedSeats
        End If

        m_lAvailableSeats = lLicensedSeats
        m_strHandle = System.Guid.NewGuid.ToString()
    End Sub

    Public Function GrantLicense() As Boolean
        Dim lInUse As Long
        lInUse = m_lLicensedSeats - m_lAvailableSeats

        ' Succeeds whenever at least one seat is free. With 5 licensed and 0 available, in-use
        ' equals 5 and the grant is refused.
        If lInUse < m_lLicensedSeats Then
            ' The message is logged before the decrement, so granting from 5 of 5 reports "License
            ' 5 of 5" and leaves 4 available.
            Globals.g_ErrorLog.WriteInformation("License " & m_lAvailableSeats & " of " & m_lLicensedSeats & " for " & m_strProductName & " granted.")
            m_lAvailableSeats = m_lAvailableSeats - 1
            GrantLicense = True
        Else
            Globals.g_ErrorLog.WriteInformation("Unable to grant " & m_strProductName & " license because of " & m_lLicensedSeats & " Licenses all are currently in use")
            GrantLicense = False
        End If
    End Function

    Public Function ReleaseLicense() As Boolean
        Dim lInUse As Long
        lInUse = m_lLicensedSeats - m_lAvailableSeats

        ' Refused when nothing is in use, so repeated releases can't push available above
        ' licensed.
        If lInUse > 0 Then
            m_lAvailableSeats = m_lAvailableSeats + 1

            ' The message is logged after the increment, so it shows the count with the returned
            ' seat included.
            Globals.g_ErrorLog.WriteInformation("License " & m_lAvailableSeats & " of " & m_lLicensedSeats & " for " & m_strProductName & " released.")
            ReleaseLicense = True
        Else
            Globals.g_ErrorLog.WriteInformation("Unable to release license for " & m_strProductName)
            ReleaseLicense = False
        End If
    End Function
End Class
