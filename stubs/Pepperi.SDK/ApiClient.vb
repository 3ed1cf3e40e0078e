' Stand-in for the Pepperi SDK (not served by any package registry here): the bulk CSV upload
' with only the members this repo calls. It talks HTTP to the API base URI it is given:
'   POST <base>bulk/<resource>?overwrite=<method>[&subtype=<id>]  (the CSV, as UTF-8, as the body)
'        answers {"JobID": "..."}
'   GET  <base>bulk/jobs/<JobID>
'        answers {"JobID": "...", "Status": "...", "StatusCode": n, "Error": "..."}; 1 and 2 mean
'        the job still runs, 3 that it finished well, anything else that it failed.
' (stubs/WebService serves these under /sdk/.)
' Requests carry the consumer key (X-Pepperi-ConsumerKey) and Basic "TokenAuth:<token>".

Namespace Pepperi.SDK

    Public Class PrivateAuthentication
        Public Sub New(ByVal consumerKey As String, ByVal token As String)
            Me.ConsumerKey = consumerKey
            Me.Token = token
        End Sub
        Public ReadOnly Property ConsumerKey As String
        Public ReadOnly Property Token As String
    End Class

    Public Class ApiClient
        Public Sub New(ByVal baseUri As String, ByVal authentication As PrivateAuthentication, ByVal logger As PepperiLogger)
            Dim base As String = If(baseUri.EndsWith("/"), baseUri, baseUri & "/")
            Items = New BulkEndpoint(base, "items", authentication, logger)
            Inventory = New BulkEndpoint(base, "inventory", authentication, logger)
            Accounts = New BulkEndpoint(base, "accounts", authentication, logger)
            Transactions = New BulkEndpoint(base, "transactions", authentication, logger)
            TransactionLines = New BulkEndpoint(base, "transaction_lines", authentication, logger)
            Contacts = New BulkEndpoint(base, "contacts", authentication, logger)
            UserDefinedTables = New BulkEndpoint(base, "user_defined_tables", authentication, logger)
            PriceLists = New BulkEndpoint(base, "price_lists", authentication, logger)
            SpecialPriceLists = New BulkEndpoint(base, "special_price_lists", authentication, logger)
            AccountCatalogs = New BulkEndpoint(base, "account_catalogs", authentication, logger)
            AccountUsers = New BulkEndpoint(base, "account_users", authentication, logger)
            AccountInventory = New BulkEndpoint(base, "account_inventory", authentication, logger)
            ItemPrices = New BulkEndpoint(base, "item_prices", authentication, logger)
        End Sub
        Public ReadOnly Property Items As BulkEndpoint
        Public ReadOnly Property Inventory As BulkEndpoint
        Public ReadOnly Property Accounts As BulkEndpoint
        Public ReadOnly Property Transactions As BulkEndpoint
        Public ReadOnly Property TransactionLines As BulkEndpoint
        Public ReadOnly Property Contacts As BulkEndpoint
        Public ReadOnly Property UserDefinedTables As BulkEndpoint
        Public ReadOnly Property PriceLists As BulkEndpoint
        Public ReadOnly Property SpecialPriceLists As BulkEndpoint
        Public ReadOnly Property AccountCatalogs As BulkEndpoint
        Public ReadOnly Property AccountUsers As BulkEndpoint
        Public ReadOnly Property AccountInventory As BulkEndpoint
        Public ReadOnly Property ItemPrices As BulkEndpoint
    End Class

End Namespace

Namespace Pepperi.SDK.Helpers
    Public Class PepperiLogger
        Private ReadOnly writer As Action(Of String)
        Public Sub New(ByVal writer As Action(Of String))
            Me.writer = writer
        End Sub
        Public Sub Log(ByVal message As String)
            If writer IsNot Nothing Then writer(message)
        End Sub
    End Class
End Namespace

Namespace Pepperi.SDK.Model.Fixed
    Public Enum eOverwriteMethod
        none
        full
        selective
    End Enum
End Namespace

Namespace Pepperi.SDK.Contracts
    Public Class BulkUploadResponse
        Public Property JobID As String
    End Class

    Public Class GetBulkJobInfoResponse
        Public Property JobID As String
        Public Property Status As String
        Public Property StatusCode As Integer
        Public Property [Error] As String
    End Class
End Namespace

Namespace Pepperi.SDK.Endpoints.Fixed
    Public Class BulkEndpoint
        Private ReadOnly base As String
        Private ReadOnly resource As String
        Private ReadOnly authentication As PrivateAuthentication
        Private ReadOnly logger As PepperiLogger

        Public Sub New(ByVal base As String, ByVal resource As String, ByVal authentication As PrivateAuthentication, ByVal logger As PepperiLogger)
            Me.base = base
            Me.resource = resource
            Me.authentication = authentication
            Me.logger = logger
        End Sub

        ''' <summary>Sends the file read in fileEncoding as UTF-8 text; a debug zip of what was sent is written when a path is given.</summary>
        Public Function BulkUpload(ByVal filePath As String, ByVal overwrite As Model.Fixed.eOverwriteMethod, ByVal fileEncoding As Encoding, ByVal subTypeId As String, ByVal debugZipPath As String) As BulkUploadResponse
            Dim csv As String = File.ReadAllText(filePath, fileEncoding)
            Dim body As Byte() = New UTF8Encoding(False).GetBytes(csv)
            If Not String.IsNullOrEmpty(debugZipPath) Then
                Using zip As ZipArchive = New ZipArchive(File.Create(debugZipPath), ZipArchiveMode.Create)
                    Using entry As Stream = zip.CreateEntry(Path.GetFileName(filePath)).Open()
                        entry.Write(body, 0, body.Length)
                    End Using
                End Using
            End If
            Dim url As String = base & "bulk/" & resource & "?overwrite=" & overwrite.ToString()
            If Not String.IsNullOrEmpty(subTypeId) Then url &= "&subtype=" & Uri.EscapeDataString(subTypeId)
            logger.Log("bulk upload of " & filePath & " to " & url)
            Return JsonConvert.DeserializeObject(Of BulkUploadResponse)(Send("POST", url, body))
        End Function

        ''' <summary>Asks for the job every intervalMs until it has ended, at most maxAttempts times.</summary>
        Public Function WaitForBulkJobToComplete(ByVal jobId As String, ByVal intervalMs As Integer, ByVal maxAttempts As Integer) As GetBulkJobInfoResponse
            Dim info As GetBulkJobInfoResponse = Nothing
            For attempt As Integer = 1 To maxAttempts
                info = JsonConvert.DeserializeObject(Of GetBulkJobInfoResponse)(Send("GET", base & "bulk/jobs/" & Uri.EscapeDataString(jobId), Nothing))
                logger.Log("bulk job " & jobId & ": " & info.Status)
                If info.StatusCode <> 1 AndAlso info.StatusCode <> 2 Then Exit For
                Threading.Thread.Sleep(intervalMs)
            Next
            Return info
        End Function

        Private Function Send(ByVal method As String, ByVal url As String, ByVal body As Byte()) As String
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = method
            request.Headers("X-Pepperi-ConsumerKey") = authentication.ConsumerKey
            request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes("TokenAuth:" & authentication.Token))
            If body IsNot Nothing Then
                request.ContentType = "text/csv; charset=utf-8"
                request.ContentLength = body.Length
                Using s As Stream = request.GetRequestStream()
                    s.Write(body, 0, body.Length)
                End Using
            End If
            Using response As WebResponse = request.GetResponse()
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Function
    End Class
End Namespace
