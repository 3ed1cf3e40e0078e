' Runs a queue of named exports on a background worker, one entry per run, and ends the process
' through a shutdown timer once the queue runs out. ProcessAllFiles fills exportArray from the
' command-line arguments, from a "$$$"-prefixed base64 config path, or from a default list, and
' then starts the worker. DoWork exports the entry at exportCounter, and RunWorkerCompleted
' restarts the worker while the next slot holds a name. In online mode each result is serialized
' to XML and posted to a URL taken from settings. Otherwise, after the last export, another
' executable is started with the same arguments.
Imports System.IO
Imports System
Imports System.Text
Imports log4net
Imports System.Xml.Serialization
Imports System.Net
Imports System.Xml
Imports Microsoft.VisualBasic


Public Class frmMain
    ''' <summary>
    ''' Built in ProcessAllFiles before the worker first starts. It is then read from both the
    ''' worker thread and the UI thread.
    ''' </summary>
    Dim qbProcess As ProcessHandler
    Dim WithEvents backProcess As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' The export queue has 21 slots. An unset slot is Nothing, which Visual Basic's string
    ''' comparison treats as equal to "", so the first unset slot ends the queue.
    ''' </summary>
    Dim exportArray(20) As String
    Dim icoTray As Icon       'tray icon
    ''' <summary>
    ''' Index of the next queue entry to export. Only DoWork changes it.
    ''' </summary>
    Dim exportCounter As Integer
    Dim userParameters() As String
    Dim RunFromOnline As Boolean        'depicts whether to run application in online mode, once DLL application is ready
    Dim CurrentOnlineConfigFile As String
    Dim OnlineFullDataSet As New DataSet()

    Private Sub ProcessAllFiles()

        tmrLog.Enabled = False

        tmrShutdown.Enabled = False

        ' Index 0 is the executable path, so a length of 1 means the user gave no arguments.
        userParameters = System.Environment.GetCommandLineArgs

        If userParameters.Length > 1 Then

            ' The "$$$" prefix selects online mode. The rest of the argument is base64 of a UTF-8
            ' path, and Substring(3) strips the prefix before decoding.
            If userParameters(1).Substring(0, 3) = "$$$" Then
                Dim cp As String = userParameters(1)
                cp = cp.Substring(3, cp.Length - 3)
                RunFromOnline = True

                CurrentOnlineConfigFile = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(cp))


                'taking fresh copy of SQLData set incase two export functions are called
                OnlineFullDataSet = New DataSet()
                ' The config XML must contain a table named settings_table, which ProcessHandler
                ' reads settings from.
                OnlineFullDataSet.ReadXml(CurrentOnlineConfigFile)

                qbProcess = New ProcessHandler(OnlineFullDataSet.Tables("settings_table"))

            Else
                qbProcess = New ProcessHandler
            End If

        Else
            qbProcess = New ProcessHandler
        End If

        ' The setting is a string converted implicitly to milliseconds. The default of 20000 gives
        ' 20 seconds.
        tmrShutdown.Interval = qbProcess.GetSettings("timerinterval", "20000")
        qbProcess.backProcess = backProcess

        ' If reading the form icon fails, icoTray stays Nothing.
        Try
            icoTray = Me.Icon
        Catch E As Exception

        End Try


        NotifyIcon1.Icon = icoTray

        ' With no arguments, ten exports run in this fixed order.
        If userParameters.Length = 1 Then
            exportArray(0) = "items"
            exportArray(1) = "per_item_prices"
            exportArray(2) = "fixed_prices"
            exportArray(3) = "customers"
            exportArray(4) = "aging"
            exportArray(5) = "debts"
            exportArray(6) = "invoices"
            exportArray(7) = "credit_memos"
            exportArray(8) = "inventory_sites"
            exportArray(9) = "inventory_items"

            backProcess.RunWorkerAsync()
        Else

            ' Each argument becomes one queue entry, with extra entries added after some names.
            ' Example: arguments "items customers" with export_prices set to 1 queue items,
            ' per_item_prices, fixed_prices, customers, aging, and slot 5 stays empty.
            If userParameters(1).Substring(0, 3) <> "$$$" Then
                Dim i As Integer = 0
                For argIndex = 1 To userParameters.Length - 1

                    exportArray(i) = userParameters(argIndex)

                    If exportArray(i) = "items" And qbProcess.GetSettings("export_prices", "") = "1" Then
                        i = i + 1
                        exportArray(i) = "per_item_prices"
                        i = i + 1
                        exportArray(i) = "fixed_prices"
                    End If

                    If exportArray(i) = "customers" Then
                        i = i + 1
                        exportArray(i) = "aging"
                    End If

                    ' Moves past the last slot written, so the next argument doesn't overwrite an
                    ' added entry.
                    i = i + 1
                Next
                backProcess.RunWorkerAsync()
            Else

                Dim strFirstArgument As String = ""

                ' Online mode runs exactly one export, chosen by data_type. An unknown code starts
                ' nothing, and the shutdown timer then ends the app.
                Select Case qbProcess.GetSettings("data_type", "")

                    Case "110" : strFirstArgument = "items"
                    Case "111" : strFirstArgument = "customers"
                    Case "112" : strFirstArgument = "per_item_prices"
                    Case "113" : strFirstArgument = "fixed_prices"
                    Case "114" : strFirstArgument = "aging"
                    Case "115" : strFirstArgument = "debts"
                    Case "116" : strFirstArgument = "invoices"

                End Select

                If strFirstArgument <> "" Then
                    exportArray(0) = strFirstArgument
                    backProcess.RunWorkerAsync()
                Else
                    ' With nothing queued, the timer is the only thing that ends the app.
                    tmrShutdown.Enabled = True
                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Runs on the worker thread. Any exception thrown here, including from the HTTP send, surfaces
    ''' in RunWorkerCompleted rather than on the UI thread.
    ''' </summary>
    Private Sub backProcess_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles backProcess.DoWork

        Dim filetoProcess = exportArray(exportCounter)
        ' The counter advances before the export, so later exports still run after a failed export
        ' or a failed send. RunWorkerCompleted reads the new value to find the next entry.
        exportCounter = exportCounter + 1

        ' On success, SendResponseToServer reads the exported file at qbProcess.filePath, so the
        ' export must have written it.
        If qbProcess.ExportFile(filetoProcess) Then

            'completed successfully
            If RunFromOnline Then
                'send success to server

                qbProcess.WriteInfoLog("sending success result to server...")
                SendResponseToServer(True)


            End If

            qbProcess.WriteInfoLog("sent")

        Else
            'some error
            If RunFromOnline Then
                'send failure to server
                qbProcess.WriteInfoLog("sending failure result to server...")
                SendResponseToServer(False)
            End If
            qbProcess.WriteInfoLog("sent")

        End If

    End Sub

    ''' <summary>
    ''' Cancelling the close keeps the process alive. Only tmrShutdown ends it.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = True
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' The form stays hidden, and processing starts as soon as it loads.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        Text = Text & "   Version: " & My.Application.Info.Version.ToString
        ProcessAllFiles()
    End Sub

    Private Sub tmrLog_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLog.Tick

    End Sub

    ''' <summary>
    ''' Called from RunWorkerCompleted, when the worker is no longer busy, so RunWorkerAsync can
    ''' start it again.
    ''' </summary>
    Sub RunNextExport()
        backProcess.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It replaces the whole box with the accumulated log and moves the
    ''' caret to the end.
    ''' </summary>
    Private Sub backProcess_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles backProcess.ProgressChanged
        RichTextBox1.Text = qbProcess.logText
        RichTextBox1.SelectionStart = RichTextBox1.TextLength
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after each export. It either chains the next export or finishes up.
    ''' </summary>
    Private Sub backProcess_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backProcess.RunWorkerCompleted


        ' exportCounter already points past the finished entry. Example: a single online export in
        ' slot 0 leaves the counter at 1, and slot 1 is Nothing, so processing finishes.
        If exportArray(exportCounter) <> "" Then
            RunNextExport()
            Exit Sub
        Else

            RichTextBox1.Text = qbProcess.logText
            RichTextBox1.SelectionStart = RichTextBox1.TextLength

            ' Example: 20000 / 1000 displays "20" seconds.
            RichTextBox1.AppendText("finished processing all files...closing app within " & (CInt(qbProcess.GetSettings("timerinterval", "20000")) / 1000).ToString & " seconds....." & vbNewLine & vbNewLine)

            If RunFromOnline Then

            Else
                ' A missing setting yields the default path. The path is resolved again through
                ' GetFilePath, which applies the same fallback when the setting is empty.
                Dim fileToExecute As String = qbProcess.GetSettings("run_exe_path", ".\exporter\Exporter.exe")
                If fileToExecute <> "" Then
                    Try

                        fileToExecute = qbProcess.GetFilePath(IIf(qbProcess.GetSettings("run_exe_path", "") = "", ".\exporter\Exporter.exe", qbProcess.GetSettings("run_exe_path", "")))
                        Dim arguments As String


                        ' With arguments, they are joined with spaces and trimmed. Example: "items
                        ' customers" is passed on unchanged.
                        If userParameters.Length = 1 Then
                            RichTextBox1.AppendText("staring process: " & fileToExecute & vbNewLine)
                            Process.Start(fileToExecute)

                        Else

                            For x = 1 To userParameters.Length - 1
                                arguments = arguments & userParameters(x) & " "
                            Next

                            RichTextBox1.AppendText("staring process: " & fileToExecute & " " & arguments.Trim & vbNewLine)
                            Process.Start(fileToExecute, arguments.Trim)

                        End If

                    Catch ex As Exception
                        ' A failed start is only logged, and shutdown still proceeds.
                        qbProcess.WriteErrorLog(ex.ToString)
                    End Try
                End If

            End If

            tmrShutdown.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the result message. On success it carries the exported file's text, decoded with the
    ''' encoding-out setting or the system default when that setting is empty.
    ''' </summary>
    Private Sub SendResponseToServer(ByVal IsSuccess As Boolean)

        Dim xr As New RemoteResponse

        If IsSuccess Then
            xr.Result = RemoteResponse.ResultType.ExportResponse_Success

            Dim encoderQb As Encoding
            If qbProcess.GetSettings("encoding-out", "") = "" Then
                encoderQb = System.Text.Encoding.Default
            Else
                encoderQb = System.Text.Encoding.GetEncoding(qbProcess.GetSettings("encoding-out", ""))
            End If
            xr.FileContent = File.ReadAllText(qbProcess.filePath, encoderQb)

        Else
            xr.Result = RemoteResponse.ResultType.ExportResponse_Failure
        End If

        ' Task and client ids are copied from settings into every response.
        xr.TaskLogId = qbProcess.GetSettings("tasklogid", "")
        xr.ClientId = qbProcess.GetSettings("clientid", "")

        xr.LogDetails = qbProcess.DebugMessage

        ' XmlSerializer writes the public fields, with Result as its enum member name.
        Dim ser As New XmlSerializer(xr.GetType)
        ' A plain StringWriter reports UTF-16. This one reports UTF-8, so the XML declaration
        ' matches the bytes SendXML sends.
        Dim sw = New ExtentedStringWriter(Encoding.UTF8)
        ser.Serialize(sw, xr)
        Dim strXML As String = sw.ToString

        ' Overwrites test.xml in the current working directory on each send.
        File.WriteAllText("test.xml", strXML)

        SendXML(qbProcess.GetSettings("signalr_export_response_url", ""), strXML, "POST")

    End Sub

    ''' <summary>
    ''' Encodes the body as UTF-8 and sets ContentLength to its byte count before writing. The body
    ''' is sent only for POST, and the response text is returned. Errors from GetResponse propagate
    ''' to the caller.
    ''' </summary>
    Private Function SendXML(ByVal url As String, ByVal XMLContent As String, ByVal httpMethod As String) As String

        Dim result As String = Nothing
        Dim request As HttpWebRequest = HttpWebRequest.Create(url)
        request.Method = httpMethod
        request.Accept = "application/xml"
        request.ContentType = "application/xml"

        Dim encoding As UTF8Encoding = New UTF8Encoding()
        Dim byteArray As Byte() = encoding.GetBytes(XMLContent)

        request.ContentLength = byteArray.Length

        If httpMethod = "POST" Then
            Using dataStream As Stream = request.GetRequestStream()
                dataStream.Write(byteArray, 0, byteArray.Length)
            End Using
        End If

        Using response As HttpWebResponse = request.GetResponse()
            Dim reader As StreamReader = New StreamReader(response.GetResponseStream())
            result = reader.ReadToEnd()
            reader.Close()
        End Using

        Return result
    End Function

    ''' <summary>
    ''' The icon is hidden and disposed before End, so it doesn't linger in the tray after the
    ''' process terminates.
    ''' </summary>
    Private Sub tmrShutdown_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrShutdown.Tick

        NotifyIcon1.Visible = False
        NotifyIcon1.Dispose()
        End
    End Sub

    ''' <summary>
    ''' The only way to show the hidden form is clicking the tray icon.
    ''' </summary>
    Private Sub NotifyIcon1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
    End Sub

End Class

''' <summary>
''' A StringWriter whose Encoding property returns the encoding given to its constructor.
''' </summary>
Public NotInheritable Class ExtentedStringWriter
    Inherits StringWriter

    Private ReadOnly stringWriterEncoding As Encoding

    Public Sub New(ByVal desiredEncoding As Encoding)

        stringWriterEncoding = desiredEncoding
    End Sub

    Public Overrides ReadOnly Property Encoding As Encoding
        Get
            Return stringWriterEncoding
        End Get
    End Property
End Class


''' <summary>
''' The payload posted to the server, built by SendResponseToServer.
''' </summary>
Public Class RemoteResponse

    Enum ResultType As Integer
        ExportResponse_Success = 1
        ExportResponse_Failure = 2

    End Enum

    Public Result As ResultType
    Public FileContent As String
    Public LogDetails As String
    Public TaskLogId As String
    Public ClientId As String

End Class
