' The "Create new Trial" dialog frmLogin opens from its (hidden) link: a plain form, no sign-up.
Public Class frmNewAccount
    Inherits System.Windows.Forms.Form
End Class
