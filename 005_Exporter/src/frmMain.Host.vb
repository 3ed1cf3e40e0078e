''' <summary>
''' The run plumbing around the export code: the login worker hands over to
''' ProcessAllFiles, backProcess runs each profile named in exportArray, and its end starts
''' Timer1, whose tick ends the program. The log goes to log4net, logText/logLine and the
''' window; a host such as 006's wizard hands in outerBackProcess to get the progress reports.
''' </summary>
Partial Public Class frmMain
    Inherits Form

    Public logLine As String
    Public outerBackProcess As BackgroundWorker
    Private IsLogToCloud As Boolean

    Private Sub backLoginProcess_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles backLoginProcess.RunWorkerCompleted
        ProcessAllFiles()
    End Sub

    ' ProcessCurrentFile keeps these once set (a host may preset them), so each profile of the run
    ' starts them clear and reads its own settings.
    Private Sub backProcess_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles backProcess.DoWork
        For Each profile As Object In exportArray
            CurrentFile = profile
            IsDoNotSend = False
            bToChange = False
            isToAddExpressions = False
            DataTypeAsString = ""
            RemoveCols = New Collection
            ProcessCurrentFile()
        Next
    End Sub

    Private Sub backProcess_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles backProcess.ProgressChanged
        txtLog.Text = logText
    End Sub

    Private Sub backProcess_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles backProcess.RunWorkerCompleted
        txtLog.Text = logText
        Timer1.Enabled = True
    End Sub

    Public Sub WriteInfoLog(ByVal strLog As String)
        AddToLog(strLog)
        log.Info(strLog)
    End Sub

    Public Sub WriteWarnLog(ByVal strLog As String)
        AddToLog(strLog)
        log.Warn(strLog)
    End Sub

    Public Sub WriteErrorLog(ByVal strLog As String)
        AddToLog(strLog)
        log.Error(strLog)
    End Sub

    Public Sub WriteDebugLog(ByVal strLog As String)
        log.Debug(strLog)
    End Sub

    Private Sub AddToLog(ByVal strLog As String)
        logLine = strLog
        logText = logText & strLog & vbCrLf
        Dim worker As BackgroundWorker = If(outerBackProcess, backProcess)
        If worker IsNot Nothing AndAlso worker.IsBusy Then
            worker.WorkerReportsProgress = True
            worker.ReportProgress(CType(processStatus, Integer))
        End If
    End Sub

    ''' <summary>The rule the row loop of DataTable2CSV_Change applies inline: a value holding the
    ''' qualifier gets it doubled and is wrapped, one holding the separator is wrapped.</summary>
    Private Function GetValidCsvValue(ByVal value As String, ByVal qualifier As String, ByVal sepChar As String) As String
        If value.IndexOf(qualifier) > -1 Then
            Return qualifier & value.Replace(qualifier, qualifier & qualifier) & qualifier
        ElseIf value.IndexOf(sepChar) > -1 Then
            Return qualifier & value & qualifier
        End If
        Return value
    End Function
End Class
