' Exports a DataTable to a delimited text file and then delivers it. DataTable2CSV_Change reads
' its options through GetSettings, renames pivot-style columns, and writes a header and one line
' per row of the table's sorted default view. It can also write a second key/value file beside the
' main one. Each cell passes through HandleReverseCols and then character, newline and quoting
' cleanup, and cleaned values may be written back into the DataTable itself. After closing the
' writers it can compress the output, then upload it through one of two web APIs or through
' upload, which sends it over FTP; the form's fields pick names, paths and skipped columns, so
' they must be set before the export runs.
Imports System.IO

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Folder prefix for local runs, joined to bare file names by plain concatenation, so it needs
    ''' its own trailing separator.
    ''' </summary>
    Private strPath As String
    Private curDataView As DataView
    ''' <summary>
    ''' Comma-separated character codes; each entry goes through CInt and Chr, so a non-numeric
    ''' entry throws when the first header is cleaned.
    ''' </summary>
    Private chrRemove As String
    ''' <summary>
    ''' When non-empty, this name replaces the generated or web-service file name for the data file.
    ''' </summary>
    Private staticfile As String
    ''' <summary>
    ''' Marks a run that only uploads an existing file: upload then uses the given path as is and
    ''' rebuilds the remote name.
    ''' </summary>
    Private isOnlyUpload As Boolean
    ''' <summary>
    ''' When True, the export writes, compresses and copies files but skips every upload and
    ''' HandleFileAfterUpload.
    ''' </summary>
    Public IsDoNotSend As Boolean
    ''' <summary>
    ''' Chooses server behaviour: the web-service file name, UTF-8 output, full paths without
    ''' strPath, and a copy to pWebServiceFileStaticName.
    ''' </summary>
    Private RunFromWebService As Boolean
    ''' <summary>
    ''' On a server run this is the data file name; after a key/value export it is replaced by the
    ''' key/value file's path.
    ''' </summary>
    Private pWebServiceFileName As String
    Private pWebServiceFileStaticName As String
    ''' <summary>
    ''' Passed to both API uploads, and in upload the value "activities" forces an untimestamped
    ''' remote name.
    ''' </summary>
    Public DataTypeAsString As String
    ''' <summary>
    ''' Column names added here are left out of the output just as the removecols setting is, by
    ''' exact, case-sensitive match.
    ''' </summary>
    Private RemoveCols As New Collection
    Public logText As String

    ''' <summary>
    ''' Returns the name of the file that was (or would be) uploaded: the data file, or the
    ''' key/value file when one was written. The row loop below repeats the header loop's skip test,
    ''' so both must stay in step or values will no longer line up with headers.
    ''' </summary>
    Public Function DataTable2CSV_Change(ByVal table As DataTable, ByVal sepChar As String)
        WriteDebugLog("entered DataTable2CSV_Change")
        Dim mainkeycol As String = GetSettings("key_val_main_key_col", "")
        Dim tableID As String = GetSettings("key_val_table_id", "")
        Dim secondArykeycol As String = GetSettings("key_val_secondary_key_col", "")
        Dim hiddencol As String = GetSettings("key_val_hidden_col", "")
        Dim keyValSeparator As String = GetSettings("key_val_separator", "~")

        ' AcceptChanges also commits any pending row edits in the table, not just the removed
        ' column.
        If table.Columns.Contains("temp_exp_col") Then
            table.Columns.Remove("temp_exp_col")
            table.AcceptChanges()
        End If

        ' From here on, sepChar holds what GetDelimeter returns; that string both joins fields and
        ' decides, below, which values get quoted.
        sepChar = GetDelimeter(sepChar)

        Dim isStaticFile As Boolean = False
        Dim strPathValues As String

        Dim writer As StreamWriter
        Dim keyValWriter As StreamWriter = Nothing
        Dim dataFile As String

        Dim writtenFile As String = ""

        If RunFromWebService Then
            dataFile = pWebServiceFileName
        Else
            ' The timestamp is the sortable "s" pattern with T turned into an underscore and
            ' colons dropped, giving prefix + yyyy-MM-dd_HHmmss + "_" + filename.
            dataFile = GetSettings("prefix", "") + DateTime.Now.ToString("s").Replace("T", "_").Replace(":", "") + "_" + GetSettings("filename", "")
        End If

        ' isStaticFile ends up True only when staticfile is empty.
        If (Not staticfile = "") Then
            dataFile = staticfile

        Else
            isStaticFile = True
        End If

        If RunFromWebService Then
            writtenFile = dataFile
            WriteInfoLog("running on server. file : " & writtenFile)
        Else
            writtenFile = strPath & dataFile
            WriteInfoLog("running on local desktop. file : " & writtenFile)
        End If


        Dim csvEncoding As System.Text.Encoding

        ' Local runs write in the system ANSI code page (Encoding.Default) and server runs write
        ' UTF-8. A non-empty encoding-out overrides both and must be a name Encoding.GetEncoding
        ' accepts, or it throws.
        If (Not RunFromWebService) Then
            csvEncoding = System.Text.Encoding.Default
        Else
            csvEncoding = System.Text.Encoding.UTF8
        End If

        If (Not GetSettings("encoding-out", "") = "") Then
            csvEncoding = System.Text.Encoding.GetEncoding(GetSettings("encoding-out", ""))
        End If

        ' The False argument overwrites any existing file of the same name instead of appending to
        ' it.
        writer = New StreamWriter(writtenFile, False, csvEncoding)
        Dim columnSep, sHeader, sHeaderValue As String
        Dim skipColumn As Boolean
        Dim sbLine As System.Text.StringBuilder
        Dim sbLineKeyVal As System.Text.StringBuilder
        Dim newColName As String
        Dim row As DataRow

        ' strPathValues is set only inside this block; otherwise it stays Nothing, which VB's =
        ' operator treats as equal to "", so every later key/value branch is skipped.
        If (GetSettings("write_key_val_file", "") = "1") Then

            Dim strModifiedDataPath As String
            If RunFromWebService Then
                strModifiedDataPath = dataFile
            Else
                strModifiedDataPath = strPath & dataFile
            End If

            ' The key/value file sits in the same folder with "key_val_" before the name, so a
            ' data file at C:\out\data.csv gets C:\out\key_val_data.csv.
            strPathValues = Path.GetDirectoryName(strModifiedDataPath) & "\" & "key_val_" & Path.GetFileName(strModifiedDataPath)

            keyValWriter = New StreamWriter(strPathValues, False, csvEncoding)

        End If

        ' Pivot columns are named "##header##value"; the parsing assumes the name starts with
        ' "##". For "##blank##Total", LastIndexOf("##") is 7, so sHeader is "blank" and
        ' sHeaderValue is "Total", and the column is renamed "Total".
        For Each col As DataColumn In table.Columns
            Dim colname As String = col.ColumnName
            If col.ColumnName.IndexOf("##") > -1 Then
                sHeader = col.ColumnName.Substring(2, col.ColumnName.LastIndexOf("##") - 2)
                sHeaderValue = col.ColumnName.Substring(col.ColumnName.LastIndexOf("##") + 2, col.ColumnName.Length - col.ColumnName.LastIndexOf("##") - 2)
                If sHeader = "blank" Then
                    col.ColumnName = sHeaderValue
                Else
                    If sHeader.ToLower = "pricelevel" Then
                        col.ColumnName = sHeaderValue
                    Else
                        ' A header starting with "$" loses its first and last characters and gets
                        ' the value appended, so "##$Size$##L" becomes "Size_L". A "$" further in
                        ' keeps only the text after it, minus the last character, and drops the
                        ' value. A header with no "$" leaves the name unchanged.
                        If sHeader.IndexOf("$") = 0 Then
                            col.ColumnName = sHeader.Substring(1, sHeader.Length - 2) + "_" + sHeaderValue
                        Else
                            If sHeader.IndexOf("$") > -1 Then
                                col.ColumnName = sHeader.Substring(sHeader.IndexOf("$") + 1, sHeader.Length - sHeader.IndexOf("$") - 2)
                            End If
                        End If
                    End If
                End If


                WriteDebugLog("changing column name for pivot column, from :" & colname + "  to : " + col.ColumnName)
            End If
        Next

        columnSep = ""

        skipColumn = False
        sbLine = New System.Text.StringBuilder()
        sbLineKeyVal = New System.Text.StringBuilder()

        Dim removeColsSetting As String
        removeColsSetting = GetSettings("removecols", "")
        Dim reverseCols As String = GetSettings("reversecols", "")
        Dim reverseColsEng As String = GetSettings("reversecolseng", "")
        Dim reverseColsHeb As String = GetSettings("reversecolsheb", "")

        Dim qualifier As String

        ' Without a text_qualifier_out setting the qualifier is a double quote; otherwise it is
        ' whatever GetQualifier returns for the setting.
        If (GetSettings("text_qualifier_out", "") = "") Then
            qualifier = """"
        Else
            qualifier = GetQualifier(GetSettings("text_qualifier_out", ""))
        End If

        ' Rows are read through the DefaultView, so an orderby value in DataView.Sort syntax such
        ' as "Name ASC" sets the line order; the column order still follows table.Columns.
        curDataView = table.DefaultView

        If GetSettings("orderby", "") <> "" Then
            curDataView.Sort = GetSettings("orderby", "")
        End If

        ' skipColumn True means the column is left out: byte-array columns always, plus names in
        ' removecols and RemoveCols.
        For Each col As DataColumn In table.Columns
            skipColumn = False
            If col.DataType.ToString = "System.Byte[]" Then
                skipColumn = True
            End If
            If removeColsSetting <> "" Then
                ' The list is split on commas with no trimming, so "a, b" removes the column "a"
                ' but looks for " b", not "b".
                Dim removelist As String() = removeColsSetting.Split(",")
                For Each removeitem As String In removelist
                    If col.ColumnName = removeitem Then
                        skipColumn = True
                    End If
                Next
            End If
            For Each removeitem As String In Me.RemoveCols
                If col.ColumnName = removeitem Then
                    skipColumn = True
                End If
            Next

            If (Not skipColumn) Then
                newColName = col.ColumnName

                If Not chrRemove = "" Then
                    Dim remelist As String() = chrRemove.Split(",")
                    For Each remitem As String In remelist
                        ' A matching character is removed from the written header and, where the
                        ' column allows it, from the column's own name, so the later row loop
                        ' looks columns up under the cleaned name.
                        If newColName.IndexOf(Chr(CInt(remitem))) > -1 Then
                            newColName = newColName.Replace(CStr(Chr(CInt(remitem))), "")
                            If Not (IsDBNull(col.ColumnName)) And Not col.ReadOnly Then
                                col.ColumnName = newColName
                            End If

                        End If
                    Next
                End If

                ' Header names go through GetValidCsvValue with the same qualifier and separator
                ' as the key columns use below.
                newColName = GetValidCsvValue(newColName, qualifier, sepChar)
                sbLine.Append(columnSep).Append(newColName)
                columnSep = sepChar
            End If
        Next


        writer.WriteLine(sbLine.ToString())

        ' The key/value header mirrors the optional key fields in a fixed order: table id, main
        ' key, secondary key, hidden. columnSep here still holds sepChar if any header column was
        ' written.
        If (Not strPathValues = "") Then
            sbLineKeyVal.Clear()

            ' Each data line then starts with the key_val_table_id setting's own text, not a cell
            ' value, under this heading.
            If (Not tableID = "") Then
                sbLineKeyVal.Append("MapDataExternalID")
                sbLineKeyVal.Append(columnSep)
            End If
            If (Not mainkeycol = "") Then
                sbLineKeyVal.Append("MainKey")
                sbLineKeyVal.Append(columnSep)
            End If
            If (Not secondArykeycol = "") Then
                sbLineKeyVal.Append("SecondaryKey")
                sbLineKeyVal.Append(columnSep)
            End If
            If (Not hiddencol = "") Then
                sbLineKeyVal.Append("Hidden")
                sbLineKeyVal.Append(columnSep)
            End If
            sbLineKeyVal.Append("Values")
            keyValWriter.WriteLine(sbLineKeyVal.ToString())
        End If

        For Each rowview As DataRowView In curDataView

            Try
                Dim objValue As String

                row = rowview.Row

                sbLine = New System.Text.StringBuilder()

                If Not strPathValues = "" Then
                    sbLineKeyVal.Clear()
                    If Not tableID = "" Then
                        sbLineKeyVal.Append(tableID)
                        sbLineKeyVal.Append(columnSep)
                    End If
                    If Not mainkeycol = "" Then
                        ' The converted value goes to the key/value line only: the main line
                        ' below converts the row's own value once. A DBNull key makes CStr
                        ' throw.
                        sbLineKeyVal.Append(GetValidCsvValue(CStr(row(mainkeycol)), qualifier, sepChar))
                        sbLineKeyVal.Append(columnSep)
                    End If
                    If Not secondArykeycol = "" Then
                        sbLineKeyVal.Append(GetValidCsvValue(CStr(row(secondArykeycol)), qualifier, sepChar))
                        sbLineKeyVal.Append(columnSep)
                    End If
                    If Not hiddencol = "" Then
                        sbLineKeyVal.Append(GetValidCsvValue(CStr(row(hiddencol)), qualifier, sepChar))
                        sbLineKeyVal.Append(columnSep)
                    End If
                    keyValSeparator = ""
                End If
                ' Key fields were joined with the previous row's columnSep (sepChar) before this
                ' reset, so each line's key part uses the main separator.
                columnSep = ""
                For Each col As DataColumn In table.Columns
                    skipColumn = False
                    If col.DataType.ToString = "System.Byte[]" Then
                        skipColumn = True
                    End If
                    If removeColsSetting <> "" Then
                        Dim removelist As String() = removeColsSetting.Split(",")
                        For Each removeitem As String In removelist
                            If col.ColumnName = removeitem Then
                                skipColumn = True
                            End If
                        Next
                    End If
                    For Each removeitem As String In Me.RemoveCols
                        If col.ColumnName = removeitem Then
                            skipColumn = True
                        End If
                    Next

                    If (Not skipColumn) Then

                        objValue = ""

                        ' CStr formats non-string values such as dates and numbers with the
                        ' current culture.
                        If (Not IsDBNull(row(col.ColumnName))) Then objValue = CStr(row(col.ColumnName)) Else objValue = ""

                        ' HandleReverseCols may also write the reversed text back into the row
                        ' before the character cleanup below.
                        objValue = HandleReverseCols(objValue, col, row, reverseCols, reverseColsEng, reverseColsHeb)

                        If Not chrRemove = "" Then
                            Dim remelist As String() = chrRemove.Split(",")
                            For Each remitem As String In remelist
                                If objValue.IndexOf(Chr(CInt(remitem))) > -1 Then
                                    objValue = objValue.Replace(CStr(Chr(CInt(remitem))), "")
                                    If Not (IsDBNull(row(col.ColumnName))) And col.ReadOnly = False Then
                                        ' A failed write-back is only logged with the row's
                                        ' values; the export keeps going with the cleaned text.
                                        Try
                                            row(col.ColumnName) = objValue
                                        Catch ex As Exception
                                            Dim errRow As String
                                            For Each o As Object In rowview.Row.ItemArray
                                                errRow = errRow & vbCrLf & o.ToString()
                                            Next

                                            WriteToEventLog("exception while DISPLAYING row" & vbCrLf & errRow & vbCrLf & ex.Message, "BELLATRO", EventLogEntryType.Error, "ConExporter")
                                        End Try

                                    End If

                                End If
                            Next
                        End If

                        ' The Environment.NewLine pair is removed first, then any stray LF or CR,
                        ' so multi-line cells end up on one output line.
                        If objValue.IndexOf(Environment.NewLine) > -1 Then
                            objValue = objValue.Replace(Environment.NewLine, "")
                        End If

                        If objValue.IndexOf(ControlChars.Lf) > -1 Or objValue.IndexOf(ControlChars.Cr) > -1 Then
                            objValue = objValue.Replace(vbLf, "").Replace(vbCr, "")
                        End If

                        ' A value holding the qualifier has it doubled and gets wrapped; one
                        ' holding only the separator is just wrapped. With a double quote and a
                        ' comma, a"b becomes "a""b" and a,b becomes "a,b"; other values are
                        ' written bare.
                        If objValue.IndexOf(qualifier) > -1 Then
                            objValue = objValue.Replace(qualifier, qualifier & qualifier)
                            objValue = qualifier & objValue & qualifier
                        Else
                            If objValue.IndexOf(sepChar) > -1 Then
                                objValue = qualifier & objValue & qualifier
                            End If
                        End If

                        sbLine.Append(columnSep).Append(objValue)
                        columnSep = sepChar

                        If Not strPathValues = "" Then
                            ' The key columns already stand in the line's key part, so only the
                            ' other columns become name/value pairs.
                            If col.ColumnName <> tableID And col.ColumnName <> mainkeycol And col.ColumnName <> secondArykeycol And col.ColumnName <> hiddencol Then

                                Dim csvColName As String = GetValidCsvValue(col.ColumnName, qualifier, sepChar)
                                ' objValue is already quoted and escaped above.

                                If (Not col.ColumnName = mainkeycol And Not col.ColumnName = secondArykeycol And Not col.ColumnName = hiddencol) Then
                                    ' With "~" as separator, columns Name=Bob and Age=30 give
                                    ' "Name~Bob~Age~30": the first pair gets no leading "~", and
                                    ' later ones do.
                                    sbLineKeyVal.Append(keyValSeparator)
                                    keyValSeparator = GetSettings("key_val_separator", "~")


                                    sbLineKeyVal.Append(csvColName)
                                    sbLineKeyVal.Append(keyValSeparator)
                                    sbLineKeyVal.Append(objValue)
                                End If
                            End If
                        End If

                    End If
                Next

                If Not strPathValues = "" Then
                    keyValWriter.WriteLine(sbLineKeyVal.ToString())
                End If

                writer.WriteLine(sbLine.ToString())

            Catch ex As Exception
                ' The error lists every item of the row, one per line, and rethrowing ends the
                ' export at this row.
                Dim errRow As String
                For Each o As Object In rowview.Row.ItemArray
                    errRow = errRow & vbCrLf & o.ToString()
                Next

                Throw New Exception("exception while writing row" & vbCrLf & errRow, ex)
            End Try

        Next

        If Not writer Is Nothing Then
            writer.Close()
        End If
        If Not keyValWriter Is Nothing Then
            keyValWriter.Close()
        End If

        ' From here on, dataFile and strPathValues hold what CompressFile returns, and those
        ' names are copied and uploaded.
        If (GetSettings("makezip", "") = "1") Then
            ' CompressFile gets the bare dataFile, not writtenFile, so on a local run it receives
            ' the name without strPath.
            dataFile = CompressFile(dataFile)
            If (Not strPathValues = "") Then
                strPathValues = CompressFile(strPathValues)
            End If
        End If

        WriteInfoLog("finished writing new csv .....")

        InvokeProcessStatus(statusCodes.WritingCSV, logText)

        Dim backupName As String = dataFile

        ' When InvokeCheckExit is True, the written file is returned without the server copy or
        ' any upload.
        If InvokeCheckExit() Then
            Return dataFile
        End If

        If RunFromWebService Then
            ' The third argument overwrites an existing file at the static name.
            System.IO.File.Copy(dataFile, pWebServiceFileStaticName, True)
        End If

        ' With a key/value file, that file replaces the data file as the one uploaded and
        ' returned, and pWebServiceFileName is changed to it. A local run names it as it named the
        ' data file, under strPath.
        If (Not strPathValues = "") Then
            pWebServiceFileName = strPathValues
            dataFile = If(RunFromWebService, strPathValues, Path.Combine(Path.GetDirectoryName(dataFile), "key_val_" & Path.GetFileName(dataFile)))
        End If

        If (Not IsDoNotSend) Then

            If (GetSettings("is_new_api", "") = "1") Then

                InvokeProcessStatus(statusCodes.WritingCSV, "uploading through the NEW API..file name: " & dataFile)
                ' It returns the debug zip's path or Nothing, so the file is backed up under its own name.
                UploadWithNewApi(dataFile, Me.DataTypeAsString)

            Else

                ' With no user setting the FTP path is never chosen; the older API is used
                ' instead.
                If (GetSettings("webapi", "") = "1") Or (GetSettings("user", "") = "") Then
                    InvokeProcessStatus(statusCodes.WritingCSV, "uploading through the previous API..file name: " & dataFile)
                    ' This API's return value, plus ".csv", becomes the backup name passed to
                    ' HandleFileAfterUpload.
                    backupName = UploadWithApi(dataFile, Me.DataTypeAsString) & ".csv"
                Else
                    InvokeProcessStatus(statusCodes.WritingCSV, "uploading through FTP..file name: " & dataFile)
                    ' The FTP upload returns the remote file name, which then serves as the backup
                    ' name.
                    backupName = upload(dataFile)
                End If

            End If

            ' Only a server run's name is a full path; a local one is under strPath, as writtenFile is.
            HandleFileAfterUpload(dataFile, backupName, RunFromWebService)
        End If

        Return dataFile
    End Function

    ''' <summary>
    ''' Two transforms apply in turn to a column named in them. reversecols reverses the whole value
    ''' but first reverses each digit run, so numbers keep their reading order: "ab12" becomes
    ''' "ab21" and then "12ba". The result is also stored in the row unless the column is read-only.
    ''' The reversecolseng/reversecolsheb pass reverses words that have no Hebrew letters.
    ''' </summary>
    Private Function HandleReverseCols(ByVal sValToAppend As String, ByVal col As DataColumn, ByVal row As DataRow, ByVal sRevereseCols As String, ByVal sRevereseColsEng As String, ByVal sRevereseColsHeb As String) As String

        If Not sRevereseCols = "" Then
            Dim reverselist As String() = sRevereseCols.Split(",")

            For Each reverseitem As String In reverselist
                If col.ColumnName = reverseitem Then

                    Dim chrlist() As Char = sValToAppend.ToCharArray()
                    Dim digitString As String = ""
                    For Each chritem As Char In chrlist
                        If Char.IsDigit(chritem) Then
                            digitString += chritem
                        Else
                            If digitString <> "" Then
                                ' Replace swaps every occurrence of the digit run in the value,
                                ' not only the one just read.
                                sValToAppend = sValToAppend.ToString().Replace(digitString, StrReverse(digitString))
                            End If
                            digitString = ""
                        End If
                    Next
                    ' The run that ends the string is handled here, since the loop flushes a run
                    ' only when a non-digit follows it.
                    If digitString <> "" Then
                        sValToAppend = sValToAppend.ToString().Replace(digitString, StrReverse(digitString))
                    End If
                    sValToAppend = StrReverse(sValToAppend)

                    If (Not col.ReadOnly) Then
                        row(col.ColumnName) = sValToAppend
                    End If

                End If
            Next
        End If

        ' When both settings are set, only the reversecolseng list is used. Whichever list is
        ' used, the flag set below simply means the word contains a Hebrew letter.
        If Not sRevereseColsEng = "" Or Not sRevereseColsHeb = "" Then

            Dim revesereColsArray As String()

            If sRevereseColsEng = "" Then
                revesereColsArray = sRevereseColsHeb.Split(",")
            Else
                revesereColsArray = sRevereseColsEng.Split(",")
            End If

            For Each reverseitem As String In revesereColsArray
                If col.ColumnName = reverseitem Then
                    If sValToAppend.IndexOf(" "c) > -1 Then
                        Dim sCharArr As String() = sValToAppend.Split(" "c)

                        sValToAppend = ""

                        Dim sHebFinal As String = ""
                        Dim sEngFinal As String = ""
                        For Each schar As String In sCharArr
                            Dim chrlist() As Char = schar.ToCharArray()
                            Dim blnIsHeb As Boolean = False
                            Dim blnIsEng As Boolean = False

                            For Each chritem As Char In chrlist
                                If chritem.ToString().IndexOfAny(New Char() {"א", "ב", "ג", "ד", "ה", "ו", "ז", "ח", "ט", "י", "כ", "ל", "מ", "נ", "ס", "ע", "פ", "צ", "ק", "ר", "ש", "ת"}) > -1 Then
                                    If Not sRevereseColsEng = "" Then
                                        blnIsHeb = True
                                    Else
                                        blnIsEng = True
                                    End If
                                End If
                            Next

                            ' A word without Hebrew letters is reversed and put in front of the
                            ' current run, while words with Hebrew letters keep their order. With
                            ' the English list set, "abc def אב" builds "fed cba " from the first
                            ' two words, flushes it when "אב" arrives, and ends as "fed cba אב".
                            If (Not blnIsHeb) And (Not blnIsEng) Then
                                If (sHebFinal = "") And (Not sEngFinal = "") Then
                                    sValToAppend = sValToAppend.Trim()
                                    sValToAppend = sValToAppend + " " + sEngFinal
                                End If

                                sHebFinal = StrReverse(schar) + " " + sHebFinal
                                sEngFinal = ""
                            Else
                                If ((sEngFinal = "") And (Not sHebFinal = "")) Then
                                    sValToAppend = sValToAppend.Trim()
                                    sValToAppend = sValToAppend + " " + sHebFinal
                                End If

                                sEngFinal = sEngFinal + " " + schar
                                sHebFinal = ""
                            End If


                        Next

                        ' Whichever run is still open at the end is appended trimmed; at most one
                        ' of the two buffers is non-empty here.
                        If ((sEngFinal = "") And (Not sHebFinal = "")) Then
                            sValToAppend = sValToAppend.Trim()
                            sValToAppend = sValToAppend + " " + sHebFinal.Trim()
                        End If
                        If ((sHebFinal = "") And (Not sEngFinal = "")) Then
                            sValToAppend = sValToAppend.Trim()
                            sValToAppend = sValToAppend + " " + sEngFinal.Trim()
                        End If

                    Else
                        Dim chrlist() As Char = sValToAppend.ToCharArray()
                        Dim blnIsHeb As Boolean = False
                        Dim blnIsEng As Boolean = False

                        For Each chritem As Char In chrlist
                            If chritem.ToString().IndexOfAny(New Char() {"א", "ב", "ג", "ד", "ה", "ו", "ז", "ח", "ט", "י", "כ", "ל", "מ", "נ", "ס", "ע", "פ", "צ", "ק", "ר", "ש", "ת"}) > -1 Then
                                If Not sRevereseColsEng = "" Then
                                    blnIsHeb = True
                                Else
                                    blnIsEng = True
                                End If
                            End If
                        Next

                        If (Not blnIsHeb) And (Not blnIsEng) Then
                            sValToAppend = StrReverse(sValToAppend)
                        End If

                    End If

                End If
            Next
        End If

        Return sValToAppend

    End Function

    ''' <summary>
    ''' Sends localFile to the configured FTP server and returns the remote name used. A failed
    ''' license check throws before any connection is made.
    ''' </summary>
    Public Function upload(ByVal localFile As String) As String
        WriteInfoLog("Checking Plugin License.....")
        If (Not CheckLicense()) Then
            Throw New Exception("Authorization failed for user:" + GetSettings("apiuser", ""))
        End If

        Dim ftpFile As String = GetSettings("ftp", "")
        Dim ftpFolder As String = GetSettings("ftp_in_folder", "")

        Dim preText As String = GetSettings("prefix", "")
        Dim fname As String
        ' Upload-only, static-file and server runs rebuild the remote name from prefix and
        ' filename. It is timestamped unless the type is "activities" or is_ftp_out_static_name is
        ' "1". Otherwise the local name is reused.
        If (isOnlyUpload Or (Not Me.staticfile = "") Or RunFromWebService) Then
            Select Case Me.DataTypeAsString
                Case "activities"
                    fname = preText + GetSettings("filename", "")
                Case Else
                    If GetSettings("is_ftp_out_static_name", "") = "1" Then
                        fname = preText + GetSettings("filename", "")
                    Else
                        fname = preText + DateTime.Now.ToString("s").Replace("T", "_").Replace(":", "") + "_" + GetSettings("filename", "")
                    End If
            End Select
        Else
            fname = localFile
        End If

        Dim ftpConn As New EnterpriseDT.Net.Ftp.FTPConnection
        If ftpFile.Contains("//") Then
            ftpConn.ServerAddress = ftpFile.Substring(ftpFile.IndexOf("//") + 2, ftpFile.LastIndexOf("/") - ftpFile.IndexOf("//") - 2)
        Else
            ftpConn.ServerAddress = ftpFile
        End If

        ' Line breaks and surrounding spaces are stripped from the stored credentials before use.
        ftpConn.UserName = GetSettings("user", "").Replace(vbCrLf, "").Trim()
        ftpConn.Password = GetSettings("pass", "").Replace(vbCrLf, "").Trim()
        ftpConn.Connect()

        ' The session is closed whether the upload succeeds or fails.
        Try
            WriteInfoLog("connected to... " + ftpConn.ServerAddress + "  user: " + ftpConn.UserName)

            If (ftpFolder = "") Then
                ftpConn.ChangeWorkingDirectory(ftpFile.Substring(ftpFile.LastIndexOf("/") + 1, ftpFile.Length - ftpFile.LastIndexOf("/") - 1))
                WriteInfoLog("changing folder to... " + ftpFile.Substring(ftpFile.LastIndexOf("/") + 1, ftpFile.Length - ftpFile.LastIndexOf("/") - 1))
            Else
                ftpConn.ChangeWorkingDirectory(ftpFolder)
                WriteInfoLog("changing folder to... " + ftpFolder)
            End If

            ' Binary transfer keeps the file's bytes unchanged, which compressed output and
            ' non-ASCII encodings rely on.
            ftpConn.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.BINARY

            Dim localFilePath As String
            ' Upload-only and server paths are used as given, while local ones are joined to
            ' strPath, matching how DataTable2CSV_Change built writtenFile.
            If (isOnlyUpload Or RunFromWebService) Then
                localFilePath = localFile
            Else
                localFilePath = (strPath + localFile)
            End If

            WriteInfoLog("ftp file name: " + fname)
            WriteInfoLog("full ftp path: " + ftpFile + "/" + fname)
            WriteInfoLog("local file path: " + localFilePath)

            ' write_timeout must hold an integer, since CInt throws on an empty or non-numeric
            ' setting.
            ftpConn.Timeout = CInt(GetSettings("write_timeout", ""))
            ftpConn.UploadFile(localFilePath, fname)

            InvokeProcessStatus(statusCodes.SendingData, logText)
            WriteInfoLog(ftpConn.LastValidReply.ReplyText)
            WriteInfoLog("finished uploading file.")
            Return fname
        Finally
            ftpConn.Close()
        End Try
    End Function


End Class
