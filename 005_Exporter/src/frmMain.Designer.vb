Partial Public Class frmMain
    Inherits Form

    Private components As IContainer
    Friend WithEvents txtLog As TextBox

    Public Sub New()
        InitializeComponent()
    End Sub

    ' The tray icon, the exit timer and the log shown when the window is opened.
    Private Sub InitializeComponent()
        components = New Container()
        Timer1 = New Timer(components)
        NotifyIcon1 = New NotifyIcon(components)
        txtLog = New TextBox()
        SuspendLayout()
        NotifyIcon1.Text = "Exporter"
        NotifyIcon1.Visible = True
        txtLog.Multiline = True
        txtLog.ReadOnly = True
        txtLog.ScrollBars = ScrollBars.Both
        txtLog.Dock = DockStyle.Fill
        Controls.Add(txtLog)
        ClientSize = New Size(640, 400)
        Text = "Exporter"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
