' Defines the constructors, disposal and fields of a Windows Form whose tab control holds a
' sensor-setting page and a parameter-setting page. One constructor stores an integer id in m_ID
' after the designer controls are built, and the other leaves m_ID at 0. The private fields keep
' modification flags, a waiting-form reference and grid row, column and index positions for the
' form's methods. Option Strict Off allows late-bound calls, such as on the Object-typed
' m_dgvSensorOrgStr.
Option Strict Off
Option Explicit On

Imports JRO 'reference. Project->References->COM
Imports System.Threading

Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' InitializeComponent runs first so that every control exists before any state is set; the id
    ''' is stored as given, with no range check.
    ''' </summary>
    Public Sub New(ByVal id As Integer)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        '-------------------------------------------------------------
        m_ID = id

    End Sub

    ''' <summary>
    ''' This constructor leaves m_ID at its default of 0.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call; when the finalizer runs, the
        ' component container is skipped because managed objects may already be collected.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is released whether or not disposing is True.
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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
#End Region

    Private m_ID As Integer
    Private m_IsModify As Boolean = False
    Private m_IsModifyComment As Boolean = False
    Private m_OrgMemo As String
    Private m_DoNotExec As Boolean = False
    Private m_DoneFormLoad As Boolean = False

    Private m_fmWaiting As frmWaiting
    Private m_dgdRow As Integer
    Private m_dgvSensorOrgStr As Object
    Private mSensorIndex As Integer
    Private mCol As Integer
    Private mRow As Integer
End Class
