Imports System.ComponentModel
Imports System.Threading
Imports DockingE2.CommConst
Partial Public Class frmDevice
	Inherits System.Windows.Forms.Form

#Region "Component Designer generated code"

	''' <summary>
	''' デザイナ サポートに必要なメソッドです。
	''' このメソッドの内容をコード エディタで変更しないでください。
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.txtHeaderUserID = New System.Windows.Forms.TextBox()
		Me.txtHeaderDateTime = New System.Windows.Forms.TextBox()
		Me.tabInstrument = New System.Windows.Forms.TabControl()
		Me.tpgParameterSetting = New System.Windows.Forms.TabPage()
		Me.tabOption = New System.Windows.Forms.TabControl()
		Me.TabPage1 = New System.Windows.Forms.TabPage()
		Me.pnlOption1 = New System.Windows.Forms.Panel()
		Me.GroupBox3 = New System.Windows.Forms.GroupBox()
		Me.pnlOxyAlarm = New System.Windows.Forms.Panel()
		Me.rdoL_H = New System.Windows.Forms.RadioButton()
		Me.Label21 = New System.Windows.Forms.Label()
		Me.rdoH_HH = New System.Windows.Forms.RadioButton()
		Me.rdoL_LL = New System.Windows.Forms.RadioButton()
		Me.pnlCheck = New System.Windows.Forms.Panel()
		Me.chkLogaClear = New System.Windows.Forms.CheckBox()
		Me.chkLunchBreak = New System.Windows.Forms.CheckBox()
		Me.chkIDDisp = New System.Windows.Forms.CheckBox()
		Me.chkAlarmSilence = New System.Windows.Forms.CheckBox()
		Me.txtUserPasswd = New System.Windows.Forms.TextBox()
		Me.chkEnablePasswd = New System.Windows.Forms.CheckBox()
		Me.chkAutoZero = New System.Windows.Forms.CheckBox()
		Me.chkAlarmLatching = New System.Windows.Forms.CheckBox()
		Me.chkCalLimitDisp = New System.Windows.Forms.CheckBox()
		Me.chkLogOverwirte = New System.Windows.Forms.CheckBox()
		Me.pnlCalLimit = New System.Windows.Forms.Panel()
		Me.rdoCalLimitTypeDisable = New System.Windows.Forms.RadioButton()
		Me.rdoCalLimitTypeEnable = New System.Windows.Forms.RadioButton()
		Me.rdoCalLimitTypeNone = New System.Windows.Forms.RadioButton()
		Me.Label24 = New System.Windows.Forms.Label()
		Me.TabPage2 = New System.Windows.Forms.TabPage()
		Me.pnlOption2 = New System.Windows.Forms.Panel()
		Me.chkME = New System.Windows.Forms.CheckBox()
		Me.Label33 = New System.Windows.Forms.Label()
		Me.cmbCatDispUnit = New System.Windows.Forms.ComboBox()
		Me.chkLeakBuzzer = New System.Windows.Forms.CheckBox()
		Me.Label32 = New System.Windows.Forms.Label()
		Me.cmbBeep = New System.Windows.Forms.ComboBox()
		Me.Label23 = New System.Windows.Forms.Label()
		Me.cmbLang = New System.Windows.Forms.ComboBox()
		Me.nudBhTime = New System.Windows.Forms.NumericUpDown()
		Me.cmbDateTime = New System.Windows.Forms.ComboBox()
		Me.Label31 = New System.Windows.Forms.Label()
		Me.chkSpanFactorDisp = New System.Windows.Forms.CheckBox()
		Me.nudContrast = New System.Windows.Forms.NumericUpDown()
		Me.Label30 = New System.Windows.Forms.Label()
		Me.nudBacklight = New System.Windows.Forms.NumericUpDown()
		Me.Label29 = New System.Windows.Forms.Label()
		Me.Label28 = New System.Windows.Forms.Label()
		Me.cmbBattery = New System.Windows.Forms.ComboBox()
		Me.Label27 = New System.Windows.Forms.Label()
		Me.cmbCatUnit = New System.Windows.Forms.ComboBox()
		Me.chkRelativeResponse = New System.Windows.Forms.CheckBox()
		Me.Label26 = New System.Windows.Forms.Label()
		Me.Label25 = New System.Windows.Forms.Label()
		Me.cmbLBmode = New System.Windows.Forms.ComboBox()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.txtMemo = New System.Windows.Forms.TextBox()
		Me.pnlParameterSetting2 = New System.Windows.Forms.Panel()
		Me.Label8 = New System.Windows.Forms.Label()
		Me.pnlROM = New System.Windows.Forms.Panel()
		Me.txtRomNo = New System.Windows.Forms.TextBox()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.Label19 = New System.Windows.Forms.Label()
		Me.txtCradleRomNo = New System.Windows.Forms.TextBox()
		Me.txtSUM = New System.Windows.Forms.TextBox()
		Me.txtCradleSUM = New System.Windows.Forms.TextBox()
		Me.txtHeaderSNO = New System.Windows.Forms.TextBox()
		Me.Label22 = New System.Windows.Forms.Label()
		Me.txtOperator = New System.Windows.Forms.TextBox()
		Me.pnlParameterSetting1 = New System.Windows.Forms.Panel()
		Me.cmbUserID = New System.Windows.Forms.ComboBox()
		Me.cmbStationID = New System.Windows.Forms.ComboBox()
		Me.nudSamInterval = New System.Windows.Forms.NumericUpDown()
		Me.nudCalInterval = New System.Windows.Forms.NumericUpDown()
		Me.Label11 = New System.Windows.Forms.Label()
		Me.Label12 = New System.Windows.Forms.Label()
		Me.Label14 = New System.Windows.Forms.Label()
		Me.txtSerialNo = New System.Windows.Forms.TextBox()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.Label15 = New System.Windows.Forms.Label()
		Me.tpgSensorSetting = New System.Windows.Forms.TabPage()
		Me.dgvSensor = New System.Windows.Forms.DataGridView()
		Me.btnLoadFactoryDefaults = New System.Windows.Forms.Button()
		Me.btnLoadUserDefaults = New System.Windows.Forms.Button()
		Me.tpgStationUser = New System.Windows.Forms.TabPage()
		Me.dgvStation = New System.Windows.Forms.DataGridView()
		Me.No = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Station = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.btnUserImport = New System.Windows.Forms.Button()
		Me.btnStationImport = New System.Windows.Forms.Button()
		Me.btnUserExport = New System.Windows.Forms.Button()
		Me.btnStationExport = New System.Windows.Forms.Button()
		Me.dgvUser = New System.Windows.Forms.DataGridView()
		Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.tpgConversionTable = New System.Windows.Forms.TabPage()
		Me.tabConversion = New System.Windows.Forms.TabControl()
		Me.tgpPreDefine = New System.Windows.Forms.TabPage()
		Me.nudAvail = New System.Windows.Forms.NumericUpDown()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.dgvPredefine = New System.Windows.Forms.DataGridView()
		Me.tgpUserDefine = New System.Windows.Forms.TabPage()
		Me.btnConvImport = New System.Windows.Forms.Button()
		Me.cmbUserDefined = New System.Windows.Forms.ComboBox()
		Me.btnConvExport = New System.Windows.Forms.Button()
		Me.dgvUserdefine = New System.Windows.Forms.DataGridView()
		Me.tpgPIDSensor = New System.Windows.Forms.TabPage()
		Me.tabPID = New System.Windows.Forms.TabControl()
		Me.tpgHigh = New System.Windows.Forms.TabPage()
		Me.cmbHighRange = New System.Windows.Forms.ComboBox()
		Me.dgvHighRange = New System.Windows.Forms.DataGridView()
		Me.btnPIDHighImport = New System.Windows.Forms.Button()
		Me.btnPIDHighExport = New System.Windows.Forms.Button()
		Me.tpgLow = New System.Windows.Forms.TabPage()
		Me.cmbLowRange = New System.Windows.Forms.ComboBox()
		Me.dgvLowRange = New System.Windows.Forms.DataGridView()
		Me.btnPIDLowImport = New System.Windows.Forms.Button()
		Me.btnPIDLowExport = New System.Windows.Forms.Button()
		Me.tpgChannelGas = New System.Windows.Forms.TabPage()
		Me.Label20 = New System.Windows.Forms.Label()
		Me.Label18 = New System.Windows.Forms.Label()
		Me.dgvChannelOther = New System.Windows.Forms.DataGridView()
		Me.dgvChannel = New System.Windows.Forms.DataGridView()
		Me.tpgGasName = New System.Windows.Forms.TabPage()
		Me.cmbCATEV = New System.Windows.Forms.ComboBox()
		Me.cmbGasName = New System.Windows.Forms.ComboBox()
		Me.Label16 = New System.Windows.Forms.Label()
		Me.Label10 = New System.Windows.Forms.Label()
		Me.dgvGasNameOther = New System.Windows.Forms.DataGridView()
		Me.dgvGasName = New System.Windows.Forms.DataGridView()
		Me.tpgDetail = New System.Windows.Forms.TabPage()
		Me.chkFactorySettings = New System.Windows.Forms.CheckBox()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.TabDetailParam = New System.Windows.Forms.TabControl()
		Me.tpgSetup = New System.Windows.Forms.TabPage()
		Me.dgvSetup = New System.Windows.Forms.DataGridView()
		Me.tpgFactory = New System.Windows.Forms.TabPage()
		Me.dgvFactory = New System.Windows.Forms.DataGridView()
		Me.tpgOther = New System.Windows.Forms.TabPage()
		Me.dgvOther = New System.Windows.Forms.DataGridView()
		Me.dgvZeroSpan = New System.Windows.Forms.DataGridView()
		Me.dgvME = New System.Windows.Forms.DataGridView()
		Me.txtHeaderModel = New System.Windows.Forms.TextBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.txtHeaderSerialNo = New System.Windows.Forms.TextBox()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.txtHeaderStationID = New System.Windows.Forms.TextBox()
		Me.Label13 = New System.Windows.Forms.Label()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.txtHeaderLoadDate = New System.Windows.Forms.TextBox()
		Me.Label17 = New System.Windows.Forms.Label()
		Me.btnOK = New System.Windows.Forms.Button()
		Me.btnViewLogs = New System.Windows.Forms.Button()
		Me.tmrSave = New System.Windows.Forms.Timer(Me.components)
		Me.lblSpaceCount = New System.Windows.Forms.Label()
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
		CType(Me.nudBhTime, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.nudContrast, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.nudBacklight, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Panel1.SuspendLayout()
		Me.pnlParameterSetting2.SuspendLayout()
		Me.pnlROM.SuspendLayout()
		Me.pnlParameterSetting1.SuspendLayout()
		CType(Me.nudSamInterval, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.nudCalInterval, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgSensorSetting.SuspendLayout()
		CType(Me.dgvSensor, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgStationUser.SuspendLayout()
		CType(Me.dgvStation, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dgvUser, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgConversionTable.SuspendLayout()
		Me.tabConversion.SuspendLayout()
		Me.tgpPreDefine.SuspendLayout()
		CType(Me.nudAvail, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dgvPredefine, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tgpUserDefine.SuspendLayout()
		CType(Me.dgvUserdefine, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgPIDSensor.SuspendLayout()
		Me.tabPID.SuspendLayout()
		Me.tpgHigh.SuspendLayout()
		CType(Me.dgvHighRange, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgLow.SuspendLayout()
		CType(Me.dgvLowRange, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgChannelGas.SuspendLayout()
		CType(Me.dgvChannelOther, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dgvChannel, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgGasName.SuspendLayout()
		CType(Me.dgvGasNameOther, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dgvGasName, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgDetail.SuspendLayout()
		Me.TabDetailParam.SuspendLayout()
		Me.tpgSetup.SuspendLayout()
		CType(Me.dgvSetup, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgFactory.SuspendLayout()
		CType(Me.dgvFactory, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tpgOther.SuspendLayout()
		CType(Me.dgvOther, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dgvZeroSpan, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dgvME, System.ComponentModel.ISupportInitialize).BeginInit()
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
		Me.tabInstrument.Controls.Add(Me.tpgStationUser)
		Me.tabInstrument.Controls.Add(Me.tpgConversionTable)
		Me.tabInstrument.Controls.Add(Me.tpgPIDSensor)
		Me.tabInstrument.Controls.Add(Me.tpgChannelGas)
		Me.tabInstrument.Controls.Add(Me.tpgGasName)
		Me.tabInstrument.Controls.Add(Me.tpgDetail)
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
		Me.pnlOxyAlarm.Controls.Add(Me.rdoL_H)
		Me.pnlOxyAlarm.Controls.Add(Me.Label21)
		Me.pnlOxyAlarm.Controls.Add(Me.rdoH_HH)
		Me.pnlOxyAlarm.Controls.Add(Me.rdoL_LL)
		Me.pnlOxyAlarm.Location = New System.Drawing.Point(65, 7)
		Me.pnlOxyAlarm.Name = "pnlOxyAlarm"
		Me.pnlOxyAlarm.Size = New System.Drawing.Size(368, 79)
		Me.pnlOxyAlarm.TabIndex = 16
		'
		'rdoL_H
		'
		Me.rdoL_H.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.rdoL_H.Location = New System.Drawing.Point(152, 5)
		Me.rdoL_H.Name = "rdoL_H"
		Me.rdoL_H.Size = New System.Drawing.Size(168, 24)
		Me.rdoL_H.TabIndex = 3
		Me.rdoL_H.Text = "Falling and Rising"
		'
		'Label21
		'
		Me.Label21.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label21.Location = New System.Drawing.Point(0, 5)
		Me.Label21.Name = "Label21"
		Me.Label21.Size = New System.Drawing.Size(170, 24)
		Me.Label21.TabIndex = 2
		Me.Label21.Text = "OXY Alarm Pattern"
		Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'rdoH_HH
		'
		Me.rdoH_HH.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.rdoH_HH.Location = New System.Drawing.Point(152, 53)
		Me.rdoH_HH.Name = "rdoH_HH"
		Me.rdoH_HH.Size = New System.Drawing.Size(178, 24)
		Me.rdoH_HH.TabIndex = 1
		Me.rdoH_HH.Text = "Both Alarms Rising"
		'
		'rdoL_LL
		'
		Me.rdoL_LL.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.rdoL_LL.Location = New System.Drawing.Point(152, 29)
		Me.rdoL_LL.Name = "rdoL_LL"
		Me.rdoL_LL.Size = New System.Drawing.Size(168, 24)
		Me.rdoL_LL.TabIndex = 1
		Me.rdoL_LL.Text = "Both Alarms Falling"
		'
		'pnlCheck
		'
		Me.pnlCheck.Controls.Add(Me.chkLogaClear)
		Me.pnlCheck.Controls.Add(Me.chkLunchBreak)
		Me.pnlCheck.Controls.Add(Me.chkIDDisp)
		Me.pnlCheck.Controls.Add(Me.chkAlarmSilence)
		Me.pnlCheck.Controls.Add(Me.txtUserPasswd)
		Me.pnlCheck.Controls.Add(Me.chkEnablePasswd)
		Me.pnlCheck.Controls.Add(Me.chkAutoZero)
		Me.pnlCheck.Controls.Add(Me.chkAlarmLatching)
		Me.pnlCheck.Controls.Add(Me.chkCalLimitDisp)
		Me.pnlCheck.Controls.Add(Me.chkLogOverwirte)
		Me.pnlCheck.Location = New System.Drawing.Point(65, 96)
		Me.pnlCheck.Name = "pnlCheck"
		Me.pnlCheck.Size = New System.Drawing.Size(757, 96)
		Me.pnlCheck.TabIndex = 18
		'
		'chkLogaClear
		'
		Me.chkLogaClear.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkLogaClear.Location = New System.Drawing.Point(344, 39)
		Me.chkLogaClear.Name = "chkLogaClear"
		Me.chkLogaClear.Size = New System.Drawing.Size(164, 24)
		Me.chkLogaClear.TabIndex = 27
		Me.chkLogaClear.Text = "Data Log Memory"
		'
		'chkLunchBreak
		'
		Me.chkLunchBreak.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkLunchBreak.Location = New System.Drawing.Point(152, 66)
		Me.chkLunchBreak.Name = "chkLunchBreak"
		Me.chkLunchBreak.Size = New System.Drawing.Size(168, 24)
		Me.chkLunchBreak.TabIndex = 14
		Me.chkLunchBreak.Text = "Lunch Break"
		'
		'chkIDDisp
		'
		Me.chkIDDisp.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkIDDisp.Location = New System.Drawing.Point(4, 66)
		Me.chkIDDisp.Name = "chkIDDisp"
		Me.chkIDDisp.Size = New System.Drawing.Size(140, 24)
		Me.chkIDDisp.TabIndex = 13
		Me.chkIDDisp.Text = "User/StationID"
		'
		'chkAlarmSilence
		'
		Me.chkAlarmSilence.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkAlarmSilence.Location = New System.Drawing.Point(4, 36)
		Me.chkAlarmSilence.Name = "chkAlarmSilence"
		Me.chkAlarmSilence.Size = New System.Drawing.Size(139, 24)
		Me.chkAlarmSilence.TabIndex = 12
		Me.chkAlarmSilence.Text = "Alarm Silence"
		'
		'txtUserPasswd
		'
		Me.txtUserPasswd.Location = New System.Drawing.Point(676, 36)
		Me.txtUserPasswd.Name = "txtUserPasswd"
		Me.txtUserPasswd.Size = New System.Drawing.Size(56, 27)
		Me.txtUserPasswd.TabIndex = 11
		Me.txtUserPasswd.Text = "9999"
		'
		'chkEnablePasswd
		'
		Me.chkEnablePasswd.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkEnablePasswd.Location = New System.Drawing.Point(564, 8)
		Me.chkEnablePasswd.Name = "chkEnablePasswd"
		Me.chkEnablePasswd.Size = New System.Drawing.Size(188, 24)
		Me.chkEnablePasswd.TabIndex = 9
		Me.chkEnablePasswd.Text = "Password Protection"
		'
		'chkAutoZero
		'
		Me.chkAutoZero.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkAutoZero.Location = New System.Drawing.Point(152, 36)
		Me.chkAutoZero.Name = "chkAutoZero"
		Me.chkAutoZero.Size = New System.Drawing.Size(188, 24)
		Me.chkAutoZero.TabIndex = 7
		Me.chkAutoZero.Text = "Auto Fresh Air Adj"
		'
		'chkAlarmLatching
		'
		Me.chkAlarmLatching.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkAlarmLatching.Location = New System.Drawing.Point(4, 8)
		Me.chkAlarmLatching.Name = "chkAlarmLatching"
		Me.chkAlarmLatching.Size = New System.Drawing.Size(140, 24)
		Me.chkAlarmLatching.TabIndex = 4
		Me.chkAlarmLatching.Text = "Alarm Latching"
		'
		'chkCalLimitDisp
		'
		Me.chkCalLimitDisp.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkCalLimitDisp.Location = New System.Drawing.Point(152, 8)
		Me.chkCalLimitDisp.Name = "chkCalLimitDisp"
		Me.chkCalLimitDisp.Size = New System.Drawing.Size(184, 24)
		Me.chkCalLimitDisp.TabIndex = 1
		Me.chkCalLimitDisp.Text = "Cal Reminder"
		'
		'chkLogOverwirte
		'
		Me.chkLogOverwirte.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkLogOverwirte.Location = New System.Drawing.Point(344, 8)
		Me.chkLogOverwirte.Name = "chkLogOverwirte"
		Me.chkLogOverwirte.Size = New System.Drawing.Size(168, 24)
		Me.chkLogOverwirte.TabIndex = 6
		Me.chkLogOverwirte.Text = "Data Log Overwrite"
		'
		'pnlCalLimit
		'
		Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeDisable)
		Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeEnable)
		Me.pnlCalLimit.Controls.Add(Me.rdoCalLimitTypeNone)
		Me.pnlCalLimit.Controls.Add(Me.Label24)
		Me.pnlCalLimit.Location = New System.Drawing.Point(457, 7)
		Me.pnlCalLimit.Name = "pnlCalLimit"
		Me.pnlCalLimit.Size = New System.Drawing.Size(358, 79)
		Me.pnlCalLimit.TabIndex = 17
		'
		'rdoCalLimitTypeDisable
		'
		Me.rdoCalLimitTypeDisable.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.rdoCalLimitTypeDisable.Location = New System.Drawing.Point(173, 28)
		Me.rdoCalLimitTypeDisable.Name = "rdoCalLimitTypeDisable"
		Me.rdoCalLimitTypeDisable.Size = New System.Drawing.Size(136, 24)
		Me.rdoCalLimitTypeDisable.TabIndex = 1
		Me.rdoCalLimitTypeDisable.Text = "Must Calibrate"
		'
		'rdoCalLimitTypeEnable
		'
		Me.rdoCalLimitTypeEnable.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.rdoCalLimitTypeEnable.Location = New System.Drawing.Point(173, 4)
		Me.rdoCalLimitTypeEnable.Name = "rdoCalLimitTypeEnable"
		Me.rdoCalLimitTypeEnable.Size = New System.Drawing.Size(136, 24)
		Me.rdoCalLimitTypeEnable.TabIndex = 0
		Me.rdoCalLimitTypeEnable.Text = "Confirm to Cal"
		'
		'rdoCalLimitTypeNone
		'
		Me.rdoCalLimitTypeNone.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.rdoCalLimitTypeNone.Location = New System.Drawing.Point(173, 52)
		Me.rdoCalLimitTypeNone.Name = "rdoCalLimitTypeNone"
		Me.rdoCalLimitTypeNone.Size = New System.Drawing.Size(170, 24)
		Me.rdoCalLimitTypeNone.TabIndex = 2
		Me.rdoCalLimitTypeNone.Text = "Notification Only"
		'
		'Label24
		'
		Me.Label24.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label24.Location = New System.Drawing.Point(11, 5)
		Me.Label24.Name = "Label24"
		Me.Label24.Size = New System.Drawing.Size(142, 24)
		Me.Label24.TabIndex = 4
		Me.Label24.Text = "Cal past due Act"
		Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
		Me.pnlOption2.Controls.Add(Me.chkME)
		Me.pnlOption2.Controls.Add(Me.Label33)
		Me.pnlOption2.Controls.Add(Me.cmbCatDispUnit)
		Me.pnlOption2.Controls.Add(Me.chkLeakBuzzer)
		Me.pnlOption2.Controls.Add(Me.Label32)
		Me.pnlOption2.Controls.Add(Me.cmbBeep)
		Me.pnlOption2.Controls.Add(Me.Label23)
		Me.pnlOption2.Controls.Add(Me.cmbLang)
		Me.pnlOption2.Controls.Add(Me.nudBhTime)
		Me.pnlOption2.Controls.Add(Me.cmbDateTime)
		Me.pnlOption2.Controls.Add(Me.Label31)
		Me.pnlOption2.Controls.Add(Me.chkSpanFactorDisp)
		Me.pnlOption2.Controls.Add(Me.nudContrast)
		Me.pnlOption2.Controls.Add(Me.Label30)
		Me.pnlOption2.Controls.Add(Me.nudBacklight)
		Me.pnlOption2.Controls.Add(Me.Label29)
		Me.pnlOption2.Controls.Add(Me.Label28)
		Me.pnlOption2.Controls.Add(Me.cmbBattery)
		Me.pnlOption2.Controls.Add(Me.Label27)
		Me.pnlOption2.Controls.Add(Me.cmbCatUnit)
		Me.pnlOption2.Controls.Add(Me.chkRelativeResponse)
		Me.pnlOption2.Controls.Add(Me.Label26)
		Me.pnlOption2.Controls.Add(Me.Label25)
		Me.pnlOption2.Controls.Add(Me.cmbLBmode)
		Me.pnlOption2.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlOption2.Enabled = False
		Me.pnlOption2.Location = New System.Drawing.Point(3, 3)
		Me.pnlOption2.Name = "pnlOption2"
		Me.pnlOption2.Size = New System.Drawing.Size(818, 198)
		Me.pnlOption2.TabIndex = 18
		'
		'chkME
		'
		Me.chkME.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkME.Location = New System.Drawing.Point(13, 171)
		Me.chkME.Name = "chkME"
		Me.chkME.Size = New System.Drawing.Size(186, 24)
		Me.chkME.TabIndex = 49
		Me.chkME.Text = "Methane Elimination"
		'
		'Label33
		'
		Me.Label33.AutoSize = True
		Me.Label33.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label33.Location = New System.Drawing.Point(9, 100)
		Me.Label33.Name = "Label33"
		Me.Label33.Size = New System.Drawing.Size(229, 19)
		Me.Label33.TabIndex = 47
		Me.Label33.Text = "Catalytic Display Units(RANGE)"
		Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmbCatDispUnit
		'
		Me.cmbCatDispUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbCatDispUnit.FormattingEnabled = True
		Me.cmbCatDispUnit.Items.AddRange(New Object() {"ppm Only", "%LEL Only", "vol% Only", "Cange OK"})
		Me.cmbCatDispUnit.Location = New System.Drawing.Point(240, 96)
		Me.cmbCatDispUnit.Name = "cmbCatDispUnit"
		Me.cmbCatDispUnit.Size = New System.Drawing.Size(75, 27)
		Me.cmbCatDispUnit.TabIndex = 48
		'
		'chkLeakBuzzer
		'
		Me.chkLeakBuzzer.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkLeakBuzzer.Location = New System.Drawing.Point(434, 144)
		Me.chkLeakBuzzer.Name = "chkLeakBuzzer"
		Me.chkLeakBuzzer.Size = New System.Drawing.Size(131, 24)
		Me.chkLeakBuzzer.TabIndex = 46
		Me.chkLeakBuzzer.Text = "Leak Buzzer"
		'
		'Label32
		'
		Me.Label32.AutoSize = True
		Me.Label32.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label32.Location = New System.Drawing.Point(323, 100)
		Me.Label32.Name = "Label32"
		Me.Label32.Size = New System.Drawing.Size(140, 19)
		Me.Label32.TabIndex = 44
		Me.Label32.Text = "Confirmation Alert"
		Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'cmbBeep
		'
		Me.cmbBeep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbBeep.FormattingEnabled = True
		Me.cmbBeep.Items.AddRange(New Object() {"OFF", "LEAK CHECK ONLY", "BAR HOLE ONLY", "LC & BH"})
		Me.cmbBeep.Location = New System.Drawing.Point(469, 96)
		Me.cmbBeep.Name = "cmbBeep"
		Me.cmbBeep.Size = New System.Drawing.Size(123, 27)
		Me.cmbBeep.TabIndex = 45
		'
		'Label23
		'
		Me.Label23.AutoSize = True
		Me.Label23.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label23.Location = New System.Drawing.Point(586, 15)
		Me.Label23.Name = "Label23"
		Me.Label23.Size = New System.Drawing.Size(77, 19)
		Me.Label23.TabIndex = 42
		Me.Label23.Text = "Language"
		Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'cmbLang
		'
		Me.cmbLang.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbLang.FormattingEnabled = True
		Me.cmbLang.Location = New System.Drawing.Point(669, 14)
		Me.cmbLang.Name = "cmbLang"
		Me.cmbLang.Size = New System.Drawing.Size(120, 27)
		Me.cmbLang.TabIndex = 43
		'
		'nudBhTime
		'
		Me.nudBhTime.Increment = New Decimal(New Integer() {15, 0, 0, 0})
		Me.nudBhTime.Location = New System.Drawing.Point(485, 55)
		Me.nudBhTime.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
		Me.nudBhTime.Minimum = New Decimal(New Integer() {30, 0, 0, 0})
		Me.nudBhTime.Name = "nudBhTime"
		Me.nudBhTime.Size = New System.Drawing.Size(72, 27)
		Me.nudBhTime.TabIndex = 41
		Me.nudBhTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.nudBhTime.Value = New Decimal(New Integer() {30, 0, 0, 0})
		'
		'cmbDateTime
		'
		Me.cmbDateTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbDateTime.FormattingEnabled = True
		Me.cmbDateTime.Location = New System.Drawing.Point(152, 14)
		Me.cmbDateTime.Name = "cmbDateTime"
		Me.cmbDateTime.Size = New System.Drawing.Size(128, 27)
		Me.cmbDateTime.TabIndex = 40
		'
		'Label31
		'
		Me.Label31.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label31.Location = New System.Drawing.Point(9, 13)
		Me.Label31.Name = "Label31"
		Me.Label31.Size = New System.Drawing.Size(143, 27)
		Me.Label31.TabIndex = 39
		Me.Label31.Text = "Date Time Display"
		Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'chkSpanFactorDisp
		'
		Me.chkSpanFactorDisp.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkSpanFactorDisp.Location = New System.Drawing.Point(205, 144)
		Me.chkSpanFactorDisp.Name = "chkSpanFactorDisp"
		Me.chkSpanFactorDisp.Size = New System.Drawing.Size(200, 24)
		Me.chkSpanFactorDisp.TabIndex = 37
		Me.chkSpanFactorDisp.Text = "Span Factor Display"
		'
		'nudContrast
		'
		Me.nudContrast.Location = New System.Drawing.Point(717, 144)
		Me.nudContrast.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
		Me.nudContrast.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.nudContrast.Name = "nudContrast"
		Me.nudContrast.Size = New System.Drawing.Size(72, 27)
		Me.nudContrast.TabIndex = 35
		Me.nudContrast.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.nudContrast.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'Label30
		'
		Me.Label30.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label30.Location = New System.Drawing.Point(561, 144)
		Me.Label30.Name = "Label30"
		Me.Label30.Size = New System.Drawing.Size(156, 27)
		Me.Label30.TabIndex = 36
		Me.Label30.Text = "Adjust Contrast"
		Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'nudBacklight
		'
		Me.nudBacklight.Location = New System.Drawing.Point(717, 97)
		Me.nudBacklight.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
		Me.nudBacklight.Name = "nudBacklight"
		Me.nudBacklight.Size = New System.Drawing.Size(72, 27)
		Me.nudBacklight.TabIndex = 33
		Me.nudBacklight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.nudBacklight.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'Label29
		'
		Me.Label29.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label29.Location = New System.Drawing.Point(561, 97)
		Me.Label29.Name = "Label29"
		Me.Label29.Size = New System.Drawing.Size(156, 27)
		Me.Label29.TabIndex = 34
		Me.Label29.Text = "Backlight Delay"
		Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label28
		'
		Me.Label28.AutoSize = True
		Me.Label28.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label28.Location = New System.Drawing.Point(571, 54)
		Me.Label28.Name = "Label28"
		Me.Label28.Size = New System.Drawing.Size(98, 19)
		Me.Label28.TabIndex = 31
		Me.Label28.Text = "Battery Type"
		Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'cmbBattery
		'
		Me.cmbBattery.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbBattery.FormattingEnabled = True
		Me.cmbBattery.Items.AddRange(New Object() {"ALKALINE", "Ni-MH"})
		Me.cmbBattery.Location = New System.Drawing.Point(669, 54)
		Me.cmbBattery.Name = "cmbBattery"
		Me.cmbBattery.Size = New System.Drawing.Size(120, 27)
		Me.cmbBattery.TabIndex = 32
		'
		'Label27
		'
		Me.Label27.AutoSize = True
		Me.Label27.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label27.Location = New System.Drawing.Point(9, 55)
		Me.Label27.Name = "Label27"
		Me.Label27.Size = New System.Drawing.Size(109, 19)
		Me.Label27.TabIndex = 29
		Me.Label27.Text = "Catalytic Units"
		Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmbCatUnit
		'
		Me.cmbCatUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbCatUnit.FormattingEnabled = True
		Me.cmbCatUnit.Items.AddRange(New Object() {"ppm Only", "%LEL Only", "vol% Only", "Cange OK"})
		Me.cmbCatUnit.Location = New System.Drawing.Point(152, 55)
		Me.cmbCatUnit.Name = "cmbCatUnit"
		Me.cmbCatUnit.Size = New System.Drawing.Size(128, 27)
		Me.cmbCatUnit.TabIndex = 30
		'
		'chkRelativeResponse
		'
		Me.chkRelativeResponse.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.chkRelativeResponse.Location = New System.Drawing.Point(13, 144)
		Me.chkRelativeResponse.Name = "chkRelativeResponse"
		Me.chkRelativeResponse.Size = New System.Drawing.Size(186, 24)
		Me.chkRelativeResponse.TabIndex = 22
		Me.chkRelativeResponse.Text = "Relative Response"
		'
		'Label26
		'
		Me.Label26.AutoSize = True
		Me.Label26.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label26.Location = New System.Drawing.Point(315, 55)
		Me.Label26.Name = "Label26"
		Me.Label26.Size = New System.Drawing.Size(147, 19)
		Me.Label26.TabIndex = 20
		Me.Label26.Text = "BH Measuring Time"
		Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label25
		'
		Me.Label25.AutoSize = True
		Me.Label25.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label25.Location = New System.Drawing.Point(315, 14)
		Me.Label25.Name = "Label25"
		Me.Label25.Size = New System.Drawing.Size(69, 19)
		Me.Label25.TabIndex = 18
		Me.Label25.Text = "LB Mode"
		Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'cmbLBmode
		'
		Me.cmbLBmode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbLBmode.FormattingEnabled = True
		Me.cmbLBmode.Items.AddRange(New Object() {"OFF", "LEAK CHECK ONLY", "BAR HOLE ONLY", "LC & BH"})
		Me.cmbLBmode.Location = New System.Drawing.Point(398, 13)
		Me.cmbLBmode.Name = "cmbLBmode"
		Me.cmbLBmode.Size = New System.Drawing.Size(159, 27)
		Me.cmbLBmode.TabIndex = 19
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
		Me.Label7.Location = New System.Drawing.Point(316, 4)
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
		Me.pnlParameterSetting1.Controls.Add(Me.cmbUserID)
		Me.pnlParameterSetting1.Controls.Add(Me.cmbStationID)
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
		'cmbUserID
		'
		Me.cmbUserID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbUserID.FormattingEnabled = True
		Me.cmbUserID.Location = New System.Drawing.Point(104, 70)
		Me.cmbUserID.Name = "cmbUserID"
		Me.cmbUserID.Size = New System.Drawing.Size(188, 27)
		Me.cmbUserID.TabIndex = 10
		'
		'cmbStationID
		'
		Me.cmbStationID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbStationID.FormattingEnabled = True
		Me.cmbStationID.Location = New System.Drawing.Point(104, 39)
		Me.cmbStationID.Name = "cmbStationID"
		Me.cmbStationID.Size = New System.Drawing.Size(189, 27)
		Me.cmbStationID.TabIndex = 9
		'
		'nudSamInterval
		'
		Me.nudSamInterval.Increment = New Decimal(New Integer() {10, 0, 0, 0})
		Me.nudSamInterval.Location = New System.Drawing.Point(160, 136)
		Me.nudSamInterval.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
		Me.nudSamInterval.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
		Me.nudSamInterval.Name = "nudSamInterval"
		Me.nudSamInterval.Size = New System.Drawing.Size(72, 27)
		Me.nudSamInterval.TabIndex = 4
		Me.nudSamInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.nudSamInterval.Value = New Decimal(New Integer() {10, 0, 0, 0})
		'
		'nudCalInterval
		'
		Me.nudCalInterval.Location = New System.Drawing.Point(160, 104)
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
		Me.Label11.Location = New System.Drawing.Point(4, 136)
		Me.Label11.Name = "Label11"
		Me.Label11.Size = New System.Drawing.Size(156, 27)
		Me.Label11.TabIndex = 8
		Me.Label11.Text = "Interval Time(Sec)"
		Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label12
		'
		Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label12.Location = New System.Drawing.Point(4, 104)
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
		Me.txtSerialNo.MaxLength = 12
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
		Me.tpgSensorSetting.Controls.Add(Me.dgvSensor)
		Me.tpgSensorSetting.Controls.Add(Me.btnLoadFactoryDefaults)
		Me.tpgSensorSetting.Controls.Add(Me.btnLoadUserDefaults)
		Me.tpgSensorSetting.Location = New System.Drawing.Point(4, 28)
		Me.tpgSensorSetting.Name = "tpgSensorSetting"
		Me.tpgSensorSetting.Size = New System.Drawing.Size(844, 426)
		Me.tpgSensorSetting.TabIndex = 1
		Me.tpgSensorSetting.Text = "Sensor"
		Me.tpgSensorSetting.UseVisualStyleBackColor = True
		Me.tpgSensorSetting.Visible = False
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
		Me.dgvSensor.Size = New System.Drawing.Size(752, 219)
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
		'tpgStationUser
		'
		Me.tpgStationUser.Controls.Add(Me.dgvStation)
		Me.tpgStationUser.Controls.Add(Me.btnUserImport)
		Me.tpgStationUser.Controls.Add(Me.btnStationImport)
		Me.tpgStationUser.Controls.Add(Me.btnUserExport)
		Me.tpgStationUser.Controls.Add(Me.btnStationExport)
		Me.tpgStationUser.Controls.Add(Me.dgvUser)
		Me.tpgStationUser.Location = New System.Drawing.Point(4, 22)
		Me.tpgStationUser.Name = "tpgStationUser"
		Me.tpgStationUser.Size = New System.Drawing.Size(844, 432)
		Me.tpgStationUser.TabIndex = 2
		Me.tpgStationUser.Text = "Station & User"
		Me.tpgStationUser.UseVisualStyleBackColor = True
		'
		'dgvStation
		'
		Me.dgvStation.AllowUserToAddRows = False
		Me.dgvStation.AllowUserToDeleteRows = False
		Me.dgvStation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.dgvStation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvStation.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.No, Me.Station})
		Me.dgvStation.Location = New System.Drawing.Point(72, 4)
		Me.dgvStation.MultiSelect = False
		Me.dgvStation.Name = "dgvStation"
		Me.dgvStation.ReadOnly = True
		Me.dgvStation.RowHeadersVisible = False
		Me.dgvStation.RowTemplate.Height = 21
		Me.dgvStation.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgvStation.Size = New System.Drawing.Size(270, 419)
		Me.dgvStation.TabIndex = 10
		'
		'No
		'
		Me.No.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
		Me.No.Frozen = True
		Me.No.HeaderText = "No"
		Me.No.MinimumWidth = 50
		Me.No.Name = "No"
		Me.No.ReadOnly = True
		Me.No.Width = 54
		'
		'Station
		'
		Me.Station.HeaderText = "Station"
		Me.Station.MinimumWidth = 200
		Me.Station.Name = "Station"
		Me.Station.ReadOnly = True
		Me.Station.Width = 200
		'
		'btnUserImport
		'
		Me.btnUserImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnUserImport.Enabled = False
		Me.btnUserImport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnUserImport.Location = New System.Drawing.Point(699, 366)
		Me.btnUserImport.Name = "btnUserImport"
		Me.btnUserImport.Size = New System.Drawing.Size(57, 38)
		Me.btnUserImport.TabIndex = 15
		Me.btnUserImport.Text = "Import csv file"
		Me.btnUserImport.UseVisualStyleBackColor = True
		'
		'btnStationImport
		'
		Me.btnStationImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnStationImport.Enabled = False
		Me.btnStationImport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnStationImport.Location = New System.Drawing.Point(344, 366)
		Me.btnStationImport.Name = "btnStationImport"
		Me.btnStationImport.Size = New System.Drawing.Size(57, 38)
		Me.btnStationImport.TabIndex = 13
		Me.btnStationImport.Text = "Import csv file"
		Me.btnStationImport.UseVisualStyleBackColor = True
		'
		'btnUserExport
		'
		Me.btnUserExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnUserExport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnUserExport.Location = New System.Drawing.Point(699, 322)
		Me.btnUserExport.Name = "btnUserExport"
		Me.btnUserExport.Size = New System.Drawing.Size(57, 38)
		Me.btnUserExport.TabIndex = 14
		Me.btnUserExport.Text = "Export csv file"
		Me.btnUserExport.UseVisualStyleBackColor = True
		'
		'btnStationExport
		'
		Me.btnStationExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnStationExport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnStationExport.Location = New System.Drawing.Point(344, 322)
		Me.btnStationExport.Name = "btnStationExport"
		Me.btnStationExport.Size = New System.Drawing.Size(57, 38)
		Me.btnStationExport.TabIndex = 12
		Me.btnStationExport.Text = "Export csv file"
		Me.btnStationExport.UseVisualStyleBackColor = True
		'
		'dgvUser
		'
		Me.dgvUser.AllowUserToAddRows = False
		Me.dgvUser.AllowUserToDeleteRows = False
		Me.dgvUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.dgvUser.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvUser.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
		Me.dgvUser.Location = New System.Drawing.Point(426, 4)
		Me.dgvUser.MultiSelect = False
		Me.dgvUser.Name = "dgvUser"
		Me.dgvUser.ReadOnly = True
		Me.dgvUser.RowHeadersVisible = False
		Me.dgvUser.RowTemplate.Height = 21
		Me.dgvUser.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgvUser.Size = New System.Drawing.Size(270, 419)
		Me.dgvUser.TabIndex = 11
		'
		'DataGridViewTextBoxColumn1
		'
		Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
		Me.DataGridViewTextBoxColumn1.Frozen = True
		Me.DataGridViewTextBoxColumn1.HeaderText = "No"
		Me.DataGridViewTextBoxColumn1.MinimumWidth = 50
		Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
		Me.DataGridViewTextBoxColumn1.ReadOnly = True
		Me.DataGridViewTextBoxColumn1.Width = 54
		'
		'DataGridViewTextBoxColumn2
		'
		Me.DataGridViewTextBoxColumn2.HeaderText = "User"
		Me.DataGridViewTextBoxColumn2.MinimumWidth = 200
		Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
		Me.DataGridViewTextBoxColumn2.ReadOnly = True
		Me.DataGridViewTextBoxColumn2.Width = 200
		'
		'tpgConversionTable
		'
		Me.tpgConversionTable.Controls.Add(Me.tabConversion)
		Me.tpgConversionTable.Location = New System.Drawing.Point(4, 22)
		Me.tpgConversionTable.Name = "tpgConversionTable"
		Me.tpgConversionTable.Size = New System.Drawing.Size(844, 432)
		Me.tpgConversionTable.TabIndex = 3
		Me.tpgConversionTable.Text = "Conversion Table"
		Me.tpgConversionTable.UseVisualStyleBackColor = True
		'
		'tabConversion
		'
		Me.tabConversion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tabConversion.Controls.Add(Me.tgpPreDefine)
		Me.tabConversion.Controls.Add(Me.tgpUserDefine)
		Me.tabConversion.Location = New System.Drawing.Point(94, 16)
		Me.tabConversion.Name = "tabConversion"
		Me.tabConversion.SelectedIndex = 0
		Me.tabConversion.Size = New System.Drawing.Size(658, 407)
		Me.tabConversion.TabIndex = 1
		'
		'tgpPreDefine
		'
		Me.tgpPreDefine.Controls.Add(Me.nudAvail)
		Me.tgpPreDefine.Controls.Add(Me.Label5)
		Me.tgpPreDefine.Controls.Add(Me.dgvPredefine)
		Me.tgpPreDefine.Location = New System.Drawing.Point(4, 28)
		Me.tgpPreDefine.Name = "tgpPreDefine"
		Me.tgpPreDefine.Padding = New System.Windows.Forms.Padding(3)
		Me.tgpPreDefine.Size = New System.Drawing.Size(650, 375)
		Me.tgpPreDefine.TabIndex = 0
		Me.tgpPreDefine.Text = "Pre-defined Table"
		Me.tgpPreDefine.UseVisualStyleBackColor = True
		'
		'nudAvail
		'
		Me.nudAvail.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.nudAvail.Enabled = False
		Me.nudAvail.Location = New System.Drawing.Point(578, 0)
		Me.nudAvail.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
		Me.nudAvail.Name = "nudAvail"
		Me.nudAvail.Size = New System.Drawing.Size(72, 27)
		Me.nudAvail.TabIndex = 7
		Me.nudAvail.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.nudAvail.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'Label5
		'
		Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Label5.Location = New System.Drawing.Point(422, 0)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(156, 27)
		Me.Label5.TabIndex = 8
		Me.Label5.Text = "Available Count"
		Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'dgvPredefine
		'
		Me.dgvPredefine.AllowUserToAddRows = False
		Me.dgvPredefine.AllowUserToDeleteRows = False
		Me.dgvPredefine.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvPredefine.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
		Me.dgvPredefine.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvPredefine.Location = New System.Drawing.Point(17, 29)
		Me.dgvPredefine.Name = "dgvPredefine"
		Me.dgvPredefine.RowHeadersVisible = False
		Me.dgvPredefine.RowTemplate.Height = 21
		Me.dgvPredefine.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgvPredefine.Size = New System.Drawing.Size(617, 343)
		Me.dgvPredefine.TabIndex = 0
		'
		'tgpUserDefine
		'
		Me.tgpUserDefine.Controls.Add(Me.btnConvImport)
		Me.tgpUserDefine.Controls.Add(Me.cmbUserDefined)
		Me.tgpUserDefine.Controls.Add(Me.btnConvExport)
		Me.tgpUserDefine.Controls.Add(Me.dgvUserdefine)
		Me.tgpUserDefine.Location = New System.Drawing.Point(4, 22)
		Me.tgpUserDefine.Name = "tgpUserDefine"
		Me.tgpUserDefine.Padding = New System.Windows.Forms.Padding(3)
		Me.tgpUserDefine.Size = New System.Drawing.Size(650, 381)
		Me.tgpUserDefine.TabIndex = 1
		Me.tgpUserDefine.Text = "User Defined Table"
		Me.tgpUserDefine.UseVisualStyleBackColor = True
		'
		'btnConvImport
		'
		Me.btnConvImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnConvImport.Enabled = False
		Me.btnConvImport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnConvImport.Location = New System.Drawing.Point(577, 332)
		Me.btnConvImport.Name = "btnConvImport"
		Me.btnConvImport.Size = New System.Drawing.Size(57, 38)
		Me.btnConvImport.TabIndex = 5
		Me.btnConvImport.Text = "Import csv file"
		Me.btnConvImport.UseVisualStyleBackColor = True
		'
		'cmbUserDefined
		'
		Me.cmbUserDefined.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbUserDefined.ItemHeight = 19
		Me.cmbUserDefined.Location = New System.Drawing.Point(210, 3)
		Me.cmbUserDefined.Name = "cmbUserDefined"
		Me.cmbUserDefined.Size = New System.Drawing.Size(112, 27)
		Me.cmbUserDefined.TabIndex = 2
		Me.cmbUserDefined.TabStop = False
		Me.cmbUserDefined.Visible = False
		'
		'btnConvExport
		'
		Me.btnConvExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnConvExport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnConvExport.Location = New System.Drawing.Point(577, 288)
		Me.btnConvExport.Name = "btnConvExport"
		Me.btnConvExport.Size = New System.Drawing.Size(57, 38)
		Me.btnConvExport.TabIndex = 4
		Me.btnConvExport.Text = "Export csv file"
		Me.btnConvExport.UseVisualStyleBackColor = True
		'
		'dgvUserdefine
		'
		Me.dgvUserdefine.AllowUserToAddRows = False
		Me.dgvUserdefine.AllowUserToDeleteRows = False
		Me.dgvUserdefine.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvUserdefine.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
		Me.dgvUserdefine.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvUserdefine.Location = New System.Drawing.Point(17, 29)
		Me.dgvUserdefine.Name = "dgvUserdefine"
		Me.dgvUserdefine.RowHeadersVisible = False
		Me.dgvUserdefine.RowTemplate.Height = 21
		Me.dgvUserdefine.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgvUserdefine.Size = New System.Drawing.Size(617, 243)
		Me.dgvUserdefine.TabIndex = 1
		'
		'tpgPIDSensor
		'
		Me.tpgPIDSensor.Controls.Add(Me.tabPID)
		Me.tpgPIDSensor.Location = New System.Drawing.Point(4, 22)
		Me.tpgPIDSensor.Name = "tpgPIDSensor"
		Me.tpgPIDSensor.Size = New System.Drawing.Size(844, 432)
		Me.tpgPIDSensor.TabIndex = 4
		Me.tpgPIDSensor.Text = "PID Sensor"
		Me.tpgPIDSensor.UseVisualStyleBackColor = True
		'
		'tabPID
		'
		Me.tabPID.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tabPID.Controls.Add(Me.tpgHigh)
		Me.tabPID.Controls.Add(Me.tpgLow)
		Me.tabPID.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tabPID.Location = New System.Drawing.Point(3, 15)
		Me.tabPID.Name = "tabPID"
		Me.tabPID.SelectedIndex = 0
		Me.tabPID.Size = New System.Drawing.Size(841, 359)
		Me.tabPID.TabIndex = 6
		'
		'tpgHigh
		'
		Me.tpgHigh.Controls.Add(Me.cmbHighRange)
		Me.tpgHigh.Controls.Add(Me.dgvHighRange)
		Me.tpgHigh.Controls.Add(Me.btnPIDHighImport)
		Me.tpgHigh.Controls.Add(Me.btnPIDHighExport)
		Me.tpgHigh.Location = New System.Drawing.Point(4, 26)
		Me.tpgHigh.Name = "tpgHigh"
		Me.tpgHigh.Padding = New System.Windows.Forms.Padding(3)
		Me.tpgHigh.Size = New System.Drawing.Size(833, 329)
		Me.tpgHigh.TabIndex = 0
		Me.tpgHigh.Text = "High Range"
		Me.tpgHigh.UseVisualStyleBackColor = True
		'
		'cmbHighRange
		'
		Me.cmbHighRange.FormattingEnabled = True
		Me.cmbHighRange.Location = New System.Drawing.Point(37, 0)
		Me.cmbHighRange.Name = "cmbHighRange"
		Me.cmbHighRange.Size = New System.Drawing.Size(82, 24)
		Me.cmbHighRange.TabIndex = 3
		'
		'dgvHighRange
		'
		Me.dgvHighRange.AllowUserToAddRows = False
		Me.dgvHighRange.AllowUserToDeleteRows = False
		Me.dgvHighRange.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvHighRange.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
		Me.dgvHighRange.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvHighRange.Location = New System.Drawing.Point(0, 15)
		Me.dgvHighRange.Name = "dgvHighRange"
		Me.dgvHighRange.RowHeadersVisible = False
		Me.dgvHighRange.RowTemplate.Height = 21
		Me.dgvHighRange.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgvHighRange.Size = New System.Drawing.Size(833, 271)
		Me.dgvHighRange.TabIndex = 2
		'
		'btnPIDHighImport
		'
		Me.btnPIDHighImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnPIDHighImport.Enabled = False
		Me.btnPIDHighImport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnPIDHighImport.Location = New System.Drawing.Point(715, 292)
		Me.btnPIDHighImport.Name = "btnPIDHighImport"
		Me.btnPIDHighImport.Size = New System.Drawing.Size(57, 38)
		Me.btnPIDHighImport.TabIndex = 1
		Me.btnPIDHighImport.Text = "Import csv file"
		Me.btnPIDHighImport.UseVisualStyleBackColor = True
		'
		'btnPIDHighExport
		'
		Me.btnPIDHighExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnPIDHighExport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnPIDHighExport.Location = New System.Drawing.Point(643, 292)
		Me.btnPIDHighExport.Name = "btnPIDHighExport"
		Me.btnPIDHighExport.Size = New System.Drawing.Size(57, 38)
		Me.btnPIDHighExport.TabIndex = 0
		Me.btnPIDHighExport.Text = "Export csv file"
		Me.btnPIDHighExport.UseVisualStyleBackColor = True
		'
		'tpgLow
		'
		Me.tpgLow.Controls.Add(Me.cmbLowRange)
		Me.tpgLow.Controls.Add(Me.dgvLowRange)
		Me.tpgLow.Controls.Add(Me.btnPIDLowImport)
		Me.tpgLow.Controls.Add(Me.btnPIDLowExport)
		Me.tpgLow.Location = New System.Drawing.Point(4, 26)
		Me.tpgLow.Name = "tpgLow"
		Me.tpgLow.Padding = New System.Windows.Forms.Padding(3)
		Me.tpgLow.Size = New System.Drawing.Size(833, 329)
		Me.tpgLow.TabIndex = 1
		Me.tpgLow.Text = "Low Range"
		Me.tpgLow.UseVisualStyleBackColor = True
		'
		'cmbLowRange
		'
		Me.cmbLowRange.FormattingEnabled = True
		Me.cmbLowRange.Location = New System.Drawing.Point(95, 0)
		Me.cmbLowRange.Name = "cmbLowRange"
		Me.cmbLowRange.Size = New System.Drawing.Size(82, 24)
		Me.cmbLowRange.TabIndex = 5
		'
		'dgvLowRange
		'
		Me.dgvLowRange.AllowUserToAddRows = False
		Me.dgvLowRange.AllowUserToDeleteRows = False
		Me.dgvLowRange.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvLowRange.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
		Me.dgvLowRange.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvLowRange.Location = New System.Drawing.Point(0, 15)
		Me.dgvLowRange.Name = "dgvLowRange"
		Me.dgvLowRange.RowHeadersVisible = False
		Me.dgvLowRange.RowTemplate.Height = 21
		Me.dgvLowRange.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgvLowRange.Size = New System.Drawing.Size(833, 271)
		Me.dgvLowRange.TabIndex = 4
		'
		'btnPIDLowImport
		'
		Me.btnPIDLowImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnPIDLowImport.Enabled = False
		Me.btnPIDLowImport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnPIDLowImport.Location = New System.Drawing.Point(715, 292)
		Me.btnPIDLowImport.Name = "btnPIDLowImport"
		Me.btnPIDLowImport.Size = New System.Drawing.Size(57, 38)
		Me.btnPIDLowImport.TabIndex = 3
		Me.btnPIDLowImport.Text = "Import csv file"
		Me.btnPIDLowImport.UseVisualStyleBackColor = True
		'
		'btnPIDLowExport
		'
		Me.btnPIDLowExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnPIDLowExport.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnPIDLowExport.Location = New System.Drawing.Point(643, 292)
		Me.btnPIDLowExport.Name = "btnPIDLowExport"
		Me.btnPIDLowExport.Size = New System.Drawing.Size(57, 38)
		Me.btnPIDLowExport.TabIndex = 2
		Me.btnPIDLowExport.Text = "Export csv file"
		Me.btnPIDLowExport.UseVisualStyleBackColor = True
		'
		'tpgChannelGas
		'
		Me.tpgChannelGas.Controls.Add(Me.Label20)
		Me.tpgChannelGas.Controls.Add(Me.Label18)
		Me.tpgChannelGas.Controls.Add(Me.dgvChannelOther)
		Me.tpgChannelGas.Controls.Add(Me.dgvChannel)
		Me.tpgChannelGas.Location = New System.Drawing.Point(4, 22)
		Me.tpgChannelGas.Name = "tpgChannelGas"
		Me.tpgChannelGas.Size = New System.Drawing.Size(844, 432)
		Me.tpgChannelGas.TabIndex = 5
		Me.tpgChannelGas.Text = "Channel Gas"
		Me.tpgChannelGas.UseVisualStyleBackColor = True
		'
		'Label20
		'
		Me.Label20.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label20.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Label20.Location = New System.Drawing.Point(45, 214)
		Me.Label20.Name = "Label20"
		Me.Label20.Size = New System.Drawing.Size(734, 28)
		Me.Label20.TabIndex = 3
		Me.Label20.Text = "Other Setting"
		Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label18
		'
		Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label18.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Label18.Location = New System.Drawing.Point(45, 7)
		Me.Label18.Name = "Label18"
		Me.Label18.Size = New System.Drawing.Size(734, 28)
		Me.Label18.TabIndex = 2
		Me.Label18.Text = "Channel Gas Mapping"
		Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'dgvChannelOther
		'
		Me.dgvChannelOther.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvChannelOther.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.dgvChannelOther.Location = New System.Drawing.Point(45, 242)
		Me.dgvChannelOther.Name = "dgvChannelOther"
		Me.dgvChannelOther.ReadOnly = True
		Me.dgvChannelOther.RowTemplate.Height = 21
		Me.dgvChannelOther.Size = New System.Drawing.Size(734, 150)
		Me.dgvChannelOther.TabIndex = 1
		'
		'dgvChannel
		'
		Me.dgvChannel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvChannel.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.dgvChannel.Location = New System.Drawing.Point(45, 35)
		Me.dgvChannel.Name = "dgvChannel"
		Me.dgvChannel.ReadOnly = True
		Me.dgvChannel.RowTemplate.Height = 21
		Me.dgvChannel.Size = New System.Drawing.Size(734, 176)
		Me.dgvChannel.TabIndex = 0
		'
		'tpgGasName
		'
		Me.tpgGasName.Controls.Add(Me.cmbCATEV)
		Me.tpgGasName.Controls.Add(Me.cmbGasName)
		Me.tpgGasName.Controls.Add(Me.Label16)
		Me.tpgGasName.Controls.Add(Me.Label10)
		Me.tpgGasName.Controls.Add(Me.dgvGasNameOther)
		Me.tpgGasName.Controls.Add(Me.dgvGasName)
		Me.tpgGasName.Location = New System.Drawing.Point(4, 22)
		Me.tpgGasName.Name = "tpgGasName"
		Me.tpgGasName.Size = New System.Drawing.Size(844, 432)
		Me.tpgGasName.TabIndex = 6
		Me.tpgGasName.Text = "Gas Name"
		Me.tpgGasName.UseVisualStyleBackColor = True
		'
		'cmbCATEV
		'
		Me.cmbCATEV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbCATEV.ItemHeight = 19
		Me.cmbCATEV.Location = New System.Drawing.Point(348, 299)
		Me.cmbCATEV.Name = "cmbCATEV"
		Me.cmbCATEV.Size = New System.Drawing.Size(112, 27)
		Me.cmbCATEV.TabIndex = 5
		Me.cmbCATEV.TabStop = False
		Me.cmbCATEV.Visible = False
		'
		'cmbGasName
		'
		Me.cmbGasName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbGasName.ItemHeight = 19
		Me.cmbGasName.Location = New System.Drawing.Point(89, 33)
		Me.cmbGasName.Name = "cmbGasName"
		Me.cmbGasName.Size = New System.Drawing.Size(112, 27)
		Me.cmbGasName.TabIndex = 4
		Me.cmbGasName.TabStop = False
		Me.cmbGasName.Visible = False
		'
		'Label16
		'
		Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label16.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Label16.Location = New System.Drawing.Point(45, 254)
		Me.Label16.Name = "Label16"
		Me.Label16.Size = New System.Drawing.Size(734, 28)
		Me.Label16.TabIndex = 3
		Me.Label16.Text = "Other Name"
		Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label10
		'
		Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label10.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Label10.Location = New System.Drawing.Point(45, 17)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(734, 28)
		Me.Label10.TabIndex = 2
		Me.Label10.Text = "Gas Name && Ratio"
		Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'dgvGasNameOther
		'
		Me.dgvGasNameOther.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvGasNameOther.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
		Me.dgvGasNameOther.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.dgvGasNameOther.Location = New System.Drawing.Point(45, 282)
		Me.dgvGasNameOther.Name = "dgvGasNameOther"
		Me.dgvGasNameOther.ReadOnly = True
		Me.dgvGasNameOther.RowTemplate.Height = 21
		Me.dgvGasNameOther.Size = New System.Drawing.Size(734, 84)
		Me.dgvGasNameOther.TabIndex = 1
		'
		'dgvGasName
		'
		Me.dgvGasName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvGasName.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.dgvGasName.Location = New System.Drawing.Point(45, 45)
		Me.dgvGasName.Name = "dgvGasName"
		Me.dgvGasName.ReadOnly = True
		Me.dgvGasName.RowTemplate.Height = 21
		Me.dgvGasName.Size = New System.Drawing.Size(734, 184)
		Me.dgvGasName.TabIndex = 0
		'
		'tpgDetail
		'
		Me.tpgDetail.Controls.Add(Me.chkFactorySettings)
		Me.tpgDetail.Controls.Add(Me.Label9)
		Me.tpgDetail.Controls.Add(Me.TabDetailParam)
		Me.tpgDetail.Controls.Add(Me.dgvZeroSpan)
		Me.tpgDetail.Controls.Add(Me.dgvME)
		Me.tpgDetail.Location = New System.Drawing.Point(4, 22)
		Me.tpgDetail.Name = "tpgDetail"
		Me.tpgDetail.Size = New System.Drawing.Size(844, 432)
		Me.tpgDetail.TabIndex = 7
		Me.tpgDetail.Text = "Detail Settings"
		Me.tpgDetail.UseVisualStyleBackColor = True
		'
		'chkFactorySettings
		'
		Me.chkFactorySettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkFactorySettings.AutoSize = True
		Me.chkFactorySettings.Location = New System.Drawing.Point(599, 368)
		Me.chkFactorySettings.Name = "chkFactorySettings"
		Me.chkFactorySettings.Size = New System.Drawing.Size(220, 23)
		Me.chkFactorySettings.TabIndex = 4
		Me.chkFactorySettings.Text = "Update as Factory Settings "
		Me.chkFactorySettings.UseVisualStyleBackColor = True
		'
		'Label9
		'
		Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label9.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Label9.Location = New System.Drawing.Point(489, 32)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(330, 28)
		Me.Label9.TabIndex = 3
		Me.Label9.Text = "CAT DATA"
		Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'TabDetailParam
		'
		Me.TabDetailParam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.TabDetailParam.Controls.Add(Me.tpgSetup)
		Me.TabDetailParam.Controls.Add(Me.tpgFactory)
		Me.TabDetailParam.Controls.Add(Me.tpgOther)
		Me.TabDetailParam.Location = New System.Drawing.Point(31, 14)
		Me.TabDetailParam.Name = "TabDetailParam"
		Me.TabDetailParam.SelectedIndex = 0
		Me.TabDetailParam.Size = New System.Drawing.Size(448, 381)
		Me.TabDetailParam.TabIndex = 2
		'
		'tpgSetup
		'
		Me.tpgSetup.Controls.Add(Me.dgvSetup)
		Me.tpgSetup.Location = New System.Drawing.Point(4, 28)
		Me.tpgSetup.Name = "tpgSetup"
		Me.tpgSetup.Padding = New System.Windows.Forms.Padding(3)
		Me.tpgSetup.Size = New System.Drawing.Size(440, 349)
		Me.tpgSetup.TabIndex = 0
		Me.tpgSetup.Text = "SET UP"
		Me.tpgSetup.UseVisualStyleBackColor = True
		'
		'dgvSetup
		'
		Me.dgvSetup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvSetup.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvSetup.Location = New System.Drawing.Point(15, 16)
		Me.dgvSetup.Name = "dgvSetup"
		Me.dgvSetup.RowTemplate.Height = 21
		Me.dgvSetup.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgvSetup.Size = New System.Drawing.Size(410, 318)
		Me.dgvSetup.TabIndex = 0
		'
		'tpgFactory
		'
		Me.tpgFactory.Controls.Add(Me.dgvFactory)
		Me.tpgFactory.Location = New System.Drawing.Point(4, 22)
		Me.tpgFactory.Name = "tpgFactory"
		Me.tpgFactory.Padding = New System.Windows.Forms.Padding(3)
		Me.tpgFactory.Size = New System.Drawing.Size(440, 355)
		Me.tpgFactory.TabIndex = 1
		Me.tpgFactory.Text = "FACTORY SETTINGS"
		Me.tpgFactory.UseVisualStyleBackColor = True
		'
		'dgvFactory
		'
		Me.dgvFactory.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvFactory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvFactory.Location = New System.Drawing.Point(11, 15)
		Me.dgvFactory.Name = "dgvFactory"
		Me.dgvFactory.RowTemplate.Height = 21
		Me.dgvFactory.Size = New System.Drawing.Size(414, 325)
		Me.dgvFactory.TabIndex = 0
		'
		'tpgOther
		'
		Me.tpgOther.Controls.Add(Me.dgvOther)
		Me.tpgOther.Location = New System.Drawing.Point(4, 22)
		Me.tpgOther.Name = "tpgOther"
		Me.tpgOther.Size = New System.Drawing.Size(440, 355)
		Me.tpgOther.TabIndex = 2
		Me.tpgOther.Text = "OTHER"
		Me.tpgOther.UseVisualStyleBackColor = True
		'
		'dgvOther
		'
		Me.dgvOther.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvOther.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvOther.Location = New System.Drawing.Point(14, 17)
		Me.dgvOther.Name = "dgvOther"
		Me.dgvOther.RowTemplate.Height = 21
		Me.dgvOther.Size = New System.Drawing.Size(411, 324)
		Me.dgvOther.TabIndex = 0
		'
		'dgvZeroSpan
		'
		Me.dgvZeroSpan.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvZeroSpan.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvZeroSpan.Location = New System.Drawing.Point(489, 263)
		Me.dgvZeroSpan.Name = "dgvZeroSpan"
		Me.dgvZeroSpan.RowTemplate.Height = 21
		Me.dgvZeroSpan.Size = New System.Drawing.Size(330, 99)
		Me.dgvZeroSpan.TabIndex = 1
		'
		'dgvME
		'
		Me.dgvME.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvME.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvME.Location = New System.Drawing.Point(489, 61)
		Me.dgvME.Name = "dgvME"
		Me.dgvME.RowTemplate.Height = 21
		Me.dgvME.Size = New System.Drawing.Size(330, 184)
		Me.dgvME.TabIndex = 0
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
		'frmDevice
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
		Me.Name = "frmDevice"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Device"
		Me.tabInstrument.ResumeLayout(False)
		Me.tpgParameterSetting.ResumeLayout(False)
		Me.tabOption.ResumeLayout(False)
		Me.TabPage1.ResumeLayout(False)
		Me.pnlOption1.ResumeLayout(False)
		Me.pnlOxyAlarm.ResumeLayout(False)
		Me.pnlCheck.ResumeLayout(False)
		Me.pnlCheck.PerformLayout()
		Me.pnlCalLimit.ResumeLayout(False)
		Me.TabPage2.ResumeLayout(False)
		Me.pnlOption2.ResumeLayout(False)
		Me.pnlOption2.PerformLayout()
		CType(Me.nudBhTime, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.nudContrast, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.nudBacklight, System.ComponentModel.ISupportInitialize).EndInit()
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
		Me.tpgStationUser.ResumeLayout(False)
		CType(Me.dgvStation, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dgvUser, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgConversionTable.ResumeLayout(False)
		Me.tabConversion.ResumeLayout(False)
		Me.tgpPreDefine.ResumeLayout(False)
		CType(Me.nudAvail, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dgvPredefine, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tgpUserDefine.ResumeLayout(False)
		CType(Me.dgvUserdefine, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgPIDSensor.ResumeLayout(False)
		Me.tabPID.ResumeLayout(False)
		Me.tpgHigh.ResumeLayout(False)
		CType(Me.dgvHighRange, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgLow.ResumeLayout(False)
		CType(Me.dgvLowRange, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgChannelGas.ResumeLayout(False)
		CType(Me.dgvChannelOther, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dgvChannel, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgGasName.ResumeLayout(False)
		CType(Me.dgvGasNameOther, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dgvGasName, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgDetail.ResumeLayout(False)
		Me.tpgDetail.PerformLayout()
		Me.TabDetailParam.ResumeLayout(False)
		Me.tpgSetup.ResumeLayout(False)
		CType(Me.dgvSetup, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgFactory.ResumeLayout(False)
		CType(Me.dgvFactory, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tpgOther.ResumeLayout(False)
		CType(Me.dgvOther, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dgvZeroSpan, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dgvME, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

#End Region

End Class
