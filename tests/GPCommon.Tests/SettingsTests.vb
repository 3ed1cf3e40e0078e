''' <summary>
''' Checks the GPCommon settings readers against XML files written into the runner's base folder and
''' against small key/value DataTables built by Table. Each test writes its file before it
''' constructs a reader, and deletes the file in a Finally block. Reads made later in the same test
''' therefore find no file, and the last assertion of the first test depends on that deletion. The
''' key test_config_key comes back as from-config from the config-aware lookups, even when the file
''' or the table holds another value for it.
''' </summary>
Public Class SettingsTests
    ' The code joins file names to BaseDirectory without a separator; under the test runner's
    ' AppDomain that folder has no trailing slash, so the files are named the same way here.
    Friend Shared ReadOnly BaseDir As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' Builds a two-column settings table from alternating key and value arguments.
    ''' Table("a","1","b","2") gives the rows (a,1) and (b,2). Callers pass an even count, because
    ''' pairs(i + 1) would otherwise run past the end of the array.
    ''' </summary>
    Friend Shared Function Table(ParamArray pairs As String()) As DataTable
        Dim tbl As New DataTable("settings")
        tbl.Columns.Add("key")
        tbl.Columns.Add("value")
        For i As Integer = 0 To pairs.Length - 1 Step 2
            tbl.Rows.Add(pairs(i), pairs(i + 1))
        Next
        Return tbl
    End Function

    <Fact>
    Public Sub MainSettings_ReadsConfigThenTableThenFileAndAppendsMissingKeys()
        Dim file As String = BaseDir & "MainSettings.xml"
        ' The delim value is padded with spaces and the assertion below expects "59", so the
        ' reader trims the values it takes from the file.
        IO.File.WriteAllText(file, "<MainSettings><row><key>delim</key><value> 59 </value></row><row><key>test_config_key</key><value>from-file</value></row></MainSettings>")
        Try
            Dim fromFile As New GPCommon.MainSettings()
            Assert.Equal("59", fromFile.GetSettings("delim"))
            ' An unknown key returns the default the caller supplies. The next assertion reads the
            ' file back from disk and shows that the key was also appended to it as a new row.
            Assert.Equal("dflt", fromFile.GetSettings("new_key", "dflt"))
            Assert.Contains("<key>new_key</key>", IO.File.ReadAllText(file))
            ' The file holds from-file for this key, yet this lookup returns from-config, so the
            ' configuration outranks the file here.
            Assert.Equal("from-config", fromFile.GetSettingsFromDbOrConfig("test_config_key"))

            ' With a DataTable and True, lookups read the given table instead of the file. A key
            ' the table lacks falls back to the caller's default.
            Dim fromTable As New GPCommon.MainSettings(Table("delim", "9"), True)
            Assert.Equal("9", fromTable.GetSettingsFromDbOrConfig("delim"))
            Assert.Equal("x", fromTable.GetSettingsFromDbOrConfig("absent", "x"))
        Finally
            IO.File.Delete(file)
        End Try
        ' This runs after the Finally has deleted the file. The missing-file error arrives wrapped
        ' in another exception, so its message is checked on InnerException.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() New GPCommon.MainSettings().GetSettings("delim"))
        Assert.Equal("MISSING MAINSETTINGS FILE !!", ex.InnerException.Message)
    End Sub

    <Fact>
    Public Sub SettingsTable_SaveAddsOrReplacesAndConfigWins()
        Dim tbl As DataTable = Table("ftp", "old", "empty", Nothing)
        GPCommon.Main.SaveSettingsToDataTable(tbl, "ftp", "127.0.0.1" & vbCrLf)
        GPCommon.Main.SaveSettingsToDataTable(tbl, "user", "bob")
        GPCommon.Main.SaveSettingsToDataTable(tbl, "empty", "now set")
        Assert.Equal("127.0.0.1", GPCommon.Main.GetSettingsFromDataTable(tbl, "ftp"))
        Assert.Equal("bob", GPCommon.Main.GetSettingsFromDataTable(tbl, "user"))
        Assert.Equal("now set", GPCommon.Main.GetSettingsFromDataTable(tbl, "empty"))
        Assert.Equal("d", GPCommon.Main.GetSettingsFromDataTable(tbl, "nokey", "d"))
        Assert.Equal("from-config", GPCommon.Main.GetSettingsFromDataTable(Table("test_config_key", "t"), "test_config_key"))
    End Sub

    <Fact>
    Public Sub LocalAndClientIdentitySettings_ReadTheProgramFolderFiles()
        Dim local As String = BaseDir & "LocalSettings.xml"
        Dim identity As String = BaseDir & "ClientIdentitySettings.xml"
        IO.File.Delete(local)
        IO.File.WriteAllText(identity, "<ClientIdentity><client><clientid>17</clientid><token>abc</token></client></ClientIdentity>")
        Try
            Dim main As New GPCommon.Main()
            Assert.Equal("first", main.GetLocalSettings("last_run", "first"))
            Assert.Equal("first", New GPCommon.Main().GetLocalSettings("last_run", "second"))
            Assert.Equal("17", main.GetClientIdentitySettings("clientid"))
            Assert.Equal("abc", main.GetClientIdentitySettings("token"))
        Finally
            IO.File.Delete(local)
            IO.File.Delete(identity)
        End Try
    End Sub
End Class
