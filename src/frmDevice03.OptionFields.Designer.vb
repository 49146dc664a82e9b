Partial Class frmDevice03
    Inherits System.Windows.Forms.Form

    Friend WithEvents nudBumpThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents nudBumpTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents chkBumpFunction As System.Windows.Forms.CheckBox
    Friend WithEvents chkBumpRemainder As System.Windows.Forms.CheckBox
    Friend WithEvents nudBumpInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents chkDemanZero As System.Windows.Forms.CheckBox
    Friend WithEvents cmbDestination As System.Windows.Forms.ComboBox
    Friend WithEvents chkBeep As System.Windows.Forms.CheckBox
    Friend WithEvents cmbSensor As System.Windows.Forms.ComboBox
    Friend WithEvents rdoH_HH As System.Windows.Forms.RadioButton
    Friend WithEvents chkTrurnOffProtection As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmLatching2nd As System.Windows.Forms.CheckBox
    Friend WithEvents chkTWApattern As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoWakeup As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents rdoDay As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDaily As System.Windows.Forms.RadioButton
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents nudCalTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkDispMaxSpan As System.Windows.Forms.CheckBox
    Friend WithEvents cmbFailAct As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents dtpSensorStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkBuzzerSelect As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtStationID As System.Windows.Forms.TextBox
    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView

End Class
