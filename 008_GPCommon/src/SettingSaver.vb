''' <summary>
''' Lets a subclass hand a dictionary of settings to a save callback supplied by the caller. Without
''' a callback, nothing happens.
''' </summary>
Public MustInherit Class SettingSaver

  Public Delegate Sub SettingSaveDelegate(SettingDictionary As Dictionary(Of String, String))
  Public SettingSaveInvoker As SettingSaveDelegate

  Public Sub SaveSettings(ByVal SettingDictionary As Dictionary(Of String, String))
    If Not SettingSaveInvoker Is Nothing Then
      SettingSaveInvoker.Invoke(SettingDictionary)
    End If
  End Sub

End Class
