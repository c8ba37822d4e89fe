''' <summary>
''' Writes a message to the Windows Event Log under the source named below. When asked, it first
''' registers that source in the "Doc PJA" log if the source does not exist yet. Any exception is
''' silently discarded.
''' </summary>
Public Class EventLogger
    Shared Sub LogEvent(ByVal sMessage As String, ByVal eventLogType As EventLogEntryType, ByVal createEventSource As Boolean)
        'Put into the Event Viewer a new entry with the sMessage
        Try
            If createEventSource = True Then
                If EventLog.SourceExists("TorneRoPjaSpl") = False Then
                    EventLog.CreateEventSource("TorneRoPjaSpl", "Doc PJA")
                End If
            End If
            Dim myLog As New EventLog()
            myLog.Source = "TorneRoPjaSpl"
            myLog.WriteEntry(sMessage, eventLogType)
        Catch
        End Try


    End Sub
End Class
