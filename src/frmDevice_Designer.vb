Partial Class frmDevice
    Inherits System.Windows.Forms.Form

End Class
