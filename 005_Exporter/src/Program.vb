''' <summary>
''' The program's start: log4net reads its settings from the program's .config, then frmMain runs
''' in the tray. Show raises Load, which starts the profiles; the Visible = False that Load sets is
''' undone by the Show still under way, so the window is hidden once Show returns (a "$name" debug
''' run shows it again). A Class, not a Module or frmMain, holds Main so the imported GPCommon.Main
''' stays visible to frmMain.
''' </summary>
Friend Class Program
    <STAThread>
    Shared Sub Main()
        log4net.Config.XmlConfigurator.Configure()
        Application.EnableVisualStyles()
        Dim tray As New frmMain
        tray.Show()
        tray.Visible = False
        Application.Run()
    End Sub
End Class
