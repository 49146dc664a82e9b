' Partial form class that declares the form's controls and private state, builds the controls
' through InitializeComponent in either constructor, and releases its component container when
' disposed. The id-taking constructor stores its argument in m_ID only after InitializeComponent
' has run. The parameterless constructor leaves m_ID at its default of zero.
Option Strict Off
Option Explicit On

Imports System.Threading

Partial Public Class frmDevice2009
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls through Handles clauses, and Friend
    ''' lets other code in the same assembly reach them.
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

#Region "定数宣言"
    Private m_ID As Integer
    ''' <summary>
    ''' These flags are set to False explicitly. m_ID, m_OrgMemo and the other fields with no
    ''' initializer take the type defaults of 0 or Nothing.
    ''' </summary>
    Private m_IsModify As Boolean = False
    Private m_IsModifyComment As Boolean = False
    Private m_OrgMemo As String
    Private m_DoNotExec As Boolean = False
    Private m_DoneFormLoad As Boolean = False

    Private m_fmWaiting As frmWaiting

    Private m_dgdRow As Integer
    ''' <summary>
    ''' Because this is typed as Object and Option Strict is Off, any member access on it is
    ''' late-bound and checked only at run time.
    ''' </summary>
    Private m_dgvSensorOrgStr As Object

#End Region

    Private m_IsBumpVer As Boolean = False

    Private mCol As Integer
    Private mRow As Integer


    Public Sub New(ByVal id As Integer)
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' Because this runs after InitializeComponent, any setup that runs during initialization
        ' still sees m_ID as 0.
        m_ID = id
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only Dispose(True), from explicit disposal, releases the container. The finalizer path
        ' passes False and skips it, because other managed objects may already be finalized.
        If disposing Then
            ' The guard covers a form whose components field was never assigned.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs on both paths, so the Form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
