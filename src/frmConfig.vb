' Declares the control fields, state fields and constructors of a Windows Forms configuration
' window. The one-argument constructor builds the controls through InitializeComponent and then
' stores the caller's flag in m_IsAltevio. The parameterless constructor leaves that flag False.
' Dispose releases the components container before base disposal.
Imports DockingE2.Common
Imports DockingE2.UnitTitle
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets any method with a matching Handles clause receive
    ''' their events without explicit AddHandler calls.
    ''' </summary>
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tabOption As System.Windows.Forms.TabControl
    Friend WithEvents dgdDefaultAlarmSetting As System.Windows.Forms.DataGrid
    Friend WithEvents tpgPassword As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNewPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtReNewPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlInitialAlarmRefference As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents pgdParameter As System.Windows.Forms.PropertyGrid
    Friend WithEvents pnlDefaultAlarmSetting As System.Windows.Forms.Panel
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents dgdAlarmRefference As System.Windows.Forms.DataGrid
    Friend WithEvents pnlPassword As System.Windows.Forms.Panel
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents chkRemove As System.Windows.Forms.CheckBox
    Friend WithEvents lvwDevice As System.Windows.Forms.ListView
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLoadDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents rboMDB As System.Windows.Forms.RadioButton
    Friend WithEvents rboCSV As System.Windows.Forms.RadioButton

#Region ""

    Dim m_IsAltevio As Boolean = False
    ''' <summary>
    ''' Both DataViews are created when the form is constructed, so these fields are never Nothing.
    ''' They start with no table attached.
    ''' </summary>
    Dim m_DvwDefaultAlarmSetting As New DataView
    Dim m_DvwAlarmRefference As New DataView
    Dim m_IsModify As Boolean = False

    ''' <summary>
    ''' The two flags start with opposite values, False and True.
    ''' </summary>
    Dim m_DoNotExec As Boolean = False
    Dim m_DoNotExec2 As Boolean = True

    Private m_fmWaiting As frmWaiting

    ''' <summary>
    ''' InitializeComponent runs before the flag is assigned, so anything it triggers still sees
    ''' m_IsAltevio as False.
    ''' </summary>
    Public Sub New(ByVal isAltevio As Boolean)
        InitializeComponent()
        m_IsAltevio = isAltevio
    End Sub

    ''' <summary>
    ''' This overload leaves m_IsAltevio at its initializer value of False.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Owned components are disposed only when disposing is True, which is an explicit Dispose call
    ''' rather than finalization. The base call always runs.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "BTN"

#Region "Import/Export/Backup/Create/Remove"

    ''' <summary>
    ''' Both fields hold their defaults, Nothing and False, until assigned.
    ''' </summary>
    Private m_fileName As String
    Private m_import As Boolean

#End Region

#End Region

End Class
