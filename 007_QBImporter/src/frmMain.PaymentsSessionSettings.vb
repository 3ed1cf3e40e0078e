' Sends received-payment requests to QuickBooks Desktop through a QBFC session, manages that
' session, reads settings and field mappings from XML files, and reports a processed file's
' outcome to a server. Connect must run first: it creates qbSessionManager and the shared
' msgSetRequest that AddNewPayment clears, fills and sends, leaving the reply in msgSetResponse.
' Settings come from MainSettings.xml beside the executable, or from OnlineSettingsTbl when
' RunFromOnline is set. The log writers build up sFailedReason and logText, which
' SendSuccessToServer later posts back. HandleFileAfterProcess reports success first and then
' moves the input file into the processed folder.
Imports System.Data.OleDb
Imports QBFC13Lib
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Net
Imports log4net
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "*** Members ***"

    'Required by the Windows Form Designer

#End Region


    ''' <summary>
    ''' Builds one ReceivePaymentAdd request from the first data row and sends it. A failing field
    ''' is logged and skipped, and the request is still sent; a value that fails to convert, such
    ''' as the amount or date, fails the payment unsent.
    ''' </summary>
    Private Function AddNewPayment(ByVal dtData As DataTable, ByVal dtMappingFields As DataTable) As Boolean
        ' Shared flag, reset to True at the start of every payment.
        allOk = True
        ' Turns True when a CustomerListID mapping yields a value; a CustomerFullName row after it
        ' then leaves FullName unset.
        Dim bHasListID As Boolean = False
        ' Only the first row is used, so an empty table throws here before any request is built.
        Dim dr As DataRow = dtData.Rows(0)

        WriteInfoLog("AddNewPayment ....." & vbNewLine)
        ' The request set is shared and reused, so earlier requests are cleared and not sent again
        ' with this payment.
        msgSetRequest.ClearRequests()
        Dim reqeustPayment As IReceivePaymentAdd = msgSetRequest.AppendReceivePaymentAddRq
        ' (bug: sometimes the auto apply is being written with the real value from the table which is Boolean instead of Int/Single)
        reqeustPayment.ORApplyPayment.IsAutoApply.SetValue(1)
        ' Each mapping row pairs a source expression with a QuickBooks target field, and rows are
        ' applied in table order. Targets not listed below are ignored.
        For Each drMapping As DataRow In dtMappingFields.Rows

            ' This call is outside the Try, so an exception from it leaves AddNewPayment instead
            ' of skipping the field.
            Dim expressionVal As String = getExpressionValue(drMapping("source"), dr)
            Try

                Select Case drMapping("target")
                    Case "RefNumber"
                        If expressionVal <> "" Then
                            reqeustPayment.RefNumber.SetValue(expressionVal)
                        End If


                    Case "CustomerListID"
                        If (expressionVal <> "") Then
                            reqeustPayment.CustomerRef.ListID.SetValue(expressionVal)
                            bHasListID = True
                        Else
                            ' An empty ListID resets the flag, so a later CustomerFullName row
                            ' still sets the name.
                            bHasListID = False
                        End If

                    Case "CustomerFullName"
                        If (expressionVal <> "") Then
                            If (Not bHasListID) Then
                                reqeustPayment.CustomerRef.FullName.SetValue(expressionVal)
                            End If
                            ' The name is checked against colLockedAccounts even when a ListID
                            ' already set the customer. A locked account sets bTryAgain and
                            ' returns False before anything is sent.
                            strCustID = expressionVal
                            If (colLockedAccounts.Contains(strCustID)) Then
                                bTryAgain = True
                                Return False
                            End If

                        End If


                    Case "TxnDate"
                        If (expressionVal <> "") Then
                            ' CType parses the text with the current culture; unparsable text
                            ' raises InvalidCastException, which fails the payment below.
                            reqeustPayment.TxnDate.SetValue(CType(expressionVal, Date))
                        End If


                    Case "Memo"
                        If (expressionVal <> "") Then
                            reqeustPayment.Memo.SetValue(expressionVal)
                        End If

                    Case "TotalAmount"
                        If (expressionVal <> "") Then
                            ' InvariantCulture makes "1234.50" read as 1234.5 on any machine
                            ' locale; text that is not a number raises FormatException.
                            reqeustPayment.TotalAmount.SetValue(Convert.ToDouble(expressionVal, System.Globalization.CultureInfo.InvariantCulture))
                        End If


                    Case "IsAutoApply"
                        If (expressionVal <> "") Then
                            '  the auto apply is not working if the value is numbers so we taking care of the boolean convert around here
                            reqeustPayment.ORApplyPayment.IsAutoApply.SetValue(IIf(expressionVal = "0", False, True))
                        End If


                    Case "PaymentMethodRef"
                        If (expressionVal <> "") Then
                            ' The payment method is set only by ListID, never by name.
                            reqeustPayment.PaymentMethodRef.ListID.SetValue(expressionVal)
                        End If
                End Select


            Catch ex As Exception
                WriteErrorLog("Error updating " + drMapping("target") + vbNewLine + ex.ToString)
                ' Conversion errors abort the payment unsent; any other error is only logged, and
                ' the loop moves on to the next field.
                If TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException Then Return False
            End Try
        Next

        WriteDebugLog("payment request: " & vbNewLine & msgSetRequest.ToXMLString())
        ' DoRequests sends the whole set in one call, and the reply is stored in the shared
        ' msgSetResponse.
        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
        ' The row's InternalID column is passed on as the identifier for this transaction.
        Return HandleTransactionRespone("Payment", dr.Item(InternalID).ToString)
    End Function

    Private Function GetFilePath(ByVal strPath As String) As String
        Dim newPath As String
        ' A leading backslash is appended to the executable's folder, so "\processed" ends up
        ' under the application directory.
        If strPath.IndexOf("\") = 0 Then
            Return System.AppDomain.CurrentDomain.BaseDirectory + strPath
        ElseIf strPath.IndexOf(".") = 0 Then
            Dim CutLength As Integer = 0
            newPath = strPath
            Dim sTheBaseDir As String = System.AppDomain.CurrentDomain.BaseDirectory
            sTheBaseDir = sTheBaseDir.Substring(0, sTheBaseDir.Length - 1)
            Do While newPath.IndexOf(".") = 0
                sTheBaseDir = sTheBaseDir.Substring(0, sTheBaseDir.LastIndexOf("\"))
                CutLength = CutLength + 1
                newPath = newPath.Substring(CutLength, newPath.Length - CutLength)
            Loop
            Return sTheBaseDir + "\" + newPath
        Else
            ' Any other path, such as an absolute one, is returned unchanged.
            Return strPath
        End If

    End Function


    Private Sub HandleFileAfterProcess(ByVal sFile As String)
        ' Success is reported before the file is touched, so it is reported even if the backup
        ' below fails.
        SendSuccessToServer()

        ' When "donotdelete" is "1" the file stays where it is. Offline, each GetSettings call
        ' with a missing key also writes that key into the settings file.
        If (GetSettings("donotdelete", "") <> "1") Then
            If Not (System.IO.Directory.Exists(GetFilePath(GetSettings("processed", "\processed")))) Then
                System.IO.Directory.CreateDirectory(GetFilePath(GetSettings("processed", "\processed")))
            End If
            Try
                WriteInfoLog("writing backup file ....." + sFile)
                ' An existing backup with the same name is overwritten.
                System.IO.File.Copy(sFile, GetFilePath(GetSettings("processed", "\processed")) + "\" + System.IO.Path.GetFileName(sFile), True)
            Catch ex As Exception
                ' Without its backup the file is not deleted: it stays in the folder.
                WriteErrorLog("Error writing backup file: " + sFile + vbNewLine + ex.ToString)
                Return
            End Try

            WriteInfoLog("deleting file ....." + sFile)
            System.IO.File.Delete(sFile)
        End If

    End Sub


    Private Sub SendSuccessToServer()
        ' Nothing is sent unless the run came from the online source.
        If (RunFromOnline) Then
            Dim sMessage As String
            ' An empty grand total is taken to mean the transaction already existed.
            If (sGrandTotal <> "") Then
                sMessage = "created successfully"
            Else
                sMessage = "<b><u>already exists</u></b>"
            End If


            Dim OnlineResponse As New TransactionResponse
            OnlineResponse.Result = TransactionResponse.ResultType.OnlineResponse_Success
            OnlineResponse.DebugMessage = logText
            ' A transaction number gives the full totals summary, and a customer ListID gives an
            ' update notice. When both are empty, Message stays unset but the response is still
            ' posted.
            If (sTxnNumber <> "") Then
                OnlineResponse.TxnNumber = sTxnNumber
                OnlineResponse.Message = "<h1><br><br>" + "<font color=green>Transaction " + sMessage + " in QuickBooks! </font><br><br> Transaction Type: " + trnType + "<br><br>QuickBooks Ref. Number: " + sTxnNumber + "<br><br>Subtotal: " + sTotal + "$<br>Tax % : " + sTaxPercentage + "%<br>Tax Amount: " + sTaxAmount + "$<br><font color=green><u>Total including Tax: " + sGrandTotal + "$</u></font></h1>"
            ElseIf (sCustListID <> "") Then
                OnlineResponse.TxnNumber = sCustListID
                OnlineResponse.Message = "<h1><br><br>" + "<font color=green>Customer was updated in QuickBooks! </font><br><br <> br > QuickBooks Ref. Number: " + sCustListID + "</font></h1>"

            End If

            '*** Serializing transactionresponse object ***
            OnlineResponse.ZendanorID = System.IO.Path.GetFileNameWithoutExtension(CurrentOnlineFile)
            Dim serializer As XmlSerializer = New XmlSerializer(OnlineResponse.GetType)
            ' A plain StringWriter reports UTF-16, so the serializer would declare that encoding.
            ' This writer makes the XML declaration say UTF-8.
            Dim myDataString As ExtentedStringWriter = New ExtentedStringWriter(System.Text.Encoding.UTF8)
            serializer.Serialize(myDataString, OnlineResponse)
            Dim xmlOnlineResponse As String = myDataString.ToString
            ' The serialized XML is written to test.xml relative to the working directory,
            ' overwriting any earlier copy.
            System.IO.File.WriteAllText("test.xml", xmlOnlineResponse)
            ' Errors from the HTTP post are not caught here and propagate to the caller.
            SendXML(GetSettings("signalr_response_url", ""), xmlOnlineResponse, "POST")

        End If

    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The form starts minimized and is hidden once shown, leaving only the tray icon visible.
        Me.Visible = False
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The tray icon is hidden and disposed before End stops the process at once, so no icon is
        ' left in the tray.
        NotifyIcon1.Visible = False
        NotifyIcon1.Dispose()
        End
    End Sub

    Private Function GetSource(ByVal dt As DataTable, ByVal target As String) As String
        Dim sSourceName As String = ""
        Dim dv As New System.Data.DataView(dt, "", "target", DataViewRowState.CurrentRows)
        ' The mapping is sorted on target, so Find looks the target up. Returns "" when no match
        ' exists.
        Dim nIndex As Integer = dv.Find(target)
        If nIndex > -1 Then
            ' Line breaks are stripped and spaces trimmed. With duplicate targets, Find returns
            ' one of the matching rows.
            sSourceName = dv(nIndex)("source").Replace(Chr(13) + Chr(10), "").Trim
        End If

        Return sSourceName
    End Function


    Public Function Connect() As Boolean

        ' Every failure goes to the handler below, which always throws, so Connect either returns
        ' True or raises an exception.
        On Error GoTo err

        ' Create the session manager object. Note that each
        ' different version has a different name for the
        ' session manager object
        cAppName = IIf(GetSettings("importer_appname", "Zendanor_QB_Importer") = "", "Zendanor_QB_Importer", GetSettings("importer_appname", "Zendanor_QB_Importer"))

        ' Open a connection to QuickBooks
        qbSessionManager = New QBSessionManager
        Dim eConnType As QBFC13Lib.ENConnectionType
        ' Connects to a locally running QuickBooks Desktop.
        eConnType = ENConnectionType.ctLocalQBD


        qbSessionManager.OpenConnection2(cAppID, cAppName, eConnType)
        ' ALWAYS set this if true before returning from the function 
        ' or else you'll never close your session!!! It is set once the connection is open, so a
        ' failed BeginSession still has its connection closed.
        booConnected = True

        ' Start a session with QuickBooks
        qbSessionManager.BeginSession(GetSettings("companyfile", ""), ENOpenMode.omDontCare)

        ' Create a request set so we can send the request
        msgSetRequest = GetLatestMsgSetRequest(qbSessionManager)

        Connect = True
        Exit Function

err:
        ' Two known HRESULTs get readable messages. Any other error is reported with its number in
        ' decimal and hex.
        If Err.Number = -2147220458 Then
            sFailedReason = "You must have QuickBooks running to run this program."
            Throw New System.Exception(sFailedReason)
        ElseIf Err.Number = -2147220446 Then
            sFailedReason = "The company file is open in single user mode and there is already another application accessing it.  You need to have the other application end its session with the company file before this program can be run successfully."
            Throw New System.Exception(sFailedReason)
        Else
            sFailedReason = Err.Description
            Throw New System.Exception("HRESULT = " & Err.Number & " (" & Hex(Err.Number) & ") " & vbCrLf & vbCrLf & Err.Description)
        End If

    End Function


    Public Sub EndSessionCloseConnection()

        On Error GoTo err

        ' Close the connection to QuickBooks
        If (booConnected) Then
            If Not qbSessionManager Is Nothing Then
                qbSessionManager.EndSession()
                qbSessionManager.CloseConnection()
            End If
        End If
        Exit Sub

err:
        sFailedReason = Err.Description
        Throw New System.Exception("HRESULT = " & Err.Number & " (" & Hex(Err.Number) & ") " & vbCrLf & vbCrLf & Err.Description)

    End Sub

    Public Function GetLatestMsgSetRequest(ByVal SessionManager As QBSessionManager) As IMsgSetRequest
        ' The highest qbXML version offered by the session is mapped down to a supported request
        ' version. For example, "13.0" gives 11.0, "7.0" gives 6.0, and anything below 1.1 gives
        ' 1.0.
        Dim supportedVersion As String = Val(QBFCLatestVersion(SessionManager))
        If supportedVersion >= 11 Then
            Return SessionManager.CreateMsgSetRequest("US", 11, 0)
        ElseIf supportedVersion >= 6 Then
            Return SessionManager.CreateMsgSetRequest("US", 6, 0)
        ElseIf supportedVersion >= 5 Then
            Return SessionManager.CreateMsgSetRequest("US", 5, 0)
        ElseIf supportedVersion >= 4 Then
            Return SessionManager.CreateMsgSetRequest("US", 4, 0)
        ElseIf supportedVersion >= 3 Then
            Return SessionManager.CreateMsgSetRequest("US", 3, 0)
        ElseIf supportedVersion >= 2 Then
            Return SessionManager.CreateMsgSetRequest("US", 2, 0)
        ElseIf supportedVersion = 1.1 Then
            Return SessionManager.CreateMsgSetRequest("US", 1, 1)
        Else
            Return SessionManager.CreateMsgSetRequest("US", 1, 0)
        End If
    End Function

    Public Function QBFCLatestVersion(ByVal SessionManager As QBSessionManager) As String
        Dim strXMLVersions() As String = SessionManager.QBXMLVersionsForSession
        Dim i As Long
        Dim vers As Double
        Dim LastVers As Double = 0
        ' The entry with the largest numeric value is kept, as its original string. For example,
        ' {"1.0","13.0","2.1"} gives "13.0". If no entry is above 0, the result is Nothing.
        For i = LBound(strXMLVersions) To UBound(strXMLVersions)
            vers = Val(strXMLVersions(i))
            If vers > LastVers Then
                LastVers = vers
                QBFCLatestVersion = strXMLVersions(i)
            End If
        Next
    End Function

    Private Function GetSourceValue(ByVal sKeyTarget As String, ByVal sType As String, Optional ByVal sValueSource As String = "") As String
        Dim sValue As String = ""
        Dim nIndex As Integer
        Try
            ' Each type has its own mapping file beside the executable. A missing file is first
            ' created empty, with its schema.
            Dim sMappingFile As String = System.AppDomain.CurrentDomain.BaseDirectory + sType + ".xml"
            Dim ds As New DataSet
            Dim dt As New DataTable("mapping")
            If Not System.IO.File.Exists(sMappingFile) Then
                dt.Columns.Add("target")
                dt.Columns.Add("source")
                ds.Tables.Add(dt)
                ds.WriteXml(sMappingFile, XmlWriteMode.WriteSchema)
            End If
            ds.ReadXml(sMappingFile)
            dt = ds.Tables(0)
            Dim dv As New DataView(dt, "", "target", DataViewRowState.CurrentRows)
            nIndex = dv.Find(sKeyTarget)
            If nIndex > -1 Then
                If Not IsDBNull(dv(nIndex)("source")) Then
                    sValue = dv(nIndex)("source").Replace(vbCrLf, "").Trim
                Else
                    sValue = ""
                End If
                ' An empty or null source is replaced by the default, and that default is saved
                ' back into the file.
                If sValue = "" Then
                    sValue = sValueSource
                    dv(nIndex)("source") = sValue
                    ds.WriteXml(sMappingFile, XmlWriteMode.WriteSchema)
                End If
            Else
                ' An unknown target is added to the file with the default value, so the file fills
                ' itself in as targets are requested.
                Dim drNew As DataRow = dt.NewRow
                drNew("target") = sKeyTarget
                drNew("source") = sValueSource
                sValue = sValueSource
                dt.Rows.Add(drNew)
                dt.AcceptChanges()
                ds.WriteXml(sMappingFile, XmlWriteMode.WriteSchema)
            End If
        Catch ex As Exception
            ' Any failure, including a malformed file, is replaced by this generic message, and
            ' the original error is lost.
            Throw New System.Exception("SOURCR-TARGET FILE IS DEFECTED!!")
        End Try
        Return sValue
    End Function

    Private Function GetSettings(ByVal sKey As String, Optional ByVal sValue As String = "") As String
        Dim sResult As String = ""
        Dim nIndex As Integer
        Dim sSettingsFile As String = ""
        Try
            Dim ds As New DataSet
            Dim dt As New DataTable("settings")
            If Not RunFromOnline Then
                sSettingsFile = System.AppDomain.CurrentDomain.BaseDirectory + "MainSettings.xml"
                If Not System.IO.File.Exists(sSettingsFile) Then
                    dt.Columns.Add("key")
                    dt.Columns.Add("value")
                    ds.Tables.Add(dt)
                    ds.WriteXml(sSettingsFile, XmlWriteMode.WriteSchema)
                End If
                ds.ReadXml(sSettingsFile)
                dt = ds.Tables(0)
            Else
                ' When run online, settings come from the in-memory table, and nothing is read
                ' from or written to disk.
                dt = OnlineSettingsTbl
            End If
            Dim dv As New DataView(dt, "", "key", DataViewRowState.CurrentRows)
            nIndex = dv.Find(sKey)
            If nIndex > -1 Then
                If Not IsDBNull(dv(nIndex)("value")) Then
                    ' A key that is present returns its stored value, even when it is empty; the
                    ' default is used only for missing keys.
                    sResult = dv(nIndex)("value").Replace(vbCrLf, "").Trim
                Else
                    sResult = ""
                End If
            ElseIf Not RunFromOnline Then
                ' Offline, a missing key is added with the default and the file is saved. Online,
                ' the default is returned and the table is left unchanged.
                Dim drNew As DataRow = dt.NewRow
                drNew("key") = sKey
                drNew("value") = sValue
                sResult = sValue
                dt.Rows.Add(drNew)
                dt.AcceptChanges()
                ds.WriteXml(sSettingsFile, XmlWriteMode.WriteSchema)
            ElseIf RunFromOnline Then
                sResult = sValue
            End If
        Catch ex As Exception
            Throw New System.Exception("MISSING CONFIG FILE OR ITS DEFECTED!!")
        End Try
        Return sResult
    End Function

    Public Sub WriteInfoLog(ByVal strLog As String)
        RichTextBox1.AppendText(strLog & vbNewLine)
        log.Info(strLog)
    End Sub

    Public Sub WriteDebugLog(ByVal strLog As String)
        ' Newest entries come first. This text becomes the DebugMessage posted by
        ' SendSuccessToServer.
        logText = strLog & "<br>" & logText
        log.Debug(strLog)
    End Sub

    Public Sub WriteErrorLog(ByVal strLog As String)
        ' Errors are appended to sFailedReason. Connect and EndSessionCloseConnection overwrite
        ' that field instead of appending to it.
        sFailedReason = sFailedReason & "<br>" & strLog
        RichTextBox1.AppendText(strLog & vbNewLine)
        log.Error(strLog)
    End Sub

    Private Function SendXML(ByVal url As String, ByVal XMLContent As String, ByVal httpMethod As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.Method = httpMethod
        request.Accept = "application/xml"
        request.ContentType = "application/xml"
        Dim utf8 As New UTF8Encoding
        Dim bytes() As Byte = utf8.GetBytes(XMLContent)
        ' ContentLength is the UTF-8 byte count, not the character count, so non-ASCII text is
        ' sized correctly.
        request.ContentLength = bytes.Length
        ' A body is written only for POST. For other methods, ContentLength is still set but no
        ' bytes are sent.
        If httpMethod = "POST" Then
            Using requestStream As Stream = request.GetRequestStream()
                requestStream.Write(bytes, 0, bytes.Length)
            End Using
        End If
        ' GetResponse throws a WebException for error statuses. A successful reply is read in
        ' full, logged into logText and returned.
        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            Dim reader As New StreamReader(response.GetResponseStream())
            Dim responseText As String = reader.ReadToEnd()
            WriteDebugLog(responseText)
            reader.Close()
            Return responseText
        End Using
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "JalnoNor QB importer"
        Me.NotifyIcon1.Visible = True
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(7, 10)
        Me.RichTextBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(992, 283)
        Me.RichTextBox1.TabIndex = 3
        Me.RichTextBox1.Text = ""
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1005, 304)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QB Docs Generator"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub
End Class

#Region "TransactionResponse class"
''' <summary>
''' Posted back to the server as XML. XmlSerializer writes each public field as an element, and
''' Result by its enum name.
''' </summary>
Public Class TransactionResponse
    Public TargetObject As Object
    Public Result As ResultType
    Public Message As String
    Public TxnNumber As String
    Public ZendanorID As String
    Public DebugMessage As String
    Public ExternalLink As String

    Enum ResultType

        OnlineResponse_Success = 1
        OnlineResponse_Failure = 2
        OnlineResponse_Warning = 3
    End Enum
End Class
''' <summary>
''' Reports the encoding passed to its constructor instead of StringWriter's UTF-16, so serializers
''' declare that encoding. The text itself is still held as a .NET string.
''' </summary>
Public NotInheritable Class ExtentedStringWriter
    Inherits StringWriter
    Private ReadOnly stringWriterEncoding As Encoding

    Public Sub New(ByVal desiredEncoding As Encoding)
        Me.stringWriterEncoding = desiredEncoding
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return Me.stringWriterEncoding
        End Get
    End Property
End Class
#End Region
