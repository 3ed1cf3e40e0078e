' Exports data from a QuickBooks company file to delimited text files, one file for each kind of
' data, with file names, delimiter, encoding and query filters taken from settings. ExportFile
' picks the target path and a Get* method. That method calls QBXMLQuery, which opens a session
' through OpenConnectionBeginSession, sends one qbXML request and closes the session again. The
' Get* method then flattens the XML reply into a DataTable whose columns are created as new
' element names appear, and DataTable2CSV_Change writes that table to disk. Progress is kept in
' processStatus and pushed to an optional BackgroundWorker whenever WriteInfoLog is called.
Imports log4net
Imports System.Xml
Imports System.IO
Imports QBXMLRP2Lib


Public Class ProcessHandler
    ''' <summary>
    ''' Shared by every instance; each constructor assigns it again with the same logger for this
    ''' class.
    ''' </summary>
    Private Shared log As log4net.ILog
    ''' <summary>
    ''' True only between a successful BeginSession and EndSessionCloseConnection; QBXMLQuery checks
    ''' it to decide whether to connect first.
    ''' </summary>
    Private booSessionBegun As Boolean

    Private dsSettings As DataSet
    Private dtSettings As DataTable
    Private dvSettings As DataView


    Public strQueryRequest As String
    Public strQueryResponse As String


    ''' <summary>
    ''' Created anew on every OpenConnectionBeginSession call, so no connection lives beyond one
    ''' QBXMLQuery.
    ''' </summary>
    Private qbXMLCOM As RequestProcessor2

    ''' <summary>
    ''' The highest qbXML version the host reports, as text; it is put into the version processing
    ''' instruction of every request QBXMLQuery builds.
    ''' </summary>
    Private supportedVersion As String

    ''' <summary>
    ''' When True, OpenConnectionBeginSession sets the authorization preferences through SetAuthPref
    ''' before it opens the connection.
    ''' </summary>
    Public IsSetPref As Boolean = False
    Public filePath As String

    Private itemFilePath As String
    Private agingFilePath As String
    Private debtsFilePath As String
    Private invoicesFilePath As String
    Private lotsFilePath As String
    Private creditMemosFilePath As String
    Private custFilePath As String
    Private pricePerItemFilePath As String
    Private priceFixedFilePath As String
    Private inventorySitesFilePath As String
    Private inventoryItemsFilePath As String
    Private runExePath As String
    Dim strTicket As String
    Public cAppID = ""
    Public cAppName = ""
    Public logText As String
    Public logLine As String

    ''' <summary>
    ''' These values also serve as the percentage passed to BackgroundWorker.ReportProgress, so
    ''' Connecting shows 10% and WritingFile 90%; ErrorStop is set by ExportFile but is not reported
    ''' through WriteErrorLog.
    ''' </summary>
    Public Enum statusCodes
        Begin = 0
        Connecting = 10
        Requesting = 40
        ProcessingResponse = 70
        WritingFile = 90
        Finish = 100
        ErrorStop = -1
    End Enum

    ''' <summary>
    ''' Updated step by step by ExportFile, QBXMLQuery and the Get* methods; WriteInfoLog reports
    ''' the value held at the time it is called.
    ''' </summary>
    Public processStatus As statusCodes = statusCodes.Begin

    ''' <summary>
    ''' Optional. When it is set, every WriteInfoLog call turns on progress reporting and raises
    ''' ReportProgress with the current processStatus.
    ''' </summary>
    Public WithEvents backProcess As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' An empty value is replaced with the "companyfile" setting the first time a session is
    ''' opened.
    ''' </summary>
    Public CompanyFile As String

    ''' <summary>
    ''' When this is set, GetSettings reads every setting from this table, and a missing key never
    ''' adds a row or writes a file.
    ''' </summary>
    Public OnlineSettingsTbl As DataTable

    ''' <summary>
    ''' Grows by one line for each info or error message and is never cleared by this class.
    ''' </summary>
    Public DebugMessage As String


    ''' <summary>
    ''' The table is stored before initParams runs because initParams reads settings through
    ''' GetSettings, and GetSettings picks its source by checking OnlineSettingsTbl.
    ''' </summary>
    Public Sub New(OnlineSettings As DataTable)

        OnlineSettingsTbl = OnlineSettings

        ' log4net
        log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


        initParams()

    End Sub

    ''' <summary>
    ''' Without an online table, GetSettings reads QBExporterSettings.xml beside the executable and
    ''' creates it if it is missing, so constructing the object can already write that file.
    ''' </summary>
    Public Sub New()

        ' log4net
        log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


        initParams()

    End Sub

    ''' <summary>
    ''' Resolves the export directory, creates it if needed, and works out one output path for each
    ''' export type; each file name falls back to a default when its setting is empty.
    ''' </summary>
    Private Sub initParams()
        ' IIf evaluates both branches, so GetSettings runs twice. For a new local settings file
        ' the first call also registers "directory" with an empty value. An empty value turns into
        ' "\exported_files", which GetFilePath then places under the application base directory.
        Dim strDirPath As String = GetFilePath(IIf(GetSettings("directory") = "", "\exported_files", GetSettings("directory")))
        If Not System.IO.Directory.Exists(strDirPath) Then System.IO.Directory.CreateDirectory(strDirPath)

        ' Example: if items_file is missing, GetSettings adds it to the local file with an empty
        ' value and returns "". The default then applies, so with directory
        ' "C:\app\exported_files" the path becomes "C:\app\exported_files\qbitems.csv".
        itemFilePath = strDirPath + "\" + IIf(GetSettings("items_file") = "", "qbitems.csv", GetSettings("items_file"))
        custFilePath = strDirPath + "\" + IIf(GetSettings("cust_file") = "", "qbcusts.csv", GetSettings("cust_file"))
        agingFilePath = strDirPath + "\" + IIf(GetSettings("aging_file") = "", "qbaging.csv", GetSettings("aging_file"))
        debtsFilePath = strDirPath + "\" + IIf(GetSettings("debts_file") = "", "qbdebts.csv", GetSettings("debts_file"))
        invoicesFilePath = strDirPath + "\" + IIf(GetSettings("invoices_file") = "", "qbinvoices.csv", GetSettings("invoices_file"))
        pricePerItemFilePath = strDirPath + "\" + IIf(GetSettings("price_item_file") = "", "qbitemprices.csv", GetSettings("price_item_file"))
        priceFixedFilePath = strDirPath + "\" + IIf(GetSettings("price_fixed_file") = "", "qbfixprices.csv", GetSettings("price_fixed_file"))
        lotsFilePath = strDirPath + "\" + IIf(GetSettings("lots_file") = "", "lots.csv", GetSettings("lots_file"))
        creditMemosFilePath = strDirPath + "\" + IIf(GetSettings("credit_memos_file") = "", "credit_memos.csv", GetSettings("credit_memos_file"))
        inventorySitesFilePath = strDirPath + "\" + IIf(GetSettings("inventory_sites_file") = "", "inventory_sites.csv", GetSettings("inventory_sites_file"))
        inventoryItemsFilePath = strDirPath + "\" + IIf(GetSettings("inventory_items_file") = "", "inventory_items.csv", GetSettings("inventory_items_file"))
        ' Only this key registers a non-empty default when it is missing. Whatever value results
        ' is still appended to the export directory, like the other paths.
        runExePath = strDirPath + "\" + IIf(GetSettings("run_exe_path", ".\exporter\Exporter.exe") = "", ".\exporter\Exporter.exe", GetSettings("run_exe_path"))
    End Sub
    Public Sub ExportPerItemPriceLevels()
        ExportFile("per_item_prices")
    End Sub

    Public Sub ExportFixedPriveLevels()
        ExportFile("fixed_prices")
    End Sub

    Public Sub ExportItems()
        ExportFile("items")
    End Sub

    ''' <summary>
    ''' Exports one data set named by sType. It sets filePath, fetches the table, and writes the
    ''' file only when the table has rows. Errors are logged and set processStatus to ErrorStop; the
    ''' function then ends without Return and so yields False.
    ''' </summary>
    Public Function ExportFile(ByVal sType As String) As Boolean
        Try
            ' Cleared first so that, if a lookup fails, neither the error log line nor callers see
            ' the path of an earlier export.
            filePath = ""
            processStatus = statusCodes.Begin
            WriteInfoLog("=====================================")
            Dim tblExport As DataTable
            ' An sType not listed here leaves tblExport unset and filePath empty.
            Select Case sType
                Case "items"
                    filePath = itemFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetItems()
                Case "fixed_prices"
                    filePath = priceFixedFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetFixedPriceLevels()
                Case "per_item_prices"
                    filePath = pricePerItemFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetPerItemPriceLevels()
                Case "customers"
                    filePath = custFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetCustomers()
                Case "aging"
                    filePath = agingFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetAgingSummary()
                Case "debts"
                    filePath = debtsFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetBalanceDetails()
                Case "invoices"
                    filePath = invoicesFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetInvoices()
                Case "lots"
                    filePath = lotsFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetLots()
                Case "credit_memos"
                    filePath = creditMemosFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetCreditMemos()
                Case "inventory_sites"
                    filePath = inventorySitesFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetInventorySites()
                Case "inventory_items"
                    filePath = inventoryItemsFilePath
                    WriteInfoLog("start processing File: " + filePath)
                    tblExport = GetInventorySitesItems()

            End Select

            ' An empty result writes nothing, so an existing file from an earlier run stays as it
            ' was.
            If tblExport.Rows.Count > 0 Then
                WriteInfoLog("writing delimited file....")


                processStatus = statusCodes.WritingFile

                DataTable2CSV_Change(tblExport, filePath)
                processStatus = statusCodes.Finish
                WriteInfoLog("finished processing file: " + filePath)
            Else
                processStatus = statusCodes.Finish
                WriteInfoLog("No data was found!")
                WriteInfoLog("The file was not written. File name:" + filePath)
            End If

            ' True also covers the case where no data was found and no file was written.
            Return True
        Catch ex As Exception
            ' The message holds the full exception chain, including the HRESULT or request name
            ' added by QBXMLQuery and OpenConnectionBeginSession.
            WriteErrorLog("finished processing file: " + filePath + " with error : " + vbCrLf + ex.ToString)
            processStatus = statusCodes.ErrorStop
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads the lot-numbers-in-stock-by-site summary report. Each report data row becomes one
    ''' table row, with its row label stored in the column "ItemName".
    ''' </summary>
    Public Function GetLots() As DataTable
        'General Summary Report Query
        Dim respXML As String = QBXMLQuery("GeneralSummaryReportQueryRq", "lots")
        Return ReadSummaryReport(respXML, "ItemName")
    End Function


    Public Sub ExportCustomers()
        ExportFile("customers")
    End Sub

    ''' <summary>
    ''' Runs a single ItemQueryRq for every item type and makes one row per item. The type element
    ''' name goes into ItemType, and the columns depend on the elements that are present. It then
    ''' fills in GroupName from group definitions and ParentAssemblyName from assembly definitions,
    ''' both matched on ListID.
    ''' </summary>
    Public Function GetItems() As DataTable
        'ItemType
        'GroupName
        'ParentAssemblyName
        'Item Query Request
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        ' These three columns are created before any item data, so they come first in the CSV
        ' header.
        tblResults.Columns.Add("ItemType")
        tblResults.Columns.Add("GroupName")
        tblResults.Columns.Add("ParentAssemblyName")

        ' Calling this connects, sends the request and closes the session before any parsing
        ' starts.
        Dim respXML As String = QBXMLQuery("ItemQueryRq")

        WriteInfoLog("processing response....")
        processStatus = statusCodes.ProcessingResponse
        xdocResult.LoadXml(respXML)
        rgNodes = xdocResult.GetElementsByTagName("ItemQueryRs")
        ' Rows are read only when the response status is 0. With any other status the table keeps
        ' only its three fixed columns, which is still enough for the group and assembly passes
        ' below.
        If rgNodes.Item(0).Attributes.GetNamedItem("statusCode").InnerText = 0 Then
            ' Each child of ItemQueryRs is one item record, such as an ItemInventoryRet element,
            ' and its element name is recorded as the item type.
            For Each xnRec As XmlNode In rgNodes.Item(0)
                Dim tmpRow As DataRow = tblResults.Rows.Add
                tmpRow("ItemType") = xnRec.Name
                For Each xnCol As XmlNode In xnRec.ChildNodes
                    ' An element with exactly one child node, usually its text, becomes a column
                    ' named after the element. Elements with more children are flattened one level
                    ' below.
                    If xnCol.ChildNodes.Count = 1 Then
                        AddColumnOrValue(tmpRow, tblColumns, xnCol.Name, xnCol.InnerText)
                    ElseIf xnCol.ChildNodes.Count > 1 Then
                        ' A nested element becomes columns such as ParentRef_FullName, but only
                        ' from grandchildren that hold a single node. Anything nested deeper is
                        ' dropped.
                        If xnCol.Name <> "DataExtRet" Then
                            For Each xnColChild As XmlNode In xnCol.ChildNodes
                                If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnCol.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                            Next
                        Else
                            ' A custom field is stored in a column named after its DataExtName
                            ' instead of under a DataExtRet prefix, so each custom field gets its
                            ' own column.
                            Dim extName As String = xnCol.SelectSingleNode("DataExtName").InnerText
                            Dim extValue As String = xnCol.SelectSingleNode("DataExtValue").InnerText
                            AddColumnOrValue(tmpRow, tblColumns, extName, extValue)
                        End If
                    End If
                Next
            Next
        End If

        ' Get the item group definitions
        rgNodes = xdocResult.GetElementsByTagName("ItemGroupRet")
        ' Every item group lists its member items. Each member's row receives the group name, and
        ' when an item belongs to several groups the group processed last wins.
        For Each xnGroup As XmlNode In rgNodes
            Dim groupName As String = xnGroup.SelectSingleNode("Name").InnerText
            Dim xnList As XmlNodeList = xnGroup.SelectNodes("ItemGroupLine")
            For Each xnLine As XmlNode In xnList
                Dim xnRefList As XmlNode = xnLine.SelectSingleNode("ItemRef/ListID")
                If Not xnRefList Is Nothing Then
                    Dim itemID As String = xnRefList.InnerText

                    ' The view is sorted by ListID so that Find can look up the member's row by
                    ' ID. A member with no matching row returns -1 and is skipped.
                    Dim tblView As DataView = New DataView(tblResults, "", "ListID", DataViewRowState.CurrentRows)
                    Dim rowIndex As Integer = tblView.Find(itemID)
                    If rowIndex > -1 Then
                        tblView(rowIndex)("GroupName") = groupName
                    End If
                End If
            Next
        Next

        ' Get the InventoryAssembly items
        rgNodes = xdocResult.GetElementsByTagName("ItemInventoryAssemblyRet")
        ' This pass works like the group pass but follows inventory assembly component lines and
        ' records the assembly's Name on each component row.
        For Each xnAssembly As XmlNode In rgNodes
            Dim parentName As String = xnAssembly.SelectSingleNode("Name").InnerText
            Dim xnList As XmlNodeList = xnAssembly.SelectNodes("ItemInventoryAssemblyLine")
            For Each xnLine As XmlNode In xnList
                Dim xnRefList As XmlNode = xnLine.SelectSingleNode("ItemInventoryRef/ListID")
                If Not xnRefList Is Nothing Then
                    Dim itemID As String = xnRefList.InnerText

                    Dim tblView As DataView = New DataView(tblResults, "", "ListID", DataViewRowState.CurrentRows)
                    Dim rowIndex As Integer = tblView.Find(itemID)
                    If rowIndex > -1 Then
                        tblView(rowIndex)("ParentAssemblyName") = parentName
                    End If
                End If
            Next
        Next

        ' Rows whose items are in no group or assembly keep DBNull in those columns, and the CSV
        ' writer prints those as empty fields.
        Return tblResults

    End Function

    ''' <summary>
    ''' Adds colName to the row's table the first time it is seen, using tmpCol as a record of the
    ''' names already added, and then stores the value. Carriage returns are removed and line feeds
    ''' become spaces, so a two-line address "A\r\nB" is stored as "A B".
    ''' </summary>
    Public Sub AddColumnOrValue(ByVal tmpRow As DataRow, ByVal tmpCol As Collection, ByVal colName As String, ByVal colValue As String)
        ' Callers share one Collection per table across all rows, so a column is created once and
        ' rows without that element are left DBNull.
        If Not tmpCol.Contains(colName) Then
            tmpRow.Table.Columns.Add(colName, GetType(String))
            tmpCol.Add(colName, colName)
        End If
        colValue = colValue.Replace(vbCr, "").Replace(vbLf, " ")
        tmpRow(colName) = colValue
    End Sub

    ''' <summary>
    ''' Writes a header line of column names and then one line per row. Fields are separated by the
    ''' character whose code is in the "delim" setting, and the file is overwritten. It returns the
    ''' file name it was given.
    ''' </summary>
    Public Function DataTable2CSV_Change(ByVal table As DataTable, ByVal filename As String) As String

        ' The setting holds a character code, not the character itself: the default "44" gives
        ' Chr(44), a comma, and "9" would give a tab.
        Dim deli As String = IIf(GetSettings("delim") = "", "44", GetSettings("delim"))
        Dim writer As StreamWriter
        ' An empty "encoding-out" uses the system default ANSI code page. Otherwise the value is
        ' passed to Encoding.GetEncoding, for example "utf-8".
        If GetSettings("encoding-out") = "" Then
            writer = New StreamWriter(filename, False, System.Text.Encoding.Default)
        Else
            writer = New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(GetSettings("encoding-out")))
        End If


        Try
            Dim sDelim As String = ""
            Dim sbHeaders As New System.Text.StringBuilder
            ' The delimiter is set only after the first column is written, so the header neither
            ' starts nor ends with a delimiter.
            For Each column As DataColumn In table.Columns
                sbHeaders.Append(sDelim).Append(column.ColumnName)
                sDelim = Chr(deli)
            Next column
            writer.WriteLine(sbHeaders.ToString())

            ' The column set is the same for every row, because columns created by later rows were
            ' added to the whole table, so each line has as many fields as the header.
            For Each row As DataRow In table.Rows
                Try

                    sDelim = ""
                    Dim sbRows As New System.Text.StringBuilder
                    For Each col As DataColumn In table.Columns
                        Dim sFieldValue As String = ""
                        ' DBNull, which is left in columns a row never filled, is written as an
                        ' empty field.
                        If (Not IsDBNull(row(col.ColumnName))) Then
                            sFieldValue = CType(row(col.ColumnName), String)
                        Else
                            sFieldValue = ""
                        End If

                        ' Line breaks are removed here even though AddColumnOrValue already
                        ' replaced them, so the code keeps one record per line also for tables
                        ' filled elsewhere.
                        If sFieldValue.IndexOf(System.Environment.NewLine) > -1 Then
                            sFieldValue = sFieldValue.Replace(System.Environment.NewLine, "")
                        End If
                        If sFieldValue.IndexOf(Chr(10)) > -1 Or sFieldValue.IndexOf(Chr(13)) > -1 Then
                            sFieldValue = sFieldValue.Replace(vbLf, "").Replace(vbCr, "")
                        End If

                        ' A quote forces quoting and is doubled, so He said "hi" becomes "He said
                        ' ""hi""". Otherwise a field is quoted only when it contains the delimiter
                        ' character, so a,b becomes "a,b" with the default comma.
                        If sFieldValue.IndexOf(""""c) > -1 Then
                            sFieldValue = sFieldValue.Replace("""", """""")
                            sFieldValue = """" + sFieldValue + """"

                        ElseIf sFieldValue.IndexOf(Chr(deli)) > -1 Then
                            sFieldValue = """" + sFieldValue + """"
                        End If
                        sbRows.Append(sDelim).Append(sFieldValue)
                        sDelim = Chr(deli)
                    Next col
                    writer.WriteLine(sbRows.ToString())

                Catch ex As Exception
                    ' The failed row's values, one per line, are placed in the new exception so
                    ' the log shows which record could not be written; lines written before it
                    ' stay in the file.
                    Dim vals As String = ""
                    For Each val As Object In row.ItemArray
                        vals += vbCrLf + val.ToString
                    Next val
                    Throw New Exception("exception while writing row" + vbCrLf + vals)
                End Try

            Next row
        Finally
            ' This runs on success and on error, so the file handle is released even when a row
            ' fails.
            If Not writer Is Nothing Then writer.Close()
        End Try

        Return filename
    End Function

    ''' <summary>
    ''' Ends the session and closes the connection only when a session was begun. The flag is then
    ''' cleared, so calling this twice does nothing the second time.
    ''' </summary>
    Public Sub EndSessionCloseConnection()
        If booSessionBegun = True Then
            qbXMLCOM.EndSession(strTicket)
            qbXMLCOM.CloseConnection()
            booSessionBegun = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the trimmed value for sKey with any CRLF removed, or sValue when the key is absent.
    ''' An absent key is added with sValue and saved to the local XML file, but only when no online
    ''' table is set. The file is read again on every call, and any failure is rethrown under one
    ''' generic message.
    ''' </summary>
    Public Function GetSettings(ByVal sKey As String, Optional ByVal sValue As String = "") As String
        Dim retVal As String = ""
        Dim rowIndex As Integer

        Dim settingsFile As String = ""

        Try
            Dim settings As New DataSet
            Dim tblSettings As New DataTable("settings")

            ' Without an online table, the settings come from QBExporterSettings.xml in the
            ' application base directory.
            If OnlineSettingsTbl Is Nothing Then
                settingsFile = AppDomain.CurrentDomain.BaseDirectory() + "QBExporterSettings.xml"

                ' A missing file is created with an empty two-column table and its schema, so the
                ' ReadXml below always has a table to load.
                If Not File.Exists(settingsFile) Then
                    tblSettings.Columns.Add("key")
                    tblSettings.Columns.Add("value")
                    settings.Tables.Add(tblSettings)
                    settings.WriteXml(settingsFile, XmlWriteMode.WriteSchema)
                End If

                ' The file is read into a DataSet that was still empty at this point, so Tables(0)
                ' is the settings table from the file.
                settings.ReadXml(settingsFile)
                tblSettings = settings.Tables(0)
            Else
                tblSettings = OnlineSettingsTbl
            End If

            ' The view is sorted on "key" so that Find can locate a key. A table without a "key"
            ' column fails here and ends up in the generic exception below.
            Dim tblView As DataView = New DataView(tblSettings, "", "key", DataViewRowState.CurrentRows)
            rowIndex = tblView.Find(sKey)
            If rowIndex > -1 Then
                ' A DBNull value counts as empty, so callers cannot tell it apart from a key set
                ' to "".
                If Not IsDBNull(tblView(rowIndex).Item("value")) Then
                    retVal = tblView(rowIndex).Item("value").Replace(vbCrLf, "").Trim
                Else
                    retVal = ""
                End If
            Else
                ' Registering missing keys in the local file shows every key the program has asked
                ' for, each with its default, so the file can be edited afterwards.
                If OnlineSettingsTbl Is Nothing Then
                    Dim newRow As DataRow = tblSettings.NewRow
                    newRow("key") = sKey
                    newRow("value") = sValue
                    retVal = sValue
                    tblSettings.Rows.Add(newRow)
                    tblSettings.AcceptChanges()
                    settings.WriteXml(settingsFile, XmlWriteMode.WriteSchema)
                ElseIf Not OnlineSettingsTbl Is Nothing Then
                    ' else:  in case value is not available online don't update online file
                    retVal = sValue
                End If
            End If
        Catch ex As Exception
            ' Every failure, including an unreadable file or an invalid encoding name in the
            ' stored XML, is reported with this same message; the cause is in InnerException.
            Throw New Exception("MISSING CONFIG FILE OR ITS DEFECTED!!", ex)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Appends the message to DebugMessage and logText and sets logLine for callers that show
    ''' progress. It reports processStatus to the BackgroundWorker, if there is one, and logs at
    ''' Info level.
    ''' </summary>
    Public Sub WriteInfoLog(ByVal strLog As String)

        DebugMessage += vbCrLf + strLog
        logLine = strLog
        logText = logText + strLog + vbCrLf + vbCrLf

        ' WorkerReportsProgress is switched on before ReportProgress, because BackgroundWorker
        ' throws InvalidOperationException when progress reporting is off.
        If Not backProcess Is Nothing Then
            backProcess.WorkerReportsProgress = True
            backProcess.ReportProgress(processStatus)
        End If

        log.Info(strLog)
    End Sub
    ''' <summary>
    ''' Writes only to the log, which keeps the full request and response XML out of logText and
    ''' DebugMessage.
    ''' </summary>
    Public Sub WriteDebugLog(ByVal strLog As String)
        log.Debug(strLog)

    End Sub

    ''' <summary>
    ''' Keeps the same in-memory log as WriteInfoLog but raises no progress event.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal strLog As String)
        DebugMessage += vbCrLf + strLog
        logLine = strLog
        logText = logText + strLog + vbCrLf + vbCrLf

        log.Error(strLog)
    End Sub

    ''' <summary>
    ''' Requires qbXMLCOM to exist already. OpenConnectionBeginSession calls this after creating the
    ''' processor and before OpenConnection: the application asks for write access, requires
    ''' unattended mode, and says it does not need personal data.
    ''' </summary>
    Public Sub SetAuthPref()

        qbXMLCOM.AuthPreferences.PutIsReadOnly(False)
        qbXMLCOM.AuthPreferences.PutUnattendedModePref(QBXMLRPUnattendedModePrefType.umpRequired)
        qbXMLCOM.AuthPreferences.PutPersonalDataPref(QBXMLRPPersonalDataPrefType.pdpNotNeeded)
    End Sub

    ''' <summary>
    ''' Creates a new request processor, opens a connection under the application name, begins a
    ''' session on the company file in any open mode, and stores the host's highest qbXML version.
    ''' The session flag is set right after BeginSession so that error handling and the version
    ''' query know a session exists.
    ''' </summary>
    Public Sub OpenConnectionBeginSession()


        ' The application name is resolved only while cAppName is empty; once set, it stays for
        ' later connections made by this instance.
        If cAppName = "" Then cAppName = IIf(GetSettings("exporter_appname") = "", "Zendanor_QB_Exporter", GetSettings("exporter_appname"))

        booSessionBegun = False

        Try
            ' A new processor is created for every session, because QBXMLQuery closes the
            ' connection after each request.
            qbXMLCOM = New QBXMLRP2Lib.RequestProcessor2
            ' Authorization preferences have to be set on the processor before OpenConnection, so
            ' this check comes first.
            If IsSetPref = True Then
                SetAuthPref()
            End If
            qbXMLCOM.OpenConnection("", cAppName)

            If CompanyFile = "" Then CompanyFile = GetSettings("companyfile")
            ' qbFileOpenDoNotCare lets the session start whether the company file is open in
            ' single-user or multi-user mode.
            strTicket = qbXMLCOM.BeginSession(CompanyFile, QBFileMode.qbFileOpenDoNotCare)

            booSessionBegun = True

            ' booSessionBegun is already True at this point, so qbXMLLatestVersion does not open a
            ' second session.
            supportedVersion = qbXMLLatestVersion(qbXMLCOM, strTicket)

            ' Example: a host whose highest supported version is "1.1" gives 1.1 < 2.0, so the
            ' connection is refused. The exception is thrown inside this Try, so the general Catch
            ' below wraps it again.
            If CDbl(supportedVersion) < 2.0 Then
                Throw New System.Exception("The Data Extension Sample can only run against " + "QuickBooks which support at least version 2.0 of the SDK.  This " + "QuickBooks installation does not.")
            End If

        Catch bdexp As System.Runtime.InteropServices.COMException
            ' The code maps these two HRESULTs to the two specific messages below. Only the
            ' connection is closed in these branches, because no ticket was obtained.
            If bdexp.ErrorCode = &H80040416 Then
                qbXMLCOM.CloseConnection()
                Throw New System.Exception("You must have QuickBooks running with the company" + vbCrLf + "file open to use this program.", bdexp)
            ElseIf bdexp.ErrorCode = &H80040422 Then
                qbXMLCOM.CloseConnection()
                Throw New System.Exception("This QuickBooks company file is open in single user mode and" + vbCrLf + "another application is already accessing it.  Please exit the" + vbCrLf + "other application and run this application again.", bdexp)
            Else
                ' For any other COM error, the session is ended first when BeginSession had
                ' already succeeded, and then the connection is closed.
                If booSessionBegun Then qbXMLCOM.EndSession(strTicket)
                qbXMLCOM.CloseConnection()
                Throw New System.Exception("HRESULT = " + CStr(bdexp.ErrorCode) + " (" + Hex(bdexp.ErrorCode) + ") " + vbCrLf + vbCrLf + bdexp.Message, bdexp)
            End If
        Catch exp As System.Exception
            ' Exceptions thrown from the COM Catch above do not reach this sibling Catch, so only
            ' errors that were not COM errors get this prefix.
            Throw New System.Exception("error while connecting to QB(Not a COM error) :" + exp.Message, exp)
        End Try

    End Sub

    ''' <summary>
    ''' Sends a HostQueryRq at qbXML 2.0 and returns the SupportedQBXMLVersion text with the highest
    ''' numeric value. For "1.0", "2.0" and "13.0" it returns "13.0" exactly as the host wrote it.
    ''' </summary>
    Public Function qbXMLLatestVersion(ByVal rp As RequestProcessor2, ByVal ticket As String) As String

        ' The request is pinned to version 2.0 because it has to run before the host's version is
        ' known.
        Dim hostRequest As String = "<?xml version=""1.0"" ?>" + "<?qbxml version=""2.0""?>" + "<QBXML>" + "<QBXMLMsgsRq onError = ""continueOnError"">" + "<HostQueryRq requestID=""2"" />" + "</QBXMLMsgsRq>" + "</QBXML>"
        Dim hostResponse As String
        Dim response As XmlDocument
        Dim hostQueryRs As XmlNodeList
        Dim qbXMLVersion As String
        Dim itemCounter As Long
        Dim thisVersion As String
        Dim testVersion As Double
        Dim maxVersion As Double = 0

        ' Opens a session if none exists. OpenConnectionBeginSession itself calls this method only
        ' after setting the flag, so the two do not call each other in a loop.
        If Not booSessionBegun Then OpenConnectionBeginSession()

        hostResponse = rp.ProcessRequest(ticket, hostRequest)
        response = New XmlDocument
        WriteDebugLog(hostResponse)
        response.LoadXml(hostResponse)

        hostQueryRs = response.GetElementsByTagName("SupportedQBXMLVersion")

        ' The versions are compared as numbers, so "13.0" beats "2.0" even though it sorts lower
        ' as text. If the host lists no versions, qbXMLVersion stays unset.
        For itemCounter = 0 To hostQueryRs.Count - 1
            Dim hostQueryRsItem As XmlNode = hostQueryRs.Item(CInt(itemCounter))

            thisVersion = hostQueryRsItem.FirstChild.InnerText
            testVersion = CDbl(thisVersion)
            If testVersion > maxVersion Then
                maxVersion = testVersion
                qbXMLVersion = hostQueryRsItem.FirstChild.InnerText
            End If
        Next

        Return qbXMLVersion

    End Function

    ''' <summary>
    ''' Reads the accounts receivable aging summary as of today, one row per customer data row, with
    ''' the customer in "CustomerName" and one column per aging bucket title.
    ''' </summary>
    Public Function GetAgingSummary() As DataTable
        'Aging Report Query
        Dim respXML As String = QBXMLQuery("AgingReportQueryRq", "ARAgingSummary")
        Return ReadSummaryReport(respXML, "CustomerName")
    End Function

    ' A summary report's rows (aging, lots): one row per DataRow, its RowData value in the rowLabel column.
    Private Function ReadSummaryReport(ByVal respXML As String, ByVal rowLabel As String) As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        xdocResult.LoadXml(respXML)

        ' ColDesc elements map colID to a column title, taken from the value attribute of the
        ' first child. Column 1 is left out because it carries the row label, which comes from
        ' RowData instead.
        rgNodes = xdocResult.GetElementsByTagName("ColDesc")
        For Each xnCol As XmlNode In rgNodes
            If xnCol.Attributes.GetNamedItem("colID").InnerText <> "1" Then
                tblColumns.Add(xnCol.ChildNodes.Item(0).Attributes.GetNamedItem("value").InnerText, xnCol.Attributes.GetNamedItem("colID").InnerText)
            End If
        Next

        ' Only DataRow elements are read, so text, subtotal and total rows of the report are not
        ' exported. The row label (the customer name) comes from the RowData attribute, not from column 1.
        rgNodes = xdocResult.GetElementsByTagName("DataRow")
        ' One table row is added for each DataRow before its cells are read, so every data row in
        ' the report produces a row.
        For Each xnRow As XmlNode In rgNodes
            Dim tmpRow As DataRow = tblResults.Rows.Add
            For Each xnCol As XmlNode In xnRow.ChildNodes
                If xnCol.Name = "RowData" Then
                    ' The same Collection serves two purposes: colID keys that map to titles, and
                    ' title keys that record which table columns already exist.
                    AddColumnOrValue(tmpRow, tblColumns, rowLabel, xnCol.Attributes.GetNamedItem("value").InnerText)
                End If
                If xnCol.Name = "ColData" Then
                    If xnCol.Attributes.GetNamedItem("colID").InnerText <> "1" Then
                        ' The cell's colID is looked up in the Collection to get the title, which
                        ' becomes the column name. For example, colID "2" with title "Current"
                        ' writes into the "Current" column.
                        AddColumnOrValue(tmpRow, tblColumns, tblColumns(xnCol.Attributes.GetNamedItem("colID").InnerText), xnCol.Attributes.GetNamedItem("value").InnerText)
                    End If
                End If
            Next
        Next

        Return tblResults

    End Function

    ''' <summary>
    ''' Makes one row per invoice line. The fields of the enclosing invoice are repeated on every
    ''' line row, followed by the line's own fields, so an invoice with no lines produces no row.
    ''' </summary>
    Public Function GetInvoices() As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes, xnList As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("InvoiceQueryRq")
        xdocResult.LoadXml(respXML)

        ' The query asks for line items, and the period and paid status filters come from settings
        ' in QBXMLQuery.
        rgNodes = xdocResult.GetElementsByTagName("InvoiceLineRet")
        For Each xnRow As XmlNode In rgNodes
            Dim tmpRow As DataRow = tblResults.Rows.Add
            ' The parent is the InvoiceRet that holds this line. Its header fields are copied
            ' again for each of its lines.
            Dim tmpNode As XmlNode = xnRow.ParentNode
            ' Scan main invoice data
            For Each xnCol As XmlNode In tmpNode.ChildNodes
                If xnCol.Name = "InvoiceLineRet" Then
                    Continue For
                End If

                If xnCol.ChildNodes.Count = 1 Then
                    AddColumnOrValue(tmpRow, tblColumns, xnCol.Name, xnCol.InnerText)
                ElseIf xnCol.ChildNodes.Count > 1 Then
                    For Each xnColChild As XmlNode In xnCol.ChildNodes
                        If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnCol.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                    Next
                End If
            Next

            ' Scan line item data
            For Each xnCol As XmlNode In xnRow.ChildNodes
                ' Line fields follow the same one-level flattening as the header, so a line's
                ' ItemRef becomes ItemRef_ListID and ItemRef_FullName. A header field with the
                ' same name as a line field is overwritten by the line value.
                If xnCol.ChildNodes.Count = 1 Then
                    AddColumnOrValue(tmpRow, tblColumns, xnCol.Name, xnCol.InnerText)
                ElseIf xnCol.ChildNodes.Count > 1 Then
                    For Each xnColChild As XmlNode In xnCol.ChildNodes
                        If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnCol.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                    Next
                End If
            Next


        Next

        Return tblResults

    End Function

    ''' <summary>
    ''' Makes one row per inventory site. Leaf children become columns prefixed with the record
    ''' element name, so a site's Name lands in "InventorySiteRet_Name".
    ''' </summary>
    Public Function GetInventorySites() As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("InventorySiteQueryRq")
        xdocResult.LoadXml(respXML)

        ' Every InventorySiteRet element in the reply is read, wherever it appears.
        rgNodes = xdocResult.GetElementsByTagName("InventorySiteRet")

        ' The row is added before the check that follows, so a record skipped by that check still
        ' leaves an empty row in the table.
        For Each xnRow As XmlNode In rgNodes
            Dim tmpRow As DataRow = tblResults.Rows.Add

            ' Scan Inventory Sites data
            If xnRow.InnerText = "InventorySiteRet" Then
                Continue For
            End If

            ' Only children that hold a single node become columns. A nested reference such as
            ' ParentSiteRef is dropped at this level.
            If xnRow.ChildNodes.Count = 1 Then
                AddColumnOrValue(tmpRow, tblColumns, xnRow.Name, xnRow.InnerText)
            ElseIf xnRow.ChildNodes.Count > 1 Then
                For Each xnColChild As XmlNode In xnRow.ChildNodes
                    If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnRow.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                Next
            End If

        Next

        Return tblResults

    End Function
    ''' <summary>
    ''' Makes one row per item-site record and flattens up to two nested levels. For example,
    ''' InventorySiteRef's FullName becomes "ItemSitesRet_InventorySiteRef_FullName".
    ''' </summary>
    Public Function GetInventorySitesItems() As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("ItemSitesQueryRq")
        xdocResult.LoadXml(respXML)

        rgNodes = xdocResult.GetElementsByTagName("ItemSitesRet")

        For Each xnRow As XmlNode In rgNodes
            Dim tmpRow As DataRow = tblResults.Rows.Add
            ' Scan item sites data
            If xnRow.InnerText = "ItemSitesRet" Then
                Continue For
            End If

            ' A record made of a single node is stored whole under the record's own element name.
            If xnRow.ChildNodes.Count = 1 Then
                AddColumnOrValue(tmpRow, tblColumns, xnRow.Name, xnRow.InnerText)
            ElseIf xnRow.ChildNodes.Count > 1 Then
                ' Leaf children get the record prefix; children that contain further children are
                ' expanded one level deeper below.
                For Each xnColChild As XmlNode In xnRow.ChildNodes
                    If xnColChild.ChildNodes.Count = 1 Then
                        AddColumnOrValue(tmpRow, tblColumns, xnRow.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                    ElseIf xnColChild.ChildNodes.Count > 1 Then
                        ' Only grandchildren holding a single node are kept. Anything nested
                        ' deeper than this is not exported.
                        For Each yNode As XmlNode In xnColChild.ChildNodes
                            If yNode.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnRow.Name + "_" + xnColChild.Name + "_" + yNode.Name, yNode.InnerText)
                        Next
                    End If
                Next
            End If

        Next

        Return tblResults

    End Function


    ''' <summary>
    ''' Makes one row per credit memo line with the memo's header fields repeated, parsed the same
    ''' way as invoices. The date range comes from the invoices_period setting.
    ''' </summary>
    Public Function GetCreditMemos() As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes, xnList As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("CreditMemoQueryRq")

        xdocResult.LoadXml(respXML)

        ' A credit memo without CreditMemoLineRet elements produces no row.
        rgNodes = xdocResult.GetElementsByTagName("CreditMemoLineRet")
        For Each xnRow As XmlNode In rgNodes
            Dim tmpRow As DataRow = tblResults.Rows.Add
            Dim tmpNode As XmlNode = xnRow.ParentNode
            ' Scan main credit memo data
            For Each xnCol As XmlNode In tmpNode.ChildNodes
                If xnCol.Name = "CreditMemoLineRet" Then
                    Continue For
                End If

                If xnCol.ChildNodes.Count = 1 Then
                    AddColumnOrValue(tmpRow, tblColumns, xnCol.Name, xnCol.InnerText)
                ElseIf xnCol.ChildNodes.Count > 1 Then
                    For Each xnColChild As XmlNode In xnCol.ChildNodes
                        If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnCol.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                    Next
                End If
            Next


            ' The line's own fields come after the header fields, and a line value replaces a
            ' header value that has the same column name.
            For Each xnCol As XmlNode In xnRow.ChildNodes
                If xnCol.ChildNodes.Count = 1 Then
                    AddColumnOrValue(tmpRow, tblColumns, xnCol.Name, xnCol.InnerText)
                ElseIf xnCol.ChildNodes.Count > 1 Then
                    For Each xnColChild As XmlNode In xnCol.ChildNodes
                        If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnCol.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                    Next
                End If
            Next
        Next

        Return tblResults

    End Function

    ''' <summary>
    ''' Reads the customer balance detail report into one row per data row. It also shifts each
    ''' row's Date by as many minutes as its position within a run of rows for the same customer, so
    ''' that rows sharing a date get distinct timestamps.
    ''' </summary>
    Public Function GetBalanceDetails() As DataTable
        'Balance Details Query
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("GeneralDetailReportQueryRq", "CustomerBalanceDetail")
        xdocResult.LoadXml(respXML)

        ' The ColDesc mapping from colID to title works as in ReadSummaryReport. Column 1 is left
        ' out because the customer comes from RowData.
        rgNodes = xdocResult.GetElementsByTagName("ColDesc")

        For Each xnCol As XmlNode In rgNodes
            If xnCol.Attributes.GetNamedItem("colID").InnerText <> "1" Then
                tblColumns.Add(xnCol.ChildNodes.Item(0).Attributes.GetNamedItem("value").InnerText, xnCol.Attributes.GetNamedItem("colID").InnerText)
            End If
        Next

        ' lastCustomer starts unset, which VB compares as an empty string, so the first named
        ' customer starts its count at 1.
        rgNodes = xdocResult.GetElementsByTagName("DataRow")
        Dim lastCustomer As String
        Dim sameCustomer As Integer = 0
        Dim newDtStr As String
        ' The minute count carries across rows and is reset only when the RowData value changes,
        ' so it depends on the report's row order.
        For Each xnRow As XmlNode In rgNodes
            Dim tmpRow As DataRow = tblResults.Rows.Add
            For Each xnCol As XmlNode In xnRow.ChildNodes
                ' For a customer with three rows in a row the counter goes 1, 2, 3, and the next
                ' customer starts again at 1.
                If xnCol.Name = "RowData" Then
                    If lastCustomer <> xnCol.Attributes.GetNamedItem("value").InnerText Then
                        sameCustomer = 1
                    Else
                        sameCustomer = sameCustomer + 1
                    End If
                    AddColumnOrValue(tmpRow, tblColumns, "CustomerName", xnCol.Attributes.GetNamedItem("value").InnerText)
                    lastCustomer = xnCol.Attributes.GetNamedItem("value").InnerText
                End If
                If xnCol.Name = "ColData" Then
                    If xnCol.Attributes.GetNamedItem("colID").InnerText <> "1" Then
                        ' Only the column titled exactly "Date" is shifted; all other columns are
                        ' copied unchanged.
                        If tblColumns(xnCol.Attributes.GetNamedItem("colID").InnerText) = "Date" Then
                            ' CDate parses the report text using the current culture.
                            Dim newDt As Date = CDate(xnCol.Attributes.GetNamedItem("value").InnerText)
                            ' Example: the third row of a customer's run with date D becomes D at
                            ' 00:03:00.
                            newDt = DateAdd(DateInterval.Minute, sameCustomer, newDt)
                            ' The invariant culture fixes the output as month/day/year with a
                            ' 24-hour time, whatever the machine's locale.
                            newDtStr = newDt.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
                            AddColumnOrValue(tmpRow, tblColumns, tblColumns(xnCol.Attributes.GetNamedItem("colID").InnerText), newDtStr)
                        Else
                            AddColumnOrValue(tmpRow, tblColumns, tblColumns(xnCol.Attributes.GetNamedItem("colID").InnerText), xnCol.Attributes.GetNamedItem("value").InnerText)
                        End If
                    End If
                End If
            Next
        Next

        Return tblResults

    End Function

    ''' <summary>
    ''' Makes one row per customer. Repeated elements such as several contact or custom fields get
    ''' numbered columns (name_1, name_2, ...), capped by the max_cust_col_repeat setting.
    ''' AdditionalContactRef entries are named after their first child so that each contact type
    ''' keeps its own columns.
    ''' </summary>
    Public Function GetCustomers() As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("CustomerQueryRq")
        xdocResult.LoadXml(respXML)

        rgNodes = xdocResult.GetElementsByTagName("CustomerRet")
        ' A non-numeric or empty setting falls back to 10, and a missing key is added to the local
        ' settings file with an empty value.
        Dim maxColRepeat As String = GetSettings("max_cust_col_repeat")
        Dim maxColRepeatNum As Integer
        If IsNumeric(maxColRepeat) Then
            maxColRepeatNum = CInt(maxColRepeat)
        Else
            maxColRepeatNum = 10
        End If

        ' tmpCol and colCounter are created for each customer, so numbering starts again on every
        ' row, while tblColumns stays shared across the whole table.
        For Each xnRow As XmlNode In rgNodes
            Dim tmpCol As New Collection
            Dim colCounter As New Dictionary(Of String, Integer)

            Dim tmpRow As DataRow = tblResults.Rows.Add
            For Each xnCol As XmlNode In xnRow.ChildNodes
                If xnCol.ChildNodes.Count = 1 Then
                    Dim colName As String = xnCol.Name
                    ' if xnCol.Name equals a previous column name (name_1,...) the following column appends to the previous column
                    If tmpCol.Contains(colName) Then
                        ' The counter is raised while it is at most the limit. With a limit of 2,
                        ' the occurrences are written as name, name_1, name_2 and name_3, and a
                        ' fifth is dropped.
                        If Not colCounter.ContainsKey(colName) OrElse colCounter(colName) <= maxColRepeatNum Then
                            If Not colCounter.ContainsKey(colName) Then
                                colCounter.Add(colName, 1)
                            Else
                                colCounter(colName) = colCounter(colName) + 1
                            End If
                            ' The numbered name also goes through AddColumnOrValue, so a column
                            ' such as Phone_1 is created the first time any customer needs it.
                            colName = colName + "_" + colCounter(colName).ToString
                            AddColumnOrValue(tmpRow, tblColumns, colName, xnCol.InnerText)
                        End If
                    Else
                        tmpCol.Add(colName, colName)
                        AddColumnOrValue(tmpRow, tblColumns, colName, xnCol.InnerText)
                    End If
                ElseIf xnCol.ChildNodes.Count > 1 Then
                    Dim colName As String = xnCol.Name
                    ' Example: an AdditionalContactRef whose first child reads "Mobile" gets the
                    ' column prefix AdditionalContactRef_Mobile, so each contact type keeps its
                    ' own columns.
                    If colName = "AdditionalContactRef" Then
                        colName = colName + "_" + xnCol.ChildNodes(0).InnerText
                    End If
                    ' if xnCol.Name equals a previous column name (name_1,...) the following column appends to the previous column
                    If tmpCol.Contains(colName) Then
                        ' The second occurrence of a nested element is written under the suffix
                        ' _1, and later occurrences are counted in the branch below.
                        If Not colCounter.ContainsKey(colName) Then
                            colCounter.Add(colName, 1)
                            AddChildNodesColumn(xnCol, tmpRow, tblColumns, colName + "_1")
                        Else
                            ' The same limit applies as for single-node fields: numbering goes up
                            ' to the limit plus one, and further repeats are dropped.
                            If colCounter(colName) <= maxColRepeatNum Then
                                colCounter(colName) = colCounter(colName) + 1
                                colName = colName + "_" + colCounter(colName).ToString
                                AddChildNodesColumn(xnCol, tmpRow, tblColumns, colName)
                            End If
                        End If
                    Else
                        tmpCol.Add(colName, colName)
                        AddChildNodesColumn(xnCol, tmpRow, tblColumns, colName)
                    End If

                End If
            Next
        Next

        Return tblResults

    End Function

    ''' <summary>
    ''' Flattens one nested customer element under strColName. A custom field (DataExtRet) instead
    ''' becomes a column named after its DataExtName, and strColName is ignored for it.
    ''' </summary>
    Private Sub AddChildNodesColumn(ByVal custFieldNode As XmlNode, ByVal custRow As DataRow, ByVal tblColumns As Collection, ByVal strColName As String)
        ' Only children holding a single node are written, as strColName_child; deeper nesting is
        ' not exported.
        If custFieldNode.Name <> "DataExtRet" Then
            For Each xnColChild As XmlNode In custFieldNode.ChildNodes
                If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(custRow, tblColumns, strColName + "_" + xnColChild.Name, xnColChild.InnerText)
            Next
        Else
            ' Because the custom field name is used directly, a second value for the same custom
            ' field name overwrites the first in the same column.
            Dim extName As String = custFieldNode.SelectSingleNode("DataExtName").InnerText
            Dim extValue As String = custFieldNode.SelectSingleNode("DataExtValue").InnerText
            AddColumnOrValue(custRow, tblColumns, extName, extValue)
        End If

    End Sub

    ''' <summary>
    ''' Exports only price levels of type FixedPercentage, one row each, with their fields flattened
    ''' one level. Per-item price levels are left to GetPerItemPriceLevels.
    ''' </summary>
    Public Function GetFixedPriceLevels() As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("PriceLevelQueryRq")
        xdocResult.LoadXml(respXML)

        rgNodes = xdocResult.GetElementsByTagName("PriceLevelRet")
        For Each xnRow As XmlNode In rgNodes
            ' The level's type decides whether it is exported; the rows are built in the order the
            ' reply lists them.
            Dim tmpNode As XmlNode = xnRow.SelectSingleNode("PriceLevelType")
            ' The comparison is case-sensitive, so only the exact text "FixedPercentage" matches.
            If tmpNode.InnerText = "FixedPercentage" Then
                Dim tmpRow As DataRow = tblResults.Rows.Add
                ' Scan Price level data
                For Each xnCol As XmlNode In xnRow.ChildNodes
                    If xnCol.ChildNodes.Count = 1 Then
                        AddColumnOrValue(tmpRow, tblColumns, xnCol.Name, xnCol.InnerText)
                    ElseIf xnCol.ChildNodes.Count > 1 Then
                        For Each xnColChild As XmlNode In xnCol.ChildNodes
                            If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnCol.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                        Next
                    End If
                Next
            End If
        Next

        Return tblResults

    End Function


    ''' <summary>
    ''' Makes one row per item entry inside per-item price levels, combining the enclosing level's
    ''' fields with the item's fields, and returns the rows sorted by ItemRef_FullName.
    ''' </summary>
    Public Function GetPerItemPriceLevels() As DataTable
        Dim xdocResult As New XmlDocument
        Dim rgNodes As XmlNodeList
        Dim tblResults As New DataTable

        Dim tblColumns As New Collection

        Dim respXML As String = QBXMLQuery("PriceLevelQueryRq")
        xdocResult.LoadXml(respXML)

        ' Each PriceLevelPerItemRet is one item's price within a level, so a level with three
        ' items produces three rows.
        rgNodes = xdocResult.GetElementsByTagName("PriceLevelPerItemRet")
        For Each xnRow As XmlNode In rgNodes
            Dim tmpRow As DataRow = tblResults.Rows.Add
            ' Scan Price level data
            For Each xnCol As XmlNode In xnRow.ChildNodes
                ' This is the enclosing PriceLevelRet. Its own fields are copied onto the row so
                ' that each item row carries its level.
                Dim xnTmp As XmlNode = xnCol.ParentNode.ParentNode
                For Each xnTmpItem As XmlNode In xnTmp.ChildNodes
                    If xnTmpItem.Name <> "PriceLevelPerItemRet" Then
                        If xnTmpItem.ChildNodes.Count = 1 Then
                            ' Level fields holding a single node are prefixed with the level
                            ' element name, such as PriceLevelRet_Name, which keeps them apart
                            ' from the item's own fields.
                            AddColumnOrValue(tmpRow, tblColumns, xnTmp.Name + "_" + xnTmpItem.Name, xnTmpItem.InnerText)
                        ElseIf xnTmpItem.ChildNodes.Count > 1 Then
                            For Each xnTmpItemChild As XmlNode In xnTmpItem.ChildNodes
                                If xnTmpItemChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnTmpItem.Name + "_" + xnTmpItemChild.Name, xnTmpItemChild.InnerText)
                            Next
                        End If
                    End If
                Next

                ' The item entry's fields are flattened one level, which produces
                ' ItemRef_FullName, the sort key used below.
                If xnCol.ChildNodes.Count = 1 Then
                    AddColumnOrValue(tmpRow, tblColumns, xnCol.Name, xnCol.InnerText)
                ElseIf xnCol.ChildNodes.Count > 1 Then
                    For Each xnColChild As XmlNode In xnCol.ChildNodes
                        If xnColChild.ChildNodes.Count = 1 Then AddColumnOrValue(tmpRow, tblColumns, xnCol.Name + "_" + xnColChild.Name, xnColChild.InnerText)
                    Next
                End If
            Next
        Next

        ' Sort the table by item
        Dim tblSort As DataTable = tblResults.Clone()
        ' The sorted copy is made only when there are rows, because sorting needs the
        ' ItemRef_FullName column, which exists only once an item has been read.
        If tblResults.Rows.Count > 0 Then
            ' Walking the sorted view and copying each row into a clone of the table gives a
            ' DataTable whose Rows are in item-name order, which is the order the CSV writer uses.
            Dim view As DataView = New DataView(tblResults, "", "ItemRef_FullName", DataViewRowState.CurrentRows)
            For Each drv As DataRowView In view
                Dim tblRow As DataRow = tblSort.NewRow()
                For Each column As DataColumn In tblSort.Columns
                    tblRow(column.ColumnName) = drv(column.ColumnName)
                Next
                tblSort.Rows.Add(tblRow)
            Next
        End If

        Return tblSort
    End Function


    ''' <summary>
    ''' Builds and sends one qbXML request for strQBObject, with filters drawn from settings and
    ''' chosen by strType for reports. It returns the raw response and always ends the session
    ''' afterwards, on success and on error, so each call starts a connection of its own.
    ''' </summary>
    Public Function QBXMLQuery(ByVal strQBObject As String, Optional ByVal strType As String = "") As String

        Try
            ' A session is opened only when none is active, which also refreshes supportedVersion
            ' before it is used in the request below.
            If Not booSessionBegun Then
                WriteInfoLog("connecting to QB....")
                processStatus = statusCodes.Connecting

                OpenConnectionBeginSession()
            End If

            ' The request uses the highest version the host reported, and continueOnError lets the
            ' host return a status instead of stopping.
            Dim requestXML As String = "<?xml version=""1.0"" encoding=""utf-8"" ?><?qbxml version=""" + supportedVersion + """ ?><QBXML><QBXMLMsgsRq onError=""continueOnError""><" + strQBObject + " requestID=""0"" >"
            Dim itemsFromDate As String = GetSettings("items_from_date")
            Dim itemsToDate As String = GetSettings("items_to_date")
            Dim itemsFilter As String = GetSettings("items_xml_filter")
            Dim customerFilter As String = GetSettings("customers_xml_filter")
            Select Case strQBObject
                Case "ItemQueryRq"
                    ' A date range is added only when items_from_date is set, and the to-date is
                    ' used only together with it. items_xml_filter is inserted as raw XML, and
                    ' OwnerID 0 asks for the custom fields that GetItems reads from DataExtRet.
                    requestXML += IIf(itemsFromDate = "", "", "<FromModifiedDate>" + itemsFromDate + "</FromModifiedDate><ToModifiedDate>" + itemsToDate + "</ToModifiedDate>") + itemsFilter + "<OwnerID>0</OwnerID>"
                Case "CustomerQueryRq"
                    ' customers_xml_filter is inserted as raw XML ahead of OwnerID, which brings
                    ' back the DataExtRet custom fields that AddChildNodesColumn handles.
                    requestXML += customerFilter + "<OwnerID>0</OwnerID>"
                Case "InvoiceQueryRq"
                    ' The defaults are all dates and unpaid invoices only. Line items are
                    ' requested because GetInvoices builds its rows from InvoiceLineRet.
                    requestXML += "<TxnDateRangeFilter><DateMacro>" + IIf(GetSettings("invoices_period") = "", "All", GetSettings("invoices_period")) + "</DateMacro> </TxnDateRangeFilter>" + "<PaidStatus>" + IIf(GetSettings("invoices_status") = "", "NotPaidOnly", GetSettings("invoices_status")) + "</PaidStatus>" + "<IncludeLineItems>1</IncludeLineItems>"
                Case "CreditMemoQueryRq"
                    ' Credit memos reuse the invoices_period setting and have no paid-status
                    ' filter.
                    requestXML += "<TxnDateRangeFilter><DateMacro>" + IIf(GetSettings("invoices_period") = "", "All", GetSettings("invoices_period")) + "</DateMacro> </TxnDateRangeFilter>" + "<IncludeLineItems>1</IncludeLineItems>"


                ' Only the summary type is handled here; any other strType sends the request
                ' without a report type.
                Case "AgingReportQueryRq"
                    Select Case strType
                        Case "ARAgingSummary"
                            requestXML += "<AgingReportType>ARAgingSummary</AgingReportType>" + ("<ReportAgingAsOf>Today</ReportAgingAsOf>")
                    End Select
                ' The modified-date range macro defaults to "All" when debts_period is empty.
                Case "GeneralDetailReportQueryRq"
                    Select Case strType
                        Case "CustomerBalanceDetail"
                            requestXML += "<GeneralDetailReportType>CustomerBalanceDetail</GeneralDetailReportType>" + "<ReportModifiedDateRangeMacro>" + IIf(GetSettings("debts_period") = "", "All", GetSettings("debts_period")) + "</ReportModifiedDateRangeMacro>"
                    End Select
                    ' Inventory Lot number in stock by site
                Case "GeneralSummaryReportQueryRq"
                    Select Case strType
                        Case "lots"
                            requestXML += "<GeneralSummaryReportType>LotNumberInStockBySite</GeneralSummaryReportType>"
                    End Select


            End Select
            ' Every branch above only appends child elements, so the closing tags here complete
            ' the request in all cases.
            requestXML += "</" + strQBObject + ">" + "</QBXMLMsgsRq>" + "</QBXML>"

            WriteInfoLog("processing request: " + strQBObject + "....")
            WriteDebugLog("request qbXML: " + requestXML)
            processStatus = statusCodes.Requesting

            ' Runs synchronously on the session opened above, using the ticket from BeginSession.
            Dim respXML As String = Me.qbXMLCOM.ProcessRequest(Me.strTicket, requestXML)

            ' The session is closed right after the reply arrives, before logging or parsing, so
            ' the company file is released as soon as possible.
            EndSessionCloseConnection()

            WriteDebugLog(respXML)

            Return respXML
        Catch comExc As System.Runtime.InteropServices.COMException
            ' The session is closed before the error is rethrown, so a failed request leaves no
            ' open session for the next call; the HRESULT appears in decimal and in hex.
            EndSessionCloseConnection()
            Throw New Exception("HRESULT = " + CStr(comExc.ErrorCode) + " (" + Hex(comExc.ErrorCode) + ") " + vbCrLf + vbCrLf + comExc.Message, comExc)
        Catch exp As Exception
            EndSessionCloseConnection()
            Throw New Exception("error while processing request " + strQBObject + ": " + exp.Message, exp)
        End Try
    End Function


    ''' <summary>
    ''' Turns a configured path into an absolute one. A leading backslash means relative to the base
    ''' directory, each leading dot climbs one folder above the base directory, and any other path
    ''' is returned unchanged.
    ''' </summary>
    Public Function GetFilePath(strPath As String) As String
        ' Example: with base "C:\app\bin\", the value "\exported_files" becomes
        ' "C:\app\bin\exported_files".
        If strPath.IndexOf("\") = 0 Then
            Return AppDomain.CurrentDomain.BaseDirectory + strPath.Substring(1, strPath.Length - 1)
        ElseIf strPath.IndexOf(".") = 0 Then
            Dim tmpPath As String = strPath
            Dim newPath As String = AppDomain.CurrentDomain.BaseDirectory
            ' The trailing backslash of the base directory is dropped first, so each LastIndexOf
            ' below cuts off exactly one folder.
            newPath = newPath.Substring(0, newPath.Length - 1)
            ' Example: with base "C:\app\bin\", the value "..\out" climbs twice to "C:" and
            ' returns "C:\out", while ".\out" returns "C:\app\out".
            While tmpPath.IndexOf(".") = 0
                newPath = newPath.Substring(0, newPath.LastIndexOf("\"))
                tmpPath = tmpPath.Substring(1, tmpPath.Length - 1)
            End While
            Return newPath + tmpPath
        End If

        ' Paths starting with anything else, such as a drive letter, pass through untouched.
        Return strPath
    End Function

End Class
