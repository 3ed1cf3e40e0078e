' Edits the importer's XML mapping and settings files through a tabbed form, and tests a QBFC
' connection using those settings. Each tab pairs a DataSet with an XML file in the application
' base directory. LoadFile fills the set from that file, or from a template on first use. The grid
' binds to the set's table, and the tab's Save button writes it back with its schema. The Load
' buttons replace the bound text columns with combo columns whose choices come from sample XML
' files and fixed field lists. The connection test runs Connect, one host query, then
' EndSessionCloseConnection, and GetSettings supplies the app name, company file and version from
' MainSettings.xml.
Imports QBFC12Lib
Imports System.IO
Imports System.Xml


Public Class QBEditor
    ''' <summary>
    ''' True only while a session begun by Connect is still open. EndSessionCloseConnection reads it
    ''' to decide whether EndSession is needed.
    ''' </summary>
    Dim booConnected As Boolean
    ''' <summary>
    ''' True only while OpenConnection2 has succeeded and CloseConnection has not yet run. It is
    ''' kept apart from booConnected so that a connection whose session failed to begin still gets
    ''' closed.
    ''' </summary>
    Dim booConnectionOpen As Boolean
    Private qbSessionManager As QBSessionManager
    Private msgSetRequest As IMsgSetRequest
    Private msgSetResponse As IMsgSetResponse
    ''' <summary>
    ''' Passed unchanged as the application ID to OpenConnection2. Connect overwrites cAppName
    ''' before each connection.
    ''' </summary>
    Dim cAppID As Object = ""
    Dim cAppName As Object = ""
    ''' <summary>
    ''' One DataSet per tab. Once the first table of a set has rows, LoadFile leaves it alone, so
    ''' edits survive switching between tabs until they are saved.
    ''' </summary>
    Private dsMain As New DataSet
    Private dsHeaders As New DataSet
    Private dsItems As New DataSet
    Private dsAccounts As New DataSet
    Private sFile As String
    ''' <summary>
    ''' Save targets for each tab. They start as Nothing, and VB's = treats Nothing as equal to "",
    ''' so the checks in tabPager_Selected fill them in the first time a tab is shown.
    ''' </summary>
    Private sXMLMain As String
    Private sXMLHeaders As String
    Private sXMLItems As String
    Private sXMLAccounts As String
    ''' <summary>
    ''' Combo columns created on first use and reused afterwards, so each grid's bound text column
    ''' is removed only once.
    ''' </summary>
    Private cmbSourceHeader As DataGridViewComboBoxColumn
    Private cmbSourceItems As DataGridViewComboBoxColumn
    Private cmbSourceAccounts As DataGridViewComboBoxColumn
    Private cmbTarget As DataGridViewComboBoxColumn
    Private cmbTargerAccounts As DataGridViewComboBoxColumn
    Private cmbSourceLines As DataGridViewComboBoxColumn
    Private cmbTargetLines As DataGridViewComboBoxColumn

    ''' <summary>
    ''' Cache for GetSettings, filled on the first call that finds MainSettings.xml. Later calls
    ''' reuse the cached view, so edits saved from the Main tab are not seen by GetSettings on this
    ''' form instance.
    ''' </summary>
    Private dsSettings As DataSet
    Private dtSettings As DataTable
    Private dvSettings As DataView

    ''' <summary>
    ''' A path that starts with a backslash is treated as relative to the application base
    ''' directory; any other path is returned unchanged. An empty string makes Substring throw.
    ''' </summary>
    Private Function GetFilePath(ByVal strPath As String) As String

        If strPath.Substring(0, 1) = "\" Then
            GetFilePath = AppDomain.CurrentDomain.BaseDirectory & strPath
        Else
            GetFilePath = strPath
        End If

    End Function

    Private Sub QBEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Clearing the data source first makes the grid rebuild its columns from the table bound
        ' below.
        Me.dgMain.DataSource = Nothing
        LoadFile("MainSettings", dsMain, "<?xml version='1.0' encoding='utf-8' ?><MainSettings><row><key></key><value></value></row></MainSettings>")
        sXMLMain = AppDomain.CurrentDomain.BaseDirectory & "\MainSettings.xml"
        Me.dgMain.DataSource = dsMain.Tables(0)

    End Sub
    ''' <summary>
    ''' Files are named stype plus ".xml" in the base directory. If the set's first table already
    ''' has rows, the method returns at once, so data in memory is never reloaded over. An existing
    ''' file replaces the table contents. With no file and no tables yet, the template is parsed,
    ''' giving one row with empty fields, and that is written out with schema so the next load finds
    ''' a file. With no file but an existing empty table, nothing happens.
    ''' </summary>
    Public Sub LoadFile(ByVal stype As String, ByVal tempds As DataSet, ByVal xmlTemplate As String)

        If tempds.Tables.Count > 0 Then
            If tempds.Tables(0).Rows.Count > 0 Then
                Exit Sub
            End If
        End If

        If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\" & stype & ".xml") Then
            If tempds.Tables.Count > 0 Then
                tempds.Tables(0).Clear()
            End If
            tempds.ReadXml(AppDomain.CurrentDomain.BaseDirectory & "\" & stype & ".xml")
        Else
            If tempds.Tables.Count = 0 Then
                Dim streadersrc As New StringReader(xmlTemplate)
                tempds.ReadXml(streadersrc)
                tempds.WriteXml(AppDomain.CurrentDomain.BaseDirectory & "\" & stype & ".xml", XmlWriteMode.WriteSchema)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Each tab fills and binds its own set only when it is first selected. The Main tab is also
    ''' filled in QBEditor_Load, because the first tab is shown without a Selected event.
    ''' </summary>
    Private Sub tabPager_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabPager.Selected

        Select Case e.TabPage.Name
            Case "tabMain"
                LoadFile("MainSettings", dsMain, "<?xml version='1.0' encoding='utf-8' ?><MainSettings><row><key></key><value></value></row></MainSettings>")
                sXMLMain = AppDomain.CurrentDomain.BaseDirectory & "\MainSettings.xml"
                Me.dgMain.DataSource = dsMain.Tables(0)
            Case "tabHeaders"
                If sXMLHeaders = "" Then
                    sXMLHeaders = AppDomain.CurrentDomain.BaseDirectory & "\headers.xml"
                End If
                ' The headers template holds two element groups, doctype and the inner headers.
                ' The grid binds to the second table, the source and target mapping rows, while
                ' the doctype table holds the chosen document type.
                LoadFile("headers", dsHeaders, "<?xml version='1.0' encoding='utf-8' ?><headers><doctype><typename></typename></doctype><headers><source></source><target></target></headers></headers>")
                Me.dgHeaders.DataSource = dsHeaders.Tables(1)
                ' Selects the first document type by default, then replaces it with the stored
                ' typename when that cell holds a value. This is the value btnSaveHeaders_Click
                ' writes to row 0.
                cmboDocType.SelectedIndex = 0
                If Not IsDBNull(dsHeaders.Tables("doctype").Rows(0).Item("typename")) Then
                    cmboDocType.SelectedItem = dsHeaders.Tables("doctype").Rows(0).Item("typename")

                End If

            Case "tabItems"

                If sXMLItems = "" Then
                    sXMLItems = AppDomain.CurrentDomain.BaseDirectory & "\items.xml"
                End If
                LoadFile("items", dsItems, "<?xml version='1.0' encoding='utf-8' ?><items><row><source></source><target></target></row></items>")

                Me.dgItems.DataSource = dsItems.Tables(0)
            Case "tabAccounts"
                If sXMLAccounts = "" Then
                    sXMLAccounts = AppDomain.CurrentDomain.BaseDirectory & "\accounts.xml"
                End If
                LoadFile("accounts", dsAccounts, "<?xml version='1.0' encoding='utf-8' ?><accounts><row><source></source><target></target></row></accounts>")
                Me.dgAccounts.DataSource = dsAccounts.Tables(0)

        End Select
    End Sub

    Private Sub btnSaveMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveMain.Click

        ' AcceptChanges clears row states before writing. Writing with the schema lets the next
        ' ReadXml rebuild the same columns even when every value is empty.
        dsMain.AcceptChanges()
        dsMain.WriteXml(sXMLMain, XmlWriteMode.WriteSchema)
        MsgBox("Saved successfully To : " & sXMLMain)
    End Sub

    ''' <summary>
    ''' Needs the Items tab to have been shown first, so that dgItems is bound and has the "source"
    ''' and "target" columns that are removed on the first click.
    ''' </summary>
    Private Sub btnLoadItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadItems.Click

        GetSourceColsItems(dgItems)

        ' The bound text column is swapped for a combo column at index 1. DataPropertyName keeps
        ' the combo column bound to the "target" field. On later clicks only the choice list is
        ' rebuilt.
        If cmbTargetLines Is Nothing Then
            cmbTargetLines = New DataGridViewComboBoxColumn
            cmbTargetLines.HeaderText = "target"
            cmbTargetLines.DataPropertyName = "target"
            dgItems.Columns.Remove("target")
            cmbTargetLines.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            'things to take note here
            cmbTargetLines.ValueMember = "target"  'my column name 'even if this is not important but it should at least be set the same
            dgItems.Columns.Insert(1, cmbTargetLines)
        Else
            cmbTargetLines.Items.Clear()
        End If

        cmbTargetLines.Items.Add("ItemListID")
        cmbTargetLines.Items.Add("ItemName")
        cmbTargetLines.Items.Add("Quantity")
        cmbTargetLines.Items.Add("Price")
        cmbTargetLines.Items.Add("Description")
        cmbTargetLines.Items.Add("Amount")
        cmbTargetLines.Items.Add("UnitOfMeasure")
        cmbTargetLines.Items.Add("ItemListID")
        cmbTargetLines.Items.Add("Quantity")
        cmbTargetLines.Items.Add("Other1")
        cmbTargetLines.Items.Add("Other2")
        cmbTargetLines.Items.Add("WareHouseListID")
        cmbTargetLines.Items.Add("WareHouseName")

    End Sub

    ''' <summary>
    ''' Reads sample data from order.xml through a relative path, so the file is looked up in the
    ''' current working directory, not the base directory used for the settings files. The column
    ''' names of the sample's first table become the source choices. On later calls the list is
    ''' refilled, and the column is inserted again only if it is no longer attached to a grid.
    ''' </summary>
    Private Sub GetSourceColsHeader(ByVal dgSource As DataGridView)

        Dim dsSample As DataSet = New DataSet()
        dsSample.ReadXml("order.xml")
        If cmbSourceHeader Is Nothing Then
            cmbSourceHeader = New DataGridViewComboBoxColumn
            cmbSourceHeader.HeaderText = "source"
            cmbSourceHeader.DataPropertyName = "source"
            For Each column As System.Data.DataColumn In dsSample.Tables(0).Columns
                cmbSourceHeader.Items.Add(column.ColumnName)
            Next
            dgSource.Columns.Remove("source")
            cmbSourceHeader.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            'things to take note here
            cmbSourceHeader.ValueMember = "source"
            dgSource.Columns.Insert(0, cmbSourceHeader)
        Else
            cmbSourceHeader.Items.Clear()
            For Each column As System.Data.DataColumn In dsSample.Tables(0).Columns
                cmbSourceHeader.Items.Add(column.ColumnName)
            Next
            If cmbSourceHeader.DataGridView Is Nothing Then
                dgSource.Columns.Insert(0, cmbSourceHeader)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same steps as GetSourceColsHeader, using its own combo column for the item grid. Source
    ''' choices come from the same order.xml sample.
    ''' </summary>
    Private Sub GetSourceColsItems(ByVal dgSource As DataGridView)

        Dim dsSample As DataSet = New DataSet()
        dsSample.ReadXml("order.xml")
        If cmbSourceItems Is Nothing Then
            cmbSourceItems = New DataGridViewComboBoxColumn
            cmbSourceItems.HeaderText = "source"
            cmbSourceItems.DataPropertyName = "source"
            For Each column As System.Data.DataColumn In dsSample.Tables(0).Columns
                cmbSourceItems.Items.Add(column.ColumnName)
            Next
            dgSource.Columns.Remove("source")
            cmbSourceItems.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            'things to take note here
            cmbSourceItems.ValueMember = "source"
            dgSource.Columns.Insert(0, cmbSourceItems)
        Else
            cmbSourceItems.Items.Clear()
            For Each column As System.Data.DataColumn In dsSample.Tables(0).Columns
                cmbSourceItems.Items.Add(column.ColumnName)
            Next
            If cmbSourceItems.DataGridView Is Nothing Then
                dgSource.Columns.Insert(0, cmbSourceItems)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same steps as GetSourceColsHeader, but the choices come from the columns of
    ''' accountfields.xml, again through a path relative to the working directory.
    ''' </summary>
    Private Sub GetSourceColsAccounts(ByVal dgSource As DataGridView)

        Dim dsSample As DataSet = New DataSet()
        dsSample.ReadXml("accountfields.xml")
        If cmbSourceAccounts Is Nothing Then
            cmbSourceAccounts = New DataGridViewComboBoxColumn
            cmbSourceAccounts.HeaderText = "source"
            cmbSourceAccounts.DataPropertyName = "source"
            For Each column As System.Data.DataColumn In dsSample.Tables(0).Columns
                cmbSourceAccounts.Items.Add(column.ColumnName)
            Next
            dgSource.Columns.Remove("source")
            cmbSourceAccounts.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            'things to take note here
            cmbSourceAccounts.ValueMember = "source"
            dgSource.Columns.Insert(0, cmbSourceAccounts)
        Else
            cmbSourceAccounts.Items.Clear()
            For Each column As System.Data.DataColumn In dsSample.Tables(0).Columns
                cmbSourceAccounts.Items.Add(column.ColumnName)
            Next
            If cmbSourceAccounts.DataGridView Is Nothing Then
                dgSource.Columns.Insert(0, cmbSourceAccounts)
            End If
        End If
    End Sub

    Private Sub btnSaveHeaders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveHeaders.Click
        ' The document type lives in the combo box rather than the grid, so it is copied into the
        ' single doctype row before the set is written.
        dsHeaders.Tables("doctype").Rows(0).Item("typename") = cmboDocType.SelectedItem
        dsHeaders.AcceptChanges()
        dsHeaders.WriteXml(sXMLHeaders, XmlWriteMode.WriteSchema)
        MsgBox("Saved successfully To : " & sXMLHeaders)
    End Sub

    Private Sub btnLoadSourceHeaders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadSourceHeaders.Click

        GetSourceColsHeader(dgHeaders)

        ' A DataGridViewComboBoxColumn raises DataError for a cell value that is not among its
        ' Items. These fixed target names therefore need to cover the values already saved in
        ' headers.xml.
        If cmbTarget Is Nothing Then
            cmbTarget = New DataGridViewComboBoxColumn
            cmbTarget.HeaderText = "target"
            cmbTarget.DataPropertyName = "target"
            dgHeaders.Columns.Remove("target")
            cmbTarget.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            'things to take note here
            cmbTarget.ValueMember = "target"  'my column name 'even if this is not important but it should at least be set the same
            dgHeaders.Columns.Insert(1, cmbTarget)
        Else
            cmbTarget.Items.Clear()
        End If

        cmbTarget.Items.Add("RefNumber")
        cmbTarget.Items.Add("CustomerListID")
        cmbTarget.Items.Add("CustomerFullName")
        cmbTarget.Items.Add("TxnDate")
        cmbTarget.Items.Add("DueDate")
        cmbTarget.Items.Add("DiscPercent")
        cmbTarget.Items.Add("SalesRep")
        cmbTarget.Items.Add("ShipDate")
        cmbTarget.Items.Add("Memo")

        cmbTarget.Items.Add("ShipAddress")
        cmbTarget.Items.Add("ShipAddress2")
        cmbTarget.Items.Add("ShipAddress3")
        cmbTarget.Items.Add("ShipAddress4")
        cmbTarget.Items.Add("ShipCity")
        cmbTarget.Items.Add("ShipCountry")
        cmbTarget.Items.Add("ShipState")

        cmbTarget.Items.Add("BillAddress")
        cmbTarget.Items.Add("BillAddress2")
        cmbTarget.Items.Add("BillAddress3")
        cmbTarget.Items.Add("BillAddress4")
        cmbTarget.Items.Add("BillCity")
        cmbTarget.Items.Add("BillCountry")
        cmbTarget.Items.Add("BillState")
        cmbTarget.Items.Add("PostalCodeBill")
        cmbTarget.Items.Add("PostalCodeShip")

        cmbTarget.Items.Add("PaymentTerms")

    End Sub

    Private Sub btnItmes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnItmes.Click

        dsItems.AcceptChanges()
        dsItems.WriteXml(sXMLItems, XmlWriteMode.WriteSchema)
        MsgBox("Saved successfully To : " & sXMLItems)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try

            ' Connect throws rather than returning False, so failures reach the Catch. Finally
            ' still runs, and it ends only a session that was begun and closes only a connection
            ' that was opened.
            If Connect() Then

                ' Clearing first keeps requests from earlier calls out of this batch. Rollback
                ' asks QBFC to undo the whole set if any request in it fails.
                msgSetRequest.ClearRequests()
                msgSetRequest.Attributes.OnError = ENRqOnError.roeRollback
                msgSetRequest.AppendHostQueryRq()
                msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)

                ' The check is a case-insensitive search for the text "status ok" in the response
                ' XML. Any other reply shows the raw XML for diagnosis.
                If msgSetResponse.ToXMLString.ToLower.IndexOf("status ok") > -1 Then
                    MsgBox("connection is ok!")
                Else
                    MsgBox("not good..")
                    MsgBox(msgSetResponse.ToXMLString)
                End If

            End If

        Catch ex As Exception

            MsgBox(ex.Message)
        Finally
            Me.EndSessionCloseConnection()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the whole sequence succeeds. On any error, including one thrown by
    ''' GetSettings, control jumps to ErrorHandler, which always throws, so callers never receive
    ''' False. Each call creates a new QBSessionManager and replaces the previous one.
    ''' </summary>
    Public Function Connect() As Boolean
        'Connects to QBFC and starts a session
        On Error GoTo ErrorHandler

        ' IIf evaluates both branches, so GetSettings("appname") runs twice. If that setting is
        ' empty, the fixed default name is used instead.
        cAppName = IIf(GetSettings("appname") = "", "JalnoNor QB Plugin", GetSettings("appname"))
        ' Create the session manager object
        qbSessionManager = New QBSessionManager

        Dim connectionType As ENConnectionType

        connectionType = ENConnectionType.ctLocalQBD

        qbSessionManager.OpenConnection2(cAppID, cAppName, connectionType)
        booConnectionOpen = True
        ' The company file path comes from the "companyfile" setting. omDontCare lets the session
        ' open the file in whichever mode it is already in.
        qbSessionManager.BeginSession(GetSettings("companyfile"), ENOpenMode.omDontCare)
        ' Set only after BeginSession succeeds, so EndSessionCloseConnection ends a session only
        ' when one was begun; an open connection is closed even when BeginSession failed.
        booConnected = True
        ' A non-empty "version" setting is converted with CInt and used as the major qbXML
        ' version, with minor version 0. A value that is not numeric raises an error, which
        ' reaches ErrorHandler. With no setting, the highest version supported by the session is
        ' chosen.
        If GetSettings("version") <> "" Then


            msgSetRequest = qbSessionManager.CreateMsgSetRequest("US", CInt(GetSettings("version")), 0)

        Else

            msgSetRequest = GetLatestMsgSetRequest(qbSessionManager)

        End If

        Return True

ErrorHandler:
        ' Two error numbers are mapped to the readable messages below. Every other error is
        ' reported with its decimal and hexadecimal number and description.
        If Err.Number = -2147220458 Then
            Throw New Exception("You must have QuickBooks running to run this program.")
        ElseIf Err.Number = -2147220446 Then
            Throw New Exception("The company file is open in single user mode and there is already another application accessing it.  You need to have the other application end its session with the company file before this program can be run successfully.")
        Else
            Throw New Exception("HRESULT = " & Err.Number & " (" & Hex(Err.Number) & ") " & vbCrLf & vbCrLf & Err.Description)
        End If

    End Function

    Public Sub EndSessionCloseConnection()
        On Error GoTo ErrorHandler

        ' The session is ended before the connection it belongs to is closed. Each flag is
        ' cleared, so a later test that fails early ends and closes nothing twice.
        If booConnected = True Then
            qbSessionManager.EndSession()
            booConnected = False
        End If
        If booConnectionOpen = True Then
            qbSessionManager.CloseConnection()
            booConnectionOpen = False
        End If

        Exit Sub

ErrorHandler:
        ' Any error here is rethrown. When this is called from Button1_Click's Finally block, the
        ' exception leaves the click handler, because that Catch has already been passed.
        Throw New Exception("HRESULT = " & Err.Number & " (" & Hex(Err.Number) & ") " & vbCrLf & vbCrLf & Err.Description)

    End Sub

    ''' <summary>
    ''' Takes the highest version string from QBFCLatestVersion, keeps its leading number through
    ''' Val, and compares that string with numbers, which VB does as a numeric conversion. It then
    ''' maps the result down to the highest major version this code knows. Example: "13.0" gives 13,
    ''' which takes the first branch and requests 12.0. "7.0" gives 7 and requests 6.0. "1.1"
    ''' requests 1.1, and anything below 1.1 falls back to 1.0.
    ''' </summary>
    Public Function GetLatestMsgSetRequest(ByVal SessionManager As QBFC12Lib.QBSessionManager) As IMsgSetRequest

        Dim strMsgSetStyle As String = CStr(Val(QBFCLatestVersion(SessionManager)))

        If strMsgSetStyle >= 12 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(12), CShort(0))
        ElseIf strMsgSetStyle >= 11 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(11), CShort(0))
        ElseIf strMsgSetStyle >= 6 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(6), CShort(0))
        ElseIf strMsgSetStyle >= 5 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(5), CShort(0))
        ElseIf strMsgSetStyle >= 4 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(4), CShort(0))
        ElseIf strMsgSetStyle >= 3 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(3), CShort(0))
        ElseIf strMsgSetStyle >= 2 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(2), CShort(0))
        ElseIf strMsgSetStyle = 1.1 Then
            Return SessionManager.CreateMsgSetRequest("US", CShort(1), CShort(1))
        Else
            Return SessionManager.CreateMsgSetRequest("US", CShort(1), CShort(0))
        End If

    End Function

    ''' <summary>
    ''' Scans every version string the session reports and keeps the one with the largest numeric
    ''' value. Because the test is strictly greater, the first of equal values wins. Example:
    ''' {"1.0", "13.0", "2.1"} returns "13.0". If no entry parses above 0, strCurrVersion is never
    ''' assigned.
    ''' </summary>
    Public Function QBFCLatestVersion(ByVal SessionManager As QBFC12Lib.QBSessionManager) As String

        Dim arrVersions() As String
        Dim strCurrVersion As String
        Dim dblCurrVal, dblMaxVer As Double
        arrVersions = SessionManager.QBXMLVersionsForSession

        dblMaxVer = 0

        For x As Long = LBound(arrVersions) To UBound(arrVersions)

            dblCurrVal = Val(arrVersions(x))

            If dblCurrVal > dblMaxVer Then
                dblMaxVer = dblCurrVal
                strCurrVersion = arrVersions(x)
            End If

        Next

        QBFCLatestVersion = strCurrVersion
        Exit Function

    End Function
    ''' <summary>
    ''' Looks up sKey in the "key" column of MainSettings.xml through a DataView sorted on that
    ''' column, and returns the "value" column with line breaks removed and trimmed. A missing file,
    ''' a missing key or a null value gives "". Any exception during loading or lookup is replaced
    ''' by one generic configuration error.
    ''' </summary>
    Private Function GetSettings(ByVal sKey As String) As String
        Dim i As Integer
        Dim sReturn As String = ""
        Try

            If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\MainSettings.xml") Then
                If dsSettings Is Nothing Then
                    dsSettings = New DataSet
                    dsSettings.ReadXml(AppDomain.CurrentDomain.BaseDirectory & "\MainSettings.xml")
                    dtSettings = dsSettings.Tables(0)
                    ' Find on a sorted view matches the whole key against the sort column, and
                    ' returns -1 when the key is absent.
                    dvSettings = New DataView(dtSettings, "", "key", DataViewRowState.CurrentRows)
                    i = dvSettings.Find(sKey)
                    If i > -1 Then
                        If Not IsDBNull(dvSettings.Item(i).Item("value")) Then
                            sReturn = dvSettings.Item(i).Item("value").Replace(vbCrLf, "").Trim
                        End If
                    End If

                Else
                    ' Later calls skip the file and search the view cached by the first call.
                    i = dvSettings.Find(sKey)

                    If i > -1 Then
                        If Not IsDBNull(dvSettings.Item(i).Item("value")) Then
                            sReturn = dvSettings.Item(i).Item("value").Replace(vbCrLf, "").Trim
                        Else
                            sReturn = ""
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("MISSING CONFIG OR MAINSETTINGS FILE OR IS DEFECTED!!")
        End Try
        Return sReturn
    End Function

    Private Sub btnSaveAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAccounts.Click

        ' Same save steps as the Main tab. sXMLAccounts is set only when the Accounts tab is first
        ' shown, so saving before that has no path to write to.
        dsAccounts.AcceptChanges()
        dsAccounts.WriteXml(sXMLAccounts, XmlWriteMode.WriteSchema)
        MsgBox("Saved successfully To : " & sXMLAccounts)

    End Sub

    Private Sub btnLoadAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadAccounts.Click

        GetSourceColsAccounts(dgAccounts)

        ' Same column swap as the headers grid. The target choices here are account field names,
        ' some written with a dot for address sub-fields, such as "BillAddress.City".
        If cmbTargerAccounts Is Nothing Then
            cmbTargerAccounts = New DataGridViewComboBoxColumn
            cmbTargerAccounts.HeaderText = "target"
            cmbTargerAccounts.DataPropertyName = "target"
            dgAccounts.Columns.Remove("target")
            cmbTargerAccounts.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            'things to take note here
            cmbTargerAccounts.ValueMember = "target"  'my column name 'even if this is not important but it should at least be set the same
            dgAccounts.Columns.Insert(1, cmbTargerAccounts)
        Else
            cmbTargerAccounts.Items.Clear()
        End If

        cmbTargerAccounts.Items.Add("Name")
        cmbTargerAccounts.Items.Add("FirstName")
        cmbTargerAccounts.Items.Add("MiddleName")
        cmbTargerAccounts.Items.Add("LastName")
        cmbTargerAccounts.Items.Add("CompanyName")
        cmbTargerAccounts.Items.Add("Salutation")
        cmbTargerAccounts.Items.Add("Suffix")
        cmbTargerAccounts.Items.Add("Contact")
        cmbTargerAccounts.Items.Add("AltContact")
        cmbTargerAccounts.Items.Add("Phone")
        cmbTargerAccounts.Items.Add("Fax")
        cmbTargerAccounts.Items.Add("AltPhone")
        cmbTargerAccounts.Items.Add("Pager")
        cmbTargerAccounts.Items.Add("Mobile")
        cmbTargerAccounts.Items.Add("Email")
        cmbTargerAccounts.Items.Add("ResaleNumber")
        cmbTargerAccounts.Items.Add("Notes")
        cmbTargerAccounts.Items.Add("BillAddress.Addr1")
        cmbTargerAccounts.Items.Add("BillAddress.Addr2")
        cmbTargerAccounts.Items.Add("BillAddress.Addr3")
        cmbTargerAccounts.Items.Add("BillAddress.Addr4")
        cmbTargerAccounts.Items.Add("BillAddress.Country")
        cmbTargerAccounts.Items.Add("BillAddress.State")
        cmbTargerAccounts.Items.Add("BillAddress.City")
        cmbTargerAccounts.Items.Add("BillAddress.Note")
        cmbTargerAccounts.Items.Add("ShipAddress.Addr1")
        cmbTargerAccounts.Items.Add("ShipAddress.Addr2")
        cmbTargerAccounts.Items.Add("ShipAddress.Addr3")
        cmbTargerAccounts.Items.Add("ShipAddress.Addr4")
        cmbTargerAccounts.Items.Add("ShipAddress.Addr4")
        cmbTargerAccounts.Items.Add("ShipAddress.Country")
        cmbTargerAccounts.Items.Add("ShipAddress.State")
        cmbTargerAccounts.Items.Add("ShipAddress.City")
        cmbTargerAccounts.Items.Add("ShipAddress.Note")
    End Sub
End Class
