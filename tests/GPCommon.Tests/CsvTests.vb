''' <summary>
''' Tests the CSV helpers of GPCommon.Main on temporary files. One test reads a quoted,
''' comma-delimited file with a row filter and a sort. Another builds the client export and import
''' paths from a settings table, writes a DataTable whose fields hold quotes, delimiters and line
''' breaks, and reads it back. The last test takes the delimiter from MainSettings.xml when no
''' settings table is passed.
''' </summary>
Public Class CsvTests
    <Fact>
    Public Sub ReadUTF8FileDelim_FiltersAndSortsQuotedRows()
        Dim path As String = IO.Path.GetTempFileName()
        ' Row 2 holds a quoted comma that the quote character must keep in one field; dropping id
        ' 3 and sorting by id leaves a, then b.
        File.WriteAllText(path, "id,name" & vbCrLf & "2,""b, quoted""" & vbCrLf & "1,a" & vbCrLf & "3,c" & vbCrLf)
        Dim table As DataTable = GPCommon.Main.ReadUTF8FileDelim(path, ",", """", "id <> '3'", "id")
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal("a", table.Rows(0)("name"))
        Assert.Equal("b, quoted", table.Rows(1)("name"))
    End Sub

    Private Shared Function ClientSettings(root As String, ParamArray more As String()) As DataTable
        Return SettingsTests.Table({"root_client_files_directory", root, "partner_directory", "/partner", "application_directory", "/app", "client_directory", "/client 1"}.Concat(more).ToArray())
    End Function

    <Fact>
    Public Sub DataTableToCSV_WritesTheClientExportFileThatReadsBack()
        Dim root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' The delim setting is a character code: 59 gives the ';' that the read-back and the saved
        ' header expect.
        Dim settings As DataTable = ClientSettings(root, "delim", "59")
        Dim main As New GPCommon.Main()
        Dim csv As String = main.GetExportFileName("Sales Items", settings, True, True, True)
        ' The directory settings already begin with '/', so they join straight onto root; the
        ' subfolder follows with '\', and the space is dropped from the export name.
        Assert.Equal(root & "/partner/app/client 1\export\SalesItems.csv", csv)
        Assert.Equal(root & "/partner/app/client 1\import", main.GetImportFilesFolder(settings))
        Assert.Equal(root & "/partner/app/client 1\export", GPCommon.Main.GetSharedClientFilesFolder(settings))

        Dim data As New DataTable()
        data.Columns.Add("id")
        data.Columns.Add("name")
        data.Rows.Add("1", "say ""hi""; bye")
        data.Rows.Add("2", "two" & vbCrLf & "lines")
        main.DataTableToCSV(data, csv, settings)
        Dim back As DataTable = GPCommon.Main.ReadUTF8FileDelim(csv, ";")
        Assert.Equal("say ""hi""; bye", back.Rows(0)("name"))
        ' The round trip keeps quotes and the delimiter inside a field but drops the embedded line
        ' break.
        Assert.Equal("twolines", back.Rows(1)("name"))

        Dim saved As String = GPCommon.Main.SaveDataTableToCSV(data, "task", settings)
        Assert.StartsWith(AppDomain.CurrentDomain.BaseDirectory & "task_", saved)
        Assert.Equal("id;name", File.ReadAllLines(saved)(0))
        File.Delete(saved)
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub DataTableToCSV_NotAsServiceTakesTheDelimiterFromMainSettingsXml()
        Dim mainSettings As String = SettingsTests.BaseDir & "MainSettings.xml"
        File.WriteAllText(mainSettings, "<MainSettings><row><key>delim</key><value>124</value></row></MainSettings>")
        Dim csv As String = Path.GetTempFileName()
        Try
            Dim data As New DataTable()
            data.Columns.Add("a")
            data.Columns.Add("b")
            ' With no settings table and False, the delimiter is expected to come from
            ' MainSettings.xml in the base folder: 124 gives the '|' in the header.
            Call New GPCommon.Main().DataTableToCSV(data, csv, Nothing, False)
            Assert.Equal("a|b", File.ReadAllLines(csv)(0))
        Finally
            File.Delete(mainSettings)
            File.Delete(csv)
        End Try
    End Sub
End Class
