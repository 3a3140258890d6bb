' Asks the licence server for a seat as a program that uses the library would:
' hello, licence request, heartbeat, then release, printing each result.
' Usage: example <server> <port> <serial number> <access code>
Module MExample
    Sub Main(ByVal args As String())
        If args.Length <> 4 Then
            Console.WriteLine("Usage: example <server> <port> <serial number> <access code>")
            Environment.Exit(2)
        End If

        Dim lErrorCode As Long
        Dim strError As String = ""

        Using Client As New CPFLMNetClient(args(0), CLng(args(1)), 10)
            Report("Hello", Client.SendHelloMessage(lErrorCode, strError), lErrorCode, strError)
            Report("License request", Client.SendLicenseRequestMessage(args(2), args(3), Environment.MachineName, _
                                                                       Environment.UserName, lErrorCode, strError), lErrorCode, strError)
            Report("Heartbeat", Client.SendHeartbeatMessage(lErrorCode, strError), lErrorCode, strError)
            Report("License release", Client.SendLicenseReleaseMessage(lErrorCode, strError), lErrorCode, strError)
        End Using
    End Sub

    Private Sub Report(ByVal strStep As String, ByVal bResult As Boolean, ByVal lErrorCode As Long, ByVal strError As String)
        Console.WriteLine(strStep & ": " & bResult & " (code " & lErrorCode & ") " & strError)
    End Sub
End Module
