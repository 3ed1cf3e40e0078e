''' <summary>
''' Copies the delimited-text parsing choices from this form's controls into the shared modMain
''' fields and flags that new settings are being created. It then shows frmSourceFinish modally and
''' closes itself.
''' </summary>
Public Class frmSourceText

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click

        If chckHeaders.Checked = False Then
            strHasHeader = "0"
        Else
            strHasHeader = "1"
        End If

        If chkQualifier.Checked = True Then
            strQualifierIn = txtQalifier.Text
        Else
            ' The literal string "null" marks "no qualifier", not a Nothing reference.
            strQualifierIn = "null"
        End If

        If RadioComma.Checked = True Then
            strDelimIn = "44"
        ElseIf RadioSemiColon.Checked Then
            strDelimIn = "59"
        ElseIf RadioTab.Checked Then
            ' Delimiters are kept as character codes: "44", "59", and "9" for Tab.
            strDelimIn = "9"
        ElseIf RadioOther.Checked Then
            ' Typed text is stored as is, not turned into a character code. If no radio button is
            ' checked, strDelimIn keeps its previous value.
            strDelimIn = txtDelim.Text
        End If

        isCreateNewSettings = True

        ' ShowDialog blocks, so this form closes only after frmSourceFinish is dismissed.
        frmSourceFinish.ShowDialog()
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
