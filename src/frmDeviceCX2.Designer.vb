Partial Class frmDeviceCX2
    Inherits System.Windows.Forms.Form

    Private m_ID As Integer
    Private m_IsModify As Boolean = False
    Private m_IsModifyComment As Boolean = False
    Private m_OrgMemo As String
    Private m_DoNotExec As Boolean = False
    Private m_DoneFormLoad As Boolean = False
    Private m_fmWaiting As frmWaiting
    Private m_dgdRow As Integer
    Private m_dgvSensorOrgStr As Object
    Private mCol As Integer
    Private mRow As Integer

    Public Sub New(ByVal id As Integer)
        InitializeComponent()
        m_ID = id
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabInstrument As System.Windows.Forms.TabControl
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tpgSensorSetting As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtRomNo As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents tpgParameterSetting As System.Windows.Forms.TabPage
    Friend WithEvents btnViewLogs As System.Windows.Forms.Button
    Friend WithEvents txtHeaderUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderDateTime As System.Windows.Forms.TextBox
    Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderModel As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderStationID As System.Windows.Forms.TextBox
    Friend WithEvents txtHeaderLoadDate As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtHeaderSNO As System.Windows.Forms.TextBox
    Friend WithEvents btnLoadUserDefaults As System.Windows.Forms.Button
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
    Friend WithEvents chkEnablePasswd As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmLatching As System.Windows.Forms.CheckBox
    Friend WithEvents rdoL_H As System.Windows.Forms.RadioButton
    Friend WithEvents cmbDestination As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtStationID As System.Windows.Forms.TextBox
    Friend WithEvents cmbSensor As System.Windows.Forms.ComboBox
    Friend WithEvents chkDispWarmingupTime As System.Windows.Forms.CheckBox
    Friend WithEvents chkColdDistricts As System.Windows.Forms.CheckBox
    Friend WithEvents cmbVibration As System.Windows.Forms.ComboBox
    Friend WithEvents nudWarmTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents nudBacklight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkAlarmLatching2nd As System.Windows.Forms.CheckBox
    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView

End Class
