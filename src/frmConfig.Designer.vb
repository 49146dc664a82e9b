Option Explicit On
Option Strict On

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuParameter As System.Windows.Forms.ContextMenu
    Friend WithEvents mniReset As System.Windows.Forms.MenuItem
    Friend WithEvents mniSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mniDescription As System.Windows.Forms.MenuItem
    Friend WithEvents chdMemo As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents tpgParameter As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents btnRef As System.Windows.Forms.Button
    Friend WithEvents nudAutoBumpInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkAutoBump As System.Windows.Forms.CheckBox
    Friend WithEvents chkManualBump As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoCal As System.Windows.Forms.CheckBox
    Friend WithEvents chkManualCal As System.Windows.Forms.CheckBox
    Friend WithEvents nudDownLoadInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkClaerLog As System.Windows.Forms.CheckBox
    Friend WithEvents chkDownLoad As System.Windows.Forms.CheckBox
    Friend WithEvents nudAutoOffTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkChangePara As System.Windows.Forms.CheckBox
    Friend WithEvents nudExpireNotice As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkSetCylinder As System.Windows.Forms.CheckBox
    Friend WithEvents tpgProperty As System.Windows.Forms.TabPage
    Friend WithEvents nudAutoCalInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents tpgDatabase As System.Windows.Forms.TabPage
    Friend WithEvents tpgSensor As System.Windows.Forms.TabPage
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents tmrWait As System.Windows.Forms.Timer
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents nudThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents cmbBumpTime As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkInitOrder As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rdoCalAllgas As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCal4gas As System.Windows.Forms.RadioButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents rdoBumpAllgas As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBump4gas As System.Windows.Forms.RadioButton
    Friend WithEvents chkFastBump As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
End Class
