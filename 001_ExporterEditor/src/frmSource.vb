''' <summary>
''' First step of the new-profile wizard: profile name, source type and file, object type. Text
''' sources go on to frmSourceText or frmSourceFixed; the other sources finish here.
''' </summary>
Public Class frmSource

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        strSettingID = txtSettingID.Text
        strSource = txtSource.Text
        strObjectType = cmboTypes.Text

        If RadioDelimited.Checked Then
            srcType = SourceType.TXT_DELIM
            frmSourceText.ShowDialog()
        ElseIf RadioFixed.Checked Then
            srcType = SourceType.TXT_FIXED
            frmSourceFixed.ShowDialog()
        Else
            If RadioExcel.Checked Then srcType = SourceType.EXCEL
            If RadioODBC.Checked Then srcType = SourceType.ODBC
            If RadioSQL.Checked Then srcType = SourceType.SQL
            isCreateNewSettings = True
            frmSourceFinish.ShowDialog()
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
