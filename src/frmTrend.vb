' Declares the designer-built trend window: panels, splitters, list view, picture box, scroll
' bars, check boxes, radio buttons, buttons, a context menu and a LogHeader control. It also
' declares raw gdi32 drawing functions with their Win32 constant values, and private fields for
' the selected log, printing page counts and graph unit indexes. The constructor calls
' InitializeComponent, which fills the WithEvents control fields, and Dispose releases the
' designer component container before the base form's resources.
Imports System.IO
Imports System.Drawing.Printing
Imports System.Management
Imports System.Runtime.InteropServices

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form


#Region " Windows フォーム デザイナで生成されたコード "

    '  Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The base Form is built first, then InitializeComponent assigns the control fields below;
    ''' until it runs they are Nothing, so no control may be touched earlier in the constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()


        InitializeComponent()

    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call; on the finalizer path other managed
        ' objects may already be gone, so the container is left alone.
        If disposing Then
            ' components stays Nothing when the designer added no container-owned components, and
            ' calling Dispose on it would throw.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs on both paths, so the form's window handle and child controls are released even
        ' when disposing is False.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses attach event procedures to each control as soon as the field
    ''' is assigned.
    ''' </summary>
    Friend WithEvents pnlListAndGraph As System.Windows.Forms.Panel
    Friend WithEvents pnlGraph As System.Windows.Forms.Panel
    ''' <summary>
    ''' The data check boxes are numbered 0 to 5, six in all, declared out of order here.
    ''' </summary>
    Friend WithEvents chkData1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents chkData2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkData3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkData0 As System.Windows.Forms.CheckBox
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    ''' <summary>
    ''' The four arrow-named buttons are declared in pairs of opposite names; their behaviour is set
    ''' by handlers outside this declaration.
    ''' </summary>
    Friend WithEvents btnDownUp As System.Windows.Forms.Button
    Friend WithEvents btnRightLeft As System.Windows.Forms.Button
    Friend WithEvents btnUpDown As System.Windows.Forms.Button
    Friend WithEvents btnLeftRight As System.Windows.Forms.Button
    Friend WithEvents chkOnlyEvent As System.Windows.Forms.CheckBox
    Friend WithEvents rdoList As System.Windows.Forms.RadioButton
    Friend WithEvents rdoGraph As System.Windows.Forms.RadioButton
    Friend WithEvents chkEvent As System.Windows.Forms.CheckBox
    Friend WithEvents picLogGraph As System.Windows.Forms.PictureBox
    Friend WithEvents lvwLogList As System.Windows.Forms.ListView
    Friend WithEvents pnlList As System.Windows.Forms.Panel
    Friend WithEvents btnClipBoard As System.Windows.Forms.Button
    Friend WithEvents ttpLog As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The horizontal and vertical scroll bars sit beside picLogGraph.
    ''' </summary>
    Friend WithEvents hsbLogGraph As System.Windows.Forms.HScrollBar
    Friend WithEvents vsbLogGraph As System.Windows.Forms.VScrollBar
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents splGraph As System.Windows.Forms.Splitter
    Friend WithEvents splHeader As System.Windows.Forms.Splitter
    Friend WithEvents btnHeader As System.Windows.Forms.Button
    Friend WithEvents pnlOutput As System.Windows.Forms.Panel
    Friend WithEvents chkData4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkData5 As System.Windows.Forms.CheckBox
    Friend WithEvents grpCAT As System.Windows.Forms.GroupBox
    Friend WithEvents rdoCATGraph2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCATGraph1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCATGraph0 As System.Windows.Forms.RadioButton
    Friend WithEvents grpIR As System.Windows.Forms.GroupBox
    Friend WithEvents rdoIRGraph0 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoIRGraph1 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' ContextMenu and MenuItem are the legacy menu classes, not ContextMenuStrip; MenuItem3 does
    ''' not appear, so the numbered items are not a continuous run.
    ''' </summary>
    Friend WithEvents mnuHeader As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents lhdHeader As LogHeader

#End Region


#Region " API //　Graphics 関連 "

    ' 　Graphics 関連
    Private Const R2_BLACK As Integer = 1
    ''' <summary>
    ''' Binary raster-operation codes for SetROP2, from 1 (R2_BLACK) to 16 (R2_WHITE). With
    ''' R2_XORPEN (7) or R2_NOTXORPEN (10), drawing the same line twice restores the pixels under
    ''' it.
    ''' </summary>
    Private Const R2_NOTMERGEPEN As Integer = 2
    Private Const R2_MASKNOTPEN As Integer = 3
    Private Const R2_NOTCOPYPEN As Integer = 4
    Private Const R2_MASKPENNOT As Integer = 5
    Private Const R2_NOT As Integer = 6
    Private Const R2_XORPEN As Integer = 7
    Private Const R2_NOTMASKPEN As Integer = 8
    Private Const R2_MASKPEN As Integer = 9
    Private Const R2_NOTXORPEN As Integer = 10
    Private Const R2_NOP As Integer = 11
    Private Const R2_MERGENOTPEN As Integer = 12
    Private Const R2_COPYPEN As Integer = 13
    Private Const R2_MERGEPENNOT As Integer = 14
    Private Const R2_MERGEPEN As Integer = 15
    Private Const R2_WHITE As Integer = 16

    ''' <summary>
    ''' Indexes for GetStockObject. HOLLOW_BRUSH is the same object as NULL_BRUSH (5), and
    ''' STOCK_LAST marks the highest index, 16, shared with SYSTEM_FIXED_FONT.
    ''' </summary>
    Private Const WHITE_BRUSH As Integer = 0
    Private Const LTGRAY_BRUSH As Integer = 1
    Private Const GRAY_BRUSH As Integer = 2
    Private Const DKGRAY_BRUSH As Integer = 3
    Private Const BLACK_BRUSH As Integer = 4
    Private Const NULL_BRUSH As Integer = 5
    Private Const HOLLOW_BRUSH As Integer = NULL_BRUSH
    Private Const WHITE_PEN As Integer = 6
    Private Const BLACK_PEN As Integer = 7
    Private Const NULL_PEN As Integer = 8
    Private Const OEM_FIXED_FONT As Integer = 10
    Private Const ANSI_FIXED_FONT As Integer = 11
    Private Const ANSI_VAR_FONT As Integer = 12
    Private Const SYSTEM_FONT As Integer = 13
    Private Const DEVICE_DEFAULT_FONT As Integer = 14
    Private Const DEFAULT_PALETTE As Integer = 15
    Private Const SYSTEM_FIXED_FONT As Integer = 16
    Private Const STOCK_LAST As Integer = 16

    ''' <summary>
    ''' Pen styles for CreatePen. The dashed and dotted styles draw as patterns only when the pen
    ''' width is 1.
    ''' </summary>
    Private Const PS_SOLID As Integer = 0
    Private Const PS_DASH As Integer = 1
    Private Const PS_DOT As Integer = 2
    Private Const PS_DASHDOT As Integer = 3
    Private Const PS_DASHDOTDOT As Integer = 4
    Private Const PS_NULL As Integer = 5
    Private Const PS_INSIDEFRAME As Integer = 6
    Private Const PS_USERSTYLE As Integer = 7
    Private Const PS_ALTERNATE As Integer = 8


    ' API と座標
    <DllImport("gdi32.dll")> Private Shared Function Rectangle(ByVal hdc As IntPtr, ByVal ulCornerX As Integer, ByVal ulCornerY As Integer, ByVal lrCornerX As Integer, ByVal lrCornerY As Integer) As Boolean
    End Function
    ''' <summary>
    ''' The chosen mode stays on the device context until it is set again, so later GDI line drawing
    ''' on that context inherits it.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function SetROP2(ByVal hdc As IntPtr, ByVal fnDrawMode As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Stock objects belong to the system; a handle from here can be selected freely and never
    ''' needs DeleteObject.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function GetStockObject(ByVal fnObject As Integer) As Integer
    End Function
    ''' <summary>
    ''' The return value is the object that was selected before, and it is the handle to put back
    ''' before the new object is deleted.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function SelectObject(ByVal hdc As IntPtr, ByVal hgdiObject As Integer) As Integer
    End Function
    ''' <summary>
    ''' The current position moves to X, Y and the previous position is written to lpPoint, so a
    ''' POINTAPI variable must be passed.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function MoveToEx(ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByRef lpPoint As POINTAPI) As Integer
    End Function
    ''' <summary>
    ''' Draws from the current position to X, Y without painting the end pixel, then makes X, Y the
    ''' new current position for the next LineTo.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function LineTo(ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer) As Integer
    End Function
    ''' <summary>
    ''' A pen from CreatePen must be deselected before it is deleted; deleting one still selected
    ''' into a device context fails.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function DeleteObject(ByVal hObject As Integer) As Integer
    End Function
    ''' <summary>
    ''' crColor is a COLORREF laid out as 0x00BBGGRR, so pure red is &amp;HFF and pure blue is
    ''' &amp;HFF0000, not the ARGB value of a .NET Color.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function CreatePen(ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer
    End Function

#End Region


    ' 座標
    Private m_P1 As Point
    ''' <summary>
    ''' m_P1 and m_P2 both start at (0, 0).
    ''' </summary>
    Private m_P2 As Point

    ' Log グラフかどうか
    Private m_IsPaint As Boolean = False

    '　Graph クラス　一般クラス
    Private m_Graph As New General.Graph

    '選択されているログのID
    Private m_LogID As Integer

    '選択されているログのシリアル
    Private m_LogSerialNo As String

    '選択されているログのサンプリングIDナンバー
    Private m_LogSamID As String

    '選択されているログのモデル
    Private m_LogModel As String

    'ログのタイプ
    Private m_LogType As Integer

    'ログのサンプリング日付　//ログ選択時表示
    Private m_LogSamDate As DateTime

    'フォルダ
    Private m_folder As String

#Region " ListView 用定数 カラム "

    ''' <summary>
    ''' Column indexes in lvwLogList, starting at zero: number, date, then gas.
    ''' </summary>
    Private Const LVW_LOG_NO_COL As Integer = 0
    Private Const LVW_LOG_DATE_COL As Integer = 1
    Private Const LVW_LOG_GAS_COL As Integer = 2

#End Region

    'データペース用

    'ログのタイプ　//ログ属性のタイプ　　-1 だとイベントログ
    Private Const TYPE_EVENT As Integer = -1

    ' 印刷用　印刷したいファイルデータを入れる
    Private m_SRforPrint As StreamReader

    'ページ数管理
    Private m_CountPage As Integer
    ''' <summary>
    ''' Both page counters start at 0.
    ''' </summary>
    Private m_TotalPage As Integer

    'Log印刷のタイトル
    Private m_HeaderTitle As String = ""

    ''' <summary>
    ''' Starts empty, like m_HeaderTitle, so an unset heading prints as no text.
    ''' </summary>
    Private m_HeaderDateTime As String = ""

    'ListView の欄に出力するカラム名
    Private m_LogColName As String = ""

    '初回
    Private m_first As Boolean = True

    '呼ばれてそのままの状態であれば実行しない
    Private m_DoNotExec As Boolean = True

    '表示する単位のインデックス
    Private m_CurrentGraphUnit As Integer   '炭カード[2]  //フォントサイズ用にinteger
    ''' <summary>
    ''' The unit indexes are Integer and start at 0, one each for the general graph unit, the first
    ''' one and the IR graph.
    ''' </summary>
    Private m_CurrentGraphUnit1st As Integer
    Private m_CurrentGraphUnitIR As Integer

    'データバッファ
    Private Const DATABUFF As Integer = 100

End Class
