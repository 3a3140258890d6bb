''' <summary>
''' Writes messages to the Windows Application event log under one fixed source name. The
''' Information, Error and Warning helpers all go through Write with the matching entry type. Debug
''' messages take the same path only after WriteDebugLog has been set to True, and it is False on
''' construction.
''' </summary>
Public Class CErrorLog
    Private Const APP_NAME As String = "Predator FLM Service"
    Private m_bWriteDebugLog As Boolean

    Public Sub New()
        m_bWriteDebugLog = False
    End Sub

    Public Sub WriteInformation(ByVal strInformation As String)
        Write(strInformation, EventLogEntryType.Information)
    End Sub

    Public Sub WriteError(ByVal strError As String)
        Write(strError, EventLogEntryType.Error)
    End Sub

    Public Sub WriteWarning(ByVal strWarning As String)
        Write(strWarning, EventLogEntryType.Warning)
    End Sub
    Public Sub WriteDebugMessage(ByVal strDebugMessage As String)
        If m_bWriteDebugLog = True Then
            Write(strDebugMessage, EventLogEntryType.Information)
        End If
    End Sub

    Public Sub Write(ByVal strError As String, ByVal elType As EventLogEntryType)
        Dim el As EventLog

        Try
            el = New EventLog()

            ' The source is registered in the Application log on first use. Any failure here or
            ' while writing is swallowed by the empty Catch, so logging never throws to the
            ' caller.
            If EventLog.SourceExists(APP_NAME) = False Then
                EventLog.CreateEventSource(APP_NAME, "Application")
            End If

            el.Source = APP_NAME
            el.WriteEntry(strError, elType)
            el.Close()
            el = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Public WriteOnly Property WriteDebugLog() As Boolean
        Set(ByVal Value As Boolean)
            m_bWriteDebugLog = Value

            ' Turning debug logging on records that change; turning it off writes nothing.
            If m_bWriteDebugLog = True Then
                Write("Enabling extended error logging", EventLogEntryType.Information)
            End If
        End Set
    End Property
End Class
