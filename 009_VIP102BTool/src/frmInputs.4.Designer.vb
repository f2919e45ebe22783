Partial Class frmInputs
    Inherits System.Windows.Forms.Form

End Class
