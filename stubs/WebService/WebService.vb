' Stand-in for the cloud web API the apps call (the real servers can't be had here): a small
' HttpListener on http://127.0.0.1:PORT/, the port taken from the first argument.
'   start:  mono WebService.exe PORT        (runs until killed; prints "listening on <url>")
' Every request is appended as one JSON line {"Method":..,"Path":..,"Body":..} (Path with its query,
' Body read as UTF-8) to requests.log in the program's folder. Every answer is computed from what
' was posted; the licence and sign-in routes always refuse, whatever is sent.
'
' Routes (point the setting on the right at http://127.0.0.1:PORT<path>):
'   GET  /auth              refusal {"ResponseStatus":{"Code":"3","Message":..}} (3 = no plugin licence)
'                           005 authorizeurl, GPCommon authorizeurl (CheckPepperiAuth[ByToken]),
'                           006 API_Auth_Url
'   GET  /account           refusal {"ClientId":0,"Exist":false,"ErrorMessage":..}  006 account_api_url
'   POST /wizard/settings   {"Success":true,"Message":..}              006 setting_api_url
'   POST /wizard/scheduler  {"Success":true,"Message":..}              006 scheduler_api_url
'   POST /exporter/settings    {"ResponseStatus":{"Code":"0","Message":..}}  005 settingurl
'   POST /exporter/categories  same shape                                   005 categoriesurl
'   POST /exporter/mappings    same shape                                   005 mappingurl
'   POST /exporter/filters     same shape                                   005 filtersurl
'   POST /results/export    200, empty body   003, 005 and GPCommon signalr_export_response_url
'   POST /results/import    200, empty body   007 signalr_response_url
' Bulk upload, for the SDK stand-in (005 new_api_base_uri = http://127.0.0.1:PORT/sdk/):
'   POST /sdk/bulk/<resource>[?overwrite=..&subtype=..]  body: the CSV file's bytes, header row first.
'        Kept as jobs/<n>.csv in the program's folder (n = 1, 2, ...); answers {"JobID":"<n>"}.
'   GET  /sdk/bulk/jobs/<n>  {"JobID":"<n>","StatusCode":3,"Status":"Ok","RowCount":<rows>,"Error":""}
'        RowCount = records of the kept CSV after the header (quoted line breaks don't split a record).
'        An unknown job answers 404 {"Error":"no job <n>"}.
' Any other path answers 404.

Public Module Program
    Sub Main(ByVal args As String())
        Dim server As New Server(CInt(args(0)))
        server.Start()
        Console.WriteLine("listening on " & server.BaseUrl)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

Public Class Server
    Public ReadOnly BaseUrl As String
    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly listener As New HttpListener
    Private ReadOnly fileLock As New Object

    Public Sub New(ByVal port As Integer)
        BaseUrl = "http://127.0.0.1:" & port & "/"
        listener.Prefixes.Add(BaseUrl)
    End Sub

    Public ReadOnly Property RequestLog As String
        Get
            Return Path.Combine(Folder, "requests.log")
        End Get
    End Property

    Public Sub Start()
        listener.Start()
        Dim loopThread As New Thread(AddressOf Listen)
        loopThread.IsBackground = True
        loopThread.Start()
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub Listen()
        Do
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit Do ' closed by Stop
            End Try
            Try
                Handle(context)
            Catch ex As Exception
                Answer(context, 500, "text/plain", ex.Message)
            End Try
        Loop
    End Sub

    Private Sub Handle(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim body As Byte()
        Using ms As New MemoryStream
            request.InputStream.CopyTo(ms)
            body = ms.ToArray()
        End Using
        Dim text As String = New UTF8Encoding(False).GetString(body)
        Dim entry As New JObject(New JProperty("Method", request.HttpMethod),
                                 New JProperty("Path", request.Url.PathAndQuery),
                                 New JProperty("Body", text))
        SyncLock fileLock
            File.AppendAllText(RequestLog, entry.ToString(Formatting.None) & vbLf)
        End SyncLock

        Dim route As String = request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
        Dim query = request.QueryString
        Select Case route
            Case "/auth"
                Dim plugin As String = query("pluginId")
                AnswerJson(context, New JObject(New JProperty("ResponseStatus", New JObject(
                    New JProperty("Code", "3"),
                    New JProperty("Message", "This account does not have Plugin License" &
                                  If(plugin Is Nothing, ".", " for plugin " & plugin & "."))))))
            Case "/account"
                AnswerJson(context, New JObject(New JProperty("ClientId", 0), New JProperty("Exist", False),
                    New JProperty("ErrorMessage", "No trial account for token " & query("token") & ".")))
            Case "/wizard/settings"
                Dim keys = CType(JObject.Parse(text)("SettingsDictionary"), JObject).Properties().Select(Function(p) p.Name)
                AnswerPostResult(context, "Kept " & keys.Count() & " setting(s): " & String.Join(", ", keys))
            Case "/wizard/scheduler"
                AnswerPostResult(context, "Export scheduled for application " & query("ApplicationId") & ".")
            Case "/exporter/settings"
                AnswerStatus(context, "Kept " & CountOf(text, "settings") & " setting(s).")
            Case "/exporter/categories"
                AnswerStatus(context, "Kept " & CountOf(text, "mainCategoryNames") & " main categories.")
            Case "/exporter/mappings"
                Dim mappings As Integer = 0
                For Each header As JToken In JObject.Parse(text)("headerMappings")
                    mappings += CType(header("Value"), JArray).Count
                Next
                AnswerStatus(context, "Kept " & mappings & " mapping(s).")
            Case "/exporter/filters"
                AnswerStatus(context, "Kept " & CountOf(text, "filters") & " filter(s).")
            Case "/results/export", "/results/import"
                Answer(context, 200, "application/xml", "")
            Case Else
                If route.StartsWith("/sdk/bulk/jobs/") AndAlso request.HttpMethod = "GET" Then
                    Dim jobId As String = route.Substring("/sdk/bulk/jobs/".Length)
                    Dim csvFile As String = Path.Combine(JobsFolder, jobId & ".csv")
                    If jobId.All(AddressOf Char.IsDigit) AndAlso File.Exists(csvFile) Then
                        AnswerJson(context, New JObject(New JProperty("JobID", jobId), New JProperty("StatusCode", 3),
                            New JProperty("Status", "Ok"), New JProperty("RowCount", CountRows(File.ReadAllBytes(csvFile))),
                            New JProperty("Error", "")))
                    Else
                        Answer(context, 404, "application/json", New JObject(New JProperty("Error", "no job " & jobId)).ToString(Formatting.None))
                    End If
                ElseIf route.StartsWith("/sdk/bulk/") AndAlso request.HttpMethod = "POST" Then
                    Dim jobId As Integer
                    SyncLock fileLock
                        Directory.CreateDirectory(JobsFolder)
                        jobId = Directory.GetFiles(JobsFolder, "*.csv").Count() + 1
                        File.WriteAllBytes(Path.Combine(JobsFolder, jobId & ".csv"), body)
                    End SyncLock
                    AnswerJson(context, New JObject(New JProperty("JobID", jobId.ToString())))
                Else
                    Answer(context, 404, "text/plain", "no route " & route)
                End If
        End Select
    End Sub

    Private ReadOnly Property JobsFolder As String
        Get
            Return Path.Combine(Folder, "jobs")
        End Get
    End Property

    Private Shared Function CountOf(ByVal json As String, ByVal arrayName As String) As Integer
        Dim items As JToken = JObject.Parse(json)(arrayName)
        If items Is Nothing OrElse items.Type = JTokenType.Null Then Return 0
        Return items.Count(Function(item) item.Type <> JTokenType.Null) ' the caller may leave empty slots
    End Function

    ' Records in a CSV: line breaks inside double quotes don't end a record, blank lines don't count.
    ' The first record is the header.
    Private Shared Function CountRows(ByVal csv As Byte()) As Integer
        Dim records As Integer = 0
        Dim inQuotes As Boolean = False
        Dim hasContent As Boolean = False
        For Each b As Byte In csv
            If b = AscW(""""c) Then inQuotes = Not inQuotes
            If b = 10 AndAlso Not inQuotes Then
                If hasContent Then records += 1
                hasContent = False
            ElseIf b <> 13 Then
                hasContent = True
            End If
        Next
        If hasContent Then records += 1
        Return Math.Max(0, records - 1)
    End Function

    Private Sub AnswerStatus(ByVal context As HttpListenerContext, ByVal message As String)
        AnswerJson(context, New JObject(New JProperty("ResponseStatus", New JObject(
            New JProperty("Code", "0"), New JProperty("Message", message)))))
    End Sub

    Private Sub AnswerPostResult(ByVal context As HttpListenerContext, ByVal message As String)
        AnswerJson(context, New JObject(New JProperty("Success", True), New JProperty("Message", message)))
    End Sub

    Private Sub AnswerJson(ByVal context As HttpListenerContext, ByVal json As JObject)
        Answer(context, 200, "application/json", json.ToString(Formatting.None))
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal text As String)
        Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(text)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType & "; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub
End Class
