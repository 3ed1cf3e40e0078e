' Holds shared state and helpers for a setup wizard. It keeps a timestamped wizard log in memory,
' asks the user to confirm before leaving, reads and writes key/value settings in local XML files,
' and posts settings to a remote API as JSON. For a cloud save, a dictionary (passed in or the
' shared one) is wrapped in a ClientSetting together with the module's ApplicationId and
' ClientToken, serialized, and sent by SendJson; the reply is deserialized into a PostResult.
' ClientToken must be set before a cloud save for the request to carry it. On exit, the
' accumulated log is sent the same way under the key wizard_log.
Imports log4net
Imports System.Data
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security
Imports System.Web.HttpUtility
Imports System.Web
Imports System.Configuration
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module modMain
    Public strUser As String ': is the string variable for logging in
    Public strPass As String ': is the string variable for logging in
    Public strcompanyFile As String ': is the string variable for logging in
    Public isExitConfirmed As Boolean '=> exit confirmation switch
    Public ClientToken As String

    Public log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Public ApplicationId As Integer = 13
    ''' <summary>
    ''' Callers fill this dictionary, and the parameterless SaveSettingsToCloud empties it after a
    ''' successful send.
    ''' </summary>
    Public SharedSettingsDictionary As New Dictionary(Of String, String) 'Holds many settings for saving
    ''' <summary>
    ''' Each WriteWizardLog call adds one line, and nothing in this module clears it, so every send
    ''' carries the whole history.
    ''' </summary>
    Public WizardLog As String = "" 'Holds the log for the current setup wizard

    ''' <summary>
    ''' Exceptions from logging or sending are swallowed so that closing the application is never
    ''' blocked, for example when the API cannot be reached.
    ''' </summary>
    Public Sub OnApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
        Try
            WriteWizardLog("finished wizard")
            SendWizardLog()
        Catch ex As Exception
            'do not disturb
        End Try

    End Sub
    Public Sub SendWizardLog()

        Dim d As New Dictionary(Of String, String)
        d.Add("wizard_log", WizardLog)
        ' Sends only the log, separately from SharedSettingsDictionary, and discards the
        ' PostResult.
        SaveSettingsToCloud(d)
    End Sub
    Public Sub WriteWizardLog(log As String)
        Try
            ' Each entry starts with a line break, so the log text itself begins with one; the UTC
            ' time is formatted with the current culture.
            WizardLog = WizardLog & vbNewLine & DateTime.UtcNow.ToString & "  " & log

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the wizard may close: at once if isExitConfirmed is already set, otherwise
    ''' only when the user answers Yes, since No and Cancel both return False.
    ''' </summary>
    Public Function ConfirmMessage() As Boolean
        If isExitConfirmed = False Then
            ' Button3 (Cancel) is the default, so pressing Enter by accident keeps the wizard
            ' open.
            Dim res As DialogResult = Windows.Forms.MessageBox.Show("Are you sure you want to leave Zendanor for Quickbooks Setup?", _
                                    "Confirm", _
                                 MessageBoxButtons.YesNoCancel, _
                                 MessageBoxIcon.Warning, _
                                 MessageBoxDefaultButton.Button3)

            If res = System.Windows.Forms.DialogResult.Yes Then
                WriteWizardLog("user chose to exit the wizard")
                ' An empty reason, which includes dismissing the input box, is not logged.
                Dim reason As String = InputBox("To help us help you - please specify the reason you are quiting the wizard", "Quit Information")
                If reason <> "" Then
                    WriteWizardLog("reason : " + reason)
                End If
                Return True
            Else

                Return False

            End If
        Else
            Return True

        End If
    End Function

    Public Sub WriteInfoLog(ByVal strLog As String)
        log.Info(strLog)
    End Sub

    Public Sub WriteDebugLog(ByVal strLog As String)
        log.Debug(strLog)
    End Sub


    Public Sub WriteErrorLog(strLog As String)
        log.Error(strLog)
    End Sub


    Sub ShowMessage(ByVal str As String)
        MsgBox(str, MsgBoxStyle.OkOnly, "Zendanor for QuickBooks")
    End Sub



#Region "Handle App config"

    ''' <summary>
    ''' Resolves a path against the application base directory. A leading backslash is dropped and
    ''' the rest is appended to the base. Each leading dot removes one folder from the base: with
    ''' base C:\App\Bin\ and "..\x.xml", the result is C:\App and then C:, giving C:\x.xml. Any
    ''' other path is returned unchanged.
    ''' </summary>
    Public Function GetFilePath(ByVal strPath As String) As String

        If strPath.IndexOf("\") = 0 Then
            Return (System.AppDomain.CurrentDomain.BaseDirectory & strPath.Substring(1, strPath.Length - 1))
        ElseIf strPath.IndexOf(".") = 0 Then

            Dim strTmp As String = strPath
            Dim strFirst As String = System.AppDomain.CurrentDomain.BaseDirectory
            ' Removes the base directory's trailing backslash so that the first LastIndexOf cut
            ' strips a whole folder name.
            strFirst = strFirst.Substring(0, strFirst.Length - 1)
            While strTmp.IndexOf(".") = 0
                strFirst = strFirst.Substring(0, strFirst.LastIndexOf("\"))
                strTmp = strTmp.Substring(1, strTmp.Length - 1)
            End While
            Return strFirst & strTmp
        Else
            Return strPath
        End If

    End Function

    ''' <summary>
    ''' Expects an XML file whose first table has key and value columns; the view is sorted by key
    ''' so that Find can locate sKey. It returns an empty string if the file is missing, the key is
    ''' absent, or the value is null; otherwise it removes CRLF pairs and trims the value.
    ''' </summary>
    Public Function GetSettings(ByVal sKey As String, ByVal strPath As String) As String
        Dim ret As String = ""
        Dim ds As DataSet
        Dim findRowIndex As Integer
        Try
            strPath = GetFilePath(strPath)
            'Open the same items file every time
            If File.Exists(strPath) Then
                ds = New DataSet
                ds.ReadXml(strPath)
                Dim dt As DataTable = ds.Tables(0)
                Dim view As DataView = New DataView(dt, "", "key", DataViewRowState.CurrentRows)
                findRowIndex = view.Find(sKey)
                If findRowIndex > -1 Then
                    If IsDBNull(view(findRowIndex).Item("value")) Then
                        ret = ""
                    Else
                        ret = view(findRowIndex).Item("value").Replace(vbCrLf, "").Trim()
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any read or lookup failure, including a file with no tables, is rethrown with the
            ' original exception as the inner exception.
            Throw New Exception("MISSING CONFIG OR IS DEFECTED!!", ex)
        Finally
        End Try
        Return ret

    End Function
    ''' <summary>
    ''' Either updates an existing key's value or appends a new row, then rewrites the whole file
    ''' with its schema. Values for new keys are stored as given, without removing line breaks.
    ''' </summary>
    Public Sub SaveSettings(ByVal sKey As String, ByVal sValue As String, ByVal strPath As String)
        Dim ds As DataSet
        Dim findRowIndex As Integer
        Dim aRow As DataRow

        strPath = GetFilePath(strPath)

        'Open the same items file every time
        If File.Exists(strPath) Then
            ds = New DataSet
            ds.ReadXml(strPath)
            Dim dt As DataTable = ds.Tables(0)
            Dim view As DataView = New DataView(dt, "", "key", DataViewRowState.CurrentRows)
            findRowIndex = view.Find(sKey)
            If findRowIndex > -1 Then
                view(findRowIndex).Item("value") = sValue.Replace(vbCrLf, "").Trim()
            Else
                aRow = ds.Tables(0).NewRow()
                aRow.Item("key") = sKey
                aRow.Item("value") = sValue
                ds.Tables(0).Rows.Add(aRow)

            End If
            ds.AcceptChanges()
            ds.WriteXml(strPath, XmlWriteMode.WriteSchema)
        Else
            ' Unlike GetSettings, which returns an empty string, a missing file is an error here.
            Throw New Exception("Settings file could not be found. file: " & strPath)
        End If
    End Sub


#End Region


    Public Function SaveSettingsToCloud(ByVal SettingsDictionary As Dictionary(Of String, String)) As PostResult
        'This function gets a dictionary and sends it to the API server
        Dim cs As New ClientSetting
        cs.ApplicationId = ApplicationId
        cs.ClientToken = ClientToken
        cs.SettingsDictionary = SettingsDictionary

        'Serialize to JSON
        Dim json As String = JsonConvert.SerializeObject(cs)
        ' The URL comes from the setting_api_url app setting, and no credentials are passed.
        Dim resJ As String = SendJson(System.Web.HttpUtility.UrlPathEncode(System.Configuration.ConfigurationSettings.AppSettings("setting_api_url")), json, "POST")
        ' If the HTTP call fails, SendJson throws and that exception propagates; it is not turned
        ' into a failed PostResult.
        Return JsonConvert.DeserializeObject(resJ, GetType(PostResult))


    End Function

    ''' <summary>
    ''' Clears SharedSettingsDictionary only after the send returns; if the send throws, the entries
    ''' stay for a later call. With nothing queued, it reports success without contacting the
    ''' server.
    ''' </summary>
    Public Function SaveSettingsToCloud() As PostResult
        'New way of saving settings - since 99.99999%% of the requests contains the client token and the application id
        'This function takes care of this and only sends extra keys and values to be sent

        'First check if there is informaion in the shared list
        Dim emptyRes As New PostResult
        If SharedSettingsDictionary.Count > 0 Then
            emptyRes = SaveSettingsToCloud(SharedSettingsDictionary)
            SharedSettingsDictionary.Clear()
        Else
            emptyRes.Success = True
            emptyRes.Message = "there was nothing to send to server"
        End If

        Return emptyRes


    End Function

    ''' <summary>
    ''' Overwrites typename in the first row of the doctype table, in the file named by the
    ''' QB_Import_Headers_Settings app setting; GetTypeFromHeaders reads the same cell back.
    ''' </summary>
    Public Sub UpdateImporterHeaders(ByVal strType As String)
        Dim strPath As String = GetFilePath(System.Configuration.ConfigurationSettings.AppSettings("QB_Import_Headers_Settings").Trim)
        If File.Exists(strPath) Then
            Dim ds As New DataSet
            ds.ReadXml(strPath)
            ds.Tables("doctype").Rows(0).Item("typename") = strType
            ds.AcceptChanges()
            ds.WriteXml(strPath, XmlWriteMode.WriteSchema)
        Else
            Throw New Exception("Headers file could not be found. file: " & strPath)
        End If
    End Sub

    Public Function GetTypeFromHeaders() As String
        Dim strPath As String = GetFilePath(System.Configuration.ConfigurationSettings.AppSettings("QB_Import_Headers_Settings").Trim)
        If File.Exists(strPath) Then
            Dim ds As New DataSet
            ds.ReadXml(strPath)
            Return ds.Tables("doctype").Rows(0).Item("typename").ToString.Trim()
        Else
            Throw New Exception("Headers file could not be found. file: " & strPath)
        End If
    End Function

    Public Sub SendNotification(ByVal body As String)

    End Sub


    Public Function EmailAddressChecker(ByVal emailAddress As String) As Boolean
        Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        If Regex.IsMatch(emailAddress, pattern) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SendJson(ByVal url As String, ByVal jsonContent As String, ByVal httpMethod As String, _
                              Optional ByVal UserName As String = "", Optional ByVal Password As String = "") As String
        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        request.Method = httpMethod
        request.ContentType = "application/json"
        '<!--Basic authentication should always be over SSL (in other words, never use Basic authentication over HTTP)-->

        If UserName <> "" Or Password <> "" Then
            ' The Authorization header is added when either the name or the password is non-empty,
            ' and only masked values are logged.
            Dim authHeader As Byte() = New UTF8Encoding().GetBytes(String.Concat(UserName, ":", Password))
            request.Headers("Authorization") = "Basic " & Convert.ToBase64String(authHeader)
            WriteDebugLog(request.RequestUri.ToString)
            WriteDebugLog(UserName & ":****")
            WriteDebugLog("Basic ****")

        End If
        Dim utf8 As New UTF8Encoding()
        Dim byteData As Byte() = utf8.GetBytes(jsonContent)

        request.ContentLength = byteData.Length

        ' login_timeout is read as minutes: "3" gives 180000 ms, and a blank value falls back to
        ' two minutes.
        If System.Configuration.ConfigurationSettings.AppSettings("login_timeout").Trim <> "" Then
            request.Timeout = 60000 * CInt(System.Configuration.ConfigurationSettings.AppSettings("login_timeout").Trim)
        Else
            request.Timeout = 60000 * 2 'default: 2 minutes timeout
        End If
        ' Only POST writes the body; other methods send no content.
        If httpMethod = "POST" Then
            Using postStream As Stream = request.GetRequestStream()
                postStream.Write(byteData, 0, byteData.Length)
            End Using
        End If

        ' The full JSON body is written at debug level.
        WriteDebugLog(jsonContent)
        ' For a non-success status, GetResponse throws a WebException, which reaches the caller
        ' unhandled.
        Using httpResponse As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim reader As New StreamReader(httpResponse.GetResponseStream())
            Dim responseText As String = reader.ReadToEnd()
            reader.Close()
            Return responseText
        End Using
    End Function


End Module

Public Class APILoginResponseStatus
    Public ResponseStatus As APIResponse
    Public Class APIResponse
        Public Code As String
        Public Message As String
    End Class
    Public UserID As String

    Private _ApiToken As String
    ''' <summary>
    ''' The setter stores the GUID in its canonical hyphenated form. Invalid input throws and leaves
    ''' the previous token unchanged.
    ''' </summary>
    Public Property ApiToken As String
        Get
            Return _ApiToken
        End Get
        Set(ByVal value As String)
            Try
                _ApiToken = Guid.Parse(value).ToString
            Catch ex As Exception
                Throw New Exception("ApiToken must be a valid GUID", ex)
            End Try

        End Set
    End Property


End Class
Public Class APIResponseStatus
    Public ResponseStatus As APIResponse
    Public Class APIResponse
        Public Code As String
        Public Message As String
    End Class
End Class

Public Class IntegrationClient
    Public ClientId As Integer
    Public Exist As Boolean
    Public ErrorMessage As String
End Class


''' <summary>
''' The public fields become the JSON property names of the settings post body.
''' </summary>
Public Class ClientSetting
    Public Sub New()
        ClientToken = ""
        ApplicationId = 0
    End Sub
    Public ClientToken As String
    Public SettingsDictionary As Dictionary(Of String, String)
    Public ApplicationId As Integer
End Class

''' <summary>
''' Normally filled from the API's JSON reply, but built locally when there is nothing to send.
''' </summary>
Public Class PostResult
    Public Success As Boolean
    Public Message As String
End Class
