Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkEveryTime As System.Windows.Forms.CheckBox
    Friend WithEvents nudWaitTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label30 As System.Windows.Forms.Label
End Class
