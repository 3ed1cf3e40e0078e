Imports Exporter
Imports System
Imports System.Configuration
Imports System.Web

''' <summary>
''' First wizard step: it signs the user in against the web API and, on success, hands over to
''' frmPermissions. Load relaunches the program elevated when it was started without arguments and
''' exits this instance; otherwise it prefills the saved credentials. Next checks the input, copies
''' it into the shared strUser and strPass, and runs LoginUser on BackgroundWorker1. LoginUser
''' reports failure only by setting strResult, so RunWorkerCompleted treats an empty strResult as
''' success, starts the BackgroundWorker2 notification and hides this form.
''' </summary>
Public Class frmLogin
    ''' <summary>
    ''' Empty means the login succeeded; btnNext_Click clears it before each attempt.
    ''' </summary>
    Public strResult As String 'Global var to save the result of installing QuickBooks plugin

#Region "Messages Functions"
    Private Sub frmLogin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The flag is shared with the other wizard steps, so a close confirmed on any step counts
        ' here too.
        If isExitConfirmed = True Then
            Application.Exit()
        End If
    End Sub

    Private Sub frmLogin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Ask if really exit wizard
        If ConfirmMessage() = True Then
            isExitConfirmed = True
        Else
            e.Cancel = True
        End If
    End Sub
#End Region

#Region "loading"
    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'We do need admin for that
        WriteWizardLog("started 1st form")
        AddHandler Application.ApplicationExit, AddressOf OnApplicationExit

        Dim arguments() As String = Environment.GetCommandLineArgs()

        ' Any argument at all marks the elevated run; the relaunch passes "admin", but the value
        ' itself is never checked.
        If arguments.Length > 1 Then
            WriteWizardLog("started 1st form with parameters")
        Else
            Dim startInfo As New ProcessStartInfo()
            startInfo.Verb = "runas" 'When you want to run a program that requires administrator rights, you use runas to run the program with those rights.
            ' The relaunch targets this same executable in the application base folder.
            startInfo.FileName = System.AppDomain.CurrentDomain.BaseDirectory() & AppDomain.CurrentDomain.FriendlyName
            startInfo.Arguments = "admin"

            WriteDebugLog("restarting As admin")
            Try
                Process.Start(startInfo)
            Catch ex As System.ComponentModel.Win32Exception
                'The user declined the elevation prompt: no admin instance starts, and this one closes
                WriteErrorLog(ex.ToString)
            End Try
            ' Application.Exit does not return early, so the rest of Load still runs and prefills
            ' the credentials before the form closes.
            isExitConfirmed = True
            Application.Exit()
        End If

        'new User in setting configuration
        Dim strSettingsFile As String = AppDomain.CurrentDomain.BaseDirectory() & "GeneralSettings.xml"
        ' A missing or unreadable GeneralSettings.xml is only logged, and the text boxes keep
        ' whatever they held.
        Try
            btnBack.Enabled = False
            'Set the version on the title
            Me.Text = Me.Text & "   " & "Version: " & My.Application.Info.Version.ToString
            txtUser.Text = GetSettings("apiuser", strSettingsFile)
            txtPass.Text = GetSettings("apipass", strSettingsFile)
        Catch ex As Exception
            WriteErrorLog(strSettingsFile & vbCrLf & ex.ToString)
        End Try
    End Sub

#End Region

#Region "Check Credentials"
    ''' <summary>
    ''' Values of ResponseStatus.Code; LoginUser sends any other code to its Case Else message.
    ''' </summary>
    Public Enum APIResponseCode
        Authorized = 1
        Disabled = 2
        NoLicense = 3
        NotExists = 4
    End Enum

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        strResult = ""

        'Check if the credentials are OK
        If txtPass.Text.Trim <> "" And txtUser.Text.Trim <> "" Then
            ' Both fields are trimmed before the checks, so input of only spaces counts as empty.
            If EmailAddressChecker(txtUser.Text.Trim) = False Then
                ShowMessage("Please enter a valid email as user name.")
                Exit Sub
            End If
        Else
            ShowMessage("Please fill in user name and password")
            Exit Sub
        End If

        'Disabe and lets start checking
        picProgress.Visible = True
        btnNext.Enabled = False

        ' The saved settings and the later steps use these trimmed copies, while LoginUser's first
        ' request sends the untrimmed text box values.
        strUser = txtUser.Text.Trim
        strPass = txtPass.Text.Trim
        ' btnNext stays disabled until RunWorkerCompleted, so RunWorkerAsync is not called again
        ' while the worker is busy.
        BackgroundWorker1.RunWorkerAsync()

        ' This is logged right after the worker starts, before the login result is known.
        WriteWizardLog("finished entering Zendanor credentials : + " + strUser)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If ConfirmMessage() = True Then
            isExitConfirmed = True
            Application.Exit()
        End If
    End Sub

#Region "Checkbox Hide Password"
    Private Sub chkPass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPass.CheckedChanged
        If chkPass.Checked = True Then
            txtPass.PasswordChar = "*"
        Else
            txtPass.PasswordChar = ""
        End If
    End Sub
#End Region

#Region "Backgroud worker for check password"
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' Any exception from LoginUser, such as a failed request or a reply that cannot be parsed,
        ' becomes the connection message, so a failure never leaves strResult empty.
        Try
            LoginUser()

        Catch ex As Exception
            'Somethink happen with our web server
            strResult = "There is a problem connecting to Zendanor's servers." & vbCrLf & "Please try again later."
            WriteErrorLog(ex.ToString)
        End Try
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' On success the form is hidden rather than closed, so FormClosing does not ask for
        ' confirmation, and Back on the next step can show it again.
        If strResult = "" Then
            BackgroundWorker2.RunWorkerAsync()
            Me.Visible = False
            frmPermissions.Show()
        Else
            ShowMessage(strResult)
        End If

        'Disable the pic and renable the button
        picProgress.Visible = False
        btnNext.Enabled = True
    End Sub
#End Region



#End Region

#Region "Login_User"
    Public Sub LoginUser()
        WriteWizardLog("Login User")

        ' The credentials go in the last two SendJson arguments; the later calls pass empty
        ' strings there.
        Dim result As String = SendJson(HttpUtility.UrlPathEncode(ConfigurationSettings.AppSettings("API_Auth_Url")), "", "GET", txtUser.Text, txtPass.Text)
        Dim resultObject As APILoginResponseStatus = DirectCast(Newtonsoft.Json.JsonConvert.DeserializeObject(result, GetType(APILoginResponseStatus)), APILoginResponseStatus)

        ' A reply that deserializes to Nothing makes this line throw, and DoWork reports it as a
        ' connection problem.
        Select Case resultObject.ResponseStatus.Code
            Case APIResponseCode.NotExists
                strResult = "User name or password are incorrect." & vbCrLf & "Please try again."
                WriteWizardLog(strResult)

            Case APIResponseCode.Disabled
                strResult = "Account Expired." & vbCrLf & "Please contact Zendanor."
                WriteWizardLog(strResult)

            Case APIResponseCode.NoLicense
                strResult = "This account does not have Plugin License." & vbCrLf & "Please contact Zendanor."
                WriteWizardLog(strResult)

            ' The credentials and token are saved before the account check below, so Load prefills
            ' them next time even if that check fails.
            Case APIResponseCode.Authorized
                'All look good
                'Save user name and password
                SaveSettings("apiuser", strUser, AppDomain.CurrentDomain.BaseDirectory() & "GeneralSettings.xml")
                SaveSettings("apipass", strPass, AppDomain.CurrentDomain.BaseDirectory() & "GeneralSettings.xml")
                SaveSettings("api_token", resultObject.ApiToken, AppDomain.CurrentDomain.BaseDirectory() & "GeneralSettings.xml")
                SaveSettings("use_api_token", "1", AppDomain.CurrentDomain.BaseDirectory() & "GeneralSettings.xml")
                ClientToken = resultObject.ApiToken
                ' strResult is still empty at this point, so this logs an empty line.
                WriteWizardLog(strResult)

                WriteWizardLog("getting client id")
                result = SendJson(HttpUtility.UrlPathEncode(ConfigurationSettings.AppSettings("account_api_url") & "?token=" & ClientToken), "", "GET", "", "")
                WriteWizardLog(result)
                Dim resultClient As IntegrationClient = DirectCast(Newtonsoft.Json.JsonConvert.DeserializeObject(result, GetType(IntegrationClient)), IntegrationClient)
                ' Exist = False sets strResult, which keeps the wizard on this step.
                If resultClient.Exist = False Then
                    'show error that it is not an old trial client
                    strResult = "This account is not a QuickBooks Plugin trial account." & vbCrLf & "Please start the trial as Zendanor For QuickBooks trial from Zendanor.com."
                    WriteErrorLog("error from integration server: " & resultClient.ErrorMessage)
                Else
                    'set onlien listener service clientid and save it in cloud
                    Dim onlineClientId As String = Guid.NewGuid.ToString
                    ' The folder setting is joined to the file name with no separator, so it must
                    ' end with one.
                    SaveSettings("clientid", onlineClientId, ConfigurationSettings.AppSettings("OnlineListener_Folder").Trim & "OnlineListenerSettings.xml")

                    Dim toSaveSettings As New Generic.Dictionary(Of String, String)
                    toSaveSettings.Add("signalr_client_id", onlineClientId)
                    WriteWizardLog("saving online listener id " & onlineClientId)

                    Dim postResult As PostResult = SaveSettingsToCloud(toSaveSettings)
                    ' Only a failed save sets strResult; a successful one leaves it empty, so the
                    ' login counts as successful.
                    If postResult.Success = False Then
                        strResult = "Could not save setttings to server. reason: " & postResult.Message
                    End If
                End If

            Case Else
                ' For example, Code 5 with Message "Busy" gives "Got an error from web API. Error
                ' Code: 5 Error Message: Busy".
                strResult = "Got an error from web API. Error Code: " & resultObject.ResponseStatus.Code & " Error Message: " & resultObject.ResponseStatus.Message
                WriteWizardLog(strResult)
        End Select
    End Sub
#End Region


#Region "Link Forgot Password"
    Private Sub lnkForgot_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkForgot.LinkClicked
        'Send the user to forgot password page
        Process.Start(ConfigurationSettings.AppSettings("ForgotPass_Link"))
    End Sub
#End Region

#Region "New Trial Functions"
    Private Sub txtUser_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUser.DoubleClick
        'Ignore - just to prevent the typing of the "please enter you user name" line
    End Sub

#Region "Link Create new Trial"

    Private Sub lnkNewTrial_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkNewTrial.LinkClicked
        'Open create new trial dialog

        Dim objNewAccount As New frmNewAccount
        ' The dialog is modal, so this form waits until it closes.
        objNewAccount.ShowDialog()

    End Sub


#End Region

#End Region

    ''' <summary>
    ''' This is started only by a successful login; its result and any exception are not checked.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        SendNotification("User Started the Wizard at : " & DateAndTime.Now.ToString() & " user: " & strUser)
    End Sub

End Class
