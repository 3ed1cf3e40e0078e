' Imports QuickBooks data from exported XML files, driven from a hidden tray form that runs one
' processing pass on load. ProcessFiles works in one of two modes. If a base64-encoded file path
' is passed on the command line, it processes that single online file, whose own tables hold the
' settings and mappings. Otherwise it scans the configured folder: account files first, then
' activity files and transaction files. Each file's outcome travels through the shared allOk,
' bTryAgain and sFailedReason fields. On success the file goes to HandleFileAfterProcess; on
' failure the error is stamped into the file, which is then moved to a failed folder, emailed and
' reported to the server. The QuickBooks session is opened before files are handled and always
' closed in a Finally, after which the timer is re-enabled.
Imports System.IO
Imports System.Net.Mail
Imports System.Net
Imports QBFC13Lib
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Dim icoTray As Icon
    Dim dsSettings As DataSet
    ''' <summary>
    ''' Reassigned from each account, activity and transaction file's columns, so this initial value
    ''' only matters until the first file is read.
    ''' </summary>
    Dim InternalID As String = "BellatroID"
    Dim dtSettings As DataTable
    Dim dvSettings As DataView
    Dim booConnected As Boolean

    Private qbSessionManager As QBSessionManager
    ''' <summary>
    ''' Only usable after ConnectToQuickBooks has run Connect; it is cleared there and set to
    ''' continue past failing requests.
    ''' </summary>
    Private msgSetRequest As IMsgSetRequest
    Private msgSetResponse As IMsgSetResponse
    Private strCustNameElement As String = ""
    ''' <summary>
    ''' Shown under "Customer name" in the body of the failure email.
    ''' </summary>
    Private strCustID As String = ""

    ''' <summary>
    ''' One text feeds three outputs: the ErrorMessage column of a failed file, the failure email
    ''' body and the online failure response.
    ''' </summary>
    Private sFailedReason As String
    ''' <summary>
    ''' Holds the ERP ID found for a file's ID before any add; if non-empty after the add, it is
    ''' written to the file's ErpID column.
    ''' </summary>
    Private sTxnNumber As String
    Private sTxnID As String
    Private sCustListID As String
    ''' <summary>
    ''' Reset for each transaction; a non-empty value after the add is written to the file as
    ''' TotalSum.
    ''' </summary>
    Private sTotal As String
    Private sTaxPercentage As String
    Private sTaxAmount As String
    Private sGrandTotal As String
    ''' <summary>
    ''' Sent as DebugMessage in the online failure response.
    ''' </summary>
    Private logText As String

    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Dim cAppID As Object = ""
    Dim cAppName As Object = ""
    ''' <summary>
    ''' When True after a failed file, HandleFailedFile is skipped, so the file is neither stamped,
    ''' moved to the failed folder nor deleted here.
    ''' </summary>
    Dim bTryAgain As Boolean
    Private colLockedAccounts As New Collection
    ''' <summary>
    ''' Set True before each file is handled; a False at the end routes the file to failure
    ''' handling.
    ''' </summary>
    Dim allOk As Boolean
    ''' <summary>
    ''' Becomes True when any command-line argument is present, switching ProcessFiles to the
    ''' single-file online path.
    ''' </summary>
    Dim RunFromOnline As Boolean = False
    Dim CurrentOnlineFile As String = ""
    Dim trnType As String
    ''' <summary>
    ''' In online mode this one DataSet supplies settings, header mappings, line mappings and
    ''' account mappings as separately named tables.
    ''' </summary>
    Dim OnlineFullDataSet As DataSet
    Dim OnlineSettingsTbl As DataTable

    Private components As System.ComponentModel.IContainer

    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    Public Sub New()
        InitializeComponent()
    End Sub


#Region " some help methods "
    ''' <summary>
    ''' Unlike SendMail, this has no Try, so a bad address, an unreadable attachment or an SMTP
    ''' failure throws to the caller.
    ''' </summary>
    Public Sub SendMailWithAttachments(ByVal subject As String, ByVal body As String, ByVal strfileName As String())
        Dim sFrom As String = GetSettings("smtp_from", "")
        Dim Mail As New System.Net.Mail.MailMessage(sFrom, GetSettings("smtp_to", ""), subject, body)

        Mail.From = New MailAddress(sFrom, sFrom)
        Mail.ReplyTo = New MailAddress(sFrom, sFrom)
        Mail.Sender = New MailAddress(sFrom, sFrom)

        Dim SmtpMail As New System.Net.Mail.SmtpClient(GetSettings("smtp_server", "")) ' setup smtp client
        SmtpMail.UseDefaultCredentials = False
        ' SSL is on only when the setting is exactly "1"; any other value, including empty, leaves
        ' it off.
        SmtpMail.EnableSsl = IIf(GetSettings("smtp_ssl", "") = "1", True, False)
        SmtpMail.Port = GetSettings("smtp_port", "")

        ' Here the stored user and password go through CryptoHandler.Decrypt, whereas SendMail
        ' reads the same settings as base64 text.
        Dim user As String = CryptoHandler.Decrypt(GetSettings("smtp_user", ""), "CRYPTO_KEY_PLACEHOLDER")
        Dim pass As String = CryptoHandler.Decrypt(GetSettings("smtp_pass", ""), "CRYPTO_KEY_PLACEHOLDER")

        Dim Credential As New System.Net.NetworkCredential(user, pass)
        SmtpMail.Credentials = Credential
        ' Each path becomes one attachment, and an empty array sends the message with none.
        If strfileName.Length > 0 Then
            For Each r In strfileName
                Dim attachment As System.Net.Mail.Attachment
                attachment = New System.Net.Mail.Attachment(r)
                Mail.Attachments.Add(attachment)
            Next
        End If
        SmtpMail.Send(Mail)
        ' Under Mono, Mail.Dispose leaves the attached files open: the attachments are released first.
        Mail.Attachments.Dispose()
        Mail.Dispose()
    End Sub


    ''' <summary>
    ''' Any failure, from building the message to sending it, is only written to the error log and
    ''' never reaches the caller.
    ''' </summary>
    Public Sub SendMail(ByVal subject As String, ByVal body As String, ByVal strfileName As String)

        Try
            Dim Mail As New System.Net.Mail.MailMessage(GetSettings("smtp_from", ""), GetSettings("smtp_to", ""), subject, body)

            Dim SmtpMail As New System.Net.Mail.SmtpClient(GetSettings("smtp_server", "")) ' setup smtp client
            SmtpMail.UseDefaultCredentials = False
            SmtpMail.EnableSsl = IIf(GetSettings("smtp_ssl", "") = "1", True, False)
            SmtpMail.Port = GetSettings("smtp_port", "")

            Dim user As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(GetSettings("smtp_user", "")))
            Dim pass As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(GetSettings("smtp_pass", "")))

            Dim Credential As New System.Net.NetworkCredential(user, pass)
            SmtpMail.Credentials = Credential

            ' An empty file name sends the message without an attachment.
            If strfileName <> "" Then
                Dim attachment As System.Net.Mail.Attachment
                attachment = New System.Net.Mail.Attachment(strfileName)
                Mail.Attachments.Add(attachment)
            End If

            SmtpMail.Send(Mail)
            Mail.Dispose()

        Catch ex As Exception
            WriteErrorLog(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Clicking the tray icon brings the hidden form back into view.
    ''' </summary>
    Private Sub NotifyIcon1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Closing is always cancelled and the form only hides, so the process keeps running in the
    ''' tray.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = True
        Me.Visible = False
    End Sub


    ''' <summary>
    ''' Every running process named QBExporter is killed before any file is processed, because Load
    ''' calls this before ProcessFiles.
    ''' </summary>
    Private Sub AbortExporterIfRunning()
        Try
            Dim pname() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("QBExporter")
            If pname.Length > 0 Then
                WriteDebugLog("QBExporter is running")
                WriteDebugLog("aborting QBExporter")
                For Each prg As System.Diagnostics.Process In pname
                    prg.Kill()
                    WriteDebugLog("abort done")
                Next
            Else
                WriteDebugLog("QBExporter is not running")
            End If
        Catch ex As Exception
            WriteErrorLog(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' The form starts hidden, and the whole processing pass runs synchronously inside Load on the
    ''' UI thread.
    ''' </summary>
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If Not DesignMode Then
            Me.Visible = False
            Try
                Me.Text = Me.Text & "   Version: " & My.Application.Info.Version.ToString
                SaveWrntyIdFile("", "", "wrntyidfile", "\wrntyid.xml")
                SaveWrntyIdFile("", "", "trn_wrntyidfile", "\trn_wrntyid.xml")
                NotifyIcon1.Icon = Me.Icon
                AbortExporterIfRunning()
            Catch ex As Exception
                WriteErrorLog(ex.ToString)
            End Try

            ' Kept off while files are processed; ProcessFiles' Finally sets the interval and
            ' turns it back on.
            Timer1.Enabled = False

            ProcessFiles()


        End If
    End Sub

    ''' <summary>
    ''' Stamps every row of the first table with one timestamp, so three rows all receive the same
    ''' DateTime, and overwrites the file with its schema.
    ''' </summary>
    Private Sub AddProcessDate(ByVal ds As DataSet, ByVal sfile As String)
        WriteInfoLog("Updating processing date...")
        Dim col As DataColumn
        col = New DataColumn
        col.ColumnName = "ProcessDate"
        col.DataType = GetType(DateTime)
        ' The column is added only when missing, so a file that already has ProcessDate gets its
        ' value overwritten rather than a duplicate column.
        If Not ds.Tables(0).Columns.Contains(col.ColumnName) Then
            ds.Tables(0).Columns.Add(col)
        End If
        Dim mydate As DateTime = Now
        For Each row As DataRow In ds.Tables(0).Rows
            row(col.ColumnName) = mydate
        Next
        ds.AcceptChanges()
        ds.WriteXml(sfile, XmlWriteMode.WriteSchema)
    End Sub


    ''' <summary>
    ''' Builds the path as the base directory plus the name plus ".xml", so "accounts" reads
    ''' accounts.xml next to the executable.
    ''' </summary>
    Private Sub ReadMappingFiles(dsMapping As DataSet, ByVal fileName As String)
        Try
            ' Errors are only logged at debug level. The DataSet is then left without the expected
            ' tables, and the caller's Tables(0) throws inside its per-file Try.
            ' The DataSet is kept across files and ReadXml appends, so the rows read before are dropped.
            dsMapping.Clear()
            dsMapping.ReadXml(System.AppDomain.CurrentDomain.BaseDirectory & fileName & ".xml")
        Catch ex As Exception
            WriteDebugLog("problem in readin gone of the mapping xml files. details: " & ex.ToString)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Errors inside a single file's Try are only logged, so the loop moves on to the next file.
    ''' Errors outside those Try blocks reach the outer Catch and are reported to the server.
    ''' </summary>
    Public Sub ProcessFiles()

        Dim args() As String = System.Environment.GetCommandLineArgs()
        If args.Length > 1 Then
            RunFromOnline = True
            ' The argument is base64 text of the online file's path, and that file is read whole
            ' into OnlineFullDataSet.
            CurrentOnlineFile = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(args(1)))
            OnlineFullDataSet = New DataSet
            OnlineFullDataSet.ReadXml(CurrentOnlineFile)
            OnlineSettingsTbl = OnlineFullDataSet.Tables("settings_table")
        End If

        Dim di As IO.DirectoryInfo
        Dim dsActiveHead As New DataSet()
        Dim dsActiveItem As New DataSet()
        Dim dsAccount As New DataSet()
        Dim dsActivities As New DataSet()

        ' The extension setting, "xml" by default, filters every directory listing below.
        Dim sExt As String = GetSettings("extension", "xml")
        Try
            di = New IO.DirectoryInfo(GetFilePath(GetSettings("folder", "")))
            If Not RunFromOnline Then
                Dim aryFi As IO.FileInfo() = di.GetFiles("*." & sExt)
                ' QuickBooks is connected only when at least one matching file exists; an empty
                ' folder is just logged.
                If aryFi.Length > 0 Then
                    ConnectToQuickBooks()
                    'read files
                    ' Account files are processed before all other files.
                    For Each fi As IO.FileInfo In di.GetFiles("*Account*." & sExt)
                        Try
                            ' The mapping is re-read for every account file, so each file gets a
                            ' fresh copy of accounts.xml.
                            ReadMappingFiles(dsAccount, "accounts")

                            allOk = True
                            bTryAgain = False
                            Dim dsFull As New DataSet()
                            ' With accountxml set to "1", the whole file is passed as an
                            ' XmlDocument and no mapping table is used.
                            If GetSettings("accountxml", "") = "1" Then
                                Dim dom As New Xml.XmlDocument
                                ' With no resolver, DTDs and external entities referenced by the
                                ' file are not fetched while it loads.
                                dom.XmlResolver = Nothing
                                dom.Load(fi.FullName)
                                dsFull.ReadXml(fi.FullName)
                                AddUpdateCustomer(dom)
                            Else
                                dsFull.ReadXml(fi.FullName)
                                Dim BPtable, SPtable As DataTable
                                BPtable = dsFull.Tables(0)
                                SPtable = dsAccount.Tables(0)
                                InternalID = If(BPtable.Columns.Contains("BellatroID"), "BellatroID", "InternalID")
                                ' Only the first row of the account table is imported; any later
                                ' rows are ignored.
                                If BPtable.Rows.Count > 0 Then
                                    ' The Boolean this returns is not used here; success is read
                                    ' from allOk afterwards.
                                    AddUpdateCustomerFromDataRow(BPtable.Rows(0), SPtable)
                                End If
                            End If

                            ' The processing date is written into the file before it is handed on,
                            ' so both the success and the failure paths see the stamped file.
                            AddProcessDate(dsFull, fi.FullName)
                            If allOk Then
                                HandleFileAfterProcess(fi.FullName)
                            Else
                                If Not bTryAgain Then
                                    HandleFailedFile(dsFull, fi.FullName, "Account")
                                End If
                            End If
                            WriteInfoLog("Finished processing file: " & fi.FullName)
                        Catch ex As Exception
                            WriteInfoLog("Error processing file: " & fi.FullName)
                            WriteErrorLog(ex.Message)
                        End Try
                    Next

                    ' This listing is taken after the account pass has finished, so it reflects
                    ' whatever that pass left in the folder.
                    For Each fi As IO.FileInfo In di.GetFiles("*." & sExt)
                        Try
                            ' Matching is case-sensitive on the first three or four characters.
                            ' Names starting with "Acc" or "CONT" are skipped, "ACTV" names are
                            ' treated as activities, and a name too short for Substring throws
                            ' into this file's Catch.
                            If fi.Name.Substring(0, 3) <> "Acc" And fi.Name.Substring(0, 4) <> "ACTV" And fi.Name.Substring(0, 4) <> "CONT" Then
                                ' Transaction files are imported only when online_mode is "0";
                                ' otherwise they are left untouched.
                                If GetSettings("online_mode", "0") = "0" Then
                                    ReadMappingFiles(dsActiveHead, "headers")
                                    ReadMappingFiles(dsActiveItem, "items")
                                    ProcessTransaction(fi.FullName, dsActiveHead, dsActiveItem)
                                End If
                            ElseIf fi.Name.Substring(0, 4) = "ACTV" Then
                                ReadMappingFiles(dsActivities, "activities")
                                Dim dsActivityFile As New DataSet
                                dsActivityFile.ReadXml(fi.FullName)
                                Dim tblActivityFile As DataTable = dsActivityFile.Tables(0)
                                InternalID = If(tblActivityFile.Columns.Contains("BellatroID"), "BellatroID", "InternalID")
                                Dim tblMapping As DataTable = dsActivities.Tables(0)
                                ' Here allOk comes straight from the payment result instead of
                                ' only being preset to True.
                                allOk = AddNewPayment(tblActivityFile, tblMapping)
                                AddProcessDate(dsActivityFile, fi.FullName)
                                If allOk Then
                                    HandleFileAfterProcess(fi.FullName)
                                Else
                                    If Not bTryAgain Then
                                        HandleFailedFile(dsActivityFile, fi.FullName, "Activity")
                                    End If
                                End If
                                WriteInfoLog("Finished processing file: " & fi.FullName)
                            End If
                        Catch ex As Exception
                            WriteInfoLog("Error processing file: " & fi.FullName & vbCrLf)
                            WriteInfoLog(ex.ToString)
                        End Try
                    Next

                Else
                    WriteInfoLog("NO new file in folder: " & di.FullName)
                End If
            Else
                ConnectToQuickBooks()
                ' The same DataSet is passed as both headers and items; ProcessTransaction selects
                ' the online tables from it by name.
                ProcessTransaction(CurrentOnlineFile, OnlineFullDataSet, OnlineFullDataSet)
            End If
        Catch ex As Exception
            WriteErrorLog(ex.ToString)
            SendErrorToServer()
        Finally

            ' Disconnection runs whether processing succeeded or failed, and any error it raises
            ' is swallowed.
            Try
                WriteInfoLog("disconnecting from QB  .....")
                EndSessionCloseConnection()
            Catch ex As Exception

            End Try

            ' With the default "10000", the log reports 10 seconds and the timer fires after 10000
            ' ms.
            Dim tInterval As Integer = GetSettings("timerinterval", "10000")
            WriteInfoLog("Finished processing! will be closed within " & (tInterval / 1000) & " seconds")
            Timer1.Interval = tInterval
            Timer1.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Looks up a file's ID in the trn ID file and returns the matching erpid, or "" when the ID is
    ''' absent.
    ''' </summary>
    Private Function GetExistingTrnIfExist(ByVal BellatroID As String) As String
        Try
            WriteDebugLog("entered GetExistingTrnIfExist")
            Dim sReturn As String = ""
            Dim sFile As String = GetFilePath(GetSettings("trn_wrntyidfile", "\trn_wrntyid.xml"))
            Dim dsBellatroIDs As New DataSet
            dsBellatroIDs.ReadXml(sFile)
            Dim dt As DataTable = dsBellatroIDs.Tables(0)
            ' The view is sorted on wrntyid so Find can locate an exact match of the ID value; it
            ' returns -1 when there is none.
            Dim dv As New DataView(dt, "", "wrntyid", DataViewRowState.CurrentRows)
            Dim nIndx As Integer = dv.Find(BellatroID)
            If nIndx > -1 Then
                sReturn = dv(nIndx).Item("erpid")
            End If

            WriteDebugLog("finished GetExistingTrnIfExist" & sReturn)
            Return sReturn

        Catch ex As Exception
            WriteErrorLog(ex.ToString)
        End Try
    End Function

    Private Sub ConnectToQuickBooks()
        WriteInfoLog("connecting to QB .....")
        Connect()
        msgSetRequest.ClearRequests()
        ' With roeContinue, QuickBooks keeps processing the remaining requests in a message set
        ' after one of them fails.
        msgSetRequest.Attributes.OnError = ENRqOnError.roeContinue
    End Sub

#Region " QBWC record related function"

    ''' <summary>
    ''' Reads the type and mapping tables from the local mapping files or from the online DataSet,
    ''' then skips files already recorded in the trn ID file. New records are dispatched to the
    ''' matching add routine, and the result is written back into the file before it is routed to
    ''' success or failure handling.
    ''' </summary>
    Private Sub ProcessTransaction(ByVal fileName As String, ByVal dsHeaders As DataSet, ByVal dsItems As DataSet)

        Dim shead, sAccountRelations As DataTable
        ' These are cleared first so values left over from the previous file cannot be stamped
        ' into this one.
        sTxnNumber = ""
        sTxnID = ""
        sTotal = ""

        WriteInfoLog("processing file ....." & fileName)
        WriteDebugLog("log is in debug mode")

        allOk = True
        bTryAgain = False

        Dim dtItemLines As DataTable
        If Not RunFromOnline Then
            Dim docTypeTable As DataTable
            docTypeTable = dsHeaders.Tables("doctype")
            ' The first cell of the doctype table names the type, such as "Invoice", with line
            ' breaks removed and surrounding spaces trimmed.
            trnType = docTypeTable.Rows(0).Item(0).ToString.Replace(vbCrLf, "").Trim

            shead = dsHeaders.Tables("headers")
            dtItemLines = dsItems.Tables(0)
        Else
            trnType = GetSettings("trn_type", "").Trim
            ' A non-empty force_trn_type replaces the configured type before the numeric codes are
            ' mapped.
            If GetSettings("force_trn_type", "").Trim <> "" Then
                trnType = GetSettings("force_trn_type", "")
            End If

            ' Numeric codes map to type names, for example "91" becomes "Invoice". Any other value
            ' passes through unchanged and falls into Case Else below.
            Select Case trnType
                Case "85"
                    trnType = "Sales Order"
                Case "88"
                    trnType = "Sales Receipt"
                Case "91"
                    trnType = "Invoice"
                Case "150"
                    trnType = "Customer"
                Case "151"
                    trnType = "Credit Memo"
                Case "169"
                    trnType = "Estimate"
                Case "171"
                    trnType = "Transfer Inventory"
            End Select

            shead = dsHeaders.Tables("header_map_table")
            dtItemLines = dsHeaders.Tables("lines_map_table")
            ' Account mappings are loaded only in online mode, so the Customer case below receives
            ' them only there.
            sAccountRelations = dsHeaders.Tables("account_mapping_table")


        End If

        Dim dsHold As New DataSet()
        Dim dsHoldHeader As DataTable

        dsHold.ReadXml(fileName)
        ' The transaction data itself is always taken from the trn_table of the file, in both
        ' modes.
        dsHoldHeader = dsHold.Tables.Item("trn_table")
        Dim drHold As DataRow = dsHoldHeader.Rows(0) ' assume only one record

        ' InternalID holds the name of the ID column, not its value: "BellatroID" when present,
        ' otherwise "InternalID".
        If drHold.Table.Columns.Contains("BellatroID") Then
            InternalID = "BellatroID"
        Else
            InternalID = "InternalID"
        End If

        ' The lookup uses the value of the chosen ID column; a hit means this record was imported
        ' before.
        sTxnNumber = GetExistingTrnIfExist(drHold(InternalID))
        If sTxnNumber = "" Then
            Select Case trnType
                Case "Sales Order"
                    If Not AddNewSalesOrder(dsHoldHeader, shead, dtItemLines) Then
                        allOk = False
                    End If
                Case "Estimate"
                    If Not AddNewEstimate(dsHoldHeader, shead, dtItemLines) Then
                        allOk = False
                    End If
                Case "Credit Memo"
                    If Not AddNewCreditMemo(dsHoldHeader, shead, dtItemLines) Then
                        allOk = False
                    End If
                Case "Invoice"
                    If Not AddNewInvoice(dsHoldHeader, shead, dtItemLines) Then
                        allOk = False
                    End If
                Case "Sales Receipt"
                    If Not AddNewSalesReceipt(dsHoldHeader, shead, dtItemLines) Then
                        allOk = False
                    End If
                Case "Transfer Inventory"
                    If Not AddNewTransferInventory(dsHoldHeader, shead, dtItemLines) Then
                        allOk = False
                    End If

                Case "Customer"
                    If Not AddUpdateCustomerFromDataRow(drHold, sAccountRelations) Then
                        allOk = False
                    End If

                Case Else
                    WriteInfoLog("unsupported transaction type!")
                    allOk = False
            End Select
            ' The file is stamped with its processing date first; the ErpID and TotalSum blocks
            ' then rewrite it, each time keeping the earlier columns.
            AddProcessDate(dsHold, fileName)

            ' Checked again after the add, so a transaction number set during the add is recorded
            ' in every row as ErpID.
            If sTxnNumber <> "" Then

                WriteInfoLog("Updating Transaction Number...")

                Dim col As DataColumn
                col = New DataColumn
                col.ColumnName = "ErpID"
                col.DataType = GetType(System.String)
                If Not dsHold.Tables(0).Columns.Contains(col.ColumnName) Then
                    dsHold.Tables(0).Columns.Add(col)
                End If

                For Each row As DataRow In dsHold.Tables(0).Rows
                    row(col.ColumnName) = sTxnNumber
                Next
                dsHold.AcceptChanges()
                dsHold.WriteXml(fileName, XmlWriteMode.WriteSchema)
            End If

            '  AddTotalSum to the online response file:
            If sTotal <> "" Then

                Dim col As DataColumn
                col = New DataColumn
                col.ColumnName = "TotalSum"
                col.DataType = GetType(System.String)
                If Not dsHold.Tables(0).Columns.Contains(col.ColumnName) Then
                    dsHold.Tables(0).Columns.Add(col)
                End If

                For Each row As DataRow In dsHold.Tables(0).Rows
                    row(col.ColumnName) = sTotal
                Next
                dsHold.AcceptChanges()
                dsHold.WriteXml(fileName, XmlWriteMode.WriteSchema)
            End If


            If allOk Then
                WriteInfoLog("Finished processing file: " & fileName)
                WriteInfoLog("Handling file after process....")
                HandleFileAfterProcess(fileName)
            Else
                Try
                    ' Failure handling sits in its own Try so that a mail or file error there is
                    ' logged rather than escaping the method.
                    If Not bTryAgain Then
                        HandleFailedFile(dsHold, fileName, trnType)
                    End If

                Catch exDis As Exception
                    WriteErrorLog(exDis.ToString)
                End Try

            End If

        Else
            ' An ID that already has an ERP ID is treated as done: nothing is sent to QuickBooks
            ' and the file goes straight to success handling.
            HandleFileAfterProcess(fileName)
        End If

    End Sub

    ''' <summary>
    ''' Every row gets the current sFailedReason in an ErrorMessage column, and the file is
    ''' rewritten before it is emailed and copied. That way both the email and the failed folder
    ''' hold the stamped version.
    ''' </summary>
    Private Sub HandleFailedFile(ByVal ds As DataSet, ByVal strFile As String, ByVal sType As String)

        Dim col As DataColumn
        col = New DataColumn
        col.ColumnName = "ErrorMessage"
        col.DataType = GetType(System.String)
        If Not ds.Tables(0).Columns.Contains(col.ColumnName) Then
            ds.Tables(0).Columns.Add(col)
        End If

        For Each row As DataRow In ds.Tables(0).Rows
            row(col.ColumnName) = sFailedReason
        Next

        ds.AcceptChanges()
        ds.WriteXml(strFile, XmlWriteMode.WriteSchema)

        WriteInfoLog("Handling failed file: " & strFile)

        If Not Directory.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "failed") Then
            Directory.CreateDirectory(System.AppDomain.CurrentDomain.BaseDirectory & "failed")
        End If

        ' This reports to the server only in online mode and does nothing otherwise.
        SendErrorToServer()

        WriteInfoLog("Sending Error Email...")

        Dim sfilesToSend As String()
        ' Mail goes out only when email_onerror is "1". The failed file, MainSettings.xml and the
        ' headers, items and accounts mapping files are attached.
        If GetSettings("email_onerror", "") = "1" Then
            Array.Resize(sfilesToSend, 5)
            sfilesToSend(0) = strFile
            sfilesToSend(1) = System.AppDomain.CurrentDomain.BaseDirectory & "MainSettings.xml"
            sfilesToSend(2) = System.AppDomain.CurrentDomain.BaseDirectory & "headers.xml"
            sfilesToSend(3) = System.AppDomain.CurrentDomain.BaseDirectory & "items.xml"
            sfilesToSend(4) = System.AppDomain.CurrentDomain.BaseDirectory & "accounts.xml"
            ' A mail error throws from here, so the copy to the failed folder and the delete below
            ' do not happen, and the file stays where it was.
            SendMailWithAttachments("Zendanor update to QuickBooks failed. " & sType & " file: " & Path.GetFileName(strFile), "Customer name:  " & strCustID & vbNewLine & "================" & vbNewLine & sFailedReason, sfilesToSend)
        End If
        ' An existing file of the same name in the failed folder is overwritten, then the original
        ' is deleted.
        File.Copy(strFile, System.AppDomain.CurrentDomain.BaseDirectory & "failed/" & Path.GetFileName(strFile), True)
        File.Delete(strFile)

        ' The failed_exe program, "\logger\SRLogManager.exe" by default, is started only when the
        ' file exists; a start error is logged.
        If File.Exists(GetFilePath(GetSettings("failed_exe", "\logger\SRLogManager.exe"))) Then
            Try
                System.Diagnostics.Process.Start(GetFilePath(GetSettings("failed_exe", "\logger\SRLogManager.exe")))
            Catch ex As Exception
                WriteErrorLog(ex.ToString)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds a failure TransactionResponse carrying the failure reason and the debug log text,
    ''' serializes it to UTF-8 XML and POSTs it to signalr_response_url. Nothing is sent outside
    ''' online mode.
    ''' </summary>
    Private Sub SendErrorToServer()
        If Me.RunFromOnline Then
            Dim resp As New TransactionResponse
            resp.TxnNumber = ""
            resp.Result = TransactionResponse.ResultType.OnlineResponse_Failure
            resp.Message = "<h1><br><font color=red>Failed to update QuickBooks .</font></h1><br> Reason: <br>" & sFailedReason
            resp.DebugMessage = logText
            ' The response is keyed by the online file's name without its extension.
            resp.ZendanorID = Path.GetFileNameWithoutExtension(Me.CurrentOnlineFile)

            Dim serializer As New Xml.Serialization.XmlSerializer(resp.GetType())
            Dim stringWriter As New ExtentedStringWriter(System.Text.Encoding.UTF8)
            serializer.Serialize(stringWriter, resp)
            Dim sRes As String = stringWriter.ToString()
            System.IO.File.WriteAllText("test.xml", sRes)
            SendXML(GetSettings("signalr_response_url", ""), sRes, "POST")
        End If

    End Sub

#End Region

End Class
