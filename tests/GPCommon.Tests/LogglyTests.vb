''' <summary>
''' Checks that the logger writes each event as one JSON line to loggly.log in the base folder. One
''' event is built from a settings table and one from a plain user name, and disable_loggly = 1 is
''' expected to stop a third. Each line's event object is read back and compared field by field.
''' </summary>
Public Class LogglyTests
    <Fact>
    Public Sub SendLog_WritesEachEventUnlessDisabled()
        Dim logFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "loggly.log")
        File.Delete(logFile)
        Dim settings As DataTable = SettingsTests.Table("apiuser", "acme")
        Call New GPCommon.Loggly(settings, "Exporter", "Acme Ltd").SendLog(GPCommon.Loggly.LogLevelType.ErrorLog, "export items", "failed", "trace", "items.csv", "ERP")
        ' This constructor takes the user name directly in place of the apiuser setting.
        Call New GPCommon.Loggly("bob", "Importer", "Bob Inc").SendLog(GPCommon.Loggly.LogLevelType.InfoLog, "import", "ok")
        GPCommon.Main.SaveSettingsToDataTable(settings, "disable_loggly", "1")
        Call New GPCommon.Loggly(settings, "Exporter", "Acme Ltd").SendLog(GPCommon.Loggly.LogLevelType.InfoLog, "export items", "not sent")

        Dim events As JObject() = File.ReadAllLines(logFile).Select(Function(l) CType(JObject.Parse(l)("Zendanor"), JObject)).ToArray()
        File.Delete(logFile)
        Assert.Equal(2, events.Length)
        Assert.Equal({"Exporter", "Acme Ltd", "acme", "ErrorLog", "export items", "failed", "trace", "items.csv", "ERP"},
                     {"ApplicationName", "ClientName", "ApiUser", "LogLevel", "Action", "Message", "DebugMessage", "SourceObject", "TargetObject"}.Select(Function(k) events(0)(k).ToString()))
        Assert.Equal({"bob", "InfoLog", "ok"}, {events(1)("ApiUser").ToString(), events(1)("LogLevel").ToString(), events(1)("Message").ToString()})
    End Sub
End Class
