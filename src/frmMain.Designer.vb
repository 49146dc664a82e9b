Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	Friend WithEvents rdoLargeIcon As System.Windows.Forms.RadioButton
	Friend WithEvents rdoDetails As System.Windows.Forms.RadioButton
	Friend WithEvents chdNextCalDate As System.Windows.Forms.ColumnHeader
	Friend WithEvents pnlStatus As System.Windows.Forms.Panel
	Friend WithEvents pnlComSignal As System.Windows.Forms.Panel
	Friend WithEvents pnlSolenoidSignal As System.Windows.Forms.Panel
	Friend WithEvents pnlCommand As System.Windows.Forms.Panel
	Friend WithEvents pnlListType As System.Windows.Forms.Panel
	Friend WithEvents chkConnectedDevice As System.Windows.Forms.CheckBox
	Friend WithEvents mniOpen As System.Windows.Forms.MenuItem
	Friend WithEvents mnuMain As System.Windows.Forms.ContextMenu
	Friend WithEvents chdCOMM As System.Windows.Forms.ColumnHeader
	Friend WithEvents ttpMain As System.Windows.Forms.ToolTip
	Friend WithEvents mniEdit As System.Windows.Forms.MenuItem
	Friend WithEvents chdNextTestDate As System.Windows.Forms.ColumnHeader
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents btnClipBoard As System.Windows.Forms.Button
	Friend WithEvents btnPrint As System.Windows.Forms.Button
	Friend WithEvents pnlBase As System.Windows.Forms.Panel
	Friend WithEvents mnuLogList As System.Windows.Forms.ContextMenu
	Friend WithEvents mniAutoScroll As System.Windows.Forms.MenuItem
	Friend WithEvents chdContrast As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdItem As System.Windows.Forms.ColumnHeader
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents pnlCancel As System.Windows.Forms.Panel
	Friend WithEvents chdAlarmLatching As System.Windows.Forms.ColumnHeader
	Friend WithEvents mniDownload As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents mniPowerOff As System.Windows.Forms.MenuItem
	Friend WithEvents mniClearLogs As System.Windows.Forms.MenuItem
	Friend WithEvents chdOxyAlarm As System.Windows.Forms.ColumnHeader
	Friend WithEvents sigSolenoid1 As Signal
	Friend WithEvents sigPort As Signal
	Friend WithEvents sigSolenoid2 As Signal
	Friend WithEvents sigSolenoid3 As Signal
	Friend WithEvents chdDestination As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdAutoZero As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdSpanFactor As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdUserPasswd As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdLBMode As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdBhTime As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdConversion As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdBeep As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdLoggerClear As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdBattery As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdDateFormat As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdCradleSno As System.Windows.Forms.ColumnHeader
	Friend WithEvents btnCylinders As System.Windows.Forms.Button
	Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader

End Class
