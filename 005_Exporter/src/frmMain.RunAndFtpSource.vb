' Prepares and drives an export run from a form: it turns mapping rows into a rename table and
' constant-value expression entries, reformats listed date and number columns by configured
' formats and culture, and picks which profiles to export before starting the background worker.
' Those choices come from a Base64 command-line argument, from plain arguments or from
' FileSettings.xml. Results land in shared fields: exportArray, pExpresssionTable and the two
' flags. A license check calls a web API, and the FTP helpers share ConnectToFtp, whose callers
' close the connection in Finally.
Imports System.Xml
Imports System.IO
Imports System.Threading
Imports System.Web
Imports Pepperi.SDK.Appforms.Tools
Imports GenericParsing
Imports System.ComponentModel.BackgroundWorker

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True by AddSourceExpresssionColumns once any constant mapping row yields an expression
    ''' entry; nothing here resets it.
    ''' </summary>
    Dim isToAddExpressions As Boolean
    ''' <summary>
    ''' Set True once InitChangerTableFromMapping has filled the rename table.
    ''' </summary>
    Dim bToChange As Boolean

    ''' <summary>
    ''' One element per profile to run, filled by ProcessAllFiles just before the worker starts.
    ''' </summary>
    Public exportArray() As Object

    ''' <summary>
    ''' Listeners are optional; InvokeProcessStatus and InvokeCheckExit check for Nothing before
    ''' calling either delegate.
    ''' </summary>
    Public ProcessStatusInvoker As ProcessStatusDelegate
    Public CheckExitInvoker As CheckExitDelegate

    ''' <summary>
    ''' Holds type, exp and newcol rows; rebuilt from scratch on each AddSourceExpresssionColumns
    ''' call.
    ''' </summary>
    Private pExpresssionTable As DataTable

    ''' <summary>
    ''' For each mapping row, adds an old/new pair to ChangerTable and copies the chosen name back
    ''' into a new "new" column of MappingTable. For example, source Qty with new_col_name Quantity
    ''' gives Qty to Quantity, and an empty new_col_name gives Qty to Qty. MappingTable must not
    ''' already have a "new" column, or Columns.Add throws. ChangerTable needs old and new columns.
    ''' </summary>
    Private Sub InitChangerTableFromMapping(ByVal ChangerTable As DataTable, ByVal MappingTable As DataTable)
        MappingTable.Columns.Add("new")

        For Each r As DataRow In MappingTable.Rows
            Dim orgName As String = r("source")
            Dim newName As String = r("new_col_name")
            Dim newRow As DataRow = ChangerTable.NewRow

            If newName <> "" Then
                newRow("old") = orgName
                newRow("new") = newName
            Else
                newRow("old") = orgName
                newRow("new") = orgName
            End If
            ChangerTable.Rows.Add(newRow)
            r("new") = newRow("new")
        Next
        bToChange = True
        ' Both tables are committed, so the added and edited rows now count as Unchanged.
        ChangerTable.AcceptChanges()
        MappingTable.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Each is_const='1' mapping row becomes an expression entry: exp is the row's original source,
    ''' and newcol is new_col_name or, if that is empty, target. The row's source is then
    ''' overwritten with that column name, so the constant is handled like an ordinary source
    ''' column. Example: source X, empty new_col_name, target Currency gives exp X and newcol
    ''' Currency, and source becomes Currency.
    ''' </summary>
    Private Sub AddSourceExpresssionColumns(ByVal ExportObjecMapping As DataTable, ByVal ExportedDataTable As DataTable)
        pExpresssionTable = New DataTable
        If Not pExpresssionTable.Columns.Contains("type") Then
            pExpresssionTable.Columns.Add("type")
        End If
        If Not pExpresssionTable.Columns.Contains("exp") Then
            pExpresssionTable.Columns.Add("exp")
        End If
        If Not pExpresssionTable.Columns.Contains("newcol") Then
            pExpresssionTable.Columns.Add("newcol")
        End If

        ' The filter compares is_const to the text '1'. Rewriting source inside the loop leaves
        ' is_const alone, so rows stay in the view while it is iterated.
        Dim dvConst As New DataView(ExportObjecMapping, "is_const='1'", "", DataViewRowState.CurrentRows)
        For Each r As DataRowView In dvConst
            Dim newColName As String
            If r.Row.Item("new_col_name") <> "" Then
                newColName = r.Row.Item("new_col_name")
            Else
                newColName = r.Row.Item("target")
            End If

            isToAddExpressions = True
            Dim dr As DataRow
            dr = pExpresssionTable.NewRow
            ' Every constant column is recorded as a string column.
            dr("type") = "System.String"
            dr("exp") = r.Row.Item("source").ToString
            dr("newcol") = newColName
            pExpresssionTable.Rows.Add(dr)
            r.Row.Item("source") = newColName
        Next
    End Sub

    ''' <summary>
    ''' Runs only when a date or number format is set. It splits the configured comma-separated
    ''' column lists, trims each name, and replaces each cell that passes IsDate or IsNumeric with
    ''' its formatted string. Example: number format 0.00 turns 3.456 into "3.46". Each listed name
    ''' must be a column of ExportedDataTable.
    ''' </summary>
    Private Sub ChangeFormatOfAllColumns(ByVal ExportedDataTable As DataTable)
        Dim strDateFormat As String = GetSettings("exporter_dates_format", "").Trim
        Dim strNumberFormat As String = GetSettings("exporter_numbers_format", "").Trim
        Dim strDateColumns As String
        Dim strNumberColumns As String
        Dim arrDateColumns() As String
        Dim arrNumberColumns() As String
        Dim sCulture As String
        Dim oldCulture As System.Globalization.CultureInfo

        If strDateFormat <> "" Or strNumberFormat <> "" Then
            strDateColumns = GetSettings("exporter_dates_format_columns", "")
            strNumberColumns = GetSettings("exporter_numbers_format_columns", "")
            ' A named culture applies to both parsing and formatting until it is restored after
            ' the loop. An invalid name makes the CultureInfo constructor throw before anything is
            ' switched.
            sCulture = GetSettings("exporter_culture", "")
            If sCulture <> "" Then
                oldCulture = Thread.CurrentThread.CurrentCulture
                Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(sCulture)
            End If

            If strDateColumns.Trim <> "" Then
                arrDateColumns = strDateColumns.Split(",")
            End If
            If strNumberColumns.Trim <> "" Then
                arrNumberColumns = strNumberColumns.Split(",")
            End If
            For Each r As DataRow In ExportedDataTable.Rows
                If Not arrDateColumns Is Nothing Then
                    If arrDateColumns.Length > 0 Then
                        For Each strColName As String In arrDateColumns
                            strColName = strColName.Trim
                            ' And does not short-circuit, so the cell is read even when the format
                            ' is empty. A failed conversion or write-back is logged and the cell
                            ' keeps its value.
                            If (IsDate(r(strColName)) And strDateFormat <> "") Then
                                Try
                                    r(strColName) = CDate(r(strColName)).ToString(strDateFormat)
                                Catch ex As Exception
                                    WriteErrorLog("error while processing format for column: " & strColName & " format: " & strDateFormat & " details: " & ex.ToString)
                                End Try
                            End If
                        Next
                    End If
                End If
                If Not arrNumberColumns Is Nothing Then
                    If arrNumberColumns.Length > 0 Then
                        For Each strColName As String In arrNumberColumns
                            strColName = strColName.Trim
                            If (IsNumeric(r(strColName)) And strNumberFormat <> "") Then
                                Try
                                    r(strColName) = CDbl(r(strColName)).ToString(strNumberFormat)
                                Catch ex As Exception
                                    WriteErrorLog("error while processing format for column: " & strColName & " format: " & strNumberFormat & " details: " & ex.ToString)
                                End Try
                            End If
                        Next
                    End If
                End If
            Next
            ' Puts back the culture captured above, so later code on this thread parses as before.
            If sCulture <> "" Then
                Thread.CurrentThread.CurrentCulture = oldCulture
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resets the file counter, points strPath at the application folder where ProcessAllFiles
    ''' looks for FileSettings.xml, and leaves Timer1 off with a 20-second interval. Errors are
    ''' logged, not thrown.
    ''' </summary>
    Public Sub InitGeneralParams()
        Try
            CurrentFile = 0
            strPath = AppDomain.CurrentDomain.BaseDirectory

            Timer1.Enabled = False
            Timer1.Interval = 20000

        Catch ex As Exception
            WriteErrorLog(ex.ToString)
        End Try
    End Sub

    Public Sub ProcessAllFiles()

        Dim args() As String = System.Environment.GetCommandLineArgs
        If args.Length > 1 Then

            ' After the three-character prefix comes Base64 text that decodes as UTF-8 to the path
            ' of a DataSet XML with schema. That file alone is exported, and End then terminates
            ' the process.
            If args(1).StartsWith("$$$") Then
                'this app run from remote server - run on 1 zip.
                IsRunOnDesktopRemotely = True
                WriteDebugLog("running from remote server")
                Dim strB64 As String = args(1)
                strB64 = strB64.Substring(3, strB64.Length - 3)
                Dim file As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(strB64))
                WriteDebugLog("config file name is : " + file)

                Dim ds As New DataSet
                ds.ReadXml(file, XmlReadMode.ReadSchema)

                Dim filename As String = Path.GetFileNameWithoutExtension(file)
                ' ds.Tables returns Nothing for a missing table; settings_table must exist because
                ' its row count is logged below.
                Dim st As DataTable = ds.Tables("settings_table")
                Dim ft As DataTable = ds.Tables("format_table")
                Dim rt As DataTable = ds.Tables("replace_table")
                Dim spt As DataTable = ds.Tables("split_table")
                Dim jt As DataTable = ds.Tables("join_table")
                Dim mt As DataTable = ds.Tables("mapping_table")
                Dim ut As DataTable = ds.Tables("union_table")
                Dim sqlT As DataTable = ds.Tables("sql_table")
                Dim pt As DataTable = ds.Tables("pivot_table")

                WriteDebugLog("exporting data with remote settings file . rows number: " + st.Rows.Count.ToString)
                ' An empty rename table with the old and new columns InitChangerTableFromMapping
                ' writes to.
                Dim chT As DataTable = New DataTable
                chT.Columns.Add("old")
                chT.Columns.Add("new")
                chT.Columns.Add("wrnty")

                ExportData(st, sqlT, chT, ft, spt, rT, jT, pt, uT, mt, Nothing, "", False, 0, filename)

                End

            ElseIf args(1).IndexOf("$") = 0 Then
                'this means that the config file is attached to GP in order to debug.
                Me.Visible = True
                Me.WindowState = FormWindowState.Normal
                ' Only the leading "$" is removed, so the rest is read below as a profile name.
                args(1) = args(1).Substring(1, args(1).Length - 1)
            End If
        End If

        Dim counter As Integer

        If File.Exists(strPath & "FileSettings.xml") = False Then
            ' exportArray gets one slot per profile: here the first table, below one per name or
            ' argument.
            ReDim exportArray(0)
            ' With no settings file, the single slot holds the integer 0 rather than a profile
            ' name.
            exportArray(0) = 0
            backProcess.RunWorkerAsync()
            Exit Sub
        Else
            Dim dsettingsTable As New DataSet
            dsettingsTable.ReadXml(strPath & "FileSettings.xml")
            ' Length 1 means only the executable path was passed.
            If args.Length = 1 Then
                'there are no args - run from files
                counter = 0
                ' A settings table with no rows gives ReDim(-1), a zero-length array.
                ReDim exportArray(dsettingsTable.Tables(0).Rows.Count - 1)
                WriteInfoLog("Processing all files on FileSettings.xml:  ")
                For Each profileRow As DataRow In dsettingsTable.Tables(0).Rows
                    exportArray(counter) = profileRow("name")
                    counter += 1
                Next
            Else
                Dim iProfile As Integer = 0
                ' Example: exe p1 p2 gives Length 3, so ReDim(1) makes two slots holding p1 and
                ' p2.
                ReDim exportArray(args.Length - 2)
                For i As Integer = 1 To args.Length - 1
                    exportArray(iProfile) = args(i)
                    iProfile += 1
                Next
            End If
            ' RunWorkerAsync throws if the worker is already busy.
            backProcess.RunWorkerAsync()
        End If
    End Sub


    ''' <summary>
    ''' Skipped, returning True, for webapi var3 or web-service runs. Otherwise it sends a GET to
    ''' authorizeurl with pluginId set to the plugin setting, or generic when that is empty. Only an
    ''' Ok code leaves the message empty and returns True; any other code logs its message and
    ''' returns False.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        If GetSettings("webapi", "") = "var3" Or RunFromWebService = True Then
            'skip license check it we run from portal via API.
            WriteDebugLog("skipping license check..")
            Return True
        End If
        Dim strMessage As String = ""
        Dim webReturnMessage As String
        Dim loginStatus As GPCommon.APILoginResponse
        webReturnMessage = SendJson(HttpUtility.UrlPathEncode(GetSettings("authorizeurl", "") & "?pluginId=" & IIf(GetSettings("plugin", "") = "", "generic", GetSettings("plugin", ""))), "", "GET")
        ' Exceptions from the request or deserialization are not caught here.
        loginStatus = Newtonsoft.Json.JsonConvert.DeserializeObject(webReturnMessage, GetType(GPCommon.APILoginResponse))

        Select Case loginStatus.ResponseStatus.Code
            Case GPAPILoginResponse.LoginDenied
                strMessage = "User name or password are incorrect." & vbCrLf & "Please try again."
            Case GPAPILoginResponse.AccountExpired
                strMessage = "Account Expired." & vbCrLf & "Please contact Pepperi."
            Case GPAPILoginResponse.MissingExportLicense
                strMessage = "This account does not have Plugin License." & vbCrLf & "Please contact Pepperi."
            Case GPAPILoginResponse.Ok

            Case Else
                strMessage = "Got an error from Pepperi API. Error Code: " & loginStatus.ResponseStatus.Code & " Error Message: " & loginStatus.ResponseStatus.Message
        End Select

        If strMessage = "" Then
            'means we didnt found no reason not to let the file to run.
            Return True
        Else
            WriteInfoLog(strMessage)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Forwards status to the listener if one is set; otherwise the call is dropped.
    ''' </summary>
    Private Sub InvokeProcessStatus(ByVal status As statusCodes, ByVal Message As String)
        If Not ProcessStatusInvoker Is Nothing Then
            ProcessStatusInvoker(status, Message)
        Else
            ' Nobody is listening
        End If
    End Sub

    ''' <summary>
    ''' Returns the listener's answer.
    ''' </summary>
    Private Function InvokeCheckExit() As Boolean
        If Not CheckExitInvoker Is Nothing Then
            Return CheckExitInvoker()
        Else
            ' Nobody is listening
        End If
        ' With no listener this returns False.
        Return False
    End Function

    ''' <summary>
    ''' Deletes ftp_source_file_name in the configured folder and returns that name; any failure is
    ''' wrapped. If ConnectToFtp throws, ftp stays Nothing and Finally skips Close, since
    ''' ConnectToFtp already closed it.
    ''' </summary>
    Private Function DeleteFromFtp() As String
        Dim ftp As EnterpriseDT.Net.Ftp.FTPConnection = Nothing
        Try
            ftp = ConnectToFtp()
            Dim FileNm As String = GetSettings("ftp_source_file_name", "")
            ftp.DeleteFile(FileNm)
            Return FileNm
        Catch ex As Exception
            Throw New Exception("Error while deleting file from FTP", ex)
        Finally
            If ftp IsNot Nothing Then ftp.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens and returns a connection in the configured folder, in binary mode, and the caller must
    ''' close it. Line breaks are stripped from the user name and password, and the password is
    ''' masked in the log. The folder setting is URL-decoded, so %2Fin becomes /in.
    ''' </summary>
    Private Function ConnectToFtp() As EnterpriseDT.Net.Ftp.FTPConnection
        Dim ftp As EnterpriseDT.Net.Ftp.FTPConnection = New EnterpriseDT.Net.Ftp.FTPConnection
        Try
            ftp.ServerAddress = GetSettings("ftp_source_server", "")
            WriteDebugLog("ftp_source_server: " + GetSettings("ftp_source_server", ""))
            WriteDebugLog("ftp_source_user: " + GetSettings("ftp_source_user", ""))
            WriteDebugLog("ftp_source_pass: ********")
            ftp.UserName = GetSettings("ftp_source_user", "").Replace(vbCrLf, "").Trim
            ftp.Password = GetSettings("ftp_source_pass", "").Replace(vbCrLf, "").Trim
            ftp.Connect()
            Dim ftpFileDir As String = Web.HttpUtility.UrlDecode(GetSettings("ftp_source_folder", ""))
            ftp.ChangeWorkingDirectory(ftpFileDir)
            ftp.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.BINARY
            ' The timeout text, 120000 ms by default, is implicitly converted to a number;
            ' non-numeric text throws and is wrapped.
            ftp.Timeout = GetSettings("ftp_source_timeout", "120000")
            Return ftp
        Catch ex As Exception
            ' A connection that opened before the failure is closed.
            ftp.Close()
            Throw New Exception("Error while connecting to FTP", ex)
        End Try
    End Function

    ''' <summary>
    ''' Downloads the whole file into memory and writes it to the application folder under the same
    ''' name, replacing any existing copy. It returns the local path, or an empty string when the
    ''' server replies 550.
    ''' </summary>
    Private Function DownloadFromFtp() As String
        Dim ftp As EnterpriseDT.Net.Ftp.FTPConnection = Nothing
        Try
            ftp = ConnectToFtp()
            Dim FileNm As String = AppDomain.CurrentDomain.BaseDirectory & GetSettings("ftp_source_file_name", "")

            Dim fileBytes() As Byte = ftp.DownloadByteArray(GetSettings("ftp_source_file_name", ""))
            File.WriteAllBytes(FileNm, fileBytes)
            Return FileNm
        Catch ftpExcp As EnterpriseDT.Net.Ftp.FTPException
            If ftpExcp.ReplyCode = 550 Then
                'no file to download
                Return ""
            Else
                ' Other FTP errors are logged and thrown like any other download failure.
                WriteDebugLog("Error while downloading file from FTP. " & ftpExcp.ToString)
                Throw New Exception("Error while downloading file from FTP.", ftpExcp)
            End If
        Catch ex As Exception
            ' Other exceptions are wrapped with the same message but are not debug-logged.
            Throw New Exception("Error while downloading file from FTP.", ex)
        Finally
            If ftp IsNot Nothing Then ftp.Close()
        End Try
    End Function

End Class
