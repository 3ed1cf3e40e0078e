''' <summary>Job 4 (ProcessHandler as 006 uses it), job 5 (the tray icon) and the rules the exports rest on.</summary>
Public Class HandlerTests
    Implements IDisposable
    ''' <summary>
    ''' Field initializers run in declaration order, so dir exists before WriteFile puts the company
    ''' file in it. xUnit creates a new instance, and so a new folder, for each test.
    ''' </summary>
    Private ReadOnly dir As String = NewFolder()
    Private ReadOnly company As String = WriteFile(dir)

    Private Function Handler(Optional companyFile As String = Nothing) As ProcessHandler
        ' Uses the settings_table name with an out subfolder and UTF-8 output. Passing "" keeps an
        ' empty companyfile, because If only replaces Nothing; omitting the argument uses the
        ' fixture's file.
        Return New ProcessHandler(Table("settings_table", "companyfile", If(companyFile, company), "directory", Path.Combine(dir, "out"), "encoding-out", "utf-8"))
    End Function

    <Fact>
    Public Sub Job4_OpenConnectionBeginSession_WithIsSetPref_RecordsTheAccessAndOpensASession()
        ' These settings have no companyfile. The company, IsSetPref and the app name are set
        ' directly on the handler before it connects.
        Dim h As New ProcessHandler(Table("settings_table", "directory", Path.Combine(dir, "out")))
        h.IsSetPref = True
        h.cAppName = "Wizard export"
        h.CompanyFile = company
        h.OpenConnectionBeginSession()
        ' Connecting with IsSetPref adds an IntegratedAppRet to the company file. Its four child
        ' values are compared in document order.
        Dim approved As XElement = XElement.Load(company).Element("IntegratedAppRet")
        Assert.Equal({"Wizard export", "false", "Required", "NotNeeded"}, approved.Elements.Select(Function(e) e.Value))
        ' The next query runs in that session: no second connect.
        Assert.Contains("<CustomerRet>", h.QBXMLQuery("CustomerQueryRq"))
        Assert.DoesNotContain("connecting to QB", h.logText)
        h.EndSessionCloseConnection()
    End Sub

    <Fact>
    Public Sub OpenConnectionBeginSession_HostErrorsGetTheMessagesForTheirCodes()
        Dim noFile As ProcessHandler = Handler("")
        ' An empty companyfile produces the message asking for the host program to be running.
        Assert.StartsWith("You must have QuickBooks running", Assert.ThrowsAny(Of Exception)(AddressOf noFile.OpenConnectionBeginSession).Message)
        Dim missing As ProcessHandler = Handler(Path.Combine(dir, "none.xml"))
        ' A company path that does not exist produces a message that starts with the HRESULT text.
        Assert.StartsWith("HRESULT = -2147220456 (80040418)", Assert.ThrowsAny(Of Exception)(AddressOf missing.OpenConnectionBeginSession).Message)
        Dim other As New QBXMLRP2Lib.RequestProcessor2
        ' A second processor holds the company file in single-user mode, so the handler's own
        ' session is refused. The Finally releases that hold even when the assertion fails.
        other.OpenConnection("", "other")
        other.BeginSession(company, QBXMLRP2Lib.QBFileMode.qbFileOpenSingleUser)
        Try
            Assert.Contains("single user mode", Assert.ThrowsAny(Of Exception)(AddressOf Handler().OpenConnectionBeginSession).Message)
        Finally
            other.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub ReportExports_ReadTheColumnsByColID()
        Dim h As ProcessHandler = Handler()
        ' Each ExportFile call sets filePath to the file it has just written, so each CSV is read
        ' right after its own export.
        Assert.True(h.ExportFile("aging"))
        ' The first ColDesc is typed Blank and has no title, so its column is named CustomerName.
        ' The other headers come from the ColTitle values, matched to cells by colID.
        Assert.Equal({"CustomerName,Current,1 - 30", "Ann Lee,120.00,0.00"}, ReadCsv(h.filePath))
        Assert.True(h.ExportFile("debts"))
        Assert.Equal({"CustomerName,Date,Amount", "Ann Lee,03/01/2024 00:01:00,120.00", "Ann Lee,03/02/2024 00:02:00,-41.00"}, ReadCsv(h.filePath))
        Assert.True(h.ExportFile("lots"))
        Assert.Equal({"ItemName,Lot Number,Qty", "Bolt,L-7,60"}, ReadCsv(h.filePath))
    End Sub

    <Fact>
    Public Sub LineExports_EachRowCarriesItsOwnLine()
        Dim h As ProcessHandler = Handler()
        Assert.True(h.ExportFile("invoices"))
        ' Invoice 40-1 has two lines, so it gives two rows that repeat its header fields. The paid
        ' invoice 43-1 has no row in the expected output.
        Assert.Equal({"TxnID,RefNumber,CustomerRef_ListID,CustomerRef_FullName,IsPaid,TxnLineID,ItemRef_ListID,ItemRef_FullName,Quantity,Amount",
                      "40-1,1001,30-1,Ann Lee,false,41-1,10-1,Labor,2,80.00", "40-1,1001,30-1,Ann Lee,false,42-1,11-1,Bolt,80,40.00"}, ReadCsv(h.filePath))
        Assert.True(h.ExportFile("credit_memos"))
        ' The credit memo has no CustomerRef, so no customer columns appear in this file.
        Assert.Equal({"TxnID,RefNumber,TxnLineID,Quantity,Amount", "50-1,C1,51-1,2,1.00", "50-1,C1,52-1,1,40.00"}, ReadCsv(h.filePath))
    End Sub

    <Fact>
    Public Sub LocalSettings_FirstRunStoresTheFollowUpDefault()
        Dim settings As String = AppDomain.CurrentDomain.BaseDirectory & "QBExporterSettings.xml"
        ' Deleting the settings file makes the handler take its first-run path, which creates the
        ' file and stores the default it was asked for.
        File.Delete(settings)
        Try
            Dim h As New ProcessHandler
            ' What frmMain reads before it starts the follow-up program.
            Assert.Equal(".\exporter\Exporter.exe", h.GetSettings("run_exe_path", ".\exporter\Exporter.exe"))
        Finally
            File.Delete(settings)
            ' The constructor also leaves an exported_files folder in the base directory. A
            ' non-recursive Directory.Delete succeeds only while that folder is empty.
            Directory.Delete(AppDomain.CurrentDomain.BaseDirectory & "exported_files")
        End Try
    End Sub

    <Fact>
    Public Sub Job5_TrayIconShowsTheLogWindow()
        Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Using frm As New frmMain
            ' Load runs the exports named on the command line: the test host's command line is not the program's.
            GetType(Form).GetEvent("Load").RemoveEventHandler(frm, [Delegate].CreateDelegate(GetType(EventHandler), frm, "frmMain_Load"))
            Dim h As ProcessHandler = Handler()
            ' qbProcess and backProcess are not public, so reflection puts the test handler into
            ' the form and gives that handler the form's backProcess, through which the export's
            ' log reaches the form.
            GetType(frmMain).GetField("qbProcess", Flags).SetValue(frm, h)
            h.backProcess = GetType(frmMain).GetProperty("backProcess", Flags).GetValue(frm)
            Assert.True(h.ExportFile("customers"))
            ' Calls the click handler directly with null sender and args. The form must then be
            ' visible, and its log must already contain the line for the finished export.
            GetType(frmMain).GetMethod("NotifyIcon1_MouseClick", Flags).Invoke(frm, {Nothing, Nothing})
            Assert.True(frm.Visible)
            Dim log As RichTextBox = GetType(frmMain).GetProperty("RichTextBox1", Flags).GetValue(frm)
            Assert.Contains("finished processing file: " & h.filePath, log.Text)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes the company file and the out folder the exports
        ' created.
        Directory.Delete(dir, True)
    End Sub
End Class
