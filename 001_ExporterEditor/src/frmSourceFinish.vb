''' <summary>
''' Read-only form that shows strSettingID in lblConfigFile when it loads, and closes when btnDone
''' is clicked, without changing any value.
''' </summary>
Public Class frmSourceFinish

    Private strFileTypes As String

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        Me.Close()

    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub frmSourceFinish_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        lblConfigFile.Text = strSettingID

    End Sub

End Class
