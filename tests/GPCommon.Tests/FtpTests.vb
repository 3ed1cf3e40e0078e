''' <summary>
''' Runs the customer-id upload against a local pyftpdlib server. StartFtp launches the server on a
''' free port and polls that port for up to about five seconds until it accepts a connection. The
''' test uploads once with the right password, expecting the CSV in the in folder and a completion
''' line in the debug text. It then uploads again with a wrong password, expecting an error that
''' names the target URL.
''' </summary>
Public Class FtpTests
    ''' <summary>Debian's python3-pyftpdlib on 127.0.0.1, user "up" / "pw", writable root.</summary>
    Private Shared Function StartFtp(root As String, port As Integer) As Process
        Dim ftp As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m pyftpdlib -i 127.0.0.1 -p {port} -w -d {root} -u up -P pw") With {.UseShellExecute = False, .RedirectStandardError = True})
        For i As Integer = 1 To 50
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return ftp
    End Function

    <Fact>
    Public Sub UpdateCustomerInPepperi_UploadsTheIdFileOrReportsTheError()
        Dim root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "in"))
        Dim port As Integer = LocalHttp.FreePort()
        Dim ftp As Process = StartFtp(root, port)
        Try
            Dim customer As New DataTable()
            customer.Columns.Add("WrntyID")
            customer.Columns.Add("Name")
            customer.Rows.Add("9001", "Dan Ltd")
            ' account_update_fields picks and orders the CSV columns: ExternalID comes from the
            ' first argument, and WrntyID and Name come from the row.
            Dim settings As DataTable = SettingsTests.Table("account_update_fields", "ExternalID,WrntyID,Name", "ftp", "127.0.0.1:" & port, "ftp_in_folder", "in", "user", "up", "pass", "pw")
            Dim debug As String = ""
            GPCommon.Main.UpdateCustomerInPepperi("C-7", customer.Rows(0), settings, debug)
            Assert.Contains("Upload File Completed", debug)
            Assert.Equal("ExternalID,WrntyID,Name" & vbCrLf & "C-7,9001,Dan Ltd", File.ReadAllText(Path.Combine(root, "in", "E-S-update_pepperi_id.csv")))

            ' Changing only the password makes the login fail, so the second upload is expected to
            ' report the error.
            GPCommon.Main.SaveSettingsToDataTable(settings, "pass", "wrong")
            GPCommon.Main.UpdateCustomerInPepperi("C-7", customer.Rows(0), settings, debug)
            Assert.Contains("Upload File error , reason = ftp://127.0.0.1:" & port & "/in/E-S-update_pepperi_id.csv", debug)
        Finally
            ftp.Kill()
            Directory.Delete(root, True)
        End Try
    End Sub
End Class
