''' <summary>
''' Drives the SQL tab of frmMain against a Postgres database reached over ODBC and checks what
''' lands in the settings files. After three order rows are seeded, a statement with a $$$maxid$$$
''' placeholder is saved twice: first with no connection type, then as ODBC, which is also copied
''' into GeneralSettings.xml. The placeholder is then filled through the parameters grid, sqlparams
''' is switched on, the filtered rows are previewed, and an unfiltered statement is exported to CSV.
''' The steps share the open form and the program folder's files, so their order matters.
''' </summary>
Public Class SqlTests
    <Fact>
    Public Sub OdbcSource_SavesPreviewsWithParametersAndExports()
        Using pg As New Postgres()
            Using cn As New OdbcConnection(pg.ConnectionString)
                cn.Open()
                Call New OdbcCommand("CREATE TABLE orders (id int, name text)", cn).ExecuteNonQuery()
                For Each row As Object() In {New Object() {1, "Chair"}, New Object() {2, "Table"}, New Object() {3, "Lamp"}}
                    Dim ins As New OdbcCommand("INSERT INTO orders VALUES (?, ?)", cn)
                    ins.Parameters.AddWithValue("id", row(0))
                    ins.Parameters.AddWithValue("name", row(1))
                    ins.ExecuteNonQuery()
                Next
            End Using
            ' Deletes every settings file and writes a FileSettings.xml that names only the Orders
            ' profile, so each Table(..., "Orders") below reads this test's data.
            Reset("Orders")
            Dim f As frmMain = Start()
            f.TabControl1.SelectedTab = f.tabSQL
            f.richTextSQL.Text = "SELECT id, name FROM orders WHERE id <= $$$maxid$$$ ORDER BY id"

            ' no connection type: nothing is saved
            Click(f.btnSaveSql, Press("OK"))
            Assert.Equal("", Table("sql", "Orders").Rows(0)("statement"))

            ' Index 1 is the type that the save records as odbc = 1 in both MainSettings and
            ' GeneralSettings.
            f.cmboDbType.SelectedIndex = 1
            f.txtConStr.Text = pg.ConnectionString
            ' also into GeneralSettings: Yes, then the two "saved" messages
            Click(f.btnSaveSql, Press("Yes"), Press("OK"), Press("OK"))
            Assert.Equal(f.richTextSQL.Text, Table("sql", "Orders").Rows(0)("statement"))
            Assert.Equal("1", Value(Table("MainSettings", "Orders"), "odbc"))
            Dim general As New DataSet
            general.ReadXml(Dir & "GeneralSettings.xml")
            Assert.Equal(pg.ConnectionString, Value(general.Tables(0), "connection"))
            Assert.Equal("1", Value(general.Tables(0), "odbc"))

            f.TabControl1.SelectedTab = f.tabSQLParameters
            Dim params As DataTable = CType(f.dgSqlParams.DataSource, DataTable)
            ' The parameter name is the text between the $$$ markers; value 2 keeps ids 1 and 2,
            ' the Chair and Table the preview expects.
            params.Rows(0)("parameter") = "maxid"
            params.Rows(0)("value") = "2"
            f.TabControl1.SelectedTab = f.tabMain
            CType(f.dgMainSettings.DataSource, DataTable).Rows.Add("sqlparams", "1")
            Click(f.btnSaveParams, Press("OK"))
            Click(f.btnSaveMainSettings, Press("OK"))
            Click(f.btnPreviewSql)
            ' Single requires exactly one open preview form, so this one is closed straight after
            ' the check.
            Dim pv As frmPreview = Application.OpenForms.OfType(Of frmPreview).Single()
            Assert.Equal({"Chair", "Table"}, CType(pv.dgPreview.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("name").ToString))
            pv.Close()

            f.TabControl1.SelectedTab = f.tabSQL
            f.richTextSQL.Text = "SELECT id, name FROM orders ORDER BY id"
            ' Only the two saved messages are answered; any further dialog would be closed by
            ' Answers and counted, failing the click.
            Click(f.btnSaveSql, Press("OK"), Press("OK"))
            Dim outDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(outDir)
            ' The export is expected in the current directory; a new empty folder lets
            ' GetFiles(...).Single() find exactly that file.
            Environment.CurrentDirectory = outDir
            ' the export is then opened with the system's program: under Mono that fails, with a message
            Click(f.btnExport, Press("OK"))
            Environment.CurrentDirectory = Dir
            Dim csv As String = Directory.GetFiles(outDir).Single()
            Assert.EndsWith("_Distributor_", csv)
            Assert.Equal({"id,name", "1,Chair", "2,Table", "3,Lamp"}, File.ReadAllLines(csv))
            Directory.Delete(outDir, True)
            f.Close()
        End Using
    End Sub
End Class
