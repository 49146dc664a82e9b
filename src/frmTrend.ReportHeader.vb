' Prints a report header and table onto a print page, and handles the trend window's scrolling,
' refresh and panel events. DrawReportHeader reads lines from m_SRforPrint in a fixed order: one
' title line, six key/value lines, then table rows up to the first empty line. It advances the
' shared row counter cnt_r so the caller continues below the header. The scroll handlers shift
' m_Graph's X window or each captioned series' Y range, then repaint picLogGraph.
Imports DockingE2.General
Imports DockingE2.DAQView
Imports DockingE2.DAQMasterAutomation
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing


Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#If False Then ' duplicate of the gdi32 declarations in frmTrend.vb, left out of the build
    Private Declare Function Rectangle Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal ulCornerX As Int32, ByVal ulCornerY As Int32, ByVal lrCornerX As Int32, ByVal lrCornerY As Int32) As Boolean
#End If


    ''' <summary>
    ''' Rows sit at MarginBounds.Top + cnt_r * Fontheight, and cnt_r is passed ByRef, so the caller
    ''' gets back the next free row. The stream must be positioned at the header's title line before
    ''' this is called.
    ''' </summary>
    Private Sub DrawReportHeader(ByRef cnt_r As Integer, ByVal e As PrintPageEventArgs, ByVal sep As String)

        Dim PrintFont As Font = New Font(SystemInformation.MenuFont.Name, 8)
        Dim PrintBrush As New SolidBrush(Color.Black)
        Dim line As String
        Dim cnt As Integer
        Dim Fontheight As Integer
        Dim FirstRow As Boolean
        Dim Rect As Rectangle
        Dim PrintPen As New Pen(Color.Black, 1)
        Dim DrawPen As New Pen(Color.Black, 2)
        Dim NearFormat As New StringFormat
        Dim FarFormat As StringFormat
        NearFormat.Alignment = StringAlignment.Near
        FarFormat = New StringFormat

        FarFormat.Alignment = StringAlignment.Far

        ' GetHeight returns a Single that is rounded into the Integer. The added 2 units space the
        ' rows, so a height of 13.6 gives a row pitch of 16.
        Fontheight = PrintFont.GetHeight(e.Graphics) + 2
        '텍스트 쓰기
        line = m_SRforPrint.ReadLine ' 첫째줄 (text header)

        Dim kind As String
        Dim YPos As Integer = e.MarginBounds.Top + (cnt_r * Fontheight)
        ' Each header line must contain sep: if it does not, InStr returns 0, Left gets a length
        ' of -1 and raises an exception.
        kind = Strings.Left(line, InStr(line, sep) - 1)
        e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left, YPos, NearFormat)



        ' Everything after the first separator is drawn, so with sep "," the line "A,B,C" prints
        ' "A" and then "B,C" 300 units to the right.
        kind = Mid(line, InStr(line, sep) + 1)
        e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 300, YPos, NearFormat)

        cnt_r += 1
        '구분선
        YPos = YPos + PrintFont.GetHeight(e.Graphics)
        ' The rule is drawn one plain font height below the text, inside the 2-unit gap before the
        ' next row.
        e.Graphics.DrawLine(PrintPen, e.MarginBounds.Left, YPos, e.MarginBounds.Right, YPos)

        ' Exactly six key/value lines are always consumed here, whatever they contain.
        For cnt = 1 To 6
            line = m_SRforPrint.ReadLine
            'MTS START, PLS END 처리
            YPos = e.MarginBounds.Top + (cnt_r * Fontheight)
            kind = Strings.Left(line, InStr(line, sep) - 1)
            e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left, YPos, NearFormat)

            kind = Mid(line, InStr(line, sep) + 1)
            e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 300, YPos, NearFormat)
            cnt_r += 1
        Next

        '표 그리기
        cnt_r += 1
        ' The row counter was just bumped once, leaving one blank row between the key/value block
        ' and the table.
        FirstRow = True

        Do
            line = m_SRforPrint.ReadLine

            ' ReadLine returns Nothing at the end of the stream, and in VB Nothing = "" is True,
            ' so the end of the stream also ends the table.
            If line = "" Then
                Exit Do

            Else
                YPos = e.MarginBounds.Top + (cnt_r * Fontheight)
 
                ' Each row is split one field at a time: the leading field goes into kind, and
                ' line keeps the rest for the next field.
                kind = Strings.Left(line, InStr(line, sep) - 1)
                line = Mid(line, InStr(line, sep) + 1)

                e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left, YPos, NearFormat)

                kind = Strings.Left(line, InStr(line, sep) - 1)
                line = Mid(line, InStr(line, sep) + 1)
                ' FarFormat right-aligns the text, so each X offset marks a column's right edge.
                e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 160, YPos, FarFormat) 'Number

                kind = Strings.Left(line, InStr(line, sep) - 1)
                line = Mid(line, InStr(line, sep) + 1)
                e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 220, YPos, FarFormat) 'Round

                kind = Strings.Left(line, InStr(line, sep) - 1)
                line = Mid(line, InStr(line, sep) + 1)
                e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 280, YPos, FarFormat) 'Step

                ' Calibration rows carry one or two fields after Step. Other log types carry six
                ' more fields.
                If m_LogType = EnumLogType.CALIBRATION Then
                    'MTS
                    If InStr(line, sep) = 0 Then kind = line Else kind = Strings.Left(line, InStr(line, sep) - 1)
                    e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 340, YPos, FarFormat)
                    ' The second calibration field is drawn only when a separator remains.
                    If Not InStr(line, sep) = 0 Then
                        kind = Mid(line, InStr(line, sep) + 1)
                        e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 400, YPos, FarFormat)
                    End If

                Else
                    ' Two left-aligned text columns at 290 and 420 are followed by four
                    ' right-aligned columns at 610 to 790.
                    kind = Strings.Left(line, InStr(line, sep) - 1)
                    line = Mid(line, InStr(line, sep) + 1)
                    e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 290, YPos, NearFormat)
                    kind = Strings.Left(line, InStr(line, sep) - 1)
                    line = Mid(line, InStr(line, sep) + 1)
                    e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 420, YPos, NearFormat)
                    kind = Strings.Left(line, InStr(line, sep) - 1)
                    line = Mid(line, InStr(line, sep) + 1)
                    e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 610, YPos, FarFormat)

                    kind = Strings.Left(line, InStr(line, sep) - 1)
                    line = Mid(line, InStr(line, sep) + 1)
                    e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 670, YPos, FarFormat)

                    kind = Strings.Left(line, InStr(line, sep) - 1)
                    line = Mid(line, InStr(line, sep) + 1)
                    e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 730, YPos, FarFormat)

                    ' The last field takes whatever remains, including any further separators.
                    kind = line
                    e.Graphics.DrawString(kind, PrintFont, PrintBrush, e.MarginBounds.Left + 790, YPos, FarFormat) 'Less True
                End If

                '구분선
                If FirstRow = True Then
 
                    ' Only the first table row, used as the column titles, is underlined.
                    YPos = YPos + PrintFont.GetHeight(e.Graphics)
                    e.Graphics.DrawLine(PrintPen, e.MarginBounds.Left, YPos, e.MarginBounds.Right, YPos)
                    FirstRow = False
                End If
                cnt_r += 1
            End If
        Loop

        '구분선  
        YPos = YPos + PrintFont.GetHeight(e.Graphics) * 2
        ' The closing rule is twice as thick and sits two font heights lower. The matching cnt_r
        ' += 2 reserves that space for whatever the caller prints next.
        e.Graphics.DrawLine(DrawPen, e.MarginBounds.Left, YPos, e.MarginBounds.Right, YPos)
        cnt_r += 2

        PrintFont.Dispose()
        PrintBrush.Dispose()
        PrintPen.Dispose()
        DrawPen.Dispose()
        NearFormat.Dispose()
        FarFormat.Dispose()


    End Sub

    Private Sub hsbLogGraph_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbLogGraph.Scroll
        ' Scroll also fires when the value does not change, so this skips a needless repaint.
        ' sender is used late-bound.
        If sender.Value = e.NewValue Then
            Exit Sub
        End If

        Dim diff As Integer

        ' Both ends move by the same amount, so the visible width stays fixed. For example, MinX
        ' 100, MaxX 600 and NewValue 150 give diff 50 and a window of 150..650.
        diff = e.NewValue - m_Graph.MinX
        m_Graph.MinX = m_Graph.MinX + diff
        m_Graph.MaxX = m_Graph.MaxX + diff

        picLogGraph.Refresh()
    End Sub

    Private Sub vsbLogGraph_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles vsbLogGraph.Scroll
        If sender.Value = e.NewValue Then
            Exit Sub
        End If

        Dim denary_point As Integer
        Dim distance_ As Integer
        Dim diff As Integer

        ' This inverts the scrollbar so the top means the largest offset. Maximum - LargeChange +
        ' 1 is the highest reachable Value. With Maximum 109 and LargeChange 10, NewValue 0 gives
        ' 100 and NewValue 100 gives 0.
        denary_point = vsbLogGraph.Maximum - vsbLogGraph.LargeChange + 1 - e.NewValue

        For Each point As General.Graph.PointData In m_Graph.PointDatas
            ' Series without a caption keep their Y range.
            If Not point.Caption = "" Then
                ' The offset is scaled by this series' default span relative to the first series.
                ' With an offset of 50, a first span of 100 and this span of 10, distance_ is 5.
                distance_ = CInt(denary_point / (m_Graph.PointDatas(0).DefMaxY - m_Graph.PointDatas(0).DefMinY) * (point.DefMaxY - point.DefMinY))
                diff = distance_ - point.MinY

                ' Net effect: MinY becomes DefMinY + distance_ and MaxY moves by the same diff,
                ' keeping the span. For example, DefMinY 0, distance_ 5, MinY 2 and MaxY 12 become
                ' 5..15.
                point.MinY = point.MinY + (diff + point.DefMinY)
                point.MaxY = point.MaxY + (diff + point.DefMinY)
            End If
        Next

        picLogGraph.Refresh()
    End Sub

    Private Sub lvwLogList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwLogList.SelectedIndexChanged
        picLogGraph.Refresh()
    End Sub


    Private Sub chkOnlyEvent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOnlyEvent.CheckedChanged
        Try
            ' Any failure while rebuilding the list is logged with its stack trace and shown as a
            ' generic error message. It is not rethrown.
            CopyLogDataFromGraphClsToListView()
        Catch ex As Exception
            'Add Error Log Code 
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim message As String = g_ClsAppMessage.GetMessage("Message000")
            Call MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

    End Sub

    Private Sub chkEvent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEvent.CheckedChanged
        picLogGraph.Refresh()
    End Sub
    Private Sub btnHeader_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHeader.Click
        ' Panel and splitter are inverted separately, so they stay in step only while they start
        ' in the same state.
        pnlHeader.Visible = Not pnlHeader.Visible
        splHeader.Visible = Not splHeader.Visible
    End Sub
    Private Sub frmTrend_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Disposing on Closed releases the form's resources once it is shut.
        Me.Dispose()
    End Sub
End Class
