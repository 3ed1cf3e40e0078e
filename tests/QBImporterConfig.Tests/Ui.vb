''' <summary>Drives QBEditor as a user does: shown, tabs selected, buttons clicked, message boxes read and closed.</summary>
Public Module Ui
    Public ReadOnly BaseDir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function Find(Of T As Control)(frm As Form, name As String) As T
        Return DirectCast(frm.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Clicks the button; returns the text of each message box it shows, each closed with OK.</summary>
    Public Function Click(frm As Form, button As String) As List(Of String)
        Dim seen As New List(Of String)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           seen.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            Find(Of Button)(frm, button).PerformClick()
        End Using
        Return seen
    End Function

    ''' <summary>A DataSet XML settings file of key/value rows, as the Main tab saves it.</summary>
    Public Sub WriteMainSettings(ParamArray kv As String())
        Dim t As New DataTable("row")
        t.Columns.Add("key")
        t.Columns.Add("value")
        For i As Integer = 0 To kv.Length - 1 Step 2
            t.Rows.Add(kv(i), kv(i + 1))
        Next
        Dim ds As New DataSet("MainSettings")
        ds.Tables.Add(t)
        ds.WriteXml(Path.Combine(BaseDir, "MainSettings.xml"), XmlWriteMode.WriteSchema)
    End Sub
End Module
