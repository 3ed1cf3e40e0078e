' Uploads an exported delimited file to the Pepperi web API in one of two ways, and pushes column
' mappings for the current data type. UploadWithNewApi goes through the Pepperi SDK: it starts a
' bulk upload job for the chosen data type, then waits for that job. UploadWithApi wraps the file
' text in a JSON payload, posts it with SendJson, and then polls a status URL once a second.
' SetMappings builds target/source pairs from a mapping table and from specially named columns of
' curTable, then posts them with SendJson. All three read the same settings through GetSettings
' and share the _ApiToken and URL fields.
#Region "Imports"

Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports Microsoft.VisualBasic
Imports Newtonsoft.Json
Imports GPCommon
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Security
Imports Microsoft.Win32

Imports System.Web
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports Pepperi.SDK
Imports Pepperi.SDK.Model.Fixed
Imports Pepperi.SDK.Contracts
Imports Pepperi.SDK.Endpoints.Fixed
Imports Pepperi.SDK.Helpers
#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Table whose column names SetMappings checks mapping sources against and scans for "##"-style
    ''' mapping columns; it must be set before SetMappings runs.
    ''' </summary>
    Dim curTable As DataTable
    Public CurrentFile As Object
    ''' <summary>
    ''' Set False when UploadWithApi starts and True only when polling sees a final job status, so
    ''' it stays False if the wait runs out.
    ''' </summary>
    Public FinishedUploading As Boolean

    ''' <summary>
    ''' Mapping table used by SetMappings when set; when Nothing, changer.xml is read instead.
    ''' </summary>
    Dim pExportObjecMapping As DataTable
    ''' <summary>
    ''' The upload and status URLs are replaced only by non-empty settings, so a blank setting keeps
    ''' whatever value the field already had.
    ''' </summary>
    Dim pUploadURL As String
    Dim pUploadStatusURL As String
    Dim IfToAddGeneralCategory As Boolean

    ''' <summary>
    ''' Replaced by the trimmed api_token setting each time UploadWithNewApi or SendJson runs and
    ''' the setting is non-blank; otherwise the earlier value is kept.
    ''' </summary>
    Private _ApiToken As String

    Public processStatus As statusCodes

    ''' <summary>
    ''' Returns the path of the debug zip when write_debug_zip_file is "1", otherwise Nothing;
    ''' throws when the finished job's status code is not 3.
    ''' </summary>
    Public Function UploadWithNewApi(ByVal strFileName As String, ByVal strDataType As String) As String

        Dim strFullPath As String
        ' In upload-only or web-service runs the argument is already a full path; otherwise it is
        ' a file name joined to strPath with no separator added.
        If (isOnlyUpload = True Or RunFromWebService = True) Then
            strFullPath = strFileName
        Else
            strFullPath = strPath & strFileName
        End If

        WriteInfoLog("starting to upload data...")

        'read settings:
        Dim baseObjectURI As String = GetSettings("new_api_base_uri", "https://api.pepperi.com/v1.0/")
        Dim consumerKey As String = GetSettings("new_api_consumer_key", "YOUR_CONSUMER_KEY")
        ' The token is taken from settings only when non-blank, so the authenticator below may get
        ' a token set earlier or an empty field.
        If (GetSettings("api_token", "").Trim() <> "") Then
            _ApiToken = GetSettings("api_token", "").Trim()
        End If
        Dim authenticator As New Pepperi.SDK.PrivateAuthentication(consumerKey, _ApiToken)
        Dim logger As New Pepperi.SDK.Helpers.PepperiLogger(Nothing)
        Dim pepperiApi As New Pepperi.SDK.ApiClient(baseObjectURI, authenticator, logger)

        'call the pepperiApi function
        Dim overwriteOption As Pepperi.SDK.Model.Fixed.eOverwriteMethod
        ' Comparison is on the lowercased setting; any other value matches no case and
        ' overwriteOption keeps the enum's default value.
        Select Case GetSettings("overwrite_type", "").ToLower
            Case "full"
                overwriteOption = Pepperi.SDK.Model.Fixed.eOverwriteMethod.full
            Case "selective"
                overwriteOption = Pepperi.SDK.Model.Fixed.eOverwriteMethod.selective
            Case "none"
                overwriteOption = Pepperi.SDK.Model.Fixed.eOverwriteMethod.none
        End Select
        Dim subTypeId As String = GetSettings("sub_type_id", "").ToLower

        Dim encodingType As Encoding
        ' No setting gives Encoding.UTF8; a name other than "utf-8" is resolved by
        ' Encoding.GetEncoding, which throws for an unknown name; "utf-8" gives a UTF8Encoding
        ' built with the default constructor, which does not emit a byte order mark.
        If GetSettings("encoding-out", "") = "" Then
            encodingType = Encoding.UTF8

        ElseIf GetSettings("encoding-out", "").ToLower <> "utf-8" Then
            encodingType = Encoding.GetEncoding(GetSettings("encoding-out", ""))

        Else
            encodingType = New UTF8Encoding
        End If

        Dim logFolderPath As String = Nothing
        If GetSettings("write_debug_zip_file", "") = "1" Then
            ' The zip goes in the application folder and is named after the input file plus a
            ' sortable timestamp, such as name_yyyy-MM-dd_HHmmss.zip. The "T" becomes "_" and the
            ' colons are removed so the name is valid on Windows.
            logFolderPath = AppDomain.CurrentDomain.BaseDirectory & Path.GetFileNameWithoutExtension(strFullPath) & "_" & DateTime.Now.ToString("s").Replace("T", "_").Replace(":", "") & ".zip"
        End If

        'call the proper bulk uploadf function
        Dim bulkUploadResponse As BulkUploadResponse
        ' The lowercased data type picks the SDK endpoint. The same keys appear again in the wait
        ' below, so the two Select blocks must keep the same case list.
        Select Case strDataType.ToLower
            Case "items"
                bulkUploadResponse = pepperiApi.Items.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "inventory"
                bulkUploadResponse = pepperiApi.Inventory.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "accounts"
                bulkUploadResponse = pepperiApi.Accounts.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "transactions"
                bulkUploadResponse = pepperiApi.Transactions.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "transaction_lines"
                bulkUploadResponse = pepperiApi.TransactionLines.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "contacts"
                bulkUploadResponse = pepperiApi.Contacts.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "user_defined_tables"
                bulkUploadResponse = pepperiApi.UserDefinedTables.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "price_lists"
                bulkUploadResponse = pepperiApi.PriceLists.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "special_price_lists"
                bulkUploadResponse = pepperiApi.SpecialPriceLists.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "account_catalogs"
                bulkUploadResponse = pepperiApi.AccountCatalogs.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "account_users"
                bulkUploadResponse = pepperiApi.AccountUsers.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "account_inventory"
                bulkUploadResponse = pepperiApi.AccountInventory.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
            Case "item_prices"
                bulkUploadResponse = pepperiApi.ItemPrices.BulkUpload(strFullPath, overwriteOption, encodingType, subTypeId, logFolderPath)
        End Select

        'now wait for the job to complete:
        Dim waitForJobResponse As GetBulkJobInfoResponse
        ' Waits on the job ID returned by the upload above, so this must run after BulkUpload on
        ' the same endpoint.
        Select Case strDataType.ToLower
            Case "items"
                waitForJobResponse = pepperiApi.Items.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "inventory"
                waitForJobResponse = pepperiApi.Inventory.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "accounts"
                waitForJobResponse = pepperiApi.Accounts.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "transactions"
                waitForJobResponse = pepperiApi.Transactions.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "transaction_lines"
                waitForJobResponse = pepperiApi.TransactionLines.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "contacts"
                waitForJobResponse = pepperiApi.Contacts.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "user_defined_tables"
                waitForJobResponse = pepperiApi.UserDefinedTables.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "price_lists"
                waitForJobResponse = pepperiApi.PriceLists.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "special_price_lists"
                waitForJobResponse = pepperiApi.SpecialPriceLists.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "account_catalogs"
                waitForJobResponse = pepperiApi.AccountCatalogs.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "account_users"
                waitForJobResponse = pepperiApi.AccountUsers.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "account_inventory"
                waitForJobResponse = pepperiApi.AccountInventory.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
            Case "item_prices"
                waitForJobResponse = pepperiApi.ItemPrices.WaitForBulkJobToComplete(bulkUploadResponse.JobID, 1000, 300)
        End Select

        'update the final status + error
        If (waitForJobResponse.StatusCode <> 3) Then
            ' The message carries the job's status text and error from the SDK response so the
            ' failing job can be diagnosed.
            Throw New Exception("error while uploading file through New API . status is : " & waitForJobResponse.Status & " error details: " & waitForJobResponse.Error)
        End If

        'return the log file path:
        Return logFolderPath
    End Function

    ''' <summary>
    ''' Returns a label of the form yyyy-MM-dd_HHmmss_job_&lt;jobID&gt;. It throws when the license
    ''' check fails or when either API call reports a non-zero response code.
    ''' </summary>
    Public Function UploadWithApi(ByVal strFileName As String, ByVal strDataType As String) As String
        WriteInfoLog("Checking Plugin License.....")
        If CheckLicense() = False Then
            Throw New Exception("Authorization failed for user:" & GetSettings("apiuser", ""))
        End If

        Dim strFullPath As String
        Dim strCSVData As String
        FinishedUploading = False

        ' The path rule matches UploadWithNewApi.
        If (isOnlyUpload = True Or RunFromWebService = True) Then
            strFullPath = strFileName
        Else
            strFullPath = strPath & strFileName
        End If

        'Create JSON object:
        Dim bytes As Byte()

        bytes = System.IO.File.ReadAllBytes(strFullPath)

        'modify bytes delete from them the first 3 bytes of the BOM
        'and place the file endcoding option
        If RunFromWebService = False Then
            ' Outside the web service, the bytes are decoded with the configured encoding; with no
            ' setting, Encoding.Default is used, which is the system ANSI code page on .NET
            ' Framework. The round trip through UTF8.GetBytes and GetString leaves strCSVData
            ' equal to the decoded text.
            If GetSettings("encoding-out", "") = "" Then
                Dim csvText As String
                csvText = Encoding.Default.GetString(bytes)
                bytes = Encoding.UTF8.GetBytes(csvText)
                strCSVData = Encoding.UTF8.GetString(bytes)

            ElseIf GetSettings("encoding-out", "").ToLower <> "utf-8" Then
                Dim csvText As String
                csvText = Encoding.GetEncoding(GetSettings("encoding-out", "")).GetString(bytes)
                bytes = Encoding.UTF8.GetBytes(csvText)
                strCSVData = Encoding.UTF8.GetString(bytes)

            Else
                ' For "utf-8" and for web-service runs the first three bytes are skipped as a byte
                ' order mark without checking them; a file shorter than three bytes gives a
                ' negative count and GetString throws.
                Dim encode As New UTF8Encoding(False)
                strCSVData = encode.GetString(bytes, 3, bytes.Length - 3)

            End If
        Else
            Dim encode As New UTF8Encoding(False)
            strCSVData = encode.GetString(bytes, 3, bytes.Length - 3)
        End If

        ' The payload holds the data type name and the whole CSV text as one string, so the file
        ' is sent in a single POST.
        Dim jsonUpload As New JsonUpload
        jsonUpload.dataType = New JsonUpload.DataTypeUpload
        jsonUpload.dataType.Name = strDataType
        jsonUpload.csvData = strCSVData

        Dim jsonUploadStr As String = Newtonsoft.Json.JsonConvert.SerializeObject(jsonUpload, Newtonsoft.Json.Formatting.Indented)

        ' String.Compare against "" being 0 means the setting is empty, so only non-empty settings
        ' replace the stored URLs.
        If Not String.Compare(GetSettings("getstatusurl", ""), "") = 0 Then
            pUploadStatusURL = GetSettings("getstatusurl", "")
        End If

        If Not String.Compare(GetSettings("uploadurl", ""), "") = 0 Then
            pUploadURL = GetSettings("uploadurl", "")
        End If

        'sending json to server:
        WriteInfoLog("starting to upload data...")
        Dim uploadResponseString As String = SendJson(pUploadURL, jsonUploadStr, "POST")
        ' The reply is deserialized into APIUploadJobResponse; its jobID drives the status polling
        ' below.
        Dim JSONUploadResponse As APIUploadJobResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(uploadResponseString, GetType(APIUploadJobResponse))

        Dim strCode As String = JSONUploadResponse.ResponseStatus.Code
        ' Code is a string, so VB converts it to a number for the comparison; a non-numeric code
        ' throws a cast exception instead of this message.
        If strCode <> 0 Then
            Throw New Exception("Got an error from web API while creating job for uploading delimited data. Error Code: " & JSONUploadResponse.ResponseStatus.Code & " Error Message: " & JSONUploadResponse.ResponseStatus.Message)
        End If
        WriteInfoLog("finished uploading data.")
        Dim min2wait4upload As String = GetSettings("min2wait4upload", "")
        If min2wait4upload = "" Then min2wait4upload = "5"
        ' Despite the name this is a count of seconds: minutes times 60, so "5" gives 300; a
        ' non-numeric setting makes CInt throw.
        Dim numOfMinutesToWait As Integer = 60 * CInt(min2wait4upload)

        ' With the default of 5 minutes the limit is 300, so the loop runs 301 times, sleeping one
        ' second before each status request. If no final status arrives, it ends without an error
        ' and FinishedUploading stays False.
        For waitingTime As Integer = 0 To numOfMinutesToWait Step 1
            Thread.Sleep(1000)
            WriteInfoLog("querying upload data job status..")
            ' The job ID is added as a query parameter and the whole URL is path-encoded; GET
            ' sends an empty body.
            uploadResponseString = SendJson(HttpUtility.UrlPathEncode(pUploadStatusURL & "?jobID=" & JSONUploadResponse.jobID), "", "GET")
            Dim JSONGetUploadStatusResponse As APIGetUploadStatusResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(uploadResponseString, GetType(APIGetUploadStatusResponse))
            strCode = JSONGetUploadStatusResponse.ResponseStatus.Code
            WriteInfoLog("status of upload data job -  code: " & JSONGetUploadStatusResponse.jobStatus.Code & " message : " & JSONGetUploadStatusResponse.jobStatus.Description)
            If strCode <> 0 Then
                Throw New Exception("Got an error from web API while querying Job Status. Response: " & vbNewLine & vbNewLine & uploadResponseString)
            Else
                ' Job codes 3, 4 and 5 all end the wait and set FinishedUploading; this method
                ' does not tell them apart.
                If JSONGetUploadStatusResponse.jobStatus.Code = "3" Or JSONGetUploadStatusResponse.jobStatus.Code = "4" Or JSONGetUploadStatusResponse.jobStatus.Code = "5" Then
                    FinishedUploading = True
                    Exit For
                End If
            End If
        Next

        Return DateTime.Now.ToString("s").Replace("T", "_").Replace(":", "") & "_" & "job_" & JSONUploadResponse.jobID

    End Function

    ''' <summary>
    ''' Sends one request and returns the raw response body. WebRequest.GetResponse throws a
    ''' WebException for failing HTTP statuses, so callers see errors as exceptions rather than as a
    ''' returned string.
    ''' </summary>
    Private Function SendJson(ByVal url As String, ByVal jsonContent As String, ByVal httpMethod As String) As String
        Dim myReq As HttpWebRequest = WebRequest.Create(url)
        myReq.Method = httpMethod
        myReq.ContentType = "application/json"

        Dim authHead As String = ""
        Dim authBody As String = ""
        If GetSettings("api_token", "").Trim() <> "" Then
            _ApiToken = GetSettings("api_token", "").Trim()
        End If
        ' Token auth is used when use_api_token is "1" (also the default) and a token is known.
        ' The Basic header then encodes "TokenAuth:<token>"; otherwise it encodes
        ' "apiuser:apipass".
        If GetSettings("use_api_token", "1") = "1" And _ApiToken <> "" Then
            authHead = "TokenAuth"
            authBody = _ApiToken
            InvokeProcessStatus(statusCodes.SendingData, "sending request by token : " & "****" & "to: " & url)
        Else
            authHead = GetSettings("apiuser", "")
            authBody = GetSettings("apipass", "")
            ' Only the user name reaches the status text; the password is masked.
            InvokeProcessStatus(statusCodes.SendingData, "sending request by user : " & authHead & " Password: " & "****" & "to: " & url)
        End If
        Dim usrPassBytes As Byte() = (New UTF8Encoding).GetBytes(authHead & ":" & authBody)
        myReq.Headers("Authorization") = "Basic " & Convert.ToBase64String(usrPassBytes)

        Dim encoding As New UTF8Encoding
        Dim bytes As Byte() = encoding.GetBytes(jsonContent)
        ' For GET the content is "", so ContentLength is 0 and no body is written.
        myReq.ContentLength = bytes.Length
        ' The timeout is in milliseconds: 300000 (five minutes) when unset, otherwise the setting
        ' string converted to an Integer, which throws if not numeric.
        myReq.Timeout = IIf(GetSettings("api_timeout", "") = "", 300000, GetSettings("api_timeout", ""))
        If httpMethod = "POST" Then
            Using outputStream = myReq.GetRequestStream()
                outputStream.Write(bytes, 0, bytes.Length)
            End Using
        End If

        ' The debug log masks the secret parts of the auth data but writes the full JSON body.
        WriteDebugLog(myReq.RequestUri.ToString)
        WriteDebugLog(authHead & ":" & "****")
        WriteDebugLog("Basic ****")
        WriteDebugLog(jsonContent)

        ' The Using block disposes the response even if reading the stream fails.
        Using myResp As HttpWebResponse = myReq.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(myResp.GetResponseStream())
            Dim responseString As String = responseStream.ReadToEnd
            WriteDebugLog(responseString)
            responseStream.Close()
            Return responseString
        End Using
    End Function


    ''' <summary>
    ''' Does nothing when DataTypeAsString is empty. Otherwise it posts one header mapping keyed by
    ''' the data type and throws if the API returns a non-zero code.
    ''' </summary>
    Sub SetMappings()

        InvokeProcessStatus(statusCodes.ApplyMapping, "Applying mappings...")
        WriteInfoLog("setting mapping..")
        ' The field is set so other code can see that the mapping step is running; the status
        ' event is raised just before.
        processStatus = statusCodes.ApplyMapping

        If DataTypeAsString <> "" Then
            Dim JsonSetMapingStr As String
            Dim objSetMapping As New JsonSetMaping
            ' Exactly one outer entry is created; all pairs for this data type go into its Value
            ' array.
            ReDim Preserve objSetMapping.headerMappings(0)
            objSetMapping.headerMappings(0) = New JsonSetMaping.KeyValOuterArray
            objSetMapping.headerMappings(0).Key = DataTypeAsString
            ' Starts as a one-slot array that AddInnerKeyVal fills and grows; the last slot is
            ' trimmed at the end.
            Dim KeyValInner(0) As JsonSetMaping.KeyValInnerArray
            Dim targetTable As DataTable
            Dim Target As String
            Dim Source As String
            ' Without a preset mapping, changer.xml is read from strPath and the table named by
            ' CurrentFile is used, so CurrentFile must match a table in that file.
            If pExportObjecMapping Is Nothing Then
                Dim ds As DataSet = New DataSet()
                ds.ReadXml(strPath & "\changer.xml")
                targetTable = ds.Tables(CurrentFile)
            Else
                targetTable = pExportObjecMapping
            End If
            For Each rowDocMapping As DataRow In targetTable.Rows
                ' Null "new" and "wrnty" cells are written back as "" in the row itself, which
                ' changes the source table so the string calls below do not fail.
                If IsDBNull(rowDocMapping.Item("new")) Then
                    rowDocMapping.Item("new") = ""
                End If
                If IsDBNull(rowDocMapping.Item("wrnty")) Then
                    rowDocMapping.Item("wrnty") = ""
                End If
                ' Rows with no target ("wrnty") are skipped; when "new" is blank, "old" fills it
                ' in, so "new" wins when both are set.
                If rowDocMapping.Item("wrnty").Replace(vbCrLf, "").Trim = "" Then
                    Continue For
                End If
                If rowDocMapping.Item("new").ToString.Trim = "" Then
                    If Not IsDBNull(rowDocMapping.Item("old")) Then
                        If rowDocMapping.Item("old").ToString.Trim <> "" Then
                            rowDocMapping.Item("new") = rowDocMapping.Item("old")
                        End If
                    End If
                End If
                Source = rowDocMapping.Item("new").Replace(vbCrLf, "").Trim
                Target = rowDocMapping.Item("wrnty").Replace(vbCrLf, "").Trim
                ' Both branches add the same pair; a missing source column only adds a warning.
                ' Any target containing "Filter" is sent as "Property" only when the source column
                ' exists.
                If curTable.Columns.Contains(Source) Then
                    If Target.IndexOf("Filter") > -1 Then
                        Target = "Property"
                    End If
                    WriteInfoLog("adding mapping field... target: " & Target & ".  source: " & Source)
                    AddInnerKeyVal(KeyValInner, Target, Source)
                Else
                    WriteWarnLog("Column: " & Source & " did not exist- created with blank values.")
                    WriteInfoLog("adding mapping field... target: " & Target & ".  source: " & Source)
                    AddInnerKeyVal(KeyValInner, Target, Source)
                End If
            Next

            For Each objColumn As DataColumn In curTable.Columns
                ' Column names of the form ##Target##Source also become mappings. For example,
                ' "##Price##Col" has its last "##" at index 7, which gives target Substring(2, 5)
                ' = "Price" and source Substring(9, 3) = "Col".
                If objColumn.ColumnName.IndexOf("##") > -1 Then
                    Dim TargetColumn As String = objColumn.ColumnName.Substring(2, objColumn.ColumnName.LastIndexOf("##") - 2)
                    Dim strSourceColumn As String = objColumn.ColumnName.Substring(objColumn.ColumnName.LastIndexOf("##") + 2, objColumn.ColumnName.Length - objColumn.ColumnName.LastIndexOf("##") - 2)

                    ' "blank" targets and targets starting with "$" are skipped. "pricelevel" maps
                    ' to the parsed source part. Other targets drop anything from "$" on and map
                    ' to the full column name, not the parsed source.
                    If TargetColumn = "blank" Then
                        Continue For
                    ElseIf TargetColumn.ToLower = "pricelevel" Then
                        AddInnerKeyVal(KeyValInner, TargetColumn, strSourceColumn)
                    ElseIf TargetColumn.IndexOf("$") = 0 Then
                        Continue For
                    Else
                        If TargetColumn.IndexOf("$") > -1 Then
                            TargetColumn = TargetColumn.Substring(0, TargetColumn.IndexOf("$"))
                        End If

                        AddInnerKeyVal(KeyValInner, TargetColumn, objColumn.ColumnName)
                    End If
                End If
            Next

            ' When the flag is set, four fixed pairs are added after all column mappings.
            If IfToAddGeneralCategory = True Then
                AddInnerKeyVal(KeyValInner, "MainCategory", "Main Category")
                AddInnerKeyVal(KeyValInner, "Property", "IS_ALL")
                AddInnerKeyVal(KeyValInner, "Property", "InStockFilter")
                AddInnerKeyVal(KeyValInner, "Property", "PriceFilter")
            End If
            ' Removes the final slot. With nothing added, UBound is 0, so ReDim to -1 gives an
            ' empty array.
            ReDim Preserve KeyValInner(UBound(KeyValInner) - 1)
            objSetMapping.headerMappings(0).Value = KeyValInner

            JsonSetMapingStr = Newtonsoft.Json.JsonConvert.SerializeObject(objSetMapping, Newtonsoft.Json.Formatting.Indented)

            ' Sent with the same auth rules as the uploads, to the URL in the mappingurl setting.
            Dim setMappingResponseString As String = SendJson(GetSettings("mappingurl", ""), JsonSetMapingStr, "POST")
            Dim objSetMappingResponse As APIUploadJobResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(setMappingResponseString, GetType(APIUploadJobResponse))
            Dim strCode As String = objSetMappingResponse.ResponseStatus.Code
            ' A non-zero code is logged and then thrown, so the caller's upload does not go on
            ' with bad mappings.
            If strCode <> 0 Then
                WriteInfoLog("Error while setting mapping: " & objSetMappingResponse.ResponseStatus.Message)
                Throw New Exception("Got an error from Pepperi's web API. Please check if FTP is enabled for the account. Error Code: " & objSetMappingResponse.ResponseStatus.Code & " Error Message: " & objSetMappingResponse.ResponseStatus.Message)
            Else
                WriteInfoLog("Finished setting mapping successfully.")
            End If
        End If
    End Sub

End Class
