' Loads and saves the per-profile settings grids behind the form's tabs, and drives the SQL tab's
' connection fields, query preview and a delimited-text writer. For each tab, HandleSelectedTab
' builds an XML skeleton and hands it, with that tab's DataSet and file name, to LoadFile and then
' LoadDataGrig. The skeleton's root is the tab's file name and its single record element is named
' after the profile selected in cmboSettings. The save buttons write each DataSet back through
' SaveDataSet, and the SQL save first copies the text boxes into the dataset row through
' SaveSqlDataSet. Table lookups share one rule: a DataSet with exactly one table uses that table,
' otherwise the table named after the selected profile.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes a tab's name; any name not listed in the cases does nothing. Each listed case calls
    ''' cmboSettings.SelectedItem.ToString, so a profile must be selected before this runs.
    ''' </summary>
    Private Sub HandleSelectedTab(ByVal selectedTab As String)


        Dim sSkeleton As String


        Select Case selectedTab
            Case "tabChange"
                ' For profile P the skeleton reads root, then P holding empty old, new and wrnty
                ' elements, so the record element and the fields of one record are fixed here
                ' while the profile supplies the element name.
                sSkeleton = "<?xml version='1.0' standalone='yes'?><" & sXMLChanger & "><" & cmboSettings.SelectedItem.ToString() & "><old></old><new></new><wrnty></wrnty></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLChanger & ">"
                LoadFile(sXMLChanger, dsChanger, sSkeleton)
                LoadDataGrig(DataGridView1, dsChanger)

            Case "tabJoin"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLJoin & "><" & cmboSettings.SelectedItem.ToString() & ">" & "<file></file><colsJoin></colsJoin><key></key></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLJoin & ">"
                LoadFile(sXMLJoin, dsJoin, sSkeleton)
                LoadDataGrig(DataGridView2, dsJoin)
            Case "tabExpression"
                ' The type element carries System.String as its text, matching the default given
                ' to column 0 below.
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLExp & "><" & cmboSettings.SelectedItem.ToString() & "><type>System.String</type><exp></exp><newcol></newcol></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLExp & ">"
                LoadFile(sXMLExp, dsExp, sSkeleton)
                LoadDataGrig(DataGridView3, dsExp)

                ' Column 0 is expected to be the type field, which comes first in the skeleton, so
                ' new grid rows start with System.String. Any failure here, such as no table named
                ' after the profile, is swallowed so the tab still shows.
                Try
                    If dsExp.Tables.Count = 1 Then
                        dsExp.Tables(0).Columns(0).DefaultValue = "System.String"
                    Else
                        dsExp.Tables(cmboSettings.SelectedItem.ToString).Columns(0).DefaultValue = "System.String"
                    End If

                Catch ex As Exception
                End Try

            Case "tabReplace"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLReplace & "><" & cmboSettings.SelectedItem.ToString() & "><col></col><old></old><new></new></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLReplace & ">"
                LoadFile(sXMLReplace, dsReplace, sSkeleton)
                LoadDataGrig(DataGridView4, dsReplace)

            Case "tabExpFirst"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLExplFirst & "><" & cmboSettings.SelectedItem.ToString() & "><type>System.String</type><exp></exp><newcol></newcol></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLExplFirst & ">"
                LoadFile(sXMLExplFirst, dsExpFirst, sSkeleton)
                LoadDataGrig(DataGridView5, dsExpFirst)
                ' Same default as the expression tab, applied to this tab's dataset.
                Try
                    If dsExpFirst.Tables.Count = 1 Then
                        dsExpFirst.Tables(0).Columns(0).DefaultValue = "System.String"
                    Else
                        dsExpFirst.Tables(cmboSettings.SelectedItem.ToString).Columns(0).DefaultValue = "System.String"
                    End If
                Catch ex As Exception
                End Try

            Case "tabMain"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLMainSettings & "><" & cmboSettings.SelectedItem.ToString() & "><key></key><value></value></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLMainSettings & ">"
                LoadFile(sXMLMainSettings, dsMainSettings, sSkeleton)
                LoadDataGrig(dgMainSettings, dsMainSettings)
            Case "tabFormat"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLFormat & "><" & cmboSettings.SelectedItem.ToString() & "><col></col><format-num></format-num><format-date></format-date><case></case></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLFormat & ">"
                LoadFile(sXMLFormat, dsFormat, sSkeleton)
                LoadDataGrig(dgFormat, dsFormat)

            Case "tabSQL"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLSQL & "><" & cmboSettings.SelectedItem.ToString() & "><connection></connection><statement></statement></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLSQL & ">"
                LoadFile(sXMLSQL, dsSQL, sSkeleton)
                LoadDataGrig(dgSQL, dsSQL)
                ' Runs after the grid is loaded because it reads its values from dsSQL.
                LoadSqlTab()

            Case "tabUnion"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLUnion & "><" & cmboSettings.SelectedItem.ToString() & ">" & "<file></file></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLUnion & ">"
                LoadFile(sXMLUnion, dsUnion, sSkeleton)
                LoadDataGrig(dgUnion, dsUnion)
            Case "tabPivot"
                ' One pivot record holds file, sql, pivotcolumn, pivotvalue, functions, key and
                ' map fields.
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLPivot & "><" & cmboSettings.SelectedItem.ToString() & ">" & "<file></file><sql></sql><pivotcolumn></pivotcolumn><pivotvalue></pivotvalue><functions></functions><key></key><map></map></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLPivot & ">"

                LoadFile(sXMLPivot, dsPivot, sSkeleton)
                LoadDataGrig(dgPivot, dsPivot)

            Case "tabSplit"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLSplit & "><" & cmboSettings.SelectedItem.ToString() & "><column></column><char></char><new_columns></new_columns></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLSplit & ">"
                LoadFile(sXMLSplit, dsSplit, sSkeleton)
                LoadDataGrig(dgSplit, dsSplit)

            Case "tabSQLParameters"
                sSkeleton = "<?xml version='1.0' encoding='utf-8' ?><" & sXMLSplit & "><" & cmboSettings.SelectedItem.ToString() & "><parameter></parameter><value></value></" & cmboSettings.SelectedItem.ToString() & "></" & sXMLSplit & ">"
                LoadFile(sXMLSqlParams, dsSqlParams, sSkeleton)
                LoadDataGrig(dgSqlParams, dsSqlParams)

        End Select

    End Sub

    ''' <summary>
    ''' Fills the SQL tab's controls. The profile's stored connection and statement come first, an
    ''' empty connection box then falls back to the general connection setting, and the database
    ''' type settings decide how the string is shown.
    ''' </summary>
    Private Sub LoadSqlTab()
        Dim dtCon As DataTable
        If Not dsSQL Is Nothing Then
            If dsSQL.Tables.Count > 0 Then
                If dsSQL.Tables.Count = 1 Then
                    dtCon = dsSQL.Tables(0)
                Else
                    dtCon = dsSQL.Tables(cmboSettings.SelectedItem.ToString)
                End If

                ' Only the first row is read; a DBNull field leaves its box with whatever text it
                ' already had.
                If dtCon.Rows.Count > 0 Then
                    If Not IsDBNull(dtCon.Rows(0)("connection")) Then
                        txtConStr.Text = dtCon.Rows(0)("connection").ToString
                    End If
                    If Not IsDBNull(dtCon.Rows(0)("statement")) Then
                        richTextSQL.Text = dtCon.Rows(0)("statement").ToString
                    End If
                End If
            End If
        End If

       
        ' Runs before the GetSettings calls below, which choose the fallback connection and the
        ' database type.
        LoadGeneralFile()

        If txtConStr.Text = "" Then
            txtConStr.Text = GetSettings("connection")
        End If

       
        ' The sql setting is tested before odbc, so when both are "1" the SQL Server branch is
        ' taken and ODBC is never selected.
        If GetSettings("sql") = "1" Then

            Dim cBuilder As New SqlConnectionStringBuilder()
            ' A string the builder rejects throws, the throw is swallowed, and the boxes below are
            ' filled from whatever the builder then holds.
            Try
                cBuilder.ConnectionString = txtConStr.Text
            Catch ex As Exception

            End Try
            txtServer.Text = cBuilder.DataSource
            chkWin.Checked = cBuilder.IntegratedSecurity
            txtDB.Text = cBuilder.InitialCatalog
            txtUser.Text = cBuilder.UserID
            txtPass.Text = cBuilder.Password

            ' Index 0 means SQL Server and 1 means ODBC, the same mapping GetDataTable and
            ' SaveSqlDataSet use.
            cmboDbType.SelectedIndex = 0
        ElseIf GetSettings("odbc") = "1" Then
            If txtConStr.Text = "" Then
                ' An empty box gets a template showing the Driver key followed by driver-specific
                ' pairs.
                txtConStr.Text = "Driver={any odbc driver's name};OdbcKey1=someValue;OdbcKey2=someValue;"
            End If
            cmboDbType.SelectedIndex = 1
        End If

        ' With Windows authentication checked, the user and password boxes are disabled.
        txtUser.Enabled = Not chkWin.Checked
        txtPass.Enabled = Not chkWin.Checked

    End Sub

    Private Sub SaveToXML(ByVal dsTemp As DataSet, ByVal stype As String)

    End Sub

    ''' <summary>
    ''' Each save button writes one tab's DataSet to that tab's XML file.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        SaveDataSet(dsJoin, sXMLJoin, True)
    End Sub
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        SaveDataSet(dsExp, sXMLExp, True)
    End Sub
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        SaveDataSet(dsReplace, sXMLReplace, True)
    End Sub
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        SaveDataSet(dsExpFirst, sXMLExplFirst, True)
    End Sub
    Private Sub btnSaveSplit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveSplit.Click
        SaveDataSet(dsSplit, sXMLSplit, True)
    End Sub
    Private Sub btnSaveMainSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveMainSettings.Click
        SaveDataSet(dsMainSettings, sXMLMainSettings, True)
    End Sub
    ''' <summary>
    ''' Shows dtChanger in the form's default frmPreview instance; nothing happens while dtChanger
    ''' is Nothing.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        If Not dtChanger Is Nothing Then
            frmPreview.dgPreview.DataSource = dtChanger
            frmPreview.Show()
        End If
    End Sub
    Private Sub btnSaveFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFormat.Click
        SaveDataSet(dsFormat, sXMLFormat, True)
    End Sub
    Private Sub btnSavePivot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSavePivot.Click
        SaveDataSet(dsPivot, sXMLPivot, True)
    End Sub
    Private Sub btnSaveSql_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveSql.Click
        Dim answer As DialogResult
        If txtConStr.Text <> GetSettings("connection") Then ' if it is a different connection than the one saved
            ' Yes writes the connection and, when a type is chosen, the sql/odbc pair into
            ' GeneralSettings.xml in the application folder; No leaves that file unchanged.
            answer = MessageBox.Show("Do you want to save this also to global settings?", "General Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If answer = Windows.Forms.DialogResult.Yes Then
                SaveSettings("connection", txtConStr.Text, AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")
                ' With no type selected, only the connection is written to the general file.
                If cmboDbType.SelectedIndex > -1 Then
                    If cmboDbType.SelectedIndex = 0 Then
                        SaveSettings("sql", "1", AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")
                        SaveSettings("odbc", "", AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")

                    ElseIf cmboDbType.SelectedIndex = 1 Then
                        SaveSettings("sql", "", AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")
                        SaveSettings("odbc", "1", AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")

                    End If
                End If
            End If
        End If

        ' The typed connection and statement go into the profile's sql row. Both the SQL and
        ' the main settings datasets are written, whatever the answer to the prompt.
        If Not SaveSqlDataSet() Then Return
        ' Reached only when SaveSqlDataSet returns True. The main settings are written after it,
        ' so the UpdateMainSettings calls it made come before this write.
        SaveDataSet(dsSQL, sXMLSQL, True)
        SaveDataSet(dsMainSettings, sXMLMainSettings, True)

    End Sub

    ''' <summary>
    ''' Copies the SQL tab's boxes into the first row of the profile's SQL table. It returns False
    ''' only when no connection type is chosen; the table is then left untouched and the caller
    ''' saves nothing.
    ''' </summary>
    Private Function SaveSqlDataSet() As Boolean
        Dim dtCon As DataTable

        If dsSQL.Tables.Count = 1 Then
            dtCon = dsSQL.Tables(0)
        Else
            dtCon = dsSQL.Tables(cmboSettings.SelectedItem.ToString)
        End If

        If cmboDbType.SelectedIndex > -1 Then

            If cmboDbType.SelectedIndex = 0 Then
                UpdateMainSettings("sql", "1", True)
                UpdateMainSettings("odbc", "", True)

            ElseIf cmboDbType.SelectedIndex = 1 Then
                UpdateMainSettings("sql", "", True)
                UpdateMainSettings("odbc", "1", True)

            End If
        Else
            MsgBox("Select Connection Type!")
            cmboDbType.Focus()
            Return False
        End If

        ' An empty table gets one blank row so Rows(0) below exists; AcceptChanges marks it
        ' unchanged.
        If dtCon.Rows.Count = 0 Then
            Dim rwCon As DataRow = dtCon.NewRow()
            rwCon("connection") = ""
            rwCon("statement") = ""

            dtCon.Rows.Add(rwCon)
            dsSQL.AcceptChanges()
        End If

        ' Any one of the five boxes holding non-blank text is enough to take this branch.
        If txtConStr.Text.Trim <> "" Or _
            txtServer.Text.Trim <> "" Or _
            txtDB.Text.Trim <> "" Or _
            txtUser.Text.Trim <> "" Or _
            txtPass.Text.Trim <> "" Then

            ' With the connection box blank but, for example, server and database filled, a string
            ' is built from the separate boxes, written back into the connection box and stored.
            If txtConStr.Text.Trim = "" Then
                Dim cBuilder As New SqlConnectionStringBuilder()
                cBuilder.DataSource = txtServer.Text.Trim
                cBuilder.IntegratedSecurity = chkWin.Checked
                cBuilder.InitialCatalog = txtDB.Text.Trim
                cBuilder.UserID = txtUser.Text.Trim
                cBuilder.Password = txtPass.Text.Trim
                txtConStr.Text = cBuilder.ConnectionString
            End If

            dtCon.Rows(0)("connection") = txtConStr.Text
            dtCon.Rows(0)("statement") = richTextSQL.Text
            dsSQL.AcceptChanges()

            ' A Yes here records the connection and sets sql to "1" in the general file, whatever
            ' cmboDbType shows.
            If txtConStr.Text <> GetSettings("connection") Then ' if it is a different connection than the one saved
                Dim answer As DialogResult = MessageBox.Show("Do you want to save this also to global settings?", "General Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If answer = Windows.Forms.DialogResult.Yes Then
                    SaveSettings("connection", txtConStr.Text, AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")
                    SaveSettings("sql", "1", AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")
                End If
            End If


        Else
            ' All boxes blank: the blank connection is stored together with the current statement.
            dtCon.Rows(0)("connection") = txtConStr.Text
            dtCon.Rows(0)("statement") = richTextSQL.Text
            dsSQL.AcceptChanges()
        End If


        Return True


    End Function

    ''' <summary>
    ''' Runs the statement stored in the dataset, not the text in the boxes, so unsaved edits are
    ''' not previewed.
    ''' </summary>
    Private Sub btnPreviewSql_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreviewSql.Click
        Try
            Dim dtCon As DataTable
            If dsSQL.Tables.Count = 1 Then
                dtCon = dsSQL.Tables(0)
            Else
                dtCon = dsSQL.Tables(cmboSettings.SelectedItem.ToString)
            End If

            ' Column 1 is the statement when the columns follow the skeleton order of connection,
            ' then statement.
            Dim stm As String = CStr(dtCon.Rows(0)(1))
            Dim connString As String

            ' Each parameter marker is replaced by its value, both trimmed and stripped of CRLF;
            ' parameter region with value North turns $$$region$$$ into North throughout the
            ' statement.
            If GetSettings("sqlparams") = "1" Then
                Dim dsParams As New DataSet
                dsParams.ReadXml(AppDomain.CurrentDomain.BaseDirectory & "sqlparams.xml")
                ' The parameter table is the one named after the profile; if it is absent, the
                ' loop throws and the catch below reports it.
                Dim dtParams As DataTable = dsParams.Tables(cmboSettings.SelectedItem.ToString)
                For Each rwParam As DataRow In dtParams.Rows()
                    Dim sParam As String = rwParam("parameter").ToString.Trim().Replace(vbCrLf, "")
                    Dim sValue As String = rwParam("value").ToString.Trim().Replace(vbCrLf, "")
                    stm = stm.Replace("$$$" & sParam & "$$$", sValue)
                Next
            End If

            ' A non-empty general connection setting overrides the connection stored in the
            ' profile row.
            If GetSettings("connection") = "" Then
                connString = CStr(dtCon.Rows(0)(0))
            Else
                connString = GetSettings("connection")
            End If

            ' If either value is empty, the user is told to fill both and no query runs.
            If connString = "" Or stm = "" Then
                MsgBox("Fill in SQL statement and connection string!")
                Exit Sub
            End If

            ' A new preview form is created for each click, so several previews can be open at
            ' once.
            Dim frmPreview As New frmPreview
            frmPreview.dgPreview.AllowUserToAddRows = False
            frmPreview.dgPreview.AllowUserToDeleteRows = False
            frmPreview.dgPreview.AllowUserToAddRows = False
            frmPreview.dgPreview.DataSource = GetDataTable(stm, connString)
            frmPreview.Show()
        Catch ex As Exception
            ' Any failure, including one raised by GetDataTable, is shown as the full exception
            ' text.
            MsgBox(ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Runs the statement through the provider chosen in cmboDbType and loads every row into a new
    ''' table. The table sits in a DataSet with EnforceConstraints off, so keys or constraints taken
    ''' from the reader's schema do not stop rows from loading.
    ''' </summary>
    Private Function GetDataTable(ByVal sqlCommand As String, ByVal connectionString As String) As DataTable
        Dim dt As New DataTable()
        Dim ds As New DataSet
        ds.Tables.Add(dt)
        ds.EnforceConstraints = False

        Try
            ' Index -1 shows a message and returns the empty table.
            If cmboDbType.SelectedIndex = 0 Then
                Dim cmd As New SqlCommand(sqlCommand, New SqlConnection(connectionString))
                ' A blank commandtimeout setting gives 300 seconds; a non-numeric one makes CInt
                ' throw.
                cmd.CommandTimeout = CInt(IIf(GetSettings("commandtimeout") = "", 300, GetSettings("commandtimeout")))
                cmd.Connection.Open()
                dt.Load(cmd.ExecuteReader)
                cmd.Connection.Close()

            ElseIf cmboDbType.SelectedIndex = 1 Then
                Dim cmd As New System.Data.Odbc.OdbcCommand(sqlCommand, New System.Data.Odbc.OdbcConnection(connectionString))
                cmd.CommandTimeout = CInt(IIf(GetSettings("commandtimeout") = "", 300, GetSettings("commandtimeout")))
                cmd.Connection.Open()
                dt.Load(cmd.ExecuteReader, LoadOption.OverwriteChanges)
                cmd.Connection.Close()
            Else
                MsgBox("You need to add AND SAVE sql=1 or odbc=1 to the Main Settings.")
            End If
        Catch ex As Exception
            ' Failures go back to the caller, which reports them.
            Throw ex
        End Try

        Return dt

    End Function

    ''' <summary>
    ''' Writes the table as delimited text: a header line of column names, then one line per row,
    ''' overwriting the file. It returns the path it was given.
    ''' </summary>
    Public Function DataTable2CSV_Change(ByVal table As DataTable, ByVal filename As String) As String
        Dim currentrow As DataRow

        Dim content As String
        Dim stringBuilder As StringBuilder
        ' The delim setting is a character code turned into a character by Chr; blank gives 9, a
        ' tab, and a setting of 59 gives a semicolon.
        Dim delim As String = CStr(IIf(GetSettings("delim") = "", "9", GetSettings("delim")))

        Dim writer As System.IO.StreamWriter
        ' A blank encoding-out setting writes with Encoding.Default; otherwise the named encoding
        ' is used, and an unknown name throws from GetEncoding.
        If GetSettings("encoding-out") = "" Then
            writer = New System.IO.StreamWriter(filename, False, System.Text.Encoding.Default)
        Else
            writer = New System.IO.StreamWriter(filename, False, System.Text.Encoding.GetEncoding(GetSettings("encoding-out")))
        End If

        Dim separator As String = ""
        stringBuilder = New StringBuilder()
        For Each col As DataColumn In table.Columns
            stringBuilder.Append(separator).Append(col.ColumnName)
            ' The separator is set only after the first name is appended, so lines never start
            ' with a delimiter.
            separator = CStr(Chr(CInt(delim)))
        Next

        writer.WriteLine(stringBuilder.ToString())

        Dim sRowValues As String
        For Each currentrow In table.Rows
            Try

                separator = ""
                stringBuilder = New StringBuilder()

                For Each col As DataColumn In table.Columns
                    Dim itm As String = ""

                    ' DBNull values are written as empty fields.
                    If Not IsDBNull(currentrow(col.ColumnName)) Then
                        itm = CStr(currentrow(col.ColumnName))
                    Else
                        itm = ""
                    End If

                    'Remove the vbCrLf
                    If itm.IndexOf(Environment.NewLine) > -1 Then
                        itm = itm.Replace(Environment.NewLine, "")
                    End If

                    'Remove the \n and \r
                    If itm.IndexOf(ControlChars.Lf) > -1 Or itm.IndexOf(ControlChars.Cr) > -1 Then
                        itm = itm.Replace(vbLf, "").Replace(vbCr, "")
                    End If

                    ' A field holding the delimiter or a double quote is wrapped in double quotes
                    ' as it stands. With a tab delimiter, a field holding a, a tab and b is
                    ' written as that text inside quotes.
                    If itm.IndexOf(Chr(CInt(delim))) > -1 Then
                        itm = """" & itm & """"
                    ElseIf itm.IndexOf(""""c) > -1 Then
                        itm = """" & itm & """"
                    End If
                    stringBuilder.Append(separator).Append(itm)
                    separator = CStr(Chr(CInt(delim)))
                Next
                writer.WriteLine(stringBuilder.ToString())
            Catch ex As Exception
                ' A failing row is rethrown with every value of that row listed on its own line in
                ' the message.
                Dim itm As Object
                For Each itm In currentrow.ItemArray
                    sRowValues &= vbCrLf & itm.ToString
                Next

                Throw New Exception("exception while writing row" & vbCrLf & sRowValues)

            End Try
        Next

        ' Closing the writer flushes the buffered lines to the file.
        If Not writer Is Nothing Then writer.Close()

        Return filename

    End Function

End Class
