' One test a step, through the forms' own handlers, the way the wizard joins them.
Public Class StepTests
    Implements IDisposable

    ''' <summary>
    ''' The project's default form instances: each property returns one shared form per type, which
    ''' is why Finish disposes every open form after a test, so the next test gets new instances.
    ''' </summary>
    Private ReadOnly Steps As Global.QB_Setup_Wizard.My.MyProject.MyForms = Global.QB_Setup_Wizard.My.MyProject.Forms

    Public Sub New()
        ' xUnit builds a new class instance for each test, so Begin runs before every test: it
        ' sets a WinForms synchronization context, starts the local server once, empties its
        ' request log and the module state, and starts the dialog answerer.
        Begin()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test; Finish stops the answerer and disposes every open
        ' form with isExitConfirmed set while they close.
        Finish()
    End Sub

    <Fact>
    Public Sub Step1_WellFormedLoginIsRefusedByTheLicenceServerAndStaysOnStep1()
        ' These credentials pass the form's own checks, so a request goes to the /auth path and
        ' the server's refusal comes back as the only message, answered with OK.
        Dim step1 As frmLogin = Steps.frmLogin
        step1.Show()
        Find(Of TextBox)(step1, "txtUser").Text = "user@example.com"
        Find(Of TextBox)(step1, "txtPass").Text = "secret"
        Expect("OK")
        Click(step1, "btnNext")

        ' Until pumps messages so the reply to the licence check can arrive; waiting for exactly
        ' one message shows the refusal was shown once.
        Assert.True(Until(Function() Said.Count = 1))
        Assert.Equal("This account does not have Plugin License." & vbCrLf & "Please contact Zendanor.", Said(0))
        Assert.Contains("""Path"":""/auth""", Requests())
        Assert.True(step1.Visible)
        Assert.False(Steps.frmPermissions.Visible)
    End Sub

    <Theory>
    <InlineData("", "Please fill in user name and password")>
    <InlineData("user.example.com", "Please enter a valid email as user name.")>
    Public Sub Step1_RefusesAnEmptyOrNonEmailUserWithoutAsking(ByVal user As String, ByVal message As String)
        ' Both cases are stopped before any request: an empty user name, and a user name that is
        ' not an email address.
        Dim step1 As frmLogin = Steps.frmLogin
        step1.Show()
        Find(Of TextBox)(step1, "txtUser").Text = user
        Find(Of TextBox)(step1, "txtPass").Text = "secret"
        Expect("OK")
        Click(step1, "btnNext")

        Assert.Equal({message}, Said)
        ' An empty request log proves the form made no call.
        Assert.Equal("", Requests())
    End Sub

    <Fact>
    Public Sub Step2_ReadAndWriteApprovalsUnlockNextWhichSavesTheCompanyFile()
        ' NewCompanyFile writes a new temporary .qbw with items, price levels and a customer that
        ' the host side can open.
        Dim company As String = NewCompanyFile()
        Dim step2 As frmPermissions = Steps.frmPermissions
        step2.Show()
        Find(Of TextBox)(step2, "txtCompany").Text = company
        Expect("Yes")
        ' Assert.Single(Said) later proves the second click raised no dialog; Begin clears the
        ' unused answer before the next test.
        Expect("Yes") ' would answer a second confirmation, which must not come
        Click(step2, "btnApproveExp")
        Click(step2, "btnApproveExp") ' while its approval runs: nothing asked, nothing started again
        ' The read approval is done once picApproveRead shows; Next stays disabled until the write
        ' approval has succeeded as well.
        Assert.True(Until(Function() Find(Of PictureBox)(step2, "picApproveRead").Visible))
        Assert.Single(Said)
        Assert.False(Find(Of Button)(step2, "btnNext").Enabled)
        Click(step2, "btnApproveImp")
        Assert.True(Until(Function() Find(Of Button)(step2, "btnNext").Enabled))
        ' Requests returns the whole log as one string, so Contains matches the escaped JSON body
        ' wherever it was logged.
        Assert.Contains("{\""companyfile\"":\""" & company & "\""}", Requests())

        ' Next stores the path in QBExporterSettings.xml beside the test assembly, sets
        ' strcompanyFile and shows step 3.
        Click(step2, "btnNext")
        Assert.Equal(company, GetSettings("companyfile", AppDomain.CurrentDomain.BaseDirectory & "QBExporterSettings.xml"))
        Assert.Equal(company, strcompanyFile)
        Assert.True(Steps.frmTransactionType.Visible)
    End Sub

    <Fact>
    Public Sub Step2_AFileTheHostCannotOpenShowsItsErrorAndKeepsNextLocked_UntilTheRightFileIsChosen()
        Dim notACompany As String = NotACompanyFile()
        Dim step2 As frmPermissions = Steps.frmPermissions
        step2.Show()
        ' The answer types the path into the file dialog's name box and clicks Open, which puts it
        ' in the company field.
        Expect("Open", notACompany)
        Click(step2, "btnOpenFile")
        ' Clearing Said drops the file dialog's labels, so the confirmation lands at index 0 and
        ' the host's error at index 1.
        Said.Clear()
        Expect("Yes")
        Expect("OK")
        Click(step2, "btnApproveExp")

        Assert.True(Until(Function() Said.Count = 2))
        Assert.StartsWith("HRESULT = ", Said(1)) ' the host's error, as the handler words it
        Assert.False(Find(Of PictureBox)(step2, "picApproveRead").Visible)
        Assert.False(Find(Of Button)(step2, "btnNext").Enabled)

        ' The file chosen next replaces the first: its approvals unlock Next, and its path is sent.
        Dim company As String = NewCompanyFile()
        ' The good file replaces the bad one; its read approval must succeed even though the
        ' earlier one failed.
        Expect("Open", company)
        Click(step2, "btnOpenFile")
        Expect("Yes")
        Click(step2, "btnApproveExp")
        Assert.True(Until(Function() Find(Of PictureBox)(step2, "picApproveRead").Visible))
        Click(step2, "btnApproveImp")
        Assert.True(Until(Function() Find(Of Button)(step2, "btnNext").Enabled))
        Assert.Contains("{\""companyfile\"":\""" & company & "\""}", Requests())
    End Sub

    <Fact>
    Public Sub Step2_ApprovalsRunningAtOnceEachReportTheirOwnResult()
        ' The first write approval succeeds; a second round then starts a read against the
        ' unreadable file and a write against the good one, with their results arriving out of
        ' order.
        Dim company As String = NewCompanyFile()
        Dim step2 As frmPermissions = Steps.frmPermissions
        step2.Show()
        Dim file As TextBox = Find(Of TextBox)(step2, "txtCompany")
        file.Text = company
        Expect("Yes")
        Click(step2, "btnApproveImp")
        Assert.True(Until(Function() Find(Of PictureBox)(step2, "picApprovedWrite").Visible))

        ' The read approval starts against the unreadable file, and the field is restored before
        ' the write starts, so each approval works on the file it began with.
        file.Text = NotACompanyFile()
        Click(step2, "btnApproveExp")
        Threading.Thread.Sleep(2000) ' READ has failed; its result waits for the message loop
        file.Text = company
        Expect("OK")
        Click(step2, "btnApproveImp")

        ' Both approve buttons enabled again means neither approval is still running; Said holds
        ' the first confirmation and the read failure only.
        Assert.True(Until(Function() Said.Count = 2 AndAlso Find(Of Button)(step2, "btnApproveExp").Enabled AndAlso Find(Of Button)(step2, "btnApproveImp").Enabled))
        Assert.StartsWith("HRESULT = ", Said(1))
        Assert.False(Find(Of PictureBox)(step2, "picApproveRead").Visible)
        Assert.False(Find(Of Button)(step2, "btnNext").Enabled)
    End Sub

    <Fact>
    Public Sub Step2_WriteApprovalStillCountsWhenTheCloudCannotTakeTheCompanyFile()
        ' With Server set to Nothing, Begin starts a new server for the next test; this test
        ' cannot call Requests, which reads Server.RequestLog.
        Server.Stop()
        Server = Nothing
        Dim step2 As frmPermissions = Steps.frmPermissions
        step2.Show()
        Find(Of TextBox)(step2, "txtCompany").Text = NewCompanyFile()
        Expect("Yes")
        Expect("OK")
        Click(step2, "btnApproveImp")

        Assert.True(Until(Function() Find(Of PictureBox)(step2, "picApprovedWrite").Visible))
        ' Index 0 is the confirmation; index 1 is the error about the server, shown while the
        ' write approval still succeeds.
        Assert.StartsWith("Could not save setttings to server. reason: ", Said(1))
    End Sub

    <Fact>
    Public Sub Step3_StartsOnSalesOrderAndQueuesTheChosenTypeAsTheImportersCode()
        Dim step3 As frmTransactionType = Steps.frmTransactionType
        step3.Show()
        Dim types As ComboBox = Find(Of ComboBox)(step3, "cmboTranType")
        ' The three types in this order; the first is preselected, so Next is usable without a
        ' choice.
        Assert.Equal({"Sales Order", "Sales Receipt", "Invoice"}, types.Items.Cast(Of String)())
        Assert.Equal("Sales Order", types.Text)
        Assert.True(Find(Of Button)(step3, "btnNext").Enabled)

        types.SelectedItem = "Sales Receipt"
        Click(step3, "btnNext")
        ' Step 4 opens and sends the queue to the cloud first.
        Assert.True(Until(Function() Requests().Contains("{\""force_trn_type\"":\""88\""}")))
        ' The wait keeps step 4's background work from still running when Finish disposes the
        ' forms.
        Assert.True(Until(Function() Not Steps.frmFirstExport.backProcess.IsBusy))
    End Sub

    <Fact>
    Public Sub Step4_ExportsFromTheHostUploadsThroughTheExporterToItsLicenceCheckAndOpensStep5()
        ' Deleting the four CSV files first lets File.Exists prove this run wrote them.
        Dim exported As String = AppDomain.CurrentDomain.BaseDirectory & "exported_files\"
        Dim files As String() = {"qbitems.csv", "qbfixprices.csv", "qbitemprices.csv", "qbcusts.csv"}
        For Each name As String In files
            File.Delete(exported & name)
        Next
        ' Step 4 reads the company path that step 2 would have set, so the test sets it directly.
        strcompanyFile = NewCompanyFile()
        Dim step4 As frmFirstExport = Steps.frmFirstExport
        step4.Show()

        ' Showing step 4 starts its export and upload; frmFinish appearing marks the end of that
        ' run.
        Assert.True(Until(Function() Steps.frmFinish.Visible))
        Assert.All(files, Sub(name) Assert.True(File.Exists(exported & name), name))
        Dim sent As String = Requests()
        Assert.Contains("""Path"":""/wizard/scheduler?ClientToken=&ApplicationId=13""", sent)
        Assert.Contains("ItemServiceRet", sent) ' the items' main categories
        Assert.Contains("""Key\"": \""Accounts\""", sent) ' the customers' mapping
        Assert.Contains("""Path"":""/auth?pluginId=generic""", sent)
        Assert.Equal("Error while uploading data. Please contact support.", Find(Of Label)(step4, "lblError").Text)
    End Sub

    <Fact>
    Public Sub Step4_StaysWithAnErrorWhenTheCloudCannotBeReached()
        ' Without a server the upload fails, so the form stays on step 4 with the upload error.
        Server.Stop()
        Server = Nothing
        strcompanyFile = NewCompanyFile()
        Dim step4 As frmFirstExport = Steps.frmFirstExport
        step4.Show()

        Assert.True(Until(Function() Not step4.backProcess.IsBusy))
        Assert.Equal("Error while uploading data. Please contact support.", Find(Of Label)(step4, "lblError").Text)
        Assert.True(step4.Visible)
        Assert.False(Steps.frmFinish.Visible)
    End Sub

    <Fact>
    Public Sub Step4_StaysWithTheHostsErrorWhenItCannotOpenTheCompanyFile()
        strcompanyFile = NotACompanyFile()
        Dim step4 As frmFirstExport = Steps.frmFirstExport
        Dim completed As Boolean
        ' Waiting on this flag instead of IsBusy makes the label check follow the form's own
        ' completion work.
        AddHandler step4.backProcess.RunWorkerCompleted, Sub() completed = True ' after the wizard's own handler returns
        step4.Show()

        Assert.True(Until(Function() completed))
        Assert.Equal("Error while exporting from QB. Please contact support.", Find(Of Label)(step4, "lblError").Text)
        Assert.True(step4.Visible)
        Assert.False(Steps.frmFinish.Visible)
    End Sub

    <Fact>
    Public Sub CancelAsksToConfirmLogsTheReasonAndPostsTheWizardLogOnExit()
        Steps.frmLogin.Show() ' its Load hooks the exit
        Dim step3 As frmTransactionType = Steps.frmTransactionType
        step3.Show()
        ' The first Cancel is answered No, so the wizard stays on step 3.
        Expect("No")
        Click(step3, "btnCancel")
        Assert.True(step3.Visible)
        ' The second Cancel is confirmed, then the reason prompt gets the typed text and OK.
        Expect("Yes")
        Expect("OK", "trying another tool")
        ' The exit event comes at the end of the message loop, as in the program.
        Dim user As New Timer With {.Interval = 100}
        ' The click comes from inside the message loop that Application.Run starts; Run returns
        ' once step 3 closes, and only then are the log and messages checked.
        AddHandler user.Tick, Sub()
                                  user.Stop()
                                  Click(step3, "btnCancel")
                              End Sub
        user.Start()
        Application.Run(step3)

        ' The confirmation appears once per Cancel, followed by the reason prompt.
        Assert.Equal({"Are you sure you want to leave Zendanor for Quickbooks Setup?", "Are you sure you want to leave Zendanor for Quickbooks Setup?",
                      "To help us help you - please specify the reason you are quiting the wizard"}, Said)
        ' The typed reason, the settings path and the wizard log all reach the server when the
        ' wizard exits.
        Assert.Contains("reason : trying another tool", Requests())
        Assert.Contains("""Path"":""/wizard/settings""", Requests())
        Assert.Contains("wizard_log", Requests())
        Assert.False(step3.Visible)
    End Sub
End Class
