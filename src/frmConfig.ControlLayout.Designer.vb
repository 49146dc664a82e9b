Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tabOption = New System.Windows.Forms.TabControl()
        Me.tpgProperty = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pgdParameter = New System.Windows.Forms.PropertyGrid()
        Me.mnuParameter = New System.Windows.Forms.ContextMenu()
        Me.mniReset = New System.Windows.Forms.MenuItem()
        Me.mniSep1 = New System.Windows.Forms.MenuItem()
        Me.mniDescription = New System.Windows.Forms.MenuItem()
        Me.tpgParameter = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkInitOrder = New System.Windows.Forms.CheckBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.nudDownLoadInterval = New System.Windows.Forms.NumericUpDown()
        Me.chkClaerLog = New System.Windows.Forms.CheckBox()
        Me.chkDownLoad = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.nudAutoOffTime = New System.Windows.Forms.NumericUpDown()
        Me.chkChangePara = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.nudExpireNotice = New System.Windows.Forms.NumericUpDown()
        Me.chkSetCylinder = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rdoCalAllgas = New System.Windows.Forms.RadioButton()
        Me.rdoCal4gas = New System.Windows.Forms.RadioButton()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.nudAutoCalInterval = New System.Windows.Forms.NumericUpDown()
        Me.chkEveryTime = New System.Windows.Forms.CheckBox()
        Me.chkAutoCal = New System.Windows.Forms.CheckBox()
        Me.chkManualCal = New System.Windows.Forms.CheckBox()
        Me.nudWaitTime = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.rdoBumpAllgas = New System.Windows.Forms.RadioButton()
        Me.rdoBump4gas = New System.Windows.Forms.RadioButton()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.nudThreshold = New System.Windows.Forms.NumericUpDown()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.nudAutoBumpInterval = New System.Windows.Forms.NumericUpDown()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.cmbBumpTime = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.chkFastBump = New System.Windows.Forms.CheckBox()
        Me.chkAutoBump = New System.Windows.Forms.CheckBox()
        Me.chkManualBump = New System.Windows.Forms.CheckBox()
        Me.tpgDatabase = New System.Windows.Forms.TabPage()
        Me.btnRef = New System.Windows.Forms.Button()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rboCSV = New System.Windows.Forms.RadioButton()
        Me.rboMDB = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.chkRemove = New System.Windows.Forms.CheckBox()
        Me.lvwDevice = New System.Windows.Forms.ListView()
        Me.chdSerialNo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdModel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdStationID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdUserID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdLoadDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdMemo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tpgSensor = New System.Windows.Forms.TabPage()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.pnlDefaultAlarmSetting = New System.Windows.Forms.Panel()
        Me.dgdDefaultAlarmSetting = New System.Windows.Forms.DataGrid()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlInitialAlarmRefference = New System.Windows.Forms.Panel()
        Me.dgdAlarmRefference = New System.Windows.Forms.DataGrid()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tpgPassword = New System.Windows.Forms.TabPage()
        Me.pnlPassword = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtReNewPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNewPassword = New System.Windows.Forms.TextBox()
        Me.tmrWait = New System.Windows.Forms.Timer(Me.components)
        Me.tabOption.SuspendLayout()
        Me.tpgProperty.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tpgParameter.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.nudDownLoadInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        CType(Me.nudAutoOffTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.nudExpireNotice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.nudAutoCalInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWaitTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.nudThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAutoBumpInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.tpgDatabase.SuspendLayout()
        Me.tpgSensor.SuspendLayout()
        Me.pnlDefaultAlarmSetting.SuspendLayout()
        CType(Me.dgdDefaultAlarmSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInitialAlarmRefference.SuspendLayout()
        CType(Me.dgdAlarmRefference, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgPassword.SuspendLayout()
        Me.pnlPassword.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'tabOption
        '
        resources.ApplyResources(Me.tabOption, "tabOption")
        Me.tabOption.Controls.Add(Me.tpgProperty)
        Me.tabOption.Controls.Add(Me.tpgParameter)
        Me.tabOption.Controls.Add(Me.tpgDatabase)
        Me.tabOption.Controls.Add(Me.tpgSensor)
        Me.tabOption.Controls.Add(Me.tpgPassword)
        Me.tabOption.Name = "tabOption"
        Me.tabOption.SelectedIndex = 0
        '
        'tpgProperty
        '
        Me.tpgProperty.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.tpgProperty, "tpgProperty")
        Me.tpgProperty.Name = "tpgProperty"
        Me.tpgProperty.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.pgdParameter)
        Me.Panel1.Name = "Panel1"
        '
        'pgdParameter
        '
        resources.ApplyResources(Me.pgdParameter, "pgdParameter")
        Me.pgdParameter.ContextMenu = Me.mnuParameter
        Me.pgdParameter.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.pgdParameter.Name = "pgdParameter"
        Me.pgdParameter.ToolbarVisible = False
        '
        'mnuParameter
        '
        Me.mnuParameter.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniReset, Me.mniSep1, Me.mniDescription})
        '
        'mniReset
        '
        Me.mniReset.Index = 0
        resources.ApplyResources(Me.mniReset, "mniReset")
        '
        'mniSep1
        '
        Me.mniSep1.Index = 1
        resources.ApplyResources(Me.mniSep1, "mniSep1")
        '
        'mniDescription
        '
        Me.mniDescription.Index = 2
        resources.ApplyResources(Me.mniDescription, "mniDescription")
        '
        'tpgParameter
        '
        Me.tpgParameter.Controls.Add(Me.GroupBox1)
        Me.tpgParameter.Controls.Add(Me.GroupBox5)
        Me.tpgParameter.Controls.Add(Me.GroupBox4)
        Me.tpgParameter.Controls.Add(Me.GroupBox3)
        Me.tpgParameter.Controls.Add(Me.GroupBox6)
        resources.ApplyResources(Me.tpgParameter, "tpgParameter")
        Me.tpgParameter.Name = "tpgParameter"
        Me.tpgParameter.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkInitOrder)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'chkInitOrder
        '
        resources.ApplyResources(Me.chkInitOrder, "chkInitOrder")
        Me.chkInitOrder.Name = "chkInitOrder"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label13)
        Me.GroupBox5.Controls.Add(Me.Label12)
        Me.GroupBox5.Controls.Add(Me.nudDownLoadInterval)
        Me.GroupBox5.Controls.Add(Me.chkClaerLog)
        Me.GroupBox5.Controls.Add(Me.chkDownLoad)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'nudDownLoadInterval
        '
        resources.ApplyResources(Me.nudDownLoadInterval, "nudDownLoadInterval")
        Me.nudDownLoadInterval.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudDownLoadInterval.Name = "nudDownLoadInterval"
        '
        'chkClaerLog
        '
        resources.ApplyResources(Me.chkClaerLog, "chkClaerLog")
        Me.chkClaerLog.Name = "chkClaerLog"
        '
        'chkDownLoad
        '
        resources.ApplyResources(Me.chkDownLoad, "chkDownLoad")
        Me.chkDownLoad.Name = "chkDownLoad"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.nudAutoOffTime)
        Me.GroupBox4.Controls.Add(Me.chkChangePara)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'nudAutoOffTime
        '
        resources.ApplyResources(Me.nudAutoOffTime, "nudAutoOffTime")
        Me.nudAutoOffTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.nudAutoOffTime.Name = "nudAutoOffTime"
        '
        'chkChangePara
        '
        resources.ApplyResources(Me.chkChangePara, "chkChangePara")
        Me.chkChangePara.Name = "chkChangePara"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.nudExpireNotice)
        Me.GroupBox3.Controls.Add(Me.chkSetCylinder)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'nudExpireNotice
        '
        resources.ApplyResources(Me.nudExpireNotice, "nudExpireNotice")
        Me.nudExpireNotice.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.nudExpireNotice.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudExpireNotice.Name = "nudExpireNotice"
        Me.nudExpireNotice.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkSetCylinder
        '
        resources.ApplyResources(Me.chkSetCylinder, "chkSetCylinder")
        Me.chkSetCylinder.Name = "chkSetCylinder"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label21)
        Me.GroupBox6.Controls.Add(Me.Label20)
        Me.GroupBox6.Controls.Add(Me.GroupBox8)
        Me.GroupBox6.Controls.Add(Me.nudWaitTime)
        Me.GroupBox6.Controls.Add(Me.GroupBox2)
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Panel2)
        Me.GroupBox8.Controls.Add(Me.Label28)
        Me.GroupBox8.Controls.Add(Me.Label29)
        Me.GroupBox8.Controls.Add(Me.nudAutoCalInterval)
        Me.GroupBox8.Controls.Add(Me.chkEveryTime)
        Me.GroupBox8.Controls.Add(Me.chkAutoCal)
        Me.GroupBox8.Controls.Add(Me.chkManualCal)
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.rdoCalAllgas)
        Me.Panel2.Controls.Add(Me.rdoCal4gas)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'rdoCalAllgas
        '
        resources.ApplyResources(Me.rdoCalAllgas, "rdoCalAllgas")
        Me.rdoCalAllgas.Name = "rdoCalAllgas"
        Me.rdoCalAllgas.TabStop = True
        Me.rdoCalAllgas.UseVisualStyleBackColor = True
        '
        'rdoCal4gas
        '
        resources.ApplyResources(Me.rdoCal4gas, "rdoCal4gas")
        Me.rdoCal4gas.Name = "rdoCal4gas"
        Me.rdoCal4gas.TabStop = True
        Me.rdoCal4gas.UseVisualStyleBackColor = True
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        '
        'nudAutoCalInterval
        '
        resources.ApplyResources(Me.nudAutoCalInterval, "nudAutoCalInterval")
        Me.nudAutoCalInterval.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.nudAutoCalInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAutoCalInterval.Name = "nudAutoCalInterval"
        Me.nudAutoCalInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkEveryTime
        '
        resources.ApplyResources(Me.chkEveryTime, "chkEveryTime")
        Me.chkEveryTime.Name = "chkEveryTime"
        '
        'chkAutoCal
        '
        resources.ApplyResources(Me.chkAutoCal, "chkAutoCal")
        Me.chkAutoCal.Name = "chkAutoCal"
        '
        'chkManualCal
        '
        resources.ApplyResources(Me.chkManualCal, "chkManualCal")
        Me.chkManualCal.Name = "chkManualCal"
        '
        'nudWaitTime
        '
        resources.ApplyResources(Me.nudWaitTime, "nudWaitTime")
        Me.nudWaitTime.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.nudWaitTime.Name = "nudWaitTime"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Panel4)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.nudThreshold)
        Me.GroupBox2.Controls.Add(Me.Label36)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.nudAutoBumpInterval)
        Me.GroupBox2.Controls.Add(Me.Panel3)
        Me.GroupBox2.Controls.Add(Me.chkFastBump)
        Me.GroupBox2.Controls.Add(Me.chkAutoBump)
        Me.GroupBox2.Controls.Add(Me.chkManualBump)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.rdoBumpAllgas)
        Me.Panel4.Controls.Add(Me.rdoBump4gas)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'rdoBumpAllgas
        '
        resources.ApplyResources(Me.rdoBumpAllgas, "rdoBumpAllgas")
        Me.rdoBumpAllgas.Name = "rdoBumpAllgas"
        Me.rdoBumpAllgas.TabStop = True
        Me.rdoBumpAllgas.UseVisualStyleBackColor = True
        '
        'rdoBump4gas
        '
        resources.ApplyResources(Me.rdoBump4gas, "rdoBump4gas")
        Me.rdoBump4gas.Name = "rdoBump4gas"
        Me.rdoBump4gas.TabStop = True
        Me.rdoBump4gas.UseVisualStyleBackColor = True
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'nudThreshold
        '
        resources.ApplyResources(Me.nudThreshold, "nudThreshold")
        Me.nudThreshold.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudThreshold.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudThreshold.Name = "nudThreshold"
        Me.nudThreshold.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'nudAutoBumpInterval
        '
        resources.ApplyResources(Me.nudAutoBumpInterval, "nudAutoBumpInterval")
        Me.nudAutoBumpInterval.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nudAutoBumpInterval.Name = "nudAutoBumpInterval"
        Me.nudAutoBumpInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.cmbBumpTime)
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.Label30)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'cmbBumpTime
        '
        Me.cmbBumpTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBumpTime.FormattingEnabled = True
        resources.ApplyResources(Me.cmbBumpTime, "cmbBumpTime")
        Me.cmbBumpTime.Name = "cmbBumpTime"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'chkFastBump
        '
        resources.ApplyResources(Me.chkFastBump, "chkFastBump")
        Me.chkFastBump.Name = "chkFastBump"
        '
        'chkAutoBump
        '
        resources.ApplyResources(Me.chkAutoBump, "chkAutoBump")
        Me.chkAutoBump.Name = "chkAutoBump"
        '
        'chkManualBump
        '
        resources.ApplyResources(Me.chkManualBump, "chkManualBump")
        Me.chkManualBump.Name = "chkManualBump"
        '
        'tpgDatabase
        '
        Me.tpgDatabase.Controls.Add(Me.btnRef)
        Me.tpgDatabase.Controls.Add(Me.txtLocation)
        Me.tpgDatabase.Controls.Add(Me.Label8)
        Me.tpgDatabase.Controls.Add(Me.rboCSV)
        Me.tpgDatabase.Controls.Add(Me.rboMDB)
        Me.tpgDatabase.Controls.Add(Me.Label7)
        Me.tpgDatabase.Controls.Add(Me.Label6)
        Me.tpgDatabase.Controls.Add(Me.Label5)
        Me.tpgDatabase.Controls.Add(Me.btnCreate)
        Me.tpgDatabase.Controls.Add(Me.btnImport)
        Me.tpgDatabase.Controls.Add(Me.btnExport)
        Me.tpgDatabase.Controls.Add(Me.chkRemove)
        Me.tpgDatabase.Controls.Add(Me.lvwDevice)
        resources.ApplyResources(Me.tpgDatabase, "tpgDatabase")
        Me.tpgDatabase.Name = "tpgDatabase"
        Me.tpgDatabase.UseVisualStyleBackColor = True
        '
        'btnRef
        '
        resources.ApplyResources(Me.btnRef, "btnRef")
        Me.btnRef.Name = "btnRef"
        '
        'txtLocation
        '
        resources.ApplyResources(Me.txtLocation, "txtLocation")
        Me.txtLocation.Name = "txtLocation"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'rboCSV
        '
        resources.ApplyResources(Me.rboCSV, "rboCSV")
        Me.rboCSV.Name = "rboCSV"
        '
        'rboMDB
        '
        Me.rboMDB.Checked = True
        resources.ApplyResources(Me.rboMDB, "rboMDB")
        Me.rboMDB.Name = "rboMDB"
        Me.rboMDB.TabStop = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'btnCreate
        '
        resources.ApplyResources(Me.btnCreate, "btnCreate")
        Me.btnCreate.Name = "btnCreate"
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.Name = "btnImport"
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.Name = "btnExport"
        '
        'chkRemove
        '
        resources.ApplyResources(Me.chkRemove, "chkRemove")
        Me.chkRemove.Name = "chkRemove"
        '
        'lvwDevice
        '
        resources.ApplyResources(Me.lvwDevice, "lvwDevice")
        Me.lvwDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdSerialNo, Me.chdModel, Me.chdStationID, Me.chdUserID, Me.chdLoadDate, Me.chdMemo})
        Me.lvwDevice.FullRowSelect = True
        Me.lvwDevice.GridLines = True
        Me.lvwDevice.HideSelection = False
        Me.lvwDevice.Name = "lvwDevice"
        Me.lvwDevice.UseCompatibleStateImageBehavior = False
        Me.lvwDevice.View = System.Windows.Forms.View.Details
        '
        'chdSerialNo
        '
        resources.ApplyResources(Me.chdSerialNo, "chdSerialNo")
        '
        'chdModel
        '
        resources.ApplyResources(Me.chdModel, "chdModel")
        '
        'chdStationID
        '
        resources.ApplyResources(Me.chdStationID, "chdStationID")
        '
        'chdUserID
        '
        resources.ApplyResources(Me.chdUserID, "chdUserID")
        '
        'chdLoadDate
        '
        resources.ApplyResources(Me.chdLoadDate, "chdLoadDate")
        '
        'chdMemo
        '
        resources.ApplyResources(Me.chdMemo, "chdMemo")
        '
        'tpgSensor
        '
        Me.tpgSensor.Controls.Add(Me.Splitter1)
        Me.tpgSensor.Controls.Add(Me.pnlDefaultAlarmSetting)
        Me.tpgSensor.Controls.Add(Me.pnlInitialAlarmRefference)
        resources.ApplyResources(Me.tpgSensor, "tpgSensor")
        Me.tpgSensor.Name = "tpgSensor"
        Me.tpgSensor.UseVisualStyleBackColor = True
        '
        'Splitter1
        '
        Me.Splitter1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = False
        '
        'pnlDefaultAlarmSetting
        '
        Me.pnlDefaultAlarmSetting.Controls.Add(Me.dgdDefaultAlarmSetting)
        Me.pnlDefaultAlarmSetting.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.pnlDefaultAlarmSetting, "pnlDefaultAlarmSetting")
        Me.pnlDefaultAlarmSetting.Name = "pnlDefaultAlarmSetting"
        '
        'dgdDefaultAlarmSetting
        '
        Me.dgdDefaultAlarmSetting.AllowSorting = False
        resources.ApplyResources(Me.dgdDefaultAlarmSetting, "dgdDefaultAlarmSetting")
        Me.dgdDefaultAlarmSetting.CaptionVisible = False
        Me.dgdDefaultAlarmSetting.DataMember = ""
        Me.dgdDefaultAlarmSetting.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgdDefaultAlarmSetting.Name = "dgdDefaultAlarmSetting"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'pnlInitialAlarmRefference
        '
        Me.pnlInitialAlarmRefference.Controls.Add(Me.dgdAlarmRefference)
        Me.pnlInitialAlarmRefference.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.pnlInitialAlarmRefference, "pnlInitialAlarmRefference")
        Me.pnlInitialAlarmRefference.Name = "pnlInitialAlarmRefference"
        '
        'dgdAlarmRefference
        '
        Me.dgdAlarmRefference.AllowSorting = False
        resources.ApplyResources(Me.dgdAlarmRefference, "dgdAlarmRefference")
        Me.dgdAlarmRefference.CaptionVisible = False
        Me.dgdAlarmRefference.DataMember = ""
        Me.dgdAlarmRefference.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgdAlarmRefference.Name = "dgdAlarmRefference"
        Me.dgdAlarmRefference.ReadOnly = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'tpgPassword
        '
        Me.tpgPassword.Controls.Add(Me.pnlPassword)
        resources.ApplyResources(Me.tpgPassword, "tpgPassword")
        Me.tpgPassword.Name = "tpgPassword"
        Me.tpgPassword.UseVisualStyleBackColor = True
        '
        'pnlPassword
        '
        resources.ApplyResources(Me.pnlPassword, "pnlPassword")
        Me.pnlPassword.Controls.Add(Me.Label1)
        Me.pnlPassword.Controls.Add(Me.txtReNewPassword)
        Me.pnlPassword.Controls.Add(Me.Label2)
        Me.pnlPassword.Controls.Add(Me.txtNewPassword)
        Me.pnlPassword.Name = "pnlPassword"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'txtReNewPassword
        '
        resources.ApplyResources(Me.txtReNewPassword, "txtReNewPassword")
        Me.txtReNewPassword.Name = "txtReNewPassword"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'txtNewPassword
        '
        resources.ApplyResources(Me.txtNewPassword, "txtNewPassword")
        Me.txtNewPassword.Name = "txtNewPassword"
        '
        'frmConfig
        '
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tabOption)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Name = "frmConfig"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.tabOption.ResumeLayout(False)
        Me.tpgProperty.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.tpgParameter.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.nudDownLoadInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.nudAutoOffTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.nudExpireNotice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.nudAutoCalInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWaitTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.nudThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAutoBumpInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.tpgDatabase.ResumeLayout(False)
        Me.tpgDatabase.PerformLayout()
        Me.tpgSensor.ResumeLayout(False)
        Me.pnlDefaultAlarmSetting.ResumeLayout(False)
        CType(Me.dgdDefaultAlarmSetting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInitialAlarmRefference.ResumeLayout(False)
        CType(Me.dgdAlarmRefference, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgPassword.ResumeLayout(False)
        Me.pnlPassword.ResumeLayout(False)
        Me.pnlPassword.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
