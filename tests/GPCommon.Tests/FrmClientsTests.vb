Public Class FrmClientsTests
    <Fact>
    Public Sub FrmClients_SearchesAndHandsBackTheChosenClient()
        Dim clients As New DataTable()
        clients.Columns.Add("id")
        clients.Columns.Add("name")
        clients.Rows.Add("3", "Zeta Foods")
        clients.Rows.Add("7", "Acme Ltd")
        clients.Rows.Add("9", "Acme Trading")
        Using form As New GPCommon.frmClients()
            form.Show()
            form.InitSource(clients)
            Dim list As ListBox = form.Controls("lstClients")
            Assert.Equal("Acme Ltd", list.GetItemText(list.Items(0)))

            form.Controls("txtSearch").Text = " trad "
            CType(form.Controls("btnSearch"), Button).PerformClick()
            Assert.Equal(1, list.Items.Count)
            CType(form.Controls("btnAll"), Button).PerformClick()
            Assert.Equal(3, list.Items.Count)

            list.SelectedIndex = 2
            CType(form.Controls("btnSelect"), Button).PerformClick()
            Assert.Equal(3, form.SelectedClientID)
            Assert.Equal("Zeta Foods", form.SelectedClientName)
            Assert.False(form.Visible)
        End Using
    End Sub
End Class
