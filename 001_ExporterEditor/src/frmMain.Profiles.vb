' Manages named settings profiles. Each profile is a table of that name inside every settings
' dataset in colDataset, the list of profile names lives in FileSettings.xml, and cmboSettings
' shows that list and selects the current profile. GetSettings reads key/value pairs for the
' selected profile from MainSettings.xml and falls back to GeneralSettings.xml. It caches its view
' until SaveDataSet or a profile switch sets dsSettings to Nothing. Creating, renaming and
' deleting a profile each walk every dataset in colDataset, change that profile's table, re-save
' every file and then rewrite the name list. At startup the Shown handler calls InitFileNames
' before LoadFilesAndDataSets, which either forces the first profile to be created or loads the
' saved list.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports GenericParsing

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Returns the trimmed value with CRLF pairs removed, found by exact match on "key". It gives
    ''' "" when MainSettings.xml is absent, the key is missing or the value is null. A single-table
    ''' main file is used whatever profile is selected; otherwise the table named by the selected
    ''' combo item is used. Any exception inside, including having no selected item, is replaced by
    ''' one generic exception, so the original error text is lost.
    ''' </summary>
    Public Function GetSettings(ByVal sKey As String) As String

        Dim sMainSettingsPath As String = System.AppDomain.CurrentDomain.BaseDirectory

        Dim sValue As String = ""
        Dim idx As Integer

        Try
            If File.Exists(sMainSettingsPath & "\MainSettings.xml") Then

                ' The main settings file is read on the first call after a save or a profile
                ' switch. Later calls search the cached view.
                If dsSettings Is Nothing Then
                    dsSettings = New DataSet
                    dsSettings.ReadXml(sMainSettingsPath & "\MainSettings.xml")

                    If dsSettings.Tables.Count = 1 Then
                        dtSettings = dsSettings.Tables(0)
                    Else
                        dtSettings = dsSettings.Tables(cmboSettings.SelectedItem.ToString)
                    End If

                    ' The view is sorted on "key" because DataView.Find searches the sort column
                    ' and needs that order; it returns a row index, or -1 when the key is not
                    ' found.
                    dvSettings = New DataView(dtSettings, "", "key", DataViewRowState.CurrentRows)
                    idx = dvSettings.Find(sKey)

                    If idx > -1 Then
                        If Not IsDBNull(dvSettings(idx)("value")) Then
                            sValue = dvSettings(idx)("value").Replace(vbCrLf, "").Trim
                        Else
                            sValue = ""
                        End If


                    End If
                Else
                    ' The cached view still points at the table chosen when it was built, which is
                    ' why the combo change handler clears dsSettings.
                    idx = dvSettings.Find(sKey)

                    If idx > -1 Then
                        If Not IsDBNull(dvSettings(idx)("value")) Then
                            sValue = dvSettings(idx)("value").Replace(vbCrLf, "").Trim
                        Else
                            sValue = ""
                        End If
                    End If
                End If

                ' The fallback runs whenever the result is empty, so a key stored blank in the
                ' main file still takes its general value. GeneralSettings.xml is read again on
                ' every fallback and only its first table is searched.
                If sValue = "" And File.Exists(sMainSettingsPath & "\GeneralSettings.xml") Then
                    dsSettingsGeneral = New DataSet
                    dsSettingsGeneral.ReadXml(sMainSettingsPath & "\GeneralSettings.xml")

                    dtGeneral = dsSettingsGeneral.Tables(0)

                    dvGeneral = New DataView(dtGeneral, "", "key", DataViewRowState.CurrentRows)
                    idx = dvGeneral.Find(sKey)

                    If idx > -1 AndAlso Not IsDBNull(dvGeneral(idx)("value")) Then
                        sValue = dvGeneral(idx)("value").Replace(vbCrLf, "").Trim
                    End If

                End If
            End If

        Catch ex As Exception
            Throw New Exception("MISSING CONFIG OR MAINSETTINGS FILE OR IS DEFECTED!!")
        End Try

        Return sValue

    End Function

    ''' <summary>
    ''' Reads the in-memory dsMainSettings instead of the file, so it sees grid edits that have not
    ''' been saved yet. Table choice and trimming follow GetSettings, but there is no caching and no
    ''' exception wrapping.
    ''' </summary>
    Public Function GetUnSavedMainSettings(ByVal sKey As String) As String

        ' This local variable shadows the form-level dvSettings, so the view cached by GetSettings
        ' is left untouched.
        Dim dvSettings As DataView
        Dim idx As Integer
        Dim dtMainSettings As DataTable
        If dsMainSettings.Tables.Count = 1 Then
            dtMainSettings = dsMainSettings.Tables(0)
        Else
            dtMainSettings = dsMainSettings.Tables(cmboSettings.SelectedItem.ToString)
        End If
        Dim sValue As String = ""


        dvSettings = New DataView(dtMainSettings, "", "key", DataViewRowState.CurrentRows)
        idx = dvSettings.Find(sKey)

        If idx > -1 Then
            If Not IsDBNull(dvSettings(idx)("value")) Then
                sValue = dvSettings(idx)("value").Replace(vbCrLf, "").Trim
            Else
                sValue = ""
            End If
        End If

        Return sValue

    End Function

    ''' <summary>
    ''' Runs the selected profile's stored statement against its stored connection, writes the rows
    ''' to a file and opens that file. Any failure along the way is shown with its full exception
    ''' text instead of being rethrown.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Try



            Dim dtCon As DataTable
            If dsSQL.Tables.Count = 1 Then
                dtCon = dsSQL.Tables(0)
            Else
                dtCon = dsSQL.Tables(cmboSettings.SelectedItem.ToString)
            End If


            ' Row 0 holds the connection in column 0 and the statement in column 1.
            Dim sStatement As String = CType(dtCon.Rows(0)(1), String)
            Dim sConnection As String = CType(dtCon.Rows(0)(0), String)

            ' The "s" format yields yyyy-MM-ddTHH:mm:ss; replacing T and removing colons gives
            ' yyyy-MM-dd_HHmmss. For example, prefix "exp_" and filename "out.csv" produce
            ' exp_yyyy-MM-dd_HHmmss_out.csv, with no directory unless the prefix contains one.
            Dim fileName As String = GetSettings("prefix") & Date.Now.ToString("s").Replace("T", "_").Replace(":", "") & "_" & GetSettings("filename")
            DataTable2CSV_Change(GetDataTable(sStatement, sConnection), fileName)


            ' Starting a file path opens it with the application associated with its extension.
            System.Diagnostics.Process.Start(fileName)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Writes dsUnion to sXMLUnion plus ".xml" and shows the success message.
    ''' </summary>
    Private Sub btnSaveUnion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveUnion.Click
        SaveDataSet(dsUnion, sXMLUnion)
    End Sub

    ''' <summary>
    ''' Both branches end by loading the general file.
    ''' </summary>
    Public Sub LoadFilesAndDataSets()


        If Not File.Exists(AppDomain.CurrentDomain.BaseDirectory + "FileSettings.xml") Then

            ' The creation dialog repeats until a profile is created; answering No to the exit
            ' prompt shows it again, and Yes ends the process at once.
            While Not isCreateNewSettings
                CreateNewSettingfile(True)
                If Not isCreateNewSettings Then
                    Dim res As MsgBoxResult = MsgBox("Do you want to exit?", vbYesNo)
                    If res = MsgBoxResult.Yes Then
                        End
                    End If
                End If
            End While
            ' Only SQL and ODBC sources set the database type combo; other source types leave it
            ' as it is.
            Select Case srcType
                Case SourceType.SQL
                    cmboDbType.SelectedIndex = 0
                Case SourceType.ODBC
                    cmboDbType.SelectedIndex = 1
            End Select
        Else
            dsFileSettings = New DataSet
            dsFileSettings.ReadXml(AppDomain.CurrentDomain.BaseDirectory + "FileSettings.xml")

            ' Names are sorted by the "name" column, so the combo lists profiles alphabetically
            ' whatever order the file holds.
            Dim dv As New DataView(dsFileSettings.Tables(0), "", "name", DataViewRowState.CurrentRows)
            cmboSettings.Items.Clear()
            For Each drv As DataRowView In dv
                cmboSettings.Items.Add(drv.Row("name"))
            Next

            ' Selecting index 0 raises SelectedIndexChanged for the first profile. If the file
            ' holds no names, setting this index throws.
            cmboSettings.SelectedIndex = 0

            For Each tb As TabPage In TabControl1.TabPages

                HandleSelectedTab(tb.Name)
            Next

        End If


        LoadGeneralFile()


    End Sub

    Private Sub btnAddSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddSettings.Click
        CreateNewSettingfile(False)
    End Sub

    ''' <summary>
    ''' Shows frmSource modally after resetting strSettingID and isCreateNewSettings, and proceeds
    ''' only if the dialog set the flag and the trimmed ID is not blank. With newFile True the
    ''' profile list is started afresh; otherwise the profile is appended to the list already
    ''' loaded.
    ''' </summary>
    Private Sub CreateNewSettingfile(ByVal newFile As Boolean)
        Dim dr As DataRow
        Dim tp As TabPage
        Dim strSettingName As String

        strSettingID = ""
        isCreateNewSettings = False

        frmSource.ShowDialog()

        If isCreateNewSettings Then

            strSettingID = strSettingID.Replace(vbLf, "").Replace(vbCr, "").Trim

            If strSettingID <> "" Then
                'Add to FileSettings.xml
                If strSettingID <> "" Then

                    If newFile Then
                        ' A first profile gets a fresh "files" dataset with a "file" table and a
                        ' "name" column, the same shape RebuildSettingsFile produces.
                        dsFileSettings = New DataSet("files")
                        dsFileSettings.Tables.Add("file")
                        dsFileSettings.Tables.Item(0).Columns.Add("name")
                    End If
                    ' A name already in the list is added again. AddNewTableToDs then ignores the
                    ' DuplicateNameException, so the existing table for that name is kept.
                    cmboSettings.Items.Add(strSettingID)

                    dr = dsFileSettings.Tables.Item(0).Rows.Add()

                    dr("name") = strSettingID
                    SaveSettingsFile()

                    If newFile Then
                        ' Selecting the first item raises the change handler, which clears the
                        ' settings cache.
                        cmboSettings.SelectedIndex = 0
                    End If

                End If

                For Each tp In TabControl1.TabPages

                    HandleSelectedTab(tp.Name)
                Next

                If newFile Then

                    ' Each key is a file name without its extension. Renaming the dataset's first
                    ' table to the profile name lets name-based lookups find it once a second
                    ' profile exists. A failure on one file is ignored so the others are still
                    ' saved.
                    For Each strSettingName In colDataset.Keys


                        Try
                            Dim ds As DataSet = colDataset(strSettingName)

                            ds.Tables(0).TableName = cmboSettings.SelectedItem.ToString

                            SaveDataSet(ds, strSettingName, False)
                        Catch ex As Exception

                        End Try
                    Next

                Else
                    For Each strSettingName In colDataset.Keys
                        Dim ds As DataSet = colDataset(strSettingName)

                        AddNewTableToDs(ds, strSettingID, strSettingName)
                    Next

                    ' The new profile is selected, and the settings cache cleared, before the
                    ' source keys below are written.
                    cmboSettings.SelectedIndex = cmboSettings.FindStringExact(strSettingID)
                End If

                ' "sql" and "odbc" act as flags: the chosen one gets "1" and the other "". Text
                ' sources clear both, and Excel writes only source and datatype.
                Select Case srcType
                    Case SourceType.TXT_DELIM 'Delimited
                        UpdateMainSettings("source", strSource, True)
                        UpdateMainSettings("datatype", strObjectType, True)
                        UpdateMainSettings("delim", strDelimIn, True)
                        UpdateMainSettings("text_qualifier_in", strQualifierIn, True)
                        UpdateMainSettings("headers", strHasHeader, True)

                        UpdateMainSettings("sql", "", True)
                        UpdateMainSettings("odbc", "", True)

                    Case SourceType.TXT_FIXED
                        UpdateMainSettings("source", strSource, True)
                        UpdateMainSettings("datatype", strObjectType, True)

                        UpdateMainSettings("text_qualifier_in", strQualifierIn, True)
                        UpdateMainSettings("headers", strHasHeader, True)
                        UpdateMainSettings("fixed_cols", strFixedWidth, True)

                        UpdateMainSettings("sql", "", True)
                        UpdateMainSettings("odbc", "", True)
                    Case SourceType.SQL
                        UpdateMainSettings("sql", "1", True)
                        UpdateMainSettings("odbc", "", True)
                        GetSettings("odbc")

                        TabControl1.SelectedTab = tabSQL
                    Case SourceType.ODBC
                        UpdateMainSettings("sql", "", True)
                        UpdateMainSettings("odbc", "1", True)

                        TabControl1.SelectedTab = tabSQL
                    Case SourceType.Excel

                        UpdateMainSettings("source", strSource, True)
                        UpdateMainSettings("datatype", strObjectType, True)

                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copy followed by Clear keeps the first table's columns and drops its rows, giving an empty
    ''' table with the same schema named after the profile. The "MainSettings" dataset gets the full
    ''' key list; every other dataset gets one blank row. The dataset is then committed and saved
    ''' without a message.
    ''' </summary>
    Private Sub AddNewTableToDs(ByVal tempds As DataSet, ByVal sProfile As String, ByVal filename As String)
        Dim tblCopy As DataTable = tempds.Tables.Item(0).Copy
        tblCopy.Clear()
        tblCopy.TableName = sProfile

        If tempds.DataSetName = "MainSettings" Then

            ' Inherited values come from the dataset's first table, which is the first profile in
            ' the file, not necessarily the one selected.
            AddMainSettingsKeys(tblCopy, tempds.Tables.Item(0))

        Else
            tblCopy.Rows.Add()
        End If

        ' Keys copied from a source table that lacks them are still DBNull at this point; this
        ' loop turns them into "".
        For Each drtbl As DataRow In tblCopy.Rows
            For Each tblcol As DataColumn In drtbl.Table.Columns
                If IsDBNull(drtbl(tblcol.ColumnName)) Then
                    drtbl(tblcol.ColumnName) = ""
                End If
            Next

        Next
        Try
            tempds.Tables.Add(tblCopy)
        Catch ex As DuplicateNameException
        End Try
        tempds.AcceptChanges()
        SaveDataSet(tempds, filename, False)
    End Sub
    ''' <summary>
    ''' Call order fixes the row order of the new table. Only keys passed with sourceTbl inherit a
    ''' value; the rest get the defaults chosen in AddMainTblKey.
    ''' </summary>
    Private Sub AddMainSettingsKeys(ByVal mainTbl As DataTable, ByVal sourceTbl As DataTable)
        AddMainTblKey(mainTbl, "change")
        AddMainTblKey(mainTbl, "remove")
        AddMainTblKey(mainTbl, "join")
        AddMainTblKey(mainTbl, "pivot")
        AddMainTblKey(mainTbl, "exp")
        AddMainTblKey(mainTbl, "format")
        AddMainTblKey(mainTbl, "delim", sourceTbl)
        AddMainTblKey(mainTbl, "newdelim", sourceTbl)
        AddMainTblKey(mainTbl, "headers", sourceTbl)
        AddMainTblKey(mainTbl, "filter")
        AddMainTblKey(mainTbl, "encoding-in", sourceTbl)
        AddMainTblKey(mainTbl, "encoding-out", sourceTbl)
        AddMainTblKey(mainTbl, "text_qualifier_in", sourceTbl)
        AddMainTblKey(mainTbl, "text_qualifier_out", sourceTbl)
        AddMainTblKey(mainTbl, "case-sensitive")
        AddMainTblKey(mainTbl, "skipstart")
        AddMainTblKey(mainTbl, "skipend")
        AddMainTblKey(mainTbl, "source")
        AddMainTblKey(mainTbl, "prefix")
        AddMainTblKey(mainTbl, "replace")
        AddMainTblKey(mainTbl, "expfirst")
        AddMainTblKey(mainTbl, "rowbulks")
        AddMainTblKey(mainTbl, "orderby")
        AddMainTblKey(mainTbl, "removecols")
        AddMainTblKey(mainTbl, "TextQualifier", sourceTbl)
        AddMainTblKey(mainTbl, "RemoveChar")
        AddMainTblKey(mainTbl, "reversecols")
        AddMainTblKey(mainTbl, "reversecolseng")
        AddMainTblKey(mainTbl, "reversecolsheb")
        AddMainTblKey(mainTbl, "auto")
        AddMainTblKey(mainTbl, "staticfile")
        AddMainTblKey(mainTbl, "union")
        AddMainTblKey(mainTbl, "sql", sourceTbl)
        AddMainTblKey(mainTbl, "odbc", sourceTbl)
        AddMainTblKey(mainTbl, "datatype")
        AddMainTblKey(mainTbl, "mappingtype")
        AddMainTblKey(mainTbl, "remap")
        AddMainTblKey(mainTbl, "continueonerror")
        AddMainTblKey(mainTbl, "cols_to_rows")
        AddMainTblKey(mainTbl, "remove_duplicates")
        AddMainTblKey(mainTbl, "autonum_groupby")
        AddMainTblKey(mainTbl, "auto_prefix")
        AddMainTblKey(mainTbl, "pivot_text")
        AddMainTblKey(mainTbl, "run_exe_path")


    End Sub
    ''' <summary>
    ''' With a source table, the value is copied when the key exists there and otherwise stays
    ''' DBNull. Without one, staticfile becomes the table name plus ".csv" (profile "Orders" gives
    ''' "Orders.csv"), a few keys get fixed defaults and all others get "".
    ''' </summary>
    Private Sub AddMainTblKey(ByVal mainTbl As DataTable, ByVal keyName As String, Optional ByVal sourceTbl As DataTable = Nothing)
        Dim dr As DataRow = mainTbl.Rows.Add()
        dr("key") = keyName

        If Not sourceTbl Is Nothing Then
            Dim dvCurr As New DataView(sourceTbl, "", "key", DataViewRowState.CurrentRows)
            Dim idx As Integer = dvCurr.Find(keyName)
            If idx > -1 Then
                dr("value") = dvCurr(idx)("value")
            End If
        Else
            If dr("key") = "staticfile" Then
                dr("value") = mainTbl.TableName & ".csv"
            ElseIf dr("key") = "delim" Then
                dr("value") = "44"
            ElseIf dr("key") = "newdelim" Then
                dr("value") = "44"
            ElseIf dr("key") = "headers" Then
                dr("value") = "1"
            Else
                dr("value") = ""
            End If
        End If

        ' Committing each row at once leaves the whole new table in the Unchanged state.
        mainTbl.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Appends one key/value row, "" by default, and commits it.
    ''' </summary>
    Private Sub AddGeneralKeys(ByVal mainTbl As DataTable, ByVal keyName As String, Optional ByVal sValue As String = "")
        Dim dr As DataRow = mainTbl.Rows.Add()
        dr("key") = keyName
        dr("value") = sValue

        mainTbl.AcceptChanges()
    End Sub

    ''' <summary>
    ''' InputBox returns "" on Cancel. The name is trimmed of line breaks and spaces, and is added
    ''' to the list and saved only when non-empty. The return value may therefore be "".
    ''' </summary>
    Private Function SelectFileName()
        Dim dr As DataRow
        Dim sName As String = InputBox("Please type in file settings name", "Settings name")

        sName = sName.Replace(vbLf, "").Replace(vbCr, "").Trim

        If sName <> "" Then
            cmboSettings.Items.Add(sName)

            dr = dsFileSettings.Tables.Item(0).Rows.Add()

            dr("name") = sName
            SaveSettingsFile()
        End If


        Return sName

    End Function

    ''' <summary>
    ''' Changes are committed first, then written with the schema so the column definitions return
    ''' when the file is read back.
    ''' </summary>
    Private Sub SaveSettingsFile()
        dsFileSettings.AcceptChanges()
        dsFileSettings.WriteXml(AppDomain.CurrentDomain.BaseDirectory + "FileSettings.xml", XmlWriteMode.WriteSchema)

    End Sub

    ''' <summary>
    ''' Clearing the cache makes the next GetSettings call rebuild its view from the newly selected
    ''' profile's table.
    ''' </summary>
    Private Sub cmboSettings_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmboSettings.SelectedIndexChanged
        dsSettings = Nothing
        ' Mono raises this with no item selected when Rename or Delete removes the selected one.
        If cmboSettings.SelectedItem Is Nothing Then Return
        HandleSelectedTab(TabControl1.SelectedTab.Name)
    End Sub

    ''' <summary>
    ''' Every DBNull field becomes "", so the XML holds empty values instead of missing elements.
    ''' The file is BaseDirectory plus filename plus ".xml", written with its schema. The cache is
    ''' then cleared because MainSettings may be the file just written.
    ''' </summary>
    Private Sub SaveDataSet(ByVal ds As DataSet, ByVal filename As String, Optional ByVal isPromptSuccess As Boolean = True)

        For Each dttbl As DataTable In ds.Tables

            For Each drtbl As DataRow In dttbl.Rows
                ' Reading a field of a deleted row throws, so those rows are skipped.
                If drtbl.RowState <> DataRowState.Deleted Then
                    For Each tblcol As DataColumn In dttbl.Columns
                        If IsDBNull(drtbl(tblcol.ColumnName)) Then
                            drtbl(tblcol.ColumnName) = ""
                        End If
                    Next
                End If
            Next
        Next
        ds.WriteXml(AppDomain.CurrentDomain.BaseDirectory + filename + ".xml", XmlWriteMode.WriteSchema)
        dsSettings = Nothing
        If isPromptSuccess Then
            MsgBox("Saved successfully To : " + System.AppDomain.CurrentDomain.BaseDirectory + "\" + filename + ".xml")
        End If

    End Sub

    ''' <summary>
    ''' Cancel or an empty entry does nothing; unlike profile creation, the new name is not trimmed.
    ''' If a dataset already holds a table with the new name, setting TableName throws and this
    ''' handler does not catch it. The renamed profile moves to the end of the combo and of the
    ''' rebuilt file.
    ''' </summary>
    Private Sub btnChangeName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeName.Click

        Dim sNewName As String = InputBox("Please type in file settings name", "Settings name")

        If sNewName <> "" Then

            For Each fileName As String In colDataset.Keys
                Dim tempDs As DataSet = colDataset(fileName)
                ' The profile's table is renamed in every settings file before the combo and
                ' FileSettings.xml are updated. A file without a table for this profile is still
                ' re-saved, as on delete.
                If tempDs.Tables.Contains(cmboSettings.SelectedItem.ToString) Then
                    tempDs.Tables(cmboSettings.SelectedItem.ToString).TableName = sNewName
                End If
                SaveDataSet(tempDs, fileName, False)

            Next

            cmboSettings.Items.Remove(cmboSettings.SelectedItem)
            cmboSettings.Items.Add(sNewName)

            RebuildSettingsFile()
            cmboSettings.SelectedIndex = cmboSettings.FindStringExact(sNewName)

        End If
    End Sub


    ''' <summary>
    ''' InitFileNames runs before LoadFilesAndDataSets. After loading, the main settings grid and
    ''' its file become the current ones.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Text = Me.Text + "   Version: " + My.Application.Info.Version.ToString
        InitFileNames()

        btnClients.Visible = False

        LoadFilesAndDataSets()


        dgCurrent = dgMainSettings
        curFileSettings = sXMLMainSettings

    End Sub

    ''' <summary>
    ''' At least one profile must remain. On Yes, that profile's table is removed from every
    ''' dataset, each file is saved, the first remaining profile is selected and the name list is
    ''' rewritten from the combo.
    ''' </summary>
    Private Sub btnDeleteSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteSettings.Click
        If (cmboSettings.Items.Count = 1) Then
            MsgBox("Cannot delete this settings. There should be at least one settings. ")
        Else
            Dim res As MsgBoxResult = MsgBox("Are you sure you want to delete this settings?", MsgBoxStyle.YesNo, "Delete settings")
            If res = MsgBoxResult.Yes Then
                For Each fileName As String In colDataset.Keys
                    Dim tempDs As DataSet = colDataset(fileName)

                    If tempDs.Tables.Contains(cmboSettings.SelectedItem.ToString) Then
                        tempDs.Tables.Remove(cmboSettings.SelectedItem.ToString)
                    End If

                    SaveDataSet(tempDs, fileName, False)

                Next

                cmboSettings.Items.Remove(cmboSettings.SelectedItem)
                cmboSettings.SelectedIndex = 0
                RebuildSettingsFile()
                SaveSettingsFile()


            End If

        End If
    End Sub
    ''' <summary>
    ''' Silently writes every dataset in colDataset back to its own file.
    ''' </summary>
    Private Sub SaveAllSettings()
        For Each fileName As String In colDataset.Keys
            Dim tempDs As DataSet = colDataset(fileName)


            SaveDataSet(tempDs, fileName, False)

        Next

    End Sub
    ''' <summary>
    ''' The file is rebuilt from the combo items in their current order; LoadFilesAndDataSets sorts
    ''' them again on the next start.
    ''' </summary>
    Private Sub RebuildSettingsFile()

        dsFileSettings = New DataSet("files")
        dsFileSettings.Tables.Add("file")
        dsFileSettings.Tables.Item(0).Columns.Add("name")
        For Each itm In cmboSettings.Items
            Dim dr As DataRow
            dr = dsFileSettings.Tables.Item(0).Rows.Add()
            dr("name") = itm.ToString
        Next
        SaveSettingsFile()
    End Sub


    Private Sub btnSaveAllSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAllSettings.Click
        SaveAllSettings()
        MsgBox("Saved All Settings Successfully!")

    End Sub

    ''' <summary>
    ''' Reloads the general file before binding its first table, so the modal dialog shows what the
    ''' file holds now.
    ''' </summary>
    Private Sub btnGeneral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGeneral.Click
        LoadGeneralFile()
        frmGeneral.dgViewGeneral.DataSource = dsGeneral.Tables(0)

        frmGeneral.ShowDialog()

    End Sub

End Class
