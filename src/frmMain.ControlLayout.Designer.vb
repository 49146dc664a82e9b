Imports System.Math
Imports System.Threading
Imports System.ComponentModel
Imports DockingE2.Common
Imports System.Collections.Generic

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows フォーム デザイナで生成されたコード "

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnConfig = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnViewLogs = New System.Windows.Forms.Button
        Me.lvwDevice = New System.Windows.Forms.ListView
        Me.chdItem = New System.Windows.Forms.ColumnHeader
        Me.chdCradleSno = New System.Windows.Forms.ColumnHeader
        Me.chdSerialNo = New System.Windows.Forms.ColumnHeader
        Me.chdCOMM = New System.Windows.Forms.ColumnHeader
        Me.chdModel = New System.Windows.Forms.ColumnHeader
        Me.chdStatus = New System.Windows.Forms.ColumnHeader
        Me.chdStationID = New System.Windows.Forms.ColumnHeader
        Me.chdUserID = New System.Windows.Forms.ColumnHeader
        Me.chdDateTime = New System.Windows.Forms.ColumnHeader
        Me.chdNextTestDate = New System.Windows.Forms.ColumnHeader
        Me.chdNextCalDate = New System.Windows.Forms.ColumnHeader
        Me.chdOxyAlarm = New System.Windows.Forms.ColumnHeader
        Me.chdHCPattern = New System.Windows.Forms.ColumnHeader
        Me.chdAlarmLatching = New System.Windows.Forms.ColumnHeader
        Me.chdCalInterval = New System.Windows.Forms.ColumnHeader
        Me.chdSamInterval = New System.Windows.Forms.ColumnHeader
        Me.chdIDDisp = New System.Windows.Forms.ColumnHeader
        Me.chdCalLimitDisp = New System.Windows.Forms.ColumnHeader
        Me.chdCalLimitType = New System.Windows.Forms.ColumnHeader
        Me.chdLunchBreak = New System.Windows.Forms.ColumnHeader
        Me.chdAlarmSilence = New System.Windows.Forms.ColumnHeader
        Me.chdLogOverwrite = New System.Windows.Forms.ColumnHeader
        Me.chdLoggerClear = New System.Windows.Forms.ColumnHeader
        Me.chdContrast = New System.Windows.Forms.ColumnHeader
        Me.chdBackLightTime = New System.Windows.Forms.ColumnHeader
        Me.chdDestination = New System.Windows.Forms.ColumnHeader
        Me.chdAutoZero = New System.Windows.Forms.ColumnHeader
        Me.chdSpanFactor = New System.Windows.Forms.ColumnHeader
        Me.chdUserPasswd = New System.Windows.Forms.ColumnHeader
        Me.chdLBMode = New System.Windows.Forms.ColumnHeader
        Me.chdBhTime = New System.Windows.Forms.ColumnHeader
        Me.chdConversion = New System.Windows.Forms.ColumnHeader
        Me.chdBeep = New System.Windows.Forms.ColumnHeader
        Me.chdBattery = New System.Windows.Forms.ColumnHeader
        Me.chdDateFormat = New System.Windows.Forms.ColumnHeader
        Me.chdLoadDate = New System.Windows.Forms.ColumnHeader
        Me.mnuMain = New System.Windows.Forms.ContextMenu
        Me.mniOpen = New System.Windows.Forms.MenuItem
        Me.mniEdit = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mniDownload = New System.Windows.Forms.MenuItem
        Me.mniClearLogs = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mniPowerOff = New System.Windows.Forms.MenuItem
        Me.ilsDeviceLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ilsDeviceSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrStatusTime = New System.Windows.Forms.Timer(Me.components)
        Me.pnlCommand = New System.Windows.Forms.Panel
        Me.chkAuto = New System.Windows.Forms.CheckBox
        Me.btnBump = New System.Windows.Forms.Button
        Me.btnCalibration = New System.Windows.Forms.Button
        Me.pnlCancel = New System.Windows.Forms.Panel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lstLog = New System.Windows.Forms.ListBox
        Me.mnuLogList = New System.Windows.Forms.ContextMenu
        Me.mniAutoScroll = New System.Windows.Forms.MenuItem
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.pnlSolenoidSignal = New System.Windows.Forms.Panel
        Me.lblSolenoid1 = New System.Windows.Forms.Label
        Me.lblSolenoid2 = New System.Windows.Forms.Label
        Me.lblSolenoid3 = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.pnlComSignal = New System.Windows.Forms.Panel
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblDateTime = New System.Windows.Forms.Label
        Me.pnlListType = New System.Windows.Forms.Panel
        Me.rdoLargeIcon = New System.Windows.Forms.RadioButton
        Me.rdoDetails = New System.Windows.Forms.RadioButton
        Me.chkConnectedDevice = New System.Windows.Forms.CheckBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClipBoard = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.pnlBase = New System.Windows.Forms.Panel
        Me.ttpMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnCylinders = New System.Windows.Forms.Button
        Me.sigSolenoid3 = New DockingE2.Signal
        Me.sigSolenoid2 = New DockingE2.Signal
        Me.sigSolenoid1 = New DockingE2.Signal
        Me.sigPort = New DockingE2.Signal
        Me.pnlCommand.SuspendLayout()
        Me.pnlCancel.SuspendLayout()
        Me.pnlStatus.SuspendLayout()
        Me.pnlSolenoidSignal.SuspendLayout()
        Me.pnlComSignal.SuspendLayout()
        Me.pnlListType.SuspendLayout()
        Me.pnlBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConfig
        '
        resources.ApplyResources(Me.btnConfig, "btnConfig")
        Me.btnConfig.Name = "btnConfig"
        '
        'btnExit
        '
        resources.ApplyResources(Me.btnExit, "btnExit")
        Me.btnExit.Name = "btnExit"
        '
        'btnViewLogs
        '
        resources.ApplyResources(Me.btnViewLogs, "btnViewLogs")
        Me.btnViewLogs.Name = "btnViewLogs"
        '
        'lvwDevice
        '
        resources.ApplyResources(Me.lvwDevice, "lvwDevice")
        Me.lvwDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdItem, Me.chdCradleSno, Me.chdSerialNo, Me.chdCOMM, Me.chdModel, Me.chdStatus, Me.chdStationID, Me.chdUserID, Me.chdDateTime, Me.chdNextTestDate, Me.chdNextCalDate, Me.chdOxyAlarm, Me.chdHCPattern, Me.chdAlarmLatching, Me.chdCalInterval, Me.chdSamInterval, Me.chdIDDisp, Me.chdCalLimitDisp, Me.chdCalLimitType, Me.chdLunchBreak, Me.chdAlarmSilence, Me.chdLogOverwrite, Me.chdLoggerClear, Me.chdContrast, Me.chdBackLightTime, Me.chdDestination, Me.chdAutoZero, Me.chdSpanFactor, Me.chdUserPasswd, Me.chdLBMode, Me.chdBhTime, Me.chdConversion, Me.chdBeep, Me.chdBattery, Me.chdDateFormat, Me.chdLoadDate})
        Me.lvwDevice.ContextMenu = Me.mnuMain
        Me.lvwDevice.FullRowSelect = True
        Me.lvwDevice.GridLines = True
        Me.lvwDevice.HideSelection = False
        Me.lvwDevice.LargeImageList = Me.ilsDeviceLarge
        Me.lvwDevice.Name = "lvwDevice"
        Me.lvwDevice.SmallImageList = Me.ilsDeviceSmall
        Me.lvwDevice.UseCompatibleStateImageBehavior = False
        '
        'chdItem
        '
        resources.ApplyResources(Me.chdItem, "chdItem")
        '
        'chdCradleSno
        '
        resources.ApplyResources(Me.chdCradleSno, "chdCradleSno")
        '
        'chdSerialNo
        '
        resources.ApplyResources(Me.chdSerialNo, "chdSerialNo")
        '
        'chdCOMM
        '
        resources.ApplyResources(Me.chdCOMM, "chdCOMM")
        '
        'chdModel
        '
        resources.ApplyResources(Me.chdModel, "chdModel")
        '
        'chdStatus
        '
        resources.ApplyResources(Me.chdStatus, "chdStatus")
        '
        'chdStationID
        '
        resources.ApplyResources(Me.chdStationID, "chdStationID")
        '
        'chdUserID
        '
        resources.ApplyResources(Me.chdUserID, "chdUserID")
        '
        'chdDateTime
        '
        resources.ApplyResources(Me.chdDateTime, "chdDateTime")
        '
        'chdNextTestDate
        '
        resources.ApplyResources(Me.chdNextTestDate, "chdNextTestDate")
        '
        'chdNextCalDate
        '
        resources.ApplyResources(Me.chdNextCalDate, "chdNextCalDate")
        '
        'chdOxyAlarm
        '
        resources.ApplyResources(Me.chdOxyAlarm, "chdOxyAlarm")
        '
        'chdHCPattern
        '
        resources.ApplyResources(Me.chdHCPattern, "chdHCPattern")
        '
        'chdAlarmLatching
        '
        resources.ApplyResources(Me.chdAlarmLatching, "chdAlarmLatching")
        '
        'chdCalInterval
        '
        resources.ApplyResources(Me.chdCalInterval, "chdCalInterval")
        '
        'chdSamInterval
        '
        resources.ApplyResources(Me.chdSamInterval, "chdSamInterval")
        '
        'chdIDDisp
        '
        resources.ApplyResources(Me.chdIDDisp, "chdIDDisp")
        '
        'chdCalLimitDisp
        '
        resources.ApplyResources(Me.chdCalLimitDisp, "chdCalLimitDisp")
        '
        'chdCalLimitType
        '
        resources.ApplyResources(Me.chdCalLimitType, "chdCalLimitType")
        '
        'chdLunchBreak
        '
        resources.ApplyResources(Me.chdLunchBreak, "chdLunchBreak")
        '
        'chdAlarmSilence
        '
        resources.ApplyResources(Me.chdAlarmSilence, "chdAlarmSilence")
        '
        'chdLogOverwrite
        '
        resources.ApplyResources(Me.chdLogOverwrite, "chdLogOverwrite")
        '
        'chdLoggerClear
        '
        resources.ApplyResources(Me.chdLoggerClear, "chdLoggerClear")
        '
        'chdContrast
        '
        resources.ApplyResources(Me.chdContrast, "chdContrast")
        '
        'chdBackLightTime
        '
        resources.ApplyResources(Me.chdBackLightTime, "chdBackLightTime")
        '
        'chdDestination
        '
        resources.ApplyResources(Me.chdDestination, "chdDestination")
        '
        'chdAutoZero
        '
        resources.ApplyResources(Me.chdAutoZero, "chdAutoZero")
        '
        'chdSpanFactor
        '
        resources.ApplyResources(Me.chdSpanFactor, "chdSpanFactor")
        '
        'chdUserPasswd
        '
        resources.ApplyResources(Me.chdUserPasswd, "chdUserPasswd")
        '
        'chdLBMode
        '
        resources.ApplyResources(Me.chdLBMode, "chdLBMode")
        '
        'chdBhTime
        '
        resources.ApplyResources(Me.chdBhTime, "chdBhTime")
        '
        'chdConversion
        '
        resources.ApplyResources(Me.chdConversion, "chdConversion")
        '
        'chdBeep
        '
        resources.ApplyResources(Me.chdBeep, "chdBeep")
        '
        'chdBattery
        '
        resources.ApplyResources(Me.chdBattery, "chdBattery")
        '
        'chdDateFormat
        '
        resources.ApplyResources(Me.chdDateFormat, "chdDateFormat")
        '
        'chdLoadDate
        '
        resources.ApplyResources(Me.chdLoadDate, "chdLoadDate")
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniOpen, Me.mniEdit, Me.MenuItem1, Me.mniDownload, Me.mniClearLogs, Me.MenuItem2, Me.mniPowerOff})
        '
        'mniOpen
        '
        Me.mniOpen.Index = 0
        resources.ApplyResources(Me.mniOpen, "mniOpen")
        '
        'mniEdit
        '
        Me.mniEdit.Index = 1
        resources.ApplyResources(Me.mniEdit, "mniEdit")
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'mniDownload
        '
        Me.mniDownload.Index = 3
        resources.ApplyResources(Me.mniDownload, "mniDownload")
        '
        'mniClearLogs
        '
        Me.mniClearLogs.Index = 4
        resources.ApplyResources(Me.mniClearLogs, "mniClearLogs")
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 5
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'mniPowerOff
        '
        Me.mniPowerOff.Index = 6
        resources.ApplyResources(Me.mniPowerOff, "mniPowerOff")
        '
        'ilsDeviceLarge
        '
        Me.ilsDeviceLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ilsDeviceLarge, "ilsDeviceLarge")
        Me.ilsDeviceLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'ilsDeviceSmall
        '
        Me.ilsDeviceSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ilsDeviceSmall, "ilsDeviceSmall")
        Me.ilsDeviceSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'tmrStatusTime
        '
        Me.tmrStatusTime.Interval = 1000
        '
        'pnlCommand
        '
        resources.ApplyResources(Me.pnlCommand, "pnlCommand")
        Me.pnlCommand.BackColor = System.Drawing.SystemColors.Control
        Me.pnlCommand.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlCommand.Controls.Add(Me.chkAuto)
        Me.pnlCommand.Controls.Add(Me.btnBump)
        Me.pnlCommand.Controls.Add(Me.btnCalibration)
        Me.pnlCommand.Name = "pnlCommand"
        '
        'chkAuto
        '
        resources.ApplyResources(Me.chkAuto, "chkAuto")
        Me.chkAuto.Name = "chkAuto"
        '
        'btnBump
        '
        resources.ApplyResources(Me.btnBump, "btnBump")
        Me.btnBump.Name = "btnBump"
        '
        'btnCalibration
        '
        resources.ApplyResources(Me.btnCalibration, "btnCalibration")
        Me.btnCalibration.Name = "btnCalibration"
        '
        'pnlCancel
        '
        resources.ApplyResources(Me.pnlCancel, "pnlCancel")
        Me.pnlCancel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlCancel.Controls.Add(Me.btnCancel)
        Me.pnlCancel.Name = "pnlCancel"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'lstLog
        '
        resources.ApplyResources(Me.lstLog, "lstLog")
        Me.lstLog.ContextMenu = Me.mnuLogList
        Me.lstLog.Name = "lstLog"
        '
        'mnuLogList
        '
        Me.mnuLogList.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniAutoScroll})
        '
        'mniAutoScroll
        '
        Me.mniAutoScroll.Checked = True
        Me.mniAutoScroll.Index = 0
        resources.ApplyResources(Me.mniAutoScroll, "mniAutoScroll")
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.pnlSolenoidSignal)
        Me.pnlStatus.Controls.Add(Me.lblStatus)
        Me.pnlStatus.Controls.Add(Me.pnlComSignal)
        Me.pnlStatus.Controls.Add(Me.lblDateTime)
        resources.ApplyResources(Me.pnlStatus, "pnlStatus")
        Me.pnlStatus.Name = "pnlStatus"
        '
        'pnlSolenoidSignal
        '
        resources.ApplyResources(Me.pnlSolenoidSignal, "pnlSolenoidSignal")
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid3)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid2)
        Me.pnlSolenoidSignal.Controls.Add(Me.sigSolenoid1)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid1)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid2)
        Me.pnlSolenoidSignal.Controls.Add(Me.lblSolenoid3)
        Me.pnlSolenoidSignal.Name = "pnlSolenoidSignal"
        '
        'lblSolenoid1
        '
        resources.ApplyResources(Me.lblSolenoid1, "lblSolenoid1")
        Me.lblSolenoid1.Name = "lblSolenoid1"
        '
        'lblSolenoid2
        '
        resources.ApplyResources(Me.lblSolenoid2, "lblSolenoid2")
        Me.lblSolenoid2.Name = "lblSolenoid2"
        '
        'lblSolenoid3
        '
        resources.ApplyResources(Me.lblSolenoid3, "lblSolenoid3")
        Me.lblSolenoid3.Name = "lblSolenoid3"
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.BackColor = System.Drawing.Color.Black
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.ForeColor = System.Drawing.Color.Yellow
        Me.lblStatus.Name = "lblStatus"
        '
        'pnlComSignal
        '
        Me.pnlComSignal.Controls.Add(Me.sigPort)
        Me.pnlComSignal.Controls.Add(Me.lblPort)
        resources.ApplyResources(Me.pnlComSignal, "pnlComSignal")
        Me.pnlComSignal.Name = "pnlComSignal"
        '
        'lblPort
        '
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        'lblDateTime
        '
        resources.ApplyResources(Me.lblDateTime, "lblDateTime")
        Me.lblDateTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDateTime.Name = "lblDateTime"
        '
        'pnlListType
        '
        Me.pnlListType.Controls.Add(Me.rdoLargeIcon)
        Me.pnlListType.Controls.Add(Me.rdoDetails)
        resources.ApplyResources(Me.pnlListType, "pnlListType")
        Me.pnlListType.Name = "pnlListType"
        '
        'rdoLargeIcon
        '
        resources.ApplyResources(Me.rdoLargeIcon, "rdoLargeIcon")
        Me.rdoLargeIcon.Name = "rdoLargeIcon"
        '
        'rdoDetails
        '
        resources.ApplyResources(Me.rdoDetails, "rdoDetails")
        Me.rdoDetails.Name = "rdoDetails"
        '
        'chkConnectedDevice
        '
        resources.ApplyResources(Me.chkConnectedDevice, "chkConnectedDevice")
        Me.chkConnectedDevice.Name = "chkConnectedDevice"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        '
        'btnClipBoard
        '
        resources.ApplyResources(Me.btnClipBoard, "btnClipBoard")
        Me.btnClipBoard.Name = "btnClipBoard"
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        '
        'pnlBase
        '
        resources.ApplyResources(Me.pnlBase, "pnlBase")
        Me.pnlBase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlBase.Controls.Add(Me.btnClipBoard)
        Me.pnlBase.Controls.Add(Me.btnPrint)
        Me.pnlBase.Controls.Add(Me.chkConnectedDevice)
        Me.pnlBase.Controls.Add(Me.pnlListType)
        Me.pnlBase.Controls.Add(Me.lstLog)
        Me.pnlBase.Controls.Add(Me.lvwDevice)
        Me.pnlBase.Controls.Add(Me.btnSave)
        Me.pnlBase.Controls.Add(Me.pnlCommand)
        Me.pnlBase.Controls.Add(Me.pnlCancel)
        Me.pnlBase.Name = "pnlBase"
        '
        'btnCylinders
        '
        resources.ApplyResources(Me.btnCylinders, "btnCylinders")
        Me.btnCylinders.Name = "btnCylinders"
        '
        'sigSolenoid3
        '
        Me.sigSolenoid3.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid3, "sigSolenoid3")
        Me.sigSolenoid3.Name = "sigSolenoid3"
        Me.sigSolenoid3.c = DockingE2.Signal.EnumSignal.OFF
        '
        'sigSolenoid2
        '
        Me.sigSolenoid2.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid2, "sigSolenoid2")
        Me.sigSolenoid2.Name = "sigSolenoid2"
        Me.sigSolenoid2.c = DockingE2.Signal.EnumSignal.OFF
        '
        'sigSolenoid1
        '
        Me.sigSolenoid1.FrameWidth = 1
        resources.ApplyResources(Me.sigSolenoid1, "sigSolenoid1")
        Me.sigSolenoid1.Name = "sigSolenoid1"
        Me.sigSolenoid1.c = DockingE2.Signal.EnumSignal.OFF
        '
        'sigPort
        '
        Me.sigPort.FrameWidth = 1
        resources.ApplyResources(Me.sigPort, "sigPort")
        Me.sigPort.Name = "sigPort"
        Me.sigPort.c = DockingE2.Signal.EnumSignal.OFF
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnCylinders)
        Me.Controls.Add(Me.pnlBase)
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.btnConfig)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnViewLogs)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.pnlCommand.ResumeLayout(False)
        Me.pnlCancel.ResumeLayout(False)
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlSolenoidSignal.ResumeLayout(False)
        Me.pnlComSignal.ResumeLayout(False)
        Me.pnlListType.ResumeLayout(False)
        Me.pnlBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
