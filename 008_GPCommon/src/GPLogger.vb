''' <summary>
''' The library's log: every message goes to log4net under the GPCommon logger; debug text is also
''' appended to the caller's DebugLog when one is passed.
''' </summary>
Public Class GPLogger
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(GPLogger))

    Public Shared Sub WriteErrorLog(ByVal msg As String)
        log.Error(msg)
    End Sub

    Public Shared Sub WriteInfoLog(ByVal msg As String)
        log.Info(msg)
    End Sub

    Public Shared Sub WriteDebugLog(ByVal msg As String, Optional ByRef DebugLog As String = "")
        log.Debug(msg)
        DebugLog &= msg & vbCrLf
    End Sub
End Class
