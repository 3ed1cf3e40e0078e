''' <summary>Jobs 1-6: QBImporter.exe started as a user starts it, on files the test writes.</summary>
Public Class ImportJobTests
    Inherits ImporterRun

    ''' <summary>
    ''' Job 4 encrypts the SMTP user and password in MainSettings with this key, then expects the
    ''' mail server to receive them in plain text. The run passes only if the program decrypts them
    ''' with the same key.
    ''' </summary>
    Private Const Key As String = "CRYPTO_KEY_PLACEHOLDER"

    ''' <summary>
    ''' Writes headers.xml with a second table, doctype, that names the document type. It also
    ''' writes items.xml. Quoted sources such as 'S1' and '' are literal values rather than column
    ''' names. A target prefixed custom_ comes back as a custom field on the transaction or on its
    ''' line.
    ''' </summary>
    Private Sub TransactionMapping(docType As String)
        ' Values run pair by pair, source then target. For example, Ref fills RefNumber, the
        ' literal '' fills CustomerListID, and Disc fills DiscPercent.
        WriteTable(Path.Combine(App, "headers.xml"), "headers", {"source", "target"},
                   {"Ref", "RefNumber", "''", "CustomerListID", "Customer", "CustomerFullName", "TxnDate", "TxnDate", "Disc", "DiscPercent",
                    "'S1'", "FromInventorySiteRef", "'S2'", "ToInventorySiteRef", "Color", "custom_Color"}, Table("doctype", {"name"}, {docType}))
        ' Qty and Price are each mapped twice, to Quantity and QuantityToTransfer and to Price and
        ' Rate. This lets one mapping serve every document type the theories use, Transfer
        ' Inventory included.
        Mapping("items", "Item", "ItemName", "Qty", "Quantity", "Qty", "QuantityToTransfer", "Price", "Price", "Price", "Rate", "Size", "custom_Size")
    End Sub

    ''' <summary>
    ''' Writes two rows with the same id and Ref, so the file is one transaction with a Widget line
    ''' and a Gadget line. The assertions expect exactly that shape.
    ''' </summary>
    Private Sub TransactionFile(name As String, id As String, ref As String, Optional txnDate As String = "2024-03-01")
        ' The first line is Qty 1.5 at Price 12.5, which the tests expect as Amount 18.75. The
        ' second line is 1 at 5.
        WriteTable(Path.Combine(Inbox, name), "trn_table", {"BellatroID", "Ref", "Customer", "TxnDate", "Disc", "Color", "Item", "Qty", "Price", "Size"},
                   {id, ref, "Ann", txnDate, "10", "red", "Widget", "1.5", "12.5", "L", id, ref, "Ann", txnDate, "10", "red", "Gadget", "1", "5", "S"})
    End Sub

    ''' <summary>The host gives this application read-only access, so it rejects every add and modification.</summary>
    Private Sub ReadOnlyHost()
        ' Inserts an IntegratedAppRet element right after the opening <QBCompany> tag of the file
        ' the constructor wrote. The replacement only works while the file still starts with that
        ' exact tag.
        File.WriteAllText(CompanyFile, File.ReadAllText(CompanyFile).Replace("<QBCompany>", "<QBCompany><IntegratedAppRet><AppName>Zendanor_QB_Importer</AppName><IsReadOnly>true</IsReadOnly></IntegratedAppRet>"))
    End Sub

    <Fact>
    Public Sub Job1_AccountFiles_AddANewNameAndModifyAKnownOne()
        ' Default settings only. With no accountxml key, the account files are read as mapped data
        ' tables.
        Settings()
        ' A dotted target writes a nested element. Here City lands in BillAddress/City, as the
        ' assertion on Bob checks.
        Mapping("accounts", "Name", "Name", "Phone", "Phone", "City", "BillAddress.City")
        ' The new account's file has only an InternalID column.
        WriteTable(Path.Combine(Inbox, "Account_new.xml"), "trn_table", {"InternalID", "Name", "Phone", "City"}, {"W-1", "Bob", "222", "Oslo"})
        ' The Name is Ann, who already exists in the company file as ListID 30-1. This row is
        ' therefore expected to modify her rather than add a second Ann.
        WriteTable(Path.Combine(Inbox, "Account_old.xml"), "trn_table", {"BellatroID", "Name", "Phone", "City"}, {"W-2", "Ann", "333", "Bergen"})
        Run()
        ' ToDictionary throws on a duplicate Name. The lookup therefore also proves that Ann was
        ' modified and not added twice.
        Dim customers As Dictionary(Of String, XElement) = Company().Elements("CustomerRet").ToDictionary(Function(c) c.Element("Name").Value)
        ' Ann keeps the ListID 30-1 that the constructor gave her, while her Phone and City change
        ' to the file's values.
        Assert.Equal({"30-1", "333", "Bergen"}, {customers("Ann").Element("ListID").Value, customers("Ann").Element("Phone").Value, customers("Ann").Element("BillAddress").Element("City").Value})
        Assert.Equal({"222", "Oslo"}, {customers("Bob").Element("Phone").Value, customers("Bob").Element("BillAddress").Element("City").Value})
        ' Only the added account gets an id row, pairing the host's new ListID with the file's
        ' W-1. The modified Ann leaves no row.
        Assert.Equal({customers("Bob").Element("ListID").Value & "=W-1"}, IdRows("wrntyid.xml"))
        ' Moved sorts the names, so the expected array is in alphabetical order.
        Assert.Equal({"Account_new.xml", "Account_old.xml"}, Moved("processed"))
        Assert.Empty(Directory.GetFiles(Inbox))
    End Sub

    <Fact>
    Public Sub Job1_RawAccountXml_AddsAndModifiesAndMovesTheFiles()
        ' accountxml=1 switches account files to the raw <Account> format with Prop_ elements. In
        ' this format there is no mapping file.
        Settings("accountxml", "1")
        ' Street and City are expected in different address blocks: Street in BillAddress/Addr1
        ' and City in ShipAddress/City.
        File.WriteAllText(Path.Combine(Inbox, "Account_x1.xml"), "<Account><Prop_Name>Cid</Prop_Name><Prop_Street>Main 1</Prop_Street><Prop_City>Rome</Prop_City><Prop_Email>c@example.org</Prop_Email></Account>")
        ' Ann already exists, so her file modifies her. Prop_Comments becomes her Notes.
        File.WriteAllText(Path.Combine(Inbox, "Account_x2.xml"), "<Account><Prop_Name>Ann</Prop_Name><Prop_Comments>vip</Prop_Comments></Account>")
        ' An account with no name fails and is moved to failed\.
        File.WriteAllText(Path.Combine(Inbox, "Account_x3.xml"), "<Account><Prop_City>Rome</Prop_City></Account>")
        ' A single run handles all three files. The one that fails does not stop the other two.
        Run()
        Dim customers As Dictionary(Of String, XElement) = Company().Elements("CustomerRet").ToDictionary(Function(c) c.Element("Name").Value)
        Assert.Equal({"Main 1", "Rome", "c@example.org"}, {customers("Cid").Element("BillAddress").Element("Addr1").Value, customers("Cid").Element("ShipAddress").Element("City").Value, customers("Cid").Element("Email").Value})
        Assert.Equal("vip", customers("Ann").Element("Notes").Value)
        Assert.Equal({"Account_x1.xml", "Account_x2.xml"}, Moved("processed"))
        Assert.Equal({"Account_x3.xml"}, Moved("failed"))
        ' A DataSet read without a schema gives string columns. A Date here means the program
        ' rewrote the processed file with an inline schema that types ProcessDate.
        Assert.IsType(Of Date)(FirstRow(Path.Combine(App, "processed", "Account_x1.xml"))("ProcessDate"))
    End Sub

    <Fact>
    Public Sub Job1_RawAccountXml_AnAddOrModificationTheHostRejects_FailsTheFile()
        ' Read-only access makes the host reject both the add of Cid and the modification of Ann.
        ReadOnlyHost()
        Settings("accountxml", "1")
        File.WriteAllText(Path.Combine(Inbox, "Account_x1.xml"), "<Account><Prop_Name>Cid</Prop_Name></Account>")
        File.WriteAllText(Path.Combine(Inbox, "Account_x2.xml"), "<Account><Prop_Name>Ann</Prop_Name><Prop_Comments>vip</Prop_Comments></Account>")
        Run()
        ' Both files fail, not just the first. A rejected request does not end the run.
        Assert.Equal({"Account_x1.xml", "Account_x2.xml"}, Moved("failed"))
        ' The failed copy carries an ErrorMessage column holding the host's status code.
        Assert.Contains("3260", FirstRow(Path.Combine(App, "failed", "Account_x1.xml"))("ErrorMessage").ToString())
    End Sub

    ''' <summary>
    ''' Each row pairs the document type written into headers.xml with the record name that the
    ''' reply elements take, such as SalesOrderRet.
    ''' </summary>
    <Theory>
    <InlineData("Sales Order", "SalesOrder")>
    <InlineData("Estimate", "Estimate")>
    <InlineData("Credit Memo", "CreditMemo")>
    <InlineData("Invoice", "Invoice")>
    <InlineData("Sales Receipt", "SalesReceipt")>
    <InlineData("Transfer Inventory", "TransferInventory")>
    Public Sub Job2_TransactionFiles_AreAddedWithHeaderLinesAndCustomFields(docType As String, record As String)
        ' A comma-decimal locale: the file's dot decimals keep their value.
        Locale = "de_DE.UTF-8"
        ' The locale line above must come before Run, because StartProgram reads it when the
        ' process starts.
        Settings()
        TransactionMapping(docType)
        ' Two files with different ids and Refs, handled in one run.
        TransactionFile("TRN1.xml", "T-1", "R100")
        TransactionFile("TRN2.xml", "T-2", "R200")
        Run()
        ' Ordering by RefNumber puts R100 first, so txns(0) is the transaction from TRN1.xml,
        ' which the checks near the end rely on.
        Dim txns As List(Of XElement) = Company().Elements(record & "Ret").OrderBy(Function(t) t.Element("RefNumber").Value).ToList()
        Assert.Equal({"R100", "R200"}, txns.Select(Function(t) t.Element("RefNumber").Value))
        For Each t As XElement In txns
            Dim lines As List(Of XElement) = t.Elements(record & "LineRet").ToList()
            Assert.Equal({"Widget", "Gadget"}, lines.Select(Function(l) l.Element("ItemRef").Element("FullName").Value))
            If record = "TransferInventory" Then
                ' S1 comes from the literal 'S1' source. The quantity 1.5 must come back as 1.50;
                ' reading it as 15 under the comma locale would fail here.
                Assert.Equal({"S1", "1.50"}, {t.Element("FromInventorySiteRef").Element("ListID").Value, lines(0).Element("QuantityToTransfer").Value})
            Else
                ' The Amount 18.75 is 1.5 × 12.5. If the dots were dropped under de_DE, it would
                ' be 15 × 125 = 1875. The value "L" comes from Size through custom_Size.
                Assert.Equal({"Ann", "2024-03-01", "18.75", "L"}, {t.Element("CustomerRef").Element("FullName").Value, t.Element("TxnDate").Value, lines(0).Element("Amount").Value, lines(0).Element("DataExt").Element("DataExtValue").Value})
                ' The line custom field once per line, also for the second file of the run.
                Assert.Single(lines(1).Elements("DataExt"))
            End If
            ' The header custom field Color is the one the company file defines in DataExtDefRet.
            Assert.Equal({"Color", "red"}, {t.Element("DataExtRet").Element("DataExtName").Value, t.Element("DataExtRet").Element("DataExtValue").Value})
            Dim discount As XElement = t.Element("DiscountLineRet")
            ' Only these three types get a discount line, with Disc "10" as RatePercent "10.00".
            ' The other types must have none at all.
            If {"CreditMemo", "Invoice", "SalesReceipt"}.Contains(record) Then Assert.Equal("10.00", discount.Element("RatePercent").Value) Else Assert.Null(discount)
        Next
        ' The table is named because FirstRow would otherwise take whichever table comes first in
        ' the rewritten file.
        Dim done As DataRow = FirstRow(Path.Combine(App, "processed", "TRN1.xml"), "trn_table")
        ' ErpID receives the RefNumber and TotalSum receives the Subtotal from the host's reply.
        Assert.Equal({"R100", txns(0).Element("Subtotal").Value}, {done("ErpID"), done("TotalSum")})
        Assert.IsType(Of Date)(done("ProcessDate"))
        ' trn_wrntyid.xml pairs each RefNumber with the file's id. It is sorted because IdRows
        ' returns rows in file order.
        Assert.Equal({"R100=T-1", "R200=T-2"}, IdRows("trn_wrntyid.xml").OrderBy(Function(r) r))
    End Sub

    <Theory>
    <InlineData("Sales Order", "SalesOrder")>
    <InlineData("Estimate", "Estimate")>
    <InlineData("Credit Memo", "CreditMemo")>
    <InlineData("Invoice", "Invoice")>
    <InlineData("Sales Receipt", "SalesReceipt")>
    <InlineData("Payment", "ReceivePayment")>
    Public Sub Job2_ACustomerFullNameMappedBeforeOrWithoutAListID_IsTheCustomer(docType As String, record As String)
        ' Payment is the one case read from an activities file instead of a transaction file.
        Settings()
        ' The customer's full name is mapped before an empty literal ListID. This checks that the
        ' empty ListID does not replace the name as the customer.
        Dim map As String() = {"Ref", "RefNumber", "Customer", "CustomerFullName", "''", "CustomerListID"}
        If docType = "Payment" Then
            ' Payments use the whole map, including the empty ListID.
            Mapping("activities", map)
            WriteTable(Path.Combine(Inbox, "ACTV_1.xml"), "act", {"BellatroID", "Ref", "Customer"}, {"P-1", "PAY7", "Ann"})
        Else
            ' Take(4) keeps only the Ref and Customer pairs, so here no ListID is mapped at all.
            WriteTable(Path.Combine(App, "headers.xml"), "headers", {"source", "target"}, map.Take(4).ToArray(), Table("doctype", {"name"}, {docType}))
            Mapping("items", "Item", "ItemName")
            WriteTable(Path.Combine(Inbox, "TRN1.xml"), "trn_table", {"BellatroID", "Ref", "Customer", "Item"}, {"T-1", "R100", "Ann", "Widget"})
        End If
        Run()
        ' Either way the customer reference is the full name Ann.
        Assert.Equal("Ann", Company().Element(record & "Ret").Element("CustomerRef").Element("FullName").Value)
    End Sub

    <Theory>
    <InlineData("Sales Order")>
    <InlineData("Estimate")>
    <InlineData("Credit Memo")>
    <InlineData("Invoice")>
    <InlineData("Sales Receipt")>
    <InlineData("Transfer Inventory")>
    Public Sub Job2_AHeaderValueThatDoesNotConvert_FailsTheFileUnsent(docType As String)
        ' Same setup as the added-file theory, so only the date differs.
        Settings()
        TransactionMapping(docType)
        ' Month 13, day 45 cannot convert to a date.
        TransactionFile("TRN1.xml", "T-1", "R100", "2024-13-45")
        Run()
        ' No TxnID anywhere in the company file shows that nothing of any type was sent, not even
        ' a partial transaction.
        Assert.Empty(Company().Descendants("TxnID"))
        Assert.Equal({"TRN1.xml"}, Moved("failed"))
    End Sub

    <Fact>
    Public Sub Job2_AHeaderCustomFieldTheHostRejects_FailsTheFile()
        Settings()
        ' Shade is not among the custom fields the company file defines (only Color is), so the
        ' host rejects it.
        WriteTable(Path.Combine(App, "headers.xml"), "headers", {"source", "target"}, {"Ref", "RefNumber", "Color", "custom_Shade"}, Table("doctype", {"name"}, {"Invoice"}))
        Mapping("items", "Item", "ItemName")
        TransactionFile("TRN1.xml", "T-1", "R100")
        Run()
        Assert.Equal({"TRN1.xml"}, Moved("failed"))
        ' The error message names the rejected field.
        Assert.Contains("Shade", FirstRow(Path.Combine(App, "failed", "TRN1.xml"), "trn_table")("ErrorMessage").ToString())
    End Sub

    <Fact>
    Public Sub Job2_AFileAlreadyImported_IsMovedWithoutBeingSentAgain()
        ' Two runs share the same folders and the same trn_wrntyid.xml.
        Settings()
        TransactionMapping("Invoice")
        TransactionFile("TRN1.xml", "T-1", "R100")
        Run()
        ' Same id and Ref as the first file. It needs a new file name because processed already
        ' holds TRN1.xml.
        TransactionFile("TRN1again.xml", "T-1", "R100")
        Run()
        ' Only one invoice exists, so the second file was recognised from the kept ids and not
        ' sent again.
        Assert.Single(Company().Elements("InvoiceRet"))
        Assert.Equal({"TRN1.xml", "TRN1again.xml"}, Moved("processed"))
    End Sub

    <Fact>
    Public Sub Job2_AFileWhoseBackupCannotBeWritten_StaysInTheFolder()
        ' The symlink below is made before the run, in the processed folder the program backs
        ' files up to.
        Settings()
        TransactionMapping("Invoice")
        TransactionFile("TRN1.xml", "T-1", "R100")
        ' The backup goes to a full disk.
        Process.Start("ln", "-s /dev/full " & Directory.CreateDirectory(Path.Combine(App, "processed")).FullName & "/TRN1.xml").WaitForExit()
        ' Writes through a link to /dev/full fail for lack of space, so the backup fails after the
        ' invoice is added.
        Run()
        ' The invoice is in the company file even though its backup failed.
        Assert.Single(Company().Elements("InvoiceRet"))
        ' Its file is expected to stay in the data folder.
        Assert.True(File.Exists(Path.Combine(Inbox, "TRN1.xml")), "the file is lost")
    End Sub

    ''' <summary>
    ''' The amount can be overridden so that a test can pass one that does not parse.
    ''' </summary>
    Private Sub PaymentFile(Optional amount As String = "42.5")
        ' Activity files have their own mapping, with PayDate as TxnDate and Amount as
        ' TotalAmount.
        Mapping("activities", "Ref", "RefNumber", "''", "CustomerListID", "Customer", "CustomerFullName", "PayDate", "TxnDate", "Amount", "TotalAmount")
        ' The id is in the id column here, where ACTV_2.xml uses InternalID instead.
        WriteTable(Path.Combine(Inbox, "ACTV_1.xml"), "act", {"BellatroID", "Ref", "Customer", "PayDate", "Amount"}, {"P-1", "PAY7", "Ann", "2024-04-02", amount})
    End Sub

    <Fact>
    Public Sub Job3_ActvFiles_AddAPaymentEach_OnceAlsoWithAnInternalIDColumn()
        ' A comma-decimal locale: the amount 42.5 keeps its value.
        Locale = "de_DE.UTF-8"
        ' Default settings; activity files are recognised in the same data folder.
        Settings()
        PaymentFile()
        ' This file uses an InternalID column in place of the id column.
        WriteTable(Path.Combine(Inbox, "ACTV_2.xml"), "act", {"InternalID", "Ref", "Customer", "PayDate", "Amount"}, {"P-2", "PAY8", "Ann", "2024-04-03", "7"})
        Run()
        ' The second run must add nothing: both payments are already known and both files have
        ' been moved.
        Run()
        Dim pays As List(Of XElement) = Company().Elements("ReceivePaymentRet").OrderBy(Function(p) p.Element("RefNumber").Value).ToList()
        Assert.Equal({"PAY7", "PAY8"}, pays.Select(Function(p) p.Element("RefNumber").Value))
        Dim pay As XElement = pays(0)
        ' 42.5 is expected back as 42.50 under the comma locale. IsAutoApply is not mapped, yet it
        ' must be true.
        Assert.Equal({"PAY7", "Ann", "2024-04-02", "42.50", "true"}, {pay.Element("RefNumber").Value, pay.Element("CustomerRef").Element("FullName").Value, pay.Element("TxnDate").Value, pay.Element("TotalAmount").Value, pay.Element("IsAutoApply").Value})
        Assert.Equal({"ACTV_1.xml", "ACTV_2.xml"}, Moved("processed"))
        ' A Date type again shows that the processed copy was written with a typed schema.
        Assert.IsType(Of Date)(FirstRow(Path.Combine(App, "processed", "ACTV_2.xml"))("ProcessDate"))
        ' A payment reply has no Subtotal; the ids are kept all the same.
        Assert.Equal({"PAY7=P-1", "PAY8=P-2"}, IdRows("trn_wrntyid.xml").OrderBy(Function(r) r))
    End Sub

    <Fact>
    Public Sub Job3_AnAmountThatDoesNotParse_FailsThePaymentUnsent()
        Settings()
        ' The amount has a trailing letter, so it cannot parse as a number.
        PaymentFile("42.5x")
        Run()
        ' No payment was sent at all.
        Assert.Empty(Company().Elements("ReceivePaymentRet"))
        Assert.Equal({"ACTV_1.xml"}, Moved("failed"))
    End Sub

    <Fact>
    Public Sub Job4_ARejectedPayment_GoesToFailedIsMailedAndStartsFailedExe()
        ' Read-only access makes the host reject the payment.
        ReadOnlyHost()
        ' Starts listening at once, so the port is known before Settings writes it.
        Dim mail As New MailCatcher
        ' failed_exe is not set: its default path in the program folder is started.
        Dim script As String = Path.Combine(Directory.CreateDirectory(Path.Combine(App, "logger")).FullName, "SRLogManager.exe")
        ' The script only leaves a marker file in Dir, outside the program folder, as proof that
        ' it ran.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch """ & Path.Combine(Dir, "failed_exe_ran") & """" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        ' MainSettings.xml as the first run writes it; the failure adds failed_exe after the mail.
        Run()
        ' Settings merges these keys into that file. The credentials are stored encrypted with
        ' Key.
        Settings("email_onerror", "1", "smtp_from", "qb@example.org", "smtp_to", "ops@example.org", "smtp_server", "127.0.0.1", "smtp_port", mail.Port.ToString(), "smtp_ssl", "0",
                 "smtp_user", GPCommon.CryptoHandler.Encrypt("mailuser", Key), "smtp_pass", GPCommon.CryptoHandler.Encrypt("s3cret", Key))
        For Each f As String In {"headers", "items", "accounts"}
            ' Writes each of these mapping files with no rows.
            Mapping(f)
        Next
        PaymentFile()
        ' This run sends the payment, which the host rejects.
        Run()
        Assert.Empty(Company().Elements("ReceivePaymentRet"))
        Assert.Equal({"ACTV_1.xml"}, Moved("failed"))
        Assert.Contains("3260", FirstRow(Path.Combine(App, "failed", "ACTV_1.xml"))("ErrorMessage").ToString())
        ' Received waits up to 10 seconds for the SMTP exchange to finish.
        Assert.True(mail.Received(), "no mail came")
        ' The server saw the decrypted user and password.
        Assert.Equal({"mailuser", "s3cret"}, {mail.User, mail.Pass})
        ' The subject names the activity file.
        Assert.Contains("Subject: Zendanor update to QuickBooks failed. Activity file: ACTV_1.xml", mail.Data)
        ' The failed file goes with the mail as an attachment.
        Assert.Contains("filename=ACTV_1.xml", mail.Data)
        ' The script may start after the program has ended, so the test polls for the marker for
        ' up to 10 seconds.
        Assert.True(SpinWait.SpinUntil(Function() File.Exists(Path.Combine(Dir, "failed_exe_ran")), 10000), "failed_exe did not run")
        Dim kept As New DataSet
        kept.ReadXml(Path.Combine(App, "MainSettings.xml"))
        ' Single() fails if a key is missing or repeated. smtp_server must survive the run, and
        ' failed_exe must now be written with its default relative path.
        Assert.Equal({"127.0.0.1", "\logger\SRLogManager.exe"}, {"smtp_server", "failed_exe"}.Select(Function(k) kept.Tables(0).Select("key = '" & k & "'").Single()("value").ToString()))
    End Sub

    <Fact>
    Public Sub Job5_OnlineInvoice_IsAddedAndItsResponsePosted()
        ' The listener below has to bind a fixed prefix, so a free port is chosen first.
        Dim port As Integer = FreePort()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim online As String = Path.Combine(Dir, "ONL42.xml")
        Dim ds As New DataSet
        ' The online file carries its own settings, including the URL the response is posted to,
        ' and its maps and data as further tables.
        ds.Tables.Add(Table("settings_table", {"key", "value"}, {"companyfile", CompanyFile, "folder", Inbox, "trn_type", "91", "timerinterval", "300", "signalr_response_url", "http://127.0.0.1:" & port & "/response"}))
        ds.Tables.Add(Table("header_map_table", {"source", "target"}, {"Ref", "RefNumber", "''", "CustomerListID", "Customer", "CustomerFullName"}))
        ds.Tables.Add(Table("lines_map_table", {"source", "target"}, {"Item", "ItemName", "Qty", "Quantity", "Price", "Price"}))
        ds.Tables.Add(Table("trn_table", {"InternalID", "Ref", "Customer", "Item", "Qty", "Price"}, {"Z-9", "ON2", "Ann", "Widget", "3", "2"}))
        ds.WriteXml(online)
        ' The only argument is the UTF-8 path of the online file, base64-encoded.
        Dim p As Process = StartProgram(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(online)))
        ' Waits up to 60 seconds for the one post the run makes.
        Dim ar As IAsyncResult = listener.BeginGetContext(Nothing, Nothing)
        Assert.True(ar.AsyncWaitHandle.WaitOne(60000), "nothing was posted")
        Dim ctx As HttpListenerContext = listener.EndGetContext(ar)
        Dim posted As XElement = XElement.Load(ctx.Request.InputStream)
        ' The response is closed before AssertEnds, so the program's post can complete and it can
        ' reach its timer.
        ctx.Response.Close()
        AssertEnds(p)
        listener.Stop()
        ' The posted id is the file name without .xml.
        Assert.Equal({"/response", "OnlineResponse_Success", "ON2", "ONL42"}, {ctx.Request.Url.AbsolutePath, posted.Element("Result").Value, posted.Element("TxnNumber").Value, posted.Element("ZendanorID").Value})
        ' The Subtotal 6.00 is Qty 3 × Price 2.
        Assert.Contains("Subtotal: 6.00$", posted.Element("Message").Value)
        Assert.Equal("ON2", Company().Element("InvoiceRet").Element("RefNumber").Value)
        ' The online file was in Dir, yet it ends up in the program's processed folder.
        Assert.Equal({"ONL42.xml"}, Moved("processed"))
    End Sub

    <Fact>
    Public Sub Job6_OnStart_ARunningQBExporterIsStopped_AlsoWithNoFolderSet()
        Dim exporter As String = Path.Combine(Dir, "QBExporter")
        ' sleep copied under the name QBExporter gives a process with that name to find.
        File.Copy("/bin/sleep", exporter)
        Process.Start("chmod", "+x " & exporter).WaitForExit()
        ' It would run for 60 seconds unless stopped.
        Dim running As Process = Process.Start(exporter, "60")
        ' No folder and no company file, only the timer.
        WriteTable(Path.Combine(App, "MainSettings.xml"), "settings", {"key", "value"}, {"timerinterval", "300"})
        Run()
        ' The run must have ended the exporter. Five seconds allows for its exit to be seen.
        Assert.True(running.WaitForExit(5000), "QBExporter still runs")
    End Sub
End Class
