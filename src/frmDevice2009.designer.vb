Partial Class frmDevice2009
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnLoadFactoryDefaults As System.Windows.Forms.Button

    Friend WithEvents tmrSave As System.Windows.Forms.Timer

    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtOperator As System.Windows.Forms.TextBox
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents pnlParameterSetting2 As System.Windows.Forms.Panel
    Friend WithEvents pnlParameterSetting1 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pnlROM As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtCradleRomNo As System.Windows.Forms.TextBox

    Friend WithEvents txtSUM As System.Windows.Forms.TextBox
    Friend WithEvents txtCradleSUM As System.Windows.Forms.TextBox
    Friend WithEvents lblSpaceCount As System.Windows.Forms.Label

    Friend WithEvents tabOption As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlOption1 As System.Windows.Forms.Panel
    Friend WithEvents pnlOxyAlarm As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents rdoL_LL As System.Windows.Forms.RadioButton
    Friend WithEvents pnlCheck As System.Windows.Forms.Panel
    Friend WithEvents txtUserPasswd As System.Windows.Forms.TextBox
    Friend WithEvents chkEnablePasswd As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoZero As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmLatching As System.Windows.Forms.CheckBox
    Friend WithEvents chkCalLimitDisp As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogOverwirte As System.Windows.Forms.CheckBox
    Friend WithEvents pnlCalLimit As System.Windows.Forms.Panel
    Friend WithEvents rdoCalLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCalLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents rdoL_H As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents pnlOption2 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents rdoBumpLimitTypeDisable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeEnable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBumpLimitTypeNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents nudCalAfterBump As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents chkCalAfterBump As System.Windows.Forms.CheckBox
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
    Friend WithEvents Label23 As System.Windows.Forms.Label

End Class
