''' <summary>
''' Wizard step where the user picks a sales transaction type; Next maps the chosen name to a code,
''' stores it under force_trn_type in SharedSettingsDictionary, and hands off to frmFirstExport,
''' while Back returns to frmPermissions. Leaving the form through Cancel or the close box first
''' asks ConfirmMessage, and the shared isExitConfirmed flag tells FormClosed to end the whole
''' application.
''' </summary>
Public Class frmTransactionType
    Public strResult As String
    Private isApprovedRead As Boolean
    Private isApprovedWrite As Boolean
    Dim qbHandlerExport As New QBExporter.ProcessHandler
    Dim qbHandlerImport As New QBExporter.ProcessHandler
    Private Property BackgroundWorker2 As Object

    Private Sub frmTransactionType_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Set by FormClosing only after the user confirmed, so a cancelled close never reaches
        ' this exit.
        If isExitConfirmed Then
            Application.Exit()
        End If
    End Sub

    Private Sub frmTransactionType_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If ConfirmMessage() Then
            isExitConfirmed = True
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Dim trnType As String = ""

        ' For example "Sales Receipt" yields "88"; an unlisted item leaves trnType empty, and the
        ' empty code is still logged and stored.
        Select Case cmboTranType.SelectedItem.ToString
            Case "Sales Order" : trnType = "85"
            Case "Sales Receipt" : trnType = "88"
            Case "Invoice" : trnType = "91"
        End Select
        WriteWizardLog("selected trn type : " & trnType)
        SharedSettingsDictionary.Add("force_trn_type", trnType)
        ' Hiding instead of closing skips FormClosing, so no exit prompt appears and Back can
        ' reshow this form.
        Me.Visible = False
        frmFirstExport.Show()
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Visible = False
        frmPermissions.Show()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If ConfirmMessage() Then
            isExitConfirmed = True
            Application.Exit()
        End If
    End Sub

    Private Sub frmTransactionType_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        WriteWizardLog("started 3rd form")
        Dim force_trn_type As String = ""
        ' The local always starts empty, so the combo box always defaults to "Sales Order".
        If force_trn_type = "" Then
            force_trn_type = "Sales Order"
        End If
        Try
            cmboTranType.Text = force_trn_type
            cmboTranType.Select()
        Catch ex As Exception
            WriteErrorLog(force_trn_type & vbCrLf & ex.ToString)
        End Try
    End Sub


    Private Sub cmboTranType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmboTranType.SelectedIndexChanged
        ' Next stays disabled while the selected item's text is empty.
        If cmboTranType.SelectedItem.ToString = "" Then
            btnNext.Enabled = False
        Else
            btnNext.Enabled = True
        End If
    End Sub

End Class
