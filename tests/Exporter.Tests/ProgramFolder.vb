''' <summary>
''' The program reads its profiles from its own folder, the test output folder here. Each test
''' writes the settings files it needs there and everything it leaves is removed afterwards. The
''' code joins names to AppDomain.BaseDirectory as if it ended with a separator, as it does in a
''' start; in this test host it does not, so the form's files are found at InHost(name) (beside
''' the folder, prefixed with its name) and a started program's at AtStart(name).
''' </summary>
Public MustInherit Class ProgramFolder
    Implements IDisposable

    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Folders As String() = {Folder, Path.GetDirectoryName(Folder.TrimEnd("/"c, "\"c))}
    Private ReadOnly before As New HashSet(Of String)(Folders.SelectMany(AddressOf Directory.GetFileSystemEntries))
    Protected ReadOnly Temp As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "exporter-test-" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>A table of the given comma-separated columns, filled row by row from values.</summary>
    Public Shared Function Table(ByVal name As String, ByVal columns As String, ByVal ParamArray values() As String) As DataTable
        Dim t As New DataTable(name)
        For Each c As String In columns.Split(","c)
            t.Columns.Add(c)
        Next
        For i As Integer = 0 To values.Length - 1 Step t.Columns.Count
            t.Rows.Add(values.Skip(i).Take(t.Columns.Count).Cast(Of Object).ToArray())
        Next
        Return t
    End Function

    ''' <summary>Saves the tables as one of the program's settings files (in its folder unless a full path is given), as 001_ExporterEditor does.</summary>
    Public Shared Sub Save(ByVal fileName As String, ByVal ParamArray tables() As DataTable)
        Dim ds As New DataSet(Path.GetFileNameWithoutExtension(fileName))
        For Each t As DataTable In tables
            ds.Tables.Add(t)
        Next
        ds.WriteXml(If(Path.IsPathRooted(fileName), fileName, Path.Combine(Folder, fileName)))
    End Sub

    Public Shared Function Profile(ByVal name As String, ByVal ParamArray keyValues() As String) As DataTable
        Return Table(name, "key,value", keyValues)
    End Function

    Public Shared Function InHost(ByVal name As String) As String
        Return Folder & name
    End Function

    Public Shared Function AtStart(ByVal name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    ''' <summary>The one file that fits the path, whose file name may hold wildcards.</summary>
    Public Shared Function Output(ByVal pattern As String) As String
        Return Directory.GetFiles(Path.GetDirectoryName(pattern), Path.GetFileName(pattern)).Single()
    End Function

    ''' <summary>The web stand-in on 127.0.0.1 (its licence route always refuses), kept for the test.</summary>
    Protected ReadOnly web As New WebService.Server(FreePort())

    Public Sub New()
        web.Start()
    End Sub

    ''' <summary>The paths (with their query) and bodies the web stand-in was sent, in order.</summary>
    Protected Function Requests() As List(Of Newtonsoft.Json.Linq.JObject)
        If Not File.Exists(web.RequestLog) Then Return New List(Of Newtonsoft.Json.Linq.JObject)
        Return File.ReadAllLines(web.RequestLog).Select(AddressOf Newtonsoft.Json.Linq.JObject.Parse).ToList()
    End Function

    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Protected lastRun As Exporter.frmMain

    ' Writes the source (unless it names a file), runs profile "t" with the given settings and returns the output's lines.
    Protected Function Export(ByVal source As String, ByVal ParamArray keyValues() As String) As String()
        ' The output name holds the time to the second: an earlier export of the test goes first.
        Dim previous As String = InHost("o_*_t.csv")
        Array.ForEach(Directory.GetFiles(Path.GetDirectoryName(previous), Path.GetFileName(previous)), AddressOf File.Delete)
        Assert.True(Run(source, keyValues), lastRun.logText)
        Return File.ReadAllLines(Output(InHost("o_*_t.csv")))
    End Function

    Protected Function Run(ByVal source As String, ByVal ParamArray keyValues() As String) As Boolean
        If Not File.Exists(source) Then source = TempFile("src.csv", source)
        Save("MainSettings.xml", Profile("t", {"source", source, "newdelim", "44", "donotsend", "1", "prefix", "o_", "filename", "t.csv"}.Concat(keyValues).ToArray()))
        lastRun = ExporterFor("t")
        Return lastRun.ProcessCurrentFile()
    End Function

    Protected Function TempFile(ByVal name As String, Optional ByVal text As String = Nothing) As String
        Dim file As String = Path.Combine(Temp, name)
        If text IsNot Nothing Then IO.File.WriteAllText(file, text.Replace("|", vbLf))
        Return file
    End Function

    ' Starts Exporter.exe as a user does, from its folder or the one given, and waits for it to end on its timer.
    Protected Function RunProgram(ByVal args As String, Optional ByVal whileRunning As Action = Nothing, Optional ByVal startIn As String = Nothing) As Integer
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Folder, "Exporter.exe") & """ " & args)
        psi.WorkingDirectory = If(startIn, Folder)
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        If String.IsNullOrEmpty(psi.EnvironmentVariables("DISPLAY")) Then psi.EnvironmentVariables("DISPLAY") = ":99"
        Using p As Process = Process.Start(psi)
            If whileRunning IsNot Nothing Then whileRunning()
            Assert.True(p.WaitForExit(90000), "the program did not end on its timer")
            Return p.ExitCode
        End Using
    End Function

    Private ReadOnly forms As New List(Of Exporter.frmMain)

    ''' <summary>A new frmMain set to run the named profile, closed with the test.</summary>
    Protected Function ExporterFor(ByVal profileName As String) As Exporter.frmMain
        Dim f As New Exporter.frmMain
        f.CurrentFile = profileName
        forms.Add(f)
        Return f
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        web.Stop()
        For Each f As Exporter.frmMain In forms
            f.Dispose()
        Next
        For Each entry As String In Folders.SelectMany(AddressOf Directory.GetFileSystemEntries)
            If before.Contains(entry) Then Continue For
            If Directory.Exists(entry) Then Directory.Delete(entry, True) Else File.Delete(entry)
        Next
        Directory.Delete(Temp, True)
    End Sub
End Class

''' <summary>Debian's pyftpdlib serving a folder on 127.0.0.1 (user u, password p, writable).</summary>
Public Class FtpServer
    Implements IDisposable

    Public ReadOnly Port As Integer = ProgramFolder.FreePort()
    Private ReadOnly server As Process

    Public Sub New(ByVal root As String)
        Dim psi As New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -u u -P p -w -d """ & root & """")
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        psi.RedirectStandardOutput = True
        server = Process.Start(psi)
        server.BeginErrorReadLine()
        server.BeginOutputReadLine()
        For i As Integer = 1 To 100
            Try
                Using c As New Sockets.TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
    End Sub
End Class
