' Declares a Windows Forms dialog's controls and its per-instance state, and builds the form
' through two constructors that both run InitializeComponent first. The controls are Friend
' WithEvents fields, so any Handles clause in the class attaches to whichever control each field
' currently holds. The private fields that follow start at zero, False or Nothing, and only the
' Int32 constructor sets the ID. Dispose releases the component container before passing control
' to the base Form.
Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing is True only on an explicit Dispose call; on the finalizer path the managed
        ' container must not be touched, so only the base call below runs.
        If disposing Then
            ' The components container can be Nothing when no component was ever added to it, so
            ' it is checked before being disposed.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Form releases its own window and resources whatever the value of disposing, so
        ' this call must stay outside the If block.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one of them detaches
    ''' handlers from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents tabInstrument As System.Windows.Forms.TabControl
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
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
    Friend WithEvents nudSamInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCalInterval As System.Windows.Forms.NumericUpDown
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
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can touch these controls
    ''' directly.
    ''' </summary>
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
    Friend WithEvents tpgStationUser As System.Windows.Forms.TabPage
    Friend WithEvents dgvUser As System.Windows.Forms.DataGridView
    Friend WithEvents btnUserImport As System.Windows.Forms.Button
    Friend WithEvents btnUserExport As System.Windows.Forms.Button
    Friend WithEvents btnStationImport As System.Windows.Forms.Button
    Friend WithEvents btnStationExport As System.Windows.Forms.Button
    Friend WithEvents cmbUserID As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStationID As System.Windows.Forms.ComboBox
    Friend WithEvents lblSpaceCount As System.Windows.Forms.Label
    Friend WithEvents dgvStation As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents No As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Station As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tabOption As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlOption1 As System.Windows.Forms.Panel
    Friend WithEvents pnlOxyAlarm As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents rdoL_LL As System.Windows.Forms.RadioButton
    Friend WithEvents pnlCheck As System.Windows.Forms.Panel
    Friend WithEvents chkLunchBreak As System.Windows.Forms.CheckBox
    Friend WithEvents chkIDDisp As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmSilence As System.Windows.Forms.CheckBox
    Friend WithEvents txtUserPasswd As System.Windows.Forms.TextBox
    Friend WithEvents chkEnablePasswd As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoZero As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlarmLatching As System.Windows.Forms.CheckBox
    Friend WithEvents chkCalLimitDisp As System.Windows.Forms.CheckBox
    Friend WithEvents cmbCalChk As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBmpChk As System.Windows.Forms.ComboBox
    Friend WithEvents lblBmpChk As System.Windows.Forms.Label
    Friend WithEvents rdoH_HH As System.Windows.Forms.RadioButton
    Friend WithEvents chkPumpDisp As System.Windows.Forms.CheckBox
    Friend WithEvents dgvSensor As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' This field is set only by the Int32 constructor and stays 0 when the parameterless
    ''' constructor is used.
    ''' </summary>
    Private m_ID As Int32
    ''' <summary>
    ''' These flags start False and are changed only by code in this class, since they are Private.
    ''' </summary>
    Private m_IsModify As Boolean = False
    Private m_IsModifyComment As Boolean = False
    Private m_OrgMemo As String
    Private m_DoNotExec As Boolean = False
    Private m_DoneFormLoad As Boolean = False
    ''' <summary>
    ''' This field holds Nothing until it is assigned, so code must check it before calling any
    ''' member on it.
    ''' </summary>
    Private m_fmWaiting As frmWaiting

    Private m_dgdRow As Integer
    ''' <summary>
    ''' This field is declared As Object, so its value must be cast back to a concrete type before
    ''' type-specific members can be used on it.
    ''' </summary>
    Private m_dgvSensorOrgStr As Object
    Private mHcTableNo As Integer
    Private mCol As Integer
    Private mRow As Integer

    ''' <summary>
    ''' InitializeComponent must run before m_ID is stored or any control is used, because every
    ''' control field is Nothing until it creates the controls.
    ''' </summary>
    Public Sub New(ByVal id As Int32)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        m_ID = id

    End Sub
    ''' <summary>
    ''' This overload skips the ID assignment, so m_ID keeps its Int32 default of 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
End Class
