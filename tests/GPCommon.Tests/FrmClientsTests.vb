''' <summary>
''' Checks frmClients' search list. It should list clients by name, trim the search text, match
''' brackets, percent signs and asterisks literally, and restore the full list. It should also hand
''' back the chosen client's id and name and hide itself.
''' </summary>
Public Class FrmClientsTests
    <Fact>
    Public Sub FrmClients_SearchesAndHandsBackTheChosenClient()
        Dim clients As New DataTable()
        clients.Columns.Add("id")
        clients.Columns.Add("name")
        clients.Rows.Add("3", "Zeta Foods")
        clients.Rows.Add("7", "Acme Ltd")
        clients.Rows.Add("9", "Acme Trading")
        clients.Rows.Add("12", "Deli [50%*]")
        Using form As New GPCommon.frmClients()
            form.Show()
            form.InitSource(clients)
            Dim list As ListBox = form.Controls("lstClients")
            Assert.Equal("Acme Ltd", list.GetItemText(list.Items(0)))

            ' Padded " trad " still matches only Acme Trading, so the search is expected to trim
            ' the text and ignore case.
            form.Controls("txtSearch").Text = " trad "
            CType(form.Controls("btnSearch"), Button).PerformClick()
            Assert.Equal(1, list.Items.Count)
            form.Controls("txtSearch").Text = "[50%*"
            CType(form.Controls("btnSearch"), Button).PerformClick()
            Assert.Equal("Deli [50%*]", list.GetItemText(list.Items.Cast(Of Object)().Single()))
            CType(form.Controls("btnAll"), Button).PerformClick()
            Assert.Equal(4, list.Items.Count)

            ' Index 3 is Zeta Foods, last in name order; its id "3" comes back as the number 3.
            list.SelectedIndex = 3
            CType(form.Controls("btnSelect"), Button).PerformClick()
            Assert.Equal(3, form.SelectedClientID)
            Assert.Equal("Zeta Foods", form.SelectedClientName)
            Assert.False(form.Visible)
        End Using
    End Sub
End Class
