' Loads, creates and edits the XML settings files behind this form's grids, each stored as a
' DataSet in the application folder. LoadFile and LoadGeneralFile read a settings file if it
' exists; otherwise they build one from a template and save it at once, so later runs read the
' file instead. InitFileNames registers each settings dataset under its base name in colDataset.
' The tab and combo handlers set which grid, dataset and table are current, so the active settings
' profile in cmboSettings decides which table is shown and saved.
Imports System.IO
Imports GenericParsing
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Having a handler at all stops the DataGridView from showing its default error dialog when a
    ''' cell value cannot be committed; the empty body drops the error.
    ''' </summary>
    Private Sub DataGridView1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError

    End Sub
    ''' <summary>
    ''' Loads the dataset for one settings file, named stype plus ".xml" in the application folder.
    ''' If the file is missing, it is built from the XML text in sSkeleton and saved.
    ''' </summary>
    Public Sub LoadFile(stype As String, tempds As DataSet, sSkeleton As String)

        ' Used only when the file is missing, to feed the skeleton XML to ReadXml.
        Dim sr As StringReader
        If File.Exists(AppDomain.CurrentDomain.BaseDirectory & stype & ".xml") Then
            ' A dataset that already holds tables is left as is, so calling this again does not
            ' read the same rows in a second time.
            If tempds.Tables.Count = 0 Then tempds.ReadXml(AppDomain.CurrentDomain.BaseDirectory & stype & ".xml")

        Else
            sr = New StringReader(sSkeleton)
            tempds.ReadXml(sr)

            ' For the main settings, the skeleton's sample rows are cleared and replaced with the
            ' full key list.
            If tempds.DataSetName = "MainSettings" Then
                tempds.Tables(0).Clear()
                AddMainSettingsKeys(tempds.Tables(0), Nothing)
            End If

            ' The skeleton gives the table for the selected profile, and each other profile in the
            ' combo gets its own table. cmboSettings must have a selected item here, or ToString
            ' is called on Nothing.
            For Each item As String In cmboSettings.Items
                If item <> cmboSettings.SelectedItem.ToString Then AddNewTableToDs(tempds, item, stype)
            Next
            ' Saving right away means the next call finds the file and takes the read branch.
            SaveDataSet(tempds, stype, False)
        End If
    End Sub
    Public Sub LoadGeneralFile()
        Dim sScheme As String
        If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml") Then
            dsGeneral = New DataSet
            dsGeneral.ReadXml(AppDomain.CurrentDomain.BaseDirectory & "GeneralSettings.xml")
            ' Marks the rows just read as unchanged, so only later edits count as pending changes.
            dsGeneral.AcceptChanges()
        Else
            ' The template has one empty row, which is filled with the first key below; every
            ' later key is appended as a new row.
            Dim sTemplate As String = "<?xml version='1.0' encoding='utf-8' ?><GeneralSettings><row><key></key><value></value></row></GeneralSettings>"
            Dim sr As New StringReader(sTemplate)
            dsGeneral.ReadXml(sr)
            With dsGeneral.Tables(0)
                .Rows(0)("key") = "ftp"
                .Rows(0)("value") = "ftp://erp.vendor.example/Prod_Input"


                AddGeneralKeys(dsGeneral.Tables(0), "filename", "Distributor_")
                AddGeneralKeys(dsGeneral.Tables(0), "user", "")
                AddGeneralKeys(dsGeneral.Tables(0), "pass", "")
                AddGeneralKeys(dsGeneral.Tables(0), "request_timeout", "20000")
                AddGeneralKeys(dsGeneral.Tables(0), "write_timeout", "3600000")
                AddGeneralKeys(dsGeneral.Tables(0), "webapi", "1")
                AddGeneralKeys(dsGeneral.Tables(0), "apiuser", "")
                AddGeneralKeys(dsGeneral.Tables(0), "apipass", "")
                AddGeneralKeys(dsGeneral.Tables(0), "connection", "")
                AddGeneralKeys(dsGeneral.Tables(0), "sql", "")
                AddGeneralKeys(dsGeneral.Tables(0), "odbc", "")
                AddGeneralKeys(dsGeneral.Tables(0), "commandtimeout", "300")
                ' The service URLs depend on two settings read through GetSettings. "ssl" set to
                ' "1" selects https; any other value gives http.
                If GetSettings("ssl") = "1" Then
                    sScheme = "https://"
                Else
                    sScheme = "http://"
                End If
                Dim sStage As String
                If GetSettings("stage") = "" Then
                    sStage = ""
                Else
                    sStage = GetSettings("stage") & "."
                End If
                AddGeneralKeys(dsGeneral.Tables(0), "api_timeout", "1000000")
                AddGeneralKeys(dsGeneral.Tables(0), "uploadurl", sScheme & sStage & "erpapi.vendor.example/IntegAPI.Data.svc/V1/CreateUploadDataJob")
                AddGeneralKeys(dsGeneral.Tables(0), "getstatusurl", sScheme & sStage & "erpapi.vendor.example/IntegAPI.Data.svc/V1/GetUploadDataJobStatus")
                AddGeneralKeys(dsGeneral.Tables(0), "mappingurl", sScheme & sStage & "erpapi.vendor.example/IntegAPI.Setup.svc/V1/SetMyOrganizationMapping")
                AddGeneralKeys(dsGeneral.Tables(0), "settingurl", sScheme & sStage & "erpapi.vendor.example/IntegAPI.Setup.svc/V1/UpdateMyOrganizationSettings")
                AddGeneralKeys(dsGeneral.Tables(0), "categoriesurl", sScheme & sStage & "erpapi.vendor.example/IntegAPI.Setup.svc/V1/CreateMainCategories")
                AddGeneralKeys(dsGeneral.Tables(0), "filtersurl", sScheme & sStage & "erpapi.vendor.example/IntegAPI.Setup.svc/V1/CreateFilters")
                AddGeneralKeys(dsGeneral.Tables(0), "authorizeurl", sScheme & sStage & "erpapi.vendor.example/IntegAPI.Setup.svc/V1/AuthorizeUser")
                AddGeneralKeys(dsGeneral.Tables(0), "reconfig", "0")
                AddGeneralKeys(dsGeneral.Tables(0), "remap", "0")
                AddGeneralKeys(dsGeneral.Tables(0), "create_categories", "0")
                AddGeneralKeys(dsGeneral.Tables(0), "create_filters", "0")
                AddGeneralKeys(dsGeneral.Tables(0), "prepare_filters", "0")
                AddGeneralKeys(dsGeneral.Tables(0), "maxbuffer", "4096")
                AddGeneralKeys(dsGeneral.Tables(0), "api_delimiter", "44")
                AddGeneralKeys(dsGeneral.Tables(0), "api_culture", "en-US")
                AddGeneralKeys(dsGeneral.Tables(0), "api_dateformat", "MM/dd/yyyy HH:mm:ss")
                AddGeneralKeys(dsGeneral.Tables(0), "api_pricing_edit", "Yes")
                AddGeneralKeys(dsGeneral.Tables(0), "api_pricing_type", "Price")
                AddGeneralKeys(dsGeneral.Tables(0), "api_missingitems_mode", "HideInCatalog")
                AddGeneralKeys(dsGeneral.Tables(0), "min2wait4upload", "2")
                AddGeneralKeys(dsGeneral.Tables(0), "keepsource", "1")
                AddGeneralKeys(dsGeneral.Tables(0), "backup", "\backup")
                AddGeneralKeys(dsGeneral.Tables(0), "backupdays", "14")
                AddGeneralKeys(dsGeneral.Tables(0), "makezip", "")
                AddGeneralKeys(dsGeneral.Tables(0), "timerinterval", "20000")
                AddGeneralKeys(dsGeneral.Tables(0), "plugin", "")
                AddGeneralKeys(dsGeneral.Tables(0), "donotsend", "")
            End With
            ' Saving right away means later runs load from the file and keep the user's edits
            ' instead of these defaults.
            SaveDataSet(dsGeneral, "GeneralSettings", False)
        End If

    End Sub
    Private Sub Button2_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Works on the changer table of the currently selected profile.
        Dim dt As DataTable = dsChanger.Tables(cmboSettings.SelectedItem.ToString)
        ' AcceptChanges runs before the fill, so the values copied below show up as changes after
        ' the save.
        dt.AcceptChanges()
        For Each row As DataRow In dt.Rows
            If IsDBNull(row("new")) Then row("new") = ""
            ' A "new" cell that is empty or only spaces takes the "old" value. Rows whose "old" is
            ' also blank are left with an empty "new".
            If row("new").ToString.Trim = "" Then
                If IsDBNull(row("old")) = False Then
                    If row("old").ToString.Trim <> "" Then row("new") = row("old")
                End If
            End If
        Next
        SaveDataSet(dsChanger, sXMLChanger, True)
    End Sub


    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' TextBox1 must hold a numeric character code, which Chr turns into the delimiter. For
        ' example, 9 gives a tab.
        If TextBox1.Text = "" Then
            MsgBox("SELECT DELIMETER!!")
            TextBox1.Focus()
            Return
        End If
        Dim dr As DialogResult = OpenFileDialog1.ShowDialog()
        If dr = Windows.Forms.DialogResult.OK Then


            sFile = OpenFileDialog1.FileName
            parser.SetDataSource(sFile)
            parser.ColumnDelimiter = Chr(CInt(TextBox1.Text))
            parser.TrimResults = True
            ' CheckState becomes a Boolean: Unchecked is False, and both Checked and Indeterminate
            ' are True.
            parser.FirstRowHasHeader = ChkHeaders.CheckState
            ' Only the column names are used below, so reading up to 100 rows is enough.
            parser.MaxRows = 100
            ' On the first file, the grid's bound "old" column is replaced by a combo column at
            ' position 0. The combo stays bound to "old" and offers the file's column names. Later
            ' files only refresh the combo's list, and dtChanger keeps the first file's table.
            If cmb Is Nothing Then
                cmb = New DataGridViewComboBoxColumn
                cmb.HeaderText = "old"
                dtChanger = parser.GetDataTable

                cmb.DataPropertyName = "old"
                For Each item As DataColumn In dtChanger.Columns
                    cmb.Items.Add(item.ColumnName)
                Next
                Me.DataGridView1.Columns.Remove("old")

                cmb.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
                cmb.ValueMember = "old"
                DataGridView1.Columns.Insert(0, cmb)
            Else
                Dim dt As DataTable = parser.GetDataTable
                cmb.Items.Clear()
                For Each item As DataColumn In dt.Columns
                    cmb.Items.Add(item.ColumnName)
                Next
            End If

        End If

    End Sub
    ''' <summary>
    ''' Each base name is both the key of its dataset in colDataset and the name of its settings
    ''' file. The sXML variables hold these names for the rest of the form.
    ''' </summary>
    Private Sub InitFileNames()
        sXMLChanger = "changer"
        colDataset.Add(sXMLChanger, dsChanger)

        sXMLJoin = "join"
        colDataset.Add(sXMLJoin, dsJoin)

        sXMLPivot = "pivot"
        colDataset.Add(sXMLPivot, dsPivot)

        sXMLExp = "exp"
        colDataset.Add(sXMLExp, dsExp)

        sXMLExplFirst = "expfirst"
        colDataset.Add(sXMLExplFirst, dsExpFirst)

        sXMLReplace = "replace"
        colDataset.Add(sXMLReplace, dsReplace)

        sXMLMainSettings = "MainSettings"
        colDataset.Add(sXMLMainSettings, dsMainSettings)

        sXMLFormat = "format"
        colDataset.Add(sXMLFormat, dsFormat)

        sXMLSQL = "sql"
        colDataset.Add(sXMLSQL, dsSQL)

        sXMLUnion = "union"
        colDataset.Add(sXMLUnion, dsUnion)
        sXMLSplit = "split"
        colDataset.Add(sXMLSplit, dsSplit)
        sXMLSqlParams = "sqlparams"
        colDataset.Add(sXMLSqlParams, dsSqlParams)

    End Sub
    Private Sub LoadDataGrig(dgTemp As DataGridView, dsTemp As DataSet)
        ' A single-table dataset is shown as it is. A dataset with several tables holds one table
        ' per profile, and the one named by the selected combo item is shown. That table must
        ' exist, or the grid is bound to Nothing.
        If dsTemp.Tables.Count = 1 Then
            dgTemp.DataSource = dsTemp.Tables(0)

        Else
            dgTemp.DataSource = dsTemp.Tables(cmboSettings.SelectedItem.ToString)
        End If
    End Sub

    Private Sub TabControl1_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles TabControl1.Selected
        ' HandleSelectedTab runs first. After it, only the four tabs listed set the current grid
        ' and settings file; any other tab leaves the previous dgCurrent and curFileSettings in
        ' place.
        HandleSelectedTab(e.TabPage.Name)
        Select Case e.TabPage.Name
            Case "tabReplace"
                dgCurrent = DataGridView4
                curFileSettings = sXMLReplace
            Case "tabMain"
                dgCurrent = dgMainSettings
                curFileSettings = sXMLMainSettings
            Case "tabFormat"
                dgCurrent = dgFormat
                curFileSettings = sXMLFormat
            Case "tabSQLParameters"
                dgCurrent = dgSqlParams
                curFileSettings = sXMLSqlParams
        End Select
    End Sub

End Class
