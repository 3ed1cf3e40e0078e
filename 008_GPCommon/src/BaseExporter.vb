''' <summary>
''' Base for exporters that inherits settings saving and holds a settings object. It reports
''' progress through an optional callback that receives the statusCodes value as an integer, and it
''' skips the callback when none is set.
''' </summary>
Public MustInherit Class BaseExporter
  Inherits SettingSaver

  Public Delegate Sub ProcessStatusDelegate(ProcessStatus As Integer, Message As String)
  Public ProcessStatusInvoker As ProcessStatusDelegate

  Public SettingManager As New MainSettings

  Protected Sub InvokeProcessStatus(status As statusCodes, ByVal Message As String)
    If Not ProcessStatusInvoker Is Nothing Then
      ProcessStatusInvoker.Invoke(status, Message)
    End If
  End Sub

  Protected Enum statusCodes
    Begin = 0
    GettingSettings = 10
    ConnectingToERP = 20
    ConnectedToERP = 30
    ReadingData = 50
    Finish = 100
    ErrorStop = -1
  End Enum

End Class
