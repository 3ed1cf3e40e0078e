''' <summary>Jobs 1-3: QBExporter.exe started the way a user starts it, in a program folder the test writes.</summary>
Public Class ProgramTests
    Implements IDisposable
    ''' <summary>
    ''' app receives the copied program, out receives the exports, and the company file sits in dir
    ''' next to them. These initializers run before the constructor body copies any binaries.
    ''' </summary>
    Private ReadOnly dir As String = NewFolder()
    Private ReadOnly app As String = Path.Combine(dir, "app")
    Private ReadOnly out As String = Path.Combine(dir, "out")
    Private ReadOnly company As String = WriteFile(dir)

    Public Sub New()
        Directory.CreateDirectory(app)
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            Dim name As String = Path.GetFileName(f)
            ' Copies only names that start with QBExporter.exe (so a matching .config comes
            ' along), the SDK and logging assemblies, and System.* libraries.
            If name.StartsWith("QBExporter.exe") OrElse name = "QBSDK.dll" OrElse name = "log4net.dll" OrElse name.StartsWith("System.") Then File.Copy(f, Path.Combine(app, name))
        Next
        ' The follow-up program: notes its arguments and the export files present when it starts.
        File.WriteAllText(Path.Combine(dir, "follow.sh"), "#!/bin/sh" & vbLf & "d=$(dirname ""$0"")" & vbLf & "echo ""$@"" > ""$d/followup.txt""" & vbLf & "ls ""$d/out"" >> ""$d/followup.txt""" & vbLf)
        ' The script must be executable for the program to launch it, and WaitForExit makes sure
        ' chmod has finished before any test runs.
        Process.Start("chmod", "+x " & Path.Combine(dir, "follow.sh")).WaitForExit()
    End Sub

    Private Sub WriteSettings(ParamArray kv As String())
        Dim ds As New DataSet
        ' The base rows point at the company file and the out folder, set timerinterval to 500 and
        ' make the script the run_exe_path. The kv pairs are appended after these rows, so
        ' WriteSettings("delim","59") adds one row.
        ds.Tables.Add(Table("settings", {"companyfile", company, "directory", out, "timerinterval", "500", "encoding-out", "utf-8", "run_exe_path", Path.Combine(dir, "follow.sh")}.Concat(kv).ToArray()))
        ds.WriteXml(Path.Combine(app, "QBExporterSettings.xml"), XmlWriteMode.WriteSchema)
    End Sub

    Private Function Run(ParamArray args As String()) As Process
        ' Runs the program under mono with the working directory set to app. The arguments are
        ' joined with spaces and not quoted, so each one must be a single word. MONO_IOMAP=all
        ' lets mono resolve Windows-style paths and letter case.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(app, "QBExporter.exe") & """ " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.WorkingDirectory = app
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    Private Shared Sub AssertEnds(p As Process)
        ' Allows up to 60 seconds for the program to end by itself, and requires exit code 0.
        Assert.True(p.WaitForExit(60000), "the program did not end on its timer")
        Assert.Equal(0, p.ExitCode)
    End Sub

    <Fact>
    Public Sub Job1_NoArguments_WritesTheTenExportsThenStartsTheFollowUpAndEnds()
        WriteSettings()
        AssertEnds(Run())
        Dim ten As String() = {"credit_memos.csv", "inventory_items.csv", "inventory_sites.csv", "qbaging.csv", "qbcusts.csv", "qbdebts.csv", "qbfixprices.csv", "qbinvoices.csv", "qbitemprices.csv", "qbitems.csv"}
        ' Ordinal sorting keeps the comparison independent of the order in which the directory is
        ' listed.
        Assert.Equal(ten, Directory.GetFiles(out).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        ' Started with no arguments, after every export was written.
        Assert.Equal({""}.Concat(ten), File.ReadAllLines(Path.Combine(dir, "followup.txt")))
        Assert.Equal("ItemType,GroupName,ParentAssemblyName,ListID,Name,FullName,SalesOrPurchase_Desc,SalesOrPurchase_Price,Color,SalesPrice,ItemGroupLine_Quantity", ReadCsv(Path.Combine(out, "qbitems.csv"))(0))
        ' Row 2 is the inventory item listed under group Kit. ParentAssemblyName, the description
        ' and price columns, and the group quantity are empty here, and SalesPrice is 0.50.
        Assert.Equal("ItemInventoryRet,Kit,,11-1,Bolt,Bolt,,,,0.50,", ReadCsv(Path.Combine(out, "qbitems.csv"))(2))
    End Sub

    <Fact>
    Public Sub Job2_NamedExports_AddPricesAndAgingAndPassTheArgumentsOn()
        ' export_prices brings in the two price files. With delim set to 59, the customer file
        ' below comes out split by semicolons.
        WriteSettings("export_prices", "1", "delim", "59")
        AssertEnds(Run("items", "customers", "lots"))
        ' Naming items, customers and lots also produces qbaging and both price files. The other
        ' exports of the no-argument run do not appear.
        Assert.Equal({"lots.csv", "qbaging.csv", "qbcusts.csv", "qbfixprices.csv", "qbitemprices.csv", "qbitems.csv"}, Directory.GetFiles(out).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        ' The follow-up script receives the program's own arguments, in the same order.
        Assert.Equal("items customers lots", File.ReadAllLines(Path.Combine(dir, "followup.txt"))(0))
        ' Repeated leaves and repeated aggregates alike: the first keeps the plain name, the next gets _1.
        Assert.Equal({"ListID;Name;FullName;ShipToAddress_Name;ShipToAddress_Addr1;ShipToAddress_1_Name;ShipToAddress_1_Addr1;Phone;Phone_1;Balance",
                      "30-1;Ann Lee;Ann Lee;Home;1 Main St;Shop;2 Side St;555-1000;555-1001;120.00"}, ReadCsv(Path.Combine(out, "qbcusts.csv")))
    End Sub

    Private Function Online(url As String, Optional companyFile As String = Nothing, Optional dataType As String = "114") As String
        Dim ds As New DataSet
        ' Writes an online-mode settings_table and passes its path as a single argument: $$$
        ' followed by the Base64 of the UTF-8 path, so spaces in the path cannot split it. With
        ' the default data_type 114, the success test expects the aging CSV.
        ds.Tables.Add(Table("settings_table", "companyfile", If(companyFile, company), "directory", out, "timerinterval", "500", "encoding-out", "utf-8", "data_type", dataType, "tasklogid", "TL-7", "clientid", "CID-9", "signalr_export_response_url", url))
        Dim file As String = Path.Combine(dir, "online.xml")
        ds.WriteXml(file)
        Return "$$$" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(file))
    End Function

    Private Function PostedBy(p As Process, listener As HttpListener) As String
        ' Waits up to 60 seconds for one request and reads its body. It answers by closing the
        ' response, then requires the program to exit before stopping the listener.
        Dim ar As IAsyncResult = listener.BeginGetContext(Nothing, Nothing)
        Assert.True(ar.AsyncWaitHandle.WaitOne(60000), "nothing was posted")
        Dim ctx As HttpListenerContext = listener.EndGetContext(ar)
        Dim body As String = New StreamReader(ctx.Request.InputStream).ReadToEnd()
        ctx.Response.Close()
        AssertEnds(p)
        listener.Stop()
        Return body
    End Function

    <Fact>
    Public Sub Job3_OnlineMode_PostsTheExportToTheResponseUrlAndEnds()
        Dim port As Integer = FreePort()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim body As String = PostedBy(Run(Online("http://127.0.0.1:" & port & "/results/export")), listener)
        Dim xr As XElement = XElement.Parse(body)
        Assert.Equal("ExportResponse_Success", xr.Element("Result").Value)
        Assert.Equal({"CustomerName,Current,1 - 30", "Ann Lee,120.00,0.00"}, xr.Element("FileContent").Value.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal("TL-7", xr.Element("TaskLogId").Value)
        Assert.Equal("CID-9", xr.Element("ClientId").Value)
        ' The follow-up script's output file never appears, so online mode does not start the
        ' follow-up program.
        Assert.False(File.Exists(Path.Combine(dir, "followup.txt")))
    End Sub

    <Fact>
    Public Sub Job3_OnlineMode_AFailedExportPostsFailureAndAFailedSendOrUnknownDataTypeStillEnds()
        Dim port As Integer = FreePort()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        ' Points companyfile at a file that does not exist. The export fails, and the posted body
        ' carries the HRESULT text in LogDetails and has no FileContent.
        Dim body As String = PostedBy(Run(Online("http://127.0.0.1:" & port & "/results/export", Path.Combine(dir, "none.xml"))), listener)
        Dim xr As XElement = XElement.Parse(body)
        Assert.Equal("ExportResponse_Failure", xr.Element("Result").Value)
        Assert.Null(xr.Element("FileContent"))
        Assert.Contains("HRESULT = -2147220456", xr.Element("LogDetails").Value)
        ' Nobody listens now: the send fails and the program still ends instead of rerunning the export.
        AssertEnds(Run(Online("http://127.0.0.1:" & port & "/results/export")))
        ' A data_type with no export: nothing runs and the program still ends.
        AssertEnds(Run(Online("http://127.0.0.1:" & port & "/results/export", dataType:="117")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes the whole folder, including app, out, the settings, the script and the script's
        ' output.
        Directory.Delete(dir, True)
    End Sub
End Class
