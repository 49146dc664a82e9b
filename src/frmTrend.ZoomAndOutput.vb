' Handles the log graph's drag-to-zoom, the one-step zoom undo and full restore, the four
' list/graph panel layouts, and output of the log as print, CSV or bitmap file, or clipboard data.
' While the left button is held, MouseMove draws a dashed frame from the anchor m_P1 to the
' pointer and keeps the last corner in m_P2. MouseUp then either selects the list row nearest the
' click or turns both corners into new X and Y ranges for the graph. Zoom state lives in m_Graph
' and its PointDatas: Min/Max is the current view, Def* is the full range, and Old* is the
' previous view, which DrawPreviousGraph swaps with the current one. Output in list mode uses text
' from MakeLogStream, and output in graph mode renders DrawGraph(False) into a bitmap after
' pointing m_Graph at that bitmap's Graphics.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Drawing.Printing

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#If False Then ' duplicate of the gdi32 declarations in frmTrend.vb, left out of the build
    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="Rectangle")> _
    Private Shared Function Rectangle(ByVal hdc As IntPtr, ByVal ulCornerX As Integer, ByVal ulCornerY As Integer, ByVal lrCornerX As Integer, ByVal lrCornerY As Integer) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="SetROP2")> _
    Private Shared Function SetROP2(ByVal hdc As IntPtr, ByVal fnDrawMode As Integer) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="GetStockObject")> _
    Private Shared Function GetStockObject(ByVal fnObject As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="SelectObject")> _
    Private Shared Function SelectObject(ByVal hdc As IntPtr, ByVal hgdiObject As Integer) As Integer
    End Function
#End If

    ''' <summary>
    ''' Acts only while the left button is held and m_IsPaint is set. Because sender is typed
    ''' Object, Option Strict Off lets sender.Width, sender.height, sender.BackColor and
    ''' sender.RectangleToScreen resolve at run time through late binding.
    ''' </summary>
    Private Sub picLogGraph_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseMove
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If m_IsPaint Then
                    Dim t_Graphics As Graphics
                    Dim t_Hdc As IntPtr
                    Dim t_P As Point

                    ' Clamps the pointer into the plot area inside the margins, so the frame never
                    ' reaches into the axis margins. For example, with MarginLeft 50, Width 600
                    ' and MarginRight 20, an e.X of 30 becomes 50, 590 becomes 580, and 300 stays
                    ' 300.
                    If e.X < m_Graph.MarginLeft Then
                        t_P.X = m_Graph.MarginLeft
                    ElseIf e.X > sender.Width - m_Graph.MarginRight Then
                        t_P.X = sender.Width - m_Graph.MarginRight
                    Else
                        t_P.X = e.X
                    End If

                    If e.Y < m_Graph.MarginTop Then
                        t_P.Y = m_Graph.MarginTop
                    ElseIf e.Y > sender.height - m_Graph.MarginBottom Then
                        t_P.Y = sender.height - m_Graph.MarginBottom
                    Else
                        t_P.Y = e.Y
                    End If

                    ' The first frame, over the previous corners, removes the outline drawn on the
                    ' previous move, because reversible frames are drawn in XOR mode (the gdi32
                    ' SetROP2/Rectangle calls did the same; gdi32 is not there under Mono).
                    ' The old outline must be erased before m_P2 is overwritten below. If m_P2
                    ' were updated first, stale outlines would stay on screen.
                    ControlPaint.DrawReversibleFrame(sender.RectangleToScreen(System.Drawing.Rectangle.FromLTRB(Math.Min(m_P1.X, m_P2.X), Math.Min(m_P1.Y, m_P2.Y), Math.Max(m_P1.X, m_P2.X), Math.Max(m_P1.Y, m_P2.Y))), sender.BackColor, FrameStyle.Dashed)
                    ' Draws the new outline from the anchor to the clamped point. Math.Min and
                    ' Math.Max order the corners so that dragging up or to the left still gives
                    ' FromLTRB a positive width and height. RectangleToScreen is needed because
                    ' DrawReversibleFrame works in screen coordinates.
                    ControlPaint.DrawReversibleFrame(sender.RectangleToScreen(System.Drawing.Rectangle.FromLTRB(Math.Min(m_P1.X, t_P.X), Math.Min(m_P1.Y, t_P.Y), Math.Max(m_P1.X, t_P.X), Math.Max(m_P1.Y, t_P.Y))), sender.BackColor, FrameStyle.Dashed)

                    ' The clamped point becomes the corner that the next move erases.
                    m_P2.X = t_P.X
                    m_P2.Y = t_P.Y
                End If
            End If
        Catch t_Excep As Exception
            ' Any exception is logged with its stack trace and reported through the generic
            ' Message000 text, so the event never propagates out of the handler.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, t_Excep.Message & ControlChars.CrLf & t_Excep.StackTrace)
            Dim t_Message As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears m_IsPaint first, so later mouse moves stop drawing even if the rest of this handler
    ''' fails. The raw release point is compared with m_P1 to pick a case: the same point is a
    ''' click, a shared X or Y is a zero-size box that is ignored, and anything else is a zoom.
    ''' </summary>
    Private Sub picLogGraph_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If m_IsPaint Then
                    Dim t_P As Point
                    Dim t_P1 As Point
                    Dim t_P2 As Point
                    Dim t_P0 As Point

                    m_IsPaint = False

                    If m_P1.X = e.X And m_P1.Y = e.Y Then
                        Dim t_I As Integer
                        Dim t_Index As Integer
                        Dim t_ColCount As Integer
                        Dim t_DataIndex As Integer
                        Dim t_PrevDataIndex As Integer

                        t_I = 0
                        ' The nearest-row search needs at least two rows, because it looks back at
                        ' the row before the match. The click is translated into series 0's data
                        ' coordinates and its X is truncated with Int.
                        If lvwLogList.Items.Count >= 2 Then
                            t_P0 = m_Graph.TranslatePoint(m_P1, 0)
                            t_P0.X = Int(t_P0.X)
                            t_ColCount = lvwLogList.Columns.Count
                            ' Each row's data index is parsed from the subitem at index
                            ' Columns.Count, one past the last column index. The first row whose
                            ' DataX is at or after the click wins, then steps back one row if that
                            ' row is closer. For example, with rows at 10 and 14 and a click at
                            ' 11, 3 > 1 selects the row at 10. A tie keeps the later row. The
                            ' result is the nearest row only when rows ascend in DataX.
                            For t_I = 1 To lvwLogList.Items.Count - 1
                                t_DataIndex = CInt(lvwLogList.Items(t_I).SubItems(t_ColCount).Text)
                                If m_Graph.DataX(t_DataIndex) >= t_P0.X Then
                                    t_PrevDataIndex = CInt(lvwLogList.Items(t_I - 1).SubItems(t_ColCount).Text)
                                    If Math.Abs(m_Graph.DataX(t_DataIndex) - t_P0.X) > Math.Abs(m_Graph.DataX(t_PrevDataIndex) - t_P0.X) Then
                                        t_I = t_I - 1
                                    End If
                                    Exit For
                                End If
                            Next t_I
                            ' When no row matches, the For loop leaves t_I at Items.Count. For
                            ' example, with 5 rows it ends at 5 and is clamped to 4, the last row.
                            If t_I > lvwLogList.Items.Count - 1 Then
                                t_I = lvwLogList.Items.Count - 1
                            End If
                        End If
                        ' With a single row, t_I stays 0 and that row is selected. With no rows,
                        ' nothing is selected.
                        If lvwLogList.Items.Count > 0 Then
                            lvwLogList.Items(t_I).Selected = True
                            lvwLogList.EnsureVisible(t_I)
                        End If
                    ElseIf m_P1.X = e.X Or m_P1.Y = e.Y Then
                        Return
                    Else
                        Dim t_Text As String
                        Dim t_I As Integer
                        Dim t_PointData As General.Graph.PointData

                        ' Uses the same margin clamp as MouseMove, so the zoom box matches the
                        ' frame the user saw.
                        If e.X < m_Graph.MarginLeft Then
                            t_P.X = m_Graph.MarginLeft
                        ElseIf e.X > sender.Width - m_Graph.MarginRight Then
                            t_P.X = sender.Width - m_Graph.MarginRight
                        Else
                            t_P.X = e.X
                        End If

                        If e.Y < m_Graph.MarginTop Then
                            t_P.Y = m_Graph.MarginTop
                        ElseIf e.Y > sender.height - m_Graph.MarginBottom Then
                            t_P.Y = sender.height - m_Graph.MarginBottom
                        Else
                            t_P.Y = e.Y
                        End If

                        Dim t_Graphics As Graphics = sender.CreateGraphics

                        t_I = 0
                        ' This first pass only validates and changes no state. t_I counts every
                        ' series, including those with empty captions, so it stays equal to the
                        ' PointDatas position passed to TranslatePoint. A captioned series rejects
                        ' the zoom when its vertical span is under 1% of DefMaxY. For example,
                        ' with DefMaxY 500 the limit is 5, so a span of 3 fails, the frame is
                        ' cleared by Refresh, and the method exits.
                        For Each t_PointData In m_Graph.PointDatas
                            If t_PointData.Caption <> "" Then
                                t_P1 = m_Graph.TranslatePoint(m_P1, t_I)
                                t_P2 = m_Graph.TranslatePoint(New Point(t_P.X, t_P.Y), t_I)
                                If System.Math.Abs(t_P2.Y - t_P1.Y) < t_PointData.DefMaxY / 100 Then
                                    t_Text = g_ClsAppMessage.GetMessage("Message036")
                                    MessageBox.Show(t_Text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    sender.Refresh()
                                    Exit Sub
                                End If
                            End If
                            t_I = t_I + 1
                        Next

                        ' The X check reuses t_P1 and t_P2 from the last captioned series and
                        ' requires at least one data step. For example, with DataX(0)=0 and
                        ' DataX(1)=10, a span of 7 is rejected. If no series has a caption, both
                        ' points are still the default Point, so the span is 0.
                        If System.Math.Abs(t_P2.X - t_P1.X) < m_Graph.DataX(1) - m_Graph.DataX(0) Then
                            t_Text = g_ClsAppMessage.GetMessage("Message036")
                            MessageBox.Show(t_Text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            sender.Refresh()
                            Exit Sub
                        End If

                        ' This second pass applies the zoom. It saves each captioned series'
                        ' current range into OldMinY and OldMaxY for DrawPreviousGraph, then
                        ' stores the new range low-to-high whatever the drag direction. Series
                        ' with empty captions keep both their current and old ranges.
                        t_I = 0
                        For Each t_PointData In m_Graph.PointDatas
                            If m_Graph.PointDatas(t_I).Caption <> "" Then
                                t_P1 = m_Graph.TranslatePoint(m_P1, t_I)
                                t_P2 = m_Graph.TranslatePoint(New Point(t_P.X, t_P.Y), t_I)

                                t_PointData.OldMinY = t_PointData.MinY
                                t_PointData.OldMaxY = t_PointData.MaxY

                                If t_P1.Y < t_P2.Y Then
                                    t_PointData.MinY = t_P1.Y
                                    t_PointData.MaxY = t_P2.Y
                                Else
                                    t_PointData.MinY = t_P2.Y
                                    t_PointData.MaxY = t_P1.Y
                                End If
                            End If
                            t_I = t_I + 1
                        Next

                        ' The X range and both scroll positions are saved before they change, so
                        ' Previous can return to this view.
                        m_Graph.OldMinX = m_Graph.MinX
                        m_Graph.OldMaxX = m_Graph.MaxX
                        m_Graph.OldValX = hsbLogGraph.Value
                        m_Graph.OldValY = vsbLogGraph.Value

                        If t_P1.X < t_P2.X Then
                            m_Graph.MinX = t_P1.X
                            m_Graph.MaxX = t_P2.X
                        Else
                            m_Graph.MinX = t_P2.X
                            m_Graph.MaxX = t_P1.X
                        End If

                        ' The horizontal bar is enabled only when the view is narrower than the
                        ' full range. LargeChange is the visible width, so the thumb shows the
                        ' view's share. For example, with a full range of 0–1000 and a zoom of
                        ' 200–400, LargeChange is 200, SmallChange is 20 and Value is 200. The
                        ' halving converts implicitly with banker's rounding, so 205/10 gives 20.
                        If m_Graph.MinX > m_Graph.DefMinX Or m_Graph.MaxX < m_Graph.DefMaxX Then
                            hsbLogGraph.LargeChange = m_Graph.MaxX - m_Graph.MinX
                            hsbLogGraph.SmallChange = hsbLogGraph.LargeChange / 10
                            hsbLogGraph.Minimum = m_Graph.DefMinX
                            hsbLogGraph.Maximum = m_Graph.DefMaxX
                            hsbLogGraph.Value = m_Graph.MinX
                            hsbLogGraph.Enabled = True
                        Else
                            hsbLogGraph.Enabled = False
                        End If

                        ' The vertical bar follows series 0 only, and its Value is inverted
                        ' because scroll values grow downward. For example, with DefMinY 0,
                        ' DefMaxY 100 and a zoom of 20–50, LargeChange is 30 and Value is
                        ' 100-30+1-20+0 = 51. That is the highest reachable value, 71, less the
                        ' view's offset of 20 from DefMinY.
                        If m_Graph.PointDatas(0).MinY > m_Graph.PointDatas(0).DefMinY Or _
                            m_Graph.PointDatas(0).MaxY < m_Graph.PointDatas(0).DefMaxY Then
                            vsbLogGraph.LargeChange = m_Graph.PointDatas(0).MaxY - m_Graph.PointDatas(0).MinY
                            vsbLogGraph.SmallChange = vsbLogGraph.LargeChange / 10
                            vsbLogGraph.Minimum = m_Graph.PointDatas(0).DefMinY
                            vsbLogGraph.Maximum = m_Graph.PointDatas(0).DefMaxY
                            vsbLogGraph.Value = vsbLogGraph.Maximum - vsbLogGraph.LargeChange + 1 - m_Graph.PointDatas(0).MinY + m_Graph.PointDatas(0).DefMinY
                            vsbLogGraph.Enabled = True
                        Else
                            vsbLogGraph.Enabled = False
                        End If

                        ' The repaint draws the new ranges and also paints over the XOR frame left
                        ' from the drag.
                        sender.Refresh()
                    End If
                End If
            End If
        Catch t_Excep As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, t_Excep.Message & ControlChars.CrLf & t_Excep.StackTrace)
            Dim t_Message As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Repaints after any layout pass, such as a resize or a docking change, so the graph is
    ''' redrawn at the new size.
    ''' </summary>
    Private Sub picLogGraph_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles picLogGraph.Layout
        sender.Refresh()
    End Sub

    ''' <summary>
    ''' All four layout buttons follow one pattern. The container is hidden during the change so
    ''' intermediate dock states are not drawn. WinForms docks controls from the back of the z-order
    ''' first, so sending the splitter back and then the side panel back puts the panel on the edge,
    ''' the splitter beside it, and the Fill panel in the remaining space.
    ''' </summary>
    Private Sub btnLeftRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeftRight.Click
        pnlListAndGraph.Visible = False
        pnlList.Dock = DockStyle.Left
        ' Width / 2 is a Double converted implicitly to Integer, so a width of 801 gives 400.5,
        ' which rounds to 400.
        pnlList.Width = pnlListAndGraph.Width / 2
        splGraph.Dock = DockStyle.Left
        pnlGraph.Dock = DockStyle.Fill
        splGraph.SendToBack()
        pnlList.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' This is the mirror of btnLeftRight: the graph panel takes the left half and the list fills
    ''' the rest.
    ''' </summary>
    Private Sub btnRightLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightLeft.Click
        pnlListAndGraph.Visible = False
        pnlGraph.Dock = DockStyle.Left
        pnlGraph.Width = pnlListAndGraph.Width / 2
        splGraph.Dock = DockStyle.Left
        pnlList.Dock = DockStyle.Fill
        splGraph.SendToBack()
        pnlGraph.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' This is the vertical form: the list takes the top half of the height and the splitter sits
    ''' under it.
    ''' </summary>
    Private Sub btnUpDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpDown.Click
        pnlListAndGraph.Visible = False
        pnlList.Dock = DockStyle.Top
        pnlList.Height = pnlListAndGraph.Height / 2
        splGraph.Dock = DockStyle.Top
        pnlGraph.Dock = DockStyle.Fill
        splGraph.SendToBack()
        pnlList.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' The graph panel takes the top half and the list fills the space below the splitter.
    ''' </summary>
    Private Sub btnDownUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownUp.Click
        pnlListAndGraph.Visible = False
        pnlGraph.Dock = DockStyle.Top
        pnlGraph.Height = pnlListAndGraph.Height / 2
        splGraph.Dock = DockStyle.Top
        pnlList.Dock = DockStyle.Fill
        splGraph.SendToBack()
        pnlGraph.SendToBack()
        pnlListAndGraph.Visible = True
    End Sub

    ''' <summary>
    ''' One handler serves all six series check boxes. It only repaints, so that drawing picks up
    ''' the new check states.
    ''' </summary>
    Private Sub chkData_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkData1.CheckedChanged, chkData2.CheckedChanged, chkData3.CheckedChanged, chkData0.CheckedChanged, chkData4.CheckedChanged, chkData5.CheckedChanged
        picLogGraph.Refresh()
    End Sub

    ''' <summary>
    ''' Resets X and every series' Y range to their Def values and disables both scroll bars because
    ''' nothing is zoomed. The Old* fields are left as they were, so a later Previous returns to the
    ''' view they hold, not to the zoom just cleared.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRestore.Click
        Dim t_PointData As General.Graph.PointData
        Try
            m_Graph.MinX = m_Graph.DefMinX
            m_Graph.MaxX = m_Graph.DefMaxX
            For Each t_PointData In m_Graph.PointDatas
                t_PointData.MinY = t_PointData.DefMinY
                t_PointData.MaxY = t_PointData.DefMaxY
            Next
            hsbLogGraph.Enabled = False
            vsbLogGraph.Enabled = False
            picLogGraph.Refresh()
        Catch t_Excep As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, t_Excep.Message & ControlChars.CrLf & t_Excep.StackTrace)
            Dim t_Message As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps DrawPreviousGraph so that a failure is logged and reported like the other handlers.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnPrevious.Click
        Try
            DrawPreviousGraph()
        Catch t_Excep As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, t_Excep.Message & ControlChars.CrLf & t_Excep.StackTrace)
            Dim t_Message As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a one-level undo by swapping the current and Old* values for every series' Y range,
    ''' for the X range and for both scroll positions. Calling it twice returns to the starting
    ''' view.
    ''' </summary>
    Public Sub DrawPreviousGraph()
        Dim t_PointData As General.Graph.PointData
        Dim t_Buff As Integer
        Dim t_MaxBuff As Integer
        Dim t_Value As Integer
        Dim t_ValueY As Integer

        For Each t_PointData In m_Graph.PointDatas
            t_Buff = t_PointData.MinY
            t_MaxBuff = t_PointData.MaxY
            t_PointData.MinY = t_PointData.OldMinY
            t_PointData.MaxY = t_PointData.OldMaxY
            t_PointData.OldMinY = t_Buff
            t_PointData.OldMaxY = t_MaxBuff
        Next

        t_Buff = m_Graph.MinX
        t_MaxBuff = m_Graph.MaxX
        m_Graph.MinX = m_Graph.OldMinX
        m_Graph.MaxX = m_Graph.OldMaxX
        m_Graph.OldMinX = t_Buff
        m_Graph.OldMaxX = t_MaxBuff

        ' Scroll bar Minimum and Maximum are not changed here, so the stored values must fall
        ' within the ranges set at zoom time. An out-of-range value throws, and the click handler
        ' catches it.
        t_Value = hsbLogGraph.Value
        t_ValueY = vsbLogGraph.Value

        hsbLogGraph.Value = m_Graph.OldValX
        vsbLogGraph.Value = m_Graph.OldValY

        m_Graph.OldValX = t_Value
        m_Graph.OldValY = t_ValueY

        ' Uses the same enable rule and LargeChange sizing as MouseUp, but keeps the existing
        ' scroll bar bounds.
        If m_Graph.MinX > m_Graph.DefMinX Or m_Graph.MaxX < m_Graph.DefMaxX Then
            hsbLogGraph.LargeChange = m_Graph.MaxX - m_Graph.MinX
            hsbLogGraph.SmallChange = hsbLogGraph.LargeChange / 10
            hsbLogGraph.Enabled = True
        Else
            hsbLogGraph.Enabled = False
        End If

        If m_Graph.PointDatas(0).MinY > m_Graph.PointDatas(0).DefMinY Or _
            m_Graph.PointDatas(0).MaxY < m_Graph.PointDatas(0).DefMaxY Then
            vsbLogGraph.LargeChange = m_Graph.PointDatas(0).MaxY - m_Graph.PointDatas(0).MinY
            vsbLogGraph.SmallChange = vsbLogGraph.LargeChange / 10
            vsbLogGraph.Enabled = True
        Else
            vsbLogGraph.Enabled = False
        End If
        picLogGraph.Refresh()
    End Sub

    ''' <summary>
    ''' Asks for confirmation with Message037 and stops on Cancel. The configured printer is used
    ''' only when ExistPrinter finds it; otherwise the printer name stays unset and the default
    ''' printer is used.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnPrint.Click
        Try
            Dim t_Message As String
            Dim t_PrnName As String
            Dim t_MemStream As System.IO.MemoryStream

            t_Message = g_ClsAppMessage.GetMessage("Message037")
            If MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            Else
                If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                    t_PrnName = g_Setting.Printer
                Else
                    t_PrnName = ""
                End If
                ' The tab-separated log is built in both modes. m_SRforPrint is a form field, so
                ' the reader outlives this method.
                t_MemStream = MakeLogStream(vbTab)
                m_SRforPrint = New System.IO.StreamReader(t_MemStream)

                If rdoList.Checked = True Then
                    Dim t_PDC As System.Drawing.Printing.PrintDocument
                    t_PDC = New System.Drawing.Printing.PrintDocument
                    If t_PrnName <> "" Then
                        t_PDC.PrinterSettings.PrinterName = t_PrnName
                    End If

                    ' Margins are in hundredths of an inch: 0.1 inch on the left, 0.4 inch on the
                    ' right and top, and 0.8 inch at the bottom. Only the list print forces
                    ' portrait and resets m_CountPage to 1 before printing.
                    t_PDC.DefaultPageSettings.Margins.Left = 10
                    t_PDC.DefaultPageSettings.Margins.Right = 40
                    t_PDC.DefaultPageSettings.Margins.Top = 40
                    t_PDC.DefaultPageSettings.Margins.Bottom = 80
                    t_PDC.DefaultPageSettings.Landscape = False
                    m_CountPage = 1
                    t_PDC.DocumentName = Application.ProductName
                    AddHandler t_PDC.PrintPage, AddressOf pdcList_Print
                    Try
                        ' Print runs synchronously and raises PrintPage once per page. A
                        ' Win32Exception is only written to debug output, with no message to the
                        ' user. Other exceptions reach the outer Catch.
                        t_PDC.Print()
                    Catch t_ExcepWin32 As System.ComponentModel.Win32Exception
                        Debug.WriteLine(t_ExcepWin32.ErrorCode)
                    End Try
                Else
                    ' The graph print uses the same margins but leaves orientation and the page
                    ' counter unchanged, and pdcGraph_Print handles its pages.
                    Dim t_PDC As System.Drawing.Printing.PrintDocument
                    t_PDC = New System.Drawing.Printing.PrintDocument
                    If t_PrnName <> "" Then
                        t_PDC.PrinterSettings.PrinterName = t_PrnName
                    End If

                    t_PDC.DefaultPageSettings.Margins.Left = 10
                    t_PDC.DefaultPageSettings.Margins.Right = 40
                    t_PDC.DefaultPageSettings.Margins.Top = 40
                    t_PDC.DefaultPageSettings.Margins.Bottom = 80
                    AddHandler t_PDC.PrintPage, AddressOf pdcGraph_Print
                    Try
                        t_PDC.Print()
                    Catch t_ExcepWin32 As System.ComponentModel.Win32Exception
                        Debug.WriteLine(t_ExcepWin32.ErrorCode)
                    End Try
                End If
            End If

        Catch t_Excep As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, t_Excep.Message & ControlChars.CrLf & t_Excep.StackTrace)
            Dim t_Message As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' In list mode the log is written as text with the separater delimiter. In graph mode the
    ''' current view is saved as a bitmap.
    ''' </summary>
    Private Sub btnSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSave.Click
        Dim t_Message As String
        Try
            '***************************************
            ' LVである場合
            '***************************************
            If Me.rdoList.Checked = True Then

                '***************
                ' ダイアログ表示
                '***************
                Dim t_SaveDlg As New SaveFileDialog
                ' Suggests a default file name, and OverwritePrompt asks before an existing file
                ' is replaced.
                t_SaveDlg.FileName = "Sample.csv"
                t_SaveDlg.OverwritePrompt = True
                t_SaveDlg.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
                If t_SaveDlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If

                '***************
                ' ログ作成
                '***************
                Dim t_MemStream As System.IO.MemoryStream = MakeLogStream(separater)
                ' ReadToEnd reads from the stream's current position, so the full log is read only
                ' if MakeLogStream returns the stream rewound. Closing the reader also closes the
                ' MemoryStream.
                Dim t_Reader As New StreamReader(t_MemStream)
                Dim t_LogText As String = t_Reader.ReadToEnd
                t_Reader.Close()

                '***************
                ' ログ書き込み
                '***************
                Dim t_File As New FileStream(t_SaveDlg.FileName, FileMode.Create)
                ' FileMode.Create truncates an existing file. The text is encoded with
                ' Encoding.Default, and closing the writer flushes it and closes the FileStream.
                Dim t_Writer As New StreamWriter(t_File, System.Text.Encoding.Default)
                t_Writer.Write(t_LogText)
                t_Writer.Close()

                '***************************************
                ' GRHである場合
                '***************************************
            Else
                '***************
                ' ダイアログ表示
                '***************
                Dim t_SaveDlg As New SaveFileDialog
                t_SaveDlg.FileName = "Sample.bmp"
                t_SaveDlg.OverwritePrompt = True
                t_SaveDlg.Filter = "Bitmap files (*.bmp)|*.bmp|All files (*.*)|*.*"
                If t_SaveDlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If

                '***************
                ' BMPに書き込み
                '***************
                Dim t_Bmp As New System.Drawing.Bitmap(picLogGraph.Width, picLogGraph.Height)
                Dim t_Graphics As System.Drawing.Graphics
                t_Graphics = System.Drawing.Graphics.FromImage(t_Bmp)
                t_Graphics.Clear(picLogGraph.BackColor)
                m_Graph.Graphics = t_Graphics
                m_Graph.Height = picLogGraph.Height
                m_Graph.Width = picLogGraph.Width

                DrawGraph(False)
                ' The image is always saved in BMP format, whatever extension the user chose.
                t_Bmp.Save(t_SaveDlg.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
            End If

        Catch t_Excep As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, t_Excep.Message & ControlChars.CrLf & t_Excep.StackTrace)
            t_Message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' List mode copies tab-separated text, so the columns split when pasted into a spreadsheet.
    ''' Graph mode copies a bitmap. Passing True to SetDataObject keeps the data on the clipboard
    ''' after the application exits.
    ''' </summary>
    Private Sub btnClipBoard_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClipBoard.Click
        Dim t_Message As String
        Try
            '***************************************
            ' LVである場合
            '***************************************
            If Me.rdoList.Checked = True Then

                '***************
                ' ログ作成
                '***************
                Dim t_MemStream As System.IO.MemoryStream = MakeLogStream(vbTab)
                Dim t_Reader As New StreamReader(t_MemStream)
                Dim t_LogText As String = t_Reader.ReadToEnd
                t_Reader.Close()
                Clipboard.SetDataObject(t_LogText, True)
                '***************************************
                ' GRHである場合
                '***************************************
            Else
                ' Uses the same off-screen rendering as Save, so the copied image matches the
                ' saved one.
                Dim t_Bmp As New System.Drawing.Bitmap(picLogGraph.Width, picLogGraph.Height)
                Dim t_Graphics As System.Drawing.Graphics
                t_Graphics = System.Drawing.Graphics.FromImage(t_Bmp)

                '***************
                ' BMPに書き込み
                '***************
                t_Graphics.Clear(picLogGraph.BackColor)
                m_Graph.Graphics = t_Graphics
                m_Graph.Height = picLogGraph.Height
                m_Graph.Width = picLogGraph.Width
                DrawGraph(False)
                Clipboard.SetDataObject(t_Bmp, True)
            End If

        Catch t_Excep As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, t_Excep.Message & ControlChars.CrLf & t_Excep.StackTrace)
            t_Message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(t_Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the form.
    ''' </summary>
    Private Sub btnClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
