Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Configuration
Imports Newtonsoft.Json

''' <summary>
''' Holds two kinds of helpers. Shared ones take their settings table as an argument. Instance ones
''' read settings through objSettings, whose table and run mode are replaced by whichever instance
''' method set them last.
''' </summary>
Public Class Main
    ''' <summary>
    ''' Shared state for the instance methods. GetClientFolder and DataTableToCSV overwrite its
    ''' SettingTable and RunAsService on every call. SendMail and RunExe then read settings from
    ''' whatever table was assigned most recently.
    ''' </summary>
    Private objSettings As New MainSettings
    ''' <summary>
    ''' The application base folder. GetClientFolder passes it along when reading the root folder
    ''' setting. The local XML settings files are found by appending a file name straight onto it,
    ''' so the value must end with a path separator.
    ''' </summary>
    Public curPath As String = System.AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' Passes straight through to objSettings. Assigning it is one way to prepare SendMail and
    ''' RunExe, which read settings only from objSettings.
    ''' </summary>
    Public Property SettingTable() As DataTable
        Get
            Return objSettings.SettingTable
        End Get
        Set(ByVal value As DataTable)
            objSettings.SettingTable = value
        End Set
    End Property

    ''' <summary>
    ''' Flattens a transaction document into one row per line. Each row starts with the values of
    ''' the first header row, then receives the line's own columns. Example: a header with columns
    ''' A,B and two lines with columns C,D give two rows with columns A,B,C,D, with A and B
    ''' repeated. A line column whose name matches a header column overwrites the header value in
    ''' that row.
    ''' </summary>
    Public Shared Function GetTransactionTable(ByVal XmlDocumentObject As Xml.XmlDocument) As DataTable
        Dim objXmlConvertor As New XmlConvertor
        Dim listOfNonReadJunctionTables As New List(Of String)
        ' TransactionLine goes into the exclusion list passed to the header read, so the header
        ' table is read separately from the line table built next.
        listOfNonReadJunctionTables.Add("TransactionLine")
        Dim tblHeader As DataTable = objXmlConvertor.GetDataTableFromXmlDocument(XmlDocumentObject, "TransactionHeader", listOfNonReadJunctionTables, Nothing, "", False, False)
        'get line table
        Dim tblLine As DataTable = objXmlConvertor.GetDataTableFromXmlDocument(XmlDocumentObject, "TransactionLine", Nothing, Nothing, "", False, False)

        ' Clone copies only the header schema, with no rows. With no line rows the result is an
        ' empty table that has the header columns and none of the header values.
        Dim tblSalesLines As DataTable = tblHeader.Clone()
        Dim newLineRow As DataRow
        Try
            For Each lineRow As DataRow In tblLine.Rows
                newLineRow = tblSalesLines.NewRow

                For Each headCol As DataColumn In tblHeader.Columns
                    ' Always reads header row 0. If the header table has no rows, this throws, and
                    ' the catch below turns that into a Nothing result.
                    newLineRow(headCol.ColumnName) = tblHeader.Rows(0)(headCol.ColumnName)
                Next

                For Each col As DataColumn In tblLine.Columns
                    ' Line columns missing from the header schema are added on the fly with the
                    ' default String type, whatever type they had in the line table.
                    If Not tblSalesLines.Columns.Contains(col.ColumnName) Then tblSalesLines.Columns.Add(col.ColumnName)
                    newLineRow(col.ColumnName) = lineRow(col.ColumnName)
                Next

                tblSalesLines.Rows.Add(newLineRow)
            Next
            Return tblSalesLines

        Catch ex As Exception
            ' Any failure is logged and the function returns Nothing, so callers must test for it
            ' before using the table.
            GPCommon.GPLogger.WriteErrorLog(ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Public entry point for evaluating a mapping source against a row. The value is treated as a
    ''' DataColumn expression, not looked up as a plain name.
    ''' </summary>
    Public Shared Function GetValFromRowOrExpression(ByVal sValue As String, ByVal row As DataRow, Optional ByRef DebugLog As String = "") As Object
        Return GetExpressionValue(sValue, row, DebugLog)
    End Function
    ''' <summary>
    ''' Evaluates a DataColumn expression against one row by means of a computed column named
    ''' temp_exp_col on the row's own table. A bare column name returns that column, a quoted
    ''' literal such as 'ABC' returns the literal, and arithmetic works on the row's values. The
    ''' column is created as String, so with numeric Qty=2 and Price=5 the expression "Qty * Price"
    ''' yields "10". The column stays on the caller's table afterwards.
    ''' </summary>
    Private Shared Function GetExpressionValue(ByVal expression As String, ByVal row As DataRow, Optional ByRef DebugLog As String = "") As Object
        Try
            GPLogger.WriteDebugLog("entered getExpressionValue expression: " & expression, DebugLog)
            ' Reuses the existing computed column, only swapping its expression. Repeated calls on
            ' the same table therefore do not collide on the column name.
            If (row.Table.Columns.Contains("temp_exp_col")) Then
                row.Table.Columns("temp_exp_col").Expression = expression
            Else
                Dim tempColumn As DataColumn = New DataColumn("temp_exp_col")
                tempColumn.Expression = expression
                row.Table.Columns.Add(tempColumn)
            End If
            ' AcceptChanges commits every pending edit on the whole table. All rows are reset to
            ' Unchanged as a side effect of evaluating one expression.
            row.Table.AcceptChanges()
            GPLogger.WriteDebugLog("getExpressionValue returned : " & row.Item("temp_exp_col").ToString(), DebugLog)
            Return row("temp_exp_col")
        Catch ex As Exception
            GPLogger.WriteErrorLog(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Only builds and returns a URL; no request is sent. Each credential is Base64-encoded from
    ''' its UTF-8 bytes, then URL-encoded because Base64 output can contain +, / and =. Example:
    ''' "a@b" becomes "YUBi" in the a parameter.
    ''' </summary>
    Public Shared Function GetWrntyCatalogPage(ByVal UserNameAsEmail As String, ByVal Password As String, Optional ByVal WrntyCatalogUrl As String = "https://ng.wrnty-online.com/login/wrntylogin.aspx") As String
        UserNameAsEmail = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(UserNameAsEmail))
        Password = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Password))
        Dim url As String = WrntyCatalogUrl & "?a=" & System.Web.HttpUtility.UrlEncode(UserNameAsEmail) & "&b=" & System.Web.HttpUtility.UrlEncode(Password) & "&StartPage=FilterManager"
        Return url
    End Function

    ''' <summary>
    ''' Each member selects the startpage text that GetPepperiLoginUrl places in the login URL.
    ''' </summary>
    Public Enum PepperiStartPage
        Home = 1
        Catalog = 2
        PluginDashboard = 3
        Welcome = 4
    End Enum

    ''' <summary>
    ''' Builds a sign-in URL from the pepperi_login_url and cryptokey settings. The signature is the
    ''' current UTC time as text, encrypted with CryptoHandler using that key, so it changes on
    ''' every call. User id, signature and start page are each URL-encoded.
    ''' </summary>
    Public Shared Function GetPepperiLoginUrl(ByVal tblSettings As DataTable, ByVal PepperiUserId As String, ByVal StartPage As PepperiStartPage) As String
        Dim startPageText As String = ""
        Dim pepperiLoginUrl As String = GetSettingsFromDataTable(tblSettings, "pepperi_login_url")
        Dim cryptoKey As String = GetSettingsFromDataTable(tblSettings, "cryptokey")
        Dim isignature As String
        Dim dateTimeNow As DateTime = DateTime.Now
        ' The time is converted to UTC before ToString. ToString has no format argument, so the
        ' text that gets encrypted follows the machine's current culture format.
        dateTimeNow = dateTimeNow.ToUniversalTime
        isignature = CryptoHandler.Encrypt(dateTimeNow.ToString, cryptoKey)

        ' Home and any value outside the enum both leave startPageText empty, which produces an
        ' empty startpage parameter.
        Select Case StartPage
            Case PepperiStartPage.Home
                startPageText = ""
            Case PepperiStartPage.Catalog
                startPageText = "FilterManager"
            Case PepperiStartPage.PluginDashboard
                startPageText = "PluginSettings"
            Case PepperiStartPage.Welcome
                startPageText = "WelcomePage"
        End Select

        pepperiLoginUrl = pepperiLoginUrl & "?userid=" & System.Web.HttpUtility.UrlEncode(PepperiUserId) & "&isignature=" & System.Web.HttpUtility.UrlEncode(isignature) & "&startpage=" & System.Web.HttpUtility.UrlEncode(startPageText)
        Return pepperiLoginUrl
    End Function

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="tblSettings"></param>
    ''' <returns>Will return a PepperiLoginResponse object with the userid and ApiToken if user password are correct</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckPepperiAuth(ByVal tblSettings As DataTable, ByVal UserName As String, ByVal Password As String) As PepperiLoginResponse
        ' A plugin setting that is blank or only whitespace is sent as pluginId=generic. Otherwise
        ' the trimmed name is used.
        Dim pluginName = GetSettingsFromDataTable(tblSettings, "plugin")
        Dim authorizeurl As String = GetSettingsFromDataTable(tblSettings, "authorizeurl")
        authorizeurl = authorizeurl + "?pluginId=" + IIf(pluginName.Trim = "", "generic", pluginName.Trim)
        ' Passing the user name and password explicitly makes SendJson build Basic authentication
        ' from them. The token and the apiuser/apipass settings are then ignored.
        Dim strResult As String = SendJson(tblSettings, authorizeurl, "", "GET", "", UserName, Password)
        Return GetPepperiAuthResult(strResult, UserName)
    End Function

    ''' <summary>
    ''' Turns the JSON reply of the authorize call into a PepperiLoginResponse. ResponseStatus.Code
    ''' selects both the status enum and the user-facing message. The code is a string compared
    ''' against numeric cases, so "1" matches Case 1; every code other than 1 to 4 becomes
    ''' PepperiError, with the API's own code and message in the text.
    ''' </summary>
    Private Shared Function GetPepperiAuthResult(ByVal strResult As String, Optional ByVal UserName As String = "") As PepperiLoginResponse
        Dim PepperiApiResponce As APILoginResponse = DirectCast(JsonConvert.DeserializeObject(strResult, GetType(APILoginResponse)), APILoginResponse)
        Dim code As String = PepperiApiResponce.ResponseStatus.Code
        Dim ResponseStatus As PepperiLoginResponseCode

        Select Case code
            Case 4
                ResponseStatus = PepperiLoginResponseCode.NotExists
                strResult = "User name or password are incorrect." & vbCrLf & "Please try again."
            Case 2
                ResponseStatus = PepperiLoginResponseCode.Disabled
                strResult = "Account Expired." & vbCrLf & "Please contact Pepperi."
            Case 3
                ResponseStatus = PepperiLoginResponseCode.NoLicense
                strResult = "This account does not have Plugin License." & vbCrLf & "Please contact support."
            Case 1
                ResponseStatus = PepperiLoginResponseCode.Authorized
                strResult = "Subscription is active."
            Case Else
                ResponseStatus = PepperiLoginResponseCode.PepperiError
                strResult = "Got an error from Pepperi API. Error Code: " & PepperiApiResponce.ResponseStatus.Code & " Error Message: " & PepperiApiResponce.ResponseStatus.Message
        End Select
        GPLogger.WriteDebugLog(PepperiLoginResponseCode.Authorized.ToString)
        Dim pepperiApiResult As New PepperiLoginResponse
        With pepperiApiResult
            ' ClientName holds whatever the caller passed as UserName. On the token path this is
            ' the API token itself.
            .UserID = PepperiApiResponce.UserID
            .ClientName = UserName
            ' A missing or malformed token does not fail the result. Guid.Parse throws, and
            ' ApiToken is left as Nothing while the status and message are still filled in.
            Try
                .ApiToken = System.Guid.Parse(PepperiApiResponce.ApiToken)
            Catch ex As Exception
                .ApiToken = Nothing
            End Try

            .ResponseStatus = ResponseStatus
            .ResponseMessage = strResult
        End With
        Return pepperiApiResult
    End Function

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="tblSettings"></param>
    ''' <returns>Will return a PepperiLoginResponse object with the userid and ApiToken if user password are correct</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckPepperiAuthByToken(ByVal tblSettings As DataTable, ByVal ApiToken As String) As PepperiLoginResponse
        ' Same authorize URL as CheckPepperiAuth, but with no user name. SendJson therefore sends
        ' "TokenAuth" plus the token when use_api_token is "1" or absent, and the apiuser/apipass
        ' settings otherwise.
        Dim pluginName = GetSettingsFromDataTable(tblSettings, "plugin")
        Dim authorizeurl As String = GetSettingsFromDataTable(tblSettings, "authorizeurl")
        authorizeurl = authorizeurl + "?pluginId=" + IIf(pluginName.Trim = "", "generic", pluginName.Trim)
        Dim strResult As String = SendJson(tblSettings, authorizeurl, String.Empty, "GET", ApiToken)
        ' The token is passed as the second argument, so it ends up in ClientName of the result.
        Return GetPepperiAuthResult(strResult, ApiToken)
    End Function

    ''' <summary>
    ''' Creates an account with a single GET whose query string carries all the account fields. The
    ''' password is sent as Base64 of its UTF-8 bytes. The result is read from the reply body.
    ''' Exceptions from the web call are not caught here and reach the caller.
    ''' </summary>
    Public Shared Function CreateNewPepperiAccount(ByVal UserNameAsEmail As String, ByVal Password As String, ByVal FullName As String, ByVal Phone As String, ByVal CompanyName As String, ByVal WrntyPluginId As String, Optional ByVal TimeOutInMinutes As Integer = 2, Optional ByVal WrntyNewAccountUrl As String = "https://ng.wrnty-online.com/handlers/CrossDomainUploadMyData.ashx", Optional ByVal WrntyCulture As String = "en-US", Optional ByVal WrntyCurrency As String = "", Optional ByVal WrntyCountry As String = "", Optional ByVal WrntyOnlineActionUrl As String = "", Optional ByVal ClientToken As String = "", Optional ByVal DistTempId As String = "") As PepperiAccountResult
        ' Maps a few ISO currency codes to their symbols. Any other code, such as "JPY", and the
        ' empty default pass through unchanged.
        Select Case WrntyCurrency
            Case "BRL"
                WrntyCurrency = "R$"
            Case "USD"
                WrntyCurrency = "$"
            Case "EUR"
                WrntyCurrency = "€"
            Case "GBP"
                WrntyCurrency = "₤"
            Case "ILR"
                WrntyCurrency = "₪"
        End Select
        Dim url As String = WrntyNewAccountUrl & "?plugin=" & WrntyPluginId & "&cultureName=" & System.Web.HttpUtility.UrlEncode(WrntyCulture)

        Dim reqBytes As Byte() = New System.Text.UTF8Encoding().GetBytes(Password)

        ' The onlineactionurl, apitoken and disttempid parameters are added only when their values
        ' are non-empty. Each is URL-encoded, so a value that itself contains a query string
        ' travels as one parameter.
        url = url & "&fullName=" & System.Web.HttpUtility.UrlEncode(FullName) & "&password=" & Convert.ToBase64String(reqBytes) & "&email=" & System.Web.HttpUtility.UrlEncode(UserNameAsEmail) & "&phone=" & System.Web.HttpUtility.UrlEncode(Phone) & "&company=" & System.Web.HttpUtility.UrlEncode(CompanyName) & "&country=" & System.Web.HttpUtility.UrlEncode(WrntyCountry) & "&currency=" & System.Web.HttpUtility.UrlEncode(WrntyCurrency) & IIf(WrntyOnlineActionUrl = "", "", "&onlineactionurl=" & System.Web.HttpUtility.UrlEncode(WrntyOnlineActionUrl)) & IIf(ClientToken = "", "", "&apitoken=" & System.Web.HttpUtility.UrlEncode(ClientToken)) & IIf(DistTempId = "", "", "&disttempid=" & System.Web.HttpUtility.UrlEncode(DistTempId))
        Dim maskedUrl As String = url
        ' Masks the encoded password in the logged copy. The length test matters: String.Replace
        ' throws on an empty search string, which is what an empty password would produce.
        If reqBytes.Length > 0 Then maskedUrl = url.Replace(Convert.ToBase64String(reqBytes), "****")
        GPLogger.WriteDebugLog("pepperi ashx actual call : " & maskedUrl)
        GPLogger.WriteDebugLog("pepperi ashx decoded call : " & System.Web.HttpUtility.UrlDecode(maskedUrl))
        Dim strResult As String = OpenWrntyAccount(url, TimeOutInMinutes)
        Dim pepperiApiResult As New PepperiAccountResult
        GPLogger.WriteDebugLog("result from pepperi: " & strResult)
        ' Three outcomes. An empty body means not created. A body without the text "userId" is
        ' also flagged IsCreated False, with its own message. Otherwise the body is parsed as a
        ' query string, so "userId=123&x=1" gives UserId "123".
        If strResult = "" Then
            pepperiApiResult.IsCreated = False
            pepperiApiResult.UserId = ""
            pepperiApiResult.Message = "Pepperi internal server error.(possibly user or password are invalid)"
        ElseIf Not strResult.Contains("userId") Then
            pepperiApiResult.IsCreated = False
            pepperiApiResult.UserId = ""
            pepperiApiResult.Message = "Account was created but no userId returned"
        Else
            Dim kvp = System.Web.HttpUtility.ParseQueryString(strResult)
            pepperiApiResult.UserId = kvp("userId")
            pepperiApiResult.IsCreated = True
        End If

        Return pepperiApiResult
    End Function

    ''' <summary>
    ''' Settings-driven overload that reads every account parameter from the table and calls the
    ''' detailed overload. The callback URL is the base_address_online_api value followed directly
    ''' by
    ''' "transaction/commit?trntype=&lt;default_transaction_type&gt;&amp;clienttoken=&lt;ClientToken&gt;",
    ''' so the base must end with a slash.
    ''' </summary>
    Public Shared Function CreateNewPepperiAccount(ByVal UserNameAsEmail As String, ByVal Password As String, ByVal FullName As String, ByVal Phone As String, ByVal CompanyName As String, ByVal SettingTable As DataTable, ByVal ClientToken As String) As PepperiAccountResult
        Dim BaseAddressOnlineApi As String = GetSettingsFromDataTable(SettingTable, "base_address_online_api")
        Dim TransactionType As String = GetSettingsFromDataTable(SettingTable, "default_transaction_type")
        Dim OnlineActionUrl As String = BaseAddressOnlineApi + "transaction/commit?trntype=" + TransactionType + "&clienttoken=" + ClientToken

        Dim WrntyCountry As String = GetSettingsFromDataTable(SettingTable, "erp_company_iso_country_code")
        Dim WrntyCurrency As String = GetSettingsFromDataTable(SettingTable, "erp_company_iso_currency_code")
        Dim WrntyPluginId As String = GetSettingsFromDataTable(SettingTable, "plugin_id")
        Dim WrntyNewAccountUrl As String = GetSettingsFromDataTable(SettingTable, "wrnty_create_account_url")
        Dim wrntyTemplateId As String = GetSettingsFromDataTable(SettingTable, "pepperi_account_template_id")

        ' Uses a fixed timeout of 2 minutes and culture en-US. The same ClientToken is also sent
        ' as the apitoken parameter.
        Dim pepperiApiResult = CreateNewPepperiAccount(UserNameAsEmail, Password, FullName, Phone, CompanyName, WrntyPluginId, 2, WrntyNewAccountUrl, "en-US", WrntyCurrency, WrntyCountry, OnlineActionUrl, ClientToken, wrntyTemplateId)

        Return pepperiApiResult
    End Function

    ''' <summary>
    ''' Sends the account-creation GET and returns the whole response body.
    ''' ServicePointManager.SecurityProtocol is process-wide, so enabling TLS 1.0 to 1.2 here
    ''' affects every later request in the process. A non-success HTTP status makes GetResponse
    ''' throw WebException to the caller.
    ''' </summary>
    Private Shared Function OpenWrntyAccount(ByVal url As String, ByVal TimeOutInMinutes As Integer) As String
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12
        Dim objRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
        objRequest.Method = "GET"
        objRequest.ContentType = "application/json"
        ' Converts minutes to milliseconds: 2 minutes gives 60 * 2 * 1000 = 120000.
        objRequest.Timeout = 60 * TimeOutInMinutes * 1000
        Using response As Net.HttpWebResponse = objRequest.GetResponse()
            Dim sr As New System.IO.StreamReader(response.GetResponseStream())
            Dim WrntyResult As String = sr.ReadToEnd()
            sr.Close()
            Return WrntyResult
        End Using
    End Function
    ''' <summary>
    ''' Returns a CSV path under "&lt;client folder&gt;\export", creating that folder. The name is
    ''' either fixed or timestamped, as decided in GetFileFullName.
    ''' </summary>
    Public Function GetExportFileName(ByVal ObjectName As String, ByVal SettingsTable As Data.DataTable, Optional ByVal IsStatic As Boolean = False, Optional ByVal RunAsService As Boolean = True, Optional ByVal RemoveSpaces As Boolean = False) As String
        Return GetFileFullName(ObjectName, "root_client_files_directory", "csv", SettingsTable, IsStatic, RunAsService, RemoveSpaces)
    End Function

    ''' <summary>
    ''' The client folder is built from the root_client_files_directory setting plus the partner,
    ''' application and client parts. "\import" is appended and the folder is created if missing.
    ''' This also overwrites objSettings through GetClientFolder.
    ''' </summary>
    Public Function GetImportFilesFolder(ByVal SettingsTable As DataTable, Optional ByVal RunAsService As Boolean = True) As String
        Dim strImportDirectory As String = GetClientFolder("root_client_files_directory", SettingsTable, RunAsService)
        strImportDirectory = strImportDirectory & "\import"
        CreateDirectories(strImportDirectory)
        Return strImportDirectory
    End Function

    ''' <summary>
    ''' Reverses Base64UrlEncode. "-" and "_" go back to "+" and "/", and padding is restored from
    ''' the length modulo 4: remainder 2 gets "==", remainder 3 gets "=", and 0 needs none. Example:
    ''' "YQ" becomes "YQ==", which decodes to the single byte of "a".
    ''' </summary>
    Public Shared Function Base64urldecode(arg As String) As Byte()
        Try
            Dim s As String = arg
            s = s.Replace("-"c, "+"c)
            s = s.Replace("_"c, "/"c)
            Select Case s.Length Mod 4
                Case 0
                    Exit Select

                Case 2
                    s += "=="
                    Exit Select

                Case 3
                    s += "="
                    Exit Select

                Case Else
                    ' A remainder of 1 cannot come from Base64url. This throw lands in the catch,
                    ' which then tries to decode the untouched input.
                    Throw New Exception("Illegal base64url string!")
            End Select

            Return Convert.FromBase64String(s)

        Catch ex As Exception
            ' Any failure in the try is retried as plain Base64 on the original string. Input that
            ' is not valid Base64 either makes this throw FormatException to the caller.
            Return Convert.FromBase64String(arg)
        End Try
    End Function

    Public Shared Function Base64UrlEncode(arg As Byte()) As String
        ' Encodes to standard Base64, cuts the text at the first "=" and swaps "+"/"/" for
        ' "-"/"_". Example: byte "a" gives "YQ==", which becomes "YQ".
        Dim s As String = Convert.ToBase64String(arg)
        ' Standard base64 encoder
        s = s.Split(New Char() {"="c})(0)
        ' Remove any trailing '='s
        s = s.Replace("+"c, "-"c)
        ' 62nd char of encoding
        s = s.Replace("/"c, "_"c)
        ' 63rd char of encoding
        Return s
    End Function

    ''' <summary>
    ''' The export counterpart of GetImportFilesFolder. It is the same folder that GetFileFullName
    ''' writes export files into, and it also rewrites objSettings.
    ''' </summary>
    Public Function GetExportFilesFolder(ByVal SettingsTable As DataTable, Optional ByVal RunAsService As Boolean = True) As String
        Dim strExportDirectory As String = GetClientFolder("root_client_files_directory", SettingsTable, RunAsService)
        strExportDirectory = strExportDirectory & "\export"
        CreateDirectories(strExportDirectory)
        Return strExportDirectory
    End Function

    ''' <summary>
    ''' Shared variant of GetClientFolder plus "\export". Settings are read through
    ''' GetSettingsFromDataTable, where app config wins, and there is no curPath fallback for the
    ''' root. The parts are joined with no separators, so root "D:\Files\", partner "P\",
    ''' application "A\" and client "C" give "D:\Files\P\A\C\export".
    ''' </summary>
    Public Shared Function GetSharedClientFilesFolder(ByVal SettingsTable As DataTable) As String
        Dim rootDirectory As String = GetSettingsFromDataTable(SettingsTable, "root_client_files_directory")
        Dim partnerDirectory As String = GetSettingsFromDataTable(SettingsTable, "partner_directory")
        Dim applicationDirectory As String = GetSettingsFromDataTable(SettingsTable, "application_directory")
        Dim clientDirectory As String = GetSettingsFromDataTable(SettingsTable, "client_directory")
        Dim strPath As String = rootDirectory & partnerDirectory & applicationDirectory & clientDirectory
        strPath = strPath & "\export"
        CreateDirectories(strPath)
        Return strPath
    End Function

    ''' <summary>
    ''' Assigns the given table and run mode to objSettings before reading. This changes what later
    ''' SendMail and RunExe calls see. curPath is passed as a second argument when reading the root
    ''' key. The four parts are concatenated without separators, and the folder is not created here.
    ''' </summary>
    Public Function GetClientFolder(ByVal RootDirectoryKey As String, ByVal SettingsTable As DataTable, Optional ByVal RunAsService As Boolean = True) As String
        objSettings.SettingTable = SettingsTable
        objSettings.RunAsService = RunAsService
        Dim rootDirectory As String = objSettings.GetSettings(RootDirectoryKey, curPath)
        Dim partnerDirectory As String = objSettings.GetSettings("partner_directory")
        Dim applicationDirectory As String = objSettings.GetSettings("application_directory")
        Dim clientDirectory As String = objSettings.GetSettings("client_directory")
        Dim strPath As String = rootDirectory & partnerDirectory & applicationDirectory & clientDirectory
        Return strPath
    End Function

    ''' <summary>
    ''' Returns "&lt;client folder&gt;\export\&lt;name&gt;.&lt;ext&gt;" and creates the folder. A
    ''' static name is reused, so later writes replace the file. Otherwise a timestamp is appended:
    ''' year, day, unpadded month, then "--", hours, minutes, seconds and ten-thousandths of a
    ''' second. Two calls within the same tenth of a millisecond get the same name. RemoveSpaces
    ''' applies only to static names.
    ''' </summary>
    Private Function GetFileFullName(ByVal FilePrefix As String, ByVal RootDirectoryKey As String, ByVal FileExtension As String, ByVal SettingsTable As DataTable, Optional ByVal IsStaticFile As Boolean = False, Optional ByVal RunAsService As Boolean = True, Optional ByVal RemoveSpaces As Boolean = False) As String
        Dim strDirectory As String = GetClientFolder(RootDirectoryKey, SettingsTable, RunAsService)
        Dim strExtFile As String
        strDirectory = strDirectory & "\export"
        CreateDirectories(strDirectory)
        If IsStaticFile Then
            If RemoveSpaces Then FilePrefix = FilePrefix.Replace(" ", "")
            strExtFile = strDirectory & "\" & FilePrefix & "." & FileExtension
        Else
            strExtFile = strDirectory & "\" & FilePrefix & "_" & DateTime.Now.ToString("yyyy-dd-M--HH-mm-ss-ffff") & "." & FileExtension
        End If
        Return strExtFile
    End Function

    ''' <summary>
    ''' An empty path is skipped. Directory.CreateDirectory also creates any missing parent folders.
    ''' </summary>
    Private Shared Sub CreateDirectories(ByVal strDirectory As String)
        If strDirectory <> "" Then
            If Not Directory.Exists(strDirectory) Then
                Directory.CreateDirectory(strDirectory)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends XML with the given HTTP method and returns the response body. TLS 1.0 to 1.2 are
    ''' enabled process-wide as in SendJson. When a settings table is given, both timeouts come from
    ''' settings in milliseconds and default to 300000 (5 minutes) when blank. The setting text is
    ''' converted to Integer implicitly, so a non-numeric value fails here.
    ''' </summary>
    Public Shared Function SendXML(ByVal url As String, ByVal XMLContent As String, ByVal httpMethod As String, Optional ByVal SettingTable As DataTable = Nothing) As String
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12
        Dim objRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
        objRequest.Method = httpMethod

        objRequest.Accept = "application/xml"
        objRequest.ContentType = "application/xml"

        Dim encoding As New UTF8Encoding()
        Dim byteData() As Byte = encoding.GetBytes(XMLContent)
        objRequest.ContentLength = byteData.Length

        If Not SettingTable Is Nothing Then
            objRequest.Timeout = IIf(GetSettingsFromDataTable(SettingTable, "desktop_request_timeout") = "", 300000, GetSettingsFromDataTable(SettingTable, "desktop_request_timeout"))
            objRequest.ReadWriteTimeout = IIf(GetSettingsFromDataTable(SettingTable, "desktop_request_write_timeout") = "", 300000, GetSettingsFromDataTable(SettingTable, "desktop_request_write_timeout"))
        End If

        ' Only POST writes the body. ContentLength is still set from the content for other
        ' methods.
        If httpMethod = "POST" Then
            Using postStream As Stream = objRequest.GetRequestStream()
                postStream.Write(byteData, 0, byteData.Length)
            End Using
        End If

        ' A non-success status makes GetResponse throw WebException. The caller gets no partial
        ' body.
        Using response As Net.HttpWebResponse = objRequest.GetResponse()
            Dim sr As New System.IO.StreamReader(response.GetResponseStream())
            Dim xmlRes As String = sr.ReadToEnd()
            sr.Close()
            Return xmlRes
        End Using
    End Function

    ''' <summary>
    ''' Reports an export result to the response URL in the signalr_export_response_url setting. On
    ''' success the exported file is read as UTF-8 and sent as FileContent; on failure no content is
    ''' sent. The task log id, client id and caller's debug text are taken from settings and
    ''' arguments, and the response object is serialized to XML and POSTed.
    ''' </summary>
    Public Shared Sub SendResponseToServer(ByVal filePath As String, ByVal IsSuccess As Boolean, ByVal SettingTable As Data.DataTable, ByRef DebugMessage As String)
        Dim Response As New RemoteResponse

        If IsSuccess Then
            Response.Result = RemoteResponse.ResultType.ExportResponse_Success
            Response.FileContent = File.ReadAllText(filePath, Encoding.UTF8)
        Else
            Response.Result = RemoteResponse.ResultType.ExportResponse_Failure
        End If
        Response.TaskLogId = GetSettingsFromDataTable(SettingTable, "tasklogid")
        Response.ClientId = GetSettingsFromDataTable(SettingTable, "clientid")
        Response.LogDetails = DebugMessage

        Dim serializer As New Xml.Serialization.XmlSerializer(Response.GetType)
        Dim writer As New ExtentedStringWriter(System.Text.Encoding.UTF8)
        serializer.Serialize(writer, Response)
        Dim responseXml As String = writer.ToString
        Dim responseUrl As String = GPCommon.Main.GetSettingsFromDataTable(SettingTable, "signalr_export_response_url")
        ' DebugMessage is ByRef and gets the target URL before sending. The caller therefore keeps
        ' this note even when SendXML throws.
        DebugMessage = DebugMessage & " Sending response to: " & responseUrl
        GPCommon.Main.SendXML(responseUrl, responseXml, "POST", SettingTable)
    End Sub

    ''' <summary>
    ''' Writes the table to "&lt;base directory&gt;&lt;TaskName&gt;_&lt;timestamp&gt;.csv" and
    ''' returns that path. A fresh Main is used, so no caller's objSettings is touched. The defaults
    ''' apply: service mode, and encoding from the encoding-out setting.
    ''' </summary>
    Public Shared Function SaveDataTableToCSV(ByVal table As DataTable, ByVal TaskName As String, ByVal settingsTbl As DataTable) As String
        Dim Main As New Main
        Dim OutputCSVfile As String = System.AppDomain.CurrentDomain.BaseDirectory & TaskName & "_" & DateTime.Now.ToString("yyyy-dd-M--HH-mm-ss-ffff") & ".csv"
        Main.DataTableToCSV(table, OutputCSVfile, settingsTbl)
        Return OutputCSVfile
    End Function

    ''' <summary>
    ''' Writes a header line of raw column names, then one line per row. Values are cleaned and
    ''' quoted as needed. The table and run mode are stored in objSettings first, so the delim and
    ''' encoding-out settings are read from this table. If a row fails, its values are logged and
    ''' the row is left out; the file continues.
    ''' </summary>
    Public Sub DataTableToCSV(ByVal table As DataTable, ByVal filename As String, ByVal SettingsTable As DataTable, Optional ByVal RunAsService As Boolean = True, Optional ByVal EncodeUTF8 As Boolean = False)
        objSettings.SettingTable = SettingsTable
        objSettings.RunAsService = RunAsService
        Dim writer As StreamWriter
        ' The delim setting holds a character code, not the character. The default "44" is a
        ' comma, and "59" would give a semicolon. A non-numeric value fails in Chr.
        Dim strDelim As String = IIf(objSettings.GetSettings("delim") = "", "44", objSettings.GetSettings("delim"))
        ' The UTF-8 flag wins over encoding-out. Encoding.UTF8 writes a byte order mark. Without
        ' either, Encoding.Default gives the system's ANSI code page. Otherwise encoding-out is
        ' passed to Encoding.GetEncoding as a name, such as "utf-8".
        If EncodeUTF8 Then
            writer = New StreamWriter(filename, False, System.Text.Encoding.UTF8)
        Else
            If objSettings.GetSettings("encoding-out") = "" Then
                writer = New StreamWriter(filename, False, System.Text.Encoding.Default)
            Else
                writer = New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(objSettings.GetSettings("encoding-out")))
            End If
        End If
        ' The separator starts empty and becomes the delimiter after the first field, so no line
        ' starts with a delimiter.
        Dim coma As String = ""
        Dim stOutput As New StringBuilder()

        For Each field As DataColumn In table.Columns
            stOutput.Append(coma).Append(field.ColumnName)
            coma = Chr(strDelim)
        Next

        writer.WriteLine(stOutput.ToString())
        For Each row As DataRow In table.Rows
            Try
                coma = ""
                stOutput = New StringBuilder()
                For Each field As DataColumn In table.Columns
                    Dim strExport As String = ""
                    ' A DBNull cell is written as an empty field.
                    If Not IsDBNull(row(field.ColumnName)) Then strExport = row(field.ColumnName).ToString
                    ' Now replace all row delimiters (CrLf, Cr, Lf) with a single space
                    If strExport.IndexOf(Environment.NewLine) > -1 Then strExport = strExport.Replace(Environment.NewLine, "")
                    ' Line breaks are removed rather than replaced, so "A" CR LF "B" is written as
                    ' "AB". The file then keeps exactly one physical line per row.
                    If strExport.IndexOf(ControlChars.Lf) > -1 Or strExport.IndexOf(ControlChars.Cr) > -1 Then strExport = strExport.Replace(vbLf, "").Replace(vbCr, "")
                    ' then replace all quote marks (") with two succesive quotes, put the resulting string
                    ' inside a pair of quotes
                    If strExport.IndexOf(Chr(34)) > -1 Then
                        strExport = strExport.Replace(Chr(34), Chr(34) & Chr(34))
                        strExport = Chr(34) & strExport & Chr(34)
                    ElseIf strExport.IndexOf(Chr(strDelim)) > -1 Then
                        strExport = Chr(34) & strExport & Chr(34)
                    End If
                    stOutput.Append(coma).Append(strExport)
                    coma = Chr(strDelim)
                Next
                writer.WriteLine(stOutput.ToString())
            Catch ex As Exception
                Dim itemAsString As String = ""
                For Each item In row.ItemArray
                    itemAsString = itemAsString & vbCrLf & item.ToString
                Next
                GPLogger.WriteErrorLog("exception while writing row" & vbCrLf & itemAsString)
            End Try
        Next
        If Not writer Is Nothing Then writer.Close()

    End Sub

    ''' <summary>
    ''' Looks up a setting in a fixed order. A non-empty app config value is returned as stored.
    ''' Otherwise the table is searched on its "key" column, and a found value has CR LF pairs
    ''' removed and is trimmed. A key that exists with DBNull gives "" rather than the default.
    ''' sDefaultValue is used only when the key is in neither place.
    ''' </summary>
    Public Shared Function GetSettingsFromDataTable(ByVal SettingTable As DataTable, ByVal sKey As String, Optional ByVal sDefaultValue As String = "") As String
        Dim sValue As String = ""
        If Not ConfigurationSettings.AppSettings.Get(sKey) = "" Then
            sValue = ConfigurationSettings.AppSettings.Get(sKey)
        Else
            ' Find works on the view sorted by key. Matching follows the table's CaseSensitive
            ' flag, which is False for a new DataTable.
            Dim view As DataView = New DataView(SettingTable, "", "key", DataViewRowState.CurrentRows)
            Dim idx As Int32 = view.Find(sKey)
            If idx > -1 Then
                If Not IsDBNull(view(idx).Item("value")) Then
                    sValue = view(idx).Item("value").Replace(vbCrLf, "").Trim
                Else
                    sValue = ""
                End If
            Else
                sValue = sDefaultValue
            End If
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' An existing key is updated through the view with CR LF pairs removed and the value trimmed;
    ''' that row is not committed. A new key is added by position, so the table's first two columns
    ''' must be key then value. The new row is stored untrimmed and committed with AcceptChanges.
    ''' </summary>
    Public Shared Sub SaveSettingsToDataTable(ByVal SettingTable As DataTable, ByVal sKey As String, ByVal sValue As String)
        Dim view As DataView = New DataView(SettingTable, "", "key", DataViewRowState.CurrentRows)
        Dim idx As Int32 = view.Find(sKey)
        If idx > -1 Then
            view(idx).Item("value") = sValue.Replace(vbCrLf, "").Trim
        Else
            SettingTable.Rows.Add(sKey, sValue)
            SettingTable.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Reduces mapping rows to a target/source table. A fixed name beats a custom name on both
    ''' sides. SourceConstValue is used only when both source names are empty. Example:
    ''' TargetFixedName "Qty" with SourceCustomName "Amount" gives target "Qty" and source "Amount".
    ''' A row with no target still adds a row, with its target left unset.
    ''' </summary>
    Public Shared Function GetMappingSourceTarget(ByVal dtNewMapping As DataTable) As DataTable
        Dim dtOldMapping As New DataTable("mapping")
        dtOldMapping.Columns.Add("target")
        dtOldMapping.Columns.Add("source")

        Dim strTarget, strSource As String
        For Each rowNewMapping As DataRow In dtNewMapping.Rows
            strTarget = Nothing
            strSource = Nothing
            If rowNewMapping.Item("TargetCustomName") <> "" Or rowNewMapping.Item("TargetFixedName") <> "" Then
                If rowNewMapping.Item("TargetFixedName") <> "" Then
                    strTarget = rowNewMapping.Item("TargetFixedName")
                Else
                    strTarget = rowNewMapping.Item("TargetCustomName")
                End If
            End If
            If rowNewMapping.Item("SourceFixedName") <> "" Or rowNewMapping.Item("SourceCustomName") <> "" Then
                If rowNewMapping.Item("SourceFixedName") <> "" Then
                    strSource = rowNewMapping.Item("SourceFixedName")
                Else
                    strSource = rowNewMapping.Item("SourceCustomName")
                End If
            ElseIf rowNewMapping.Item("SourceConstValue") <> "" Then
                strSource = rowNewMapping.Item("SourceConstValue")
            End If

            Dim rowOldMapping As DataRow = dtOldMapping.NewRow
            rowOldMapping.Item("target") = strTarget
            rowOldMapping.Item("source") = strSource
            dtOldMapping.Rows.Add(rowOldMapping)
        Next
        dtOldMapping.AcceptChanges()
        Return dtOldMapping
    End Function

    ''' <summary>
    ''' Logs the target type and the number of mapping rows, then builds a single object. The return
    ''' type is undeclared, so the result comes back as Object.
    ''' </summary>
    Public Shared Function PopulateMappedSingleObject(ByVal DataSourceRow As DataRow, ByVal MappingTable As DataTable, ByVal TargetObjectType As Type, Optional ByVal HardCodedValues As Hashtable = Nothing, Optional ByRef DebugLog As String = "")
        GPLogger.WriteDebugLog("entered PopulateMappedSingleObject target object type : " & TargetObjectType.Name & " number of mapping rows: " & MappingTable.Rows.Count.ToString)
        Return MapSourceRowToTargetRow(DataSourceRow, MappingTable, TargetObjectType, HardCodedValues, DebugLog)
    End Function


    ''' <summary>
    ''' Builds one mapped object per source row, in row order. The array grows by one with ReDim
    ''' Preserve on each row. A table with no rows returns Nothing, not an empty array.
    ''' </summary>
    Public Shared Function PopulateMappedArrayObjects(ByVal DataSourceTable As DataTable, ByVal MappingTable As DataTable, ByVal TargetObjectType As Type, Optional ByVal HardCodedValues As Hashtable = Nothing, Optional ByRef DebugLog As String = "") As Object()
        Dim objArrayIndex As Integer = 0
        Dim objArrayResult() As Object
        For Each DataSourceRow As DataRow In DataSourceTable.Rows
            Dim objResult As Object = MapSourceRowToTargetRow(DataSourceRow, MappingTable, TargetObjectType, HardCodedValues, DebugLog)
            objArrayIndex = objArrayIndex + 1
            ReDim Preserve objArrayResult(objArrayIndex - 1)
            objArrayResult(objArrayIndex - 1) = objResult
        Next
        Return objArrayResult
    End Function

    ''' <summary>
    ''' Creates the target type through its parameterless constructor. Each mapping row then sets
    ''' one field: the source is evaluated as a DataColumn expression against the row, so it can be
    ''' a column name or a quoted constant. Hard-coded values are applied afterwards and override
    ''' mapped values for the same field. Exceptions from InsertValueToObjectField stop the whole
    ''' object.
    ''' </summary>
    Private Shared Function MapSourceRowToTargetRow(ByVal DataSourceRow As DataRow, ByVal MappingTable As DataTable, ByVal TargetObjectType As Type, Optional ByVal HardCodedValues As Hashtable = Nothing, Optional ByRef DebugLog As String = "")
        GPLogger.WriteInfoLog("Creating object instance: " & TargetObjectType.Name)
        Dim objResult As Object = Activator.CreateInstance(TargetObjectType)

        For Each mappingRow As DataRow In MappingTable.Rows
            Dim ValueTarget As String = mappingRow("target").ToString
            Dim ValueSource As Object = mappingRow("source")

            GPLogger.WriteDebugLog("Mapping field to value.. Field: " & ValueTarget & " Value: " & ValueSource.ToString)

            ValueSource = GetValFromRowOrExpression(ValueSource, DataSourceRow, DebugLog)
            InsertValueToObjectField(objResult, TargetObjectType, ValueTarget, ValueSource, DebugLog)
        Next
        'set any hardcoded values (if there are any)
        If Not HardCodedValues Is Nothing Then
            For Each FieldName As String In HardCodedValues.Keys
                InsertValueToObjectField(objResult, TargetObjectType, FieldName, HardCodedValues(FieldName), DebugLog)
            Next
        End If

        Return objResult
    End Function


    ''' <summary>
    ''' Sets a value on an object by a dotted property path. Each segment before the last is walked:
    ''' a null class property is given a new instance, and for a collection only the first element
    ''' is used, created and added if the collection is empty. Example: "Lines.ItemCode" on an
    ''' object whose Lines list is empty adds one new element and sets its ItemCode. The last
    ''' segment receives the converted value.
    ''' </summary>
    Public Shared Sub InsertValueToObjectField(ByVal TargetObject As Object, ByVal TargetObjectType As Type, ByVal FieldName As String, ByVal FieldValue As Object, Optional ByRef DebugLog As String = "")
        Try
            While FieldName.Contains(".")
                Dim PropertyClassName As String = FieldName.Substring(0, FieldName.IndexOf("."))
                Dim objProperty = TargetObjectType.GetProperty(PropertyClassName)
                GPLogger.WriteDebugLog("Property name : " + objProperty.Name, DebugLog)
                GPLogger.WriteDebugLog("Property Type : " + objProperty.PropertyType.Name, DebugLog)
                If objProperty.PropertyType.IsClass Then
                    GPLogger.WriteDebugLog("Property : " + objProperty.Name + " is a class", DebugLog)
                    If objProperty.GetValue(TargetObject, Nothing) Is Nothing Then
                        Dim targetChildObject = Activator.CreateInstance(objProperty.PropertyType)
                        objProperty.SetValue(TargetObject, targetChildObject, Nothing)
                        TargetObject = targetChildObject
                    Else
                        TargetObject = objProperty.GetValue(TargetObject, Nothing)
                    End If

                    If IsGenericList(objProperty.PropertyType) Then
                        GPLogger.WriteDebugLog("Property : " + objProperty.Name + " is a list", DebugLog)
                        Dim targetList = CType(TargetObject, System.Collections.IList)
                        ' Finds the list's element type with TypeSystem so that an element can be
                        ' created for an empty list.
                        Dim listElementType = TypeSystem.GetElementType(targetList.GetType)
                        If targetList.Count = 0 Then
                            TargetObject = Activator.CreateInstance(listElementType)
                            targetList.Add(TargetObject)
                        Else
                            TargetObject = targetList.Item(0)
                        End If
                    End If
                    TargetObjectType = TargetObject.GetType
                End If

                ' Drops the segment just walked: "A.B.C" becomes "B.C", then "C".
                FieldName = FieldName.Substring(FieldName.IndexOf(".") + 1, FieldName.Length - FieldName.IndexOf(".") - 1)
            End While


            ' GetProperty returns Nothing for an unknown name. The explicit throw below is then
            ' wrapped by the catch with the object type and the remaining field name.
            Dim fieldProperty = TargetObjectType.GetProperty(FieldName)

            If fieldProperty Is Nothing Then
                Throw New Exception("Could not find such field : " & FieldName)
            End If

            Dim fieldType As Type

            ' A generic property type is unwrapped with Nullable.GetUnderlyingType, so Integer? is
            ' converted as Integer. A generic type that is not Nullable gets Nothing here, and the
            ' next step ends in the wrapped exception.
            If fieldProperty.PropertyType.IsGenericType Then
                ' type is a generic, probably Nullable
                fieldType = Nullable.GetUnderlyingType(fieldProperty.PropertyType)
            Else
                fieldType = fieldProperty.PropertyType
            End If

            ' Enum.Parse accepts the member name, matched case-sensitively, or its numeric text.
            ' Both "Active" and "1" work for a member Active = 1.
            If fieldType.IsEnum Then
                GPLogger.WriteDebugLog("Updating Enum value : " & FieldValue, DebugLog)
                FieldValue = [Enum].Parse(fieldType, CStr(FieldValue))
                FieldValue = Convert.ChangeType(FieldValue, fieldType)
            ElseIf fieldType.Name = "Guid" Then
                GPLogger.WriteDebugLog("Updating GUID value : " & FieldValue, DebugLog)
                FieldValue = System.Guid.Parse(CStr(FieldValue))
            Else
                GPLogger.WriteDebugLog("Updating Object value : " & FieldValue, DebugLog)
                ' Convert.ChangeType uses the current culture. Text such as "1.5" converts to a
                ' Double differently depending on the machine's decimal separator.
                FieldValue = Convert.ChangeType(FieldValue, fieldType)
            End If


            ' Nothing and values whose text is empty are not written. Mapping cannot clear a
            ' property; it keeps whatever value it already had.
            If Not FieldValue Is Nothing AndAlso Not FieldValue.ToString = "" Then
                fieldProperty.SetValue(TargetObject, FieldValue, Nothing)
            End If

        Catch ex As Exception
            ' Every failure is rethrown with the original exception inside. The message names the
            ' type and field name reached when the failure happened, which for a dotted path may
            ' be a nested type and segment.
            Throw New Exception("Exception while trying to update field. Target Object: " & TargetObjectType.ToString & " Field Name: " & FieldName & " Field Value: " & FieldValue, ex)
        End Try
    End Sub

    'The IsGenericList method checks the type of the custom type defined:
    Public Shared Function IsGenericList(ByVal type As Type) As Boolean
        ' True when the type implements any ICollection(Of T). This includes List(Of T), arrays
        ' and dictionaries.
        If type Is Nothing Then
            Throw New ArgumentNullException("type")
        End If

        ' GetInterfaces does not list the type itself. A property declared as exactly
        ' ICollection(Of T) returns False, while IList(Of T) returns True because it inherits
        ' ICollection(Of T).
        For Each intType As Type In type.GetInterfaces()
            If intType.IsGenericType Then
                If intType.GetGenericTypeDefinition() = GetType(ICollection(Of )) Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Same name rules as GetMappingSourceTarget, plus flags. is_custom is "1" when the target came
    ''' from the custom name. is_const is "1" when the source is the constant value. data_type comes
    ''' from the matching DataTypeId column when the mapping table has one. new_col_name comes from
    ''' TargetObject_ColumnName, trimmed. Flags otherwise hold "".
    ''' </summary>
    Public Shared Function GetOldSourceValueTable(ByVal dtNewMapping As DataTable) As DataTable
        Dim dtOldMapping As New DataTable("mapping")
        dtOldMapping.Columns.Add("target")
        dtOldMapping.Columns.Add("source")
        dtOldMapping.Columns.Add("is_custom")
        dtOldMapping.Columns.Add("is_const")
        dtOldMapping.Columns.Add("data_type")
        dtOldMapping.Columns.Add("new_col_name")

        Dim strTarget, strSource As String
        For Each rowNewMapping As DataRow In dtNewMapping.Rows
            Dim strIsCustom, strIsConst, strDataTypeId As String
            strIsCustom = ""
            strIsConst = ""
            strDataTypeId = ""
            strTarget = Nothing
            strSource = Nothing
            If rowNewMapping.Item("TargetCustomName") <> "" Or rowNewMapping.Item("TargetFixedName") <> "" Then
                If rowNewMapping.Item("TargetFixedName") <> "" Then
                    strTarget = rowNewMapping.Item("TargetFixedName")
                    If rowNewMapping.Table.Columns.Contains("TargetFixedDataTypeId") Then strDataTypeId = rowNewMapping.Item("TargetFixedDataTypeId")
                Else
                    strTarget = rowNewMapping.Item("TargetCustomName")
                    strIsCustom = "1"
                    If rowNewMapping.Table.Columns.Contains("TargetCustomDataTypeId") Then strDataTypeId = rowNewMapping.Item("TargetCustomDataTypeId")
                End If
            End If
            If rowNewMapping.Item("SourceFixedName") <> "" Or rowNewMapping.Item("SourceCustomName") <> "" Then
                If rowNewMapping.Item("SourceFixedName") <> "" Then
                    strSource = rowNewMapping.Item("SourceFixedName")
                Else
                    strSource = rowNewMapping.Item("SourceCustomName")
                End If
            ElseIf rowNewMapping.Item("SourceConstValue") <> "" Then
                strSource = rowNewMapping.Item("SourceConstValue")
                strIsConst = "1"
            End If

            Dim rowOldMapping As DataRow = dtOldMapping.NewRow
            rowOldMapping.Item("target") = strTarget
            rowOldMapping.Item("source") = strSource
            rowOldMapping.Item("is_custom") = strIsCustom
            rowOldMapping.Item("is_const") = strIsConst
            rowOldMapping.Item("data_type") = strDataTypeId
            If rowNewMapping.Table.Columns.Contains("TargetObject_ColumnName") Then
                rowOldMapping.Item("new_col_name") = rowNewMapping.Item("TargetObject_ColumnName").ToString.Trim
            Else
                rowOldMapping.Item("new_col_name") = ""
            End If
            dtOldMapping.Rows.Add(rowOldMapping)
        Next
        dtOldMapping.AcceptChanges()
        Return dtOldMapping
    End Function

    ''' <summary>
    ''' Returns the header column names of an exported CSV in the shared export folder, which is
    ''' created by GetSharedClientFilesFolder. The file is named after the loop_over_table setting,
    ''' or after the task name when that setting is empty, with all spaces removed. Example: task
    ''' "Sales Orders" looks for "SalesOrders.csv". A missing file gives an empty list.
    ''' </summary>
    Public Shared Function GetSourceFieldsFromCSV(ByVal TaskId As Integer, ByVal TaskName As String, ByVal SettingsTable As DataTable) As List(Of String)
        Dim lstSourceFields As New List(Of String)

        Dim ExportedFile As String

        Dim Loop_over_table As String = GetSettingsFromDataTable(SettingsTable, "loop_over_table")
        Loop_over_table = Loop_over_table.Trim.Replace(" ", "")
        If Loop_over_table <> "" Then
            ExportedFile = GetSharedClientFilesFolder(SettingsTable) + "\" + Loop_over_table + ".csv"
        Else
            'check if file name same as task name exist
            ExportedFile = TaskName.Trim.Replace(" ", "")
            ExportedFile = GetSharedClientFilesFolder(SettingsTable) + "\" + ExportedFile + ".csv"
        End If

        If File.Exists(ExportedFile) Then
            ' Reads the file with the comma delimiter and double-quote qualifier, using the first
            ' row as headers.
            Dim tbl As DataTable = ReadUTF8FileDelim(ExportedFile)
            For Each col As DataColumn In tbl.Columns
                lstSourceFields.Add(col.ColumnName)
            Next
        End If

        Return lstSourceFields
    End Function

    '''<Summary>
    '''This function removes duplicate rows. The key variable contains a string identifying the key field in the data table.  If the source data is not already sorted
    '''the orderby variable should contain a string that will sort it appropriately.
    '''</Summary>
    Public Shared Sub RemoveDuplicates(ByRef tbl As DataTable, ByVal key As String,
        Optional ByVal orderby As String = "")
        ' Keeps one row per key combination and marks that kept row with duplicates "Y" when later
        ' rows repeat its key. Key columns are separated by commas without spaces, because the
        ' names are split on "," as they are. Rows are visited in the orderby order when one is
        ' given, so that order decides which row survives. The caller's variable is replaced by a
        ' new table that has an extra duplicates column.
        Try
            GPLogger.WriteInfoLog("Current rows number: " & tbl.Rows.Count)
            GPLogger.WriteInfoLog("Start Removing duplicates...")
            Dim temp As DataTable
            Dim view As DataView
            temp = tbl.Clone()
            If orderby <> "" Then
                Dim orderedView As New DataView(tbl, "", orderby, DataViewRowState.CurrentRows)
                tbl = orderedView.ToTable()
            End If
            view = New DataView(temp, "", key, DataViewRowState.CurrentRows)
            If Not temp.Columns.Contains("duplicates") Then
                temp.Columns.Add("duplicates")
            End If

            For Each row As DataRow In tbl.Rows
                'generate an array containing the key column values of the current row
                Dim keyValues() As String = key.Split(",")
                ' Key values are compared as strings. DBNull becomes "", so a null key and an
                ' empty key count as the same key.
                Dim tmpValues(keyValues.Length - 1) As String
                For i As Integer = 0 To keyValues.Length - 1
                    If Not IsDBNull(row(keyValues(i))) Then
                        tmpValues(i) = row(keyValues(i))
                    Else
                        tmpValues(i) = ""
                    End If
                Next
                ' The view is sorted on the key columns of temp and updates as rows are added.
                ' Find therefore sees every row kept so far.
                Dim index As Integer = view.Find(tmpValues) 'create an index for the row (-1 if the row doesnot exist)
                If index = -1 Then 'row does not exist in the temporary table
                    Dim newRow As DataRow = temp.Rows.Add() 'create a new row in the temporary table
                    For Each col As DataColumn In tbl.Columns
                        ' Only writable columns are copied. Read-only columns, such as computed
                        ' ones, keep whatever value the new row gets on its own.
                        If Not col.ReadOnly Then newRow(col.ColumnName) = row(col.ColumnName) 'copy the column 
                    Next
                Else 'row is already there
                    view(index).Item("duplicates") = "Y"
                End If
            Next
            tbl = temp 'actualy remove the duplicates
            GPLogger.WriteInfoLog("Current rows number: " & tbl.Rows.Count)
            GPLogger.WriteInfoLog("Finished Removing Duplicates...")
        Catch ex As Exception
            ' On error the duplicates are not removed. If orderby was given, the caller may
            ' already hold the reordered copy.
            GPLogger.WriteErrorLog(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a key from "&lt;base directory&gt;LocalSettings.xml". A missing file is first created
    ''' empty with its schema. An unknown key is added with the given default, the file is rewritten
    ''' and the default is returned. A stored DBNull gives "". Any failure is rethrown wrapped.
    ''' </summary>
    Public Function GetLocalSettings(ByVal sKey As String, Optional ByVal sValue As String = "") As String
        Dim sRet As String = ""
        Try
            Dim FileName As String = curPath & "LocalSettings.xml"
            Dim ds As New DataSet
            Dim dt As New DataTable("settings")
            If Not File.Exists(FileName) Then
                dt.Columns.Add("key")
                dt.Columns.Add("value")
                ds.Tables.Add(dt)
                ' Writing the schema with the empty file means the ReadXml below rebuilds the key
                ' and value columns, even before any row exists.
                ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
            End If
            ds.ReadXml(FileName)
            dt = ds.Tables(0)
            Dim view As DataView = New DataView(dt, "", "key", DataViewRowState.CurrentRows)
            Dim idx As Int32 = view.Find(sKey)
            If idx > -1 Then
                If Not IsDBNull(view(idx).Item("value")) Then
                    sRet = view(idx).Item("value").Replace(vbCrLf, "").Trim
                Else
                    sRet = ""
                End If
            Else
                ' A missing key persists its default, so later calls return the same value without
                ' the caller passing it again.
                Dim row As DataRow = dt.NewRow
                row.Item("key") = sKey
                row.Item("value") = sValue
                sRet = sValue
                dt.Rows.Add(row)
                dt.AcceptChanges()
                ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
            End If

        Catch ex As Exception
            Throw New Exception("LocalSettings.xml IS DEFECTED!!", ex)
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Returns the column named sKey from the first row of the first table in "&lt;base
    ''' directory&gt;ClientIdentitySettings.xml". A missing file, table, row or column ends in the
    ''' wrapped exception.
    ''' </summary>
    Public Function GetClientIdentitySettings(ByVal sKey As String) As String
        Dim sRet As String = ""
        Try
            Dim FileName As String = curPath & "ClientIdentitySettings.xml"
            Dim ds As New DataSet
            Dim dt As New DataTable
            ds.ReadXml(FileName)
            dt = ds.Tables(0)
            sRet = dt.Rows(0).Item(sKey)
        Catch ex As Exception
            Throw New Exception("ClientIdentitySettings.xml IS DEFECTED!!", ex)
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' For the given target key will return the mapped source field (or const string value) or a default
    ''' in case of there is no mapping to the target
    ''' </summary>
    ''' <param name="MappingTable"></param>
    ''' <param name="DataSourceRow"></param>
    ''' <param name="sKeyTarget"></param>
    ''' <returns></returns>
    Public Shared Function GetSourceValueFromRow(ByVal MappingTable As DataTable, ByVal DataSourceRow As DataRow, ByVal sKeyTarget As String, Optional ByVal DefaultSourceColumn As String = "", Optional ByVal DefaultSourceValue As String = "") As String
        ' Resolves a value for a target field in steps. First the source column mapped to the
        ' target is found, falling back to DefaultSourceColumn. Then that column is read from the
        ' row, trimmed and stripped of CR LF pairs. DefaultSourceValue is used when the value is
        ' empty or DBNull, or when no column was resolved. Example: target "Phone" mapped to "Tel"
        ' with Tel " 555 " gives "555", and an empty Tel gives DefaultSourceValue.
        Dim ValueTarget As String = Nothing

        'if we did not define a default value, then make sure the column exist
        If DefaultSourceValue = "" Then
            ' Without a default value, the row must contain either a column named after the target
            ' or the default source column. If neither exists, it throws before any lookup.
            If Not DataSourceRow.Table.Columns.Contains(sKeyTarget) And Not DataSourceRow.Table.Columns.Contains(DefaultSourceColumn) Then
                Throw New Exception("GetSourceValueFromRow:  Both columns do not exist: Default Mapping : " & sKeyTarget & " , Default Source : " & DefaultSourceColumn)
            End If
        End If

        'try get mapping for target field
        Dim view As New DataView(MappingTable, "", "target", DataViewRowState.CurrentRows)
        ' Sets CaseSensitive False on the caller's mapping table, not only on the view. The change
        ' stays, so later lookups on that table also ignore case.
        view.Table.CaseSensitive = False
        Dim idx As Int32 = view.Find(sKeyTarget)
        If idx > -1 Then
            If Not IsDBNull(view(idx).Item("source")) Then
                ValueTarget = view(idx).Item("source").Replace(vbCrLf, "").Trim
            Else
                'there is a target mapping but it has no source define, store the default source column
                ValueTarget = DefaultSourceColumn
            End If
        Else
            'there is no target mapping store the default source column
            ValueTarget = DefaultSourceColumn
        End If

        ' A mapped source that names a column the row lacks makes DataSourceRow(ValueTarget)
        ' throw.
        If ValueTarget <> "" Then
            'check if the source field mapped to the target field is exists
            If Not IsDBNull(DataSourceRow(ValueTarget)) Then
                ValueTarget = DataSourceRow(ValueTarget).Replace(vbCrLf, "").Trim()
                'if empty data check if a default value exist
                If ValueTarget = "" Then ValueTarget = DefaultSourceValue
            Else
                'there is no source column
                ValueTarget = DefaultSourceValue
            End If
        Else
            'there is no target mapping store the default source value
            ValueTarget = DefaultSourceValue
        End If
        Return ValueTarget
    End Function

    ''' <summary>
    ''' Shows a blocking message box titled "Generic Plugin". It needs an interactive session.
    ''' </summary>
    Public Shared Sub ShowMessage(ByVal str As String)
        MsgBox(str, , "Generic Plugin")
    End Sub

    ''' <summary>
    ''' Resolves a leading "\" against the base directory: "\logs" gives "&lt;base&gt;logs". Each
    ''' leading "." climbs one folder above the base directory. With base "C:\App\bin\", ".\data"
    ''' gives "C:\App\data" and "..\data" gives "C:\data". Any other path is used as given. Unless
    ''' IsFile is set, the folder is created, and creation errors are ignored.
    ''' </summary>
    Public Shared Function GetFileFolderPath(ByVal strPath As String, Optional ByVal IsFile As Boolean = False) As String
        Dim strFullPath As String
        If strPath.IndexOf("\") = 0 Then
            strFullPath = System.AppDomain.CurrentDomain.BaseDirectory + strPath.Substring(1, strPath.Length - 1)
        ElseIf strPath.IndexOf(".") = 0 Then
            Dim strRelativePath As String = strPath
            Dim mainFolder As String = AppDomain.CurrentDomain.BaseDirectory
            mainFolder = mainFolder.Substring(0, mainFolder.Length - 1)
            While strRelativePath.IndexOf(".") = 0
                mainFolder = mainFolder.Substring(0, mainFolder.LastIndexOf("\"))
                strRelativePath = strRelativePath.Substring(1, strRelativePath.Length - 1)
            End While
            strFullPath = mainFolder + strRelativePath
        Else
            strFullPath = strPath
        End If
        Try
            If Not IsFile Then
                If Not System.IO.Directory.Exists(strFullPath) Then
                    System.IO.Directory.CreateDirectory(strFullPath)
                End If
            End If
        Catch ex As Exception
        End Try
        Return strFullPath
    End Function
    ''' <summary>
    ''' Sends mail using the settings held in objSettings. A table must have been assigned
    ''' beforehand, through SettingTable or an earlier GetClientFolder or DataTableToCSV. smtp_user
    ''' and smtp_pass are stored as Base64 of UTF-8 text, and smtp_port is converted from text.
    ''' strfileName must be an array; pass an empty one for no attachments. Send errors reach the
    ''' caller.
    ''' </summary>
    Public Sub SendMail(ByVal strTO As String, ByVal subject As String, ByVal body As String, ByVal strfileName() As String)
        Dim smtpFrom As String = objSettings.GetSettings("smtp_from")
        Dim Mail As New System.Net.Mail.MailMessage(smtpFrom, strTO, subject, body)
        ' The From address is smtp_from, but its display name is the recipient's address. Replies
        ' go to the recipient.
        Mail.From = New System.Net.Mail.MailAddress(smtpFrom, strTO)
        Mail.ReplyTo = New System.Net.Mail.MailAddress(strTO, strTO)
        Mail.Sender = New System.Net.Mail.MailAddress(smtpFrom, smtpFrom)
        Dim smtpServer As New System.Net.Mail.SmtpClient(objSettings.GetSettings("smtp_server"))
        smtpServer.UseDefaultCredentials = False
        ' SSL is enabled only when smtp_ssl is exactly "1".
        smtpServer.EnableSsl = IIf(objSettings.GetSettings("smtp_ssl") = "1", True, False)
        smtpServer.Port = objSettings.GetSettings("smtp_port")

        'decode smtp_pass & smtp_user from base64 befor sending e-mail
        Dim smtpUser As String = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(objSettings.GetSettings("smtp_user")))
        Dim smtpPass As String = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(objSettings.GetSettings("smtp_pass")))

        Dim SMTPUserInfo As New System.Net.NetworkCredential(smtpUser, smtpPass)
        smtpServer.Credentials = SMTPUserInfo
        If strfileName.Length > 0 Then
            For Each strAttachFile As String In strfileName
                Dim attachment As System.Net.Mail.Attachment
                attachment = New System.Net.Mail.Attachment(strAttachFile)
                Mail.Attachments.Add(attachment)
            Next
        End If
        smtpServer.Send(Mail)
        Mail.Dispose()
    End Sub
    ''' <summary>
    ''' Starts the program named by run_exe_path, resolved through GetFileFolderPath, with exe_args
    ''' when that setting is set. It does not wait for the program to exit. Errors from starting it
    ''' are swallowed.
    ''' </summary>
    Public Sub RunExe()
        If objSettings.GetSettings("run_exe_path") <> "" Then
            Dim exe_path As String
            exe_path = GetFileFolderPath(objSettings.GetSettings("run_exe_path"))
            GPLogger.WriteDebugLog("running exe : " & exe_path)
            Try
                If objSettings.GetSettings("exe_args") <> "" Then
                    System.Diagnostics.Process.Start(exe_path, objSettings.GetSettings("exe_args"))
                Else
                    System.Diagnostics.Process.Start(exe_path)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the source mapped to a target, cleaned of CR LF pairs and trimmed.
    ''' DefaultSourceField is returned when the table is Nothing, the target is not mapped or its
    ''' source is DBNull. Matching follows the table's CaseSensitive flag, which
    ''' GetSourceValueFromRow may have set to False. Lookup errors are rethrown wrapped with the
    ''' target name.
    ''' </summary>
    Public Shared Function GetMappedSourceByTarget(ByVal TargetField As String, ByVal MappingTable As DataTable, Optional ByVal DefaultSourceField As String = "") As String
        Dim ValueSource As String = DefaultSourceField
        Try
            If Not MappingTable Is Nothing Then
                Dim view As DataView = New DataView(MappingTable, "", "target", DataViewRowState.CurrentRows)
                Dim idx As Int32 = view.Find(TargetField)
                If idx > -1 Then
                    If Not IsDBNull(view(idx).Item("source")) Then
                        ValueSource = view(idx).Item("source").Replace(vbCrLf, "").Trim
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("error while trying to read mapping source field by target field: " & TargetField, ex)
        End Try
        Return ValueSource
    End Function

    ''' <summary>
    ''' Parses a delimited UTF-8 file with GenericParser into a DataTable. The first row gives the
    ''' column names and values are trimmed. The optional filter is a DataView row filter. Sort is
    ''' applied only together with a non-empty filter.
    ''' </summary>
    Public Shared Function ReadUTF8FileDelim(ByVal filename As String, Optional ByVal Delimiter As String = ",", Optional ByVal TextQualifier As String = """", Optional ByVal Filter As String = "", Optional ByVal Sort As String = "") As DataTable
        Dim parser As New GenericParsing.GenericParserAdapter
        parser.SetDataSource(filename, New System.Text.UTF8Encoding)
        parser.ColumnDelimiter = Delimiter
        parser.TrimResults = True
        parser.FirstRowHasHeader = True
        parser.TextQualifier = TextQualifier
        Dim tblCsv As DataTable = parser.GetDataTable()

        If Filter <> "" Then
            Dim view As New DataView(tblCsv, Filter, Sort, DataViewRowState.CurrentRows)
            tblCsv = view.ToTable
        End If

        Return tblCsv
    End Function


    ''' <summary>
    ''' this function is being used as API call to Pepperi.
    ''' pepperi is using the UserName as the ApiToken and the Password as TokenAuth
    ''' </summary>
    ''' <param name="tblSettings"></param>
    ''' <param name="url"></param>
    ''' <param name="jsonContent"></param>
    ''' <param name="httpMethod"></param>
    ''' <param name="ApiToken"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SendJson(ByVal tblSettings As DataTable, ByVal url As String, ByVal jsonContent As String, ByVal httpMethod As String, Optional ByVal ApiToken As String = "", Optional ByVal UserName As String = "", Optional ByVal Password As String = "") As String
        ' Enables TLS 1.0 to 1.2 process-wide, then sends JSON with Basic authentication and
        ' returns the response body as text. A non-success status makes GetResponse throw
        ' WebException to the caller.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12
        Dim objRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
        objRequest.Method = httpMethod
        objRequest.ContentType = "application/json"

        ' Chooses the credentials. A caller-supplied user name is used with the given password.
        ' Otherwise a non-empty token is sent as user "TokenAuth" with the token as password, when
        ' use_api_token is "1"; it defaults to "1" only when the key is absent everywhere.
        ' Otherwise apiuser and apipass come from settings.
        If UserName <> "" Then
        Else
            If GetSettingsFromDataTable(tblSettings, "use_api_token", "1") = "1" And ApiToken <> "" Then
                UserName = "TokenAuth"
                Password = ApiToken
            Else
                UserName = GetSettingsFromDataTable(tblSettings, "apiuser")
                Password = GetSettingsFromDataTable(tblSettings, "apipass")
            End If
        End If

        ' Basic authentication sends "user:password" as Base64 of its UTF-8 bytes in the
        ' Authorization header.
        Dim reqBytes As Byte() = New System.Text.UTF8Encoding().GetBytes(UserName & ":" & Password)
        objRequest.Headers("Authorization") = "Basic " & Convert.ToBase64String(reqBytes)

        Dim encoding As New UTF8Encoding()
        Dim byteData() As Byte = encoding.GetBytes(jsonContent)
        objRequest.ContentLength = byteData.Length
        ' Fixed 5-minute timeout. The desktop timeout settings used by SendXML do not apply here.
        objRequest.Timeout = 300000

        ' Only POST writes the body. GET callers pass an empty string so that ContentLength is 0.
        If httpMethod = "POST" Then
            Using postStream As Stream = objRequest.GetRequestStream()
                postStream.Write(byteData, 0, byteData.Length)
            End Using
        End If

        ' The logs mask the password and the header, but the full response body is logged below.
        GPLogger.WriteDebugLog(objRequest.RequestUri.ToString)
        GPLogger.WriteDebugLog(UserName & ":" & "****")
        GPLogger.WriteDebugLog("Basic ****")
        Using response As Net.HttpWebResponse = objRequest.GetResponse()
            Dim sr As New System.IO.StreamReader(response.GetResponseStream())
            Dim strResult As String = sr.ReadToEnd()
            GPLogger.WriteDebugLog(strResult)
            sr.Close()
            Return strResult
        End Using
    End Function

    ''' <summary>
    ''' Uploads a two-line CSV to the FTP server named in the ftp setting, into ftp_in_folder, under
    ''' a fixed file name. The first line is the account_update_fields setting. The second is
    ''' "&lt;CustomerExId&gt;,&lt;id&gt;,&lt;name&gt;", with the id taken from AccountWrntyID or
    ''' WrntyID and the name from AccountName or Name. Nothing is thrown: progress or the error is
    ''' appended to DebugString.
    ''' </summary>
    Public Shared Sub UpdateCustomerInPepperi(ByVal CustomerExId As String, ByVal CustomerDataRow As DataRow, ByVal SettingTable As DataTable, Optional ByRef DebugString As String = "")
        Dim FTP_Writer As System.Net.FtpWebRequest
        Try
            Dim customerWrntyId As String
            If CustomerDataRow.Table.Columns.Contains("AccountWrntyID") Then
                customerWrntyId = CustomerDataRow.Item("AccountWrntyID")
            ElseIf CustomerDataRow.Table.Columns.Contains("WrntyID") Then
                customerWrntyId = CustomerDataRow.Item("WrntyID")
            Else
                Throw New Exception("missing WrntyID column in XML")
            End If

            Dim customerName As String
            If CustomerDataRow.Table.Columns.Contains("AccountName") Then
                customerName = CustomerDataRow.Item("AccountName")
            ElseIf CustomerDataRow.Table.Columns.Contains("Name") Then
                customerName = CustomerDataRow.Item("Name")
            Else
                Throw New Exception("missing Name column in XML")
            End If

            Dim accountUpdateFields As String = Trim(GetSettingsFromDataTable(SettingTable, "account_update_fields"))
            ' An empty account_update_fields setting skips the upload and only adds a note.
            If accountUpdateFields <> "" Then
                Dim strContent As String = accountUpdateFields & vbCrLf & CustomerExId & "," & customerWrntyId & "," & customerName
                Dim ImportFile As String = "E-S-update_pepperi_id.csv"
                FTP_Writer = System.Net.WebRequest.Create("ftp://" + GetSettingsFromDataTable(SettingTable, "ftp") + "/" + GetSettingsFromDataTable(SettingTable, "ftp_in_folder") + "/" + ImportFile)
                FTP_Writer.Method = System.Net.WebRequestMethods.Ftp.UploadFile
                FTP_Writer.Credentials = New System.Net.NetworkCredential(GetSettingsFromDataTable(SettingTable, "user"), GetSettingsFromDataTable(SettingTable, "pass"))
                Dim encoding As New UTF8Encoding()
                Dim byteData() As Byte = encoding.GetBytes(strContent)
                FTP_Writer.ContentLength = byteData.Length
                Dim requestStream As Stream = FTP_Writer.GetRequestStream()
                requestStream.Write(byteData, 0, byteData.Length)
                requestStream.Close()

                ' GetResponse finishes the upload, and its status description is added to
                ' DebugString.
                Dim FtpWriteResponse As System.Net.FtpWebResponse = FTP_Writer.GetResponse()
                DebugString = DebugString & vbCrLf & "Upload File Completed, status = " & FtpWriteResponse.StatusDescription
                FtpWriteResponse.Close()
            Else
                DebugString = DebugString & vbCrLf & "No header lines found. Did not update customer in Pepperi."
            End If
        Catch ex As Exception
            ' If the failure came before the request was created, FTP_Writer is Nothing and the
            ' logged address is left empty.
            DebugString = DebugString & vbCrLf & "Upload File error , reason = " & If(FTP_Writer Is Nothing, "", FTP_Writer.RequestUri.AbsoluteUri) & vbCrLf & ex.ToString
        End Try
    End Sub

End Class
