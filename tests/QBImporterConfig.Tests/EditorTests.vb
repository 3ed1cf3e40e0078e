''' <summary>Jobs 1-3 of QBEditor through its own handlers.</summary>
Public Class EditorTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own QBEditor. Dispose closes it and removes the files the editor saved
    ''' into BaseDir, as well as the temp folder.
    ''' </summary>
    Private ReadOnly frm As New QBEditor
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "qbcfg-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Dispose()
        ' The editor saves into BaseDir and not into the temp folder, so these files are deleted
        ' by name after each test.
        For Each f As String In {"MainSettings.xml", "headers.xml", "items.xml", "accounts.xml"}
            File.Delete(Path.Combine(BaseDir, f))
        Next
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function Rows(t As DataTable) As IEnumerable(Of String)
        ' Flattens every cell of every row into one sequence, row by row. A single row with empty
        ' key and value yields {"", ""}.
        Return t.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Select(Function(v) CStr(v)))
    End Function

    <Fact>
    Public Sub Job1_MainSettings_CreatedWhenMissingThenEditedAndSaved()
        frm.Show()
        Dim grid As DataTable = Find(Of DataGridView)(frm, "dgMain").DataSource
        ' Showing the form creates MainSettings.xml if it is absent. The grid then starts with one
        ' row whose key and value are empty.
        Assert.True(File.Exists(Path.Combine(BaseDir, "MainSettings.xml")))
        Assert.Equal({"", ""}, Rows(grid))
        grid.Rows(0)("key") = "appname"
        grid.Rows(0)("value") = "My plugin"
        grid.Rows.Add("companyfile", "/data/company.xml")
        ' The save button must return exactly one string, and that string ends with the settings
        ' file's name.
        Assert.EndsWith("MainSettings.xml", Assert.Single(Click(frm, "btnSaveMain")))
        ' A second editor loads the file again, which shows that both the edited first row and the
        ' added row were written.
        Using again As New QBEditor
            again.Show()
            Assert.Equal({"appname", "My plugin", "companyfile", "/data/company.xml"}, Rows(Find(Of DataGridView)(again, "dgMain").DataSource))
        End Using
    End Sub

    ''' <summary>
    ''' Selects a tab and optionally a document type. It then clicks load, which must return no
    ''' strings, fills source and target on the grid's last row, and clicks save, which must return
    ''' exactly one string.
    ''' </summary>
    Private Function Mapping(tab As String, load As String, grid As String, source As String, target As String, save As String, Optional docType As String = Nothing) As DataGridView
        Dim tabs As TabControl = Find(Of TabControl)(frm, "tabPager")
        tabs.SelectedTab = tabs.TabPages(tab)
        If docType IsNot Nothing Then Find(Of ComboBox)(frm, "cmboDocType").SelectedItem = docType
        Assert.Empty(Click(frm, load))
        Dim dg As DataGridView = Find(Of DataGridView)(frm, grid)
        Dim t As DataTable = dg.DataSource
        t.Rows(t.Rows.Count - 1)("source") = source
        t.Rows(t.Rows.Count - 1)("target") = target
        Assert.Single(Click(frm, save))
        Return dg
    End Function

    Private Shared Function Choices(dg As DataGridView, col As Integer) As IEnumerable(Of String)
        ' Reads the drop-down items of a combo-box column. Column 0 holds source fields and column
        ' 1 holds target fields.
        Return DirectCast(dg.Columns(col), DataGridViewComboBoxColumn).Items.Cast(Of String)
    End Function

    <Fact>
    Public Sub Job2_Mappings_LoadSourcesAndTargetsAndSaveWhatTheImporterReads()
        ' The Load buttons read order.xml and accountfields.xml from the working directory.
        File.WriteAllText(Path.Combine(dir, "order.xml"), "<orders><order><OrderNo>1</OrderNo><Customer>A</Customer><Sku>X</Sku></order></orders>")
        File.WriteAllText(Path.Combine(dir, "accountfields.xml"), "<accounts><account><AccName>A</AccName><AccPhone>1</AccPhone></account></accounts>")
        Dim cwd As String = Environment.CurrentDirectory
        ' The current directory is process-wide, so the Finally restores it even when an assertion
        ' fails.
        Environment.CurrentDirectory = dir
        Try
            frm.Show()
            Dim dg As DataGridView = Mapping("tabHeaders", "btnLoadSourceHeaders", "dgHeaders", "Customer", "CustomerFullName", "btnSaveHeaders", "Invoice")
            ' The header sources are the element names of the order record, in document order.
            Assert.Equal({"OrderNo", "Customer", "Sku"}, Choices(dg, 0))
            Assert.Contains("PaymentTerms", Choices(dg, 1))
            dg = Mapping("tabItems", "btnLoadItems", "dgItems", "Sku", "ItemName", "btnItmes")
            ' Items reuse the order fields as their sources.
            Assert.Equal({"OrderNo", "Customer", "Sku"}, Choices(dg, 0))
            dg = Mapping("tabAccounts", "btnLoadAccounts", "dgAccounts", "AccPhone", "Phone", "btnSaveAccounts")
            ' Account sources come from accountfields.xml and not from the order file.
            Assert.Equal({"AccName", "AccPhone"}, Choices(dg, 0))
        Finally
            Environment.CurrentDirectory = cwd
        End Try
        Dim headers As New DataSet
        headers.ReadXml(Path.Combine(BaseDir, "headers.xml"))
        ' headers.xml holds two tables: doctype with the selected type, and headers with the
        ' mapped source and target pair.
        Assert.Equal({"Invoice"}, Rows(headers.Tables("doctype")))
        Assert.Equal({"Customer", "CustomerFullName"}, Rows(headers.Tables("headers")))
        ' items.xml and accounts.xml each hold one table whose only row is the source and target
        ' pair saved above.
        For Each saved As String() In {New String() {"items.xml", "Sku", "ItemName"}, New String() {"accounts.xml", "AccPhone", "Phone"}}
            Dim ds As New DataSet
            ds.ReadXml(Path.Combine(BaseDir, saved(0)))
            Assert.Equal(saved.Skip(1), Rows(ds.Tables(0)))
        Next
    End Sub

    <Fact>
    Public Sub Job3_TestConnection_ShowsTheHostsAnswer()
        Dim company As String = Path.Combine(dir, "company.xml")
        File.WriteAllText(company, "<QBCompany/>")
        ' Runs once with version 12 and once with an empty version; both must report a working
        ' connection.
        For Each version As String In {"12", ""}
            WriteMainSettings("appname", "Config test", "companyfile", company, "version", version)
            Using editor As New QBEditor
                editor.Show()
                Assert.Equal({"connection is ok!"}, Click(editor, "Button1"))
            End Using
        Next
        ' After connecting, the company file holds an IntegratedAppRet whose AppName is the
        ' appname taken from the settings.
        Assert.Equal("Config test", XElement.Load(company).Element("IntegratedAppRet").Element("AppName").Value)
    End Sub

    <Fact>
    Public Sub TestConnection_HostErrorsShowTheMessagesForTheirCodes()
        Dim company As String = Path.Combine(dir, "company.xml")
        File.WriteAllText(company, "<QBCompany/>")
        ' A separate session manager holds the file in single-user mode, so the middle case is
        ' refused. The Finally closes it after all three cases.
        Dim other As New QBFC12Lib.QBSessionManager
        other.OpenConnection2("", "other", QBFC12Lib.ENConnectionType.ctLocalQBD)
        other.BeginSession(company, QBFC12Lib.ENOpenMode.omSingleUser)
        ' Each case pairs a companyfile setting with the start of its expected message: an empty
        ' path, the file that is held, and a path that does not exist.
        Dim cases As String()() = {New String() {"", "You must have QuickBooks running to run this program."},
                                   New String() {company, "The company file is open in single user mode and there is already another application accessing it."},
                                   New String() {Path.Combine(dir, "none.xml"), "HRESULT = -2147220456 (80040418) "}}
        Try
            For Each c As String() In cases
                WriteMainSettings("companyfile", c(0))
                Using editor As New QBEditor
                    editor.Show()
                    Assert.StartsWith(c(1), Assert.Single(Click(editor, "Button1")))
                End Using
            Next
        Finally
            other.CloseConnection()
        End Try
    End Sub
End Class
