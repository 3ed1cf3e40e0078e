''' <summary>
''' Exercises the editor's profile handling end to end through the Ui helpers. Each test clears the
''' settings files with Reset, starts frmMain with answers queued for the dialogs its start opens,
''' and then reads the XML files back from disk to check what was written. The first-start tests
''' answer the new-profile wizard. The others start from a FileSettings.xml listing profiles and
''' drive add, switch, rename and delete. Answers are consumed in the order the dialogs open, so the
''' list order must match the handlers' order.
''' </summary>
Public Class ProfileTests
    ''' <summary>
    ''' Answers frmSource: it sets the profile id, ticks the radio button that pick returns, names
    ''' the source file after the profile with ".txt", selects the type and presses OK.
    ''' </summary>
    Private Shared Function Source(name As String, pick As Func(Of frmSource, RadioButton), type As String) As Action(Of Form)
        Return Sub(d)
                   Dim s As frmSource = DirectCast(d, frmSource)
                   s.txtSettingID.Text = name
                   pick(s).Checked = True
                   s.txtSource.Text = name & ".txt"
                   s.cmboTypes.SelectedItem = type
                   s.OK_Button.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub FirstStart_WizardCreatesTheProfileAndEveryFile()
        ' With no profiles, Reset also deletes FileSettings.xml, so the start runs the wizard:
        ' first the source dialog, then the delimiter step, then a dialog closed with Close.
        Reset()
        Dim f As frmMain = Start(Source("Orders", Function(s) s.RadioDelimited, "Contacts"),
                                 Sub(d)
                                     DirectCast(d, frmSourceText).RadioSemiColon.Checked = True
                                     DirectCast(d, frmSourceText).btnNext.PerformClick()
                                 End Sub,
                                 Press("Close"))
        Assert.All(SettingFiles, Sub(n) Assert.True(File.Exists(Dir & n & ".xml"), n))
        Dim main As DataTable = Table("MainSettings", "Orders")
        Assert.Equal("Orders.txt", Value(main, "source"))
        Assert.Equal("Contacts", Value(main, "datatype"))
        ' a character code, as the CSV writers read it
        Assert.Equal("59", Value(main, "delim"))
        Assert.Equal("Orders", f.cmboSettings.SelectedItem)
        f.Close()
    End Sub

    <Fact>
    Public Sub FirstStart_SqlSourceOpensTheSqlTabAsSqlServer()
        Reset()
        Dim f As frmMain = Start(Source("Stock", Function(s) s.RadioSQL, "Items"), Press("Close"))
        Assert.Same(f.tabSQL, f.TabControl1.SelectedTab)
        Assert.Equal(0, f.cmboDbType.SelectedIndex)
        Dim main As DataTable = Table("MainSettings", "Stock")
        Assert.Equal("1", Value(main, "sql"))
        ' The type picked in the dialog is not kept for an SQL source.
        Assert.Equal("", Value(main, "datatype"))
        f.Close()
    End Sub

    <Fact>
    Public Sub AddSwitchRenameDelete_KeepEveryFileInStep()
        Reset("Orders")
        Dim f As frmMain = Start()
        Click(f.btnAddSettings, Source("Customers", Function(s) s.RadioFixed, "Accounts"),
              Sub(d)
                  DirectCast(d, frmSourceFixed).txtColIndex.Text = "8,12,6"
                  DirectCast(d, frmSourceFixed).btnNext.PerformClick()
              End Sub,
              Press("Close"))
        Assert.Equal("Customers", f.cmboSettings.SelectedItem)
        Assert.Equal("8,12,6", Value(Table("MainSettings", "Customers"), "fixed_cols"))
        ' Skip(2) passes over FileSettings and GeneralSettings, which hold no per-profile table.
        Assert.All(SettingFiles.Skip(2), Sub(n) Assert.NotNull(Table(n, "Customers")))
        Assert.Equal("Customers.csv", f.GetSettings("staticfile"))

        f.cmboSettings.SelectedItem = "Orders"
        Assert.Equal("Orders.csv", f.GetSettings("staticfile"))
        f.TabControl1.SelectedTab = f.tabReplace
        ' After the switch, the replace grid is bound to the selected profile's table.
        Assert.Equal("Orders", CType(f.DataGridView4.DataSource, DataTable).TableName)

        Click(f.btnChangeName, Typed("Suppliers"))
        Assert.Null(Table("sql", "Orders"))
        Assert.NotNull(Table("sql", "Suppliers"))

        ' The delete confirmation is answered Yes.
        Click(f.btnDeleteSettings, Press("Yes"))
        Assert.Null(Table("MainSettings", "Suppliers"))
        Assert.Equal({"Customers"}, f.cmboSettings.Items.Cast(Of String))

        ' the last profile stays: one message with OK only
        Click(f.btnDeleteSettings, Press("OK"))
        Assert.NotNull(Table("MainSettings", "Customers"))
        Assert.Contains("<name>Customers</name>", File.ReadAllText(Dir & "FileSettings.xml"))
        f.Close()
    End Sub

    <Fact>
    Public Sub Rename_PassesOverAFileWithoutTheProfile()
        Reset("Orders", "Customers")
        ' union.xml holds only an Orders table, so the rename of Customers must pass over it
        ' without failing.
        File.WriteAllText(Dir & "union.xml", "<union><Orders><file>a.csv</file></Orders></union>")
        Dim f As frmMain = Start()
        Assert.Equal("Customers", f.cmboSettings.SelectedItem)
        Click(f.btnChangeName, Typed("Suppliers"))
        Assert.Equal({"Orders", "Suppliers"}, f.cmboSettings.Items.Cast(Of String))
        ' The union file is left out because it has no table for the renamed profile.
        Assert.All(SettingFiles.Skip(2).Except({"union"}), Sub(n) Assert.NotNull(Table(n, "Suppliers")))
        Assert.NotNull(Table("union", "Orders"))
        Assert.Contains("<name>Suppliers</name>", File.ReadAllText(Dir & "FileSettings.xml"))
        f.Close()
    End Sub
End Class
