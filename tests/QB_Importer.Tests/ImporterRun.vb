''' <summary>
''' A program folder with QBImporter.exe and what a run needs (settings, mapping files, a company
''' file, a data folder), written by the test; Run starts the program the way a user does.
''' </summary>
Public MustInherit Class ImporterRun
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own folder under the temp path, removed by Dispose.
    ''' </summary>
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "qbimp-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly App As String = Path.Combine(Dir, "app")
    Protected ReadOnly Inbox As String = Path.Combine(Dir, "in")
    Protected ReadOnly CompanyFile As String = Path.Combine(Dir, "company.xml")
    ''' <summary>
    ''' Collects the program's stderr from the reader thread. Access goes through SyncLock because
    ''' AssertEnds reads it on the test thread.
    ''' </summary>
    Private ReadOnly errors As New Text.StringBuilder
    ''' <summary>The locale a run gets (LC_ALL), when set.</summary>
    Protected Locale As String

    Protected Sub New()
        Directory.CreateDirectory(App)
        Directory.CreateDirectory(Inbox)
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            Dim name As String = Path.GetFileName(f)
            ' StartsWith also takes files whose names begin with QBImporter.exe, such as its
            ' config. System.* brings the assemblies the program loads next to it.
            If name.StartsWith("QBImporter.exe") OrElse {"QBSDK.dll", "GPCommon.dll", "log4net.dll"}.Contains(name) OrElse name.StartsWith("System.") Then File.Copy(f, Path.Combine(App, name))
        Next
        ' The company file starts with one customer, Ann (ListID 30-1), and one custom field
        ' definition, Color. The account and custom-field tests depend on both.
        File.WriteAllText(CompanyFile, "<QBCompany><CustomerRet><ListID>30-1</ListID><EditSequence>100</EditSequence><Name>Ann</Name><FullName>Ann</FullName><Phone>111</Phone></CustomerRet>" &
                          "<DataExtDefRet><OwnerID>0</OwnerID><DataExtName>Color</DataExtName><DataExtType>STR255TYPE</DataExtType></DataExtDefRet></QBCompany>")
    End Sub

    ''' <summary>MainSettings.xml: the data folder, the company file and a short close timer, then kv; set in the file a run wrote, if there is one.</summary>
    Protected Sub Settings(ParamArray kv As String())
        Dim file As String = Path.Combine(App, "MainSettings.xml")
        ' The defaults come first, so kv can override them. For example, Settings("accountxml",
        ' "1") yields four pairs.
        Dim pairs As String() = {"folder", Inbox, "companyfile", CompanyFile, "timerinterval", "300"}.Concat(kv).ToArray()
        If Not IO.File.Exists(file) Then
            ' Without a file, the pairs are written as-is, so a key repeated in kv gives two rows.
            WriteTable(file, "settings", {"key", "value"}, pairs)
            Return
        End If
        Dim ds As New DataSet
        ds.ReadXml(file)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            ' With a file, each pair updates the row with that key or adds one. A key repeated in
            ' kv ends with its last value.
            Dim row As DataRow = ds.Tables(0).Select("key = '" & pairs(i) & "'").FirstOrDefault()
            If row Is Nothing Then ds.Tables(0).Rows.Add(pairs(i), pairs(i + 1)) Else row("value") = pairs(i + 1)
        Next
        ' Writes with an inline schema, so the column types read from the file are kept.
        ds.WriteXml(file, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>A mapping file (source expression, target) in the program folder.</summary>
    Protected Sub Mapping(name As String, ParamArray sourceTarget As String())
        ' With no pairs, the mapping file still exists but has no rows.
        WriteTable(Path.Combine(App, name & ".xml"), "map", {"source", "target"}, sourceTarget)
    End Sub

    ''' <summary>Writes rows of a table as a DataSet XML file; values run row by row.</summary>
    Protected Shared Sub WriteTable(file As String, tableName As String, columns As String(), values As String(), Optional more As DataTable = Nothing)
        Dim ds As New DataSet
        ds.Tables.Add(Table(tableName, columns, values))
        ' A second table, such as doctype, is written into the same file.
        If more IsNot Nothing Then ds.Tables.Add(more)
        ' Written without a schema, so the program reads every column as a string.
        ds.WriteXml(file)
    End Sub

    Protected Shared Function Table(name As String, columns As String(), values As String()) As DataTable
        Dim t As New DataTable(name)
        For Each c As String In columns
            t.Columns.Add(c)
        Next
        ' Values are cut into rows of columns.Length. For example, 2 columns and 6 values give 3
        ' rows; a short last chunk leaves its remaining columns empty.
        For i As Integer = 0 To values.Length - 1 Step columns.Length
            t.Rows.Add(values.Skip(i).Take(columns.Length).ToArray())
        Next
        Return t
    End Function

    Protected Function StartProgram(ParamArray args As String()) As Process
        ' The arguments are joined with spaces and are not quoted, so each one must be a single
        ' word.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(App, "QBImporter.exe") & """ " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.WorkingDirectory = App
        ' MONO_IOMAP=all lets Windows-style paths with backslashes and mixed case resolve to files
        ' under Mono.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        If Locale IsNot Nothing Then psi.EnvironmentVariables("LC_ALL") = Locale
        psi.RedirectStandardError = True
        Dim p As Process = Process.Start(psi)
        ' The handler is attached before BeginErrorReadLine starts reading, so no line is missed.
        AddHandler p.ErrorDataReceived, Sub(sender, e)
                                            SyncLock errors
                                                errors.AppendLine(e.Data)
                                            End SyncLock
                                        End Sub
        p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>Runs the program to its end on the close timer.</summary>
    Protected Sub Run(ParamArray args As String())
        ' A run passes only if the program ends by itself with exit code 0.
        AssertEnds(StartProgram(args))
    End Sub

    Protected Sub AssertEnds(p As Process)
        If Not p.WaitForExit(60000) Then
            p.Kill()
            ' Assert.Fail throws, so the exit code is not read from a process that was killed.
            Assert.Fail("the program did not end on its timer")
        End If
        ' The wait without a timeout also waits for the redirected stderr to be read to its end,
        ' so errors is complete.
        p.WaitForExit()
        SyncLock errors
            Assert.True(p.ExitCode = 0, "exit code " & p.ExitCode & ": " & errors.ToString())
        End SyncLock
    End Sub

    Protected Function Company() As XElement
        ' Loaded fresh on each call, so it shows what the last run wrote.
        Return XElement.Load(CompanyFile)
    End Function

    ''' <summary>The rows (erpid, wrntyid) of an id file the program keeps.</summary>
    Protected Function IdRows(file As String) As String()
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(App, file))
        ' Rows with an empty erpid are skipped. Each other row becomes "erpid=wrntyid".
        Return ds.Tables(0).Rows.Cast(Of DataRow).Where(Function(r) r("erpid").ToString <> "").Select(Function(r) r("erpid").ToString() & "=" & r("wrntyid").ToString()).ToArray()
    End Function

    Protected Function Moved(folder As String) As String()
        Dim d As String = Path.Combine(App, folder)
        ' If the folder was never made, the result is empty, so tests can compare against an empty
        ' list.
        If Not Directory.Exists(d) Then Return {}
        Return Directory.GetFiles(d).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    ''' <summary>The first row of a data file as the program rewrote it.</summary>
    Protected Shared Function FirstRow(file As String, Optional table As String = Nothing) As DataRow
        Dim ds As New DataSet
        ds.ReadXml(file)
        ' Takes the first table unless one is named. Rows(0) throws if the table has no rows.
        Return If(table Is Nothing, ds.Tables(0), ds.Tables(table)).Rows(0)
    End Function

    Protected Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free port. The listener is stopped so that the caller can
        ' bind that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes everything the test and the program wrote, the program folder included.
        Directory.Delete(Dir, True)
    End Sub
End Class

''' <summary>An SMTP server on 127.0.0.1 for one mail: offers AUTH LOGIN and keeps what it gets.</summary>
Public Class MailCatcher
    ''' <summary>
    ''' Port 0 makes the system choose the port, which Port then reports.
    ''' </summary>
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' A background thread, so a mail that never arrives does not keep the test process alive.
    ''' </summary>
    Private ReadOnly worker As Thread
    ''' <summary>
    ''' Written by the worker thread and read after Received has joined it.
    ''' </summary>
    Public User, Pass, Data As String

    Public Sub New()
        listener.Start()
        worker = New Thread(AddressOf Serve) With {.IsBackground = True}
        worker.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Serve()
        ' Serves exactly one connection, then stops listening.
        Using client As TcpClient = listener.AcceptTcpClient(), s As NetworkStream = client.GetStream()
            Dim r As New StreamReader(s)
            Dim w As New StreamWriter(s) With {.NewLine = vbCrLf, .AutoFlush = True}
            Dim decode = Function(l As String) Text.Encoding.UTF8.GetString(Convert.FromBase64String(l))
            w.WriteLine("220 localhost")
            Do
                Dim line As String = r.ReadLine()
                If line Is Nothing Then Exit Do
                Dim cmd As String = line.ToUpperInvariant()
                ' The EHLO reply offers only AUTH LOGIN.
                If cmd.StartsWith("EHLO") Then
                    w.WriteLine("250-localhost")
                    w.WriteLine("250 AUTH LOGIN")
                ElseIf cmd.StartsWith("AUTH LOGIN") Then
                    ' Each base64 prompt is answered with one base64 line, which is decoded to
                    ' plain text.
                    w.WriteLine("334 VXNlcm5hbWU6")
                    User = decode(r.ReadLine())
                    w.WriteLine("334 UGFzc3dvcmQ6")
                    Pass = decode(r.ReadLine())
                    w.WriteLine("235 ok")
                ElseIf cmd = "DATA" Then
                    w.WriteLine("354 go on")
                    Dim sb As New Text.StringBuilder
                    Do
                        line = r.ReadLine()
                        If line = "." Then Exit Do
                        sb.AppendLine(line)
                    Loop
                    Data = sb.ToString()
                    w.WriteLine("250 ok")
                ElseIf cmd = "QUIT" Then
                    w.WriteLine("221 bye")
                    Exit Do
                Else
                    ' Any other command, such as MAIL FROM or RCPT TO, is simply accepted.
                    w.WriteLine("250 ok")
                End If
            Loop
        End Using
        listener.Stop()
    End Sub

    Public Function Received() As Boolean
        ' True only if the exchange ended within 10 seconds and a DATA block was read.
        Return worker.Join(10000) AndAlso Data IsNot Nothing
    End Function
End Class
