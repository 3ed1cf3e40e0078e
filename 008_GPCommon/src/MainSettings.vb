' Looks up string settings by key, preferring the application's config appSettings and otherwise a
' key/value table. The table is either supplied by the caller (service mode, through SettingTable
' or the constructor) or read from an XML file beside the executable, loaded once and cached in a
' view sorted on key. In file mode an unknown key is added with its default and the file is
' rewritten; in service mode the default is only returned.
Imports System.Configuration

Public Class MainSettings
  Private sFileName As String = "MainSettings.xml"
  Private dsSettings As DataSet
  Private dtSettings As DataTable

  Private dvSettings As DataView

  Private pRunAsService As Boolean = False

  Public Property SettingTable() As DataTable
    Get
      Return dtSettings
    End Get
    Set(ByVal value As DataTable)
      dtSettings = value
      ' From here on, GetSettings rebuilds its view from this table on every call.
      RunAsService = True 'if you set the table run as service
    End Set
  End Property

  Public Property RunAsService() As Boolean
    Get
      Return pRunAsService
    End Get
    Set(ByVal value As Boolean)
      pRunAsService = value
    End Set
  End Property


  Sub New()

  End Sub

  Sub New(ByVal ServiceMainTable As DataTable, Optional ByVal RunAsService As Boolean = False, Optional ByVal FileName As String = "")
    If FileName <> "" Then
      sFileName = FileName
    End If
    dtSettings = ServiceMainTable
    pRunAsService = RunAsService
  End Sub

  Function GetSettingsFromDbOrConfig(ByVal Key As String, Optional ByVal Value As String = "", Optional ByVal IsFromUI As Boolean = False) As String
    Dim fVal As String

    ' A config value wins unless IsFromUI is set. With IsFromUI the config is read even when the
    ' key is absent, and a missing or empty config value falls back to Value.
    If (IsNothing(ConfigurationManager.AppSettings(Key)) And (Not IsFromUI)) Then 'else its from config file or dataset settings file
      fVal = GetSettings(Key, Value)
    Else
      fVal = ConfigurationManager.AppSettings(Key)
      If fVal = "" Then fVal = Value
    End If

    Return fVal
  End Function

  Function GetSettings(ByVal sKey As String, Optional ByVal sValue As String = "") As String
    Dim sReturnValue As String = ""
    Dim iRow As Integer
    Dim sFilePath As String = AppDomain.CurrentDomain.BaseDirectory + sFileName

    Try

      If pRunAsService Then
        ' The view is rebuilt on each call so rows added to the shared table are seen, and it is
        ' sorted on key because Find searches only the sort column.
        dvSettings = New DataView(dtSettings, "", "key", DataViewRowState.CurrentRows)
      Else
        If dvSettings Is Nothing Then
          If Not IO.File.Exists(sFilePath) Then Throw New Exception("MISSING MAINSETTINGS FILE !!")

          dsSettings = New DataSet
          dsSettings.ReadXml(sFilePath)

          dtSettings = dsSettings.Tables(0)

          If dtSettings IsNot Nothing Then dvSettings = New DataView(dtSettings, "", "key", DataViewRowState.CurrentRows)
        End If
      End If

        If dvSettings IsNot Nothing Then
          iRow = dvSettings.Find(sKey)

          If iRow > -1 Then
            If Not IsDBNull(dvSettings.Item(iRow).Item("value")) Then
              sReturnValue = dvSettings.Item(iRow).Item("value").ToString.Trim.Replace(vbNewLine, "")
            Else
              sReturnValue = ""
            End If
          ElseIf Not pRunAsService Then
            Dim drRow As DataRow

            drRow = dtSettings.NewRow
            drRow.Item("key") = sKey
            drRow.Item("value") = sValue

            sReturnValue = sValue

            dtSettings.Rows.Add(drRow)
            dtSettings.AcceptChanges()
            ' The new key and its default are saved, so the file gains each key the first time it
            ' is requested.
            dsSettings.WriteXml(sFilePath, XmlWriteMode.WriteSchema)

          Else
            sReturnValue = sValue
          End If
        End If
    Catch ex As Exception
      ' Any failure here, including a missing file, reaches the caller wrapped in this exception.
      Throw New Exception("MAINSETTINGS IS DEFECTED!!", ex)
    End Try

    Return sReturnValue
  End Function
End Class
