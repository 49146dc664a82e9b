Partial Class frmDevice
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkCalLimitDisp As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogOverwirte As System.Windows.Forms.CheckBox
    Friend WithEvents pnlCalLimit As System.Windows.Forms.Panel
    Friend WithEvents rdoCalLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents pnlOption2 As System.Windows.Forms.Panel
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents cmbLBmode As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents chkRelativeResponse As System.Windows.Forms.CheckBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents cmbCatUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents cmbBattery As System.Windows.Forms.ComboBox
    Friend WithEvents nudContrast As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents nudBacklight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents chkLogaClear As System.Windows.Forms.CheckBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents chkSpanFactorDisp As System.Windows.Forms.CheckBox
    Friend WithEvents cmbDateTime As System.Windows.Forms.ComboBox
    Friend WithEvents nudBhTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents cmbLang As System.Windows.Forms.ComboBox
    Friend WithEvents rdoL_H As System.Windows.Forms.RadioButton
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents cmbBeep As System.Windows.Forms.ComboBox
    Friend WithEvents cmbGasName As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCATEV As System.Windows.Forms.ComboBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents cmbCatDispUnit As System.Windows.Forms.ComboBox
    Friend WithEvents chkLeakBuzzer As System.Windows.Forms.CheckBox
    Friend WithEvents chkME As System.Windows.Forms.CheckBox
    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView

End Class
