' Runs one wizard step that, once shown, uses a BackgroundWorker to save settings to the cloud,
' schedule an export with an HTTP POST, export items, price levels and customers from QuickBooks
' through a ProcessHandler, then upload items and customers through an Exporter form object. The
' worker thread writes the stage text and percentage into form fields before each ReportProgress
' call, and ProgressChanged reads them on the UI thread. isFinishedQB switches the sub bar from
' the QuickBooks handler to the uploader. When the worker completes without an error, the wizard
' moves to the finish form.
Imports QBExporter
Imports System.Web
Imports System.Configuration
Imports Newtonsoft.Json

Public Class frmFirstExport
    ''' <summary>
    ''' Does the QuickBooks export; its processStatus drives the sub bar until isFinishedQB is set,
    ''' and its ErrorStop status blocks both progress updates and the move to the finish form.
    ''' </summary>
    Dim qbHandlerExport As New ProcessHandler
    ''' <summary>
    ''' Used here only for its upload members and status; this file never shows it.
    ''' </summary>
    Dim objExport As New Exporter.frmMain
    ''' <summary>
    ''' Written on the worker thread and read in ProgressChanged, so each is assigned before the
    ''' matching ReportProgress call.
    ''' </summary>
    Dim strMainProgress As String
    Dim strSubProgress As String
    Dim isFinishedQB As Boolean
    Dim iMainPerc As Integer
    Private Sub frmFirstExport_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Back hides this form instead of closing it, so a confirmed close is the only path that
        ' ends the application here.
        If isExitConfirmed Then
            Application.Exit()
        End If
    End Sub

    Private Sub frmFirstExport_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ConfirmMessage() Then
            isExitConfirmed = True
        Else
            ' Cancelling the close keeps the wizard open when the user declines.
            e.Cancel = True
        End If
    End Sub

    Private Sub btnBack_Click(sender As System.Object, e As System.EventArgs) Handles btnBack.Click
        Me.Visible = False
        frmTransactionType.Show()
    End Sub


    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        If ConfirmMessage() Then
            isExitConfirmed = True
            Application.Exit()
        End If
    End Sub

    Private Sub backProcess_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles backProcess.DoWork
        ' your time-consuming work goes here. 
        WriteWizardLog("starting to export data from QB into Zendanor..")
        Dim objPostRes As PostResult
        ' Both cloud results are only logged, so a failed save or schedule does not stop the
        ' export.
        objPostRes = SaveSettingsToCloud()
        WriteDebugLog("sent settings to server.success: " & objPostRes.Success.ToString & " message: " & objPostRes.Message)
        strMainProgress = "Scheduling export on cloud..."
        iMainPerc = 35
        Me.backProcess.ReportProgress(35)
        WriteWizardLog("Scheduling export on cloud...")
        ' The whole URL, query string included, passes through UrlPathEncode before it is sent.
        Dim strPost As String = HttpUtility.UrlPathEncode(ConfigurationSettings.AppSettings("scheduler_api_url") &
                                                    "?ClientToken=" & ClientToken &
                                                    "&ApplicationId=" & ApplicationId.ToString)

        ' Posts an empty body and reads the JSON reply as a PostResult.
        objPostRes = JsonConvert.DeserializeObject(SendJson(strPost, "", "POST", "", ""), GetType(PostResult))
        WriteDebugLog("Scheduled export on cloud.success: " & objPostRes.Success.ToString & " message: " & objPostRes.Message)
        WriteWizardLog("Finished Scheduling export on cloud...")


        strMainProgress = "Exporting items..."
        WriteWizardLog(strMainProgress)
        iMainPerc = 40
        Me.backProcess.ReportProgress(40)
        ' The handler gets this worker so its export runs on the same background thread that
        ' reports progress.
        qbHandlerExport.backProcess = Me.backProcess
        qbHandlerExport.cAppName = ConfigurationSettings.AppSettings("QB_Export_AppName")
        qbHandlerExport.CompanyFile = strcompanyFile
        qbHandlerExport.ExportItems()

        strMainProgress = "Exporting fixed price levels..."
        WriteWizardLog(strMainProgress)
        iMainPerc = 45
        Me.backProcess.ReportProgress(45)
        qbHandlerExport.ExportFixedPriveLevels()
        ' Set after the fixed price levels finish, so the next report (50) carries the new stage.
        iMainPerc = 50

        strMainProgress = "Exporting per item price levels..."
        WriteWizardLog(strMainProgress)
        Me.backProcess.ReportProgress(50)
        qbHandlerExport.ExportPerItemPriceLevels()

        iMainPerc = 60
        strMainProgress = "Exporting customers..."
        WriteWizardLog(strMainProgress)
        Me.backProcess.ReportProgress(60)
        qbHandlerExport.ExportCustomers()
        ' From the next report on, ProgressChanged shows the uploader's status instead of the
        ' QuickBooks handler's.
        isFinishedQB = True

        iMainPerc = 70
        strMainProgress = "Uploading items and prices..."
        WriteWizardLog(strMainProgress)
        Me.backProcess.ReportProgress(70)
        objExport.outerBackProcess = Me.backProcess
        objExport.IsFirstSetup = True
        objExport.IsToMap = True
        objExport.CurrentFile = "items"
        objExport.DataTypeAsString = "Items"
        objExport.ProcessCurrentFile()
        ' Saved filters run only after an items upload that reports it finished.
        If objExport.FinishedUploading Then
            objExport.RunSavedFilters()
        End If

        iMainPerc = 90
        strMainProgress = "Uploading customers..."
        WriteWizardLog(strMainProgress)
        Me.backProcess.ReportProgress(90)
        ' IsToMap is still True from the items upload.
        objExport.IsFirstSetup = False
        objExport.CurrentFile = "customers"
        objExport.DataTypeAsString = "Accounts"
        objExport.ProcessCurrentFile()

        iMainPerc = 95

        iMainPerc = 100
        Me.backProcess.ReportProgress(100)
        WriteWizardLog("finished uploading data")
    End Sub

    ''' <summary>
    ''' The bar value comes from iMainPerc, not e.ProgressPercentage, so both must agree.
    ''' </summary>
    Private Sub backProcess_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles backProcess.ProgressChanged
        ' update progress bar here

        Try
            ' On an error it returns before touching either bar, and it sends a notification on
            ' each report made while the status stays ErrorStop.
            If qbHandlerExport.processStatus = ProcessHandler.statusCodes.ErrorStop Then
                lblError.Text = "Error while exporting from QB. Please contact support."
                SendNotification("Auto-Message from QB Wizard: error while exporting , User: " & strUser & vbCrLf _
                                 & qbHandlerExport.logText)
                Exit Sub
            End If

            If objExport.processStatus = Exporter.statusCodes.ErrorStop Then
                lblError.Text = "Error while uploading data. Please contact support."
                SendNotification("Auto-Message from QB Wizard: error while uploading , User: " & strUser & vbCrLf _
                                 & objExport.logText)
                Exit Sub
            End If

            ProgressBarMain.Value = iMainPerc
            lblProgressMain.Text = strMainProgress

            If isFinishedQB = False Then
                ' processStatus is used directly as the bar value; the ErrorStop check above keeps
                ' -1 from reaching it.
                ProgressBarSub.Value = qbHandlerExport.processStatus
                lblProgressSub.Text = qbHandlerExport.logLine
            Else
                ProgressBarSub.Value = objExport.processStatus
                lblProgressSub.Text = objExport.logLine
            End If

        Catch ex As Exception
            ' Any failure while updating, such as a status outside the bar's range, is logged with
            ' both handlers' logs and sent as a notification.
            WriteWizardLog("error while uploading , User: " & strUser & vbCrLf _
                                 & qbHandlerExport.logText & vbCrLf & objExport.logText)
            lblError.Text = "Error while uploading data. Please contact support."
            SendNotification("Auto-Message from QB Wizard: error while uploading , User: " & strUser & vbCrLf _
                                 & qbHandlerExport.logText & vbCrLf & objExport.logText)
        End Try

    End Sub

    Private Sub backProcess_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backProcess.RunWorkerCompleted
        ' e.Error is set when DoWork threw; the wizard then stays on this step.
        If e.Error IsNot Nothing Then
            WriteWizardLog("error while exporting , User: " & strUser & vbCrLf & e.Error.ToString)
            lblError.Text = "Error while uploading data. Please contact support."
            Exit Sub
        End If
        ' A failed export from QuickBooks ends in ErrorStop (-1), which is no bar value: the wizard stays on
        ' this step with the error that ProgressChanged showed.
        If qbHandlerExport.processStatus = ProcessHandler.statusCodes.ErrorStop Then Exit Sub
        ProgressBarSub.Value = qbHandlerExport.processStatus
        Me.Visible = False
        frmFinish.Show()
    End Sub

    Private Sub frmFirstExport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Starts the bars at 30 because earlier wizard steps come before this export.
        Me.ProgressBarMain.Value = 30
        iMainPerc = 30
        strMainProgress = "Exporting from quickBooks..."
        Me.lblProgressMain.Text = "Exporting from quickBooks..."
        Me.lblProgressSub.Text = "Saving settings to cloud..."
        ' ReportProgress throws unless this is True, so it must be set before RunWorkerAsync.
        Me.backProcess.WorkerReportsProgress = True
        Me.backProcess.RunWorkerAsync()
    End Sub

    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs) Handles btnNext.Click

    End Sub

    Private Sub frmFirstExport_Load(sender As Object, e As EventArgs) Handles Me.Load
        WriteWizardLog("started 4th form")
    End Sub
End Class
