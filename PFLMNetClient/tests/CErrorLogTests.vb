Imports System.IO
Imports Xunit

''' <summary>
''' Each test first points Mono's event log at a new empty folder, so entries from earlier runs or
''' the other test are never counted.
''' </summary>
Public Class CErrorLogTests
    ' Mono keeps the event log as files under this folder while the variable is set.
    Private Shared Sub UseLocalEventLog()
        ' A GUID folder name makes the folder unique for every call.
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(strFolder)
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & strFolder)
    End Sub

    Private Shared Function EntriesHolding(ByVal strText As String) As List(Of EventLogEntry)
        ' Under a fresh folder the Application log may not exist yet; an empty list then stands
        ' for no entries instead of an exception.
        If Not EventLog.Exists("Application") Then Return New List(Of EventLogEntry)
        Dim el As New EventLog("Application")
        ' Entries are matched by a substring of their message, so each test uses text that no
        ' other test writes.
        Return el.Entries.Cast(Of EventLogEntry)().Where(Function(e) e.Message.Contains(strText)).ToList()
    End Function

    <Fact>
    Public Sub WriteErrorLandsAsOneErrorEntryHoldingTheText()
        UseLocalEventLog()
        Dim log As New CErrorLog()

        log.WriteError("the seat could not be granted")

        Dim entries = EntriesHolding("the seat could not be granted")
        Assert.Single(entries)
        Assert.Equal(EventLogEntryType.Error, entries(0).EntryType)
    End Sub

    <Fact>
    Public Sub WriteDebugMessageLandsOnlyOnceDebugLoggingIsOn()
        UseLocalEventLog()
        Dim log As New CErrorLog()

        log.WriteDebugMessage("first debug line")
        ' A new CErrorLog is expected to drop debug messages until WriteDebugLog is set.
        Assert.Empty(EntriesHolding("first debug line"))

        log.WriteDebugLog = True
        log.WriteDebugMessage("second debug line")
        Assert.Single(EntriesHolding("second debug line"))
    End Sub
End Class
