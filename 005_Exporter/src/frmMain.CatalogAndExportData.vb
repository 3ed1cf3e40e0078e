' Sends a catalogue's main categories, filters and account settings to a web API as JSON, and runs
' one export pass for a caller that hands in its mapping, settings and data tables. ExportData
' converts the mapping, adds the lookup columns that CreateMainCategories and CreateFilters sort
' and search on, then processes the current table and, for items, posts the filters that
' CreateFilters saved in FilterCol through RunSavedFilters. CreateMainCategories must run before
' CreateFilters, because it sets IfToAddGeneralCategory when no MainCategory mapping exists, and
' CreateFilters' fallback branch depends on that flag. The form also lives in the system tray:
' closing only hides it, and loading it starts the background login worker.
Imports System.IO
Imports System.Text
Imports System.ComponentModel

Imports GenericParsing
Imports GPCommon
Imports Newtonsoft.Json

Partial Public Class frmMain
    Inherits Form

#Region "Fields"
    ''' <summary>
    ''' Instance used by ExportData to build the export file names.
    ''' </summary>
    Private objMain As New GPCommon.Main
    Private icoTray As Icon
    ''' <summary>
    ''' When true and the keepsource setting is not "1", ExportData deletes the source file from FTP
    ''' after processing.
    ''' </summary>
    Private isGetFromFtp As Boolean
    ''' <summary>
    ''' Set to UTF-8 on every ExportData call.
    ''' </summary>
    Private selectedEncoding As System.Text.Encoding
    Public IsFirstSetup As Object
    ''' <summary>
    ''' Holds APICreateFilters objects. CreateFilters replaces it with a new collection, and
    ''' RunSavedFilters posts each one.
    ''' </summary>
    Public FilterCol As Collection
    ''' <summary>
    ''' True when ExportData received a data table. It then formats that table up front and uses it
    ''' as curTable.
    ''' </summary>
    Dim SourceOfDataAlreadyPopulated As Boolean
    Dim IsRunOnDesktopRemotely As Boolean
    ''' <summary>
    ''' This field and the table fields below are assigned from ExportData's parameters on each
    ''' call.
    ''' </summary>
    Dim pMainSettingsTable As DataTable

    Dim pSplitTable As DataTable
    Dim pFormatTable As DataTable
    Dim pReplaceTable As DataTable
    Dim pChangerTable As DataTable
    Dim pJoinTable As DataTable
    Dim pPivotTable As DataTable
    Dim pUnionTable As DataTable
    Dim pSQLTable As DataTable

    ''' <summary>
    ''' Enabled from ExportData's error path after a remote run fails.
    ''' </summary>
    Friend WithEvents Timer1 As Timer
    Friend WithEvents NotifyIcon1 As NotifyIcon
    ''' <summary>
    ''' Both workers are created in frmMain_Load, and the login worker is started there.
    ''' </summary>
    Public WithEvents backProcess As BackgroundWorker
    Public WithEvents backLoginProcess As BackgroundWorker
#End Region
#Region "Filters"
    ''' <summary>
    ''' Builds the list of distinct main category names and posts it once to the categories URL. If
    ''' no MainCategory mapping row exists, it uses the single name General and sets
    ''' IfToAddGeneralCategory for CreateFilters. Every exception, including an error code from the
    ''' API, is caught and only logged, so callers never see a failure.
    ''' </summary>
    Public Sub CreateMainCategories()
        Try

            WriteInfoLog("creating main categories..")
            processStatus = statusCodes.CreatingCategories

            Dim objCreateCategories As New APICreateMainCategories()
            Dim dsChanger As New DataSet()
            Dim dtMapping As DataTable

            ' The field is filled by ExportData. Without it, the mapping comes from the
            ' changer.xml table named by CurrentFile, whose target column is wrnty.
            If pExportObjecMapping Is Nothing Then
                dsChanger.ReadXml(strPath & "\changer.xml")
                dtMapping = dsChanger.Tables.Item(CurrentFile)
                dtMapping.Columns.Add("bellatro", GetType(String), "wrnty")
            Else
                dtMapping = pExportObjecMapping
            End If

            ' With an empty mapping nothing is posted and IfToAddGeneralCategory is left
            ' untouched.
            If dtMapping.Rows.Count > 0 Then
                ' Find and FindRows on this view search the bellatro column, which ExportData adds
                ' as a copy of the target column, and the changer.xml branch above as one of wrnty.
                Dim dvNewMapping As New DataView(dtMapping, "", "bellatro", DataViewRowState.CurrentRows)
                ' Find returns the index of a row whose bellatro equals MainCategory, or -1 when
                ' there is none.
                Dim row_idx As Integer = dvNewMapping.Find(key:="MainCategory")

                If row_idx > -1 Then
                    ' The mapping row's new column names the curTable column that holds each row's
                    ' category.
                    Dim target_catergory_field_name As String = dvNewMapping(row_idx)("new").ToString()
                    ' ToTable(True, ...) keeps one row per distinct value seen through the default
                    ' view. For example, Shoes, Bags, Shoes, Bags gives two rows.
                    Dim uniqueMainCategories As DataTable = curTable.DefaultView.ToTable(True, target_catergory_field_name)
                    Dim row_count As Integer = 0

                    For Each dr As DataRow In uniqueMainCategories.Rows
                        ' Null and empty values are skipped, so those rows add no category. If
                        ' every value is null or empty, mainCategoryNames stays Nothing and the
                        ' guard below logs instead of posting.
                        If Not IsDBNull(dr(target_catergory_field_name)) Then
                            If dr(target_catergory_field_name) <> "" Then
                                ' The array grows by one slot for each name added.
                                Array.Resize(objCreateCategories.mainCategoryNames, row_count + 1)
                                WriteInfoLog("adding main categories: " + dr(target_catergory_field_name))
                                objCreateCategories.mainCategoryNames(row_count) = CStr(dr(target_catergory_field_name))
                                row_count = row_count + 1
                            End If
                        End If
                    Next

                Else
                    WriteInfoLog("No mapping was found to Main Category - adding general column.")
                    ' Gives curTable a Main Category column with the constant expression
                    ' 'General', so every row falls under the one category posted below.
                    AddOneExpression(curTable, "Main Category", "'General'", GetType(System.String).ToString)

                    Array.Resize(objCreateCategories.mainCategoryNames, 1)
                    WriteInfoLog("adding 1 main categories: General")
                    objCreateCategories.mainCategoryNames(0) = "General"
                    IfToAddGeneralCategory = True
                End If

                If objCreateCategories.mainCategoryNames IsNot Nothing AndAlso objCreateCategories.mainCategoryNames.Length > 0 Then
                    Dim objCatJson As String = JsonConvert.SerializeObject(objCreateCategories, Formatting.Indented)
                    Dim jsonAnswer As String = SendJson(GetSettings("categoriesurl", ""), objCatJson, "POST")

                    Dim objAnswer As APIResponseStatus = JsonConvert.DeserializeObject(jsonAnswer, GetType(APIResponseStatus))
                    ' Any code other than Success throws. The catch at the end of this method
                    ' turns that into a log entry.
                    Select Case objAnswer.ResponseStatus.Code
                        Case APICodes.Success
                            WriteInfoLog("Finished creating categories successfully.")
                        Case Else
                            WriteInfoLog("Error while creating categories: " & objAnswer.ResponseStatus.Message)
                            Throw New Exception("Got an error from web API. Error Code: " & objAnswer.ResponseStatus.Code & " Error Message: " & objAnswer.ResponseStatus.Message)
                    End Select
                Else
                    WriteDebugLog("No main categories were found.")
                End If
            End If

        Catch ex As Exception
            WriteInfoLog("error while creating main categories! details: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one APICreateFilters for each distinct value of each column mapped as
    ''' Filter(Property), and links each value to the categories it appears with. The filters go
    ''' into a new FilterCol. When the create_filters setting is "1", each one is also posted as
    ''' soon as it is built. Without a MainCategory mapping, it falls back to one General filter
    ''' set, or throws if CreateMainCategories did not set IfToAddGeneralCategory. There is no outer
    ''' Try, so a failure to read changer.xml or that final exception reaches the caller.
    ''' </summary>
    Public Sub CreateFilters()
        WriteInfoLog("creating filters..")
        processStatus = statusCodes.CreatingFilters

        Dim dsChanger As New DataSet()
        Dim dtMapping As DataTable
        Dim dvNewMapping As DataView
        Dim foundRows As DataRowView()

        If pExportObjecMapping Is Nothing Then
            dsChanger.ReadXml(strPath & "\changer.xml")
            dtMapping = dsChanger.Tables.Item(CurrentFile)
            dtMapping.Columns.Add("bellatro", GetType(String), "wrnty")
            ' GetMappedSourceByTarget reads target and source: wrnty, and the column name after the change.
            dtMapping.Columns.Add("target", GetType(String), "wrnty")
            dtMapping.Columns.Add("source", GetType(String), "new")
        Else
            dtMapping = pExportObjecMapping
        End If

        ' Sorting on bellatro lets both FindRows and Find search by target name. FindRows returns
        ' every Filter(Property) row, while Find returns a single MainCategory row.
        dvNewMapping = New DataView(dtMapping, "", "bellatro", DataViewRowState.CurrentRows)
        WriteInfoLog("mapping rows found: " + dvNewMapping.Count.ToString)
        foundRows = dvNewMapping.FindRows("Filter(Property)")
        WriteInfoLog("filter rows found: " + foundRows.Length.ToString)
        Dim idxRow_Main_Category As Integer = dvNewMapping.Find(key:="MainCategory")
        WriteInfoLog("main category row index found: " + idxRow_Main_Category.ToString)
        If idxRow_Main_Category > -1 Then

            FilterCol = New Collection

            ' Each filter mapping row is handled on its own. Its new column names the curTable
            ' column whose distinct values become individual filters.
            For Each drFilter As DataRowView In foundRows
                Dim sFilterName As String = drFilter.Item("new").ToString
                WriteInfoLog(sFilterName)
                ' The category column is the same for every filter, taken from the MainCategory
                ' row.
                Dim sCatName As String = dvNewMapping(idxRow_Main_Category).Item("new").ToString
                WriteInfoLog(sCatName)

                Dim uniqueFilters As DataTable = curTable.DefaultView.ToTable(True, sFilterName)

                For Each drU As DataRow In uniqueFilters.Rows
                    ' An error on one value is logged and the loop moves on to the next value, so
                    ' a single bad value does not stop the others.
                    Try
                        If Not IsDBNull(drU(sFilterName)) Then
                            WriteInfoLog("adding filter: " + drU(sFilterName).ToString)
                            Dim objCreateFilter As New APICreateFilters
                            Array.Resize(objCreateFilter.filters, 1)
                            Dim objCreateSingleFilter As New APICreateFilters.APISingleFilter()

                            objCreateSingleFilter.FilterFieldName = sFilterName
                            objCreateSingleFilter.FilterName = drU(sFilterName).ToString()
                            Array.Resize(objCreateSingleFilter.FilterValues, 1)
                            objCreateSingleFilter.FilterValues(0) = drU(sFilterName).ToString()

                            ' The view is sorted on the filter column so that FindRows can fetch
                            ' every curTable row holding the current value.
                            Dim catView As New DataView(curTable, "", sFilterName, DataViewRowState.CurrentRows)

                            Dim foundCatRows As DataRowView() = catView.FindRows(drU(sFilterName))
                            ' Clone copies only the schema. The matching rows are copied field by
                            ' field so their distinct categories can be taken below.
                            Dim writeTable As DataTable = curTable.Clone
                            For Each drv As DataRowView In foundCatRows
                                Dim dr As DataRow = writeTable.NewRow()
                                For Each dc As DataColumn In curTable.Columns
                                    ' Read-only columns, such as expression columns, are skipped
                                    ' because assigning to them throws. In the clone their values
                                    ' are computed again from the copied fields.
                                    If dc.ReadOnly = False Then
                                        dr(dc.ColumnName) = drv.Row(dc.ColumnName)
                                    End If
                                Next
                                writeTable.Rows.Add(dr)
                            Next

                            writeTable.AcceptChanges()

                            ' For example, rows (Red, Shoes), (Red, Bags), (Blue, Shoes) give the
                            ' Red filter the categories Shoes and Bags, and the Blue filter only
                            ' Shoes.
                            Dim uniqueFilters2 As DataTable = writeTable.DefaultView.ToTable(True, sCatName)

                            Array.Resize(objCreateSingleFilter.FilterMainCategoryIds, uniqueFilters2.Rows.Count)

                            Dim iCatCount As Integer = 0
                            For Each drU2 As DataRow In uniqueFilters2.Rows
                                objCreateSingleFilter.FilterMainCategoryIds(iCatCount) = drU2(sCatName).ToString
                                iCatCount += 1
                                WriteInfoLog("attach filter to category: " + drU2(sCatName).ToString)
                            Next

                            objCreateFilter.filters(0) = objCreateSingleFilter
                            FilterCol.Add(objCreateFilter)

                            ' When this is "1", the filter is posted now and also kept in
                            ' FilterCol for RunSavedFilters. An error code from the API throws
                            ' into the per-value catch, so it is only logged.
                            If GetSettings("create_filters", "") = "1" Then
                                WriteInfoLog("creating filter: " & objCreateFilter.filters(0).FilterName & ".....")

                                Dim objCatFilterJson As String = JsonConvert.SerializeObject(objCreateFilter, Formatting.Indented)
                                Dim jsonCatFilterAnswer As String = SendJson(GetSettings("filtersurl", ""), objCatFilterJson, "POST")

                                Dim objCatFilterAnswer As APIResponseStatus = JsonConvert.DeserializeObject(jsonCatFilterAnswer, GetType(APIResponseStatus))
                                Select Case objCatFilterAnswer.ResponseStatus.Code
                                    Case APICodes.Success
                                        WriteInfoLog("Finished creating filter successfully.")
                                    Case Else
                                        WriteInfoLog("Error while creating filter: " & objCatFilterAnswer.ResponseStatus.Message)
                                        Throw New Exception("Got an error from web API. Error Code: " & objCatFilterAnswer.ResponseStatus.Code & " Error Message: " & objCatFilterAnswer.ResponseStatus.Message)
                                End Select
                            End If
                        End If
                    Catch ex As Exception
                        WriteErrorLog(ex.ToString)
                    End Try
                Next
            Next
        Else
            'if there is no main category, creating a general filter with all the items 
            Dim bIsMapingToInStockExists As Boolean
            Dim bIsMapingToPriceExists As Boolean
            Dim sIsMappedCol As String

            ' This flag is set by CreateMainCategories when it fell back to the General category.
            If IfToAddGeneralCategory Then

                WriteInfoLog("No mapping was found to Main Category for filters. Creating Filter for Main Category")
                Dim objCreateFilter As New APICreateFilters
                ' IS_ALL is the constant '1' on every row, so the SHOW ALL filter below matches
                ' the whole table.
                AddOneExpression(curTable, "IS_ALL", "'1'", GetType(System.String).ToString)
                Dim iFilterCount As Integer = 0
                ' CreateSingleFilter writes into slot iFilterCount. The counter must advance by
                ' one after each call so the slots stay consecutive from 0. With both stock and
                ' price mapped, the result is five filters in one object.
                CreateSingleFilter(objCreateFilter, "IS_ALL", "SHOW ALL", "1", "General", iFilterCount)
                iFilterCount = iFilterCount + 1


                ' An empty result means InStockQuantity is not mapped, and the stock filters are
                ' skipped. They are also skipped if the mapped column is absent from curTable.
                sIsMappedCol = Main.GetMappedSourceByTarget("InStockQuantity", dtMapping, "")
                If sIsMappedCol <> "" Then
                    bIsMapingToInStockExists = curTable.Columns.Contains(sIsMappedCol)
                    If bIsMapingToInStockExists = True Then
                        ' An empty value or any value up to 10 gives the label Less than 10 in
                        ' Stock. For example, 10 gives that label, while 11 gives Over 10 in
                        ' Stock.
                        AddOneExpression(curTable, "InStockFilter", "IIF(CONVERT(" + sIsMappedCol + ",System.String) = '' OR CONVERT(" + sIsMappedCol + ",System.Decimal) <= 10 , 'Less than 10 in Stock' ,'Over 10 in Stock')", GetType(System.String).ToString)
                        CreateSingleFilter(objCreateFilter, "InStockFilter", "Less than 10 in Stock", "Less than 10 in Stock", "General", iFilterCount)
                        iFilterCount = iFilterCount + 1
                        CreateSingleFilter(objCreateFilter, "InStockFilter", "Over 10 in Stock", "Over 10 in Stock", "General", iFilterCount)
                        iFilterCount = iFilterCount + 1
                    End If
                End If

                sIsMappedCol = Main.GetMappedSourceByTarget("Price", dtMapping, "")
                If sIsMappedCol <> "" Then
                    bIsMapingToPriceExists = curTable.Columns.Contains(sIsMappedCol)
                    If bIsMapingToPriceExists = True Then
                        ' An empty price counts as low. For example, 19.99 gives Low Price
                        ' Items(<20) and 20 gives Higher Price Items(>=20).
                        AddOneExpression(curTable, "PriceFilter", "IIF(" & sIsMappedCol & " = '' , 'Low Price Items(<20)' , IIF(CONVERT(" & sIsMappedCol & " ,System.Decimal) >= 20,'Higher Price Items(>=20)','Low Price Items(<20)'))", GetType(System.String).ToString)
                        CreateSingleFilter(objCreateFilter, "PriceFilter", "Low Price Items(<20)", "Low Price Items(<20)", "General", iFilterCount)
                        iFilterCount = iFilterCount + 1
                        CreateSingleFilter(objCreateFilter, "PriceFilter", "Higher Price Items(>=20)", "Higher Price Items(>=20)", "General", iFilterCount)
                        iFilterCount = iFilterCount + 1
                    End If
                End If

                ' A new FilterCol, as in the branch above, so that an earlier run's filters are not
                ' posted again.
                FilterCol = New Collection

                FilterCol.Add(objCreateFilter)

            Else
                ' Neither a MainCategory mapping nor a General fallback exists, so no filter can
                ' be tied to a category.
                Throw New Exception("No mapping was found to Main Category or Filter")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Resizes the filters array to FilterNum + 1 and puts a one-value, one-category filter at
    ''' index FilterNum. Callers must pass indices 0, 1, 2 and so on in order. Array.Resize keeps
    ''' the earlier slots and creates the array when it is still Nothing.
    ''' </summary>
    Public Sub CreateSingleFilter(ByVal objCreateFilter As APICreateFilters, ByVal FilterFieldName As String, ByVal FilterName As String, ByVal FilterValue As String, ByVal FilterMainCategoryId As String, ByVal FilterNum As Integer)
        Array.Resize(objCreateFilter.filters, FilterNum + 1)
        Dim objCreateSingleFilter As New APICreateFilters.APISingleFilter()
        objCreateSingleFilter.FilterFieldName = FilterFieldName
        objCreateSingleFilter.FilterName = FilterName
        Array.Resize(objCreateSingleFilter.FilterValues, 1)
        objCreateSingleFilter.FilterValues(0) = FilterValue

        Array.Resize(objCreateSingleFilter.FilterMainCategoryIds, 1)
        objCreateSingleFilter.FilterMainCategoryIds(0) = FilterMainCategoryId

        objCreateFilter.filters(FilterNum) = objCreateSingleFilter

    End Sub

    ''' <summary>
    ''' Posts each APICreateFilters in FilterCol to the filters URL. An error code is logged without
    ''' throwing, so the remaining filters are still sent. The log names only each object's first
    ''' filter. When FilterCol is Nothing, it does nothing.
    ''' </summary>
    Public Sub RunSavedFilters()
        If FilterCol IsNot Nothing Then
            For Each objCreateFilter As APICreateFilters In FilterCol

                WriteInfoLog("Creating filter: " & objCreateFilter.filters(0).FilterName)
                Dim objCatFilterJson As String = JsonConvert.SerializeObject(objCreateFilter, Formatting.Indented)
                Dim jsonCatFilterAnswer As String = SendJson(GetSettings("filtersurl", ""), objCatFilterJson, "POST")

                Dim objCatFilterAnswer As APIResponseStatus = JsonConvert.DeserializeObject(jsonCatFilterAnswer, GetType(APIResponseStatus))
                Select Case objCatFilterAnswer.ResponseStatus.Code
                    Case APICodes.Success
                        WriteInfoLog("Finished creating filter successfully.")
                    Case Else
                        WriteInfoLog("Error while creating filter: " & objCatFilterAnswer.ResponseStatus.Message)
                End Select
            Next
        End If
    End Sub
#End Region

#Region "Settings"
    ''' <summary>
    ''' Sends account settings to the setting URL. The first three keys are always sent. Each
    ''' optional key has a fixed slot, 3, 4 or 5, and is added only when its setting is not empty. A
    ''' non-success code throws to the caller.
    ''' </summary>
    Public Sub SetSettings()
        processStatus = statusCodes.ApplySettings
        Dim objSetting As New JsonSettings()
        Dim objKeySettings As JsonSettings.KeyValObject
        ' Resizing to 3 creates slots 0 to 2. Each optional block below resizes to its own slot
        ' plus one.
        Array.Resize(objSetting.settings, 3)

        objKeySettings = New JsonSettings.KeyValObject
        objKeySettings.Key = "CSVDelimiter"
        ' An empty api_delimiter sends a comma. Otherwise the value is passed through
        ' GetDelimeter. IIf evaluates both branches, so GetDelimeter is called in either case.
        objKeySettings.Value = CStr(IIf(GetSettings("api_delimiter", "") = "", ",", GetDelimeter(GetSettings("api_delimiter", ""))))
        objSetting.settings(0) = objKeySettings

        objKeySettings = New JsonSettings.KeyValObject
        objKeySettings.Key = "CultureName"
        objKeySettings.Value = GetSettings("api_culture", "")
        objSetting.settings(1) = objKeySettings

        objKeySettings = New JsonSettings.KeyValObject
        objKeySettings.Key = "DateTimeFormat"
        objKeySettings.Value = GetSettings("api_dateformat", "")
        objSetting.settings(2) = objKeySettings

        If GetSettings("api_pricing_edit", "") <> "" Then
            Array.Resize(objSetting.settings, 4)

            objKeySettings = New JsonSettings.KeyValObject
            objKeySettings.Key = "PricingPolicyEnableEditingOrderPrice"
            objKeySettings.Value = GetSettings("api_pricing_edit", "")
            objSetting.settings(3) = objKeySettings
        End If

        If GetSettings("api_pricing_type", "") <> "" Then
            Array.Resize(objSetting.settings, 5)

            objKeySettings = New JsonSettings.KeyValObject
            objKeySettings.Key = "PricingPolicyPriceSelection"
            objKeySettings.Value = GetSettings("api_pricing_type", "")
            objSetting.settings(4) = objKeySettings
        End If

        If GetSettings("api_missingitems_mode", "") <> "" Then
            Array.Resize(objSetting.settings, 6)

            objKeySettings = New JsonSettings.KeyValObject
            objKeySettings.Key = "ERPMissingItemMode"
            objKeySettings.Value = GetSettings("api_missingitems_mode", "")
            objSetting.settings(5) = objKeySettings
        End If

        Dim objSettingJson As String = JsonConvert.SerializeObject(objSetting, Formatting.Indented)
        Dim jsonAnswer As String = SendJson(GetSettings("settingurl", ""), objSettingJson, "POST")

        Dim objUploadJob As APIUploadJobResponse = JsonConvert.DeserializeObject(jsonAnswer, GetType(APIUploadJobResponse))
        Select Case objUploadJob.ResponseStatus.Code
            Case APICodes.Success
            Case Else
                Throw New Exception("Got an error from web API. Error Code: " & objUploadJob.ResponseStatus.Code & " Error Message: " & objUploadJob.ResponseStatus.Message)
        End Select

    End Sub

#End Region
#Region "Mapping"
    ''' <summary>
    ''' Appends a key and value to innerArray, which always keeps one empty slot at its end. The new
    ''' pair fills that slot, and the array then grows by one. Key names already present are refused
    ''' with a warning, except PriceLevel, Property, Attribute, Boolean and SalesRepCode, which may
    ''' repeat. The array needs at least one slot beforehand, or the index innerArray.Length - 1 is
    ''' out of range.
    ''' </summary>
    Public Sub AddInnerKeyVal(ByRef innerArray() As JsonSetMaping.KeyValInnerArray, ByVal sKey As String, ByVal sValue As String)
        Dim collKeys As New Collection
        For Each objAdded As JsonSetMaping.KeyValInnerArray In innerArray
            ' Keys in a VB Collection are compared without regard to case, so "price" and "Price"
            ' count as the same key.
            If objAdded IsNot Nothing AndAlso Not collKeys.Contains(objAdded.Key) Then collKeys.Add(objAdded.Key, objAdded.Key)
        Next
        Dim bIsUniqueKey As Boolean = False
        If collKeys.Contains(sKey) = False Or sKey = "PriceLevel" Or sKey = "Property" Or sKey = "Attribute" Or sKey = "Boolean" Or sKey = "SalesRepCode" Then
            bIsUniqueKey = True
        Else
            bIsUniqueKey = False
            WriteWarnLog("this mapping key already exists: " + sKey)
        End If
        If bIsUniqueKey = True Then
            Dim ObjInnerKeyVal As New JsonSetMaping.KeyValInnerArray
            ObjInnerKeyVal.Key = sKey
            ObjInnerKeyVal.Value = sValue
            ' For example, [A, Nothing] with key B becomes [A, B, Nothing].
            innerArray(innerArray.Length - 1) = ObjInnerKeyVal
            Array.Resize(innerArray, innerArray.Length + 1)
        End If
    End Sub

#End Region

#Region "tray"
    ''' <summary>
    ''' A click on the tray icon brings the hidden form back in its normal window state.
    ''' </summary>
    Private Sub NotifyIcon1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        Visible = True
        Me.WindowState = FormWindowState.Normal
    End Sub
    ''' <summary>
    ''' Because the close is cancelled, the window's close button only hides the form and never ends
    ''' the application.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Keep the form running, hide it from the screen.
        e.Cancel = True
        Visible = False
    End Sub
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        backProcess = New BackgroundWorker
        backLoginProcess = New BackgroundWorker
        ' The form starts hidden and is reached through the tray icon.
        Visible = False ' Comment out during debug
        Me.Text = Me.Text & "   Version: " & My.Application.Info.Version.ToString
        Try
            ' This callback is process-wide, so it applies to every HTTPS request made through the
            ' ServicePointManager.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf AcceptAllCertifications)
            icoTray = Icon
        Catch ex As Exception
        End Try
        ' If reading Icon threw above, icoTray is still Nothing here, and the form and tray icon
        ' are assigned Nothing.
        Icon = icoTray
        NotifyIcon1.Icon = icoTray

        ' General parameters must be loaded before the login worker starts.
        InitGeneralParams()
        WriteInfoLog("connectiong to cloud to get client's settings...")
        backLoginProcess.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Accepts a server certificate only when SslPolicyErrors is None, which is the same outcome as
    ''' the default check.
    ''' </summary>
    Function AcceptAllCertifications(ByVal sender As Object, ByVal certification As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
#End Region
#Region "News code"
    Private Sub AddFormatFromFieldTypes(ByVal dtNewMapping As DataTable)
        For Each row As DataRow In dtNewMapping.Rows
            If row.Table.Columns.Contains("SourceCustomDataTypeId") = True Then

            End If
        Next
    End Sub

#End Region

#Region "Load settings and config"
    ''' <summary>
    ''' Runs one export. It stores the given tables and token, prepares the mapping for target-name
    ''' lookups, and picks the data type from TargetObjectId or the datatype setting. It then
    ''' processes curTable and, for items, posts the saved filters. A remote desktop run also saves
    ''' curTable as CSV and reports the result to the server. It returns pWebServiceFileName. When
    ''' an exception is caught, it returns Nothing, the default for a String function.
    ''' </summary>
    Public Function ExportData(SettingTable As DataTable, SQLTable As DataTable, ChangerTable As DataTable, FormatTable As DataTable, SplitTable As DataTable, ReplaceTable As DataTable, JoinTable As DataTable, PivotTable As DataTable, UnionTable As DataTable, MappingTable As DataTable, ExportedDataTable As DataTable, ApiToken As String, Optional IsInitialSetUp As Boolean = False, Optional TargetObjectId As Int32 = 0, Optional TaskName As String = "") As String
        Try
            _ApiToken = ApiToken
            RunFromWebService = True
            ' Without a table, the data is loaded later and formatted only before it is saved.
            If ExportedDataTable Is Nothing Then
                SourceOfDataAlreadyPopulated = False
            Else
                SourceOfDataAlreadyPopulated = True
            End If
            InvokeProcessStatus(statusCodes.Begin, "")
            WriteDebugLog("getting old style mapping table")

            ' The mapping is turned into the old source and target shape that the code above
            ' reads. Every later step uses this converted table, not MappingTable.
            pExportObjecMapping = GPCommon.Main.GetOldSourceValueTable(MappingTable)

            WriteDebugLog("done. rows number: " + pExportObjecMapping.Rows.Count.ToString)
            pMainSettingsTable = SettingTable
            pSplitTable = SplitTable
            pFormatTable = FormatTable
            pReplaceTable = ReplaceTable
            pJoinTable = JoinTable
            pPivotTable = PivotTable
            pUnionTable = UnionTable
            pSQLTable = SQLTable

            pChangerTable = ChangerTable
            WriteDebugLog("before expressions...")

            ' The bellatro column mirrors target so that views sorted on bellatro can look up
            ' mapping rows by target name. It is added only when mapping rows exist.
            If pExportObjecMapping.Rows.Count > 0 Then
                InvokeProcessStatus(statusCodes.Begin, "adding expressions...")
                WriteDebugLog("adding expressions...")
                AddSourceExpresssionColumns(pExportObjecMapping, ExportedDataTable)
                ' Expression columns are added to the data before the changer table is filled from
                ' the mapping.
                InitChangerTableFromMapping(pChangerTable, pExportObjecMapping)

                Dim column As New System.Data.DataColumn()

                With column
                    .DataType = GetType(System.String)
                    .ColumnName = "bellatro"
                    .Expression = "target"
                End With

                pExportObjecMapping.Columns.Add(column)
                ' SetMappings reads the target as changer.xml names it, wrnty.
                pExportObjecMapping.Columns.Add("wrnty", GetType(String), "ISNULL(target, '')")
                ' Accepting changes commits the new columns and rows as current, so the
                ' DataViewRowState.CurrentRows views see them.
                pExportObjecMapping.AcceptChanges()
            End If
            WriteDebugLog("after expressions...")
            ' A remote run has no table yet: its data is formatted once loaded, before it is saved.
            If SourceOfDataAlreadyPopulated Then ChangeFormatOfAllColumns(ExportedDataTable)
            WriteDebugLog("after format all columns...")
            InitGeneralParams()
            WriteDebugLog("after init general parameters...")

            ' Without a supplied table, curTable is left as it was.
            If SourceOfDataAlreadyPopulated Then
                curTable = ExportedDataTable
            End If

            ' TargetObjectId picks the data type name. NoMap sets IsDoNotSend instead, and values
            ' with no matching case leave DataTypeAsString unchanged.
            Select Case TargetObjectId
                Case Exporter.TargetObjectsEnum.Items
                    DataTypeAsString = "Items"
                Case Exporter.TargetObjectsEnum.Accounts
                    DataTypeAsString = "Accounts"
                Case Exporter.TargetObjectsEnum.Activities
                    DataTypeAsString = "activities"
                Case Exporter.TargetObjectsEnum.Contacts
                    DataTypeAsString = "contacts"
                Case Exporter.TargetObjectsEnum.User_Defined_Tables
                    DataTypeAsString = "user_defined_tables"
                Case Exporter.TargetObjectsEnum.Transactions
                    DataTypeAsString = "transactions"
                Case Exporter.TargetObjectsEnum.Transaction_lines
                    DataTypeAsString = "transaction_lines"
                Case Exporter.TargetObjectsEnum.Price_lists
                    DataTypeAsString = "price_lists"
                Case Exporter.TargetObjectsEnum.Special_price_lists
                    DataTypeAsString = "special_price_lists"
                Case Exporter.TargetObjectsEnum.Account_catalogs
                    DataTypeAsString = "account_catalogs"
                Case Exporter.TargetObjectsEnum.Account_users
                    DataTypeAsString = "account_users"
                Case Exporter.TargetObjectsEnum.Account_inventory
                    DataTypeAsString = "account_inventory"
                Case Exporter.TargetObjectsEnum.Inventory
                    DataTypeAsString = "inventory"
                Case Exporter.TargetObjectsEnum.Item_prices
                    DataTypeAsString = "item_prices"
                Case Exporter.TargetObjectsEnum.NoMap
                    IsDoNotSend = True
            End Select

            ' If the name is still empty, the datatype setting is used.
            If DataTypeAsString = "" Then
                DataTypeAsString = GetSettings("datatype", "")
            End If

            selectedEncoding = Encoding.UTF8

            ' Spaces are removed from the task name before it is used in file names. The _final
            ' name and the static name differ only in the suffix and the third argument.
            Dim newTaskName As String = TaskName.Replace(" ", "")
            WriteDebugLog("before GetExportFileName...")
            If IsRunOnDesktopRemotely = False Then
                pWebServiceFileName = objMain.GetExportFileName(newTaskName & "_final", SettingTable, False, True, True)
                pWebServiceFileStaticName = objMain.GetExportFileName(newTaskName, SettingTable, True, True, True)
            End If
            WriteDebugLog("after GetExportFileName...")
            ' IsFirstSetup is read when deciding below whether the saved filters are posted.
            IsFirstSetup = IsInitialSetUp
            WriteDebugLog("process current file")
            Dim success As Boolean = ProcessCurrentFile() 'curTable - main table
            ' create filters only for items
            If success And DataTypeAsString.ToLower = "items" And (GetSettings("create_filters", "") = "1" Or IsFirstSetup = True) Then
                RunSavedFilters()
            End If

            If GetSettings("keepsource", "") <> "1" And isGetFromFtp = True Then
                WriteInfoLog("deleting file from FTP .... file name: " & GetSettings("ftp_source_file_name", ""))
                DeleteFromFtp()
            End If

            Dim filename As String = ""

            ' A remote run sends its outcome back to the server. A success sends the saved CSV,
            ' and a failure sends an empty file name.
            If IsRunOnDesktopRemotely Then
                If success Then ' get the export file and send the file to Server

                    ' The data is formatted here because a table that was not supplied up front
                    ' was not formatted at the start.
                    ChangeFormatOfAllColumns(curTable)
                    filename = GPCommon.Main.SaveDataTableToCSV(curTable, TaskName, SettingTable)
                    WriteInfoLog("success - sending back file: " & filename)
                    ' If a static file path is set, the CSV is also copied there, overwriting any
                    ' file already present.
                    If staticfile <> "" Then
                        staticfile = GetFilePath(staticfile)
                        IO.File.Copy(filename, staticfile, True)
                        WriteInfoLog("saved static file name. path: " & staticfile)
                    End If
                    GPCommon.Main.SendResponseToServer(filename, True, SettingTable, logText)
                    ' The local CSV is removed once the server has been sent the response.
                    IO.File.Delete(filename) 'delete the export file from the exporter file system
                Else

                    WriteInfoLog("failed - sending back file: " & filename)
                    GPCommon.Main.SendResponseToServer(filename, False, SettingTable, logText)
                End If
            End If
            Return pWebServiceFileName
        Catch ex As Exception
            Try
                WriteErrorLog(ex.ToString)
                WriteDebugLog(logText)
                ' In a remote run, the failure is reported to the server and Timer1 is enabled. If
                ' reporting itself throws, that error is logged and Timer1 is still enabled.
                If IsRunOnDesktopRemotely Then
                    GPCommon.Main.SendResponseToServer("", False, SettingTable, logText)
                    Timer1.Enabled = True
                End If
            Catch ex1 As Exception
                WriteErrorLog(ex1.ToString)
                Timer1.Enabled = True
            End Try
        End Try
    End Function

#End Region
End Class
