Namespace My
    ' The program's start: the wizard opens on its first step; the steps are the forms' default instances.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.QB_Setup_Wizard.frmLogin
        End Sub
    End Class
End Namespace
