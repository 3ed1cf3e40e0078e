''' <summary>
''' Drives the editor's main form as a user does: a test edits a grid's bound DataTable or a text
''' box, clicks a button, and answers the dialogs that follow with the handlers given to Click. It
''' then reads the settings files back with Table, Value or a DataSet. Each test calls Reset with
''' the profiles it needs and closes every form it opened. The Replace tab's save button writes the
''' grid only to the selected profile, which is Customers here, and Orders stays blank until the
''' apply-all button copies the same row there. The Run button is checked with a shell script named
''' Exporter.exe beside the editor; the script writes its arguments to a temp file, which the test
''' polls until that file is not empty.
''' </summary>
Public Class EditTests
    <Fact>
    Public Sub SaveAndApplyAll_WriteTheTabsTableToEveryProfile()
        Reset("Orders", "Customers")
        Dim f As frmMain = Start()
        f.TabControl1.SelectedTab = f.tabReplace
        Dim dt As DataTable = CType(f.DataGridView4.DataSource, DataTable)
        dt.Rows(0)("col") = "name"
        dt.Rows(0)("old") = "Chair"
        dt.Rows(0)("new") = "Seat"
        Click(f.Button9, Press("OK"))
        Assert.Equal("Seat", Table("replace", "Customers").Rows(0)("new"))
        Assert.Equal("", Table("replace", "Orders").Rows(0)("new"))
        Click(f.btnReplacApplyAll, Press("OK"))
        Assert.Equal("Seat", Table("replace", "Orders").Rows(0)("new"))
        Assert.Equal("Chair", Table("replace", "Customers").Rows(0)("old"))
        f.Close()
    End Sub

    <Fact>
    Public Sub LoadOldColumns_FromADelimitedFile_AndPreviewThem()
        Reset("Orders")
        Dim f As frmMain = Start()
        File.WriteAllText(Dir & "cols.csv", "sku;title;qty" & vbLf & "1;Chair;4" & vbLf)
        f.TextBox1.Text = "59"
        Click(f.Button1, Typed(Dir & "cols.csv"))
        Dim old As DataGridViewComboBoxColumn = CType(f.DataGridView1.Columns(0), DataGridViewComboBoxColumn)
        Assert.Equal({"sku", "title", "qty"}, old.Items.Cast(Of String))
        Click(f.btnPreview)
        Dim pv As frmPreview = Application.OpenForms.OfType(Of frmPreview).Single()
        Assert.Equal("Chair", CType(pv.dgPreview.DataSource, DataTable).Rows(0)("title"))
        pv.Close()
        f.Close()
        File.Delete(Dir & "cols.csv")
    End Sub

    <Fact>
    Public Sub GeneralSettingsDialog_SavesTheEditedValue()
        Reset("Orders")
        Dim f As frmMain = Start()
        Click(f.btnGeneral, Sub(d)
                                Dim g As frmGeneral = DirectCast(d, frmGeneral)
                                CType(g.dgViewGeneral.DataSource, DataTable).Select("key = 'ftp'")(0)("value") = "ftp://127.0.0.1/in"
                                g.btnSave.PerformClick()
                                g.Close()
                            End Sub, Press("OK"))
        Dim ds As New DataSet
        ds.ReadXml(Dir & "GeneralSettings.xml")
        Assert.Equal("ftp://127.0.0.1/in", Value(ds.Tables(0), "ftp"))
        f.Close()
    End Sub

    <Fact>
    Public Sub Run_StartsTheExporterBesideTheEditorOnTheSelectedProfile()
        Reset("Orders", "Customers")
        Dim f As frmMain = Start()
        f.cmboSettings.SelectedItem = "Orders"
        Dim args As String = Path.GetTempFileName()
        ' stands in for 005's Exporter.exe: writes the arguments it was started with
        File.WriteAllText(Dir & "Exporter.exe", "#!/bin/sh" & vbLf & "echo ""$@"" > " & args & vbLf)
        Process.Start("chmod", "+x " & Dir & "Exporter.exe").WaitForExit()
        Click(f.btnRun)
        Pump(Function() New FileInfo(args).Length > 0)
        Assert.Equal("Orders", File.ReadAllText(args).Trim())
        f.Close()
        File.Delete(Dir & "Exporter.exe")
        File.Delete(args)
    End Sub
End Class
