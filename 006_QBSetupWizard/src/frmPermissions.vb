' Runs the wizard step where the user picks a QuickBooks company file and grants it two separate
' approvals, export (read) and import (write), each on its own BackgroundWorker. An approve button
' checks the path and asks the user to confirm only when neither approval exists yet. It then
' configures its ProcessHandler and starts its worker, which opens and then always closes a
' session, records the approval and posts settings to the cloud, leaving any exception message in
' its own result string. The matching completion handler, back on the UI thread, shows a tick or
' the error and enables Next once both flags are set. Next and Back hide this form and show the
' following or previous step.
Imports System.Configuration

Public Class frmPermissions
    ''' <summary>
    ''' Export result: empty means the export worker finished without an exception; otherwise it
    ''' holds the exception message that the completion handler shows and tests.
    ''' </summary>
    Public strResult As String
    Dim strResultImport As String 'The import (WRITE) approval's own result: the two workers may run at once
    ''' <summary>
    ''' Set by the worker once its session opens and again by the completion handler; once either
    ''' flag is true, later approvals skip the confirmation prompt.
    ''' </summary>
    Dim isApprovedRead As Boolean
    Dim isApprovedWrite As Boolean
    ''' <summary>
    ''' Each approval has its own handler, so each keeps its own application name and session; both
    ''' are configured on the UI thread before their worker starts.
    ''' </summary>
    Dim qbHandlerExport As New QBExporter.ProcessHandler
    Dim qbHandlerImport As New QBExporter.ProcessHandler
    ''' <summary>
    ''' Exits the whole application only after an exit was confirmed, since this file moves between
    ''' wizard steps by hiding forms rather than closing them.
    ''' </summary>
    Private Sub frmPermissions_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If isExitConfirmed Then
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Every close attempt asks for confirmation; refusing cancels the close, so FormClosed never
    ''' runs.
    ''' </summary>
    Private Sub frmPermissions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If ConfirmMessage() Then
            isExitConfirmed = True
        Else
            e.Cancel = True
        End If
    End Sub
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        WriteWizardLog("moving next")
        ' The path saved to the XML beside the executable is trimmed, while the shared
        ' strcompanyFile keeps the untrimmed text.
        SaveSettings("companyfile", txtCompany.Text.Trim(), AppDomain.CurrentDomain.BaseDirectory + "QBExporterSettings.xml")

        strcompanyFile = txtCompany.Text
        ' Hidden, not closed, so the exit prompt in FormClosing is not raised.
        Me.Visible = False
        frmTransactionType.Show()
    End Sub
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Visible = False
        frmLogin.Show()
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If ConfirmMessage() Then
            ' The shared flag is set before Application.Exit starts closing forms.
            isExitConfirmed = True
            Application.Exit()
        End If
    End Sub

    Private Sub btnApproveExp_Click(sender As Object, e As EventArgs) Handles btnApproveExp.Click
        WriteWizardLog("approving export data from QB..")
        strResult = ""
        ' An empty path or a file that does not exist stops here, before the handler is touched or
        ' a worker starts.
        If txtCompany.Text <> "" Then
            If Not IO.File.Exists(txtCompany.Text) Then
                WriteWizardLog("Could not find company file " + txtCompany.Text)
                ShowMessage("Could not find company file.")
                Exit Sub
            End If
        Else
            ShowMessage("Please enter company file path.")
            Exit Sub
        End If
        Dim dr As DialogResult = Nothing
        ' Only the first approval asks for QuickBooks to be running with the Administrator user;
        ' after either approval has succeeded the prompt is skipped.
        If isApprovedRead Or isApprovedWrite Then
            dr = DialogResult.Yes
        Else
            dr = MessageBox.Show("Please make sure to have QuickBooks running and Administrator user logged on. Continue?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
        If dr = DialogResult.Yes Then
            WriteWizardLog("export is approved")
            qbHandlerExport.IsSetPref = True
            ' The name comes from appSettings; the import side reads QB_Import_AppName, so the two
            ' approvals use different application names.
            qbHandlerExport.cAppName = ConfigurationSettings.AppSettings("QB_Export_AppName")
            qbHandlerExport.CompanyFile = txtCompany.Text
            picProgress.Visible = True
            ' The handler is configured before this call because DoWork reads it on a worker
            ' thread. The button stays disabled while the worker is busy, as a second
            ' RunWorkerAsync would throw InvalidOperationException.
            btnApproveExp.Enabled = False
            BackgroundWorker1.RunWorkerAsync()
        End If
    End Sub

    Private Sub btnOpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click
        WriteWizardLog("selecting company file..")
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.Filter = "QuickBooks company files (*.qbw)|*.qbw"
        OpenFileDialog1.FileName = ""
        ' With ValidateNames off, the dialog does not reject file names it would otherwise treat
        ' as invalid.
        OpenFileDialog1.ValidateNames = False
        If (OpenFileDialog1.ShowDialog() = DialogResult.OK) Then
            txtCompany.Text = OpenFileDialog1.FileName
            strcompanyFile = txtCompany.Text
            SharedSettingsDictionary("companyfile") = strcompanyFile
        End If
        ' If the dialog is cancelled, this logs the previous path, because strcompanyFile is then
        ' unchanged.
        WriteWizardLog("selected company file: " + strcompanyFile)
    End Sub

    Private Sub btnApproveImp_Click(sender As Object, e As EventArgs) Handles btnApproveImp.Click
        WriteWizardLog("starting approval for data import into QB")
        strResultImport = ""
        If txtCompany.Text <> "" Then
            If Not IO.File.Exists(txtCompany.Text) Then
                WriteWizardLog("Could not find company False " + txtCompany.Text)
                ShowMessage("Could not find company file.")
                Exit Sub
            End If
        Else
            ShowMessage("Please enter company file path.")
            Exit Sub
        End If
        Dim dr As DialogResult = Nothing
        ' Same rule as export: a prior approval of either kind skips the prompt.
        If isApprovedRead Or isApprovedWrite Then
            dr = DialogResult.Yes
        Else
            dr = MessageBox.Show("Please make sure to have QuickBooks running and Administrator user logged on. Continue?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
        If dr = DialogResult.Yes Then
            WriteWizardLog("import is approved")
            qbHandlerImport.IsSetPref = True
            qbHandlerImport.cAppName = ConfigurationSettings.AppSettings("QB_Import_AppName")
            qbHandlerImport.CompanyFile = txtCompany.Text
            picProgress2.Visible = True
            btnApproveImp.Enabled = False
            BackgroundWorker2.RunWorkerAsync()
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            ' Runs on the worker thread; the approval flag is set only if opening the session does
            ' not throw, and Finally closes the session on every outcome.
            qbHandlerExport.OpenConnectionBeginSession()
            isApprovedRead = True

            ' The cloud post is inside the same Try, so a throw here also fills strResult and the
            ' approval is reported as failed; a returned PostResult with Success false is only
            ' logged.
            Dim res As PostResult = SaveSettingsToCloud()
            WriteDebugLog("sent settings to server." + _
                          "success: " + res.Success.ToString + _
                          " message: " + res.Message)

        Catch ex As Exception
            strResult = ex.Message
            WriteErrorLog(ex.ToString())
        Finally
            qbHandlerExport.EndSessionCloseConnection()
        End Try

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Re-enabled on either outcome, so the user can retry after an error.
        btnApproveExp.Enabled = True
        If strResult = "" Then
            picProgress.Visible = False
            picApproveRead.Visible = True
            isApprovedRead = True
            ' Next needs both approvals: for example, export done and import not yet leaves Next
            ' disabled.
            If isApprovedRead And isApprovedWrite Then
                btnNext.Enabled = True
            End If
        Else
            picProgress.Visible = False
            ' Case-insensitive substring test: a message such as "Could not start QuickBooks"
            ' lowercases to contain the key and takes the exit path; any other message is shown
            ' and reported.
            If strResult.ToLower().IndexOf("could not start quickbooks") > -1 Then
                ' The path is saved first so the rerun started from the shortcut finds it in the
                ' XML when Load prefills the box.
                SaveSettings("companyfile", txtCompany.Text.Trim(), AppDomain.CurrentDomain.BaseDirectory + "QBExporterSettings.xml")

                ShowMessage("You are using Windows User Access Control." + vbCrLf + vbCrLf _
                   + "Threfore , in order to enable the plugin access to QuickBooks ,the wizard will now close itself." + vbCrLf + vbCrLf _
                   + "You need to run the wizard again from your Desktop Shortcut or Programs menu.")
                ' After notifying, End stops the program outright instead of closing forms through
                ' FormClosing, so no exit prompt appears.
                SendNotification("Auto-Message from QB Wizard , User Access Control Error" + vbCrLf + strResult)
                End
            Else
                ShowMessage(strResult)
                SendNotification("Auto-Message from QB Wizard" + vbCrLf + strResult)
            End If
        End If

    End Sub

    Private Sub BackgroundWorker2_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Try
            qbHandlerImport.OpenConnectionBeginSession()
            isApprovedWrite = True

            ' A throw from the cloud post lands in strResultImport, marking the import approval as
            ' failed.
            Dim res As PostResult = SaveSettingsToCloud()
            WriteDebugLog("sent settings to server." + _
              "success: " + res.Success.ToString + _
              " message: " + res.Message)

        Catch ex As Exception
            strResultImport = ex.Message
            WriteErrorLog(ex.ToString())
        Finally
            qbHandlerImport.EndSessionCloseConnection()
        End Try

    End Sub
    Private Sub BackgroundWorker2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        btnApproveImp.Enabled = True
        If strResultImport = "" Then
            ' After a successful import approval the company path is posted again; a throw becomes
            ' a failed PostResult, so a network error only shows a message and the approval is
            ' still recorded.
            Dim dic As New Dictionary(Of String, String)
            dic.Add("companyfile", txtCompany.Text.Trim())
            Dim res As PostResult
            Try
                res = SaveSettingsToCloud(dic)
            Catch ex As Exception
                res = New PostResult With {.Success = False, .Message = ex.Message}
            End Try
            If res.Success = False Then
                ShowMessage("Could not save setttings to server. reason: " + res.Message)
            End If

            picProgress2.Visible = False
            picApprovedWrite.Visible = True
            isApprovedWrite = True
            If isApprovedRead And isApprovedWrite Then
                btnNext.Enabled = True
            End If
        Else
            picProgress2.Visible = False
            If strResultImport.ToLower().IndexOf("could not start quickbooks") > -1 Then
                ' The path is posted to the server before End, so it is kept even though the
                ' process stops right after.
                Dim dic As New Dictionary(Of String, String)
                dic.Add("companyfile", txtCompany.Text.Trim())
                Dim res As PostResult
                Try
                    res = SaveSettingsToCloud(dic)
                Catch ex As Exception
                    res = New PostResult With {.Success = False, .Message = ex.Message}
                End Try
                If res.Success = False Then
                    ShowMessage("Could not save setttings to server. reason: " + res.Message)
                End If

                ShowMessage("You are using Windows User Access Control." + vbCrLf + vbCrLf _
                    + "Threfore , in order to enable the plugin access to QuickBooks ,the wizard will now close itself." + vbCrLf + vbCrLf _
                    + "You need to run the wizard again from your Desktop Shortcut or Programs menu.")
                SendNotification("Auto-Message from QB Wizard , User Acceess Control Error " + vbCrLf + strResultImport)
                End
            Else
                ShowMessage(strResultImport)
                SendNotification("Auto-Message from QB Wizard" + strResultImport)
            End If
        End If
    End Sub

    Private Sub frmPermissions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        WriteWizardLog("started 2nd form")

        Dim qbFile As String = AppDomain.CurrentDomain.BaseDirectory + "QBExporterSettings.xml"
        Try
            ' Prefills from the settings XML; any exception leaves the box unchanged and is logged
            ' together with the file path.
            txtCompany.Text = GetSettings("companyfile", qbFile)
        Catch ex As Exception
            WriteErrorLog(qbFile + vbCrLf + ex.ToString())
        End Try
    End Sub

End Class
