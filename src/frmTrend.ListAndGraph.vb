' Builds a ListView table and a painted trend graph from the log data held in m_Graph, shaped by
' m_LogModel and m_LogType. CopyLogDataFromGraphClsToListView turns each graph row into a list
' row, formatting channel values or event text, and appends the graph's row index as an extra cell
' past the last column. DrawGraph reads that cell back from the selected row to place its red
' cursor, so the list must be built before a cursor can appear. The paint handler gives m_Graph
' the paint Graphics and the picture size before calling DrawGraph, and hides the graph if drawing
' fails. Both the list and the graph's event labels read ID change text from the INTERVAL_EVENT
' table by the row's SEQNO, and a left click inside the plot margins stores a range start in m_P1
' and m_P2.
Option Explicit On

Imports DockingE2.General.DBConst
Imports DockingE2.General

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    '表示するログのシリアルNo＆機種

#Region "リスト表示：ログデータをListViewに設定"
    '------------------------------------------------------------------------------------
    ' 機能：ログクラスからログデータをListViewにセット
    '
    ' 機能説明：
    '       。ログクラスのコレクションからListViewにセットする
    '------------------------------------------------------------------------------------
    Private Sub CopyLogDataFromGraphClsToListView()

        ' The list is rebuilt from scratch, with columns and items cleared. BeginUpdate suspends
        ' redrawing until the EndUpdate in the Finally block, which runs even when a query or
        ' format call throws.
        lvwLogList.BeginUpdate()
        lvwLogList.Columns.Clear()
        lvwLogList.Items.Clear()

        '表示対象データ
        Dim ChCount As Integer      '対象チャンネル数

        ' ChCount caps how many PointDatas entries can get columns. EAGLE2 considers every entry,
        ' and models not named here, GX-2012 and Gas Tracer included, take 4.
        If m_LogModel = "EAGLE2" Then
            ChCount = m_Graph.PointDatas.Count
        ElseIf m_LogModel = "GP-03" Or m_LogModel = "HS-03" Or m_LogModel = "CO-03" Or m_LogModel = "OX-03" Then
            ChCount = 1
        ElseIf m_LogModel = "CX-2" Then
            ChCount = 2
        ElseIf m_LogModel = "GX-2009" Then
            ChCount = 4
        Else
            ChCount = 4
        End If


        ' The first two columns hold the row number and the time. Channel columns follow only for
        ' enabled channels, so a cell's subitem index is 2 plus its position among enabled
        ' channels. For example, with channels 1 and 3 of 4 enabled, Columns.Count is 4 and
        ' channel 3 lands at subitem 3.
        lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 40, HorizontalAlignment.Right)
        lvwLogList.Columns.Add(g_ClsAppMessage.GetMessage("String122"), 160, HorizontalAlignment.Left)

        For ch As Integer = 1 To ChCount
            If m_Graph.PointDatas(ch - 1).Enable Then
                ' The header text joins the caption, the full scale formatted with the channel's
                ' decimal-point setting, and the unit in parentheses.
                lvwLogList.Columns.Add(m_Graph.PointDatas(ch - 1).Caption & "(" & _
                                        Format(m_Graph.PointDatas(ch - 1).FullScale, g_ClsOther.GasValueFormat(CInt(m_Graph.PointDatas(ch - 1).Point))) & _
                                        m_Graph.PointDatas(ch - 1).Unit & ")", 80, HorizontalAlignment.Center)
            End If
        Next ch

        Dim sSql As String
        Dim dblValue As Single
        Dim sCh1 As String
        Dim itmX As ListViewItem
        Dim pntdats As Graph.PointDataCollection
        Dim nAddMeasureStateEvent As Boolean
        Dim nSelectIndex As Integer
        Dim nMeasureState As Integer
        Dim intDataNo As Integer
        Dim nSerialNo As Integer
        Dim nLastEvent As Integer
        Dim bFs As Boolean

        Dim stSubItem As ListViewItem.ListViewSubItem
        Dim con As DockingE2.General.OleDbCon = Nothing
        Dim drTmp As OleDb.OleDbDataReader

        Try
            ' One connection serves every ID change lookup in the row loop and is disconnected in
            ' Finally.
            con = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)

            pntdats = m_Graph.PointDatas

            ' nSerialNo is both the shown row number and one more than the index of the next item,
            ' because it rises only when an item is kept. nSelectIndex depends on this.
            nSerialNo = 1           'No欄
            nSelectIndex = -1
            sCh1 = ""
            nMeasureState = 0
            intDataNo = 0
            If m_LogType = EnumLogType.CALIBRATION Then
                ' nMeasureState carries the measurement state from row to row. It changes only when a
                ' channel value equals INHIBITION, PURGE or COMP1, and later normal rows are
                ' formatted and given units under the last state seen. Calibration logs start from
                ' m_CurrentGraphUnit; other logs start as INHIBITION.
                nMeasureState = m_CurrentGraphUnit
            Else
                nMeasureState = EnumLogData.INHIBITION
            End If

            ' Each graph row yields at most one list row. The exception is GX-2012 and Gas Tracer,
            ' where two events in one interval yield two rows.
            For intRow As Integer = 0 To m_Graph.DataUBound

                ' With chkOnlyEvent on, rows of DataType 0 are skipped before an item is added, so
                ' they use no number.
                If (chkOnlyEvent.Checked = True And m_Graph.DataType(intRow) = 0) Then Continue For

                itmX = lvwLogList.Items.Add(CStr(nSerialNo))  'No欄

                itmX.SubItems.Add(Format(m_Graph.DataDate(intRow), "G"))

                ' In calibration logs, the row whose time equals the header's date text is painted
                ' red and remembered for selection after the loop. Only the last match is kept.
                If m_LogType = EnumLogType.CALIBRATION AndAlso m_Graph.DataDate(intRow) = CDate(lhdHeader.txtDateTime.Text) Then
                    itmX.BackColor = System.Drawing.Color.Red
                    nSelectIndex = nSerialNo - 1
                End If

                For ch As Integer = 1 To ChCount
                    If pntdats(ch - 1).Enable Then

                        ' Stored values are divided by DataMagnification to get the shown value.
                        ' For example, a stored 1234 with magnification 10 gives 123.4.
                        dblValue = CSng(pntdats(ch - 1).DataY(intRow) / m_Graph.DataMagnification)

                        ' Per-cell colors show only when UseItemStyleForSubItems is False.
                        ' Calibration rows keep the item style, which is how the red highlight
                        ' spans the whole row.
                        If (m_LogType = EnumLogType.NORMAL) Then itmX.UseItemStyleForSubItems = False

                        ' Both flags are reset for each channel. Select Case takes the first
                        ' matching case, so a value equal to a state code never reaches the
                        ' NO_DATA test.
                        bFs = False
                        nAddMeasureStateEvent = False
                        Select Case dblValue
                            Case EnumLogData.INHIBITION
                                nMeasureState = EnumLogData.INHIBITION
                                nAddMeasureStateEvent = True
                            Case EnumLogData.PURGE
                                nMeasureState = EnumLogData.PURGE
                                nAddMeasureStateEvent = True
                            Case EnumLogData.COMP1
                                nMeasureState = EnumLogData.COMP1
                                nAddMeasureStateEvent = True
                            Case EnumLogData.CALIBRATION
                                ' With g_DevEnv True, a CALIBRATION code is shown as event text
                                ' rather than "-----", and nMeasureState is left unchanged.
                                If g_DevEnv = False Then nAddMeasureStateEvent = True
                            ' Values below g_ClsConst.NO_DATA set bFs, which keeps them as colored
                            ' event text in event rows.
                            Case Is < g_ClsConst.NO_DATA
                                bFs = True
                            Case Else
                        End Select

                        ' Rows of DataType NORMAL are formatted as gas readings; every other
                        ' DataType is handled below as an event row.
                        If m_Graph.DataType(intRow) = EnumLogData.NORMAL Then
                            ' For these models channel 5 (index 4) can stand in for channel 1.
                            If m_LogModel = "GX-2012" Or m_LogModel = "Gas Tracer" Then
                                Dim IsZero As Boolean = False
                                ' IsZero is set only in calibration logs, for channel 1, when
                                ' channel 5 is enabled and channel 1 is at or above its full
                                ' scale. For example, with full scale 100 a value of 100 sets
                                ' IsZero, and a channel 5 value above 0 then replaces it.
                                If m_LogType = EnumLogType.CALIBRATION AndAlso _
                                        ch = 1 AndAlso _
                                        pntdats(4).Enable Then
                                    If dblValue >= pntdats(ch - 1).FullScale Then
                                        IsZero = True
                                    End If
                                End If
                                '濃度が振り切る場合は、Ch=5の濃度を表示する
                                If (ch = 1 AndAlso nMeasureState = EnumLogData.COMP1) Or (IsZero And pntdats(4).DataY(intRow) > 0) Then
                                    dblValue = CSng(pntdats(4).DataY(intRow) / m_Graph.DataMagnification)
                                    sCh1 = g_ClsOther.CheckGasFullScale _
                                          (g_ClsOther.GasValueAtFormat(dblValue, CInt(pntdats(4).Point), g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False), pntdats(4).FullScale)

                                    ' A unit is appended only when the formatted text is numeric,
                                    ' so text returned in place of a number gets none.
                                    If IsNumeric(sCh1) Then
                                        sCh1 &= g_ClsOther.UnitStr(nMeasureState, pntdats(4).Ratio, dblValue, pntdats(4).FullScale, pntdats(4).IrHighUnit, pntdats(4).Unit, False)
                                    End If
                                Else
                                    sCh1 = g_ClsOther.CheckGasFullScale _
                                          (g_ClsOther.GasValueAtFormat(dblValue, CInt(pntdats(ch - 1).Point), g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False), pntdats(ch - 1).FullScale)

                                    If IsNumeric(sCh1) Then
                                        sCh1 &= g_ClsOther.UnitStr(nMeasureState, pntdats(ch - 1).Ratio, dblValue, pntdats(ch - 1).FullScale, pntdats(ch - 1).IrHighUnit, pntdats(ch - 1).Unit, False)
                                    End If
                                End If
                            Else

                                ' Other models pass the combined full scale from catFS and the
                                ' channel's IR high settings to GasValueAtFormat.
                                sCh1 = g_ClsOther.GasValueAtFormat _
                                        (dblValue, CInt(pntdats(ch - 1).Point), g_ClsOther.catFS(pntdats(ch - 1).FullScale, pntdats(ch - 1).Ratio), _
                                            pntdats(ch - 1).IrHighChg, CInt(pntdats(ch - 1).IrHighPoint), pntdats(ch - 1).IrHighFS, pntdats(ch - 1).Caption, False)

                                ' Only EAGLE2 normal logs pass through catData, which also depends
                                ' on the current nMeasureState.
                                If m_LogModel = "EAGLE2" Then
                                    If m_LogType = EnumLogType.NORMAL Then sCh1 = CStr(g_ClsOther.catData(nMeasureState, sCh1, pntdats(ch - 1).Ratio, True))
                                End If

                                If IsNumeric(sCh1) Then
                                    sCh1 &= g_ClsOther.UnitStr(nMeasureState, pntdats(ch - 1).Ratio, dblValue, _
                                         pntdats(ch - 1).FullScale, pntdats(ch - 1).IrHighUnit, pntdats(ch - 1).Unit, False)
                                End If
                            End If
                            ' Both branches add exactly one cell per enabled channel, which keeps
                            ' cells under their columns.
                            itmX.SubItems.Add(sCh1)
                        Else
                            ' In event rows, -1 means no event on this channel and shows "-----".
                            ' State codes also show "-----", since they only change nMeasureState.
                            ' Any other code becomes colored event text.
                            If dblValue = -1 Then
                                itmX.SubItems.Add("-----")
                            ElseIf Not nAddMeasureStateEvent Or bFs Then
                                '測定状態の文字列を設定する
                                If dblValue = EnumLogData.ID_CHANGE Then
                                    '**********************************************************************************
                                    'INTERVAL_EVENTのID_CHANGE処理
                                    '**********************************************************************************
                                    sSql = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                    ' SEQNO links the graph row to its INTERVAL_EVENT record, and
                                    ' only the first returned row is read. The graph's event label
                                    ' shows COMMONDATA without the "S ID Change:" prefix added
                                    ' here.
                                    sSql &= " WHERE SEQNO = " & CStr(m_Graph.DataSEQNO(intRow))
                                    drTmp = con.SelectSql(sSql)
                                    drTmp.Read()
                                    sCh1 = "S ID Change:" & drTmp.GetValue(0)
                                    drTmp.Close()
                                Else
                                    sCh1 = g_ClsOther.GasValueAtFormat(dblValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                End If

                                stSubItem = itmX.SubItems.Add(sCh1)
                                ' EventColor takes the event code as Integer, so CInt rounds the
                                ' Single first.
                                stSubItem.BackColor = g_ClsOther.EventColor(CInt(dblValue))
                            Else
                                stSubItem = itmX.SubItems.Add("-----")
                            End If

                        End If
                    End If

                Next

                '1区間に2つイベント発生した場合、２行目に表示
                If m_LogModel = "GX-2012" Or m_LogModel = "Gas Tracer" Then
                    ' Channel 5 (index 4) can carry a second event in the same interval as the
                    ' row's other channels.
                    If pntdats(4).Enable Then

                        If m_Graph.DataType(intRow) <> EnumLogData.NORMAL Then
                            dblValue = CSng(pntdats(4).DataY(intRow) / m_Graph.DataMagnification)

                            If dblValue <> -1 Then
                                sCh1 = g_ClsOther.GasValueAtFormat(dblValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                ' When EventType is 2, channel 5's event fills the first channel
                                ' cell (subitem 2) if that cell shows "-----". Otherwise it goes
                                ' onto a new list row with the same time.
                                If EventType = 2 Then
                                    If itmX.SubItems(2).Text = "-----" Then
                                        itmX.SubItems(2).Text = sCh1 & " <" & pntdats(4).Unit & ">"
                                        itmX.SubItems(2).BackColor = g_ClsOther.EventColor(CInt(dblValue))
                                    Else
                                        'コレだけイベント２を追加する為の設定
                                        itmX.SubItems.Add(CStr(intRow))  'データNO値設定
                                        ' The current row gets its data index here because itmX is
                                        ' about to point at the new row, and the index append
                                        ' after the channel checks reaches only the new row.
                                        nSerialNo += 1

                                        ' The new row repeats the time and puts channel 5's text
                                        ' in the first channel column. It uses per-cell styles so
                                        ' that cell's color shows.
                                        itmX = lvwLogList.Items.Add(CStr(nSerialNo))  'No欄
                                        itmX.SubItems.Add(Format$(m_Graph.DataDate(intRow), "G")) '時刻
                                        itmX.UseItemStyleForSubItems = False

                                        itmX.SubItems.Add(sCh1 & " <" & pntdats(4).Unit & ">")   'Chデータ

                                        ' The padding gives the second row one cell per channel
                                        ' column, so its data index lands where DrawGraph reads
                                        ' it.
                                        Do While itmX.SubItems.Count < lvwLogList.Columns.Count
                                            itmX.SubItems.Add("-----")   'Chデータ
                                        Loop
                                    End If
                                    ' After either branch itmX is the row holding channel 5's
                                    ' text, so this colors that cell.
                                    itmX.SubItems(2).BackColor = g_ClsOther.EventColor(CInt(dblValue))
                                End If
                            End If
                        End If
                    End If
                End If

                '時刻行（全て"-----"の場合行削除）
                nLastEvent = 0
                ' Counts "-----" cells among the channel columns. In a split row this also counts
                ' the padding cells.
                For intCount As Integer = 2 To itmX.SubItems.Count - 1
                    If itmX.SubItems(intCount).Text = "-----" Then
                        nLastEvent += 1
                    End If
                Next
                ' Normal-log rows whose channel cells all show "-----" are dropped, and
                ' calibration rows are always kept. For example, with three channel columns an
                ' item has 5 subitems, so three dashes give nLastEvent 3 = 5 - 2; the row is
                ' removed and nSerialNo is not advanced.
                If m_LogType = EnumLogType.NORMAL And nLastEvent = itmX.SubItems.Count - 2 Then
                    lvwLogList.Items.Remove(itmX)
                Else
                    ' The graph row index goes into subitem Columns.Count, past the last column,
                    ' which is where DrawGraph reads it to place the cursor.
                    itmX.SubItems.Add(CStr(intRow))  'データNO値設定
                    nSerialNo += 1
                End If

            Next

            For intCount As Integer = 0 To lvwLogList.Columns.Count - 1
                ' A width of -2 makes the ListView size each column to fit its header and
                ' contents.
                lvwLogList.Columns(intCount).Width = -2 '列幅を自動調整
            Next

            ' Selection is applied when every row exists and the numbering is
            ' final.
            If nSelectIndex > -1 Then
                lvwLogList.Items(nSelectIndex).Selected = True
            End If

        Finally
            lvwLogList.EndUpdate()
            If Not con Is Nothing Then
                con.Disconnect()
            End If
        End Try

    End Sub
#End Region

#Region "グラフの描画"
    '------------------------------------------------------------------------------------
    ' 機能：グラフ描画処理
    '------------------------------------------------------------------------------------
    Private Sub picLogGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picLogGraph.Paint
        ' m_Graph draws onto e.Graphics using the picture box's current size, so these assignments
        ' must come before DrawGraph.
        Dim strErrorMsg As String
        Try
            m_Graph.Graphics = e.Graphics
            m_Graph.Height = CInt(sender.Height)
            m_Graph.Width = CInt(sender.Width)

            ' A failure inside DrawGraph is not reported. Instead the list panel takes the full
            ' width, the graph panel is hidden, and the graph option and the four direction
            ' buttons are disabled. Only errors in the setup lines reach the outer handler, which
            ' logs them and shows Message000.
            Try
                DrawGraph(False)
            Catch ex As Exception
                pnlList.Width = pnlListAndGraph.Width
                pnlGraph.Visible = False
                rdoGraph.Enabled = False
                btnLeftRight.Enabled = False
                btnRightLeft.Enabled = False
                btnUpDown.Enabled = False
                btnDownUp.Enabled = False
            End Try

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            '異常データがあります。
            strErrorMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strErrorMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '------------------------------------------------------------------------------------
    ' 機能：グラフ描画処理
    '       forPrintがTrueの場合は印刷用に描写
    '------------------------------------------------------------------------------------
    Private Sub DrawGraph(ByVal forPrint As Boolean)
        ' Drawing goes in layers, later ones painting over earlier ones: dotted Y grid, Y labels,
        ' dotted X labels, frame, data lines, title, footer, cursor, then event labels. forPrint
        ' only turns the grid and frame pen from gray to black; line width is 2 either way.
        Dim intCursorPosition As Integer
        Dim intValue As Integer
        Dim strEvent As String
        Dim strTitle As String
        Dim strDateTime As String
        Dim icount As Integer

        Dim con As DockingE2.General.OleDbCon = Nothing
        Dim drTmp As OleDb.OleDbDataReader
        Dim strTmp As String

        If forPrint Then
            m_Graph.Pen.Color = System.Drawing.Color.Black
        Else
            m_Graph.Pen.Color = System.Drawing.Color.Gray
        End If

        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        m_Graph.DrawGraphYGraduation() 'グラフ目盛りを描画
        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid

        ' chkData0 to chkData5 map to PointDatas 0 to 5 and TrendColor1 to TrendColor6. The same
        ' mapping is used for labels, lines and event labels.
        If chkData0.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor1 'グラフＹ軸目盛りラベル1描画
            m_Graph.DrawGraphYLabel(0)
        End If
        If chkData1.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor2 'グラフＹ軸目盛りラベル2描画
            m_Graph.DrawGraphYLabel(1)
        End If
        If chkData2.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor3 'グラフＹ軸目盛りラベル3描画
            m_Graph.DrawGraphYLabel(2)
        End If
        If chkData3.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor4 'グラフＹ軸目盛りラベル4描画
            m_Graph.DrawGraphYLabel(3)
        End If
        If chkData4.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor5 'グラフＹ軸目盛りラベル5描画
            m_Graph.DrawGraphYLabel(4)
        End If
        If chkData5.Checked Then
            m_Graph.Brush.Color = g_Setting.TrendColor6 'グラフＹ軸目盛りラベル6描画
            m_Graph.DrawGraphYLabel(5)
        End If

        ' The brush is reset to black for the X labels, the title and the footer.
        m_Graph.Brush.Color = System.Drawing.Color.Black

        If forPrint Then
            m_Graph.Pen.Color = System.Drawing.Color.Black
        Else
            m_Graph.Pen.Color = System.Drawing.Color.Gray
        End If

        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        m_Graph.DrawGraphXLabel() 'グラフＸ軸目盛ラベル描画
        m_Graph.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid

        m_Graph.DrawGraphFrameLine() 'グラフ枠描画

        If forPrint Then
            m_Graph.Pen.Width = 2
        Else
            m_Graph.Pen.Width = 2
        End If

        ' Only checked channels get a data line, each in its trend color.
        If chkData0.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor1
            m_Graph.DrawGraphLine(0)
        End If
        If chkData1.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor2
            m_Graph.DrawGraphLine(1)
        End If
        If chkData2.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor3
            m_Graph.DrawGraphLine(2)
        End If
        If chkData3.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor4
            m_Graph.DrawGraphLine(3)
        End If
        If chkData4.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor5
            m_Graph.DrawGraphLine(4)
        End If
        If chkData5.Checked Then
            m_Graph.Pen.Color = g_Setting.TrendColor6
            m_Graph.DrawGraphLine(5)
        End If

        ' The pen width goes back to 0 after the lines, so the cursor is not drawn at the lines'
        ' width of 2.
        m_Graph.Pen.Width = 0

        ' The title is String151, the log serial number in parentheses, then String152 for normal
        ' logs or String153 otherwise.
        strTitle = g_ClsAppMessage.GetMessage("String151")
        strTitle &= " (" & m_LogSerialNo & ")"
        strTitle &= " - "

        If m_LogType = EnumLogType.NORMAL Then 'String152=ログ
            strTitle &= g_ClsAppMessage.GetMessage("String152")
        Else                          'String153=キャリブレーション
            strTitle &= g_ClsAppMessage.GetMessage("String153")
        End If

        m_Graph.DrawGraphHeader(strTitle)

        'String154=From
        'String155=To
        strDateTime = g_ClsAppMessage.GetMessage("String154")
        ' The footer range comes from the first and last elements of DataDate. If DataDate is
        ' empty, index 0 throws and the paint handler's inner Catch hides the graph.
        strDateTime &= Format(m_Graph.DataDate(0), "G")
        strDateTime &= " " & g_ClsAppMessage.GetMessage("String155") & " "
        strDateTime &= Format(m_Graph.DataDate(m_Graph.DataDate.GetUpperBound(0)), "G")

        m_Graph.DrawGraphFooter(strDateTime)

        'リストにある時刻にカーソルを表示
        If lvwLogList.SelectedItems.Count > 0 AndAlso lvwLogList.SelectedItems(0).Tag = 0 Then

            ' Rows built by CopyLogDataFromGraphClsToListView set no Tag, and an unset Tag
            ' compares equal to 0 in this late-bound test. The row's graph index sits at subitem
            ' Columns.Count, so the column count serves as that index.
            intValue = lvwLogList.Columns.Count
            intCursorPosition = CInt(lvwLogList.SelectedItems(0).SubItems.Item(intValue).Text)
            m_Graph.Pen.Color = System.Drawing.Color.Red
            m_Graph.DrawCursor(intCursorPosition) '赤い縦線を描画

        End If

        ' Event labels are drawn only for rows whose DataType is not NORMAL, with one label per
        ' checked channel whose code is not -1. One connection serves all ID change lookups and is
        ' disconnected in Finally.
        If chkEvent.Checked Then
            con = Nothing
            Try

                con = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
                For intRow As Integer = 0 To m_Graph.DataUBound
                    If Not m_Graph.DataType(intRow) = EnumLogData.NORMAL Then

                        If chkData0.Checked Then
                            icount = 1
                            ' CInt rounds the quotient to the nearest integer, halves to even,
                            ' before comparing it with event codes. The list compares the
                            ' unrounded Single instead.
                            intValue = CInt(m_Graph.PointDatas(icount - 1).DataY(intRow) / m_Graph.DataMagnification)
                            ' Only channel 1 also skips INHIBITION, PURGE and COMP1, so those
                            ' state codes get labels on channels 2 to 6 but not on channel 1.
                            If intValue <> -1 And intValue <> EnumLogData.INHIBITION And _
                                intValue <> EnumLogData.PURGE And intValue <> EnumLogData.COMP1 Then

                                m_Graph.Brush.Color = g_Setting.TrendColor1

                                If intValue = EnumLogData.ID_CHANGE Then
                                    'DATAのSEQNO取得
                                    strTmp = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                    strTmp &= " WHERE SEQNO = " & CStr(m_Graph.DataSEQNO(intRow))
                                    drTmp = con.SelectSql(strTmp)
                                    drTmp.Read()
                                    strEvent = CStr(drTmp.GetValue(0))
                                    drTmp.Close()
                                Else
                                    strEvent = g_ClsOther.GasValueAtFormat(intValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                End If

                                ' The label is placed at the row's DataX value, in the brush color
                                ' just set for its channel.
                                m_Graph.DrawEvent(m_Graph.DataX(intRow), 4, 6, strEvent, 0)

                            End If

                        End If

                        If chkData1.Checked Then
                            icount = 2
                            intValue = CInt(m_Graph.PointDatas(icount - 1).DataY(intRow) / m_Graph.DataMagnification)
                            If intValue <> -1 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor2

                                If intValue = EnumLogData.ID_CHANGE Then
                                    'DATAのSEQNO取得
                                    strTmp = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                    strTmp &= " WHERE SEQNO = " & CStr(m_Graph.DataSEQNO(intRow))
                                    drTmp = con.SelectSql(strTmp)
                                    drTmp.Read()
                                    strEvent = CStr(drTmp.GetValue(0))
                                    drTmp.Close()
                                Else
                                    strEvent = g_ClsOther.GasValueAtFormat(intValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(intRow), 4, 6, strEvent, 0)

                            End If

                        End If

                        If chkData2.Checked Then
                            icount = 3
                            intValue = CInt(m_Graph.PointDatas(icount - 1).DataY(intRow) / m_Graph.DataMagnification)
                            If intValue <> -1 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor3

                                If intValue = EnumLogData.ID_CHANGE Then
                                    'DATAのSEQNO取得
                                    strTmp = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                    strTmp &= " WHERE SEQNO = " & CStr(m_Graph.DataSEQNO(intRow))
                                    drTmp = con.SelectSql(strTmp)
                                    drTmp.Read()
                                    strEvent = CStr(drTmp.GetValue(0))
                                    drTmp.Close()
                                Else
                                    strEvent = g_ClsOther.GasValueAtFormat(intValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(intRow), 4, 6, strEvent, 0)

                            End If
                        End If

                        If chkData3.Checked Then
                            icount = 4
                            intValue = CInt(m_Graph.PointDatas(icount - 1).DataY(intRow) / m_Graph.DataMagnification)
                            If intValue <> -1 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor4

                                If intValue = EnumLogData.ID_CHANGE Then
                                    'DATAのSEQNO取得
                                    strTmp = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                    strTmp &= " WHERE SEQNO = " & CStr(m_Graph.DataSEQNO(intRow))
                                    drTmp = con.SelectSql(strTmp)
                                    drTmp.Read()
                                    strEvent = CStr(drTmp.GetValue(0))
                                    drTmp.Close()
                                Else
                                    strEvent = g_ClsOther.GasValueAtFormat(intValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(intRow), 4, 6, strEvent, 0)

                            End If

                        End If

                        If chkData4.Checked Then
                            icount = 5
                            intValue = CInt(m_Graph.PointDatas(icount - 1).DataY(intRow) / m_Graph.DataMagnification)
                            If intValue <> -1 Then
                                m_Graph.Brush.Color = g_Setting.TrendColor5

                                If intValue = EnumLogData.ID_CHANGE Then
                                    'DATAのSEQNO取得
                                    strTmp = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                    strTmp &= " WHERE SEQNO = " & CStr(m_Graph.DataSEQNO(intRow))
                                    drTmp = con.SelectSql(strTmp)
                                    drTmp.Read()
                                    strEvent = CStr(drTmp.GetValue(0))
                                    drTmp.Close()
                                Else
                                    strEvent = g_ClsOther.GasValueAtFormat(intValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(intRow), 4, 6, strEvent, 0)

                            End If

                        End If

                        If chkData5.Checked Then
                            icount = 6
                            intValue = CInt(m_Graph.PointDatas(icount - 1).DataY(intRow) / m_Graph.DataMagnification)
                            If intValue <> -1 Then

                                m_Graph.Brush.Color = g_Setting.TrendColor6

                                If intValue = EnumLogData.ID_CHANGE Then
                                    'DATAのSEQNO取得
                                    strTmp = "SELECT COMMONDATA FROM INTERVAL_EVENT"
                                    strTmp &= " WHERE SEQNO = " & CStr(m_Graph.DataSEQNO(intRow))
                                    drTmp = con.SelectSql(strTmp)
                                    drTmp.Read()
                                    strEvent = CStr(drTmp.GetValue(0))
                                    drTmp.Close()
                                Else
                                    strEvent = g_ClsOther.GasValueAtFormat(intValue, 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                End If

                                m_Graph.DrawEvent(m_Graph.DataX(intRow), 4, 6, strEvent, 0)
                            End If
                        End If

                    End If
                Next
            Finally
                If Not con Is Nothing Then
                    con.Disconnect()
                End If
            End Try
        End If
    End Sub
#End Region

#Region "グラフの範囲指定処理"
    ''' <summary>
    ''' Left clicks inside the plot area, meaning the picture box minus m_Graph's four margins,
    ''' start a range. Clicks on a margin or with another button leave m_P1, m_P2 and m_IsPaint
    ''' unchanged.
    ''' </summary>
    Private Sub picLogGraph_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picLogGraph.MouseDown
        Try
            If eventArgs.Button = System.Windows.Forms.MouseButtons.Left Then
                If eventArgs.X < m_Graph.MarginLeft Or _
                   eventArgs.X > eventSender.Width - m_Graph.MarginRight Or _
                   eventArgs.Y < m_Graph.MarginTop Or _
                   eventArgs.Y > eventSender.height - m_Graph.MarginBottom Then Exit Sub
                ' Both points start at the click, so the range begins with zero width and height.
                m_P1.X = eventArgs.X
                m_P1.Y = eventArgs.Y
                m_P2.X = eventArgs.X
                m_P2.Y = eventArgs.Y
                m_IsPaint = True
            End If
        Catch ex As Exception
            ' Errors are logged with their stack trace and reported with Message000, the same way
            ' as in the paint handler.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            '異常データがあります。
            Dim strErrorMsg As String
            strErrorMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strErrorMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
