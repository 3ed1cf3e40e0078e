' A throwaway PostgreSQL server (Debian's postgresql package) on 127.0.0.1 and a free port, reached
' through unixODBC with the "PostgreSQL Unicode" driver that odbc-postgresql registers.
' Shared by the Exporter and ExporterEditor tests.
Public Class Postgres
    Implements IDisposable
    Private ReadOnly bin As String = Directory.GetDirectories("/usr/lib/postgresql").Max() & "/bin/"
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "pg_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ConnectionString As String

    Public Sub New()
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Directory.CreateDirectory(root)
        ' initdb refuses to run as root: the server then runs as the package's postgres user
        If Environment.UserName = "root" Then Run("chown", "postgres " & root)
        Run(bin & "initdb", "-A trust -U postgres -D " & root & "/data")
        Run(bin & "pg_ctl", "-w -D " & root & "/data -l " & root & "/log -o ""-p " & port & " -k " & root & " -c listen_addresses=127.0.0.1"" start")
        ConnectionString = "Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=" & port & ";Database=postgres;Uid=postgres;"
    End Sub

    Public Sub Execute(ByVal sql As String)
        Using c As New Odbc.OdbcConnection(ConnectionString), cmd As New Odbc.OdbcCommand(sql, c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub Run(exe As String, args As String)
        Dim psi As New ProcessStartInfo(exe, args)
        If Environment.UserName = "root" AndAlso exe <> "chown" Then psi = New ProcessStartInfo("runuser", "-u postgres -- " & exe & " " & args)
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            Dim err As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(exe & " " & args & ": " & err)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(bin & "pg_ctl", "-m immediate -D " & root & "/data stop")
        Directory.Delete(root, True)
    End Sub
End Class
