' Holds the main form's state: an auto-processing flag and scheduled time, thread references,
' printing counters and header text, a column comparer, the screen status and the selected device
' IDs. The constructor builds the form's controls, and Dispose releases the component container.
' Controls are WithEvents fields, so their events bind through Handles clauses.
#Region "Namespaces"

Imports DockingE2.Utility
Imports System.Threading
Imports System.IO
Imports System.IO.Ports
Imports System.Security.Permissions
Imports Microsoft.Win32
#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Members"
    ' EEROM STATUS
    Private Const EEROM_CHECK_TIMEOUT As Integer = 1

    ' Auto refresh
    Private m_EnableAutoProcess As Boolean = True
    ''' <summary>
    ''' The literal is midnight on the last day DateTime can represent, so the starting value is
    ''' later than any real clock time.
    ''' </summary>
    Private m_AutoProcessTime As DateTime = #12/31/9999#

    ' For foreground/background operation
    Private m_LockBGProcess As String = "LockBGProcess"
    Private m_LockRefresh As String = "LockRefresh"

    ' Thread objects
    Private m_COMCheckThread As Thread
    Private m_AutoProcThread As Thread

    ' Define Firmware Variables
    Private m_PollingThreadCommand As String
    Private m_CommandThread As Thread

    ' Printing Attributes
    Private m_SRforPrint As StreamReader
    ''' <summary>
    ''' Page counters start at 0 and the header strings start empty, so printing state is blank
    ''' until these are set.
    ''' </summary>
    Private m_CountPage As Integer
    Private m_TotalPage As Integer
    Private m_HeaderTitle As String = ""
    Private m_HeaderDateTime As String = ""
    Private m_LogColName As String = ""
    Private m_PrintAttr() As PrintAttr

    ' Column Sort Objects
    Private m_Comp As General.Comparer

    ' Screen Status
    Private m_Status As frmMain.EnumStatus

    ' Selected Multiple ID
    Private m_selectedDeviceIDAry As ArrayList = New ArrayList
#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each WithEvents control field below stays Nothing until InitializeComponent assigns it, so
    ''' it must run before any control is touched.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Managed components are released only when disposing is True, meaning an explicit Dispose
    ''' call rather than the finalizer.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' components is Nothing when the form holds no designer components, so this check
            ' avoids a NullReferenceException.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs whether or not disposing is True, so the base Form always releases its own
        ' resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning a new control to a WithEvents field unhooks Handles-bound handlers from the old
    ''' instance and hooks them to the new one.
    ''' </summary>
    Friend WithEvents lvwDevice As System.Windows.Forms.ListView
    Friend WithEvents ilsDeviceLarge As System.Windows.Forms.ImageList
    Friend WithEvents ilsDeviceSmall As System.Windows.Forms.ImageList
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdDateTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents tmrStatusTime As System.Windows.Forms.Timer
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents btnCalibration As System.Windows.Forms.Button
    Friend WithEvents btnBump As System.Windows.Forms.Button
    Friend WithEvents chkAuto As System.Windows.Forms.CheckBox
    Friend WithEvents chdHCPattern As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalInterval As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdSamInterval As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdIDDisp As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalLimitDisp As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalLimitType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLunchBreak As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdAlarmSilence As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLogOverwrite As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBackLightTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLoadDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
    Friend WithEvents chdStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblSolenoid1 As System.Windows.Forms.Label
    Friend WithEvents lblSolenoid2 As System.Windows.Forms.Label
    Friend WithEvents lblSolenoid3 As System.Windows.Forms.Label
    Friend WithEvents btnViewLogs As System.Windows.Forms.Button
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
#End Region

End Class
