''' <summary>
''' Edits GeneralSettings (key, value); frmMain.btnGeneral binds the grid to the loaded table.
''' </summary>
Public Class frmGeneral

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim dt As DataTable = CType(dgViewGeneral.DataSource, DataTable)
        ' Empty cells are written as "" so every row keeps its value element.
        For Each dr As DataRow In dt.Rows
            If dr.RowState <> DataRowState.Deleted AndAlso IsDBNull(dr("value")) Then dr("value") = ""
        Next
        dt.AcceptChanges()
        dt.DataSet.WriteXml(AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml", XmlWriteMode.WriteSchema)
        MsgBox("Saved successfully To : " & AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")
    End Sub

End Class
