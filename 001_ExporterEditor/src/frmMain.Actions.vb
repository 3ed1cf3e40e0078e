Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets or adds a key in the selected profile's MainSettings table; isSave also writes
    ''' MainSettings.xml.
    ''' </summary>
    Public Sub UpdateMainSettings(ByVal sKey As String, ByVal sValue As String, ByVal isSave As Boolean)
        Dim dtMainSettings As DataTable
        If dsMainSettings.Tables.Count = 1 Then
            dtMainSettings = dsMainSettings.Tables(0)
        Else
            dtMainSettings = dsMainSettings.Tables(cmboSettings.SelectedItem.ToString)
        End If
        GPCommon.Main.SaveSettingsToDataTable(dtMainSettings, sKey, sValue)
        If isSave Then SaveDataSet(dsMainSettings, sXMLMainSettings, False)
    End Sub

    ''' <summary>
    ''' Sets or adds a key in a key/value settings file such as GeneralSettings.xml.
    ''' </summary>
    Public Sub SaveSettings(ByVal sKey As String, ByVal sValue As String, ByVal strPath As String)
        Dim ds As New DataSet
        ds.ReadXml(strPath)
        GPCommon.Main.SaveSettingsToDataTable(ds.Tables(0), sKey, sValue)
        ds.AcceptChanges()
        ds.WriteXml(strPath, XmlWriteMode.WriteSchema)
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        RunToolTip.SetToolTip(btnRun, "Run the export of the selected settings")
    End Sub

    ''' <summary>
    ''' The Exporter beside the editor reads the same settings files; its arguments name the
    ''' profiles to run.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        Try
            Process.Start(AppDomain.CurrentDomain.BaseDirectory & "Exporter.exe", cmboSettings.SelectedItem.ToString)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current tab's table (dgCurrent, file curFileSettings) to every other profile.
    ''' </summary>
    Private Sub btnApplyAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMainApplyAll.Click, btnReplacApplyAll.Click, btnFormatApplyAll.Click, btnSqlParamApplyAll.Click
        Dim ds As DataSet = colDataset(curFileSettings)
        Dim dtCur As DataTable = CType(dgCurrent.DataSource, DataTable)
        For Each dt As DataTable In ds.Tables
            If dt IsNot dtCur Then
                dt.Clear()
                For Each dr As DataRow In dtCur.Rows
                    dt.ImportRow(dr)
                Next
            End If
        Next
        SaveDataSet(ds, curFileSettings)
    End Sub

    Private Sub btnSaveParams_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveParams.Click
        SaveDataSet(dsSqlParams, sXMLSqlParams, True)
    End Sub

    ''' <summary>
    ''' Server, database and Windows user build a SQL Server connection string; an ODBC string is
    ''' typed as it is. User name and password do not apply with Windows authentication.
    ''' </summary>
    Private Sub chkWin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWin.CheckedChanged, cmboDbType.SelectedIndexChanged
        txtServer.Enabled = cmboDbType.SelectedIndex <> 1
        txtDB.Enabled = cmboDbType.SelectedIndex <> 1
        chkWin.Enabled = cmboDbType.SelectedIndex <> 1
        txtUser.Enabled = Not chkWin.Checked
        txtPass.Enabled = Not chkWin.Checked
    End Sub

    Private Sub cmboTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmboTypes.SelectedIndexChanged
        UpdateMainSettings("datatype", cmboTypes.Text, True)
    End Sub

End Class
