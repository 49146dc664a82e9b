' Partial part of a WinForms window that shows history records, holding its designer-managed
' control fields, the column indexes used to read the history list view, and the state the form
' keeps between events. Both constructors build the controls through InitializeComponent. Only the
' two-argument constructor records where the form was opened from and a serial number. The
' parameterless one leaves the field defaults in place.
Option Explicit On

#Region "Imports"
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports DockingE2.General
#End Region

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドして、コンポーネント一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call, so the designer container is
        ' released there and not during finalization.
        If disposing Then
            ' components stays Nothing when the designer created no container-owned components, so
            ' the check avoids a null reference.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form always disposes its own resources, whether or not disposing is True.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chkSerialNo As System.Windows.Forms.CheckBox
    Friend WithEvents chkStationID As System.Windows.Forms.CheckBox
    Friend WithEvents chkUserID As System.Windows.Forms.CheckBox
    Friend WithEvents tvwHistory As System.Windows.Forms.TreeView
    Friend WithEvents ilsHistory As System.Windows.Forms.ImageList
    Friend WithEvents lvwHistory As System.Windows.Forms.ListView
    Friend WithEvents pnlCondition As System.Windows.Forms.Panel
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents pnlDetail As System.Windows.Forms.Panel
    Friend WithEvents lhdHeader As DockingE2.LogHeader
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnClipBoard As System.Windows.Forms.Button
    Friend WithEvents pnlButton As System.Windows.Forms.Panel
    Friend WithEvents splListDetail As System.Windows.Forms.Splitter
    Friend WithEvents splLeftRight As System.Windows.Forms.Splitter
    Friend WithEvents lvwPrint As System.Windows.Forms.ListView
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdJudge As System.Windows.Forms.ColumnHeader
    Friend WithEvents rdbDate As System.Windows.Forms.RadioButton
    Friend WithEvents grpBase As System.Windows.Forms.GroupBox
    Friend WithEvents rdbType As System.Windows.Forms.RadioButton
    Friend WithEvents btnReport As System.Windows.Forms.Button
    Friend WithEvents lvwPrintTest As System.Windows.Forms.ListView
    Friend WithEvents chdSno As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStn As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUser As System.Windows.Forms.ColumnHeader

#Region "宣言部"

#Region "定数宣言"
    ''' <summary>
    ''' Column indexes into the history list view's subitems. Index 0 holds the row number.
    ''' </summary>
    Private Const LVM_HISTORY_NO_COL As Integer = 0

    Private Const LVM_HISTORY_SERIAL_NO_COL As Integer = 1
    Private Const LVM_HISTORY_STATION_COL As Integer = 2
    Private Const LVM_HISTORY_USER_COL As Integer = 3
    Private Const LVM_HISTORY_MODEL_COL As Integer = 4
    Private Const LVM_HISTORY_LOGDATE_COL As Integer = 5
    ''' <summary>
    ''' Indexes jump from 5 to 8 and from 8 to 11, so columns 6, 7, 9 and 10 are never addressed
    ''' through a constant here.
    ''' </summary>
    Private Const LVM_HISTORY_EVENT_COL As Integer = 8
    Private Const LVM_HISTORY_ID_COL As Integer = 11
    Private Const LVM_HISTORY_LOGNO_COL As Integer = 12
#End Region

#Region "変数宣言"
    ''' <summary>
    ''' MAIN is the fallback when the parameterless constructor is used.
    ''' </summary>
    Private m_whereFrom As enumWhereFrom = enumWhereFrom.MAIN
    ''' <summary>
    ''' An empty string is the stored value whenever no serial number is passed.
    ''' </summary>
    Private m_SerialNo As String = ""
    Private m_DefaultID As Integer
    Private m_DefaultSendNo As Integer
    Private m_SRforPrint As System.IO.StreamReader
    Private m_CountPage As Integer
    Private m_TotalPage As Integer

    Private m_HeaderTitle As String = ""
    Private m_HeaderDateTime As String = ""

    Private m_LogColName As String = ""
    Private m_LogColNameTest As String = ""
    Private m_PrintAttr() As PrintAttr
    ''' <summary>
    ''' One font instance is created per form and kept for the form's lifetime.
    ''' </summary>
    Private m_fntCalTest As System.Drawing.Font = New Font("MS UI Gothic", 7, FontStyle.Regular)
    Private m_fntNormalSize As Single = 9
    ''' <summary>
    ''' Starts True at construction.
    ''' </summary>
    Private m_DoNotExec As Boolean = True

    ''' <summary>
    ''' The last selected and last clicked list item and tree node are kept separately, so a
    ''' selection and a click can refer to different entries.
    ''' </summary>
    Private m_lastSelectedIndex As Short
    Private m_lastSelectedListItem As ListViewItem
    Private m_lastClickListItem As ListViewItem
    Private m_lastSelectedTree As TreeNode
    Private m_lastClickTreeNode As TreeNode

    Private m_Comp As New Comparer

    ''' <summary>
    ''' frmLogの新しいインスタンスを初期化します。
    ''' </summary>
    ''' <param name="whereFrom"></param>
    ''' <param name="serialNo"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal whereFrom As enumWhereFrom, Optional ByVal serialNo As String = "")
        ' この呼び出しは、 Windows フォーム デザイナで必要です。

        MyBase.New()
        InitializeComponent()
        ' Assigned after InitializeComponent, so any code run while the controls are being built
        ' still sees MAIN and an empty serial number.
        m_whereFrom = whereFrom
        m_SerialNo = serialNo


    End Sub

    ''' <summary>
    ''' This constructor leaves m_whereFrom as MAIN and m_SerialNo empty.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、 Windows フォーム デザイナで必要です。
        MyBase.New()
        InitializeComponent()


    End Sub

#End Region

#End Region

End Class
