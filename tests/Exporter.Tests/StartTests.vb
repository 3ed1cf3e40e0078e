''' <summary>Issue 6: the program from its own start, the FTP source and the licence-checked upload.</summary>
Public Class StartTests
    Inherits ProgramFolder

    ''' <summary>
    ''' Started with no arguments, the program runs every profile that FileSettings lists, p1 and
    ''' then p2, and must exit with code 0 once its timer ends.
    ''' </summary>
    <Fact>
    Public Sub DesktopRun_RunsEveryProfileOfFileSettings_ThenEndsOnTheTimer()
        ' The file is written in Windows-1252, so "Anné" comes back right only through
        ' encoding-in. The rows "0;skipped;0" and "9;trailer;0" are dropped by skipstart 1 and
        ' skipend 1, and "3;Dropped;1" is dropped by the filter. The quoted "Smith, John" keeps
        ' its comma, so the comma-delimited output has to quote it again.
        File.WriteAllText(Path.Combine(Temp, "in1.csv"), "id;name;price" & vbLf & "0;skipped;0" & vbLf & "1;""Smith, John"";10.5" & vbLf &
                          "2;Anné;7" & vbLf & "3;Dropped;1" & vbLf & "4;Zoe;2" & vbLf & "9;trailer;0" & vbLf, Encoding.GetEncoding(1252))
        ' fixed_cols 3,10,5 cuts "001Widget    12.50" into "001", "Widget    " and "12.50", and
        ' with headers 0 these become Column1 to Column3. The expected "tegdiW" shows that the
        ' padding is gone after the reversal.
        File.WriteAllText(Path.Combine(Temp, "fixed.txt"), "001Widget    12.50" & vbLf & "002Gadget     3.00" & vbLf)
        Save("FileSettings.xml", Table("file", "name", "p1", "p2"))
        Save("GeneralSettings.xml", Profile("general", "timerinterval", "300"))
        ' backup "\bk1" ends up as the folder bk1 inside the program folder. The run_exe_path
        ' command writes ran1.txt into the working directory, which RunProgram sets to that
        ' folder.
        Save("MainSettings.xml",
             Profile("p1", "source", Path.Combine(Temp, "in1.csv"), "delim", "59", "skipstart", "1", "skipend", "1", "rowbulks", "2",
                     "filter", "name <> 'Dropped'", "encoding-in", "windows-1252", "newdelim", "44", "prefix", "t1_", "filename", "one.csv",
                     "donotsend", "1", "backup", "\bk1", "run_exe_path", "/bin/sh@-c ""echo ran > ran1.txt"""),
             Profile("p2", "source", Path.Combine(Temp, "fixed.txt"), "fixed_cols", "3,10,5", "headers", "0", "newdelim", "9",
                     "text_qualifier_out", "39", "removecols", "Column3", "reversecols", "Column2", "encoding-out", "utf-8",
                     "write_key_val_file", "1", "key_val_main_key_col", "Column1", "makezip", "1", "prefix", "t2_", "filename", "two.txt",
                     "webapi", "1", "authorizeurl", web.BaseUrl & "auth"))

        Assert.Equal(0, RunProgram(""))

        ' rowbulks 2 takes the four remaining rows two at a time, yet the output has a single
        ' header line. newdelim 44 turns the semicolons into commas.
        Assert.Equal({"id,name,price", "1,""Smith, John"",10.5", "2,Anné,7", "4,Zoe,2"}, File.ReadAllLines(Output(AtStart("t1_*_one.csv"))))
        ' p1 has no keepsource, so its source is deleted after the export, and a copy stays in bk1
        ' under a name ending in "_in1.csv".
        Assert.False(File.Exists(Path.Combine(Temp, "in1.csv")))
        Assert.Single(Directory.GetFiles(AtStart("bk1"), "*_in1.csv"))
        Assert.True(File.Exists(AtStart("ran1.txt")))
        ' p2 does not inherit p1's donotsend: its upload asks for the licence, which is refused.
        Assert.Equal({"Column1" & vbTab & "Column2", "001" & vbTab & "tegdiW", "002" & vbTab & "tegdaG"}, Gunzip(Output(AtStart("t2_*_two.txt.gz"))))
        ' write_key_val_file writes a second file named key_val_ plus the output's name. makezip
        ' gzips it as well, and its first line is the MainKey and Values header.
        Assert.Equal("MainKey" & vbTab & "Values", Gunzip(Output(AtStart("key_val_t2_*")))(0))
        ' Exactly one request arrives: p2's licence check on /auth with pluginId=generic. p1 sends
        ' none because of donotsend.
        Assert.Equal({"/auth?pluginId=generic"}, Requests().Select(Function(r) CStr(r("Path"))))
    End Sub

    <Fact>
    Public Sub DebugRun_ShowsTheWindowAndRunsOnlyTheNamedProfile()
        ' pa has no keepsource, so if it ran it would delete a.csv. That file is still present at
        ' the end, which proves only pb ran.
        File.WriteAllText(Path.Combine(Temp, "a.csv"), "x" & vbLf & "1" & vbLf)
        File.WriteAllText(Path.Combine(Temp, "b.csv"), "y" & vbLf & "2" & vbLf)
        Save("FileSettings.xml", Table("file", "name", "pa", "pb"))
        Save("GeneralSettings.xml", Profile("general", "timerinterval", "3000", "newdelim", "44", "donotsend", "1"))
        Save("MainSettings.xml", Profile("pa", "source", Path.Combine(Temp, "a.csv"), "filename", "a.csv"),
                                 Profile("pb", "source", Path.Combine(Temp, "b.csv"), "filename", "b.csv"))
        ' xwininfo looks the window up by this exact caption: "Exporter", three spaces, "Version:"
        ' and the assembly version.
        Dim title As String = "Exporter   Version: " & GetType(Exporter.frmMain).Assembly.GetName().Version.ToString()
        Dim mapState As String = ""
        ' The argument "$pb" names the single profile to run. The handler checks up to 50 times,
        ' 200 ms apart, for the window's map state to read IsViewable, stopping at the first
        ' match.
        Assert.Equal(0, RunProgram("$pb", Sub()
                                              For i As Integer = 1 To 50
                                                  Threading.Thread.Sleep(200)
                                                  mapState = XWindowInfo(title)
                                                  If mapState.Contains("IsViewable") Then Exit For
                                              Next
                                          End Sub))
        Assert.Contains("IsViewable", mapState)
        Assert.Equal({"y", "2"}, File.ReadAllLines(Output(AtStart("*_b.csv"))))
        Assert.True(File.Exists(Path.Combine(Temp, "a.csv")))
    End Sub

    <Fact>
    Public Sub FtpSource_IsDownloadedExportedAndDeletedThere_UnlessKeepsource()
        ' The server's root is Temp/ftp, so the profile's ftp_source_folder "in" resolves to this
        ' folder.
        Dim remote As String = Directory.CreateDirectory(Path.Combine(Temp, "ftp", "in")).FullName
        File.WriteAllText(Path.Combine(remote, "src.csv"), "a,b" & vbLf & "1,2" & vbLf)
        Using ftp As New FtpServer(Path.Combine(Temp, "ftp"))
            Dim source As String() = {"get_from_ftp", "1", "ftp_source_server", "127.0.0.1:" & ftp.Port, "ftp_source_user", "u", "ftp_source_pass", "p",
                                      "ftp_source_folder", "in", "ftp_source_file_name", "src.csv", "newdelim", "59", "donotsend", "1"}
            Save("MainSettings.xml", Profile("f1", source.Concat({"filename", "f1.csv"}).ToArray()),
                                     Profile("f2", source.Concat({"filename", "f2.csv", "keepsource", "1"}).ToArray()))
            Assert.True(ExporterFor("f1").ProcessCurrentFile())
            ' The form runs inside the test host, so its output is found through InHost. newdelim
            ' 59 turns the source's commas into semicolons.
            Assert.Equal({"a;b", "1;2"}, File.ReadAllLines(Output(InHost("*_f1.csv"))))
            Assert.False(File.Exists(Path.Combine(remote, "src.csv")))
            ' The downloaded file is kept locally in exportedfiles under a name ending in src.csv,
            ' while the copy on the server is deleted.
            Assert.Single(Directory.GetFiles(InHost("exportedfiles"), "*src.csv"))

            ' Nothing left on the server: the job ends early, with no output.
            Dim again As Exporter.frmMain = ExporterFor("f1")
            ' The first run removed the file from the server, so a second run of f1 finds nothing,
            ' returns False and logs why.
            Assert.False(again.ProcessCurrentFile())
            Assert.Contains("no new file found in FTP", again.logText)

            ' New values here let f2's output be told apart from f1's.
            File.WriteAllText(Path.Combine(remote, "src.csv"), "a,b" & vbLf & "3,4" & vbLf)
            Assert.True(ExporterFor("f2").ProcessCurrentFile())
            Assert.Equal({"a;b", "3;4"}, File.ReadAllLines(Output(InHost("*_f2.csv"))))
            Assert.True(File.Exists(Path.Combine(remote, "src.csv")))
        End Using
    End Sub

    ''' <summary>
    ''' Neither profile sets donotsend, so each upload first asks the web server for a licence. That
    ''' request is refused and ProcessCurrentFile returns False, but the CSV is still written and
    ''' its path logged.
    ''' </summary>
    <Fact>
    Public Sub Upload_ByApiAndByFtp_EndsInAuthorizationFailed_WithTheCsvWrittenAndLogged()
        Dim common As String() = {"newdelim", "44", "authorizeurl", web.BaseUrl & "auth"}
        File.WriteAllText(Path.Combine(Temp, "s.csv"), "k,v" & vbLf & "1,x" & vbLf)
        Save("MainSettings.xml",
             Profile("byapi", common.Concat({"source", Path.Combine(Temp, "s.csv"), "filename", "api.csv", "webapi", "1", "uploadurl", web.BaseUrl & "upload"}).ToArray()),
             Profile("byftp", common.Concat({"source", Path.Combine(Temp, "s.csv"), "filename", "ftp.csv", "ftp", "ftp://127.0.0.1:1/in", "user", "u", "pass", "p"}).ToArray()))
        For Each name As String In {"byapi", "byftp"}
            Dim f As Exporter.frmMain = ExporterFor(name)
            Assert.False(f.ProcessCurrentFile())
            Assert.Contains("Authorization failed for user:", f.logText)
            ' name.Substring(2) removes "by", so "byapi" gives "api" and the pattern "*_api.csv"
            ' matches the filename api.csv.
            Assert.Contains("running on local desktop. file : " & Output(InHost("*_" & name.Substring(2) & ".csv")), f.logText)
            Assert.Equal({"k,v", "1,x"}, File.ReadAllLines(Output(InHost("*_" & name.Substring(2) & ".csv"))))
            ' After the failed upload the source is left in place, whereas p1's successful run
            ' deleted its source.
            Assert.True(File.Exists(Path.Combine(Temp, "s.csv")))
        Next
        ' One licence request per profile, in run order.
        Assert.Equal({"/auth?pluginId=generic", "/auth?pluginId=generic"}, Requests().Select(Function(r) CStr(r("Path"))))
    End Sub

    ''' <summary>
    ''' Decompresses the file and splits it on CRLF or LF, dropping empty entries, so a trailing
    ''' newline adds no blank last line.
    ''' </summary>
    Private Shared Function Gunzip(ByVal file As String) As String()
        Using z As New GZipStream(IO.File.OpenRead(file), CompressionMode.Decompress), r As New StreamReader(z)
            Return r.ReadToEnd().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ''' <summary>
    ''' Returns xwininfo's standard output for the window with that caption. When no such window
    ''' exists, that output lacks "IsViewable", which is the only thing the caller checks for.
    ''' </summary>
    Private Shared Function XWindowInfo(ByVal title As String) As String
        Dim psi As New ProcessStartInfo("xwininfo", "-name """ & title & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            ' Standard output is read to the end before WaitForExit, so the child can never block
            ' on a full output pipe while the test waits for it to exit.
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function
End Class
