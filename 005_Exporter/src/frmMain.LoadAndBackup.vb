' Loads a delimited, fixed-width or Excel-converted input file into the shared table curTable
' through a GenericParsing adapter configured from settings keys such as delim, fixed_cols,
' headers, skipstart, skipend, text_qualifier_in and maxbuffer. LoadToTable either reads the whole
' file at once or reads it in batches of rowbulks rows, adding date, expression and join columns
' and applying the filter setting before it copies rows into curTable. RemoveRestOfColumns needs
' curTable to be loaded, calls LoadToTable when it is empty, and records in RemoveCols the columns
' that have no mapping. After an upload, HandleFileAfterUpload copies the source into a backup
' folder, removes old backups and deletes the source and any Excel intermediates.
Imports System.IO
Imports System.Text
Imports GenericParsing

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declerations"

    ''' <summary>
    ''' Set at the end of LoadToTable to the number of rows in curTable.
    ''' </summary>
    Dim totalRows As Integer
    ''' <summary>
    ''' When not empty, HandleFileAfterUpload deletes this path after it deletes the source; the
    ''' next field is handled the same way.
    ''' </summary>
    Dim sExcelFileDelelete As String
    Dim sExcelCSVDelelete As String
#End Region
    ''' <summary>
    ''' Rebuilds RemoveCols as the names of curTable columns that do not appear in the mapping
    ''' table's "new" column. The mappings come from pChangerTable when running from the web
    ''' service, and otherwise from the table named CurrentFile in strPath\changer.xml. sFile is
    ''' used only when curTable has no rows yet.
    ''' </summary>
    Private Sub RemoveRestOfColumns(sFile As String, bToRemove As Boolean)

        Dim dsChanger As New DataSet()
        Dim mappings As DataTable
        If RunFromWebService Then
            mappings = pChangerTable
        Else
            dsChanger.ReadXml(strPath & "\changer.xml")
            mappings = dsChanger.Tables(CurrentFile)
        End If
        If curTable.Rows.Count = 0 Then LoadToTable(sFile)

        Dim unmappedCols As New Collection
        ' Sorting the view on "new" lets Find search that column, and Find returns -1 when there
        ' is no match. For example, if curTable has columns A, B and C and the mappings list A and
        ' C, then only B ends up in RemoveCols.
        Dim dvMapping As New DataView(mappings, "", "new", DataViewRowState.CurrentRows)
        For Each curCol As DataColumn In curTable.Columns
            Dim bIsMapped As Boolean = False
            Dim iRow As Integer = dvMapping.Find(curCol.ColumnName)
            If iRow > -1 Then
                bIsMapped = True
            End If
            If Not bIsMapped Then
                unmappedCols.Add(curCol, curCol.ColumnName)
            End If

        Next

        RemoveCols = New Collection


        For Each item In unmappedCols
            ' Each name is added inside its own Try, so a failed Add is logged and the remaining
            ' columns are still processed.
            Try
                RemoveCols.Add(DirectCast(item, System.Data.DataColumn).ColumnName)
            Catch ex As Exception
                Me.WriteErrorLog(ex.ToString)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Hides and disposes the tray icon before End stops the process, so the icon does not linger
    ''' in the notification area.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        NotifyIcon1.Visible = False
        NotifyIcon1.Dispose()
        End
    End Sub

    ''' <summary>
    ''' Unless isFullPath is set, sFile is joined to strPath by plain concatenation, so one of the
    ''' two must supply the separator. Any exception goes to log.Error and skips the steps after it.
    ''' </summary>
    Private Sub HandleFileAfterUpload(sFile As String, bckUpName As String, isFullPath As Boolean)
        Try
            If Not isFullPath Then
                sFile = strPath & sFile
            End If
            If pBackupFolderName = "" = False Then
                Me.WriteDebugLog("writing backup file ...from file: " & sFile & " to file: " & GetFilePath(pBackupFolderName) & "\" & bckUpName)
                If GetSettings("keepsource", "") = "1" = False And Not RunFromWebService Then
                    If Directory.Exists(GetFilePath(pBackupFolderName)) = False Then
                        Directory.CreateDirectory(GetFilePath(pBackupFolderName))
                    End If
                    ' The copy overwrites a backup of the same name. The source is deleted further
                    ' down only after this copy has succeeded.
                    File.Copy(sFile, GetFilePath(pBackupFolderName) & "\" & bckUpName, True)
                    Dim dInfo As New DirectoryInfo(GetFilePath(pBackupFolderName))
                    Dim bdays As Integer
                    ' backupdays defaults to 7 when it is unset.
                    If GetSettings("backupdays", "") = "" = False Then
                        bdays = GetSettings("backupdays", "")
                    Else
                        bdays = 7
                    End If
                    For Each fFile As FileInfo In dInfo.GetFiles()
                        ' TimeSpan.Days counts whole days only. With bdays = 7, a file that is 7
                        ' days and 23 hours old is kept, and one that is 8 days old is deleted.
                        ' Every file in the backup folder is checked.
                        If Now.Subtract(fFile.CreationTime).Days > bdays Then
                            fFile.Delete()
                        End If
                    Next
                    Me.WriteDebugLog("deleting file ....." & sFile)
                    File.Delete(sFile)
                    If sExcelFileDelelete = "" = False Then
                        File.Delete(sExcelFileDelelete)
                    End If
                    If sExcelCSVDelelete = "" = False Then
                        File.Delete(sExcelCSVDelelete)
                    End If
                End If
            End If
        Catch ex As Exception
            log.Error(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the parsed DataTable without touching curTable. The extension is taken from the last
    ''' dot, so filename must contain one. The comparison is case-sensitive: ".xls" and ".xlsx" are
    ''' converted to CSV first, but ".XLS" is not.
    ''' </summary>
    Private Function ReadFileDelim(ByVal filename As String)
        Dim gpAdapter1 As New GenericParsing.GenericParserAdapter

        Dim sExt As String = filename.Substring(filename.LastIndexOf("."), filename.Length - filename.LastIndexOf("."))

        If sExt = ".xls" Or sExt = ".xlsx" Then
            filename = saveExcelAsCsv(filename)
        End If


        ' Without encoding-in, desktop runs use the system default code page and web-service runs
        ' use UTF-8. Otherwise the setting is passed to Encoding.GetEncoding as an encoding name.
        If GetSettings("encoding-in", "") = "" Then
            If Not RunFromWebService Then
                selectedEncoding = Encoding.Default()
            Else
                selectedEncoding = Encoding.UTF8
            End If
        Else
            selectedEncoding = Encoding.GetEncoding(GetSettings("encoding-in", ""))
        End If

        gpAdapter1.SetDataSource(filename, selectedEncoding)

        ' fixed_cols overrides delim. A value of "5,10,3" becomes the width array {5,10,3}, which
        ' grows by one element for each entry.
        If GetSettings("fixed_cols", "").Replace(vbCrLf, "").Trim <> "" Then
            Dim sArr() As String = GetSettings("fixed_cols", "").Split(",")
            Dim fInt As Integer = 0
            Dim fArr() As Integer

            For Each sItem As String In sArr
                fInt = fInt + 1
                Array.Resize(fArr, fInt)
                fArr(fInt - 1) = CInt(sItem)
            Next

            gpAdapter1.ColumnWidths = fArr

        Else

            gpAdapter1.ColumnDelimiter = Me.GetDelimeter(GetSettings("delim", ""))

        End If

        gpAdapter1.TrimResults = True

        ' Headers are assumed unless the headers setting is exactly "0".
        gpAdapter1.FirstRowHasHeader = CType(IIf(GetSettings("headers", "") = "0", Boolean.FalseString, Boolean.TrueString), Boolean)

        If (GetSettings("maxbuffer", "")) <> "" Then
            gpAdapter1.MaxBufferSize = GetSettings("maxbuffer", "")
        End If

        If (GetSettings("skipend", "")) <> "" Then
            gpAdapter1.SkipEndingDataRows = GetSettings("skipend", "")
        End If

        If GetSettings("skipstart", "") <> "" Then
            gpAdapter1.SkipStartingDataRows = CInt(GetSettings("skipstart", ""))
        End If

        ' An empty setting means a double quote. The literal word null is handled apart from other
        ' text, and any other value goes through GetQualifier.
        If GetSettings("text_qualifier_in", "") = "" Then
            gpAdapter1.TextQualifier = ControlChars.Quote
        Else
            If GetSettings("text_qualifier_in", "") = "null" Then
                gpAdapter1.TextQualifier = CChar("")
            Else
                gpAdapter1.TextQualifier = Me.GetQualifier(GetSettings("text_qualifier_in", ""))
            End If
        End If

        Return gpAdapter1.GetDataTable()
    End Function


    ''' <summary>
    ''' A numeric setting is read as a character code, so "9" gives a tab. An empty setting gives a
    ''' comma, and any other text is used as it is.
    ''' </summary>
    Private Function GetDelimeter(ByVal strDelim As String) As String
        If IsNumeric(strDelim) Then
            Return Chr(CInt(strDelim))

        Else
            If strDelim = "" Then
                Return ","
            End If
            Return strDelim
        End If
    End Function

    ''' <summary>
    ''' Same numeric rule as GetDelimeter, so "39" gives an apostrophe. There is no default for
    ''' empty input; callers handle that case before calling.
    ''' </summary>
    Private Function GetQualifier(ByVal strQualifier As String) As String

        If IsNumeric(strQualifier) Then
            Return Chr(CInt(strQualifier))

        Else
            Return strQualifier

        End If
    End Function

    ''' <summary>
    ''' Fills curTable and totalRows using one of three paths: batches when rowbulks &gt; 0, a
    ''' filtered full read when bFilter is set, and a direct read otherwise. Unlike ReadFileDelim,
    ''' it always defaults to Encoding.Default, does no Excel conversion, and also supports
    ''' linenumber and commentchar.
    ''' </summary>
    Private Sub LoadToTable(ByVal filename As Object)

        Me.WriteInfoLog("starting to load data....")

        Dim dttemp As New DataTable
        Dim bJoin As Boolean = CType(IIf(GetSettings("join", "") = "1", True, False), Boolean)
        Dim iBulk As Integer = 0
        If GetSettings("rowbulks", "") <> "" Then
            iBulk = GetSettings("rowbulks", "")
        End If
        Dim gpAdapter1 As New GenericParsing.GenericParserAdapter
        If GetSettings("encoding-in", "") = "" Then
            selectedEncoding = Encoding.Default()
        Else
            selectedEncoding = Encoding.GetEncoding(GetSettings("encoding-in", ""))
        End If

        If GetSettings("linenumber", "") = "1" Then
            gpAdapter1.IncludeFileLineNumber = True
        End If

        Dim commentChar As String = GetSettings("commentchar", "")

        ' A numeric commentchar is a character code. For other text, CType keeps only its first
        ' character. An empty setting leaves the adapter with no comment character.
        If commentChar = "" = False Then
            If IsNumeric(commentChar) Then
                gpAdapter1.CommentCharacter = Chr(CInt(commentChar))
            Else
                gpAdapter1.CommentCharacter = CType(commentChar, Char)
            End If
        Else
            gpAdapter1.CommentCharacter = Nothing
        End If


        gpAdapter1.SetDataSource(CType(filename, String), selectedEncoding)

        If GetSettings("fixed_cols", "").Replace(vbCrLf, "").Trim <> "" Then
            Dim sArr() As String = GetSettings("fixed_cols", "").Split(",")
            Dim fInt As Integer = 0
            Dim fArr() As Integer

            For Each sItem As String In sArr
                fInt = fInt + 1
                Array.Resize(fArr, fInt)
                fArr(fInt - 1) = CInt(sItem)
            Next

            gpAdapter1.ColumnWidths = fArr

        Else

            gpAdapter1.ColumnDelimiter = Me.GetDelimeter(GetSettings("delim", ""))

        End If

        gpAdapter1.TrimResults = True

        gpAdapter1.FirstRowHasHeader = CType(IIf(GetSettings("headers", "") = "0", Boolean.FalseString, Boolean.TrueString), Boolean)


        If GetSettings("skipend", "") <> "" Then
            gpAdapter1.SkipEndingDataRows = CInt(GetSettings("skipend", ""))
        End If

        If GetSettings("skipstart", "") <> "" Then
            gpAdapter1.SkipStartingDataRows = CInt(GetSettings("skipstart", ""))
        End If

        If GetSettings("text_qualifier_in", "") = "" Then
            gpAdapter1.TextQualifier = ControlChars.Quote
        Else
            If GetSettings("text_qualifier_in", "") = "null" Then
                gpAdapter1.TextQualifier = CChar("")
            Else
                gpAdapter1.TextQualifier = CType(GetQualifier(GetSettings("text_qualifier_in", "")), Char)
            End If
        End If

        If (GetSettings("maxbuffer", "")) <> "" Then
            gpAdapter1.MaxBufferSize = CInt(GetSettings("maxbuffer", ""))
        End If

        ' Batch mode. Each pass reads at most iBulk rows, adds the configured extra columns,
        ' filters them, and appends the matching rows to curTable.
        If iBulk > 0 Then
            gpAdapter1.MaxRows = iBulk
            dttemp = gpAdapter1.GetDataTable()
            If GetSettings("add_nowdate", "").Trim = "1" Then
                AddNowDate(dttemp)
            End If
            If GetSettings("case-sensitive", "") = "1" Then
                dttemp.CaseSensitive = True
            End If
            If GetSettings("expfirst", "") = "1" Then
                AddExpColumns(dttemp, True)
            End If
            If bJoin Then
                JoinDataTables(dttemp, pJoinTable, Nothing)
            End If
            ' curTable takes its schema from the first batch, including the added columns. The
            ' copy loops then address columns by name, so every later batch must produce the same
            ' column names.
            curTable = dttemp.Clone
            ' The batch offset starts from whatever skip count the adapter already holds, which is
            ' skipstart when that is set.
            Dim iSkipRows As Integer = gpAdapter1.SkipStartingDataRows
            While dttemp.Rows.Count > 0


                Dim pv As DataView = dttemp.DefaultView
                ' The filter is applied to each batch separately. Any batch with no matching rows
                ' throws and ends the whole load, even when other batches would match.
                pv.RowFilter = GetSettings("filter", "")

                If pv.Count = 0 Then
                    Throw New Exception("Filter retutned 0 rows!" & vbCrLf & "the filter is:" & GetSettings("filter", ""))
                End If

                For Each row2copy As DataRowView In pv
                    Dim newRow As DataRow = curTable.Rows.Add()

                    For Each ddc As DataColumn In curTable.Columns
                        ' Read-only columns are skipped, which covers expression columns, because
                        ' setting DataColumn.Expression makes a column read-only. curTable
                        ' therefore recalculates those values from its own copy of the expression.
                        If Not ddc.ReadOnly Then
                            newRow(ddc.ColumnName) = row2copy.Row(ddc.ColumnName)
                        End If

                    Next
                Next

                ' The adapter is pointed at the file again and reconfigured before each further
                ' batch; each batch gets the date, expression and join columns the first one got.
                gpAdapter1.SetDataSource(CType(filename, String), selectedEncoding)

                If GetSettings("fixed_cols", "").Replace(vbCrLf, "").Trim <> "" Then
                    Dim sArr() As String = GetSettings("fixed_cols", "").Split(",")
                    Dim fInt As Integer = 0
                    Dim fArr() As Integer

                    For Each sItem As String In sArr
                        fInt = fInt + 1
                        Array.Resize(fArr, fInt)
                        fArr(fInt - 1) = CInt(sItem)
                    Next

                    gpAdapter1.ColumnWidths = fArr

                Else

                    gpAdapter1.ColumnDelimiter = Me.GetDelimeter(GetSettings("delim", ""))

                End If


                gpAdapter1.FirstRowHasHeader = CType(IIf(GetSettings("headers", "") = "0", Boolean.FalseString, Boolean.TrueString), Boolean)


                If (GetSettings("maxbuffer", "")) <> "" Then
                    gpAdapter1.MaxBufferSize = CInt(GetSettings("maxbuffer", ""))
                End If

                ' The qualifier is reset to a double quote before the settings are applied again,
                ' so a later batch never keeps a value left over from an earlier one.
                gpAdapter1.TextQualifier = """"c
                If GetSettings("text_qualifier_in", "") = "" Then
                    gpAdapter1.TextQualifier = """"c
                Else
                    If GetSettings("text_qualifier_in", "") = "null" Then
                        gpAdapter1.TextQualifier = CType("", Char)
                    Else
                        gpAdapter1.TextQualifier = CType(GetQualifier(GetSettings("text_qualifier_in", "")), Char)
                    End If
                End If

                ' Later batches skip skipstart and every row already read. With rowbulks=1000 the
                ' second pass skips 1000 and reads 1000, the third skips 2000, and so on. The loop ends when a
                ' read returns no rows.
                gpAdapter1.MaxRows = iBulk
                iSkipRows = iSkipRows + iBulk
                gpAdapter1.SkipStartingDataRows = iSkipRows


                ' The loop test looks at the raw row count of this batch, taken before filtering,
                ' so a batch whose rows all fail the filter still reaches the throw above.
                dttemp = gpAdapter1.GetDataTable()
                If GetSettings("add_nowdate", "").Trim = "1" Then
                    AddNowDate(dttemp)
                End If
                If GetSettings("case-sensitive", "") = "1" Then
                    dttemp.CaseSensitive = True
                End If
                If GetSettings("expfirst", "") = "1" Then
                    AddExpColumns(dttemp, True)
                End If
                If bJoin Then
                    JoinDataTables(dttemp, pJoinTable, Nothing)
                End If

            End While
        Else
            ' Reads the whole file at once, then copies only the rows that match the filter into a
            ' clone of its schema.
            If bFilter Then
                dttemp = gpAdapter1.GetDataTable()
                If GetSettings("add_nowdate", "").Trim = "1" Then
                    AddNowDate(dttemp)
                End If
                If GetSettings("case-sensitive", "") = "1" Then
                    dttemp.CaseSensitive = True
                End If
                If GetSettings("expfirst", "") = "1" Then
                    AddExpColumns(dttemp, True)
                End If
                If bJoin Then
                    JoinDataTables(dttemp, pJoinTable, Nothing)
                End If
                curTable = dttemp.Clone
                ' CaseSensitive is set on curTable itself so that string comparisons in later
                ' filters and lookups on curTable follow the setting.
                If GetSettings("case-sensitive", "") = "1" Then
                    curTable.CaseSensitive = True
                End If
                Dim pv As DataView = dttemp.DefaultView
                pv.RowFilter = GetSettings("filter", "")

                If pv.Count = 0 Then
                    Throw New Exception("Filter retutned 0 rows!" & vbCrLf & "the filter is:" & GetSettings("filter", ""))
                End If

                For Each row2copy As DataRowView In pv
                    Dim newRow As DataRow = curTable.Rows.Add()

                    For Each column As DataColumn In curTable.Columns
                        If Not column.ReadOnly Then
                            newRow(column.ColumnName) = row2copy.Row(column.ColumnName)
                        End If
                    Next
                Next

            Else
                ' With no filter, the parsed table becomes curTable directly, with no cloning or
                ' row copying.
                curTable = gpAdapter1.GetDataTable()
                If GetSettings("add_nowdate", "").Trim = "1" Then
                    AddNowDate(curTable)
                End If
                If GetSettings("case-sensitive", "") = "1" Then
                    curTable.CaseSensitive = True
                End If
                If GetSettings("expfirst", "") = "1" Then

                    AddExpColumns(curTable, True)
                End If
                If bJoin Then
                    JoinDataTables(curTable, pJoinTable, Nothing)
                End If
            End If
        End If
        Me.WriteInfoLog("finished loading data")
        Me.totalRows = curTable.Rows.Count

    End Sub

    ''' <summary>
    ''' Returns True after writing the entry. On any exception, including a failure to register a
    ''' new source, which usually needs administrative rights, it returns False and the exception is
    ''' not passed on.
    ''' </summary>
    Public Function WriteToEventLog(ByVal entry As String, Optional ByVal appName As String = "BELLATRO", Optional ByVal eventType As EventLogEntryType = EventLogEntryType.Error, Optional ByVal logName As String = "ConExporter") As Boolean
        Dim objEventLog As New EventLog()
        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists(appName) Then
                EventLog.CreateEventSource(appName, logName)
            End If
            objEventLog.Source = appName
            objEventLog.WriteEntry(entry, eventType)
            Return True
        Catch Ex As Exception
            Return False
        End Try
    End Function

End Class
