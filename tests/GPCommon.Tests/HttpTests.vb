''' <summary>
''' Checks GPCommon.Main's HTTP calls against a LocalHttp server that records each request. The
''' first test sends XML, two JSON requests, an export response and an account creation, in that
''' order, and then checks the requests by index, so the call order fixes what Requests(0) to
''' Requests(4) hold. The second test expects a refusal with code 3 to become a no-licence answer
''' for both the password login and the token login. The third decrypts the login URL's signature
''' and expects the current UTC time. Each test restores the configuration system in Dispose,
''' because xunit builds and disposes one instance per test.
''' </summary>
Public Class HttpTests
    Implements IDisposable

    ' Under the test runner's AppDomain (not in a program), Mono's System.Web swaps the process's
    ' config system for its web one on first use of HttpUtility, which hides App.config from the
    ' tests that follow; each test here puts the runner's config system back.
    Private Shared ReadOnly configField As Reflection.FieldInfo = GetType(System.Configuration.ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
    ''' <summary>
    ''' Captured when the instance is built, before the test's first use of HttpUtility.
    ''' </summary>
    Private ReadOnly config As Object = configField.GetValue(Nothing)

    Public Sub Dispose() Implements IDisposable.Dispose
        configField.SetValue(Nothing, config)
    End Sub
    <Fact>
    Public Sub SendXmlJsonAndResponse_ReachTheLocalServer()
        ' Paths starting with /account get a form-encoded answer that carries userId 42; every
        ' other path echoes the method, which the XML and JSON asserts read.
        Using server As New LocalHttp(Function(r) If(r.PathAndQuery.StartsWith("/account"), "userId=42&status=ok", "<ok>" & r.Method & "</ok>"))
            Dim settings As DataTable = SettingsTests.Table("desktop_request_timeout", "5000", "use_api_token", "0", "apiuser", "api", "apipass", "secret",
                                                            "signalr_export_response_url", server.Url & "response", "tasklogid", "5", "clientid", "9",
                                                            "wrnty_create_account_url", server.Url & "account", "plugin_id", "77")
            Assert.Equal("<ok>POST</ok>", GPCommon.Main.SendXML(server.Url & "xml", "<a>é</a>", "POST", settings))
            ' With use_api_token 0, this GET is expected to send apiuser and apipass as basic
            ' auth, as Requests(1) shows.
            Assert.Equal("<ok>GET</ok>", GPCommon.Main.SendJson(settings, server.Url & "json", "", "GET", "tok"))
            ' This table has no auth keys, so the token is expected to go out as basic auth with
            ' the user TokenAuth.
            Dim token As DataTable = SettingsTests.Table("x", "y")
            Assert.Equal("<ok>POST</ok>", GPCommon.Main.SendJson(token, server.Url & "json", "{""a"":1}", "POST", "tok"))

            Dim file As String = Path.GetTempFileName()
            IO.File.WriteAllText(file, "id,name;1,a")
            Dim debug As String = "exported"
            GPCommon.Main.SendResponseToServer(file, True, settings, debug)
            IO.File.Delete(file)

            ' The password is expected base64-encoded in the query, and plugin_id becomes the
            ' plugin parameter.
            Dim account As GPCommon.PepperiAccountResult = GPCommon.Main.CreateNewPepperiAccount("a@b.example", "pw", "Dan", "555", "Co", settings, "ctok")
            Assert.True(account.IsCreated)
            Assert.Equal("42", account.UserId)

            Dim xml As LocalHttp.HttpRequest = server.Requests(0)
            Assert.Equal({"POST", "/xml", "application/xml", "<a>é</a>"}, {xml.Method, xml.PathAndQuery, xml.ContentType, xml.Body})
            Assert.Equal(LocalHttp.Basic("api", "secret"), server.Requests(1).Authorization)
            Assert.Equal({LocalHttp.Basic("TokenAuth", "tok"), "{""a"":1}"}, {server.Requests(2).Authorization, server.Requests(2).Body})
            Dim sent As GPCommon.RemoteResponse = New XmlSerializer(GetType(GPCommon.RemoteResponse)).Deserialize(New StringReader(server.Requests(3).Body))
            Assert.Equal(GPCommon.RemoteResponse.ResultType.ExportResponse_Success, sent.Result)
            Assert.Equal({"id,name;1,a", "5", "9", "exported"}, {sent.FileContent, sent.TaskLogId, sent.ClientId, sent.LogDetails})
            ' SendResponseToServer is expected to append to the debug text it was given, not
            ' replace it.
            Assert.Equal("exported Sending response to: " & server.Url & "response", debug)
            Dim query As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(New Uri("http://h" & server.Requests(4).PathAndQuery).Query)
            Assert.Equal({"77", "a@b.example", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("pw"))}, {query("plugin"), query("email"), query("password")})
        End Using
    End Sub

    <Fact>
    Public Sub CheckPepperiAuth_AnswersTheRefusal()
        Using server As New LocalHttp(Function(r) "{""ResponseStatus"":{""Code"":""3"",""Message"":""no licence""}}")
            ' An empty plugin setting is expected to fall back to pluginId=generic in the query.
            Dim settings As DataTable = SettingsTests.Table("authorizeurl", server.Url & "auth", "plugin", "")
            Dim byUser As GPCommon.PepperiLoginResponse = GPCommon.Main.CheckPepperiAuth(settings, "dan", "pw")
            Dim byToken As GPCommon.PepperiLoginResponse = GPCommon.Main.CheckPepperiAuthByToken(settings, "tok")
            For Each answer As GPCommon.PepperiLoginResponse In {byUser, byToken}
                Assert.Equal(GPCommon.PepperiLoginResponseCode.NoLicense, answer.ResponseStatus)
                Assert.Equal("This account does not have Plugin License." & vbCrLf & "Please contact support.", answer.ResponseMessage)
                Assert.Equal(Guid.Empty, answer.ApiToken)
            Next
            Assert.Equal({"/auth?pluginId=generic", LocalHttp.Basic("dan", "pw")}, {server.Requests(0).PathAndQuery, server.Requests(0).Authorization})
            Assert.Equal(LocalHttp.Basic("TokenAuth", "tok"), server.Requests(1).Authorization)
        End Using
    End Sub

    <Fact>
    Public Sub GetPepperiLoginUrl_SignsTheTimeWithTheKey()
        Dim settings As DataTable = SettingsTests.Table("pepperi_login_url", "http://127.0.0.1/login", "cryptokey", "k3y")
        Dim url As New Uri(GPCommon.Main.GetPepperiLoginUrl(settings, "u 1", GPCommon.Main.PepperiStartPage.Catalog))
        Dim query As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(url.Query)
        Assert.Equal({"u 1", "FilterManager"}, {query("userid"), query("startpage")})
        ' isignature holds the current UTC time encrypted with cryptokey; a minute of slack each
        ' way covers the time the call takes.
        Dim signed As DateTime = DateTime.Parse(GPCommon.CryptoHandler.Decrypt(query("isignature"), "k3y"))
        Assert.InRange(signed, DateTime.UtcNow.AddMinutes(-1), DateTime.UtcNow.AddMinutes(1))
    End Sub
End Class
