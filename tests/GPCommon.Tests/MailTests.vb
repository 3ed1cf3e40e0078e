''' <summary>
''' Tests sending mail and starting an external program through GPCommon.Main's SettingTable.
''' ReceiveOneMail acts as a minimal SMTP server on one accepted connection: it greets, answers 250
''' to other commands, collects the lines after DATA up to the lone dot, and stops on QUIT,
''' returning the collected text. The mail test starts listening before sending, so the client's
''' connection is queued until the server accepts it. The second test writes a shell script that
''' records its first argument, then waits for that output.
''' </summary>
Public Class MailTests
    ''' <summary>A one-message SMTP server on 127.0.0.1; the task gives the DATA it received.</summary>
    Private Shared Function ReceiveOneMail(listener As TcpListener) As Task(Of String)
        Return Task.Run(Function()
                            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                                Dim reader As New StreamReader(stream)
                                ' SMTP lines end in CRLF, and AutoFlush sends each reply at once
                                ' so the client is not left waiting for it.
                                Dim writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                                Dim data As New Text.StringBuilder()
                                writer.WriteLine("220 localhost")
                                Do
                                    Dim line As String = reader.ReadLine()
                                    ' A closed connection also ends the loop and returns whatever
                                    ' DATA was gathered.
                                    If line Is Nothing Then Exit Do
                                    Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                                    If verb = "DATA" Then
                                        writer.WriteLine("354 go on")
                                        line = reader.ReadLine()
                                        ' The lines up to the lone '.' make up the message and are
                                        ' stored unchanged.
                                        While line <> "."
                                            data.AppendLine(line)
                                            line = reader.ReadLine()
                                        End While
                                        writer.WriteLine("250 queued")
                                    ElseIf verb = "QUIT" Then
                                        writer.WriteLine("221 bye")
                                        Exit Do
                                    Else
                                        writer.WriteLine("250 ok")
                                    End If
                                Loop
                                Return data.ToString()
                            End Using
                        End Function)
    End Function

    <Fact>
    Public Sub SendMail_DeliversTheMessageWithItsAttachment()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim received As Task(Of String) = ReceiveOneMail(listener)
        Dim attachment As String = Path.Combine(Path.GetTempPath(), "report-" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllText(attachment, "id,name")
        Dim b64 As Func(Of String, String) = Function(s) Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(s))
        Dim main As New GPCommon.Main()
        ' smtp_user and smtp_pass are given base64-encoded, and smtp_ssl 0 keeps the connection
        ' plain for this server.
        main.SettingTable = SettingsTests.Table("smtp_from", "plugin@local.example", "smtp_server", "127.0.0.1", "smtp_ssl", "0",
                                                "smtp_port", CType(listener.LocalEndpoint, IPEndPoint).Port.ToString(), "smtp_user", b64("u"), "smtp_pass", b64("p"))
        main.SendMail("ops@local.example", "Export failed", "see file", {attachment})
        ' Result blocks until the server sees QUIT or the connection closes.
        Dim data As String = received.Result
        listener.Stop()
        File.Delete(attachment)
        Assert.Contains("Subject: Export failed", data)
        Assert.Contains("ops@local.example", data)
        Assert.Contains(Path.GetFileName(attachment), data)
        ' The attachment body travels base64-encoded, so its encoded form is what the test
        ' searches for.
        Assert.Contains(b64("id,name"), data)
    End Sub

    <Fact>
    Public Sub RunExe_StartsTheConfiguredProgramWithItsArguments()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim script As String = Path.Combine(dir, "after-export.sh")
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & dir & "/ran.txt""" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        Dim main As New GPCommon.Main()
        main.SettingTable = SettingsTests.Table("run_exe_path", script, "exe_args", "done")
        main.RunExe()
        Dim ran As String = Path.Combine(dir, "ran.txt")
        ' Polls for up to about five seconds for non-empty output rather than assuming the script
        ' has finished when RunExe returns.
        For i As Integer = 1 To 50
            If File.Exists(ran) AndAlso File.ReadAllText(ran) <> "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("done" & vbLf, File.ReadAllText(ran))
        Directory.Delete(dir, True)
    End Sub
End Class
