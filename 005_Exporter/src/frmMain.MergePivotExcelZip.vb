' Joins a second DataTable into a first, spreads lookup rows into new pivot columns on a source
' table, converts an Excel workbook to delimited text through Excel automation, and gzips a file.
' MergeDataMulti finds matches either by FindRows on a DataView sorted by the key columns or, in
' select mode, by a per-row filter built with GetSqlFromRow. GeneratePivot collects each source
' row's matching values into scratch tables whose computed columns aggregate them, then copies the
' results into columns named "##" & map & "##" & name. saveExcelAsCsv stores the source and output
' paths in form-level fields. CompressFile relies on GzipBytes to replace a file with a .gz copy.
Imports System.IO
Imports GenericParsing
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Excel = Microsoft.Office.Interop.Excel


Partial Public Class frmMain
    Inherits Form


#Region "Variables"
#End Region

#Region "Functions"

    ''' <summary>
    ''' Each entry of colsToAddAfterJoin reads "source[target]": the text before "[" is the
    ''' JoinedTable column to read and the text inside the brackets is the column added to
    ''' FirstTable, so "Price[UnitPrice]" copies Price into UnitPrice. "[Name]" uses Name for both.
    ''' sKeyValues must match sKeyColumns by position, and a key value in quotes is a literal.
    ''' FirstTable is changed in place and returned.
    ''' </summary>
    Private Function MergeDataMulti(ByVal FirstTable As DataTable, ByVal JoinedTable As DataTable, ByVal colsToAddAfterJoin() As String, ByVal sKeyColumns() As String, ByVal sKeyValues() As String, Optional ByVal useSelect As Boolean = False) As DataTable
        ' The call counter is the suffix that keeps a target column unique when FirstTable already
        ' has a column of that name.
        iJoinNum = iJoinNum + 1
        Dim sJoinedCol As String
        Dim aJoinedCol(1000) As String
        Dim aColsToJoin(1000) As String
        Dim FirstRow As DataRow
        Dim JoinedView As DataView
        Dim MergedTable As New DataTable
        Dim sKeyString, sJoinColNameString As String
        Dim rows As Object()

        Dim index As Integer = 0

        For index = 0 To sKeyColumns.Length - 1
            sJoinColNameString = sJoinColNameString & sKeyColumns(index) & ","
            ' Reduces a key like "T[Id]" to "Id": start after "[" (index 1 + 1 = 2), length 5 - 1
            ' - 2 = 2.
            If sKeyValues(index).IndexOf("[") > -1 Then sKeyValues(index) = sKeyValues(index).Substring(sKeyValues(index).IndexOf("[") + 1, sKeyValues(index).Length - sKeyValues(index).IndexOf("[") - 2)
        Next
        ' Drops the trailing comma. With an empty sKeyColumns, LastIndexOf returns -1 and Remove
        ' throws, so at least one key column is needed.
        sJoinColNameString = sJoinColNameString.Remove(sJoinColNameString.LastIndexOf(","))

        sKeyString = sJoinColNameString
        ' The view's sort order is the key column order, which is why FindRows needs aSearch
        ' values in that same order.
        If Not useSelect Then JoinedView = New DataView(JoinedTable, "", sJoinColNameString, DataViewRowState.CurrentRows)

        For index = 0 To colsToAddAfterJoin.Length - 1
            Try
                ' Stops before the fixed-size name arrays overflow. This is not a
                ' DuplicateNameException, so it leaves the method.
                If index > aColsToJoin.Length - 1 = True Then
                    Throw New Exception("joined columns exceeded alllowed size. you can join up to 1000 columns")
                End If
                sJoinedCol = colsToAddAfterJoin(index).Replace(vbCrLf, "").Trim
                aColsToJoin(index) = sJoinedCol.Substring(sJoinedCol.IndexOf("[") + 1, sJoinedCol.Length - sJoinedCol.IndexOf("[") - 2)
                FirstTable.Columns.Add(aColsToJoin(index))
                If sJoinedCol.IndexOf("[") > 0 Then
                    aJoinedCol(index) = sJoinedCol.Substring(0, sJoinedCol.IndexOf("["))
                Else
                    aJoinedCol(index) = aColsToJoin(index)
                End If

            Catch ex As DuplicateNameException
                Try
                    sJoinedCol = colsToAddAfterJoin(index).Replace(vbCrLf, "").Trim
                    ' The target name already exists, so it is retried with the call number
                    ' appended, e.g. "UnitPrice_3".
                    aColsToJoin(index) = sJoinedCol.Substring(sJoinedCol.IndexOf("[") + 1, sJoinedCol.Length - sJoinedCol.IndexOf("[") - 2) & "_" & iJoinNum.ToString
                    FirstTable.Columns.Add(aColsToJoin(index))
                    If sJoinedCol.IndexOf("[") > 0 Then
                        aJoinedCol(index) = sJoinedCol.Substring(0, sJoinedCol.IndexOf("["))
                    Else
                        aJoinedCol(index) = aColsToJoin(index)
                    End If
                Catch ex2 As DuplicateNameException
                    ' The suffixed name also exists, so that existing column is reused as the
                    ' target.
                    If sJoinedCol.IndexOf("[") > 0 Then
                        aJoinedCol(index) = sJoinedCol.Substring(0, sJoinedCol.IndexOf("["))
                    Else
                        aJoinedCol(index) = aColsToJoin(index)
                    End If
                End Try
            End Try
        Next

        ' Clone copies the schema, including the columns just added, but no rows. MergedTable only
        ' holds the extra rows produced when one row has several matches.
        MergedTable = FirstTable.Clone()

        If GetSettings("case-sensitive", "") = "1" Then
            MergedTable.CaseSensitive = True
        End If
        Dim impossibleToMap As Boolean
        For Each FirstRow In FirstTable.Rows
            impossibleToMap = False
            Dim aSearch(sKeyValues.Length - 1) As String
            If Not useSelect Then
                For index = 0 To sKeyValues.Length - 1

                    ' A quoted key such as "'US'" loses its outer characters and is searched as
                    ' the literal "US" for every row.
                    If sKeyValues(index).IndexOf("'") > -1 Then
                        aSearch(index) = sKeyValues(index).Substring(1, sKeyValues(index).Length - 2)
                    Else
                        ' A DBNull key is written back to the source row as "". A blank key marks
                        ' the row as unmappable, so it gets no joined values even if FindRows
                        ' would match.
                        If IsDBNull(FirstRow(sKeyValues(index))) Then FirstRow(sKeyValues(index)) = ""
                        aSearch(index) = FirstRow(sKeyValues(index)).ToString.Trim
                        If aSearch(index) = "" Then impossibleToMap = True
                    End If
                Next
            End If

            If Not useSelect Then
                rows = JoinedView.FindRows(aSearch)
            Else
                ' In select mode, sKeyColumns holds filter text rather than column names. Its $$$
                ' placeholders are filled from the current row. A filter that fails, as a blank key
                ' can make it, matches nothing.
                sJoinColNameString = GetSqlFromRow(sKeyString, FirstRow)
                Try
                    rows = JoinedTable.Select(sJoinColNameString)
                Catch ex As Exception
                    rows = New Object() {}
                End Try

            End If

            ' Only the first match fills FirstRow itself. Each further match becomes an extra row.
            If rows.Length > 0 And (Not impossibleToMap) Then
                For index = 0 To colsToAddAfterJoin.Length - 1
                    FirstRow(aColsToJoin(index)) = rows(0)(aJoinedCol(index))
                Next
                'continue with the rest of joined functions...
                For i As Integer = 1 To rows.Length - 1
                    ' The copy also carries rows(0)'s joined values, which the loop below
                    ' overwrites with match i's values.
                    Dim newRow As DataRow = MergedTable.Rows.Add(FirstRow.ItemArray) 'copy first Row so that all of the existing app fields are brought along
                    For index = 0 To colsToAddAfterJoin.Length - 1
                        newRow(aColsToJoin(index)) = rows(i)(aJoinedCol(index))
                    Next
                Next
            Else
                ' Unmatched and unmappable rows get "" in every joined column rather than DBNull.
                ' In select mode impossibleToMap stays False, so only an empty result lands here.
                For index = 0 To colsToAddAfterJoin.Length - 1
                    FirstRow(aColsToJoin(index)) = ""
                Next
            End If
        Next
        ' Extra rows are appended only after the loop, because adding to FirstTable.Rows while For
        ' Each walks it would break the enumeration. They land at the end of the table, not next
        ' to their source row.
        For Each FirstRow In MergedTable.Rows
            FirstTable.Rows.Add(FirstRow.ItemArray)
        Next

        Return FirstTable

    End Function

    ''' <summary>
    ''' Splits on single spaces and replaces each word that starts with "$$$" with the value between
    ''' the first and last "$$$" markers, read as a column of row. "$$$'Code'$$$" gives the value
    ''' quoted with inner quotes doubled, so O'Neil becomes 'O''Neil'. "$$$Qty$$$" gives the raw
    ''' value. A placeholder must be one space-free word. Every word is rejoined with a trailing
    ''' space.
    ''' </summary>
    Private Function GetSqlFromRow(ByVal strSQL As String, ByVal row As DataRow) As String
        Dim sTmp As String
        Dim sb As New System.Text.StringBuilder
        Dim words As String()

        words = strSQL.Split(New Char() {" "c})

        Dim s As String
        For Each s In words

            If s.IndexOf("$$$") = 0 Then
                sTmp = s.Substring(3, s.LastIndexOf("$$$") - 3)
                WriteDebugLog(sTmp)
                If sTmp.IndexOf("'") = 0 Then
                    sTmp = sTmp.Substring(1, sTmp.Length - 2)
                    Try
                        ' DBNull becomes "". A column that is not in the row raises an exception
                        ' naming it.
                        sTmp = IIf((IsDBNull(row.Item(sTmp))), "", row.Item(sTmp).ToString)
                    Catch ex As Exception
                        Throw New Exception("The column: " & sTmp & " Does not exist!", ex)
                    End Try
                    sTmp = sTmp.Replace("'", "''")
                    sTmp = "'" & sTmp & "'"
                Else
                    Try
                        sTmp = IIf((IsDBNull(row.Item(sTmp))), "", row.Item(sTmp).ToString)
                    Catch ex As Exception
                        Throw New Exception("The column: " & sTmp & " Does not exist!", ex)
                    End Try

                End If

                sb.Append(sTmp)
            Else
                sb.Append(s)
            End If
            sb.Append(" "c)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' For each tblSource row, the tblPivot rows matching the keys are grouped by pivot name. That
    ''' name is the colPivotColumn value of each match, or a fixed label when colPivotColumn is
    ''' quoted. Each name gets one column per function, e.g. map "blank", name "Q1", functions
    ''' {"Sum","top"} give "##blank##Q1_Sum" and "##blank##Q1". tblSource gains these columns and is
    ''' returned.
    ''' </summary>
    Private Function GeneratePivot(ByVal tblSource As DataTable, ByVal tblPivot As DataTable, ByVal sKeyColumns() As String, ByVal sKeyValues() As String, ByVal colPivotColumn As String, ByVal colPivotValues As String, ByVal pivotFunc() As String, ByVal sPivotMap As String) As DataTable
        Dim pivotCount As New Collection

        Dim sname, pivotName, pivotValue As String

        Dim sourceRow As DataRow
        Dim view As DataView
        Dim sBlank As String
        ' In text mode, missing values become ""; otherwise they become "0" so numeric columns
        ' stay filled.
        If GetSettings("pivot_text", "") = "1" Then
            sBlank = ""
        Else
            sBlank = "0"
        End If

        Dim sKeyString As String
        For index = 0 To sKeyValues.Length - 1
            If sKeyValues(index).IndexOf("[") > -1 Then sKeyValues(index) = sKeyValues(index).Substring(sKeyValues(index).IndexOf("[") + 1, sKeyValues(index).Length - sKeyValues(index).IndexOf("[") - 2)
        Next

        ' An empty map name would give column prefixes of "####", so "blank" is used instead.
        If sPivotMap = "" Then sPivotMap = "blank"

        'is static column - add group column
        If colPivotColumn.IndexOf("'") = 0 Then
            tblPivot.Columns.Add("group")
        End If
        For index = 0 To sKeyColumns.Length - 1
            sKeyString = sKeyString & sKeyColumns(index) & ","
        Next

        sKeyString = sKeyString.Remove(sKeyString.LastIndexOf(","))
        ' The view is sorted by the key columns so that FindRows can take searchString in the same
        ' order, which means sKeyColumns and sKeyValues must line up.
        view = New DataView(tblPivot, "", sKeyString, DataViewRowState.CurrentRows)


        For Each sourceRow In tblSource.Rows
            Dim impossibleToMap As Boolean = False
            Dim searchString(sKeyValues.Length - 1) As String
            For index = 0 To sKeyValues.Length - 1
                If sKeyValues(index).IndexOf("'") > -1 Then
                    searchString(index) = sKeyValues(index).Substring(1, sKeyValues(index).Length - 2)
                Else
                    ' Same key rules as MergeDataMulti: quoted values are literals, and a null or
                    ' blank source key skips the row and writes "" back into it.
                    If IsDBNull(sourceRow(sKeyValues(index))) Then sourceRow(sKeyValues(index)) = ""
                    searchString(index) = sourceRow(sKeyValues(index))
                    If searchString(index) = "" Then impossibleToMap = True
                End If
            Next
            Dim rows As DataRowView() = view.FindRows(searchString)
            If rows.Length > 0 And (Not impossibleToMap) Then
                'this map func we generate line for each unique col.
                Dim pivotTables As New Collection
                Dim pivotMAP As New Collection

                Dim lineNum As Integer = 0
                Dim currentRow As Integer = 0
                For currentRow = 0 To rows.Length - 1
                    ' With a quoted pivot column in text mode, each match gets its own numbered
                    ' name, so three matches for 'Note' fill "Note _1", "Note _2" and "Note _3"
                    ' rather than being aggregated.
                    If colPivotColumn.IndexOf("'") = 0 AndAlso GetSettings("pivot_text", "") = "1" Then
                        lineNum = lineNum + 1
                        pivotName = colPivotColumn.Substring(1, colPivotColumn.Length - 2) & " _" & lineNum.ToString
                    ElseIf colPivotColumn.IndexOf("'") = 0 Then
                        pivotName = colPivotColumn.Substring(1, colPivotColumn.Length - 2)
                    Else
                        If Not IsDBNull(rows(currentRow).Item(colPivotColumn)) Then
                            pivotName = rows(currentRow).Item(colPivotColumn)
                        Else
                            pivotName = "null_column_value"
                        End If
                    End If

                    'add column to src table with the name of pivot value
                    If Not pivotCount.Contains(pivotName) Then
                        For Each func In pivotFunc
                            If func.ToLower = "top" Then
                                ' tblSource may already hold the column from an earlier call,
                                ' because pivotCount only knows the names seen in this call.
                                If Not (tblSource.Columns.Contains("##" & sPivotMap & "##" & pivotName)) Then
                                    tblSource.Columns.Add("##" & sPivotMap & "##" & pivotName)
                                End If
                            Else
                                If Not (tblSource.Columns.Contains("##" & sPivotMap & "##" & pivotName & "_" & func)) Then
                                    tblSource.Columns.Add("##" & sPivotMap & "##" & pivotName & "_" & func)
                                End If
                            End If
                        Next
                        pivotCount.Add(pivotName, pivotName)
                    End If

                    Dim currentTable As DataTable
                    If Not pivotMAP.Contains(pivotName) Then
                        Dim tmpTable As DataTable = New DataTable(pivotName)

                        If GetSettings("pivot_text", "") = "1" Then
                            tmpTable.Columns.Add("pivotValues", GetType(String))
                        Else
                            ' In numeric mode, values are stored as Decimal so that the aggregate
                            ' expressions compute numbers.
                            tmpTable.Columns.Add("pivotValues", GetType(Decimal))
                        End If

                        For Each func In pivotFunc
                            If func.ToLower <> "top" Then
                                Dim colTmp As DataColumn = New DataColumn
                                With colTmp
                                    .DataType = GetType(Decimal)
                                    .ColumnName = func & "Col"
                                    ' An aggregate expression such as "Sum(pivotValues)" covers
                                    ' every row of tmpTable and shows the same total on each row,
                                    ' which is why only row 0 is read later. pivotFunc entries
                                    ' other than "top" must be DataColumn aggregate names such as
                                    ' Sum, Avg, Min, Max or Count.
                                    .Expression = func & "(pivotValues)"
                                End With
                                tmpTable.Columns.Add(colTmp)
                            End If
                        Next
                        pivotTables.Add(tmpTable, pivotName)
                        currentTable = tmpTable
                        pivotMAP.Add(pivotName, pivotName)
                    Else
                        currentTable = pivotTables.Item(pivotName)
                    End If


                    Try
                        ' An empty result, or an error while evaluating, stores the blank value
                        ' instead.
                        pivotValue = GetExpressionValue(colPivotValues, rows(currentRow).Row)
                        If pivotValue = "" Then pivotValue = sBlank
                    Catch ex As Exception
                        pivotValue = sBlank
                    End Try

                    Dim pvRow As DataRow = currentTable.NewRow()
                    pvRow("pivotValues") = pivotValue

                    currentTable.Rows.Add(pvRow)

                Next
                For Each dt As DataTable In pivotTables
                    'generate piv. value per line...
                    For f = 0 To pivotFunc.Length - 1
                        sname = dt.TableName
                        If pivotFunc(f).ToLower = "top" Then
                            ' "top" takes the first collected value, i.e. from the first matching
                            ' row in the view's key order.
                            If Not IsDBNull(dt.Rows(0).Item("pivotValues")) Then
                                sourceRow.Item("##" & sPivotMap & "##" & sname) = dt.Rows(0).Item("pivotValues")
                            Else
                                sourceRow.Item("##" & sPivotMap & "##" & sname) = sBlank
                            End If
                        Else
                            If Not IsDBNull(dt.Rows(0).Item(pivotFunc(f) & "Col")) Then
                                sourceRow.Item("##" & sPivotMap & "##" & sname & "_" & pivotFunc(f)) = dt.Rows(0).Item(pivotFunc(f) & "Col")
                            Else
                                sourceRow.Item("##" & sPivotMap & "##" & sname & "_" & pivotFunc(f)) = sBlank
                            End If
                        End If
                    Next
                Next
            End If

        Next


        ' A second pass fills DBNull in every pivot column with the blank value. This covers
        ' source rows with no match and rows whose matches lacked some pivot name. Collection
        ' indexes start at 1.
        For Each sourceRow In tblSource.Rows
            For i As Integer = 1 To pivotCount.Count

                For y = 0 To pivotFunc.Length - 1
                    If pivotFunc(y).ToLower = "top" Then
                        If IsDBNull(sourceRow.Item("##" & sPivotMap & "##" & pivotCount(i))) Then sourceRow.Item("##" & sPivotMap & "##" & pivotCount(i)) = sBlank
                    Else
                        If IsDBNull(sourceRow.Item("##" & sPivotMap & "##" & pivotCount(i) & "_" & pivotFunc(y))) Then sourceRow.Item("##" & sPivotMap & "##" & pivotCount(i) & "_" & pivotFunc(y)) = sBlank
                    End If

                Next

            Next
        Next
        Return tblSource

    End Function

    ''' <summary>
    ''' Excel runs under en-US culture, which is restored only after a successful save. If Open
    ''' reports that the file could not be found, the path is retried relative to the application
    ''' base directory.
    ''' </summary>
    Private Function saveExcelAsCsv(ByVal ExcelFileName As String)


        Dim prevCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim xlApp As New Excel.Application
        xlApp.Visible = False
        xlApp.DisplayAlerts = False

        Dim wkBk As Excel.Workbook
        Try
            wkBk = xlApp.Workbooks.Open(ExcelFileName)
        Catch ex As Exception
            If ex.Message.Contains("could not be found") Then
                ExcelFileName = AppDomain.CurrentDomain.BaseDirectory & ExcelFileName
                wkBk = xlApp.Workbooks.Open(ExcelFileName)
            Else
                Throw
            End If
        End Try

        sExcelFileDelelete = ExcelFileName
        ' The output name is the full source name, extension included, followed by a sortable
        ' timestamp with "T" replaced by "_" and colons removed, then ".csv".
        Dim newExcelCSV = ExcelFileName & Date.Now.ToString("s").Replace("T", "_").Replace(":", "") & ".csv"
        sExcelCSVDelelete = newExcelCSV

        ' A comma delimiter ("44", or empty as the reader takes it) saves comma-separated text. Any
        ' other value saves tab-delimited text under the same .csv name.
        If GetDelimeter(GetSettings("delim", "")) = "," Then
            wkBk.SaveAs(newExcelCSV, Excel.XlFileFormat.xlCSVWindows)
        Else
            wkBk.SaveAs(newExcelCSV, Excel.XlFileFormat.xlTextWindows)


        End If

        xlApp.DisplayAlerts = False

        ' After SaveAs the workbook refers to the new text file, so saving on close writes to that
        ' file and not to the source.
        wkBk.Close(True)
        xlApp.Quit()

        wkBk = Nothing
        xlApp = Nothing

        System.Threading.Thread.CurrentThread.CurrentCulture = prevCulture


        Return newExcelCSV
    End Function

    ''' <summary>
    ''' Writes file + ".gz", deletes the original and returns the new path. On any error it returns
    ''' text starting "Compression Error:" instead of throwing, so callers must test for that
    ''' prefix. The ByRef argument is not changed.
    ''' </summary>
    Public Function CompressFile(ByRef file As String) As String

        Try
            Dim uncompressed As Byte() = System.IO.File.ReadAllBytes(file)
            Dim compressed As Byte() = GzipBytes(uncompressed)
            System.IO.File.WriteAllBytes(file + ".gz", compressed)
            System.IO.File.Delete(file)
            Return file + ".gz"
        Catch ex As Exception
            Return "Compression Error: " + ex.ToString()
        End Try
    End Function


    Public Function GzipBytes(ByVal source As Byte()) As Byte()

        Dim ms As New MemoryStream
        ' leaveOpen True keeps ms usable after the gzip stream closes. Closing it first is what
        ' flushes the compressed tail into ms.
        Dim compressedzipStream As New System.IO.Compression.GZipStream(ms, IO.Compression.CompressionMode.Compress, True)
        compressedzipStream.Write(source, 0, source.Length)
        compressedzipStream.Close()
        ' Rewinds to the start so that the read copies the whole compressed buffer.
        ms.Position = 0
        Dim compressed As Byte() = New Byte(CInt(ms.Length) - 1) {}
        ms.Read(compressed, 0, compressed.Length)
        ms.Close()
        Return compressed
    End Function
#End Region

End Class
