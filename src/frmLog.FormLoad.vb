' Load handler for frmLog that prepares the form before its first display. It shows the wait
' cursor and fixes the minimum size. It loads the icon, button images and tree image list from the
' bmp folder under Application.StartupPath, and applies the shared g_Setting font. It then
' disables the button panel, attaches the header context menu and runs initialView. m_DoNotExec is
' cleared only after initialView, so anything reading it during initialView sees its earlier
' value.
#Region "Option & Import"
Option Strict On
Option Explicit On 
Option Infer Off

Imports DP.SDK01.Events.SDK01
Imports DP.SDK03.Events.SDK031
Imports DP.SDK03
Imports DP.SDK01
Imports DP.SDK01.DownLoadData
Imports DP.SDK01.DvInfo
Imports DP.SDK2005.STD
Imports DP.SDK2005.Events.Automation
Imports DP.SDK2005.STD.Events
Imports DP.Sdk2009
Imports DP.Sdk2009.Dl71
Imports DP.Sdk2009.STD
Imports DP.Sdk2011
Imports DockingE2.Language.Form
Imports DockingE2.SDKDL_2005

Imports JRO
Imports DP.Sdk2012
Imports DockingE2.Common.Define
Imports DockingE2.General_E2.ClsL.Data
Imports DockingE2.General_E2.ClsL.ConstL.STD
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports DockingE2.SDK_LeakSnap01
Imports DockingE2.SDK2012
Imports DockingE2.SDK_LeakSnap01.SDK01
Imports DockingE2.DvInfoL.E2
Imports DockingE2.DvInfoL.TypeCheck
Imports DockingE2.Language.Form.E2
Imports DockingE2.Common.DefineE2
Imports DockingE2.General_E2.ClsL.EnumL
Imports DockingE2.FileMapping
Imports DockingE2.General
Imports DockingE2.General_E2.ClsL.FileMapping

#End Region

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "Private Variable"

#End Region

#Region "Controls"

#End Region


#Region "Form Event"
#Region "Form Implement"
    ' ------------------------------------------------------------------------------
    '   機能   :フォームロード処理
    ' ------------------------------------------------------------------------------
    Private Sub frmLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load

        ' The wait cursor covers the file loading and initialView below; this method does not set
        ' the cursor back itself.
        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' 最小サイズ設定
        Dim tmpSize As System.Drawing.Size
        ' The minimum size is the size the form has when Load fires, so the user can enlarge the
        ' form but never shrink it below that. For example, a form loading at 800x600 gets
        ' MinimumSize 800x600.
        tmpSize.Width = Me.Width
        ' Height is copied here just as Width is above, because Size is a structure that is filled
        ' field by field before being assigned.
        tmpSize.Height = Me.Height
        ' MinimumSize is assigned after both fields are set, so the limit applies the whole loaded
        ' size at once.
        Me.MinimumSize = tmpSize

        ' Icon設定
        Me.Icon = New Icon(Application.StartupPath + "\bmp\History.ico")

        'Set Font
        Me.Font = g_Setting.Font
        ' The header is given the setting font directly as well as the form. A control that has
        ' its own Font set does not pick up the form font by inheritance.
        Me.lhdHeader.Font = g_Setting.Font


        ' ボタン情報設定
        ' Print
        Me.btnPrint.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath + "\bmp\btnPrint.gif"))
        ' The report button reuses the print icon file, but loads it as a separate Bitmap of its
        ' own.
        Me.btnReport.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath + "\bmp\btnPrint.gif"))
        ' Save
        Me.btnSave.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath + "\bmp\btnSave.gif"))
        ' ClipBoard
        Me.btnClipBoard.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath + "\bmp\btnClipBoard.gif"))

        ' イメージリスト作成
        Me.ilsHistory.Images.Clear()
        ' Each call appends to the list just cleared, so an image's index is its call position
        ' counting from 0. For example, TreeDevice2001 is 0, TreeStation is 2 and TreeDevice2009
        ' is 18, assuming each call adds exactly one image. Inserting or reordering a line shifts
        ' every later index, and any code that picks these images by number depends on that.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2001.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2003.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeStation.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeUser.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeYearMonth.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeInterval.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeAlarm.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeCalibration.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeTest.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeEvent.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeIntervalGraph.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeAlarmGraph.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeList.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2001CL.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2003CL.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeEventData.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeMemo.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeNote.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2009.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2009CL.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDeviceEAGLE2.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDeviceEAGLE2CL.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeBarHole.gif")

        ' With one image per call, barhole lands at index 23, right after TreeBarHole at 22.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\barhole.gif")

        ' TreeSnapShot and SnapShot take indexes 24 and 25.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeSnapShot.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\SnapShot.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2012.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2012CL.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2012GT.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice2012GTCL.gif")
        ' TreeLeakSnap and LeakSnap take indexes 30 and 31.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeLeakSnap.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\LeakSnap.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDeviceCX2.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDeviceCX2CL.gif")
        ' Later entries go at the end, which leaves every earlier index unchanged. TreeDevice03CL
        ' ends the list at index 35, giving 36 images in all.
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice03.gif")
        g_ClsOther.AddBmpToImageList(Me.ilsHistory, Application.StartupPath + "\bmp\TreeDevice03CL.gif")

        ' ボタンは無効
        Me.pnlButton.Enabled = False

        ' コンテキストメニュー設定
        Me.lhdHeader.ContextMenu = Me.mnuHeader

        ' 初期表示設定処理
        Call initialView()

        ' m_DoNotExec is set False as the very last step, after initialView has completed.
        m_DoNotExec = False
    End Sub
#End Region


#End Region

End Class
