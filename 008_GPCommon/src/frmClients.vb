''' <summary>
''' Dialog that lets the user pick a client from a table whose rows have id and name columns.
''' InitSource must run before the form is used, because it binds the list to the table's default
''' view sorted by name. Search filters that view with a name LIKE pattern and binds the list to a
''' copy of the matching rows, while All clears the filter and rebinds the full view. Select or a
''' double-click stores the chosen id and name in public fields and hides the form, and Cancel hides
''' it without changing them.
''' </summary>
Public Class frmClients

  Private tblClients As DataTable

  Public SelectedClientID As Integer
  Public SelectedClientName As String

  Public Sub InitSource(ByVal tblSource As DataTable)

    tblClients = tblSource

    lstClients.DataSource = tblClients.DefaultView
    tblClients.DefaultView.Sort = "name asc"
    lstClients.DisplayMember = "name"

  End Sub

  Private Sub frmClients_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

  End Sub

  Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

    ' Single quotes are doubled so a name like O'Neil stays valid inside the RowFilter expression, and
    ' the LIKE wildcards * and % and the brackets are bracketed so they match as plain characters.
    tblClients.DefaultView.RowFilter = "name like '%" & System.Text.RegularExpressions.Regex.Replace(Me.txtSearch.Text.Trim.Replace("'", "''"), "[\[\]*%]", "[$0]") & "%'"
    Dim tblFoundClients As DataTable = tblClients.DefaultView.ToTable()

    Me.lstClients.DataSource = tblFoundClients.DefaultView

    lstClients.DisplayMember = "name"

  End Sub

  Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
    tblClients.DefaultView.RowFilter = ""
    lstClients.DataSource = tblClients.DefaultView
    lstClients.DisplayMember = "name"
  End Sub

  Private Sub HandleSelection()

    If (lstClients.SelectedItem IsNot Nothing) Then

      SelectedClientID = lstClients.SelectedItem("id").ToString()
      SelectedClientName = lstClients.SelectedItem("name").ToString()
      Me.Visible = False
    Else
      Main.ShowMessage("Please select a client")
    End If

  End Sub

  Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
    HandleSelection()
  End Sub

  Private Sub lstClients_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstClients.DoubleClick
    HandleSelection()
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Me.Visible = False
  End Sub

End Class
