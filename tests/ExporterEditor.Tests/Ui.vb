' Drives frmMain as a user would: the program folder holds the settings files the test writes,
' hidden buttons are clicked through their Click event, and the dialogs the handlers open are
' answered by Answers.
Public Module Ui
    Public ReadOnly Dir As String = ProgramFolder()
    Public ReadOnly SettingFiles As String() = {"FileSettings", "GeneralSettings", "MainSettings", "changer", "join", "exp", "expfirst", "replace", "format", "sql", "union", "pivot", "split", "sqlparams"}

    ' xunit's test domain names its folder without the trailing separator that a started program's
    ' folder has, and the program joins file names straight onto it: give it one.
    Private Function ProgramFolder() As String
        Dim setup As AppDomainSetup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(AppDomain.CurrentDomain), AppDomainSetup)
        If Not setup.ApplicationBase.EndsWith("/") Then setup.ApplicationBase &= "/"
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    ' Removes every settings file; the given profiles, if any, become FileSettings.xml.
    Public Sub Reset(ParamArray profiles As String())
        For Each name As String In SettingFiles
            File.Delete(Dir & name & ".xml")
        Next
        If profiles.Length > 0 Then
            File.WriteAllText(Dir & "FileSettings.xml", "<files>" & String.Concat(profiles.Select(Function(p) "<file><name>" & p & "</name></file>")) & "</files>")
        End If
    End Sub

    ' Starts frmMain; the dialogs its start opens get the given answers, and no other dialog may open.
    Public Function Start(ParamArray answers As Action(Of Form)()) As frmMain
        ' as at a new start of the program: the first start's wizard loop reads this
        isCreateNewSettings = False
        Dim f As New frmMain
        Using a As New Answers(answers)
            f.Show()
            Pump(Function() f.cmboSettings.SelectedIndex > -1 AndAlso File.Exists(Dir & "GeneralSettings.xml"))
            a.AssertAllUsed()
        End Using
        Return f
    End Function

    Public Sub Pump(done As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(20)
        Do Until done() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Raises a button's Click, hidden or not (PerformClick skips hidden buttons; most of frmMain's
    ' are hidden). The dialogs it opens get the given answers, and no other dialog may open.
    Public Sub Click(b As Button, ParamArray answers As Action(Of Form)())
        Using a As New Answers(answers)
            GetType(Button).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(b, {EventArgs.Empty})
            a.AssertAllUsed()
        End Using
    End Sub

    Public Function Press(text As String) As Action(Of Form)
        Return Sub(f) Controls(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Function

    ' Types into an InputBox (OK) or the file name box of a file dialog (Open).
    Public Function Typed(text As String) As Action(Of Form)
        Return Sub(f)
                   Dim box As Control = Controls(f).FirstOrDefault(Function(c) TypeOf c Is TextBox)
                   If box Is Nothing Then box = Controls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   box.Text = text
                   Press(If(TypeOf box Is TextBox, "OK", "Open"))(f)
               End Sub
    End Function

    Public Function Controls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    ' One profile's table of a settings file, as written to disk.
    Public Function Table(file As String, profile As String) As DataTable
        Dim ds As New DataSet
        ds.ReadXml(Dir & file & ".xml")
        Return ds.Tables(profile)
    End Function

    Public Function Value(keyValues As DataTable, key As String) As String
        Return keyValues.Select("key = '" & key & "'")(0)("value").ToString
    End Function
End Module

' Answers the modal dialogs that open, in order, from a timer that ticks inside their own message
' loops. A dialog beyond the given answers is closed and counted. An answer runs posted
' to the dialog, after the tick: Mono's timer does not tick again while a tick runs, and an answer
' may open the next dialog.
Public Class Answers
    Implements IDisposable
    Private ReadOnly steps As Queue(Of Action(Of Form))
    Private ReadOnly seen As New HashSet(Of Form)
    Private WithEvents tmr As New Timer With {.Interval = 50}
    Private extra As Integer

    Public Sub New(ParamArray answers As Action(Of Form)())
        steps = New Queue(Of Action(Of Form))(answers)
        tmr.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles tmr.Tick
        seen.RemoveWhere(Function(f) Not f.Visible)
        Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not seen.Contains(f))
        If top Is Nothing Then Return
        seen.Add(top)
        If steps.Count > 0 Then
            Dim answer As Action(Of Form) = steps.Dequeue()
            top.BeginInvoke(New Action(Sub() answer(top)))
        Else
            extra += 1
            top.Close()
        End If
    End Sub

    Public Sub AssertAllUsed()
        Pump(Function() steps.Count = 0)
        Assert.Equal(0, steps.Count)
        Assert.Equal(0, extra)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
    End Sub
End Class
