' Runs the wizard's forms on the test thread the way a user drives them: the web stand-in on the
' App.config port, a message pump, and a timer that answers the wizard's dialogs (MsgBox, MessageBox,
' InputBox, a file dialog) by clicking the button a test expects.
Module Wizard
    Public Server As WebService.Server
    Private standInUrl As String = "http://127.0.0.1:8765/" ' as App.config names it
    ' What the answered dialogs said (a MessageBox's text, an InputBox's prompt), in order.
    Public Said As New List(Of String)
    Private ReadOnly answers As New Queue(Of String())
    Private WithEvents answerer As New System.Windows.Forms.Timer With {.Interval = 100}

    ' A fresh start for a test: stand-in up with an empty request log, the module's state cleared.
    Sub Begin()
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        If Server Is Nothing Then
            ' In a test host (not in the program), Mono's System.Web swaps in an empty appSettings on
            ' its first use (the wizard's HttpUtility calls): the App.config keys are put back into it.
            Dim keys As New Specialized.NameValueCollection(ConfigurationSettings.AppSettings)
            Web.HttpUtility.UrlPathEncode("")
            If ConfigurationSettings.AppSettings.Count = 0 Then ConfigurationSettings.AppSettings.Add(keys)
            ' The stand-in runs on a free port; the URL settings are pointed at it.
            Dim port As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            port.Start()
            Dim standIn As New WebService.Server(CType(port.LocalEndpoint, Net.IPEndPoint).Port)
            port.Stop()
            standIn.Start()
            For Each key As String In ConfigurationSettings.AppSettings.AllKeys
                ConfigurationSettings.AppSettings.Set(key, ConfigurationSettings.AppSettings(key).Replace(standInUrl, standIn.BaseUrl))
            Next
            standInUrl = standIn.BaseUrl
            Server = standIn
        End If
        File.Delete(Server.RequestLog)
        Said.Clear()
        answers.Clear()
        isExitConfirmed = False
        SharedSettingsDictionary.Clear()
        WizardLog = ""
        ClientToken = ""
        answerer.Start()
    End Sub

    ' The next dialog is answered with this button; an InputBox gets the text typed first.
    Sub Expect(ByVal button As String, Optional ByVal typed As String = Nothing)
        answers.Enqueue({button, typed})
    End Sub

    Private Sub answerer_Tick(sender As Object, e As EventArgs) Handles answerer.Tick
        For Each dialog As Form In New ArrayList(Application.OpenForms)
            If Not dialog.Modal OrElse answers.Count = 0 Then Continue For
            Dim answer As String() = answers.Dequeue()
            Dim text = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each c As Control In dialog.Controls
                If TypeOf c Is Label Then Said.Add(c.Text)
                If TypeOf c Is TextBox OrElse TypeOf c Is ComboBox AndAlso c.Text = "" Then c.Text = answer(1) ' a file dialog's name box
            Next
            If text IsNot Nothing Then Said.Add(CStr(text.GetValue(dialog)))
            For Each c As Control In dialog.Controls
                If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = answer(0) Then CType(c, Button).PerformClick() : Exit For
            Next
        Next
    End Sub

    ' Pumps messages until the condition holds (or the time is up).
    Function Until(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    ' A company file for the host stand-in: two items, a price level of each kind and a customer.
    Function NewCompanyFile() As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "wizard-" & Guid.NewGuid().ToString("N") & ".qbw")
        IO.File.WriteAllText(file, "<QBCompany>" &
            "<ItemServiceRet><ListID>10-1</ListID><Name>Labor</Name><FullName>Labor</FullName><SalesOrPurchase><Price>40.00</Price></SalesOrPurchase></ItemServiceRet>" &
            "<ItemInventoryRet><ListID>11-1</ListID><Name>Bolt</Name><FullName>Bolt</FullName><SalesPrice>0.50</SalesPrice></ItemInventoryRet>" &
            "<PriceLevelRet><ListID>20-1</ListID><Name>Wholesale</Name><PriceLevelType>PerItem</PriceLevelType>" &
            "<PriceLevelPerItemRet><ItemRef><ListID>11-1</ListID><FullName>Bolt</FullName></ItemRef><CustomPrice>0.40</CustomPrice></PriceLevelPerItemRet></PriceLevelRet>" &
            "<PriceLevelRet><ListID>21-1</ListID><Name>Plus</Name><PriceLevelType>FixedPercentage</PriceLevelType><PriceLevelFixedPercentage>10.00</PriceLevelFixedPercentage></PriceLevelRet>" &
            "<CustomerRet><ListID>30-1</ListID><Name>Ann Lee</Name><FullName>Ann Lee</FullName><Phone>555-1000</Phone></CustomerRet>" &
            "</QBCompany>")
        Return file
    End Function

    ' A .qbw file that the host stand-in cannot open.
    Function NotACompanyFile() As String
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".qbw")
        IO.File.WriteAllText(file, "not a company file")
        Return file
    End Function

    Function Requests() As String
        Return If(File.Exists(Server.RequestLog), File.ReadAllText(Server.RequestLog), "")
    End Function

    Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Sub Click(ByVal form As Form, ByVal button As String)
        Find(Of Button)(form, button).PerformClick()
    End Sub

    ' Hides and disposes every wizard form a test left open, so the next test gets new default instances.
    Sub Finish()
        answerer.Stop()
        For Each f As Form In New ArrayList(Application.OpenForms)
            isExitConfirmed = True
            f.Dispose()
        Next
        isExitConfirmed = False
    End Sub
End Module
