''' <summary>
''' The program's start: log4net reads its settings from the program's .config, then frmMain runs
''' in the tray (its Load starts the profiles). A Class, not a Module or frmMain, holds Main so the
''' imported GPCommon.Main stays visible to frmMain.
''' </summary>
Friend Class Program
    <STAThread>
    Shared Sub Main()
        log4net.Config.XmlConfigurator.Configure()
        Application.EnableVisualStyles()
        Application.Run(New frmMain)
    End Sub
End Class
