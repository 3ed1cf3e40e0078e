'==================================================================================================================================================
'Module      : frmSourceFixed
'
'Purpose     : Create Fixed-Width datasources.
'
'Complexity  : Low
'==================================================================================================================================================

Public Class frmSourceFixed

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub RadioFixed_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub RadioDelimited_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub RadioExcel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub RadioODBC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub RadioSQL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Stores the form's choices in variables declared outside this class, so they must all be set
    ''' before frmSourceFinish is shown and reads its settings.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ' The header choice is kept as the string "0" or "1", not as a Boolean.
        If Not chckHeaders.Checked Then
            strHasHeader = "0"
        Else
            strHasHeader = "1"
        End If
        ' When no qualifier is used, the literal text "null" is stored rather than an empty
        ' string.
        If chkQualifier.Checked Then
            strQualifierIn = txtQalifier.Text
        Else
            strQualifierIn = "null"
        End If
        ' The column text is passed on as typed, with no parsing or checking.
        strFixedWidth = txtColIndex.Text
        isCreateNewSettings = True 'this will call the create new settings button click further.
        ' ShowDialog blocks, so this form closes only after the finish form is dismissed.
        frmSourceFinish.ShowDialog() 'Show the source finish form
        Me.Close()
    End Sub

End Class
