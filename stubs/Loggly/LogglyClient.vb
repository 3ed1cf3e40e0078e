' Stand-in for the Loggly client (a cloud log service, not served here): each event is written
' as one JSON line to loggly.log in the program's folder instead of being sent.

Public Interface ILogglyClient
    Sub Log(ByVal logEvent As LogglyEvent)
End Interface

Public Class LogglyEvent
    Public ReadOnly Property Data As New Dictionary(Of String, Object)
End Class

Public Class LogglyClient
    Implements ILogglyClient

    Private Shared ReadOnly fileLock As New Object

    Public Sub Log(ByVal logEvent As LogglyEvent) Implements ILogglyClient.Log
        Dim line As String = JsonConvert.SerializeObject(logEvent.Data)
        SyncLock fileLock
            File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "loggly.log"), line & Environment.NewLine)
        End SyncLock
    End Sub
End Class
