Partial Class frmDevice2009
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtStationID As System.Windows.Forms.TextBox
    Friend WithEvents cmbSensor As System.Windows.Forms.ComboBox
    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView
End Class
