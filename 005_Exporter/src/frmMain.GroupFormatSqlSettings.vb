' Reshapes and formats the exporter's working table curTable, and supplies the settings and query
' results that drive it. GetSettings is the shared lookup used by most methods here; on the
' desktop it reads app config, then MainSettings.xml, then GeneralSettings.xml, and caches the XML
' files in the form's fields. GetDataTable runs a query over SqlClient or ODBC and can narrow the
' result with a row filter. ColsToRows turns columns into rows, AddGroupByFunc writes a per-group
' aggregate into func_new_col by calling GetExpressionValue for each row, and AddFormatColumns
' rewrites column values as dates, numbers or letter case. GetFilePath turns a configured path
' into an absolute one.
Imports GPCommon.Main
Imports GenericParsing
Imports System.IO
Imports System.Data.Odbc
Imports Pepperi.SDK.DataObjects
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports GPCommon

Partial Public Class frmMain
    Inherits Form


    ''' <summary>
    ''' Caches for GetSettings: the MainSettings.xml table named by CurrentFile and the first
    ''' GeneralSettings.xml table, each with a view sorted on key so Find can locate a key. They are
    ''' filled on the first desktop lookup and kept afterwards, so a later change of CurrentFile
    ''' does not reload them.
    ''' </summary>
    Private dtSettings As DataTable
    Private dvSettings As DataView
    Private dsGeneral As DataSet
    Private dtGeneral As DataTable
    Private dvGeneral As DataView


    ''' <summary>
    ''' Groups curTable by the columns in func_groupby_cols and applies group_func to the func_col
    ''' expression across each group. The result is written to every row of the group in
    ''' func_new_col.
    ''' </summary>
    Private Sub AddGroupByFunc()
        Try
            WriteInfoLog("Adding group by function...")

            Dim sGroups As String = GetSettings("func_groupby_cols")
            Dim sFuncCol As String = GetSettings("func_col")
            Dim dvOrg As DataView
            Dim doneGroups As New Collection


            ' The view is sorted by the same column list that the key array below is built from,
            ' so FindRows can match the values in that order.
            dvOrg = New DataView(curTable, "", sGroups, DataViewRowState.CurrentRows)

            If (Not curTable.Columns.Contains("func_new_col")) Then
                curTable.Columns.Add("func_new_col")
            End If


            ' Every row is visited, but a group is calculated only at its first row; doneGroups
            ' makes later rows of the same group skip the work.
            For Each drOrg As DataRow In curTable.Rows

                Dim arrGroups As String() = sGroups.Split(",")
                ' Object keys: rows holding null in a group column form one group.
                Dim arrKeys(arrGroups.Length - 1) As Object
                Dim sFilter As String = ""
                Dim sSeparator As String = ""


                For iGroups As Integer = 0 To arrGroups.Length - 1
                    arrGroups(iGroups) = arrGroups(iGroups).Trim()

                    If (arrGroups(iGroups).IndexOf("[") > -1) Then
                        ' Keeps the text between the first "[" and the last character, so
                        ' "[Customer]" becomes "Customer".
                        arrGroups(iGroups) = arrGroups(iGroups).Substring(arrGroups(iGroups).IndexOf("[") + 1, (arrGroups(iGroups).Length - arrGroups(iGroups).IndexOf("[") - 2))
                    End If

                    ' Builds the text key for doneGroups, e.g. Customer=A and Item=5 give "A,5",
                    ' while arrKeys holds the raw values for FindRows.
                    sFilter += sSeparator
                    sFilter += drOrg(arrGroups(iGroups))
                    arrKeys(iGroups) = drOrg(arrGroups(iGroups))

                    sSeparator = ","
                Next

                If doneGroups.Contains(sFilter) = False Then
                    WriteDebugLog("calculating group: " + sFilter)
                    doneGroups.Add(sFilter, sFilter)

                    Dim dvRowsCol As DataRowView()

                    dvRowsCol = dvOrg.FindRows(arrKeys)

                    If dvRowsCol.Length > 0 Then
                        Dim funcTable As New DataTable("temp_func")
                        funcTable.Columns.Add("pivotValues", GetType(Decimal))


                        ' The computed column holds an aggregate such as Sum(pivotValues), which
                        ' DataTable evaluates over all rows of funcTable. Every row therefore
                        ' shows the group total: values 2, "n/a" and 3 become 2, 0 and 3, giving
                        ' 5.
                        Dim newcol As New DataColumn()
                        With newcol
                            .DataType = GetType(Decimal)
                            .ColumnName = GetSettings("group_func") + "Col"
                            .Expression = GetSettings("group_func") + "(pivotValues)"

                        End With

                        funcTable.Columns.Add(newcol)

                        For i As Integer = 1 To dvRowsCol.Length
                            Dim drCurr As DataRow = dvRowsCol(i - 1).Row


                            Dim newDrFunc As DataRow = funcTable.NewRow
                            Dim funcValue As String

                            ' func_col is a DataColumn expression evaluated against a copy of this
                            ' one row; a non-numeric or missing result counts as 0 in the
                            ' aggregate.
                            funcValue = GetExpressionValue(sFuncCol, drCurr)

                            If IsNumeric(funcValue) Then
                                newDrFunc("pivotValues") = CDec(funcValue)
                            Else
                                newDrFunc("pivotValues") = 0
                            End If

                            funcTable.Rows.Add(newDrFunc)
                            funcTable.AcceptChanges()


                        Next

                        For x As Integer = 1 To dvRowsCol.Length
                            Dim drcurr As DataRow = dvRowsCol(x - 1).Row
                            ' Row 0 is read because the aggregate column has the same value in
                            ' every row of funcTable.
                            drcurr("func_new_col") = funcTable.Rows(0)(newcol.ColumnName)

                        Next
                    Else
                        ' Only the current row is set here, since no group rows were found to
                        ' share it.
                        drOrg("func_new_col") = "0"

                    End If

                End If

            Next

            WriteInfoLog("Finished adding group by sum!")

        Catch ex As Exception
            ' Errors are logged and not rethrown, so groups finished before the failure keep their
            ' func_new_col values.
            WriteErrorLog(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates a DataColumn expression for one row. The row's table schema is cloned, the row is
    ''' imported alone, and a column carrying the expression is added, so the value is read from row
    ''' 0. With no As clause the result is an Object, and on an error the function returns Nothing
    ''' after logging.
    ''' </summary>
    Private Function GetExpressionValue(ByVal expression As String, ByVal row As DataRow)
        Try
            WriteDebugLog("entered getExpressionValue expression: " & expression)
            Dim tempTable As DataTable = row.Table.Clone

            ' Clone copies structure only, so the expression sees just this row; an aggregate in
            ' it covers this single row.
            tempTable.ImportRow(row)
            tempTable.AcceptChanges()

            Dim tempCol As New DataColumn("temp_exp_col")

            tempCol.Expression = expression
            tempTable.Columns.Add(tempCol)
            tempTable.AcceptChanges()

            WriteDebugLog("getExpressionValue returned : " & tempTable.Rows(0)("temp_exp_col").ToString())
            Return tempTable.Rows(0)("temp_exp_col")

        Catch ex As Exception
            WriteErrorLog(ex.ToString())
        End Try

    End Function

    ''' <summary>
    ''' Turns columns into rows using sColToRows, given as "firstColumn,headerTitle,valueTitle" with
    ''' a 1-based first column. With columns Id, Jan, Feb and "2,Month,Qty", the row (1,10,20)
    ''' becomes (1,Jan,10) and (1,Feb,20).
    ''' </summary>
    Private Sub ColsToRows()
        Try
            Dim arrParts() As String = sColToRows.Split(",")

            ' Fewer than three parts or a non-numeric first part throws; the catch below logs it
            ' and curTable stays unchanged.
            Dim iFirstCol As Integer = CInt(arrParts(0))
            Dim sHeaderTitle As String = arrParts(1)
            Dim sColHeaderTitle As String = arrParts(2)
            Dim MyNewPivotTable As New DataTable()
            For Each oldDr As DataRow In curTable.Rows
                For i As Integer = iFirstCol - 1 To curTable.Columns.Count - 1


                    Dim PivotDR As DataRow = MyNewPivotTable.NewRow()

                    ' Leading columns are created lazily on first use, so an empty curTable yields
                    ' a table with no columns.
                    For iPre As Integer = 0 To iFirstCol - 2


                        Dim curCol As DataColumn = curTable.Columns.Item(iPre)
                        If Not MyNewPivotTable.Columns.Contains(curCol.ColumnName) Then
                            MyNewPivotTable.Columns.Add(curCol.ColumnName)
                        End If

                        ' Writing by position works because the leading columns are added first
                        ' and at the same indexes as in curTable.
                        PivotDR(iPre) = oldDr(iPre).ToString
                    Next

                    If Not MyNewPivotTable.Columns.Contains(sHeaderTitle) Then
                        MyNewPivotTable.Columns.Add(sHeaderTitle)
                    End If

                    If Not MyNewPivotTable.Columns.Contains(sColHeaderTitle) Then
                        MyNewPivotTable.Columns.Add(sColHeaderTitle)
                    End If

                    PivotDR.Item(sHeaderTitle) = curTable.Columns.Item(i).ColumnName
                    PivotDR.Item(sColHeaderTitle) = oldDr(i).ToString
                    MyNewPivotTable.Rows.Add(PivotDR)

                Next
            Next

            MyNewPivotTable.AcceptChanges()
            ' All values in the new table are strings, and the unpivoted column names survive only
            ' as values under the header title.
            curTable = MyNewPivotTable

        Catch ex As Exception
            WriteErrorLog(ex.ToString())

        End Try
    End Sub

    ''' <summary>
    ''' Applies format rules to curTable columns: one rule row per column, giving a date format, a
    ''' numeric format or a case change. The rules come from pFormatTable when run from the web
    ''' service, otherwise from the table in format.xml named after CurrentFile; the two sources use
    ''' different column names.
    ''' </summary>
    Private Sub AddFormatColumns()
        Dim ds As New DataSet
        Dim dt As DataTable
        Dim formatNumColName As String
        Dim formatDateColName As String
        Dim formatColumnName As String
        Dim formatCaseColName As String

        If RunFromWebService Then
            dt = pFormatTable
            formatDateColName = "FormatDate"
            formatNumColName = "FormatNum"
            formatColumnName = "Col"
            formatCaseColName = "Case"

        Else
            formatNumColName = "format-num"
            formatDateColName = "format-date"
            formatColumnName = "col"
            formatCaseColName = "case"
            ds.ReadXml(strPath & "\" & "format.xml")
            dt = ds.Tables(CurrentFile)

        End If

        WriteInfoLog("formating columns.....")
        For Each drFormat As DataRow In dt.Rows
            Dim colName As String = ""
            Dim strFormat As String = ""
            Dim sFormatDate As String = ""
            Dim sCase As String = ""
            Dim value As String

            ' A rule with a blank or null column name is skipped.
            If Not IsDBNull(drFormat(formatColumnName)) Then
                colName = drFormat(formatColumnName).Replace(vbCrLf, "").Trim
                If colName = "" Then
                    Continue For
                End If
            Else
                Continue For
            End If

            If Not IsDBNull(drFormat(formatNumColName)) Then
                strFormat = drFormat(formatNumColName).Replace(vbCrLf, "").Trim
            End If

            If Not IsDBNull(drFormat(formatDateColName)) Then
                sFormatDate = drFormat(formatDateColName).Replace(vbCrLf, "").Trim
            End If

            If Not IsDBNull(drFormat(formatCaseColName)) Then
                sCase = drFormat(formatCaseColName).Replace(vbCrLf, "").Trim
            End If

            'change colum value for formating
            Try 'fixing duplicate columns
                ' ReadOnly cannot be cleared on some columns, such as a computed expression
                ' column. The catch then replaces the column with a plain copy of its values under
                ' the same name, and the copy moves to the last position.
                curTable.Columns(colName).ReadOnly = False
            Catch ex As Exception
                Dim tempcolName As String = "tempCol"
                curTable.Columns.Add(tempcolName)
                For Each row As DataRow In curTable.Rows
                    row(tempcolName) = row.Item(colName)
                Next
                curTable.Columns.Remove(colName)
                curTable.Columns(tempcolName).ColumnName = colName
            End Try

            WriteInfoLog("formating column " & colName & ".....")
            Try
                For Each dr As DataRow In curTable.Rows
                    If Not IsDBNull(dr(colName)) Then
                        value = dr(colName).ToString.Replace(vbCrLf, "").Trim
                        If value <> "" Then
                            ' Only one kind of format is applied per rule, in the order date, then
                            ' number, then case.
                            If sFormatDate <> "" Then
                                Try

                                    ' CDate parses with the thread's current culture, while the
                                    ' output is formatted with the invariant culture.
                                    value = CDate(value).ToString(sFormatDate, CultureInfo.InvariantCulture)

                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString())
                                    ' Retries the parse and format under en-US, then restores the
                                    ' thread culture, also when the retry fails.
                                    Dim ci As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                                    Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
                                    Try
                                        ' A failure here leaves this Try and reaches the
                                        ' per-column catch, which stops formatting the rest of the
                                        ' column.
                                        value = CDate(value).ToString(sFormatDate)
                                    Finally
                                        Threading.Thread.CurrentThread.CurrentCulture = ci
                                    End Try

                                End Try
                            ElseIf strFormat <> "" Then
                                Try
                                    ' Strips leading zeros but keeps one character: "0012.5"
                                    ' becomes "12.5", "000" becomes "0", and "0.5" becomes ".5".
                                    While value.Length > 1 And value.IndexOf("0") = 0
                                        value = value.Substring(1, value.Length - 1)

                                    End While
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString())
                                End Try
                                If GetSettings("format_invariant_culture") = "1" Then
                                    Dim ci As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                                    ' The thread culture is switched so that CDbl also parses with
                                    ' the invariant culture, reading "." as the decimal separator;
                                    ' e.g. "12.5" with format "0.00" gives "12.50".
                                    Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture

                                    Try
                                        value = CDbl(value).ToString(strFormat, CultureInfo.InvariantCulture)
                                    Finally
                                        Threading.Thread.CurrentThread.CurrentCulture = ci
                                    End Try
                                Else
                                    value = CDbl(value).ToString(strFormat, CultureInfo.InvariantCulture)
                                End If
                            ElseIf sCase <> "" Then
                                ' Case values other than "low" and "up" leave the text as it is.
                                If sCase = "low" Then
                                    value = value.ToLower()
                                ElseIf sCase = "up" Then
                                    value = value.ToUpper()
                                End If
                            End If

                            ' The value is written back even when no format applied, so every
                            ' non-blank cell ends up trimmed with line breaks removed.
                            dr(colName) = value
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Logs the column and the last value reached; the remaining rows of this column
                ' are left as they are and the next rule is processed.
                WriteErrorLog("Failed to format column: " & colName & " value: " & value & vbCrLf & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Runs a query and returns its rows, optionally narrowed by the filter setting into an
    ''' all-string table. There is no catch, so connection, query and filter errors reach the
    ''' caller.
    ''' </summary>
    Private Function GetDataTable(ByVal sqlCommand As String, ByVal connectionString As String, ByVal bIsFilter As Boolean) As DataTable
        WriteInfoLog("running sql statement....")
        If GetSettings("sqlparams") = "1" Then
            WriteInfoLog("parsing sql parameters....")
            Dim dsSqlParams As New DataSet
            dsSqlParams.ReadXml(strPath & "\sqlparams.xml")

            Dim dtSqlParams As DataTable = dsSqlParams.Tables(CurrentFile)

            For Each dr As DataRow In dtSqlParams.Rows
                Dim sParam As String = dr("parameter").ToString().Trim().Replace(vbCrLf, "")
                Dim sVal As String = dr("value").ToString().Trim().Replace(vbCrLf, "")

                ' Each $$$name$$$ token is replaced as plain text, e.g. $$$Region$$$ with value
                ' North becomes North in the SQL.
                sqlCommand = sqlCommand.Replace("$$$" + sParam + "$$$", sVal)
            Next

        End If
        Dim ds As New DataSet
        Dim dt As New DataTable
        Dim dtRead As New DataTable()


        ds.Tables.Add(dt)
        ds.Tables.Add(dtRead)
        ' Constraints are not enforced, so keys or uniqueness that Load may take from the reader's
        ' schema do not reject loaded rows.
        ds.EnforceConstraints = False

        If isSQL Then
            Dim sqlComm As New SqlClient.SqlCommand(sqlCommand, New SqlClient.SqlConnection(connectionString))
            ' The timeout is in seconds; a blank setting gives 300, otherwise the setting text is
            ' converted implicitly.
            sqlComm.CommandTimeout = IIf(GetSettings("commandtimeout") = "", 300, GetSettings("commandtimeout"))
            sqlComm.Connection.Open()
            Try
                dtRead.Load(sqlComm.ExecuteReader)
            Finally
                sqlComm.Connection.Close()
            End Try
        Else
            ' ODBC, also for a pivot's sql in a job that reads a file.
            Dim odbcComm As New OdbcCommand(sqlCommand, New OdbcConnection(connectionString))
            odbcComm.CommandTimeout = IIf(GetSettings("commandtimeout") = "", 300, GetSettings("commandtimeout"))
            odbcComm.Connection.Open()
            Try
                dtRead.Load(odbcComm.ExecuteReader)
            Finally
                odbcComm.Connection.Close()
            End Try

        End If

        ' The loaded columns are made writable and nullable so later steps such as
        ' AddFormatColumns and AddGroupByFunc can change them.
        For Each col As DataColumn In dtRead.Columns
            col.ReadOnly = False
            col.AllowDBNull = True
        Next

        If bIsFilter Then
            For Each col As DataColumn In dtRead.Columns
                ' The filtered copy has only String columns, so every value is converted to text
                ' when copied.
                dt.Columns.Add(col.ColumnName, GetType(String))
            Next

            Dim dv As DataView = dtRead.DefaultView

            dv.RowFilter = GetSettings("filter")
            If dv.Count = 0 Then
                ' An empty filter result stops the run with an error that names the filter.
                Throw New Exception("Filter returned 0 rows!" & vbCrLf & "the filter is:" & GetSettings("filter"))
            End If

            For Each oDvRow As DataRowView In dv
                Dim newRow As DataRow

                newRow = dt.Rows.Add()

                For Each col As DataColumn In dt.Columns
                    If Not col.ReadOnly Then

                        newRow(col.ColumnName) = oDvRow.Row(col.ColumnName)
                    End If
                Next col

            Next oDvRow
        Else
            ' Without a filter the loaded table is returned with its original column types.
            dt = dtRead
        End If
        Return dt
    End Function
    ''' <summary>
    ''' The parameter strPath is used here, not the settings folder strPath read by the other
    ''' methods.
    ''' </summary>
    Public Function GetFilePath(ByVal strPath As String) As String
        If pWebServiceFileStaticName <> "" And strPath <> "" And Not IsRunOnDesktopRemotely Then
            ' Web-service runs put the file beside the static file, with spaces removed and ".csv"
            ' added: static "C:\out\x.csv" and "My File" give "C:\out\MyFile.csv".
            Return System.IO.Path.GetDirectoryName(pWebServiceFileStaticName) & "\" & strPath.Replace(" ", "") & ".csv"
        ElseIf strPath.IndexOf("\") = 0 Then
            'assumed to be already legal path
            Return AppDomain.CurrentDomain.BaseDirectory & strPath.Substring(1, strPath.Length - 1)
        ElseIf strPath.IndexOf(".") = 0 Then
            'strPath=".." or "..\" or "." or ".\"

            Dim sTempStrPath As String = strPath
            Dim sTempCurrentDirectory As String = AppDomain.CurrentDomain.BaseDirectory
            ' BaseDirectory ends with "\", which is dropped so that the directory can be cut back
            ' one level at a time.
            sTempCurrentDirectory = (sTempCurrentDirectory.Substring(0, sTempCurrentDirectory.Length - 1)) 'remove last "\"

            ' Each leading dot removes one directory from the base. With base C:\app\bin\, ".\in"
            ' gives C:\app\in, and "..\in" gives C:\in.
            While sTempStrPath.IndexOf(".") = 0
                'remove last directory from sTempCurrentDirectory
                sTempCurrentDirectory = sTempCurrentDirectory.Substring(0, sTempCurrentDirectory.LastIndexOf("\"))

                'remove leading "." from sTempStrPath
                sTempStrPath = sTempStrPath.Substring(1, sTempStrPath.Length - 1)

            End While

            Return sTempCurrentDirectory & sTempStrPath

        Else
            ' Any other path is returned unchanged.
            Return strPath
        End If

    End Function

    ''' <summary>
    ''' Returns the value for a settings key, or sDefaultValue when the value found is blank.
    ''' Web-service runs read pMainSettingsTable. Desktop runs try app config, then
    ''' MainSettings.xml, then GeneralSettings.xml, and a blank value at one level falls through to
    ''' the next.
    ''' </summary>
    Private Function GetSettings(ByVal sKey As String, Optional ByVal sDefaultValue As String = "") As String
        Dim sReturnValue As String = ""
        Const sMainSettingsFileName As String = "MainSettings.xml"
        Const sGeneralSettingsFileName As String = "GeneralSettings.xml"

        Try
            If RunFromWebService Then
                sReturnValue = GetSettingsFromDataTable(pMainSettingsTable, sKey, sDefaultValue)
                Return sReturnValue

            Else
                If Configuration.ConfigurationSettings.AppSettings.Get(sKey) <> "" Then
                    sReturnValue = Configuration.ConfigurationSettings.AppSettings.Get(sKey)
                ElseIf File.Exists(strPath & "\" & sMainSettingsFileName) Then
                    ' The file is read only on the first lookup; later calls reuse the cached
                    ' view.
                    If dsSettings Is Nothing Then
                        dsSettings = New DataSet
                        dsSettings.ReadXml(strPath & "\" & sMainSettingsFileName)
                        dtSettings = dsSettings.Tables(CurrentFile)
                        dvSettings = New DataView(dtSettings, "", "key", DataViewRowState.CurrentRows)
                        Dim i As Integer
                        i = dvSettings.Find(sKey)
                        If i > -1 Then
                            If Not IsDBNull(dvSettings.Item(i).Item("value")) Then
                                sReturnValue = dvSettings.Item(i).Item("value").Replace(vbCrLf, "").Trim()
                            Else
                                sReturnValue = ""
                            End If

                        End If
                    Else
                        Dim i As Integer
                        i = dvSettings.Find(sKey)
                        If i > -1 Then
                            If Not IsDBNull(dvSettings.Item(i).Item("value")) Then
                                sReturnValue = dvSettings.Item(i).Item("value").Replace(vbCrLf, "").Trim()
                            Else
                                sReturnValue = ""
                            End If

                        End If
                    End If
                End If
                If sReturnValue = "" And File.Exists(strPath & "\" & sGeneralSettingsFileName) Then
                    If dsGeneral Is Nothing Then
                        dsGeneral = New DataSet
                        dsGeneral.ReadXml(strPath & "\" & sGeneralSettingsFileName)
                        ' The general file uses its first table whatever CurrentFile is, so the
                        ' same values serve every file.
                        dtGeneral = dsGeneral.Tables(0)
                        dvGeneral = New DataView(dtGeneral, "", "key", DataViewRowState.CurrentRows)

                        Dim i As Integer
                        i = dvGeneral.Find(sKey)

                        If i > -1 Then
                            sReturnValue = dvGeneral.Item(i).Item("value").Replace(vbCrLf, "").Trim()
                        End If


                    Else
                        Dim i As Integer
                        i = dvGeneral.Find(sKey)
                        If i > -1 Then
                            If Not IsDBNull(dvGeneral.Item(i).Item("value")) Then
                                sReturnValue = dvGeneral.Item(i).Item("value").Replace(vbCrLf, "").Trim()
                            Else
                                sReturnValue = ""

                            End If

                        End If

                    End If

                End If
            End If

            If sReturnValue = "" Then
                sReturnValue = sDefaultValue
            End If
        Catch ex As Exception
            ' Any failure, including a missing table or file, is rethrown as one exception with
            ' the original as its inner exception.
            Throw New Exception("MISSING CONFIG OR MAINSETTINGS FILE OR IS DEFECTED!!", ex)
        End Try

        Return sReturnValue
    End Function

End Class
