''' <summary>Issue 8: database and Excel sources, remote and embedded runs, catalog setup and bulk upload.</summary>
Public Class CloudTests
    Inherits ProgramFolder

    <Fact>
    Public Sub OdbcSource_RunsTheStatementWithItsParameters_AndPivotsFromSql()
        ' Items holds three rows, two of them in group A, and stock holds quantities for items 1
        ' and 3 only, in stores s1 and s2.
        Using db As New Postgres
            db.Execute("create table items(id int, grp varchar(5), name varchar(20)); insert into items values (1,'A','one'),(2,'B','two'),(3,'A','three');" &
                       "create table stock(item int, store varchar(5), qty int); insert into stock values (1,'s1',4),(1,'s2',6),(3,'s1',1)")
            ' The statement carries the $$$g$$$ placeholder and sqlparams.xml gives g the value A,
            ' so the expected rows 1,one and 3,three hold only if that value is put into the
            ' statement before it runs.
            Save("sql.xml", Table("t", "statement,connection,client_type", "select id, name from items where grp = '$$$g$$$' order by id", db.ConnectionString, "ODBC"))
            Save("sqlparams.xml", Table("t", "parameter,value", "g", "A"))
            Assert.Equal({"id,name", "1,one", "3,three"}, Export("", "is_sql_source", "1", "sqlparams", "1", "commandtimeout", "30"))

            Save("pivot.xml", Table("t", "file,sql,key,functions,pivotcolumn,pivotvalue", "", "select item, store, qty from stock", "item=id", "Sum", "store", "qty"))
            ' Key item=id joins stock to the input rows, and each store value becomes a column
            ' named value_Sum. Item 1 gets s1 4 and s2 6, item 2 has no stock and gets 0,0, and
            ' item 3 is not among the input rows, so it does not appear.
            Assert.Equal({"id,name,s1_Sum,s2_Sum", "1,one,4,6", "2,two,0,0"}, Export("id,name|1,one|2,two", "pivot", "1", "connection", db.ConnectionString))
        End Using
    End Sub

    <Fact>
    Public Sub ExcelSource_IsSavedAsText_ThatTheReaderReads_CommaByDefaultOrTab()
        ' The comma inside "Smith, John" checks that the field comes back quoted rather than
        ' split.
        Dim rows As String()() = {New String() {"id", "name"}, New String() {"1", "Smith, John"}, New String() {"2", "x"}}
        Assert.Equal({"id,name", "1,""Smith, John""", "2,x"}, Export(Xlsx("a.xlsx", rows)))
        ' Delim 9 is the character code of tab; the output is expected to match the default run
        ' exactly.
        Assert.Equal({"id,name", "1,""Smith, John""", "2,x"}, Export(Xlsx("b.xlsx", rows), "delim", "9"))
        Assert.False(File.Exists(Path.Combine(Temp, "b.xlsx")))
    End Sub

    <Fact>
    Public Sub CatalogSetup_PostsSettingsCategoriesMappingsAndFilters_ToTheirUrls()
        ' Each column keeps its name and gets a target field: code as ItemExternalID, cat as
        ' MainCategory and color as Filter(Property).
        Save("changer.xml", Table("t", "old,new,wrnty", "code", "code", "ItemExternalID", "cat", "cat", "MainCategory", "color", "color", "Filter(Property)"))
        ' The rows come back unchanged. Api_delimiter 59 is the character code of ';', which the
        ' settings body is checked for below.
        Assert.Equal({"code,cat,color", "1,Tools,red", "2,Toys,red", "3,Toys,blue"},
                     Export("code,cat,color|1,Tools,red|2,Toys,red|3,Toys,blue", "datatype", "items", "reconfig", "1", "create_categories", "1", "remap", "1",
                            "prepare_filters", "1", "api_delimiter", "59", "settingurl", web.BaseUrl & "exporter/settings", "categoriesurl", web.BaseUrl & "exporter/categories",
                            "mappingurl", web.BaseUrl & "exporter/mappings", "filtersurl", web.BaseUrl & "exporter/filters"))
        ' The log keeps posts in the order they arrived; no filters post is expected yet.
        Assert.Equal({"/exporter/settings", "/exporter/categories", "/exporter/mappings"}, Requests().Select(Function(r) CStr(r("Path"))))
        ' The filters prepared per value are posted later, as 006's wizard does after the upload.
        lastRun.RunSavedFilters()
        Dim sent = Requests()
        ' Indexes 0 to 2 are the three posts checked above, so Skip(3) leaves only what
        ' RunSavedFilters sent.
        Assert.Equal({"/exporter/filters", "/exporter/filters"}, sent.Skip(3).Select(Function(r) CStr(r("Path"))))
        ' The match includes a space after the colon, so these checks expect indented JSON from
        ' the sender.
        Assert.Contains("""FilterName"": ""red""", CStr(sent(3)("Body")))
        ' Sent(0) is the settings post, which carries the ';' from api_delimiter 59.
        Assert.Contains("""Value"": "";""", CStr(sent(0)("Body")))
        Assert.Contains("""Tools""", CStr(sent(1)("Body")))
        Assert.Contains("""Key"": ""MainCategory""", CStr(sent(2)("Body")))
        Assert.Contains("Finished creating filter successfully.", lastRun.logText)
        Assert.Contains("Finished setting mapping successfully.", lastRun.logText)

        ' Without a MainCategory row every item is "General", and its filters come from the columns
        ' that changer.xml maps to stock and price, under their changed names.
        Save("changer.xml", Table("t", "old,new,wrnty", "code", "code", "ItemExternalID", "stock", "qty", "InStockQuantity", "price", "cost", "Price"))
        ' Three lines are the header plus the two data rows.
        Assert.Equal(3, Export("code,stock,price|1,4,25|2,30,5", "datatype", "items", "change", "1", "create_categories", "1", "create_filters", "1",
                               "categoriesurl", web.BaseUrl & "exporter/categories", "filtersurl", web.BaseUrl & "exporter/filters", "keepsource", "1",
                               "remap", "1", "mappingurl", web.BaseUrl & "exporter/mappings").Length)
        ' The general category's filters map to "Property" three times, a key that may repeat.
        Dim mapping As String = CStr(Requests().Last(Function(r) CStr(r("Path")) = "/exporter/mappings")("Body"))
        ' The stub's mappings route counts each header's Value entries, so it accepts repeated
        ' keys.
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(mapping, """Key"": ""Property""").Count)
        ' A second run on the same form: only its own filters are posted.
        Assert.True(lastRun.ProcessCurrentFile())
        ' The count is taken after the second run but before RunSavedFilters, so Skip(earlier)
        ' isolates that call's posts, and exactly one is expected.
        Dim earlier As Integer = Requests().Count
        lastRun.RunSavedFilters()
        sent = Requests()
        Assert.Single(sent.Skip(earlier))
        Assert.Contains("""General""", CStr(sent.Last(Function(r) CStr(r("Path")) = "/exporter/categories")("Body")))
        ' The last post is the filters post. Its names are a show-all entry plus stock bands split
        ' at 10 and price bands split at 20; the data has stock 4 and 30, and price 25 and 5.
        Dim general = Newtonsoft.Json.Linq.JObject.Parse(CStr(sent.Last()("Body")))("filters")
        Assert.Equal({"SHOW ALL", "Less than 10 in Stock", "Over 10 in Stock", "Low Price Items(<20)", "Higher Price Items(>=20)"}, general.Select(Function(f) CStr(f("FilterName"))))
    End Sub

    <Fact>
    Public Sub BulkUpload_ForEachDataType_PostsTheCsv_WaitsForTheJob_AndBacksTheFilesUp()
        ' Thirteen data types; each gets its own profile, source file and upload.
        Dim types As String() = {"items", "inventory", "accounts", "transactions", "transaction_lines", "contacts", "user_defined_tables",
                                 "price_lists", "special_price_lists", "account_catalogs", "account_users", "account_inventory", "item_prices"}
        Save("FileSettings.xml", Table("file", "name", types))
        ' Newdelim 59 is ';', which the upload bodies are checked for. Sub_type_id T1 and
        ' overwrite_type selective end up in the upload query.
        Save("GeneralSettings.xml", Profile("general", "timerinterval", "300", "newdelim", "59", "is_new_api", "1", "new_api_base_uri", web.BaseUrl & "sdk/",
                                            "overwrite_type", "selective", "sub_type_id", "T1"))
        ' Every source has rows k,v and 1,x; only items asks for a debug zip.
        Save("MainSettings.xml", types.Select(Function(t) Profile(t, "datatype", t, "source", TempFile(t & ".csv", "k,v|1,x"), "filename", t & "_out.csv",
                                                                  "write_debug_zip_file", If(t = "items", "1", ""))).ToArray())
        ' Started from another folder, as 003 starts it.
        Assert.Equal(0, RunProgram("", startIn:=Temp))
        ' Only POSTs are kept, because the job-status checks are GETs to /sdk/bulk/jobs/<n>.
        Dim posts = Requests().Where(Function(r) CStr(r("Method")) = "POST").ToList()
        ' The stub logs PathAndQuery as received, before it lowercases the route, so the lowercase
        ' t1 is what the program sent. The order must follow the types array.
        Assert.Equal(types.Select(Function(t) "/sdk/bulk/" & t & "?overwrite=selective&subtype=t1"), posts.Select(Function(r) CStr(r("Path"))))
        ' Carriage returns and a leading byte-order mark are dropped, so only the ';' delimiter
        ' and the rows are compared.
        Assert.All(posts, Sub(r) Assert.Equal("k;v" & vbLf & "1;x" & vbLf, CStr(r("Body")).Replace(vbCr, "").TrimStart(ChrW(&HFEFF))))
        ' The written file and the source are both moved to the backup folder.
        For Each t As String In types
            ' The ????-??-??_??????_ pattern matches a date and time prefix; exactly one written
            ' file per type is expected.
            Assert.Single(Directory.GetFiles(AtStart("exportedfiles"), "????-??-??_??????_" & t & "_out.csv"))
            ' Exactly one backed-up source per type is expected.
            Assert.Single(Directory.GetFiles(AtStart("exportedfiles"), "????-??-??_??????_" & t & ".csv"))
        Next
        Assert.Empty(Directory.GetFiles(Folder, "*_out.csv"))
        ' Only items asked for the debug zip, and it is expected to hold a single entry.
        Using zip As ZipArchive = ZipFile.OpenRead(Output(AtStart("*_items_*.zip")))
            Assert.Single(zip.Entries)
        End Using
    End Sub

    <Fact>
    Public Sub KeyValFile_HoldsEachValueEscapedOnce_AndIsWhatTheNewApiUploads()
        Save("GeneralSettings.xml", Profile("general", "timerinterval", "300"))
        ' Both fields of the first data row contain commas and are quoted; newdelim 44 is ',' and
        ' id is the key column.
        Save("MainSettings.xml", Profile("kv", "source", TempFile("kv.csv", "id,name|""1,x"",""a,b""|2,c"), "newdelim", "44", "prefix", "o_",
                                         "filename", "kv.csv", "write_key_val_file", "1", "key_val_main_key_col", "id", "datatype", "items",
                                         "is_new_api", "1", "new_api_base_uri", web.BaseUrl & "sdk/"))
        Assert.Equal(0, RunProgram("kv"))
        ' The written file keeps each quoted field exactly as in the source.
        Assert.Equal({"id,name", """1,x"",""a,b""", "2,c"}, File.ReadAllLines(Output(AtStart("o_*_kv.csv"))))
        Dim post = Requests().Single(Function(r) CStr(r("Method")) = "POST")
        ' Line breaks become '|' here. Each record is the key, then name~value pairs, and "a,b" is
        ' quoted once, not twice.
        Assert.Equal("MainKey,Values|""1,x"",name~""a,b""|2,name~c|", CStr(post("Body")).Replace(vbCr, "").Replace(vbLf, "|").TrimStart(ChrW(&HFEFF)))
    End Sub

    Private Shared Function Mapping(ByVal ParamArray values() As String) As DataTable
        ' Values fill rows in groups of five, in this column order. The call at 433 gives one row,
        ' the call at 463 gives two.
        Return Table("mapping_table", "TargetCustomName,TargetFixedName,SourceFixedName,SourceCustomName,SourceConstValue", values)
    End Function

    <Fact>
    Public Sub RemoteRun_SavesTheFormattedCsv_PostsItToTheServer_AndEnds()
        Dim config As New DataSet("remote")
        ' Day and price are formatted with yyyy/MM/dd and 0.00, so 2024-03-05 becomes 2024/03/05
        ' and 3.5 becomes 3.50.
        config.Tables.Add(Profile("settings_table", "source", TempFile("r.csv", "id,day,price|1,2024-03-05,3.5"), "signalr_export_response_url", web.BaseUrl & "results/export",
                                  "tasklogid", "77", "clientid", "c1", "exporter_culture", "en-US", "exporter_dates_format", "yyyy/MM/dd", "exporter_dates_format_columns", "day",
                                  "exporter_numbers_format", "0.00", "exporter_numbers_format_columns", "price"))
        For Each name As String In {"format_table", "replace_table", "split_table", "join_table", "union_table", "sql_table", "pivot_table"}
            config.Tables.Add(Table(name, "col"))
        Next
        config.Tables.Add(Mapping("", "ItemExternalID", "id", "", ""))
        ' WriteSchema stores the tables' structure alongside the rows.
        config.WriteXml(Path.Combine(Temp, "task1.xml"), XmlWriteMode.WriteSchema)

        ' The argument is "$$$" followed by the UTF-8 path of the task file in Base64.
        Assert.Equal(0, RunProgram("$$$" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Path.Combine(Temp, "task1.xml")))))

        ' The body is parsed as XML; the stub answers this route with 200 and an empty body.
        Dim posted As XElement = XElement.Parse(CStr(Requests().Single(Function(r) CStr(r("Path")) = "/results/export")("Body")))
        Assert.Equal("ExportResponse_Success", posted.Element("Result").Value)
        Assert.Equal("id,day,price|1,2024/03/05,3.50|", posted.Element("FileContent").Value.Replace(vbCrLf, "|").Replace(vbLf, "|").TrimStart(ChrW(&HFEFF)))
        Assert.Equal("77", posted.Element("TaskLogId").Value)
        Assert.Equal("c1", posted.Element("ClientId").Value)
        Assert.Empty(Directory.GetFiles(Folder, "task1_*.csv"))

        ' With process_exporter_online 0 the profile's steps run here, and the file sent back shows them.
        config.Tables("settings_table").Rows.Add("process_exporter_online", "0")
        config.Tables("settings_table").Rows.Add("replace", "1")
        config.Tables.Remove("replace_table")
        config.Tables.Add(Table("replace_table", "col,old,new", "day", "-03-", "-04-"))
        config.WriteXml(Path.Combine(Temp, "task2.xml"), XmlWriteMode.WriteSchema)
        Assert.Equal(0, RunProgram("$$$" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Path.Combine(Temp, "task2.xml")))))
        ' Last() is this second run's post, since the first run's post was logged earlier.
        posted = XElement.Parse(CStr(Requests().Last()("Body")))
        Assert.Equal("ExportResponse_Success", posted.Element("Result").Value)
        Assert.Equal("id,day,price|1,2024/04/05,3.50|", posted.Element("FileContent").Value.Replace(vbCrLf, "|").Replace(vbLf, "|").TrimStart(ChrW(&HFEFF)))
    End Sub

    <Fact>
    Public Sub EmbeddedRun_WritesTheFinalAndStaticFiles_UnderTheClientFolders_WithConstantColumns_AndSendsItsMapping()
        ' Root, partner, application and client folders join to Temp/p/a/c, under which the export
        ' folder is expected.
        Dim settings As DataTable = Profile("settings", "root_client_files_directory", Temp & "/", "partner_directory", "p/", "application_directory", "a/", "client_directory", "c",
                                            "exporter_numbers_format", "0.00", "exporter_numbers_format_columns", "price", "newdelim", "44", "donotsend", "1",
                                            "remap", "1", "mappingurl", web.BaseUrl & "exporter/mappings")
        ' The mapping has two rows: ItemExternalID taken from code, and Brand filled with the
        ' constant 'ACME'.
        Dim name As String = ExporterFor("").ExportData(settings, Nothing, Table("changer", "old,new"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                       Mapping("", "ItemExternalID", "code", "", "", "", "Brand", "", "", "'ACME'"),
                                                       Table("data", "code,price", "1", "3.5", "2", "x"), "", False, Exporter.TargetObjectsEnum.Items, "My Task")
        Dim folderOut As String = Path.Combine(Temp, "p", "a", "c", "export")
        ' The returned name may contain backslashes, so they become '/' before GetFileName. The
        ' space in "My Task" is absent from the file name.
        Assert.Equal(Path.Combine(folderOut, Path.GetFileName(name.Replace("\", "/"))), Directory.GetFiles(folderOut, "MyTask_final_*.csv").Single())
        ' 3.5 is formatted as 3.50, "x" is left as it is, and the constant is written without its
        ' quotes.
        Assert.Equal({"code,price,Brand", "1,3.50,ACME", "2,x,ACME"}, File.ReadAllLines(Path.Combine(folderOut, "MyTask.csv")))
        ' Donotsend is set, so the mappings post is expected to be the only request.
        Dim mapped = Newtonsoft.Json.Linq.JObject.Parse(CStr(Requests().Single()("Body")))("headerMappings")(0)
        Assert.Equal("Items", CStr(mapped("Key")))
        ' Brand maps to itself because it is a constant column, not a source column.
        Assert.Equal({"ItemExternalID=code", "Brand=Brand"}, mapped("Value").Select(Function(kv) CStr(kv("Key")) & "=" & CStr(kv("Value"))))
    End Sub

    ' A minimal workbook: one sheet of inline-string cells.
    Private Function Xlsx(ByVal name As String, ByVal rows As String()()) As String
        Dim file As String = Path.Combine(Temp, name)
        ' Spreadsheet, relationship, package and content-type namespaces are needed to make a
        ' workbook other readers accept.
        Dim main As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Dim rel As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Dim pkg As XNamespace = "http://schemas.openxmlformats.org/package/2006/relationships"
        Dim ct As XNamespace = "http://schemas.openxmlformats.org/package/2006/content-types"
        Dim sheetRows As New List(Of XElement)
        For i As Integer = 0 To rows.Length - 1
            ' Row numbers start at 1.
            Dim row As New XElement(main + "row", New XAttribute("r", i + 1))
            For j As Integer = 0 To rows(i).Length - 1
                ' The cell reference letter is ChrW(65 + j), so column 0 is A and only 26 columns
                ' can be named. Inline strings avoid a shared-strings part.
                row.Add(New XElement(main + "c", New XAttribute("r", ChrW(65 + j) & (i + 1)), New XAttribute("t", "inlineStr"), New XElement(main + "is", New XElement(main + "t", rows(i)(j)))))
            Next
            sheetRows.Add(row)
        Next
        ' The five parts are: the content types, the package relationships, the workbook, the
        ' workbook's relationships and the one sheet.
        Dim parts As New Dictionary(Of String, XElement) From {
            {"[Content_Types].xml", New XElement(ct + "Types",
                New XElement(ct + "Default", New XAttribute("Extension", "rels"), New XAttribute("ContentType", "application/vnd.openxmlformats-package.relationships+xml")),
                New XElement(ct + "Default", New XAttribute("Extension", "xml"), New XAttribute("ContentType", "application/xml")),
                New XElement(ct + "Override", New XAttribute("PartName", "/xl/workbook.xml"), New XAttribute("ContentType", "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml")),
                New XElement(ct + "Override", New XAttribute("PartName", "/xl/worksheets/sheet1.xml"), New XAttribute("ContentType", "application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml")))},
            {"_rels/.rels", New XElement(pkg + "Relationships", New XElement(pkg + "Relationship", New XAttribute("Id", "rId1"), New XAttribute("Type", rel & "/officeDocument"), New XAttribute("Target", "xl/workbook.xml")))},
            {"xl/workbook.xml", New XElement(main + "workbook", New XAttribute(XNamespace.Xmlns + "r", rel),
                New XElement(main + "sheets", New XElement(main + "sheet", New XAttribute("name", "Sheet1"), New XAttribute("sheetId", "1"), New XAttribute(XName.Get("id", rel), "rId1"))))},
            {"xl/_rels/workbook.xml.rels", New XElement(pkg + "Relationships", New XElement(pkg + "Relationship", New XAttribute("Id", "rId1"), New XAttribute("Type", rel & "/worksheet"), New XAttribute("Target", "worksheets/sheet1.xml")))},
            {"xl/worksheets/sheet1.xml", New XElement(main + "worksheet", New XElement(main + "sheetData", sheetRows))}}
        ' The archive is closed at End Using, before the path is returned for reading.
        Using zip As New ZipArchive(IO.File.Create(file), ZipArchiveMode.Create)
            For Each part In parts
                Using s As Stream = zip.CreateEntry(part.Key).Open()
                    part.Value.Save(s)
                End Using
            Next
        End Using
        Return file
    End Function
End Class
