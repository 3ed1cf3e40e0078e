''' <summary>Job 7: the two forms nothing in the program opens, shown by the test.</summary>
Public Class FormTests

    <Fact>
    Public Sub Job7_TestConn_HostQueryShowsConnectionIsOk()
        ' testConn begins its session on this fixed company file path.
        Dim qbw As String = "C:\Users\Public\Documents\Intuit\QuickBooks\Sample Company Files\QuickBooks 2013\sample_wholesale-distribution business.QBW"
        ' On Linux that names a file in the current folder, read as a file of that very name or (as
        ' a URI) below a folder "C:": both are written.
        Dim tree As String = qbw.Replace("\", "/")
        Directory.CreateDirectory(Path.GetDirectoryName(tree))
        File.WriteAllText(tree, "<QBCompany/>")
        Process.Start("cp", """" & tree & """ """ & qbw & """").WaitForExit()
        Dim shown As New List(Of String)
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                        shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                        box.Close()
                                    Next
                                End Sub
        Try
            Using f As New QB_Importer.testConn()
                f.Show()
                closer.Start()
                CType(f.Controls("Button1"), Button).PerformClick()
                closer.Stop()
            End Using
            ' The click ended its session: another application can open the file single-user.
            Dim other As New QBSDK.Session
            other.OpenConnection("", "Other app")
            other.BeginSession(qbw, QBSDK.OpenMode.SingleUser)
            other.CloseConnection()
        Finally
            Process.Start("rm", "-r C: """ & qbw & """").WaitForExit()
        End Try
        Assert.Equal({"connection is ok!"}, shown)
    End Sub

    <Fact>
    Public Sub Job7_FrmTestCrypto_ShowsTheEncryptedTextThatDecryptReads()
        Using f As New QB_Importer.frmTestCrypto()
            f.Show()
            f.Controls("TextBox1").Text = "s3cret"
            CType(f.Controls("Button1"), Button).PerformClick()
            Assert.NotEqual("s3cret", f.Controls("TextBox2").Text)
            Assert.Equal("s3cret", GPCommon.CryptoHandler.Decrypt(f.Controls("TextBox2").Text, "CRYPTO_KEY_PLACEHOLDER"))
        End Using
    End Sub
End Class
