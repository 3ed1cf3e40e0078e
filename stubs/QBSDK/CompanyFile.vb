' Stand-in for the accounting host's SDK (the host program is not here): the shared core, namespace
' QBSDK, under the thin namespaces QBXMLRP2Lib, QBFC12Lib and QBFC13Lib of this project.
'
' The company file (the file named in BeginSession) is an XML file a run or test writes; the root's
' child elements are the records, as the host answers them in qbXML:
'   <QBCompany>
'     <CustomerRet><ListID>80000001-1</ListID><Name>Ann</Name><FullName>Ann</FullName>...</CustomerRet>
'     <ItemServiceRet>...</ItemServiceRet>  <InvoiceRet>...<InvoiceLineRet>...</InvoiceLineRet></InvoiceRet>
'     <ReportRet reportType="ARAgingSummary"><ColDesc colID="1">...</ColDesc>...<ReportData><DataRow>
'       <RowData value="Ann"/><ColData colID="2" value="10.00"/></DataRow></ReportData></ReportRet>
'   </QBCompany>
' Nothing here holds data: every answer is read from that file, every Add/Mod is written back to it.
'
' API
'  Session            one connection and session (what RequestProcessor2 / QBSessionManager wrap)
'    OpenConnection(appID, appName)   BeginSession(path, mode As OpenMode) -> ticket
'    ProcessRequest(ticket, qbXML) -> qbXML   EndSession()   CloseConnection()   IsSessionBegun
'    Session.HostVersions (String(), "1.0" .. "13.0")   Prefs (AccessPrefs, set before BeginSession)
'    BeginSession throws COMException: HResults.NotRunning (path ""), HResults.SingleUser (file held
'    single-user by another session, or asked single-user while held), HResults.CannotOpen (missing
'    file or not XML). Other misuse: HResults.NotConnected, .NoSession, .BadXml, .BadVersion.
'    The first session of an application records the app and its AccessPrefs in the file
'    (<IntegratedAppRet>); IsReadOnly there makes Add/Mod answer statusCode 3260.
'  CompanyFile        Open(path), Records(name), Process(requestXml, appName) -> responseXml, Save()
'    Process answers a <QBXML><QBXMLMsgsRq onError=..> message set; each request by its name:
'      HostQueryRq; <X>QueryRq -> the <X>Ret records (ItemQueryRq: every Item...Ret kind), filtered
'      by the direct children ListID/FullName/TxnID/RefNumber/MaxReturned/ActiveStatus/
'      FromModifiedDate/ToModifiedDate/ModifiedDateRangeFilter/NameFilter/NameRangeFilter/
'      TxnDateRangeFilter/PaidStatus; lines only with IncludeLineItems, DataExtRet only with OwnerID;
'      statusCode 1 when nothing matches.  <Y>ReportQueryRq -> ReportRet whose reportType equals
'      the request's <..ReportType>.  <X>AddRq/<X>Add -> new <X>Ret (ListID or TxnID, TimeCreated,
'      EditSequence, FullName / TxnNumber, RefNumber, <..>LineAdd -> <..>LineRet with TxnLineID and
'      Amount, Subtotal/SalesTaxTotal/SalesTaxPercentage/TotalAmount).  <X>ModRq/<X>Mod -> changes
'      the record named by ListID/TxnID (EditSequence must match, else 3200; unknown id 500).
'      DataExtModRq -> sets DataExtRet on the record (TxnDataExtType+TxnID or ListDataExtType+
'      ListObjRef) when a <DataExtDefRet> of the file defines its DataExtName, else 3120.
'      onError stopOnError / continueOnError / rollbackOnError.
'    Request elements named OR<Upper>... (QBFC choice wrappers) are unwrapped; emit plain qbXML
'    otherwise (no QBFC-only wrappers such as CustomerListFilter).
'  MsgSetBuilder      QBFC request side: New(major, minor, maxMajor), OnError ("stopOnError", ...),
'    Append(rqName) -> QBNode of the new <rqName requestID=n> (e.g. .Child("CustomerAdd")...),
'    Clear(), Count, ToXMLString()
'  MsgSetResult       QBFC response side: New(responseXml); Xml; Responses (List(Of RsResult):
'    Name "CustomerAddRs", RequestID, StatusCode, StatusSeverity, StatusMessage, Element, Rets)
'  QBNode             one element of a request or a Ret: Child(name) (the same node on every call;
'    the element is made when a value is set below it), Append(name) (a new list entry),
'    SetValue(v) (Boolean true/false, Date yyyy-MM-dd, numbers invariant, QBFC enum dmEmail -> Email),
'    GetValue() (Nothing when absent), Exists, Children(name); New(element) wraps a Ret to read.

''' <summary>HRESULTs of the stand-in. NotRunning and SingleUser are the ones the callers test;
''' the others are this stand-in's own.</summary>
Public NotInheritable Class HResults
    Public Const NotRunning As Integer = &H80040416
    Public Const SingleUser As Integer = &H80040422
    Public Const CannotOpen As Integer = &H80040418
    Public Const NotConnected As Integer = &H80040402
    Public Const NoSession As Integer = &H80040404
    Public Const BadXml As Integer = &H80040400
    Public Const BadVersion As Integer = &H80040401

    Public Shared Function Fail(hr As Integer, message As String) As COMException
        Return New COMException(message, hr)
    End Function
End Class

Public Enum OpenMode
    SingleUser = 0
    MultiUser = 1
    DoNotCare = 2
End Enum

''' <summary>The access an application asks for (RequestProcessor2.AuthPreferences).</summary>
Public Class AccessPrefs
    Public IsReadOnly As Boolean = False
    Public UnattendedMode As String = "Optional"
    Public PersonalData As String = "Optional"
End Class

''' <summary>One connection and one session on a company file.</summary>
Public Class Session
    Public Shared ReadOnly HostVersions As String() = {"1.0", "1.1", "2.0", "2.1", "3.0", "4.0", "4.1", "5.0", "6.0", "7.0", "8.0", "10.0", "11.0", "12.0", "13.0"}
    Private Shared ReadOnly openFiles As New Dictionary(Of String, List(Of Session))(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Prefs As New AccessPrefs
    Private connected As Boolean
    Private appName As String
    Private company As CompanyFile
    Private ticket As String
    Private fileKey As String
    Private singleUser As Boolean

    Public ReadOnly Property IsSessionBegun As Boolean
        Get
            Return company IsNot Nothing
        End Get
    End Property

    Public Sub OpenConnection(appID As String, name As String)
        If String.IsNullOrEmpty(name) Then Throw HResults.Fail(HResults.NotConnected, "An application name is required to open a connection.")
        appName = name
        connected = True
    End Sub

    Public Function BeginSession(path As String, mode As OpenMode) As String
        If Not connected Then Throw HResults.Fail(HResults.NotConnected, "OpenConnection must be called before BeginSession.")
        If company IsNot Nothing Then Throw HResults.Fail(HResults.NoSession, "A session is already open on this connection.")
        ' An empty path always fails here, because no host program is ever running. The real
        ' BeginSession, given an empty path, uses the company file already open in the running
        ' host.
        If String.IsNullOrEmpty(path) Then Throw HResults.Fail(HResults.NotRunning, "If QuickBooks is not running, a call to BeginSession must name the company file.")
        Dim key As String = path
        Try
            key = IO.Path.GetFullPath(path)
        Catch
        End Try
        SyncLock openFiles
            Dim others As List(Of Session) = Nothing
            If openFiles.TryGetValue(key, others) AndAlso others.Count > 0 Then
                If mode = OpenMode.SingleUser OrElse others.Exists(Function(s) s.singleUser) Then
                    Throw HResults.Fail(HResults.SingleUser, "The company file is open in single-user mode by another application.")
                End If
            End If
            Dim opened As CompanyFile = CompanyFile.Open(path)
            opened.ApproveApp(appName, Prefs)
            company = opened
            fileKey = key
            singleUser = (mode = OpenMode.SingleUser)
            If others Is Nothing Then
                others = New List(Of Session)
                openFiles(key) = others
            End If
            others.Add(Me)
        End SyncLock
        ticket = Guid.NewGuid.ToString("B")
        Return ticket
    End Function

    Public Function ProcessRequest(requestTicket As String, request As String) As String
        If company Is Nothing OrElse (requestTicket IsNot Nothing AndAlso requestTicket <> ticket) Then
            Throw HResults.Fail(HResults.NoSession, "There is no open session for this ticket.")
        End If
        Return company.Process(request, appName)
    End Function

    ''' <summary>For QBFC: the session's own ticket.</summary>
    Public Function ProcessRequest(request As String) As String
        Return ProcessRequest(ticket, request)
    End Function

    Public Sub EndSession()
        If company Is Nothing Then Exit Sub
        SyncLock openFiles
            Dim others As List(Of Session) = Nothing
            If openFiles.TryGetValue(fileKey, others) Then others.Remove(Me)
        End SyncLock
        company = Nothing
        ticket = Nothing
    End Sub

    Public Sub CloseConnection()
        EndSession()
        connected = False
    End Sub
End Class

''' <summary>The open company file and the host's answers to qbXML requests.</summary>
Public Class CompanyFile
    Private Shared ReadOnly ItemKinds As String() = {"ItemServiceRet", "ItemNonInventoryRet", "ItemOtherChargeRet", "ItemInventoryRet", "ItemInventoryAssemblyRet", "ItemFixedAssetRet", "ItemSubtotalRet", "ItemDiscountRet", "ItemPaymentRet", "ItemSalesTaxRet", "ItemSalesTaxGroupRet", "ItemGroupRet"}
    Private Shared ReadOnly ListKinds As String() = {"Account", "BillingRate", "Class", "Currency", "Customer", "CustomerMsg", "CustomerType", "DateDrivenTerms", "Employee", "InventorySite", "JobType", "OtherName", "PaymentMethod", "PriceLevel", "SalesRep", "SalesTaxCode", "ShipMethod", "StandardTerms", "UnitOfMeasureSet", "Vendor", "VendorType"}
    Private Const NoMatch As String = "A query request did not find a matching object in QuickBooks"

    Public ReadOnly Path As String
    Public ReadOnly Doc As New XmlDocument

    Private Sub New(filePath As String)
        Path = filePath
    End Sub

    Public Shared Function Open(filePath As String) As CompanyFile
        If Not File.Exists(filePath) Then Throw HResults.Fail(HResults.CannotOpen, "The company file """ & filePath & """ could not be found.")
        Dim cf As New CompanyFile(filePath)
        Try
            cf.Doc.Load(filePath)
        Catch ex As Exception
            Throw HResults.Fail(HResults.CannotOpen, "The company file """ & filePath & """ could not be opened: " & ex.Message)
        End Try
        Return cf
    End Function

    Public Sub Save()
        Doc.Save(Path)
    End Sub

    Public Function Records(name As String) As List(Of XmlElement)
        Dim list As New List(Of XmlElement)
        For Each n As XmlNode In Doc.DocumentElement.ChildNodes
            If TypeOf n Is XmlElement AndAlso n.Name = name Then list.Add(DirectCast(n, XmlElement))
        Next
        Return list
    End Function

    ''' <summary>Records the application and the access it asked for, the first time it opens the file.</summary>
    Friend Sub ApproveApp(appName As String, prefs As AccessPrefs)
        ' The application is approved silently on its first session with the file. The real host
        ' instead asks a user of the company file to authorize the application before it gets any
        ' access.
        If FindApp(appName) IsNot Nothing Then Exit Sub
        Dim app As XmlElement = Doc.CreateElement("IntegratedAppRet")
        AddText(app, "AppName", appName)
        AddText(app, "IsReadOnly", If(prefs.IsReadOnly, "true", "false"))
        AddText(app, "UnattendedModePref", prefs.UnattendedMode)
        AddText(app, "PersonalDataPref", prefs.PersonalData)
        Doc.DocumentElement.AppendChild(app)
        Save()
    End Sub

    Private Function FindApp(appName As String) As XmlElement
        For Each app As XmlElement In Records("IntegratedAppRet")
            If Text(app, "AppName") = appName Then Return app
        Next
        Return Nothing
    End Function

    ''' <summary>Answers one qbXML message set; saves the file when it changed.</summary>
    Public Function Process(requestXml As String, appName As String) As String
        Dim rqDoc As New XmlDocument
        Try
            rqDoc.LoadXml(requestXml)
        Catch ex As XmlException
            Throw HResults.Fail(HResults.BadXml, "The request is not well-formed XML: " & ex.Message)
        End Try
        Dim msgs As XmlElement = TryCast(rqDoc.SelectSingleNode("/QBXML/QBXMLMsgsRq"), XmlElement)
        If msgs Is Nothing Then Throw HResults.Fail(HResults.BadXml, "The request holds no QBXML/QBXMLMsgsRq element.")
        For Each pi As XmlNode In rqDoc.ChildNodes
            If pi.NodeType = XmlNodeType.ProcessingInstruction AndAlso pi.Name = "qbxml" Then
                Dim m As Match = Regex.Match(pi.Value, "version\s*=\s*""([^""]*)""")
                If m.Success AndAlso Array.IndexOf(Session.HostVersions, m.Groups(1).Value) < 0 Then
                    Throw HResults.Fail(HResults.BadVersion, "qbXML version " & m.Groups(1).Value & " is not supported by this host.")
                End If
            End If
        Next
        Dim onError As String = msgs.GetAttribute("onError").Trim
        Dim readOnlyApp As Boolean = Text(FindApp(appName), "IsReadOnly") = "true"

        Dim rsDoc As New XmlDocument
        rsDoc.AppendChild(rsDoc.CreateXmlDeclaration("1.0", Nothing, Nothing))
        Dim rsMsgs As XmlElement = rsDoc.AppendChild(rsDoc.CreateElement("QBXML")).AppendChild(rsDoc.CreateElement("QBXMLMsgsRs"))
        Dim changed As Boolean = False
        For Each rq As XmlElement In Elements(msgs)
            Unwrap(rq)
            Dim rs As XmlElement = Answer(rq, rsDoc, readOnlyApp, changed)
            rsMsgs.AppendChild(rs)
            If rs.GetAttribute("statusSeverity") = "Error" Then
                If onError = "rollbackOnError" Then
                    Doc.Load(Path)
                    changed = False
                    Exit For
                ElseIf onError <> "continueOnError" Then
                    Exit For
                End If
            End If
        Next
        If changed Then Save()
        Return rsDoc.OuterXml
    End Function

    Private Function Answer(rq As XmlElement, rsDoc As XmlDocument, readOnlyApp As Boolean, ByRef changed As Boolean) As XmlElement
        Dim name As String = rq.Name
        Dim rsName As String = If(name.EndsWith("Rq"), name.Substring(0, name.Length - 2) & "Rs", name & "Rs")
        Dim rs As XmlElement = rsDoc.CreateElement(rsName)
        If rq.HasAttribute("requestID") Then rs.SetAttribute("requestID", rq.GetAttribute("requestID"))
        Dim found As New List(Of XmlElement)
        Dim status As Integer = 0
        Dim message As String = "Status OK"
        Try
            If name = "HostQueryRq" Then
                found.Add(HostRet())
            ElseIf name.EndsWith("ReportQueryRq") Then
                found = QueryReport(rq)
            ElseIf name.EndsWith("QueryRq") Then
                found = Query(rq, name.Substring(0, name.Length - 7))
            ElseIf (name.EndsWith("AddRq") OrElse name.EndsWith("ModRq")) AndAlso readOnlyApp Then
                Throw New HostError(3260, "Insufficient permission level to perform this action: the application has read-only access.")
            ElseIf name = "DataExtModRq" Then
                found.Add(ModDataExt(rq)) : changed = True
            ElseIf name.EndsWith("AddRq") Then
                found.Add(Add(rq, name.Substring(0, name.Length - 5))) : changed = True
            ElseIf name.EndsWith("ModRq") Then
                found.Add(Modify(rq, name.Substring(0, name.Length - 5))) : changed = True
            Else
                Throw New HostError(3250, "The request " & name & " is not supported.")
            End If
            If found.Count = 0 Then
                status = 1
                message = NoMatch
            End If
        Catch ex As HostError
            status = ex.Code
            message = ex.Message
            found.Clear()
        End Try
        rs.SetAttribute("statusCode", status.ToString)
        rs.SetAttribute("statusSeverity", If(status = 0 OrElse status = 1, "Info", "Error"))
        rs.SetAttribute("statusMessage", message)
        For Each r As XmlElement In found
            rs.AppendChild(rsDoc.ImportNode(r, True))
        Next
        Return rs
    End Function

    Private Function HostRet() As XmlElement
        Dim h As XmlElement = Doc.CreateElement("HostRet")
        ' The product name, version and country are fixed values here. QBFileMode always says
        ' MultiUser, even when the session opened the file single-user. The real host reports its
        ' own product and the mode the file is actually open in.
        AddText(h, "ProductName", "Accounting host stand-in")
        AddText(h, "MajorVersion", "23")
        AddText(h, "MinorVersion", "0")
        AddText(h, "Country", "US")
        For Each v As String In Session.HostVersions
            AddText(h, "SupportedQBXMLVersion", v)
        Next
        AddText(h, "IsAutomaticLogin", "false")
        AddText(h, "QBFileMode", "MultiUser")
        Return h
    End Function

    ' ---- queries ----

    Private Function Query(rq As XmlElement, obj As String) As List(Of XmlElement)
        Dim result As New List(Of XmlElement)
        Dim ids As List(Of String) = Values(rq, "ListID")
        Dim names As List(Of String) = Values(rq, "FullName")
        Dim txnIds As List(Of String) = Values(rq, "TxnID")
        Dim refs As List(Of String) = Values(rq, "RefNumber")
        Dim active As String = Text(rq, "ActiveStatus")
        Dim paid As String = Text(rq, "PaidStatus")
        Dim fromMod As String = If(Text(rq, "FromModifiedDate"), Text(rq, "ModifiedDateRangeFilter/FromModifiedDate"))
        Dim toMod As String = If(Text(rq, "ToModifiedDate"), Text(rq, "ModifiedDateRangeFilter/ToModifiedDate"))
        Dim fromTxn As String = Text(rq, "TxnDateRangeFilter/FromTxnDate")
        Dim toTxn As String = Text(rq, "TxnDateRangeFilter/ToTxnDate")
        Dim macro As String = Text(rq, "TxnDateRangeFilter/DateMacro")
        If macro IsNot Nothing Then MacroRange(macro.Trim, fromTxn, toTxn)
        Dim withLines As Boolean = {"true", "1"}.Contains(Text(rq, "IncludeLineItems"))
        Dim withExt As Boolean = rq.SelectSingleNode("OwnerID") IsNot Nothing
        Dim max As Integer = If(Text(rq, "MaxReturned") Is Nothing, Integer.MaxValue, CInt(Text(rq, "MaxReturned")))

        For Each r As XmlElement In Elements(Doc.DocumentElement)
            If Not (r.Name = obj & "Ret" OrElse (obj = "Item" AndAlso ItemKinds.Contains(r.Name))) Then Continue For
            Dim fullName As String = If(Text(r, "FullName"), Text(r, "Name"))
            If ids.Count > 0 AndAlso Not ids.Contains(Text(r, "ListID")) Then Continue For
            If names.Count > 0 AndAlso Not names.Exists(Function(n) String.Equals(n, fullName, StringComparison.OrdinalIgnoreCase)) Then Continue For
            If txnIds.Count > 0 AndAlso Not txnIds.Contains(Text(r, "TxnID")) Then Continue For
            If refs.Count > 0 AndAlso Not refs.Contains(Text(r, "RefNumber")) Then Continue For
            Dim noIds As Boolean = ids.Count + names.Count + txnIds.Count + refs.Count = 0
            If noIds Then
                Dim isActive As Boolean = Text(r, "IsActive") <> "false"
                If (active Is Nothing OrElse active = "ActiveOnly") AndAlso Not isActive Then Continue For
                If active = "InactiveOnly" AndAlso isActive Then Continue For
                Dim isPaid As Boolean = Text(r, "IsPaid") = "true"
                If paid = "PaidOnly" AndAlso Not isPaid Then Continue For
                If paid = "NotPaidOnly" AndAlso isPaid Then Continue For
                If Not InRange(Text(r, "TimeModified"), fromMod, toMod) Then Continue For
                If Not InRange(Text(r, "TxnDate"), fromTxn, toTxn) Then Continue For
                If Not NameMatches(rq, fullName) Then Continue For
            End If
            If result.Count >= max Then Exit For
            Dim copy As XmlElement = DirectCast(r.CloneNode(True), XmlElement)
            For Each c As XmlElement In Elements(copy)
                If (Not withLines AndAlso Regex.IsMatch(c.Name, "Line(Group)?Ret$")) OrElse (Not withExt AndAlso c.Name = "DataExtRet") Then copy.RemoveChild(c)
            Next
            result.Add(copy)
        Next
        Return result
    End Function

    Private Shared Function NameMatches(rq As XmlElement, fullName As String) As Boolean
        Dim name As String = If(fullName, "")
        Dim crit As String = Text(rq, "NameFilter/MatchCriterion")
        Dim part As String = Text(rq, "NameFilter/Name")
        If part IsNot Nothing Then
            Dim cmp As StringComparison = StringComparison.OrdinalIgnoreCase
            Select Case crit
                Case "StartsWith" : If Not name.StartsWith(part, cmp) Then Return False
                Case "EndsWith" : If Not name.EndsWith(part, cmp) Then Return False
                Case Else : If name.IndexOf(part, cmp) < 0 Then Return False
            End Select
        End If
        Dim fromName As String = Text(rq, "NameRangeFilter/FromName")
        Dim toName As String = Text(rq, "NameRangeFilter/ToName")
        If fromName IsNot Nothing AndAlso String.Compare(name, fromName, StringComparison.OrdinalIgnoreCase) < 0 Then Return False
        If toName IsNot Nothing AndAlso String.Compare(name, toName, StringComparison.OrdinalIgnoreCase) > 0 Then Return False
        Return True
    End Function

    Private Shared Function InRange(value As String, fromValue As String, toValue As String) As Boolean
        If fromValue Is Nothing AndAlso toValue Is Nothing Then Return True
        If value Is Nothing Then Return False
        Dim d As Date = ParseDate(value).Date
        If fromValue IsNot Nothing AndAlso d < ParseDate(fromValue).Date Then Return False
        If toValue IsNot Nothing AndAlso d > ParseDate(toValue).Date Then Return False
        Return True
    End Function

    Private Shared Function ParseDate(value As String) As Date
        Return DateTimeOffset.Parse(value, CultureInfo.InvariantCulture).DateTime
    End Function

    Private Shared Sub MacroRange(macro As String, ByRef fromDate As String, ByRef toDate As String)
        Dim today As Date = Date.Today
        Dim f, t As Date
        Select Case macro
            Case "All" : Exit Sub
            Case "Today" : f = today : t = today
            Case "Yesterday" : f = today.AddDays(-1) : t = f
            Case "ThisMonth", "ThisMonthToDate" : f = New Date(today.Year, today.Month, 1) : t = If(macro = "ThisMonth", f.AddMonths(1).AddDays(-1), today)
            Case "LastMonth" : f = New Date(today.Year, today.Month, 1).AddMonths(-1) : t = f.AddMonths(1).AddDays(-1)
            Case "ThisYear", "ThisYearToDate" : f = New Date(today.Year, 1, 1) : t = If(macro = "ThisYear", New Date(today.Year, 12, 31), today)
            Case "LastYear" : f = New Date(today.Year - 1, 1, 1) : t = New Date(today.Year - 1, 12, 31)
            ' Only these macros are known here. Others that the real host accepts, such as
            ' ThisWeek or ThisQuarter, answer status 3020 instead of a date range.
            Case Else : Throw New HostError(3020, "The DateMacro """ & macro & """ is not supported.")
        End Select
        fromDate = f.ToString("yyyy-MM-dd") : toDate = t.ToString("yyyy-MM-dd")
    End Sub

    Private Function QueryReport(rq As XmlElement) As List(Of XmlElement)
        Dim result As New List(Of XmlElement)
        Dim typeEl As XmlElement = Elements(rq).Find(Function(e) e.Name.EndsWith("ReportType"))
        If typeEl Is Nothing Then Throw New HostError(3000, "The report request names no report type.")
        For Each r As XmlElement In Records("ReportRet")
            If r.GetAttribute("reportType") = typeEl.InnerText.Trim Then
                Dim copy As XmlElement = DirectCast(r.CloneNode(True), XmlElement)
                copy.RemoveAttribute("reportType")
                result.Add(copy)
            End If
        Next
        Return result
    End Function

    ' ---- changes ----

    Private Function Add(rq As XmlElement, obj As String) As XmlElement
        Dim addEl As XmlElement = TryCast(rq.SelectSingleNode(obj & "Add"), XmlElement)
        If addEl Is Nothing Then Throw New HostError(3000, "The request " & rq.Name & " holds no " & obj & "Add element.")
        Dim ret As XmlElement = Doc.CreateElement(obj & "Ret")
        Dim now As String = DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz")
        Dim isList As Boolean = ListKinds.Contains(obj) OrElse ItemKinds.Contains(obj & "Ret")
        AddText(ret, If(isList, "ListID", "TxnID"), NewId())
        AddText(ret, "TimeCreated", now)
        AddText(ret, "TimeModified", now)
        AddText(ret, "EditSequence", NewEditSequence(Nothing))
        If isList Then
            Dim name As String = Text(addEl, "Name")
            If name Is Nothing Then Throw New HostError(3000, "The " & obj & "Add element needs a Name.")
            Dim parent As String = Text(addEl, "ParentRef/FullName")
            Dim fullName As String = If(parent Is Nothing, name, parent & ":" & name)
            For Each r As XmlElement In Records(obj & "Ret")
                If String.Equals(Text(r, "FullName"), fullName, StringComparison.OrdinalIgnoreCase) Then
                    Throw New HostError(3100, "The name """ & fullName & """ of the list element is already in use.")
                End If
            Next
            AddText(ret, "Name", name)
            AddText(ret, "FullName", fullName)
            AddText(ret, "IsActive", "true")
        Else
            AddText(ret, "TxnNumber", (Doc.SelectNodes("/*/*[TxnID]").Count + 1).ToString)
            If Text(addEl, "RefNumber") Is Nothing Then AddText(ret, "RefNumber", NextRefNumber(obj))
        End If
        Dim subtotal As Decimal = 0
        Dim hasLines As Boolean = False
        For Each c As XmlElement In Elements(addEl)
            If isList AndAlso c.Name = "Name" Then Continue For
            If c.Name.EndsWith("LineAdd") OrElse c.Name.EndsWith("LineGroupAdd") Then
                hasLines = True
                Dim line As XmlElement = Doc.CreateElement(c.Name.Substring(0, c.Name.Length - 3) & "Ret")
                AddText(line, "TxnLineID", NewId())
                For Each f As XmlElement In Elements(c)
                    line.AppendChild(Doc.ImportNode(f, True))
                Next
                Dim amount As String = Text(line, "Amount")
                If amount Is Nothing AndAlso Text(line, "Quantity") IsNot Nothing AndAlso Text(line, "Rate") IsNot Nothing Then
                    amount = Money(Num(Text(line, "Quantity")) * Num(Text(line, "Rate")))
                    AddText(line, "Amount", amount)
                End If
                If amount IsNot Nothing Then subtotal += Num(amount)
                ret.AppendChild(line)
            Else
                ret.AppendChild(Doc.ImportNode(c, True))
            End If
        Next
        If hasLines Then
            AddText(ret, "Subtotal", Money(subtotal))
            ' Sales tax is always zero here, so TotalAmount always equals Subtotal. The real host
            ' computes the tax on the transaction.
            AddText(ret, "SalesTaxPercentage", "0.00")
            AddText(ret, "SalesTaxTotal", "0.00")
            AddText(ret, "TotalAmount", Money(subtotal))
        End If
        Doc.DocumentElement.AppendChild(ret)
        Return ret
    End Function

    Private Function Modify(rq As XmlElement, obj As String) As XmlElement
        Dim modEl As XmlElement = TryCast(rq.SelectSingleNode(obj & "Mod"), XmlElement)
        If modEl Is Nothing Then Throw New HostError(3000, "The request " & rq.Name & " holds no " & obj & "Mod element.")
        Dim idName As String = If(modEl.SelectSingleNode("ListID") IsNot Nothing, "ListID", "TxnID")
        Dim id As String = Text(modEl, idName)
        Dim rec As XmlElement = FindRecord(obj & "Ret", idName, id)
        If rec Is Nothing Then Throw New HostError(500, "The object """ & id & """ specified in the request cannot be found.")
        Dim seq As String = Text(modEl, "EditSequence")
        If seq <> Text(rec, "EditSequence") Then Throw New HostError(3200, "The provided edit sequence """ & seq & """ is out-of-date.")
        For Each c As XmlElement In Elements(modEl)
            If c.Name = idName OrElse c.Name = "EditSequence" Then Continue For
            Dim old As XmlElement = rec(c.Name)
            If old IsNot Nothing AndAlso Elements(c).Count > 0 Then
                For Each f As XmlElement In Elements(c)
                    SetChild(old, DirectCast(Doc.ImportNode(f, True), XmlElement))
                Next
            Else
                SetChild(rec, DirectCast(Doc.ImportNode(c, True), XmlElement))
            End If
        Next
        If rec("FullName") IsNot Nothing AndAlso modEl("Name") IsNot Nothing Then
            Dim full As String = Text(rec, "FullName")
            rec("FullName").InnerText = If(full.Contains(":"), full.Substring(0, full.LastIndexOf(":"c) + 1), "") & Text(rec, "Name")
        End If
        SetChild(rec, NewText("TimeModified", DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz")))
        SetChild(rec, NewText("EditSequence", NewEditSequence(seq)))
        Return rec
    End Function

    Private Function ModDataExt(rq As XmlElement) As XmlElement
        Dim m As XmlElement = TryCast(rq.SelectSingleNode("DataExtMod"), XmlElement)
        If m Is Nothing Then Throw New HostError(3000, "The request holds no DataExtMod element.")
        If Not Records("DataExtDefRet").Exists(Function(d) Text(d, "DataExtName") = Text(m, "DataExtName")) Then Throw New HostError(3120, "The data extension """ & Text(m, "DataExtName") & """ is not defined.")
        Dim rec As XmlElement
        If Text(m, "TxnDataExtType") IsNot Nothing Then
            rec = FindRecord(Text(m, "TxnDataExtType") & "Ret", "TxnID", Text(m, "TxnID"))
        ElseIf Text(m, "ListObjRef/ListID") IsNot Nothing Then
            rec = FindRecord(Text(m, "ListDataExtType") & "Ret", "ListID", Text(m, "ListObjRef/ListID"))
        Else
            rec = FindRecord(Text(m, "ListDataExtType") & "Ret", "FullName", Text(m, "ListObjRef/FullName"))
        End If
        If rec Is Nothing Then Throw New HostError(500, "The object specified in the request cannot be found.")
        Dim ext As XmlElement = Doc.CreateElement("DataExtRet")
        AddText(ext, "OwnerID", If(Text(m, "OwnerID"), "0"))
        AddText(ext, "DataExtName", Text(m, "DataExtName"))
        ' DataExtType is always STR255TYPE here, whatever type the matching DataExtDefRet defines.
        ' The real host answers with the type of the definition.
        AddText(ext, "DataExtType", "STR255TYPE")
        AddText(ext, "DataExtValue", If(Text(m, "DataExtValue"), ""))
        For Each old As XmlElement In Elements(rec)
            If old.Name = "DataExtRet" AndAlso Text(old, "DataExtName") = Text(ext, "DataExtName") Then rec.ReplaceChild(ext, old) : Return ext
        Next
        rec.AppendChild(ext)
        Return ext
    End Function

    ' ---- helpers ----

    Private Function FindRecord(name As String, idName As String, id As String) As XmlElement
        For Each r As XmlElement In Elements(Doc.DocumentElement)
            If (r.Name = name OrElse (name = "ItemRet" AndAlso ItemKinds.Contains(r.Name))) AndAlso Text(r, idName) = id Then Return r
        Next
        Return Nothing
    End Function

    Private lastId As Integer

    Private Function NewId() As String
        If lastId = 0 Then lastId = Doc.SelectNodes("//ListID | //TxnID | //TxnLineID").Count
        Dim stamp As String = DateTimeOffset.Now.ToUnixTimeSeconds.ToString
        Dim id As String
        Do
            lastId += 1
            id = Hex(&H80000000L + lastId) & "-" & stamp
        Loop While Doc.SelectSingleNode("//*[(self::ListID or self::TxnID or self::TxnLineID) and .='" & id & "']") IsNot Nothing
        Return id
    End Function

    Private Shared Function NewEditSequence(old As String) As String
        Dim stamp As Long = DateTimeOffset.Now.ToUnixTimeSeconds
        Dim prev As Long
        If old IsNot Nothing AndAlso Long.TryParse(old, prev) AndAlso prev >= stamp Then stamp = prev + 1
        Return stamp.ToString
    End Function

    Private Function NextRefNumber(obj As String) As String
        Dim max As Long = 0
        For Each r As XmlElement In Records(obj & "Ret")
            Dim n As Long
            If Long.TryParse(Text(r, "RefNumber"), n) AndAlso n > max Then max = n
        Next
        Return (max + 1).ToString
    End Function

    Private Shared Function Num(s As String) As Decimal
        Return Decimal.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Money(d As Decimal) As String
        Return Math.Round(d, 2).ToString("0.00", CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub SetChild(parent As XmlElement, child As XmlElement)
        Dim old As XmlElement = parent(child.Name)
        If old Is Nothing Then parent.AppendChild(child) Else parent.ReplaceChild(child, old)
    End Sub

    Private Function NewText(name As String, value As String) As XmlElement
        Dim e As XmlElement = Doc.CreateElement(name)
        e.InnerText = value
        Return e
    End Function

    Private Shared Sub AddText(parent As XmlElement, name As String, value As String)
        parent.AppendChild(parent.OwnerDocument.CreateElement(name)).InnerText = value
    End Sub

    ''' <summary>Text of the element at the path below parent, or Nothing.</summary>
    Friend Shared Function Text(parent As XmlNode, path As String) As String
        If parent Is Nothing Then Return Nothing
        Dim n As XmlNode = parent.SelectSingleNode(path)
        Return If(n Is Nothing, Nothing, n.InnerText)
    End Function

    Private Shared Function Values(parent As XmlElement, name As String) As List(Of String)
        Dim list As New List(Of String)
        For Each n As XmlNode In parent.SelectNodes(name)
            list.Add(n.InnerText)
        Next
        Return list
    End Function

    Friend Shared Function Elements(parent As XmlNode) As List(Of XmlElement)
        Dim list As New List(Of XmlElement)
        For Each n As XmlNode In parent.ChildNodes
            If TypeOf n Is XmlElement Then list.Add(DirectCast(n, XmlElement))
        Next
        Return list
    End Function

    ''' <summary>Lifts the children of QBFC choice wrappers (OR + upper-case letter) into their parent.</summary>
    Private Shared Sub Unwrap(el As XmlElement)
        For Each c As XmlElement In Elements(el)
            Unwrap(c)
            If Regex.IsMatch(c.Name, "^OR[A-Z]") Then
                For Each g As XmlNode In Elements(c)
                    el.InsertBefore(g, c)
                Next
                el.RemoveChild(c)
            End If
        Next
    End Sub

    ''' <summary>A request the host answers with an error status instead of records.</summary>
    Private Class HostError
        Inherits Exception
        Public ReadOnly Code As Integer
        Public Sub New(statusCode As Integer, message As String)
            MyBase.New(message)
            Code = statusCode
        End Sub
    End Class
End Class

''' <summary>QBFC request side: a message set built request by request.</summary>
Public Class MsgSetBuilder
    Public ReadOnly Doc As New XmlDocument
    Public ReadOnly Version As String
    Public OnError As String = "stopOnError"
    Private ReadOnly msgs As XmlElement

    Public Sub New(major As Integer, minor As Integer, maxMajor As Integer)
        Version = major & "." & minor
        If major > maxMajor OrElse Array.IndexOf(Session.HostVersions, Version) < 0 Then
            Throw HResults.Fail(HResults.BadVersion, "qbXML version " & Version & " is not supported by this SDK library.")
        End If
        msgs = Doc.AppendChild(Doc.CreateElement("QBXML")).AppendChild(Doc.CreateElement("QBXMLMsgsRq"))
    End Sub

    Public Function Append(rqName As String) As QBNode
        Dim rq As XmlElement = Doc.CreateElement(rqName)
        rq.SetAttribute("requestID", msgs.ChildNodes.Count.ToString)
        msgs.AppendChild(rq)
        Return New QBNode(rq)
    End Function

    Public Sub Clear()
        msgs.RemoveAll()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return msgs.ChildNodes.Count
        End Get
    End Property

    Public Function ToXMLString() As String
        msgs.SetAttribute("onError", OnError)
        ' Names passed to Child and Append are written as elements just as they stand. So OR...
        ' choice wrappers appear in this XML, and CompanyFile.Unwrap has to lift them out when the
        ' request arrives. The real library's choice objects add no element of their own to the
        ' qbXML.
        Return "<?xml version=""1.0"" ?>" & vbCrLf & "<?qbxml version=""" & Version & """?>" & vbCrLf & Doc.DocumentElement.OuterXml
    End Function
End Class

''' <summary>QBFC response side: the host's answer to a message set.</summary>
Public Class MsgSetResult
    Public ReadOnly Xml As String
    Public ReadOnly Responses As New List(Of RsResult)

    Public Sub New(responseXml As String)
        Xml = responseXml
        Dim d As New XmlDocument
        d.LoadXml(responseXml)
        For Each rs As XmlElement In CompanyFile.Elements(d.SelectSingleNode("/QBXML/QBXMLMsgsRs"))
            Responses.Add(New RsResult(rs))
        Next
    End Sub
End Class

Public Class RsResult
    Public ReadOnly Element As XmlElement

    Public Sub New(rs As XmlElement)
        Element = rs
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Element.Name
        End Get
    End Property
    Public ReadOnly Property RequestID As String
        Get
            Return Element.GetAttribute("requestID")
        End Get
    End Property
    Public ReadOnly Property StatusCode As Integer
        Get
            Return CInt(Element.GetAttribute("statusCode"))
        End Get
    End Property
    Public ReadOnly Property StatusSeverity As String
        Get
            Return Element.GetAttribute("statusSeverity")
        End Get
    End Property
    Public ReadOnly Property StatusMessage As String
        Get
            Return Element.GetAttribute("statusMessage")
        End Get
    End Property
    Public ReadOnly Property Rets As List(Of XmlElement)
        Get
            Return CompanyFile.Elements(Element)
        End Get
    End Property
End Class

''' <summary>One element of a QBFC request (written lazily) or of a Ret (read).</summary>
Public Class QBNode
    Private ReadOnly parent As QBNode
    Private ReadOnly isNew As Boolean
    Private el As XmlElement
    Private ReadOnly kids As New Dictionary(Of String, QBNode)
    Public ReadOnly Name As String

    Public Sub New(element As XmlElement)
        el = element
        Name = element.Name
    End Sub

    Private Sub New(parentNode As QBNode, childName As String, appended As Boolean)
        parent = parentNode
        Name = childName
        isNew = appended
    End Sub

    Public Function Element(create As Boolean) As XmlElement
        If el Is Nothing Then
            Dim pe As XmlElement = parent.Element(create)
            If pe Is Nothing Then Return Nothing
            If Not isNew Then el = pe(Name)
            If el Is Nothing AndAlso create Then el = DirectCast(pe.AppendChild(pe.OwnerDocument.CreateElement(Name)), XmlElement)
        End If
        Return el
    End Function

    Public ReadOnly Property Exists As Boolean
        Get
            Return Element(False) IsNot Nothing
        End Get
    End Property

    Public Function Child(childName As String) As QBNode
        Dim n As QBNode = Nothing
        If Not kids.TryGetValue(childName, n) Then
            n = New QBNode(Me, childName, False)
            kids(childName) = n
        End If
        Return n
    End Function

    Public Function Append(childName As String) As QBNode
        Return New QBNode(Me, childName, True)
    End Function

    Public Function Children(childName As String) As List(Of QBNode)
        Dim list As New List(Of QBNode)
        Dim e As XmlElement = Element(False)
        If e IsNot Nothing Then
            For Each c As XmlElement In CompanyFile.Elements(e)
                If c.Name = childName Then list.Add(New QBNode(c))
            Next
        End If
        Return list
    End Function

    Public Sub SetValue(value As Object)
        Element(True).InnerText = Format(value)
    End Sub

    Public Function GetValue() As String
        Dim e As XmlElement = Element(False)
        Return If(e Is Nothing, Nothing, e.InnerText)
    End Function

    Public Shared Function Format(value As Object) As String
        If value Is Nothing Then Return ""
        If TypeOf value Is Boolean Then Return If(CBool(value), "true", "false")
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        If TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal Then
            Return CDec(value).ToString("0.00######", CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is [Enum] Then Return Regex.Replace(value.ToString, "^[a-z]+", "")
        Return CStr(value)
    End Function
End Class
