' Declares part of a Windows Forms form class: its instance state, two constructors, a Dispose
' override and the WithEvents control fields. Both constructors call MyBase.New and then
' InitializeComponent, and only the Integer overload stores an id afterwards. The field
' initializers below run right after MyBase.New and before InitializeComponent, so the flags
' already hold their starting values when the designer code runs. Dispose frees the component
' container only on an explicit dispose, and it always passes the call on to the base form.
#Region " 【インストゥルメントデバイス】 "
Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------
    ' 項目   : 機　能
    ' DivNo  : Equip No
    ' RomVer : ROM version
    ' CatDeg : Cat Detect
    ' CatSns : Cat Sensitivity
    ' CloOff : close time of the relay
    ' OpnOff : open time of the relay
    ' ResDel : response time delay
    ' KP     : PID Setting of Kp
    ' KI     : PID Setting of Ki
    ' KD     : PID Setting of Kd
    ' CatThr : Cat threshold value
    ' CatThrP: Cat threshold % value
    ' SerNo  : device serial number ?
    '----------------------------------------------------------------

#Region " Instance Variables"

    ''' <summary>
    ''' The Integer constructor copies its argument here; the parameterless constructor leaves it at
    ''' the Integer default of 0.
    ''' </summary>
    Private m_ID As Integer
    Private m_IsModify As Boolean = False
    Private m_IsModifyComment As Boolean = False
    Private m_OrgMemo As String
    Private m_DoNotExec As Boolean = False
    Private m_fmWaiting As frmWaiting
    Private m_dgdRow As Integer
    Private m_dgvSensorOrgStr As Object
    Private m_dgvChannelOtherOrgStr As Object
    Private m_dgvGasNameOtherOrgStr As Object
    Private m_dgvGasNameOrgStr As Object
    ''' <summary>
    ''' Unlike the other Boolean flags declared here, this one starts as True.
    ''' </summary>
    Private m_sensConf As Boolean = True
    ''' <summary>
    ''' Int32 is the same type as Integer, so these hold the same range as m_ID.
    ''' </summary>
    Private mCol As Int32
    Private mRow As Int32
    Private m_CATOther As Boolean
    Private m_DoneFormLoad As Boolean = False
#End Region

#Region " Form Method"

    ''' <summary>
    ''' The id is stored only after InitializeComponent returns, so any code reached from
    ''' InitializeComponent still sees m_ID as 0.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します

        Me.m_ID = id
    End Sub

    ''' <summary>
    ''' Builds the same controls as the Integer overload but leaves m_ID at 0, so it gives no way to
    ''' tell apart an unset id and an id of 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します

    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True on an explicit Dispose call and False on the finalizer path, where
        ' other managed objects may already be finalized and must not be touched.
        If disposing Then
            ' components can be Nothing when no container was created, so this check keeps Dispose
            ' from failing on a form that has nothing extra to release.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' This call sits outside both If blocks so the base form runs its own cleanup on both the
        ' explicit and the finalizer path.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Holds the non-control components that the component container tracks, and it is what Dispose
    ''' releases.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, a Handles clause on a method attaches to whichever
    ''' control object the field holds at the time, and giving the field a new value moves those
    ''' handlers to the new object.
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
    ''' <summary>
    ''' NumericUpDown exposes its Value as Decimal and keeps it between its Minimum and Maximum.
    ''' </summary>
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
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch these controls
    ''' directly but blocks the form while it runs.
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
    Friend WithEvents tpgConversionTable As System.Windows.Forms.TabPage
    Friend WithEvents tpgPIDSensor As System.Windows.Forms.TabPage
    Friend WithEvents tabPID As System.Windows.Forms.TabControl
    Friend WithEvents tpgHigh As System.Windows.Forms.TabPage
    ''' <summary>
    ''' The paired Import and Export buttons declared after each grid give that grid's page its own
    ''' controls.
    ''' </summary>
    Friend WithEvents dgvHighRange As System.Windows.Forms.DataGridView
    Friend WithEvents btnPIDHighImport As System.Windows.Forms.Button
    Friend WithEvents btnPIDHighExport As System.Windows.Forms.Button
    Friend WithEvents tpgLow As System.Windows.Forms.TabPage
    Friend WithEvents dgvLowRange As System.Windows.Forms.DataGridView
    Friend WithEvents btnPIDLowImport As System.Windows.Forms.Button
    Friend WithEvents btnPIDLowExport As System.Windows.Forms.Button
    Friend WithEvents tabConversion As System.Windows.Forms.TabControl
    Friend WithEvents tgpPreDefine As System.Windows.Forms.TabPage
    Friend WithEvents dgvPredefine As System.Windows.Forms.DataGridView
    Friend WithEvents tgpUserDefine As System.Windows.Forms.TabPage
    Friend WithEvents dgvUserdefine As System.Windows.Forms.DataGridView
    Friend WithEvents btnConvImport As System.Windows.Forms.Button
    Friend WithEvents btnConvExport As System.Windows.Forms.Button
    Friend WithEvents dgvUser As System.Windows.Forms.DataGridView
    Friend WithEvents btnUserImport As System.Windows.Forms.Button
    Friend WithEvents btnUserExport As System.Windows.Forms.Button
#End Region
End Class
#End Region
