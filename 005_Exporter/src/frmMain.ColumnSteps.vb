' Applies configurable column transformations to the exporter's working data: text replacement,
' calculated expression columns, split columns, email and HTML extraction, union of extra files,
' duplicate removal, a current-date column and per-group numbering. Each rule-driven step takes
' its rules from a table supplied when RunFromWebService is set, or otherwise reads an XML file
' under strPath and uses the table named after CurrentFile. Some steps work on a DataTable passed
' in, while others read or replace the shared curTable field, so a step that swaps curTable
' changes what every later step sees. Other options come from GetSettings, with an empty string as
' the fallback.
#Region "Imports"
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Imports log4net
Imports GenericParsing
Imports System.Web
Imports Newtonsoft.Json
Imports GPCommon
Imports System.Security.Cryptography

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies every replacement rule to every row of curTable, rule by rule in table order, so a
    ''' later rule works on the text an earlier rule already produced.
    ''' </summary>
    Private Sub ReplaceColumnValues()
        Dim ds As New DataSet()
        Dim replaceTable As DataTable
        If RunFromWebService Then
            replaceTable = pReplaceTable
            ' Supplied rule tables can name the replacement column "@new", and the loop below
            ' reads it as "new".
            If replaceTable.Columns.Contains("@new") Then
                replaceTable.Columns("@new").ColumnName = "new"
            End If
        Else
            ds.ReadXml(strPath & "\replace.xml")
            replaceTable = ds.Tables(CurrentFile)
        End If
        For Each row As DataRow In curTable.Rows
            For Each repRow As DataRow In replaceTable.Rows
                ' Null rule fields are written back into the rule table as empty strings before
                ' the text is read.
                If IsDBNull(repRow("col")) Then repRow("col") = ""
                If IsDBNull(repRow("old")) Then repRow("old") = ""
                If IsDBNull(repRow("new")) Then repRow("new") = ""
                Dim strColumn As String = repRow("col").Replace(vbCrLf, "").Trim()
                Dim oldStr As String = repRow("old").Replace(vbCrLf, "").Trim()
                Dim newStr As String = repRow("new").Replace(vbCrLf, "").Trim()
                ' A numeric old or new value is taken as a character code, so "9" stands for a tab
                ' character.
                If IsNumeric(oldStr) Then oldStr = Chr(oldStr)
                If IsNumeric(newStr) Then newStr = Chr(newStr)
                ' An empty old value matches nothing.
                If Not IsDBNull(row(strColumn)) And oldStr <> "" Then
                    ' Matching is case-sensitive, and Replace changes every occurrence in the
                    ' cell.
                    If CStr(row(strColumn)).IndexOf(oldStr) > -1 Then
                        row(strColumn) = CStr(row(strColumn)).Replace(oldStr, newStr)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds calculated columns to dt, with beforejoin choosing expfirst.xml over exp.xml when rules
    ''' are read from files. Rules are applied in row order and a DataColumn expression can only
    ''' refer to columns already in dt, so a rule that uses another calculated column must come
    ''' after it. Rules with a null or blank expression are skipped.
    ''' </summary>
    Private Sub AddExpColumns(ByVal dt As DataTable, ByVal beforejoin As Boolean)
        Dim ds As New DataSet()
        WriteInfoLog("calculating columns.....")
        Dim expTable As DataTable
        If RunFromWebService Then
            expTable = pExpresssionTable
        Else
            If beforejoin Then
                ds.ReadXml(strPath & "\expfirst.xml")
            Else
                ds.ReadXml(strPath & "\exp.xml")
            End If
            expTable = ds.Tables(CurrentFile)
        End If
        For Each expRow As DataRow In expTable.Rows
            If Not IsDBNull(expRow("exp")) Then
                If expRow("exp").ToString.Trim <> "" Then
                    Dim exp As String = expRow("exp").Replace(vbCrLf, "").Trim()
                    Dim sType As String = expRow("type").Replace(vbCrLf, "").Trim()
                    Dim newCol As String = expRow("newcol").Replace(vbCrLf, "").Trim()
                    AddOneExpression(dt, newCol, exp, sType)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds one calculated column of the type named by sType, which defaults to System.String.
    ''' </summary>
    Private Sub AddOneExpression(ByVal dt As DataTable, ByVal newName As String, ByVal exp As String, Optional ByVal sType As String = "System.String")
        ' In Visual Basic, And binds tighter than Or. The type is therefore forced to
        ' System.Decimal when the trimmed expression starts with SUM( or COUNT(, or when it starts
        ' with CONVERT( and also contains "Decimal".
        If exp.Trim.IndexOf("SUM(", StringComparison.CurrentCultureIgnoreCase) = 0 Or exp.Trim.IndexOf("COUNT(", StringComparison.CurrentCultureIgnoreCase) = 0 Or exp.Trim.IndexOf("CONVERT(", StringComparison.CurrentCultureIgnoreCase) = 0 And exp.Contains("Decimal") Then
            sType = "System.Decimal"
        End If
        Dim col As New DataColumn
        With col
            ' sType must be a full type name such as "System.Int32", as Type.GetType resolves it.
            .DataType = System.Type.GetType(sType)
            .ColumnName = newName
            .Expression = exp
        End With
        WriteInfoLog("adding column " + newName + ".....")
        Try
            dt.Columns.Add(col)
        Catch dupex As DuplicateNameException
            WriteErrorLog("column " + newName + " already exists")
        Catch ex As Exception
            ' Other failures, such as a bad expression, stop the run unless the continueonerror
            ' setting is "1", in which case only a warning is logged.
            If GetSettings("continueonerror", "") <> "1" Then Throw New Exception("could not add expression column: " + newName + " expression: " + exp, ex)
            WriteWarnLog("could not add expression column: " + newName + " expression: " + exp)
        End Try
    End Sub
    ''' <summary>
    ''' Splits a column's text into numbered string columns. For example, "a;b;c" split on ";" with
    ''' new_columns "part" fills part_1 to part_3 with "a", "b" and "c".
    ''' </summary>
    Private Sub AddSplitColumns(ByVal dt As DataTable)
        Dim ds As New DataSet()
        Dim splitTable As DataTable
        If RunFromWebService Then
            splitTable = pSplitTable
        Else
            ds.ReadXml(strPath & "\split.xml")
            splitTable = ds.Tables(CurrentFile)
        End If
        WriteInfoLog("adding split columns.....")
        For Each splitRow As DataRow In splitTable.Rows
            Dim col As String = splitRow("column").Replace(vbCrLf, "").Trim()
            Dim splitChar As String = splitRow("char").Replace(vbCrLf, "").Trim()
            ' As in the replacement rules, a numeric split value is a character code.
            If IsNumeric(splitChar) Then splitChar = Chr(splitChar)
            Dim newcols As String = splitRow("new_columns").Replace(vbCrLf, "").Trim()
            For Each row As DataRow In dt.Rows
                Dim cellValue As String = IIf(IsDBNull(row(col)), "", row(col).ToString)
                ' Rows whose cell lacks the separator get no values, and rows with fewer pieces
                ' leave the higher-numbered columns null.
                If cellValue.Contains(splitChar) Then
                    Dim newval As String() = cellValue.Split(splitChar)
                    Dim index As Integer = 0
                    For Each nv As String In newval
                        index += 1
                        Dim NewColName As String = newcols & "_" & index.ToString
                        ' Columns are created only when a row first needs them, so the column
                        ' count follows the row with the most pieces.
                        If Not dt.Columns.Contains(NewColName) Then
                            WriteInfoLog("adding column " + NewColName + ".....")
                            Try
                                dt.Columns.Add(NewColName)
                            Catch dupex As DuplicateNameException
                                WriteErrorLog("column " + NewColName + " already exists")
                            End Try
                        End If
                        row(NewColName) = nv.Replace(vbCrLf, "").Trim()
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' For each column listed in eml_columns, parses the cell as an RFC 822 message through
    ''' CdoWrapper. Its subject, sender, recipient and text body go into new columns of the same
    ''' row.
    ''' </summary>
    Private Sub AddEmailColumns(ByVal dt As DataTable)
        WriteInfoLog("adding email columns.....")
        Dim strEmlColumns As String = GetSettings("eml_columns", "")
        Dim arrEmlColumns As String() = strEmlColumns.Split(",")
        For Each row As DataRow In dt.Rows
            ' These counters reset for each row and rise together for each email column parsed.
            ' The first message in a row fills eml_subject and the like, and the second fills
            ' eml_subject_1.
            Dim rfcpos As Integer = 0
            Dim ffcpos As Integer = 0
            Dim tfcpos As Integer = 0
            Dim tbcpos As Integer = 0
            Dim cti As Integer = 0
            For Each emlColumn As String In arrEmlColumns
                If Not IsDBNull(row(emlColumn)) Then
                    If row(emlColumn) <> "" Then
                        Try
                            Dim strMessageRFC822 As String = row(emlColumn).ToString
                            Dim dEmailDetails As EmailDetails = CdoWrapper.GetMessageDetails(strMessageRFC822)

                            Dim NewCol As String = "eml_subject" + IIf(rfcpos = 0, "", ("_" & rfcpos.ToString))
                            AddColValue(row, NewCol, dEmailDetails.Subject)
                            rfcpos += 1

                            NewCol = "eml_from" + IIf(ffcpos = 0, "", ("_" & ffcpos.ToString))
                            AddColValue(row, NewCol, dEmailDetails.FromEmail)
                            ffcpos += 1

                            NewCol = "eml_to" + IIf(tfcpos = 0, "", ("_" & tfcpos.ToString))
                            AddColValue(row, NewCol, dEmailDetails.ToEmail)
                            tfcpos += 1

                            NewCol = "eml_text_body" + IIf(tbcpos = 0, "", ("_" & tbcpos.ToString))
                            AddColValue(row, NewCol, dEmailDetails.TextBody)
                            tbcpos += 1

                            ' The raw message text is cleared once its parts have been extracted.
                            row(emlColumn) = ""
                        Catch ex As Exception
                            WriteErrorLog(ex.ToString)
                        End Try
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Converts each cell listed in html_columns to plain text. Within a row, the first result goes
    ''' to html_as_text, the second to html_as_text_1, and so on.
    ''' </summary>
    Private Sub AddHTMLColumns(ByVal dt As DataTable)
        WriteInfoLog("adding html columns.....")
        Dim strHtmlColumns As String = GetSettings("html_columns", "")
        Dim arrHtmlColumns As String() = strHtmlColumns.Split(",")
        For Each row As DataRow In dt.Rows
            Dim ctr As Integer = 0
            For Each htmlColumn As String In arrHtmlColumns
                If Not IsDBNull(row(htmlColumn)) Then
                    If row(htmlColumn) <> "" Then
                        Try
                            Dim strHtml As String = row(htmlColumn).ToString
                            Dim strPlainText As String = CdoWrapper.HtmlToPlainText(strHtml)
                            Dim NewCol As String = "html_as_text" + IIf(ctr = 0, "", ("_" & ctr.ToString))
                            AddColValue(row, NewCol, strPlainText)
                            ctr += 1
                        Catch ex As Exception
                            WriteErrorLog(ex.ToString)
                        End Try
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Creates col as a string column when it is missing, then stores value without line breaks and
    ''' surrounding spaces.
    ''' </summary>
    Private Sub AddColValue(ByVal row As DataRow, ByVal col As String, ByVal value As String)
        If Not row.Table.Columns.Contains(col) Then
            WriteInfoLog("adding column " + col + ".....")
            row.Table.Columns.Add(col)
        End If
        row(col) = value.Replace(vbCrLf, "").Trim()
    End Sub

#Region "Union"

    ''' <summary>
    ''' Appends to dt the rows of each delimited file listed in the union rules. Paths pass through
    ''' GetFilePath first, and files that do not exist are logged and skipped.
    ''' </summary>
    Private Sub AddUnionFiles(ByVal dt As DataTable)
        Dim ds As New DataSet()
        WriteInfoLog("adding union files.....")
        Dim unionTable As DataTable
        If RunFromWebService Then
            unionTable = pUnionTable
        Else
            ds.ReadXml(strPath & "\union.xml")
            unionTable = ds.Tables(CurrentFile)
        End If
        For Each unionRow As DataRow In unionTable.Rows
            Dim strFilePath As String = unionRow("file").Replace(vbCrLf, "").Trim()
            strFilePath = GetFilePath(strFilePath)
            WriteInfoLog("adding file " + strFilePath + ".....")
            If Not System.IO.File.Exists(strFilePath) Then
                WriteInfoLog("Not performing Union on file path : " + strFilePath + ". Reason: file does not exists.")
                Continue For
            End If
            Dim tmpTable As DataTable = ReadFileDelim(strFilePath)
            For Each row As DataRow In tmpTable.Rows
                Dim newRow As DataRow = dt.Rows.Add()
                ' Columns are taken from curTable, and a value is copied only when both dt and the
                ' file have a column of that name. Read-only columns are skipped because they
                ' cannot be assigned.
                For Each col As DataColumn In curTable.Columns
                    If Not col.ReadOnly Then
                        If newRow.Table.Columns.Contains(col.ColumnName) AndAlso (row.Table.Columns.Contains(col.ColumnName)) Then
                            newRow(col.ColumnName) = row(col.ColumnName)
                        End If
                    End If
                Next
            Next
        Next

    End Sub

#End Region

#Region "RemoveDuplicates"
    ''' <summary>
    ''' remove duplicates by group by 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveDuplicates()
        ' Keeps the first row for each key in remove_duplicates and marks that kept row with "Y"
        ' in the duplicates column for every later row that has the same key. For example, keys A,
        ' B, A keep the rows A and B, and A is marked "Y". On any error, the failure is logged and
        ' curTable keeps its rows.
        Try
            WriteInfoLog("Current rows number: " & curTable.Rows.Count)
            WriteInfoLog("Start Removing duplicates...")

            ' The empty clone has curTable's schema and receives the rows that are kept.
            Dim newTable As DataTable = curTable.Clone
            Dim dview As DataView
            Dim keyCols As String = GetSettings("remove_duplicates", "")

            ''order new table
            If GetSettings("orderby", "") <> "" Then
                ' Sorting comes before the scan so that the kept row of each key is the first one
                ' in orderby order.
                Dim tmpView As New DataView(curTable, "", GetSettings("orderby", ""), DataViewRowState.CurrentRows)
                curTable = tmpView.ToTable()
            End If

            ' The view is sorted on the key columns of newTable, so Find also sees rows added
            ' during the loop, which makes it a running index of keys already kept.
            dview = New DataView(newTable, "", keyCols, DataViewRowState.CurrentRows)
            If Not newTable.Columns.Contains("duplicates") Then
                newTable.Columns.Add("duplicates")
            End If

            For Each row As DataRow In curTable.Rows
                'find
                Dim cols() As String = keyCols.Split(",")
                ' Object keys: a null key is found among the rows holding null.
                Dim keys(cols.Length - 1) As Object
                For ctr As Integer = 0 To cols.Length - 1
                    keys(ctr) = row(cols(ctr))
                Next

                ' keys must hold one value for each column of the view's sort, in the same order.
                Dim id As Integer = dview.Find(keys)
                If id = -1 Then
                    Dim newRow As DataRow = newTable.Rows.Add
                    For Each col As DataColumn In curTable.Columns
                        If Not col.ReadOnly Then
                            newRow(col.ColumnName) = row(col.ColumnName)
                        End If
                    Next
                Else
                    dview(id)("duplicates") = "Y"
                End If
            Next

            ' Replaces the shared table, so later steps work on the reduced rows.
            curTable = newTable


            WriteInfoLog("Current rows number: " & curTable.Rows.Count)
            WriteInfoLog("Finished Removing Duplicates...")
        Catch ex As Exception
            WriteErrorLog(ex.ToString())
        End Try
    End Sub

#End Region

#Region "Sub AddNowDate()"
    ''' <summary>
    ''' Add column that contains the current date.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddNowDate(ByVal tmpTable As DataTable)
        ' Fills a new NowDateCol with today's short date in the current culture, shifted by
        ' nowdate_days_add days when that setting is set. For example, "-1" gives yesterday's
        ' date. A table that already has the column is left as it is.
        Try
            'Add the now date column, only if hasn't beed added yet.
            If Not tmpTable.Columns.Contains("NowDateCol") Then
                WriteInfoLog("Adding now date column...")

                tmpTable.Columns.Add("NowDateCol")
                For Each row As DataRow In tmpTable.Rows
                    Dim nowDate As String
                    'Add or remove days from now date.
                    If GetSettings("nowdate_days_add", "").Trim() <> "" Then
                        ' The setting must parse as an integer. Otherwise the exception is caught
                        ' and logged, leaving the column partly filled.
                        nowDate = DateTime.Now.AddDays(CType(GetSettings("nowdate_days_add", "").Trim(), Integer)).ToShortDateString
                    Else
                        nowDate = DateTime.Now.ToShortDateString
                    End If

                    row("NowDateCol") = nowDate
                Next

                ' All rows are marked unchanged, including any edits made to them before this
                ' step.
                tmpTable.AcceptChanges()
                WriteInfoLog("Finished adding now date column!")
            End If

        Catch ex As Exception
            WriteErrorLog(ex.ToString())
        End Try
    End Sub
#End Region

#Region "AddGroupByAutoNum"
    ''' <summary>
    ''' Numbers the rows of each group formed by the autonum_groupby columns as 1, 2, 3 and so on,
    ''' with auto_prefix in front when it is set. For example, a prefix of "N" and a group of three
    ''' rows gives N1, N2 and N3.
    ''' </summary>
    Private Sub AddGroupByAutoNum()
        Try
            Dim sAutoPrefix As String = GetSettings("auto_prefix", "")
            WriteInfoLog("Adding group by auto number...")

            Dim sGroupByCols As String = GetSettings("autonum_groupby", "")
            ' The view is sorted on the group columns, so FindRows returns every row of a group,
            ' and it reflects the column added just below.
            Dim dview As DataView = New DataView(curTable, "", sGroupByCols, DataViewRowState.CurrentRows)
            If Not curTable.Columns.Contains("autonum_groupby") Then
                curTable.Columns.Add("autonum_groupby")
            End If

            For Each row As DataRow In curTable.Rows
                Dim arrGroupBy() As String = sGroupByCols.Split(",")
                ' Object keys: rows holding null in a group column form one group.
                Dim arrKeys(arrGroupBy.Length - 1) As Object
                For ctr As Integer = 0 To arrGroupBy.Length - 1
                    arrKeys(ctr) = row(arrGroupBy(ctr))
                Next

                ' Each row renumbers its whole group, so a group of n rows is numbered n times
                ' with the same result, following the order in which FindRows returns the rows.
                Dim arrGroupResults As DataRowView() = dview.FindRows(arrKeys)
                If arrGroupResults.Length > 0 Then
                    Dim itemsFound As Integer = arrGroupResults.Length
                    For itemsInc As Integer = 1 To itemsFound
                        Dim nRow As DataRow = arrGroupResults(itemsInc - 1).Row
                        If sAutoPrefix = "" Then
                            nRow("autonum_groupby") = itemsInc
                        Else
                            nRow("autonum_groupby") = sAutoPrefix & itemsInc.ToString()
                        End If
                    Next
                Else
                    ' When no matching rows are returned, the row is numbered 1 on its own.
                    If sAutoPrefix = "" Then
                        row("autonum_groupby") = 1
                    Else
                        row("autonum_groupby") = sAutoPrefix & "1"
                    End If
                End If
            Next
            WriteInfoLog("Finished adding group by auto number!")
        Catch ex As Exception
            WriteErrorLog(ex.ToString())
        End Try
    End Sub
#End Region

End Class
