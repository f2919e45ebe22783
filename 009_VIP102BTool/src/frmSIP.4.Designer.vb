Imports System.Windows.Forms
Partial Class frmSIP
    Inherits System.Windows.Forms.Form

End Class
