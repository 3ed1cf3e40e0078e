' Runs one export pass for the current file: it reads its switches from settings, fills the shared
' curTable from a file (Excel first turned into CSV), an FTP download or an SQL/ODBC query, runs a
' fixed chain of optional transformations, then either writes a new CSV or XML or uploads the
' source as it is, and finally may start an external program. The flag fields and curTable are
' form-level state. ProcessCurrentFile sets them before LoadSourceFromSQL and ChangeColumnNames
' read or change them, so those helpers depend on being called from inside its run. The Finally
' block uses suc to log the outcome.
Imports System.IO
Imports System.Xml
Imports System.Web
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports GenericParsing
Imports log4net
Imports Pepperi.SDK

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleared at the start of each run and set True only once data handling completes; the Finally
    ''' block reads it to pick the success or error log line.
    ''' </summary>
    Dim suc As Boolean
    ''' <summary>
    ''' True when the "filter" setting holds any non-blank text; it also goes to GetDataTable on the
    ''' SQL path.
    ''' </summary>
    Dim bFilter As Boolean
    Dim isSQL As Boolean
    Dim isODBC As Boolean
    ''' <summary>
    ''' True when the sql, odbc or is_sql_source setting is on; it makes the source be read by query
    ''' instead of requiring a file.
    ''' </summary>
    Dim isSQLOrODBC As Boolean
    Dim isJoin As Boolean


    ''' <summary>
    ''' Reset to Nothing at the start of every run.
    ''' </summary>
    Private dsSettings As DataSet
    Private Shared log As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Any non-empty value makes ProcessCurrentFile call ColsToRows.
    ''' </summary>
    Private sColToRows As String
    ''' <summary>
    ''' Typed as Object and compared with True by late binding; a True value forces SetMappings to
    ''' run.
    ''' </summary>
    Public IsToMap As Object
    Private pBackupFolderName As String

    ''' <summary>
    ''' Returns True when the pass completes, including when no source exists. It returns False when
    ''' FTP has no new file, and also after an exception, because the Catch path ends without a
    ''' Return.
    ''' </summary>
    Function ProcessCurrentFile() As Boolean

        Try

            If IsLogToCloud Then
                Try
                Catch ex As Exception


                End Try

            End If

            ' The interval setting is a string and is converted implicitly when assigned to the
            ' timer; non-numeric text throws into the outer Catch.
            If GetSettings("timerinterval", "") <> "" Then
                Timer1.Interval = GetSettings("timerinterval", "")
            End If

            ' Base directory used by LoadSourceFromSQL and ChangeColumnNames to find sql.xml and
            ' changer.xml.
            strPath = AppDomain.CurrentDomain.BaseDirectory
            processStatus = statusCodes.Begin
            InvokeProcessStatus(processStatus, "Started processing File: " & CurrentFile)

            WriteInfoLog("=====================================")
            WriteInfoLog("Start processing File: " & CurrentFile)

            dsSettings = Nothing
            ' A table the caller already filled is kept; otherwise each run starts from an empty
            ' table.
            If Not SourceOfDataAlreadyPopulated Then
                curTable = New DataTable
            End If


            suc = False
            bFilter = False
            isSQL = False
            isODBC = False
            isSQLOrODBC = False
            IfToAddGeneralCategory = False


            Dim filepath As String
            Dim sSource As String
            sSource = GetSettings("source", "")

            filepath = GetFilePath(sSource)

            ' A caller-set True survives unless the setting is exactly "0", and a False becomes
            ' True only on "1"; for example, True with an empty "change" setting stays True.
            If Not bToChange Then
                bToChange = IIf(GetSettings("change", "") = "1", True, False)
            Else
                bToChange = IIf(GetSettings("change", "") = "0", False, True)
            End If

            ' Same sticky rule as bToChange: only an explicit "0" can switch expressions off once
            ' they are on.
            If Not isToAddExpressions Then
                isToAddExpressions = IIf(GetSettings("exp", "") = "1", True, False)
            Else
                isToAddExpressions = IIf(GetSettings("exp", "") = "0", False, True)
            End If

            ' This can only switch sending off here, never back on.
            If Not IsDoNotSend Then
                IsDoNotSend = IIf(GetSettings("donotsend", "") = "1", True, False)
            End If

            Dim bReplace As Boolean = IIf(GetSettings("replace", "") = "1", True, False)
            Dim bConst As Boolean = IIf(GetSettings("const", "") = "1", True, False)
            bFilter = IIf(GetSettings("filter", "").Trim <> "", True, False)
            Dim bRemove As Boolean = IIf(GetSettings("remove", "") = "1", True, False)
            Dim bDuplicate As Boolean = IIf(GetSettings("duplicate", "") = "1", True, False)
            Dim bConcatenate As Boolean = IIf(GetSettings("concatenate", "") = "1", True, False)
            Dim bFormat As Boolean = IIf(GetSettings("format", "") = "1", True, False)

            isJoin = IIf(GetSettings("join", "") = "1", True, False)
            isSQL = IIf(GetSettings("sql", "") = "1", True, False)

            isODBC = IIf(GetSettings("odbc", "") = "1", True, False)
            ' ODBC wins over SQL: with sql="1" and odbc="1", isSQL ends False, isODBC True and
            ' isSQLOrODBC True.
            If isODBC Then
                isSQL = False
            End If
            isSQLOrODBC = IIf(GetSettings("is_sql_source", "") = "1", True, False)
            If isSQL Or isODBC Or isSQLOrODBC Then
                isSQLOrODBC = True
            End If

            ' Line breaks are stripped because the value is appended to the base directory as the
            ' XML output path.
            staticfile = GetSettings("staticfile", "").Replace(vbCrLf, "").Trim

            Dim bUnions As Boolean = IIf(GetSettings("union", "") = "1", True, False)
            Dim bPivots As Boolean = IIf(GetSettings("pivot", "") = "1", True, False)

            Dim bSplit As Boolean = IIf(GetSettings("split", "") = "1", True, False)


            ' Any non-empty value enables the e-mail or HTML column steps; the value itself is
            ' read by those helpers.
            Dim bAddEmailColumn As Boolean = IIf(GetSettings("eml_columns", "") = "", False, True)
            Dim bAddHTMLColumn As Boolean = IIf(GetSettings("html_columns", "") = "", False, True)

            isGetFromFtp = IIf(GetSettings("get_from_ftp", "") = "1", True, False)
            ' The data type from settings applies only when none was set before this run.
            If DataTypeAsString = "" Then
                DataTypeAsString = GetSettings("datatype", "")
            End If
            pBackupFolderName = GetSettings("backup", "")
            If pBackupFolderName = "" Then
                pBackupFolderName = "\exportedfiles"
            End If

            sColToRows = GetSettings("cols_to_rows", "")
            ' The "44" default is used only for writing; the rewrite decision further down checks
            ' the raw setting, so the default alone never forces a rewrite.
            Dim NewDelimeter As String = GetSettings("newdelim", "")
            If NewDelimeter = "" Then
                NewDelimeter = "44"
            End If

            ' "RemoveChar" takes priority, and "remove_chars" is read only when it is empty.
            chrRemove = GetSettings("RemoveChar", "")
            If chrRemove = "" Then
                chrRemove = GetSettings("remove_chars", "")
            End If

            Dim source As String = GetFilePath(GetSettings("source", ""))

            WriteDebugLog("source file is : " & source)

            ' An FTP download replaces the configured path; an empty result ends the pass with
            ' False, so the Finally block logs the error line.
            If isGetFromFtp Then

                source = DownloadFromFtp()

                If source = "" Then
                    WriteInfoLog("no new file found in FTP")
                    Return False
                End If

            End If

            processStatus = statusCodes.ReadingData
            InvokeProcessStatus(processStatus, logText)

            ' Work proceeds when there is a file, a query source or preloaded data; otherwise the
            ' else branch treats the missing source as a quiet success.
            If File.Exists(source) Or isSQLOrODBC Or SourceOfDataAlreadyPopulated Then
                Dim sExt As String

                If source <> "" Then
                    If File.Exists(source) Then
                        If Not SourceOfDataAlreadyPopulated Then
                            ' Takes everything from the last dot, e.g. "C:\in\data.xlsx" gives
                            ' ".xlsx"; the comparison is case-sensitive, so ".XLSX" is not
                            ' converted.
                            sExt = source.Substring(source.LastIndexOf("."), source.Length - source.LastIndexOf("."))
                            If sExt = ".xls" Or sExt = ".xlsx" Then
                                ' From here on, source points at the CSV produced from the
                                ' workbook.
                                source = saveExcelAsCsv(source)
                            End If
                        End If
                    End If

                End If

                If source <> "" Then
                    If File.Exists(source) Then
                        LoadToTable(source)
                    End If

                End If

                ' Preloaded data is never re-queried.
                If isSQLOrODBC And Not SourceOfDataAlreadyPopulated Then
                    LoadSourceFromSQL()

                End If

                ' Transformations are skipped only when the run comes from the web service, on a
                ' remote desktop, and process_exporter_online is anything but "0" (a missing value
                ' defaults to "1").
                If Not RunFromWebService Or Not IsRunOnDesktopRemotely Or (IsRunOnDesktopRemotely And GetSettings("process_exporter_online", "1") = "0") Then

                    processStatus = statusCodes.ProcessingData

                    If SourceOfDataAlreadyPopulated Then

                        ' Filtering and joining here cover only preloaded data; on the SQL path
                        ' LoadSourceFromSQL passes the filter and does the join itself.
                        If bFilter Then
                            ' The setting is used as a DataView row filter expression, and ToTable
                            ' copies the matching rows into a new curTable.
                            curTable = New DataView(curTable, GetSettings("filter", "").Trim, "", DataViewRowState.CurrentRows).ToTable
                        End If


                        If isJoin Then

                            JoinDataTables(curTable, pJoinTable, Nothing)
                        End If

                    End If

                    ' Each optional step from here tries LoadToTable(source) first when curTable
                    ' has no rows. A filter that matched nothing, or a query source, therefore
                    ' gets the file reloaded before that step. The order of the steps is fixed and
                    ' later steps see the columns earlier ones produced.
                    If bPivots Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        PivotFiles(curTable)
                    End If

                    If sColToRows <> "" Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        ColsToRows()
                    End If

                    If bUnions Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddUnionFiles(curTable)
                    End If

                    If bSplit Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddSplitColumns(curTable)
                    End If

                    If bAddEmailColumn Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddEmailColumns(curTable)
                    End If

                    If bAddHTMLColumn Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddHTMLColumns(curTable)
                    End If

                    ' With change_first set to "1", renaming happens before replace, expressions
                    ' and grouping, so their settings must use the new names; otherwise the rename
                    ' runs later, after duplicates are removed.
                    If bToChange And GetSettings("change_first", "") = "1" Then
                        ChangeColumnNames(source)

                    End If

                    If bReplace Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        ReplaceColumnValues()
                    End If

                    ' Adds a 1-based integer column in current row order; for three rows it gives
                    ' 1, 2, 3. No reload happens here, and a name that already exists makes
                    ' Columns.Add throw into the outer Catch.
                    If GetSettings("auto", "") <> "" Then

                        Dim autoNum As New DataColumn
                        Dim iCount As Integer = 1

                        autoNum.ColumnName = GetSettings("auto", "")
                        autoNum.DataType = Type.GetType("System.Int32")
                        curTable.Columns.Add(autoNum)
                        For Each row As DataRow In curTable.Rows
                            row(autoNum) = iCount
                            iCount = iCount + 1
                        Next

                    End If

                    If isToAddExpressions Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddExpColumns(curTable, False)
                    End If

                    If GetSettings("autonum_groupby", "") <> "" Then

                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddGroupByAutoNum()
                    End If

                    If GetSettings("func_groupby_cols", "") <> "" Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddGroupByFunc()
                    End If

                    If GetSettings("remove_duplicates", "") <> "" Then

                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        RemoveDuplicates()
                    End If

                    ' Because change_first is either "1" or not, ChangeColumnNames runs at most
                    ' once per pass.
                    If bToChange And GetSettings("change_first", "") <> "1" Then
                        WriteInfoLog("changing columns before sending...")
                        ChangeColumnNames(source)

                    End If

                    ' Unlike its neighbours, this step does no reload when the table is empty.
                    If bRemove Then
                        RemoveRestOfColumns(source, bRemove)
                    End If
                    If bFormat Then
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        AddFormatColumns()
                    End If

                    If IsFirstSetup = True Or GetSettings("reconfig", "") = "1" Then

                        WriteInfoLog("sending general settings details...")
                        SetSettings()

                    End If

                    ' Categories and filters are built only for the "items" data type
                    ' (case-insensitive) and on first setup or when explicitly requested.
                    If DataTypeAsString.ToLower = "items" And (GetSettings("create_categories", "") = "1" Or IsFirstSetup = True) Then
                        CreateMainCategories()
                    End If

                    If GetSettings("remap", "") = "1" Or IsToMap = True Or IsFirstSetup = True Then
                        SetMappings()

                    End If

                    If DataTypeAsString.ToLower = "items" And (GetSettings("prepare_filters", "") = "1" Or GetSettings("create_filters", "") = "1" Or IsFirstSetup = True) Then

                        CreateFilters()


                    End If

                    processStatus = statusCodes.ProcessingData
                    InvokeProcessStatus(processStatus, logText)


                    ' Web service runs never upload the raw file. A remote desktop run leaves the CSV
                    ' to ExportData, which saves curTable and sends it to the server.
                    If RunFromWebService Then

                        If Not IsRunOnDesktopRemotely Then DataTable2CSV_Change(curTable, NewDelimeter)

                    ElseIf bFilter Or isToAddExpressions Or bToChange Or bConcatenate Or bDuplicate _
                                Or bFormat Or bReplace Or chrRemove <> "" Or isJoin Or isSQL Or isODBC _
                                 Or GetSettings("newdelim", "") <> "" Or GetSettings("headers", "") = "0" Or GetSettings("filter", "") <> "" _
                                 Or GetSettings("encoding-out", "") <> "" Or GetSettings("removecols", "") <> "" Then

                        ' This branch is reached when any transformation flag or output setting in
                        ' the condition above requires the data to be rewritten rather than
                        ' uploaded unchanged.
                        If curTable.Rows.Count = 0 Then
                            LoadToTable(source)
                        End If

                        ' With still no rows, nothing is written or archived, yet the pass still
                        ' counts as successful.
                        If curTable.Rows.Count > 0 Then

                            WriteInfoLog("finished changings .....")
                            WriteInfoLog("writing new csv .....")
                            If GetSettings("write_xml", "") = "1" Then
                                ' The XML is written to the "staticfile" path under the
                                ' application folder. A table in no DataSet, as a file
                                ' load or the filter leaves it, is put in one first.
                                If curTable.DataSet Is Nothing Then
                                    Dim dsXml As New DataSet
                                    dsXml.Tables.Add(curTable)
                                End If
                                curTable.DataSet.WriteXml(AppDomain.CurrentDomain.BaseDirectory & staticfile)
                            Else

                                DataTable2CSV_Change(curTable, NewDelimeter)
                            End If

                            ' With makezip, source now refers to the compressed file, which is
                            ' what gets archived.
                            If source <> "" Then
                                If GetSettings("makezip", "") = "1" Then
                                    source = CompressFile(source)
                                End If

                                ' The archive name is the sortable timestamp with "T" turned into
                                ' "_" and colons removed, then "_" and the file name after the
                                ' last slash or backslash, e.g. "yyyy-MM-dd_HHmmss_orders.csv".
                                HandleFileAfterUpload(source, Date.Now.ToString("s").Replace("T", "_").Replace(":", "") & "_" & source.Substring(source.LastIndexOfAny("\/".ToCharArray()) + 1), True)
                                ' The FTP copy is deleted only when the file came from FTP and
                                ' keepsource is not "1".
                                If GetSettings("keepsource", "") <> "1" And isGetFromFtp Then
                                    WriteInfoLog("deleting file from FTP .... file name: " & GetSettings("ftp_source_file_name", ""))
                                    InvokeProcessStatus(statusCodes.WritingCSV, "deleting file from FTP .... file name: " & GetSettings("ftp_source_file_name", ""))

                                    DeleteFromFtp()

                                End If


                            End If

                        End If

                    Else

                        processStatus = statusCodes.ProcessingData
                        ' Marks that the original source is sent unchanged, with no rewritten CSV.
                        isOnlyUpload = True
                        ' With sending turned off, nothing is uploaded or archived.
                        If IsDoNotSend Then
                            'do nothing

                        Else

                            Dim Returnedfilename As String
                            ' Keeps the original path, so HandleFileAfterUpload gets the
                            ' uncompressed file even when source is replaced by a zip below.
                            Dim sfile As String = source
                            ' Upload routes in priority order: is_new_api, then webapi, then the
                            ' default upload; only the default route honours makezip. The stored
                            ' name is the local file name, the API result plus ".csv", or what
                            ' upload returns.
                            If GetSettings("is_new_api", "") = "1" Then
                                UploadWithNewApi(source, DataTypeAsString)
                                Returnedfilename = Path.GetFileName(source)
                            ElseIf GetSettings("webapi", "") = "1" Then
                                Returnedfilename = UploadWithApi(source, DataTypeAsString) & ".csv"
                            Else
                                If GetSettings("makezip", "") = "1" Then
                                    source = CompressFile(source)

                                End If
                                Returnedfilename = upload(source)


                            End If
                            HandleFileAfterUpload(sfile, Returnedfilename, True)
                        End If
                    End If

                End If
                ' Reached on every path through the data block, including the one where the
                ' transformations were skipped.
                suc = True

            Else
                WriteInfoLog("no new files as " & source & ".....")
                suc = True
            End If

            Dim sRunExePath As String
            sRunExePath = GetFilePath(GetSettings("run_exe_path", ""))
            ' A value such as "C:\tools\post.exe @ -q" starts "C:\tools\post.exe" with arguments
            ' "-q"; without "@" the whole value is started. A failed start is only logged and does
            ' not change suc.
            If sRunExePath <> "" Then
                Try

                    If sRunExePath.IndexOf("@") > -1 Then
                        Dim runexe() As String
                        runexe = sRunExePath.Split("@")
                        WriteInfoLog("running exe with parameters: " & sRunExePath)

                        System.Diagnostics.Process.Start(runexe(0).Trim, runexe(1).Trim)

                    Else
                        WriteInfoLog("running exe: " & sRunExePath)

                        System.Diagnostics.Process.Start(sRunExePath)
                    End If


                Catch ex As Exception
                    WriteErrorLog(sRunExePath)
                End Try
            End If

            processStatus = statusCodes.Finish

            InvokeProcessStatus(processStatus, logText)

            Return suc

        Catch ex1 As System.Exception
            ' The process status is reported once with the stage that failed, then again as
            ' ErrorStop with the exception text, and the text is also written to the Windows event
            ' log.
            WriteInfoLog(ex1.ToString)
            InvokeProcessStatus(processStatus, logText)
            processStatus = statusCodes.ErrorStop
            InvokeProcessStatus(processStatus, ex1.ToString)

            WriteToEventLog(ex1.ToString & vbCrLf, "BELLATRO", EventLogEntryType.Error, "ConExporter")
        Finally
            Try

                ' Runs for every exit, including the early FTP return, so the log line follows suc
                ' rather than the reason for leaving.
                If suc Then
                    WriteInfoLog("Finished processing File successfuly : " & CurrentFile)

                    If IsLogToCloud Then


                        Try
                            WriteInfoLog("sending finish log to cloud...")

                        Catch ex As Exception

                        End Try


                    End If

                Else
                    WriteInfoLog("Finished processing File with Errors . File: " & CurrentFile)
                    If IsLogToCloud Then


                        Try

                        Catch ex As Exception

                        End Try

                    End If
                End If


            Catch ex1 As System.Exception

            End Try
        End Try
    End Function

    ''' <summary>
    ''' Reads the query from the first row of the sql.xml table named after CurrentFile, or from
    ''' pSQLTable in web service runs. A missing table or an empty one throws, and that ends the
    ''' pass in ProcessCurrentFile's Catch.
    ''' </summary>
    Private Sub LoadSourceFromSQL()
        WriteDebugLog("loadind data from sql...")

        Dim dsSQL As DataSet = New DataSet
        Dim dtSQL As DataTable
        If Not RunFromWebService Then
            dsSQL.ReadXml(strPath & "\sql.xml")
            dtSQL = dsSQL.Tables(CurrentFile)
        Else
            dtSQL = pSQLTable
        End If


        Dim strSQL As String = dtSQL.Rows(0).Item("statement")
        ' Connection priority: the "connection" setting, then "sql_connection", then the row's own
        ' connection column; e.g. an empty connection with sql_connection set uses the latter.
        Dim strConnection As String = GetSettings("connection", "")
        If strConnection = "" Then
            If GetSettings("sql_connection", "") = "" Then
                strConnection = dtSQL.Rows(0).Item("connection")

            Else
                strConnection = GetSettings("sql_connection", "")
            End If
        End If

        ' client_type can turn on isSQL or isODBC but never clears the other flag. Either flag
        ' then forces the rewrite branch in ProcessCurrentFile.
        If dtSQL.Columns.Contains("client_type") Then

            If dtSQL.Rows(0).Item("client_type") = "SQL" Then
                isSQL = True
            ElseIf dtSQL.Rows(0).Item("client_type") = "ODBC" Then
                isODBC = True
            End If
        End If

        ' The loaded table replaces curTable entirely, so anything loaded from a file before this
        ' point is discarded.
        curTable = GetDataTable(strSQL, strConnection, bFilter)

        If isJoin Then
            JoinDataTables(curTable, pJoinTable, Nothing)
        End If

        WriteInfoLog("finished loading data from sql statement.....")

    End Sub

    ''' <summary>
    ''' Renames curTable columns using old/new pairs from the changer.xml table named after
    ''' CurrentFile, or from pChangerTable in web service runs. The file argument is used only to
    ''' load data when curTable is empty.
    ''' </summary>
    Private Sub ChangeColumnNames(ByVal sFile As String)
        Dim dsChange As DataSet = New DataSet
        Dim dtChange As DataTable
        If Not RunFromWebService Then
            dsChange.ReadXml(strPath & "\changer.xml")
            dtChange = dsChange.Tables(CurrentFile)
        Else
            dtChange = pChangerTable
        End If

        WriteInfoLog("changing columns.....")

        WriteInfoLog("changing columns...table rows number: " & curTable.Rows.Count.ToString)
        InvokeProcessStatus(statusCodes.Begin, "changing columns...table rows number: " & curTable.Rows.Count.ToString)

        If curTable.Rows.Count = 0 Then
            LoadToTable(sFile)
        End If

        For Each dr As DataRow In dtChange.Rows

            ' Mapping rows with a null or blank old name are skipped.
            If Not IsDBNull(dr("old")) Then
                If dr("old").ToString.Trim <> "" Then

                    ' The cleaned names are written back into the mapping row, not only used
                    ' locally.
                    dr("old") = dr("old").Replace(vbCrLf, "").Trim
                    dr("new") = dr("new").Replace(vbCrLf, "").Trim


                    Dim sCol As String = dr("old")
                    Dim sNewCol As String = dr("new")
                    Try

                        If curTable.Columns.Contains(sCol) Then
                            curTable.Columns(sCol).ColumnName = sNewCol
                            WriteInfoLog("changing column: " & sCol & " to column: " & sNewCol)

                        Else
                            WriteInfoLog("no column found :  " & sCol & " adding column: " & sNewCol)
                            curTable.Columns.Add(sNewCol)

                        End If

                    Catch dupEx As DuplicateNameException

                        ' The new name already belongs to another column, so the two names are
                        ' swapped through "temp". For example, with columns A and B and mapping
                        ' A→B, B becomes temp, A becomes B, and temp becomes A.
                        curTable.Columns(sNewCol).ColumnName = "temp"
                        curTable.Columns(sCol).ColumnName = sNewCol
                        curTable.Columns("temp").ColumnName = sCol
                    Catch ex2 As System.Exception
                        ' Other errors stop the pass unless continueonerror is "1"; in that case a
                        ' warning is logged and the next mapping is tried.
                        If GetSettings("continueonerror", "") <> "1" Then
                            Throw New System.Exception("error while changing column: " & sCol & " to new name: " & sNewCol & vbCrLf & ex2.ToString, ex2)

                        Else
                            WriteWarnLog("error while changing column: " & sCol & " to new name: " & sNewCol & vbCrLf & ex2.ToString)
                        End If

                    End Try
                End If
            End If

        Next

    End Sub
End Class
