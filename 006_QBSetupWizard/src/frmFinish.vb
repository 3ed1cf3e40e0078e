' The wizard's last step, shown by frmFirstExport when the first export and upload are done; Finish ends the wizard.
Public Class frmFinish
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblDone As New Label
    Friend WithEvents btnFinish As New Button

    Public Sub New()
        Me.Text = "Zendanor for QuickBooks Setup"
        lblDone.Text = "Setup is finished."
        lblDone.AutoSize = True
        lblDone.Location = New Point(20, 20)
        btnFinish.Text = "&Finish"
        btnFinish.Location = New Point(180, 60)
        Me.Controls.AddRange(New Control() {lblDone, btnFinish})
        Me.AcceptButton = btnFinish
        Me.ClientSize = New Size(280, 100)
    End Sub

    Private Sub btnFinish_Click(sender As Object, e As EventArgs) Handles btnFinish.Click
        Me.Close()
    End Sub

    Private Sub frmFinish_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        isExitConfirmed = True
        Application.Exit()
    End Sub
End Class
