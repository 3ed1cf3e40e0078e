' The "Create new Trial" dialog frmMain_1 opens from its (hidden) link: a plain form, no sign-up.
Public Class frmNewAccount
    Inherits System.Windows.Forms.Form
End Class
