Partial Class frmDevice03
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txtHeaderUserID = New System.Windows.Forms.TextBox
        Me.txtHeaderDateTime = New System.Windows.Forms.TextBox
        Me.tabInstrument = New System.Windows.Forms.TabControl
        Me.tpgParameterSetting = New System.Windows.Forms.TabPage
        Me.tabOption = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.pnlOption1 = New System.Windows.Forms.Panel
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.pnlOxyAlarm = New System.Windows.Forms.Panel
        Me.rdoH_HH = New System.Windows.Forms.RadioButton
        Me.rdoL_H = New System.Windows.Forms.RadioButton
        Me.Label21 = New System.Windows.Forms.Label
        Me.rdoL_LL = New System.Windows.Forms.RadioButton
        Me.pnlCheck = New System.Windows.Forms.Panel
        Me.chkDemanZero = New System.Windows.Forms.CheckBox
        Me.txtUserPasswd = New System.Windows.Forms.TextBox
        Me.chkTrurnOffProtection = New System.Windows.Forms.CheckBox
        Me.chkEnablePasswd = New System.Windows.Forms.CheckBox
        Me.chkAutoZero = New System.Windows.Forms.CheckBox
        Me.chkAlarmLatching2nd = New System.Windows.Forms.CheckBox
        Me.chkAlarmLatching = New System.Windows.Forms.CheckBox
        Me.chkTWApattern = New System.Windows.Forms.CheckBox
        Me.chkCalLimitDisp = New System.Windows.Forms.CheckBox
        Me.chkLogOverwirte = New System.Windows.Forms.CheckBox
        Me.pnlCalLimit = New System.Windows.Forms.Panel
        Me.rdoCalLimitTypeDisable = New System.Windows.Forms.RadioButton
        Me.rdoCalLimitTypeEnable = New System.Windows.Forms.RadioButton
        Me.rdoCalLimitTypeNone = New System.Windows.Forms.RadioButton
        Me.Label24 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.pnlOption2 = New System.Windows.Forms.Panel
        Me.dtpSensorStart = New System.Windows.Forms.DateTimePicker
        Me.chkAutoWakeup = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.dtpDate = New System.Windows.Forms.DateTimePicker
        Me.rdoDay = New System.Windows.Forms.RadioButton
        Me.rdoDaily = New System.Windows.Forms.RadioButton
        Me.dtpTime = New System.Windows.Forms.DateTimePicker
        Me.Label5 = New System.Windows.Forms.Label
        Me.nudCalTime = New System.Windows.Forms.NumericUpDown
        Me.chkBuzzerSelect = New System.Windows.Forms.CheckBox
        Me.chkDispMaxSpan = New System.Windows.Forms.CheckBox
        Me.chkBeep = New System.Windows.Forms.CheckBox
        Me.cmbFailAct = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbDestination = New System.Windows.Forms.ComboBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.nudBacklight = New System.Windows.Forms.NumericUpDown
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.pnlOption3 = New System.Windows.Forms.Panel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.nudCalAfterBump = New System.Windows.Forms.NumericUpDown
        Me.Label31 = New System.Windows.Forms.Label
        Me.chkCalAfterBump = New System.Windows.Forms.CheckBox
        Me.nudBumpThreshold = New System.Windows.Forms.NumericUpDown
        Me.Label33 = New System.Windows.Forms.Label
        Me.nudBumpTime = New System.Windows.Forms.NumericUpDown
        Me.Label34 = New System.Windows.Forms.Label
        Me.chkBumpFunction = New System.Windows.Forms.CheckBox
        Me.chkBumpRemainder = New System.Windows.Forms.CheckBox
        Me.nudBumpInterval = New System.Windows.Forms.NumericUpDown
        Me.Label35 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.rdoBumpLimitTypeDisable = New System.Windows.Forms.RadioButton
        Me.rdoBumpLimitTypeEnable = New System.Windows.Forms.RadioButton
        Me.rdoBumpLimitTypeNone = New System.Windows.Forms.RadioButton
        Me.Label30 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtMemo = New System.Windows.Forms.TextBox
        Me.pnlParameterSetting2 = New System.Windows.Forms.Panel
        Me.Label8 = New System.Windows.Forms.Label
        Me.pnlROM = New System.Windows.Forms.Panel
        Me.txtRomNo = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtCradleRomNo = New System.Windows.Forms.TextBox
        Me.txtSUM = New System.Windows.Forms.TextBox
        Me.txtCradleSUM = New System.Windows.Forms.TextBox
        Me.txtHeaderSNO = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.txtOperator = New System.Windows.Forms.TextBox
        Me.pnlParameterSetting1 = New System.Windows.Forms.Panel
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.txtStationID = New System.Windows.Forms.TextBox
        Me.nudSamInterval = New System.Windows.Forms.NumericUpDown
        Me.nudCalInterval = New System.Windows.Forms.NumericUpDown
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtSerialNo = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.tpgSensorSetting = New System.Windows.Forms.TabPage
        Me.cmbSensor = New System.Windows.Forms.ComboBox
        Me.dgvSensor = New System.Windows.Forms.DataGridView
        Me.btnLoadFactoryDefaults = New System.Windows.Forms.Button
        Me.btnLoadUserDefaults = New System.Windows.Forms.Button
        Me.txtHeaderModel = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtHeaderSerialNo = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtHeaderStationID = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtHeaderLoadDate = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnViewLogs = New System.Windows.Forms.Button
        Me.tmrSave = New System.Windows.Forms.Timer(Me.components)
        Me.lblSpaceCount = New System.Windows.Forms.Label
        Me.tabInstrument.SuspendLayout()
        Me.tpgParameterSetting.SuspendLayout()
        Me.tabOption.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.pnlOption1.SuspendLayout()
        Me.pnlOxyAlarm.SuspendLayout()
        Me.pnlCheck.SuspendLayout()
        Me.pnlCalLimit.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.pnlOption2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.nudCalTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBacklight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.pnlOption3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.nudCalAfterBump, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBumpInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlParameterSetting2.SuspendLayout()
        Me.pnlROM.SuspendLayout()
        Me.pnlParameterSetting1.SuspendLayout()
        CType(Me.nudSamInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCalInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgSensorSetting.SuspendLayout()
        CType(Me.dgvSensor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtHeaderUserID
        '
        Me.txtHeaderUserID.Location = New System.Drawing.Point(360, 47)
        Me.txtHeaderUserID.Name = "txtHeaderUserID"
        Me.txtHeaderUserID.ReadOnly = True
        Me.txtHeaderUserID.Size = New System.Drawing.Size(152, 27)
        Me.txtHeaderUserID.TabIndex = 2
        Me.txtHeaderUserID.TabStop = False
        '
        'txtHeaderDateTime
        '
        Me.txtHeaderDateTime.Location = New System.Drawing.Point(600, 16)
        Me.txtHeaderDateTime.Name = "txtHeaderDateTime"
        Me.txtHeaderDateTime.ReadOnly = True
        Me.txtHeaderDateTime.Size = New System.Drawing.Size(168, 27)
        Me.txtHeaderDateTime.TabIndex = 5
        Me.txtHeaderDateTime.TabStop = False
        '
        'tabInstrument
        '
        Me.tabInstrument.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabInstrument.Controls.Add(Me.tpgParameterSetting)
        Me.tabInstrument.Controls.Add(Me.tpgSensorSetting)
        Me.tabInstrument.Location = New System.Drawing.Point(8, 90)
        Me.tabInstrument.Name = "tabInstrument"
        Me.tabInstrument.SelectedIndex = 0
        Me.tabInstrument.Size = New System.Drawing.Size(852, 458)
        Me.tabInstrument.TabIndex = 0
        '
        'tpgParameterSetting
        '
        Me.tpgParameterSetting.Controls.Add(Me.tabOption)
        Me.tpgParameterSetting.Controls.Add(Me.Panel1)
        Me.tpgParameterSetting.Controls.Add(Me.pnlParameterSetting2)
        Me.tpgParameterSetting.Controls.Add(Me.pnlParameterSetting1)
        Me.tpgParameterSetting.Location = New System.Drawing.Point(4, 28)
        Me.tpgParameterSetting.Name = "tpgParameterSetting"
        Me.tpgParameterSetting.Size = New System.Drawing.Size(844, 426)
        Me.tpgParameterSetting.TabIndex = 0
        Me.tpgParameterSetting.Text = "Parameter"
        Me.tpgParameterSetting.UseVisualStyleBackColor = True
        '
        'tabOption
        '
        Me.tabOption.Controls.Add(Me.TabPage1)
        Me.tabOption.Controls.Add(Me.TabPage2)
        Me.tabOption.Controls.Add(Me.TabPage3)
        Me.tabOption.Location = New System.Drawing.Point(0, 190)
        Me.tabOption.Name = "tabOption"
        Me.tabOption.SelectedIndex = 0
        Me.tabOption.Size = New System.Drawing.Size(832, 240)
        Me.tabOption.TabIndex = 22
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.pnlOption1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(824, 208)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Option 1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'pnlOption1
        '
        Me.pnlOption1.Controls.Add(Me.GroupBox3)
        Me.pnlOption1.Controls.Add(Me.pnlOxyAlarm)
        Me.pnlOption1.Controls.Add(Me.pnlCheck)
        Me.pnlOption1.Controls.Add(Me.pnlCalLimit)
        Me.pnlOption1.Enabled = False
        Me.pnlOption1.Location = New System.Drawing.Point(3, 6)
        Me.pnlOption1.Name = "pnlOption1"
        Me.pnlOption1.Size = New System.Drawing.Size(830, 212)
        Me.pnlOption1.TabIndex = 24
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(5, 89)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(800, 4)
        Me.GroupBox3.TabIndex = 23
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "GroupBox1"
        '
        'pnlOxyAlarm
        '
        Me.pnlOxyAlarm.Controls.Add(Me.rdoH_HH)
        Me.pnlOxyAlarm.Controls.Add(Me.rdoL_H)
        Me.pnlOxyAlarm.Controls.Add(Me.Label21)
        Me.pnlOxyAlarm.Controls.Add(Me.rdoL_LL)
        Me.pnlOxyAlarm.Location = New System.Drawing.Point(65, 7)
        Me.pnlOxyAlarm.Name = "pnlOxyAlarm"
        Me.pnlOxyAlarm.Size = New System.Drawing.Size(340, 79)
        Me.pnlOxyAlarm.TabIndex = 16
        '
        'rdoH_HH
        '
        Me.rdoH_HH.AutoSize = True
        Me.rdoH_HH.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoH_HH.Location = New System.Drawing.Point(152, 52)
        Me.rdoH_HH.Name = "rdoH_HH"
        Me.rdoH_HH.Size = New System.Drawing.Size(162, 23)
        Me.rdoH_HH.TabIndex = 4
        Me.rdoH_HH.Text = "Both Alarms Rising"
        '
        'rdoL_H
        '
        Me.rdoL_H.AutoSize = True
        Me.rdoL_H.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoL_H.Location = New System.Drawing.Point(152, 5)
        Me.rdoL_H.Name = "rdoL_H"
        Me.rdoL_H.Size = New System.Drawing.Size(152, 23)
        Me.rdoL_H.TabIndex = 3
        Me.rdoL_H.Text = "Falling and Rising"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label21.Location = New System.Drawing.Point(0, 5)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(143, 19)
        Me.Label21.TabIndex = 2
        Me.Label21.Text = "OXY Alarm Pattern"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoL_LL
        '
        Me.rdoL_LL.AutoSize = True
        Me.rdoL_LL.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoL_LL.Location = New System.Drawing.Point(152, 29)
        Me.rdoL_LL.Name = "rdoL_LL"
        Me.rdoL_LL.Size = New System.Drawing.Size(165, 23)
        Me.rdoL_LL.TabIndex = 1
        Me.rdoL_LL.Text = "Both Alarms Falling"
        '
        'pnlCheck
        '
        Me.pnlCheck.Controls.Add(Me.chkDemanZero)
        Me.pnlCheck.Controls.Add(Me.txtUserPasswd)
        Me.pnlCheck.Controls.Add(Me.chkTrurnOffProtection)
        Me.pnlCheck.Controls.Add(Me.chkEnablePasswd)
        Me.pnlCheck.Controls.Add(Me.chkAutoZero)
        Me.pnlCheck.Controls.Add(Me.chkAlarmLatching2nd)
        Me.pnlCheck.Controls.Add(Me.chkAlarmLatching)
        Me.pnlCheck.Controls.Add(Me.chkTWApattern)
        Me.pnlCheck.Controls.Add(Me.chkCalLimitDisp)
        Me.pnlCheck.Controls.Add(Me.chkLogOverwirte)
        Me.pnlCheck.Location = New System.Drawing.Point(65, 96)
        Me.pnlCheck.Name = "pnlCheck"
        Me.pnlCheck.Size = New System.Drawing.Size(757, 96)
        Me.pnlCheck.TabIndex = 18
        '
        'chkDemanZero
        '
        Me.chkDemanZero.AutoSize = True
        Me.chkDemanZero.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDemanZero.Location = New System.Drawing.Point(346, 66)
        Me.chkDemanZero.Name = "chkDemanZero"
        Me.chkDemanZero.Size = New System.Drawing.Size(232, 23)
        Me.chkDemanZero.TabIndex = 28
        Me.chkDemanZero.Text = "Zero Adjustment on demand"
        '
        'txtUserPasswd
        '
        Me.txtUserPasswd.Location = New System.Drawing.Point(676, 66)
        Me.txtUserPasswd.MaxLength = 4
        Me.txtUserPasswd.Name = "txtUserPasswd"
        Me.txtUserPasswd.Size = New System.Drawing.Size(56, 27)
        Me.txtUserPasswd.TabIndex = 11
        Me.txtUserPasswd.Text = "9999"
        '
        'chkTrurnOffProtection
        '
        Me.chkTrurnOffProtection.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkTrurnOffProtection.Location = New System.Drawing.Point(564, 8)
        Me.chkTrurnOffProtection.Name = "chkTrurnOffProtection"
        Me.chkTrurnOffProtection.Size = New System.Drawing.Size(181, 24)
        Me.chkTrurnOffProtection.TabIndex = 9
        Me.chkTrurnOffProtection.Text = "Power Off Protection"
        '
        'chkEnablePasswd
        '
        Me.chkEnablePasswd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkEnablePasswd.Location = New System.Drawing.Point(564, 37)
        Me.chkEnablePasswd.Name = "chkEnablePasswd"
        Me.chkEnablePasswd.Size = New System.Drawing.Size(188, 24)
        Me.chkEnablePasswd.TabIndex = 9
        Me.chkEnablePasswd.Text = "Password Protection"
        '
        'chkAutoZero
        '
        Me.chkAutoZero.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAutoZero.Location = New System.Drawing.Point(346, 37)
        Me.chkAutoZero.Name = "chkAutoZero"
        Me.chkAutoZero.Size = New System.Drawing.Size(188, 24)
        Me.chkAutoZero.TabIndex = 7
        Me.chkAutoZero.Text = "Auto Fresh Air Adj"
        '
        'chkAlarmLatching2nd
        '
        Me.chkAlarmLatching2nd.AutoSize = True
        Me.chkAlarmLatching2nd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAlarmLatching2nd.Location = New System.Drawing.Point(3, 37)
        Me.chkAlarmLatching2nd.Name = "chkAlarmLatching2nd"
        Me.chkAlarmLatching2nd.Size = New System.Drawing.Size(167, 23)
        Me.chkAlarmLatching2nd.TabIndex = 4
        Me.chkAlarmLatching2nd.Text = "2nd Alarm Latching"
        '
        'chkAlarmLatching
        '
        Me.chkAlarmLatching.AutoSize = True
        Me.chkAlarmLatching.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAlarmLatching.Location = New System.Drawing.Point(4, 8)
        Me.chkAlarmLatching.Name = "chkAlarmLatching"
        Me.chkAlarmLatching.Size = New System.Drawing.Size(161, 23)
        Me.chkAlarmLatching.TabIndex = 4
        Me.chkAlarmLatching.Text = "1st Alarm Latching"
        '
        'chkTWApattern
        '
        Me.chkTWApattern.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkTWApattern.Location = New System.Drawing.Point(346, 8)
        Me.chkTWApattern.Name = "chkTWApattern"
        Me.chkTWApattern.Size = New System.Drawing.Size(155, 24)
        Me.chkTWApattern.TabIndex = 1
        Me.chkTWApattern.Text = "A-1H"
        '
        'chkCalLimitDisp
        '
        Me.chkCalLimitDisp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkCalLimitDisp.Location = New System.Drawing.Point(174, 8)
        Me.chkCalLimitDisp.Name = "chkCalLimitDisp"
        Me.chkCalLimitDisp.Size = New System.Drawing.Size(155, 24)
        Me.chkCalLimitDisp.TabIndex = 1
        Me.chkCalLimitDisp.Text = "Cal Reminder"
        '
        'chkLogOverwirte
        '
        Me.chkLogOverwirte.AutoSize = True
        Me.chkLogOverwirte.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkLogOverwirte.Location = New System.Drawing.Point(174, 37)
        Me.chkLogOverwirte.Name = "chkLogOverwirte"
        Me.chkLogOverwirte.Size = New System.Drawing.Size(165, 23)
        Me.chkLogOverwirte.TabIndex = 6
        Me.chkLogOverwirte.Text = "Data Log Overwrite"
        '
        'pnlCalLimit
        '
        Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeDisable)
        Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeEnable)
        Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeNone)
        Me.pnlCalLimit.Controls.Add(Me.Label24)
        Me.pnlCalLimit.Location = New System.Drawing.Point(411, 7)
        Me.pnlCalLimit.Name = "pnlCalLimit"
        Me.pnlCalLimit.Size = New System.Drawing.Size(404, 79)
        Me.pnlCalLimit.TabIndex = 17
        '
        'rdoCalLimitTypeDisable
        '
        Me.rdoCalLimitTypeDisable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCalLimitTypeDisable.Location = New System.Drawing.Point(216, 28)
        Me.rdoCalLimitTypeDisable.Name = "rdoCalLimitTypeDisable"
        Me.rdoCalLimitTypeDisable.Size = New System.Drawing.Size(136, 24)
        Me.rdoCalLimitTypeDisable.TabIndex = 1
        Me.rdoCalLimitTypeDisable.Text = "Must Calibrate"
        '
        'rdoCalLimitTypeEnable
        '
        Me.rdoCalLimitTypeEnable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCalLimitTypeEnable.Location = New System.Drawing.Point(216, 4)
        Me.rdoCalLimitTypeEnable.Name = "rdoCalLimitTypeEnable"
        Me.rdoCalLimitTypeEnable.Size = New System.Drawing.Size(136, 24)
        Me.rdoCalLimitTypeEnable.TabIndex = 0
        Me.rdoCalLimitTypeEnable.Text = "Confirm to Cal"
        '
        'rdoCalLimitTypeNone
        '
        Me.rdoCalLimitTypeNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCalLimitTypeNone.Location = New System.Drawing.Point(216, 52)
        Me.rdoCalLimitTypeNone.Name = "rdoCalLimitTypeNone"
        Me.rdoCalLimitTypeNone.Size = New System.Drawing.Size(170, 24)
        Me.rdoCalLimitTypeNone.TabIndex = 2
        Me.rdoCalLimitTypeNone.Text = "Notification Only"
        '
        'Label24
        '
        Me.Label24.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label24.Location = New System.Drawing.Point(30, 5)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(132, 24)
        Me.Label24.TabIndex = 4
        Me.Label24.Text = "Cal past due Act"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.pnlOption2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(824, 214)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Option 2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'pnlOption2
        '
        Me.pnlOption2.Controls.Add(Me.dtpSensorStart)
        Me.pnlOption2.Controls.Add(Me.chkAutoWakeup)
        Me.pnlOption2.Controls.Add(Me.Panel2)
        Me.pnlOption2.Controls.Add(Me.chkBuzzerSelect)
        Me.pnlOption2.Controls.Add(Me.chkDispMaxSpan)
        Me.pnlOption2.Controls.Add(Me.chkBeep)
        Me.pnlOption2.Controls.Add(Me.cmbFailAct)
        Me.pnlOption2.Controls.Add(Me.Label9)
        Me.pnlOption2.Controls.Add(Me.cmbDestination)
        Me.pnlOption2.Controls.Add(Me.Label23)
        Me.pnlOption2.Controls.Add(Me.nudBacklight)
        Me.pnlOption2.Controls.Add(Me.Label10)
        Me.pnlOption2.Controls.Add(Me.Label29)
        Me.pnlOption2.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOption2.Enabled = False
        Me.pnlOption2.Location = New System.Drawing.Point(3, 3)
        Me.pnlOption2.Name = "pnlOption2"
        Me.pnlOption2.Size = New System.Drawing.Size(818, 198)
        Me.pnlOption2.TabIndex = 18
        '
        'dtpSensorStart
        '
        Me.dtpSensorStart.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpSensorStart.Location = New System.Drawing.Point(653, 149)
        Me.dtpSensorStart.Name = "dtpSensorStart"
        Me.dtpSensorStart.Size = New System.Drawing.Size(158, 27)
        Me.dtpSensorStart.TabIndex = 52
        '
        'chkAutoWakeup
        '
        Me.chkAutoWakeup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAutoWakeup.Location = New System.Drawing.Point(374, 21)
        Me.chkAutoWakeup.Name = "chkAutoWakeup"
        Me.chkAutoWakeup.Size = New System.Drawing.Size(137, 24)
        Me.chkAutoWakeup.TabIndex = 50
        Me.chkAutoWakeup.Text = "Auto Wake Up "
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.dtpDate)
        Me.Panel2.Controls.Add(Me.rdoDay)
        Me.Panel2.Controls.Add(Me.rdoDaily)
        Me.Panel2.Controls.Add(Me.dtpTime)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.nudCalTime)
        Me.Panel2.Location = New System.Drawing.Point(526, 17)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(292, 126)
        Me.Panel2.TabIndex = 54
        '
        'dtpDate
        '
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDate.Location = New System.Drawing.Point(127, 3)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(158, 27)
        Me.dtpDate.TabIndex = 52
        '
        'rdoDay
        '
        Me.rdoDay.AutoSize = True
        Me.rdoDay.Location = New System.Drawing.Point(107, 12)
        Me.rdoDay.Name = "rdoDay"
        Me.rdoDay.Size = New System.Drawing.Size(14, 13)
        Me.rdoDay.TabIndex = 53
        Me.rdoDay.UseVisualStyleBackColor = True
        '
        'rdoDaily
        '
        Me.rdoDaily.AutoSize = True
        Me.rdoDaily.Location = New System.Drawing.Point(107, 36)
        Me.rdoDaily.Name = "rdoDaily"
        Me.rdoDaily.Size = New System.Drawing.Size(62, 23)
        Me.rdoDaily.TabIndex = 53
        Me.rdoDaily.Text = "Daily"
        Me.rdoDaily.UseVisualStyleBackColor = True
        '
        'dtpTime
        '
        Me.dtpTime.CustomFormat = "HH:mm"
        Me.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTime.Location = New System.Drawing.Point(10, 3)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = New System.Drawing.Size(85, 27)
        Me.dtpTime.TabIndex = 52
        '
        'Label5
        '
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(6, 82)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(201, 27)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "One Touch Cal Time(sec)"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudCalTime
        '
        Me.nudCalTime.Location = New System.Drawing.Point(213, 82)
        Me.nudCalTime.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nudCalTime.Name = "nudCalTime"
        Me.nudCalTime.Size = New System.Drawing.Size(72, 27)
        Me.nudCalTime.TabIndex = 33
        Me.nudCalTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkBuzzerSelect
        '
        Me.chkBuzzerSelect.AutoSize = True
        Me.chkBuzzerSelect.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBuzzerSelect.Location = New System.Drawing.Point(374, 99)
        Me.chkBuzzerSelect.Name = "chkBuzzerSelect"
        Me.chkBuzzerSelect.Size = New System.Drawing.Size(142, 23)
        Me.chkBuzzerSelect.TabIndex = 50
        Me.chkBuzzerSelect.Text = "Buzzer Selection"
        '
        'chkDispMaxSpan
        '
        Me.chkDispMaxSpan.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDispMaxSpan.Location = New System.Drawing.Point(201, 149)
        Me.chkDispMaxSpan.Name = "chkDispMaxSpan"
        Me.chkDispMaxSpan.Size = New System.Drawing.Size(230, 24)
        Me.chkDispMaxSpan.TabIndex = 50
        Me.chkDispMaxSpan.Text = "Display Maximum Span"
        '
        'chkBeep
        '
        Me.chkBeep.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBeep.Location = New System.Drawing.Point(23, 149)
        Me.chkBeep.Name = "chkBeep"
        Me.chkBeep.Size = New System.Drawing.Size(172, 24)
        Me.chkBeep.TabIndex = 50
        Me.chkBeep.Text = "Confirmation Lamp"
        '
        'cmbFailAct
        '
        Me.cmbFailAct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFailAct.FormattingEnabled = True
        Me.cmbFailAct.Items.AddRange(New Object() {"No Action", "Must Calibrate"})
        Me.cmbFailAct.Location = New System.Drawing.Point(201, 20)
        Me.cmbFailAct.Name = "cmbFailAct"
        Me.cmbFailAct.Size = New System.Drawing.Size(128, 27)
        Me.cmbFailAct.TabIndex = 47
        Me.cmbFailAct.Visible = False
        '
        'Label9
        '
        Me.Label9.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label9.Location = New System.Drawing.Point(20, 21)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(175, 20)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Bump Test fail due Act"
        Me.Label9.Visible = False
        '
        'cmbDestination
        '
        Me.cmbDestination.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDestination.FormattingEnabled = True
        Me.cmbDestination.Items.AddRange(New Object() {"Domestic", "Foreign"})
        Me.cmbDestination.Location = New System.Drawing.Point(201, 61)
        Me.cmbDestination.Name = "cmbDestination"
        Me.cmbDestination.Size = New System.Drawing.Size(128, 27)
        Me.cmbDestination.TabIndex = 47
        Me.cmbDestination.Visible = False
        '
        'Label23
        '
        Me.Label23.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label23.Location = New System.Drawing.Point(20, 61)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(109, 20)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Destination"
        Me.Label23.Visible = False
        '
        'nudBacklight
        '
        Me.nudBacklight.Location = New System.Drawing.Point(201, 101)
        Me.nudBacklight.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudBacklight.Name = "nudBacklight"
        Me.nudBacklight.Size = New System.Drawing.Size(72, 27)
        Me.nudBacklight.TabIndex = 33
        Me.nudBacklight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBacklight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label10
        '
        Me.Label10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label10.Location = New System.Drawing.Point(511, 149)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(136, 27)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "Sensor Start Day"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label29
        '
        Me.Label29.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label29.Location = New System.Drawing.Point(19, 99)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(136, 27)
        Me.Label29.TabIndex = 34
        Me.Label29.Text = "Backlight Delay"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.pnlOption3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 28)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(824, 208)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Option 3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'pnlOption3
        '
        Me.pnlOption3.Controls.Add(Me.GroupBox2)
        Me.pnlOption3.Controls.Add(Me.chkBumpFunction)
        Me.pnlOption3.Controls.Add(Me.chkBumpRemainder)
        Me.pnlOption3.Controls.Add(Me.nudBumpInterval)
        Me.pnlOption3.Controls.Add(Me.Label35)
        Me.pnlOption3.Controls.Add(Me.Panel5)
        Me.pnlOption3.Enabled = False
        Me.pnlOption3.Location = New System.Drawing.Point(-3, -2)
        Me.pnlOption3.Name = "pnlOption3"
        Me.pnlOption3.Size = New System.Drawing.Size(830, 212)
        Me.pnlOption3.TabIndex = 25
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.nudCalAfterBump)
        Me.GroupBox2.Controls.Add(Me.Label31)
        Me.GroupBox2.Controls.Add(Me.chkCalAfterBump)
        Me.GroupBox2.Controls.Add(Me.nudBumpThreshold)
        Me.GroupBox2.Controls.Add(Me.Label33)
        Me.GroupBox2.Controls.Add(Me.nudBumpTime)
        Me.GroupBox2.Controls.Add(Me.Label34)
        Me.GroupBox2.Location = New System.Drawing.Point(50, 106)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(731, 91)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Bump Test Parameter"
        '
        'nudCalAfterBump
        '
        Me.nudCalAfterBump.Increment = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudCalAfterBump.Location = New System.Drawing.Point(643, 52)
        Me.nudCalAfterBump.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nudCalAfterBump.Minimum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudCalAfterBump.Name = "nudCalAfterBump"
        Me.nudCalAfterBump.Size = New System.Drawing.Size(72, 27)
        Me.nudCalAfterBump.TabIndex = 21
        Me.nudCalAfterBump.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudCalAfterBump.Value = New Decimal(New Integer() {90, 0, 0, 0})
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label31.Location = New System.Drawing.Point(300, 52)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(324, 19)
        Me.Label31.TabIndex = 22
        Me.Label31.Text = "Calibration Time(sec) after Bump Test Failed"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkCalAfterBump
        '
        Me.chkCalAfterBump.AutoSize = True
        Me.chkCalAfterBump.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkCalAfterBump.Location = New System.Drawing.Point(18, 52)
        Me.chkCalAfterBump.Name = "chkCalAfterBump"
        Me.chkCalAfterBump.Size = New System.Drawing.Size(268, 23)
        Me.chkCalAfterBump.TabIndex = 20
        Me.chkCalAfterBump.Text = "Calibration after Bump Test Failed"
        '
        'nudBumpThreshold
        '
        Me.nudBumpThreshold.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudBumpThreshold.Location = New System.Drawing.Point(642, 19)
        Me.nudBumpThreshold.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudBumpThreshold.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudBumpThreshold.Name = "nudBumpThreshold"
        Me.nudBumpThreshold.Size = New System.Drawing.Size(72, 27)
        Me.nudBumpThreshold.TabIndex = 18
        Me.nudBumpThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBumpThreshold.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label33
        '
        Me.Label33.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label33.Location = New System.Drawing.Point(396, 19)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(228, 27)
        Me.Label33.TabIndex = 19
        Me.Label33.Text = "Bump Test Threshold(%)"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nudBumpTime
        '
        Me.nudBumpTime.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudBumpTime.Location = New System.Drawing.Point(228, 19)
        Me.nudBumpTime.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.nudBumpTime.Minimum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudBumpTime.Name = "nudBumpTime"
        Me.nudBumpTime.Size = New System.Drawing.Size(72, 27)
        Me.nudBumpTime.TabIndex = 16
        Me.nudBumpTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBumpTime.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label34
        '
        Me.Label34.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label34.Location = New System.Drawing.Point(34, 19)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(178, 27)
        Me.Label34.TabIndex = 17
        Me.Label34.Text = "Bump Test Time(Sec)"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkBumpFunction
        '
        Me.chkBumpFunction.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBumpFunction.Location = New System.Drawing.Point(47, 7)
        Me.chkBumpFunction.Name = "chkBumpFunction"
        Me.chkBumpFunction.Size = New System.Drawing.Size(252, 24)
        Me.chkBumpFunction.TabIndex = 21
        Me.chkBumpFunction.Text = "Bump Test Function"
        '
        'chkBumpRemainder
        '
        Me.chkBumpRemainder.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkBumpRemainder.Location = New System.Drawing.Point(68, 36)
        Me.chkBumpRemainder.Name = "chkBumpRemainder"
        Me.chkBumpRemainder.Size = New System.Drawing.Size(255, 24)
        Me.chkBumpRemainder.TabIndex = 18
        Me.chkBumpRemainder.Text = "Bump Test Time Remaining"
        '
        'nudBumpInterval
        '
        Me.nudBumpInterval.Location = New System.Drawing.Point(278, 66)
        Me.nudBumpInterval.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudBumpInterval.Name = "nudBumpInterval"
        Me.nudBumpInterval.Size = New System.Drawing.Size(72, 27)
        Me.nudBumpInterval.TabIndex = 19
        Me.nudBumpInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudBumpInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label35
        '
        Me.Label35.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label35.Location = New System.Drawing.Point(84, 66)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(188, 27)
        Me.Label35.TabIndex = 20
        Me.Label35.Text = "Bump Test Interval(Day)"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.rdoBumpLimitTypeDisable)
        Me.Panel5.Controls.Add(Me.rdoBumpLimitTypeEnable)
        Me.Panel5.Controls.Add(Me.rdoBumpLimitTypeNone)
        Me.Panel5.Controls.Add(Me.Label30)
        Me.Panel5.Location = New System.Drawing.Point(403, 20)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(412, 80)
        Me.Panel5.TabIndex = 17
        '
        'rdoBumpLimitTypeDisable
        '
        Me.rdoBumpLimitTypeDisable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoBumpLimitTypeDisable.Location = New System.Drawing.Point(213, 28)
        Me.rdoBumpLimitTypeDisable.Name = "rdoBumpLimitTypeDisable"
        Me.rdoBumpLimitTypeDisable.Size = New System.Drawing.Size(196, 24)
        Me.rdoBumpLimitTypeDisable.TabIndex = 1
        Me.rdoBumpLimitTypeDisable.Text = "Must Bump Test"
        '
        'rdoBumpLimitTypeEnable
        '
        Me.rdoBumpLimitTypeEnable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoBumpLimitTypeEnable.Location = New System.Drawing.Point(213, 4)
        Me.rdoBumpLimitTypeEnable.Name = "rdoBumpLimitTypeEnable"
        Me.rdoBumpLimitTypeEnable.Size = New System.Drawing.Size(196, 24)
        Me.rdoBumpLimitTypeEnable.TabIndex = 0
        Me.rdoBumpLimitTypeEnable.Text = "Confirm to Bump Test"
        '
        'rdoBumpLimitTypeNone
        '
        Me.rdoBumpLimitTypeNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoBumpLimitTypeNone.Location = New System.Drawing.Point(213, 52)
        Me.rdoBumpLimitTypeNone.Name = "rdoBumpLimitTypeNone"
        Me.rdoBumpLimitTypeNone.Size = New System.Drawing.Size(196, 24)
        Me.rdoBumpLimitTypeNone.TabIndex = 2
        Me.rdoBumpLimitTypeNone.Text = "Notification Only"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label30.Location = New System.Drawing.Point(0, 4)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(178, 19)
        Me.Label30.TabIndex = 4
        Me.Label30.Text = "Bump Test past due Act"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtMemo)
        Me.Panel1.Location = New System.Drawing.Point(308, 112)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(520, 72)
        Me.Panel1.TabIndex = 20
        '
        'txtMemo
        '
        Me.txtMemo.Location = New System.Drawing.Point(4, 0)
        Me.txtMemo.MaxLength = 1024
        Me.txtMemo.Multiline = True
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.ReadOnly = True
        Me.txtMemo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMemo.Size = New System.Drawing.Size(504, 69)
        Me.txtMemo.TabIndex = 19
        '
        'pnlParameterSetting2
        '
        Me.pnlParameterSetting2.Controls.Add(Me.Label8)
        Me.pnlParameterSetting2.Controls.Add(Me.pnlROM)
        Me.pnlParameterSetting2.Controls.Add(Me.Label22)
        Me.pnlParameterSetting2.Controls.Add(Me.txtOperator)
        Me.pnlParameterSetting2.Enabled = False
        Me.pnlParameterSetting2.Location = New System.Drawing.Point(308, 8)
        Me.pnlParameterSetting2.Name = "pnlParameterSetting2"
        Me.pnlParameterSetting2.Size = New System.Drawing.Size(520, 104)
        Me.pnlParameterSetting2.TabIndex = 18
        '
        'Label8
        '
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(212, 76)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 27)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Memo"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlROM
        '
        Me.pnlROM.Controls.Add(Me.txtRomNo)
        Me.pnlROM.Controls.Add(Me.Label7)
        Me.pnlROM.Controls.Add(Me.Label19)
        Me.pnlROM.Controls.Add(Me.txtCradleRomNo)
        Me.pnlROM.Controls.Add(Me.txtSUM)
        Me.pnlROM.Controls.Add(Me.txtCradleSUM)
        Me.pnlROM.Controls.Add(Me.txtHeaderSNO)
        Me.pnlROM.Location = New System.Drawing.Point(4, 4)
        Me.pnlROM.Name = "pnlROM"
        Me.pnlROM.Size = New System.Drawing.Size(512, 68)
        Me.pnlROM.TabIndex = 17
        Me.pnlROM.Visible = False
        '
        'txtRomNo
        '
        Me.txtRomNo.Location = New System.Drawing.Point(368, 4)
        Me.txtRomNo.Multiline = True
        Me.txtRomNo.Name = "txtRomNo"
        Me.txtRomNo.ReadOnly = True
        Me.txtRomNo.Size = New System.Drawing.Size(68, 27)
        Me.txtRomNo.TabIndex = 13
        Me.txtRomNo.TabStop = False
        '
        'Label7
        '
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(318, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 27)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Unit"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label19
        '
        Me.Label19.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label19.Location = New System.Drawing.Point(216, 36)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(145, 27)
        Me.Label19.TabIndex = 12
        Me.Label19.Text = "Docking Module"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCradleRomNo
        '
        Me.txtCradleRomNo.Location = New System.Drawing.Point(368, 36)
        Me.txtCradleRomNo.Multiline = True
        Me.txtCradleRomNo.Name = "txtCradleRomNo"
        Me.txtCradleRomNo.ReadOnly = True
        Me.txtCradleRomNo.Size = New System.Drawing.Size(68, 27)
        Me.txtCradleRomNo.TabIndex = 13
        Me.txtCradleRomNo.TabStop = False
        Me.txtCradleRomNo.Text = "-----"
        '
        'txtSUM
        '
        Me.txtSUM.Location = New System.Drawing.Point(436, 4)
        Me.txtSUM.Multiline = True
        Me.txtSUM.Name = "txtSUM"
        Me.txtSUM.ReadOnly = True
        Me.txtSUM.Size = New System.Drawing.Size(68, 27)
        Me.txtSUM.TabIndex = 13
        Me.txtSUM.TabStop = False
        '
        'txtCradleSUM
        '
        Me.txtCradleSUM.Location = New System.Drawing.Point(436, 36)
        Me.txtCradleSUM.Multiline = True
        Me.txtCradleSUM.Name = "txtCradleSUM"
        Me.txtCradleSUM.ReadOnly = True
        Me.txtCradleSUM.Size = New System.Drawing.Size(68, 27)
        Me.txtCradleSUM.TabIndex = 13
        Me.txtCradleSUM.TabStop = False
        Me.txtCradleSUM.Text = "----"
        '
        'txtHeaderSNO
        '
        Me.txtHeaderSNO.Location = New System.Drawing.Point(4, 4)
        Me.txtHeaderSNO.Name = "txtHeaderSNO"
        Me.txtHeaderSNO.ReadOnly = True
        Me.txtHeaderSNO.Size = New System.Drawing.Size(188, 27)
        Me.txtHeaderSNO.TabIndex = 13
        Me.txtHeaderSNO.TabStop = False
        '
        'Label22
        '
        Me.Label22.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label22.Location = New System.Drawing.Point(296, 76)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(72, 27)
        Me.Label22.TabIndex = 15
        Me.Label22.Text = "Operator"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label22.Visible = False
        '
        'txtOperator
        '
        Me.txtOperator.Location = New System.Drawing.Point(372, 76)
        Me.txtOperator.MaxLength = 40
        Me.txtOperator.Name = "txtOperator"
        Me.txtOperator.Size = New System.Drawing.Size(136, 27)
        Me.txtOperator.TabIndex = 16
        Me.txtOperator.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOperator.Visible = False
        '
        'pnlParameterSetting1
        '
        Me.pnlParameterSetting1.Controls.Add(Me.txtUserID)
        Me.pnlParameterSetting1.Controls.Add(Me.txtStationID)
        Me.pnlParameterSetting1.Controls.Add(Me.nudSamInterval)
        Me.pnlParameterSetting1.Controls.Add(Me.nudCalInterval)
        Me.pnlParameterSetting1.Controls.Add(Me.Label11)
        Me.pnlParameterSetting1.Controls.Add(Me.Label12)
        Me.pnlParameterSetting1.Controls.Add(Me.Label14)
        Me.pnlParameterSetting1.Controls.Add(Me.txtSerialNo)
        Me.pnlParameterSetting1.Controls.Add(Me.Label6)
        Me.pnlParameterSetting1.Controls.Add(Me.Label15)
        Me.pnlParameterSetting1.Enabled = False
        Me.pnlParameterSetting1.Location = New System.Drawing.Point(8, 8)
        Me.pnlParameterSetting1.Name = "pnlParameterSetting1"
        Me.pnlParameterSetting1.Size = New System.Drawing.Size(296, 176)
        Me.pnlParameterSetting1.TabIndex = 0
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(104, 78)
        Me.txtUserID.MaxLength = 16
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(188, 27)
        Me.txtUserID.TabIndex = 14
        Me.txtUserID.Text = "8888899999666666"
        '
        'txtStationID
        '
        Me.txtStationID.Location = New System.Drawing.Point(104, 45)
        Me.txtStationID.MaxLength = 16
        Me.txtStationID.Name = "txtStationID"
        Me.txtStationID.Size = New System.Drawing.Size(188, 27)
        Me.txtStationID.TabIndex = 13
        Me.txtStationID.Text = "8888899999666666"
        '
        'nudSamInterval
        '
        Me.nudSamInterval.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudSamInterval.Location = New System.Drawing.Point(162, 146)
        Me.nudSamInterval.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.nudSamInterval.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudSamInterval.Name = "nudSamInterval"
        Me.nudSamInterval.Size = New System.Drawing.Size(72, 27)
        Me.nudSamInterval.TabIndex = 4
        Me.nudSamInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudSamInterval.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'nudCalInterval
        '
        Me.nudCalInterval.Location = New System.Drawing.Point(162, 114)
        Me.nudCalInterval.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nudCalInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCalInterval.Name = "nudCalInterval"
        Me.nudCalInterval.Size = New System.Drawing.Size(72, 27)
        Me.nudCalInterval.TabIndex = 3
        Me.nudCalInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudCalInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label11.Location = New System.Drawing.Point(6, 146)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(156, 27)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Interval Time(Sec)"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label12.Location = New System.Drawing.Point(6, 114)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(156, 27)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Cal Interval(Day)"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label14.Location = New System.Drawing.Point(4, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 27)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Serial No."
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSerialNo
        '
        Me.txtSerialNo.Location = New System.Drawing.Point(104, 8)
        Me.txtSerialNo.MaxLength = 20
        Me.txtSerialNo.Name = "txtSerialNo"
        Me.txtSerialNo.Size = New System.Drawing.Size(188, 27)
        Me.txtSerialNo.TabIndex = 0
        Me.txtSerialNo.Text = "99999888889999900000"
        '
        'Label6
        '
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(4, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 27)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Station ID"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label15
        '
        Me.Label15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label15.Location = New System.Drawing.Point(4, 72)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 27)
        Me.Label15.TabIndex = 4
        Me.Label15.Text = "User ID"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tpgSensorSetting
        '
        Me.tpgSensorSetting.Controls.Add(Me.cmbSensor)
        Me.tpgSensorSetting.Controls.Add(Me.dgvSensor)
        Me.tpgSensorSetting.Controls.Add(Me.btnLoadFactoryDefaults)
        Me.tpgSensorSetting.Controls.Add(Me.btnLoadUserDefaults)
        Me.tpgSensorSetting.Location = New System.Drawing.Point(4, 22)
        Me.tpgSensorSetting.Name = "tpgSensorSetting"
        Me.tpgSensorSetting.Size = New System.Drawing.Size(844, 432)
        Me.tpgSensorSetting.TabIndex = 1
        Me.tpgSensorSetting.Text = "Sensor"
        Me.tpgSensorSetting.UseVisualStyleBackColor = True
        Me.tpgSensorSetting.Visible = False
        '
        'cmbSensor
        '
        Me.cmbSensor.FormattingEnabled = True
        Me.cmbSensor.Location = New System.Drawing.Point(118, 81)
        Me.cmbSensor.Name = "cmbSensor"
        Me.cmbSensor.Size = New System.Drawing.Size(115, 27)
        Me.cmbSensor.TabIndex = 5
        Me.cmbSensor.Visible = False
        '
        'dgvSensor
        '
        Me.dgvSensor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvSensor.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvSensor.Location = New System.Drawing.Point(40, 68)
        Me.dgvSensor.Name = "dgvSensor"
        Me.dgvSensor.RowTemplate.Height = 21
        Me.dgvSensor.Size = New System.Drawing.Size(752, 152)
        Me.dgvSensor.TabIndex = 3
        '
        'btnLoadFactoryDefaults
        '
        Me.btnLoadFactoryDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLoadFactoryDefaults.Enabled = False
        Me.btnLoadFactoryDefaults.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnLoadFactoryDefaults.Location = New System.Drawing.Point(448, 8)
        Me.btnLoadFactoryDefaults.Name = "btnLoadFactoryDefaults"
        Me.btnLoadFactoryDefaults.Size = New System.Drawing.Size(188, 32)
        Me.btnLoadFactoryDefaults.TabIndex = 1
        Me.btnLoadFactoryDefaults.Text = "Load Factory Defaults"
        Me.btnLoadFactoryDefaults.Visible = False
        '
        'btnLoadUserDefaults
        '
        Me.btnLoadUserDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLoadUserDefaults.Enabled = False
        Me.btnLoadUserDefaults.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnLoadUserDefaults.Location = New System.Drawing.Point(648, 8)
        Me.btnLoadUserDefaults.Name = "btnLoadUserDefaults"
        Me.btnLoadUserDefaults.Size = New System.Drawing.Size(188, 32)
        Me.btnLoadUserDefaults.TabIndex = 2
        Me.btnLoadUserDefaults.Text = "Load User Defaults"
        Me.btnLoadUserDefaults.Visible = False
        '
        'txtHeaderModel
        '
        Me.txtHeaderModel.Location = New System.Drawing.Point(84, 48)
        Me.txtHeaderModel.Name = "txtHeaderModel"
        Me.txtHeaderModel.ReadOnly = True
        Me.txtHeaderModel.Size = New System.Drawing.Size(188, 27)
        Me.txtHeaderModel.TabIndex = 7
        Me.txtHeaderModel.TabStop = False
        '
        'Label2
        '
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(4, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 27)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Model"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(4, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Serial No."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtHeaderSerialNo
        '
        Me.txtHeaderSerialNo.Location = New System.Drawing.Point(84, 16)
        Me.txtHeaderSerialNo.Name = "txtHeaderSerialNo"
        Me.txtHeaderSerialNo.ReadOnly = True
        Me.txtHeaderSerialNo.Size = New System.Drawing.Size(188, 27)
        Me.txtHeaderSerialNo.TabIndex = 0
        Me.txtHeaderSerialNo.TabStop = False
        '
        'Label4
        '
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(276, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 27)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "User ID"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(516, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 27)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Date Time"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtHeaderStationID
        '
        Me.txtHeaderStationID.Location = New System.Drawing.Point(360, 16)
        Me.txtHeaderStationID.Name = "txtHeaderStationID"
        Me.txtHeaderStationID.ReadOnly = True
        Me.txtHeaderStationID.Size = New System.Drawing.Size(152, 27)
        Me.txtHeaderStationID.TabIndex = 1
        Me.txtHeaderStationID.TabStop = False
        '
        'Label13
        '
        Me.Label13.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label13.Location = New System.Drawing.Point(276, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(84, 27)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Station ID"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(764, 549)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 32)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'txtHeaderLoadDate
        '
        Me.txtHeaderLoadDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHeaderLoadDate.Location = New System.Drawing.Point(604, 50)
        Me.txtHeaderLoadDate.Name = "txtHeaderLoadDate"
        Me.txtHeaderLoadDate.ReadOnly = True
        Me.txtHeaderLoadDate.Size = New System.Drawing.Size(164, 20)
        Me.txtHeaderLoadDate.TabIndex = 11
        Me.txtHeaderLoadDate.TabStop = False
        Me.txtHeaderLoadDate.Text = "2002/12/31"
        '
        'Label17
        '
        Me.Label17.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label17.Location = New System.Drawing.Point(516, 52)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(84, 20)
        Me.Label17.TabIndex = 10
        Me.Label17.Text = "Load Date"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(660, 549)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 32)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnViewLogs
        '
        Me.btnViewLogs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnViewLogs.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnViewLogs.Location = New System.Drawing.Point(772, 8)
        Me.btnViewLogs.Name = "btnViewLogs"
        Me.btnViewLogs.Size = New System.Drawing.Size(88, 80)
        Me.btnViewLogs.TabIndex = 16
        Me.btnViewLogs.Text = "Logs"
        Me.btnViewLogs.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblSpaceCount
        '
        Me.lblSpaceCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSpaceCount.AutoSize = True
        Me.lblSpaceCount.Location = New System.Drawing.Point(497, 558)
        Me.lblSpaceCount.Name = "lblSpaceCount"
        Me.lblSpaceCount.Size = New System.Drawing.Size(114, 19)
        Me.lblSpaceCount.TabIndex = 17
        Me.lblSpaceCount.Text = "(Left space 20)"
        '
        'frmDevice03
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 20)
        Me.ClientSize = New System.Drawing.Size(868, 586)
        Me.Controls.Add(Me.lblSpaceCount)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tabInstrument)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtHeaderLoadDate)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnViewLogs)
        Me.Controls.Add(Me.txtHeaderModel)
        Me.Controls.Add(Me.txtHeaderSerialNo)
        Me.Controls.Add(Me.txtHeaderUserID)
        Me.Controls.Add(Me.txtHeaderStationID)
        Me.Controls.Add(Me.txtHeaderDateTime)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.KeyPreview = True
        Me.Name = "frmDevice03"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Device"
        Me.tabInstrument.ResumeLayout(False)
        Me.tpgParameterSetting.ResumeLayout(False)
        Me.tabOption.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.pnlOption1.ResumeLayout(False)
        Me.pnlOxyAlarm.ResumeLayout(False)
        Me.pnlOxyAlarm.PerformLayout()
        Me.pnlCheck.ResumeLayout(False)
        Me.pnlCheck.PerformLayout()
        Me.pnlCalLimit.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.pnlOption2.ResumeLayout(False)
        Me.pnlOption2.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.nudCalTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBacklight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.pnlOption3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.nudCalAfterBump, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBumpInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlParameterSetting2.ResumeLayout(False)
        Me.pnlParameterSetting2.PerformLayout()
        Me.pnlROM.ResumeLayout(False)
        Me.pnlROM.PerformLayout()
        Me.pnlParameterSetting1.ResumeLayout(False)
        Me.pnlParameterSetting1.PerformLayout()
        CType(Me.nudSamInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCalInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgSensorSetting.ResumeLayout(False)
        CType(Me.dgvSensor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
