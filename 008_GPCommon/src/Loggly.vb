Imports Loggly
Imports log4net
Imports Newtonsoft.Json

Public Class Loggly

  Private _LogMessageObj As LogglyMessage
  Private _SettingTable As MainSettings
  ''' <summary>
  ''' Is called from the main program to init the loggly class and set the default values.
  ''' </summary>
  ''' <param name="SettingTable"></param>
  ''' <param name="ApplicationName"></param>
  ''' <param name="ClientName"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal SettingTable As DataTable, ByVal ApplicationName As String, ByVal ClientName As String)
    ' Setting SettingTable switches MainSettings to table mode, so apiuser and later lookups come
    ' from this table or app config, not the XML file.
    Try
      'get default data
      'ApiUserName, ApplicationName, ClientName
      Me._LogMessageObj = New LogglyMessage
      Me._LogMessageObj.ApplicationName = ApplicationName
      Me._LogMessageObj.ClientName = ClientName
      Dim MainSettingsObj As New MainSettings
      MainSettingsObj.SettingTable = SettingTable
      Me._LogMessageObj.ApiUser = MainSettingsObj.GetSettingsFromDbOrConfig("apiuser")
      Me._SettingTable = MainSettingsObj
    Catch ex As Exception
      ' Failures are logged, not thrown, so construction always returns.
      GPLogger.WriteErrorLog("error while initializing Loggly : " & ex.ToString)
    End Try

  End Sub

  Public Sub New(ByVal ApiUserName As String, ByVal ApplicationName As String, ByVal ClientName As String, Optional ByVal RunAsService As Boolean = True)
    Try
      'ApiUserName, ApplicationName, ClientName
      Me._LogMessageObj = New LogglyMessage
      Me._LogMessageObj.ApplicationName = ApplicationName
      Me._LogMessageObj.ClientName = ClientName
      Dim MainSettingsObj As New MainSettings
      ' With RunAsService false, settings come from app config or the local XML file instead of a
      ' one-row table.
      If RunAsService Then
        MainSettingsObj.SettingTable = New DataTable
        MainSettingsObj.SettingTable.Columns.Add("key")
        MainSettingsObj.SettingTable.Columns.Add("value")
        MainSettingsObj.SettingTable.Rows.Add(New Object() {"apiuser", ApiUserName})
      End If
      Me._SettingTable = MainSettingsObj  'here we store the table to be able to grab updates as time goes
      ' ApiUserName is the fallback when no stored or configured value exists.
      Me._LogMessageObj.ApiUser = Me._SettingTable.GetSettingsFromDbOrConfig("apiuser", ApiUserName)
    Catch ex As Exception
      GPLogger.WriteErrorLog("error while initializing Loggly : " & ex.ToString)
    End Try

  End Sub

  ''' <summary>
  ''' Is called from the main program every time a new log entry is created.
  ''' </summary>
  ''' <param name="LoggingLevel"></param>
  ''' <param name="Action"></param>
  ''' <param name="Message"></param>
  ''' <param name="DebugMessage"></param>
  ''' <param name="SourceObject"></param>
  ''' <param name="TargetObject"></param>
  ''' <remarks></remarks>
  Public Sub SendLog(ByVal LoggingLevel As LogLevelType, ByVal Action As String, ByVal Message As String, Optional ByVal DebugMessage As String = "", Optional ByVal SourceObject As String = "", Optional ByVal TargetObject As String = "", Optional ByVal IsAsync As Boolean = True)

    ' ToString gives the enum name, for example "ErrorLog", not the number 2.
    Me._LogMessageObj.LogLevel = LoggingLevel.ToString
    Me._LogMessageObj.Action = Action
    Me._LogMessageObj.Message = Message
    Me._LogMessageObj.DebugMessage = DebugMessage
    Me._LogMessageObj.SourceObject = SourceObject
    Me._LogMessageObj.TargetObject = TargetObject

    ' Settings are read on every call, so disabling or a new timeout takes effect without
    ' recreating this object.
    Try
      'grab setting from key VS (dbsettings -> configuration) here we can store whether the logging is on or off, for each client, for each LVL
      Dim IsLogglyDisabledFromCloud As String = Me._SettingTable.GetSettingsFromDbOrConfig("disable_loggly")
      Dim LogglyAsyncTimeOutSecondsStr As String = Me._SettingTable.GetSettingsFromDbOrConfig("loggly_seconds_timeout")
      Dim LogglyAsyncTimeOut As Integer = 10000
      If LogglyAsyncTimeOutSecondsStr <> "" Then
        ' The setting is in seconds and may be fractional: "2.5" gives 2500 ms. With no setting
        ' the wait is 10000 ms.
        LogglyAsyncTimeOut = CInt(CDbl(LogglyAsyncTimeOutSecondsStr) * 1000)
      End If


      'send all but integration templates
      If IsLogglyDisabledFromCloud <> "1" And _LogMessageObj.ClientName <> "Integration Templates" Then
        'if destination is set up (key_vs->dbsettings->configuration) and no error, send to log.
        SubmitToLoggly(Me._LogMessageObj, IsAsync, LogglyAsyncTimeOut)
      End If

    Catch ex As Exception
      ' Send failures are logged locally and never reach the caller.
      GPLogger.WriteErrorLog("error while calling Loggly : " & ex.ToString)
    End Try

  End Sub

  ''' <summary>
  ''' A new client is created per message, and all message fields go under one data key.
  ''' </summary>
  Private Shared Sub SubmitToLoggly(ByVal LogMessageObj As LogglyMessage, Optional ByVal IsAsync As Boolean = True, Optional AsyncTimeOut As Integer = 10000)
    Dim logglyClient As Global.Loggly.ILogglyClient = New Global.Loggly.LogglyClient()
    Dim message As Global.Loggly.LogglyEvent = New Global.Loggly.LogglyEvent()
    message.Data.Add("Zendanor", LogMessageObj)
    logglyClient.Log(message)
    ' When IsAsync is False the caller is blocked for the whole timeout, giving the send time to
    ' finish.
    If Not IsAsync Then System.Threading.Thread.Sleep(AsyncTimeOut)
  End Sub

  ''' <summary>
  ''' Basic enum for log levels
  ''' </summary>
  ''' <remarks></remarks>
  Enum LogLevelType
    InfoLog = 1
    ErrorLog = 2
  End Enum

End Class
