Imports QB_Setup_Wizard

' One test a step, through the forms' own handlers, the way the wizard joins them.
Public Class StepTests
    Implements IDisposable

    Private ReadOnly Steps As Global.QB_Setup_Wizard.My.MyProject.MyForms = Global.QB_Setup_Wizard.My.MyProject.Forms

    Public Sub New()
        Begin()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
    End Sub

    <Fact>
    Public Sub Step1_WellFormedLoginIsRefusedByTheLicenceServerAndStaysOnStep1()
        Dim step1 As frmMain_1 = Steps.frmMain_1
        step1.Show()
        Find(Of TextBox)(step1, "txtUser").Text = "user@example.com"
        Find(Of TextBox)(step1, "txtPass").Text = "secret"
        Expect("OK")
        Click(step1, "btnNext")

        Assert.True(Until(Function() Said.Count = 1))
        Assert.Equal("This account does not have Plugin License." & vbCrLf & "Please contact Zendanor.", Said(0))
        Assert.Contains("""Path"":""/auth""", Requests())
        Assert.True(step1.Visible)
        Assert.False(Steps.frmMain_2.Visible)
    End Sub

    <Theory>
    <InlineData("", "Please fill in user name and password")>
    <InlineData("user.example.com", "Please enter a valid email as user name.")>
    Public Sub Step1_RefusesAnEmptyOrNonEmailUserWithoutAsking(ByVal user As String, ByVal message As String)
        Dim step1 As frmMain_1 = Steps.frmMain_1
        step1.Show()
        Find(Of TextBox)(step1, "txtUser").Text = user
        Find(Of TextBox)(step1, "txtPass").Text = "secret"
        Expect("OK")
        Click(step1, "btnNext")

        Assert.Equal({message}, Said)
        Assert.Equal("", Requests())
    End Sub
End Class
