Partial Class frmDeviceCX2
    Inherits System.Windows.Forms.Form

End Class
