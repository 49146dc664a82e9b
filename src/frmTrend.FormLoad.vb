' Opens a trend window for one stored log sample and prepares its graph and list. On load, the
' form sets its icon, title, button images and layout. It then calls getData to read each gas
' channel's settings from the LOG_HEAD table into m_Graph.PointDatas. That read also fills
' m_folder, which builds the path of the .Dat file handed to GetLogDataFile. The loaded data is
' then copied into the list view, and the per-channel check boxes, margins, label offsets and X
' range are set from the channels that were found. The form closes whenever no folder was read or
' the file load returns False.
Option Strict Off
Option Explicit On

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form
#Region " Windows フォーム デザイナーで生成されたコード "

#End Region

    '選択されたログデータのシリアルNo.
    '選択されたログデータのサンプルNo.
    'このフォームに表示するログデータの機種名
    '選択されたログデータのTYPE
    '選択されたログデータの日付

    Private Sub frmTrend_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim bRet As Boolean
        Dim sz As System.Drawing.Size

        ' m_DoNotExec stays True while controls are being filled in, and is cleared only near the
        ' end of Load, so code that tests the flag skips work during setup.
        m_DoNotExec = True
        Cursor.Current = Cursors.WaitCursor

        '最小化時のサイズを設定
        sz.Width = Me.Width
        ' The designer size becomes the minimum size, so the user can enlarge the window but never
        ' shrink it below its initial layout.
        sz.Height = Me.Height
        Me.MinimumSize = sz


        ' Interval (NORMAL) logs and every other log type get different icon files from the bmp
        ' folder under the startup path.
        If Me.m_LogType = EnumLogType.NORMAL Then
            Me.Icon = New System.Drawing.Icon(Application.StartupPath & "\bmp\Interval.ico")
        Else
            Me.Icon = New System.Drawing.Icon(Application.StartupPath & "\bmp\Alarm.ico")
        End If

        'フォントサイズの設定
        Me.Font = g_Setting.Font
        Me.lhdHeader.Font = g_Setting.Font

        '各コントロールに画像を貼り付け
        Me.btnPrint.Image = New System.Drawing.Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\btnPrint.gif"))
        Me.btnSave.Image = New System.Drawing.Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\btnSave.gif"))
        Me.btnClipBoard.Image = New System.Drawing.Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\btnClipBoard.gif"))
        Me.btnHeader.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\LogHeader.gif"))
        Me.btnLeftRight.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\LogPlacement1.gif"))
        Me.btnRightLeft.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\LogPlacement2.gif"))
        Me.btnUpDown.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\LogPlacement3.gif"))
        Me.btnDownUp.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\LogPlacement4.gif"))
        Me.btnRestore.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\LogGraphRestore.gif"))
        Me.btnPrevious.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\LogGraphPrevious.gif"))

        ' The list panel starts at half the combined list-and-graph panel, leaving the other half
        ' to the graph.
        Me.pnlList.Width = Me.pnlListAndGraph.Width / 2

        Dim s As String
        If Me.m_LogType = EnumLogType.NORMAL Then
            s = g_ClsAppMessage.GetMessage("String131")
        Else
            s = g_ClsAppMessage.GetMessage("String132")
        End If
        ' The title reads model, a type caption from the message table, serial number and sample
        ' date; "G" formats the date as short date plus long time.
        Me.Text = Me.m_LogModel & " " & s
        Me.Text = Me.Text & " " & Me.m_LogSerialNo & " " & Format(Me.m_LogSamDate, "G")

        Me.m_CurrentGraphUnitIR = EnumIRGraphType.ABSOLUTE

        ' DataMagnification must be set before getData runs, because every Y limit computed there
        ' is multiplied by it.
        m_Graph.DataMagnification = DATABUFF

        ' Passing True makes getData append one new PointData per channel row instead of reusing
        ' existing slots.
        Call getData(True)

        ' m_folder is filled by getData from the FOLDERID column; if no row was read or the read
        ' failed, it stays empty and bRet stays False.
        If Me.m_folder <> "" Then
            'frmDataのtxtSerialNoなのか、frmTrendのtxtSerialNoなのかわからないが、
            'フォルダ名はシリアル番号だからfrmTrendの方を渡すことにします。
            Dim strDB As String
            Dim sSerial As String

            sSerial = Me.lhdHeader.txtSerialNo.Text
            ' The path is built from the data location's main file name plus "_Trend", then the
            ' cleaned serial, the SwitchRL form of the folder, and the cleaned sample ID with
            ' ".Dat"; the serial is taken from the header text box.
            strDB = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend" & "\" & ValideName(Trim(sSerial)) & "\" & g_ClsOther.SwitchRL(Me.m_folder) & "\" & ValideName(Me.m_LogSamID) & ".Dat"

            bRet = GetLogDataFile(strDB)
        End If

        ' This covers both an empty folder and a failed file read: either way the form is closed
        ' before any graph setup is done.
        If bRet = False Then
            Me.Close()
            Exit Sub
        End If

        CopyLogDataFromGraphClsToListView()

        ' For the six-column model, the margins widen as more channels exist; for example, five
        ' channels give left 110 and right 75. Any count outside 1 to 6 leaves the margins
        ' unchanged. All other models use 90 and 75.
        If Me.m_LogModel = "EAGLE2" Then
            If m_Graph.PointDatas.Count = 6 Then
                m_Graph.MarginLeft = 110
                m_Graph.MarginRight = 110
            ElseIf m_Graph.PointDatas.Count = 5 Then
                m_Graph.MarginLeft = 110
                m_Graph.MarginRight = 75
            ElseIf m_Graph.PointDatas.Count = 4 Then
                m_Graph.MarginLeft = 75
                m_Graph.MarginRight = 75
            ElseIf m_Graph.PointDatas.Count = 3 Then
                m_Graph.MarginLeft = 75
                m_Graph.MarginRight = 40
            ElseIf m_Graph.PointDatas.Count = 2 Then
                m_Graph.MarginLeft = 75
                m_Graph.MarginRight = 20
            ElseIf m_Graph.PointDatas.Count = 1 Then
                m_Graph.MarginLeft = 40
                m_Graph.MarginRight = 20
            End If
        Else
            m_Graph.MarginLeft = 90
            m_Graph.MarginRight = 75
        End If

        m_Graph.MarginTop = 40
        m_Graph.MarginBottom = 40

        m_Graph.StrFormatYLabel.Alignment = StringAlignment.Far
        ' Each check box is shown, checked and captioned only when its channel exists and its
        ' ENABLE column was true; otherwise it is hidden.
        If m_Graph.PointDatas.Count >= 1 And m_Graph.PointDatas(0).Enable = True Then
            chkData0.Enabled = True
            chkData0.Checked = True
            chkData0.Text = m_Graph.PointDatas(0).Caption
            chkData0.AutoSize = True
            chkData0.Refresh()

        Else
            chkData0.Visible = False
        End If

        ' Each box is placed right after the previous one using that box's Width, so a hidden box
        ' still reserves its width in the row.
        chkData1.Left = chkData0.Left + chkData0.Width
        chkData1.Top = chkData0.Top
        If m_Graph.PointDatas.Count >= 2 AndAlso m_Graph.PointDatas(1).Enable Then
            chkData1.Enabled = True
            chkData1.Checked = True
            chkData1.Text = m_Graph.PointDatas(1).Caption

        Else
            chkData1.Visible = False
        End If

        chkData2.Left = chkData1.Left + chkData1.Width
        chkData2.Top = chkData0.Top
        If m_Graph.PointDatas.Count >= 3 AndAlso m_Graph.PointDatas(2).Enable Then
            chkData2.Enabled = True
            chkData2.Checked = True
            chkData2.Text = m_Graph.PointDatas(2).Caption

        Else
            chkData2.Visible = False
        End If

        chkData3.Left = chkData2.Left + chkData2.Width
        chkData3.Top = chkData0.Top
        If m_Graph.PointDatas.Count >= 4 AndAlso m_Graph.PointDatas(3).Enable Then
            chkData3.Enabled = True
            chkData3.Checked = True
            chkData3.Text = m_Graph.PointDatas(3).Caption

        Else
            chkData3.Visible = False
        End If

        chkData4.Left = chkData3.Left + chkData3.Width
        chkData4.Top = chkData0.Top
        ' Only the six-column model can show the fifth and sixth boxes; for all other models both
        ' are hidden regardless of channel count.
        If Me.m_LogModel = "EAGLE2" Then
            If m_Graph.PointDatas.Count >= 5 AndAlso m_Graph.PointDatas(4).Enable Then
                chkData4.Enabled = True
                chkData4.Checked = True
                chkData4.Text = m_Graph.PointDatas(4).Caption
            Else
                chkData4.Visible = False
            End If

            chkData5.Left = chkData4.Left + chkData4.Width
            If m_Graph.PointDatas.Count >= 6 AndAlso m_Graph.PointDatas(5).Enable Then
                chkData5.Enabled = True
                chkData5.Checked = True
                chkData5.Text = m_Graph.PointDatas(5).Caption
            Else
                chkData5.Visible = False
            End If
        Else
            chkData4.Visible = False
            chkData5.Visible = False
        End If
        ' PosX sets each channel's label offset. The first three channels (six-column model) or
        ' the first two (other models) get positive offsets, and the rest get negative ones.
        If Me.m_LogModel = "EAGLE2" Then

            If m_Graph.PointDatas.Count >= 1 Then m_Graph.PointDatas(0).PosX = 45
            If m_Graph.PointDatas.Count >= 2 Then m_Graph.PointDatas(1).PosX = 80
            If m_Graph.PointDatas.Count >= 3 Then m_Graph.PointDatas(2).PosX = 110
            If m_Graph.PointDatas.Count >= 4 Then m_Graph.PointDatas(3).PosX = -5
            If m_Graph.PointDatas.Count >= 5 Then m_Graph.PointDatas(4).PosX = -40
            If m_Graph.PointDatas.Count >= 6 Then m_Graph.PointDatas(5).PosX = -70
        Else
            If m_Graph.PointDatas.Count >= 1 Then m_Graph.PointDatas(0).PosX = 45
            If m_Graph.PointDatas.Count >= 2 Then m_Graph.PointDatas(1).PosX = 80
            If m_Graph.PointDatas.Count >= 3 Then m_Graph.PointDatas(2).PosX = -5
            If m_Graph.PointDatas.Count >= 4 Then m_Graph.PointDatas(3).PosX = -40
        End If


        ' Default, current and previous X ranges all start at the first and last loaded X values,
        ' so the graph opens showing the whole sample span.
        m_Graph.DefMinX = m_Graph.DataX(0)
        m_Graph.DefMaxX = m_Graph.DataX(m_Graph.DataUBound)
        m_Graph.MinX = m_Graph.DataX(0)
        m_Graph.MaxX = m_Graph.DataX(m_Graph.DataUBound)
        m_Graph.OldMinX = m_Graph.DataX(0)
        m_Graph.OldMaxX = m_Graph.DataX(m_Graph.DataUBound)
        m_Graph.OldValX = 0
        m_Graph.OldValY = 0

        Dim irGraph As Boolean = False
        Dim ratioGraph As Boolean = False

        ' A channel with IrHighChg above 0 enables the IR group, and one with Ratio above 0
        ' enables the CAT ratio group. Only the six-column model is checked, so other models
        ' always hide both groups.
        If Me.m_LogModel = "EAGLE2" Then
            For i As Integer = 0 To m_Graph.PointDatas.Count - 1
                If m_Graph.PointDatas(i).IrHighChg > 0 Then irGraph = True
                If m_Graph.PointDatas(i).Ratio > 0 Then ratioGraph = True
            Next
        End If

        If ratioGraph = False Then
            grpCAT.Visible = False
        End If

        If irGraph = False Then
            grpIR.Visible = False
        End If

        ' The sample count shown is the number of list rows created by
        ' CopyLogDataFromGraphClsToListView, not a value read from the database.
        Me.lhdHeader.txtSampleCount.Text = CStr(Me.lvwLogList.Items.Count)

        lhdHeader.ContextMenu = mnuHeader

        ' The flag is cleared before the CAT radio button is checked, so the reaction to that
        ' change is not suppressed.
        Me.m_DoNotExec = False

        If Me.m_CurrentGraphUnit1st = EnumCATGraphType.PERCENT Then

            rdoCATGraph0.Checked = True

        ElseIf Me.m_CurrentGraphUnit1st = EnumCATGraphType.PERCENTTLV Then

            rdoCATGraph1.Checked = True

        ElseIf Me.m_CurrentGraphUnit1st = EnumCATGraphType.LIE Then

            rdoCATGraph2.Checked = True

        End If

        ' Event check boxes apply only to NORMAL logs. For the other log type, the list scrolls to
        ' row 181 for the listed one-gas and two-gas models and to row 361 otherwise.
        If Me.m_LogType = EnumLogType.NORMAL Then
            Me.chkOnlyEvent.Visible = True
            Me.chkEvent.Visible = True
        Else
            Me.chkOnlyEvent.Visible = False
            Me.chkEvent.Visible = False

            If Me.m_LogModel = "CX-2" Or Me.m_LogModel = "GP-03" Or Me.m_LogModel = "HS-03" Or Me.m_LogModel = "CO-03" Or Me.m_LogModel = "OX-03" Then
                Me.lvwLogList.EnsureVisible(181)
            Else
                Me.lvwLogList.EnsureVisible(361)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads one LOG_HEAD row per gas channel for m_LogSamID and writes the values into
    ''' m_Graph.PointDatas in GASNO order; it also sets m_folder. When asNew is False, the existing
    ''' PointDatas must already hold at least as many slots as rows returned.
    ''' </summary>
    Private Sub getData(ByVal asNew As Boolean)

        Dim oCon As General.OleDbCon = Nothing
        Dim oRead As OleDb.OleDbDataReader
        Dim sMsg As String

        Dim oOleDbAdapter As DockingE2.General.OleDbCon = Nothing
        Dim GasCount As Integer = 1
        Dim Wk_Name As String = ""
        Dim sSQL As String
        Dim sSerial As String = ""
        Dim Count As Integer
        Dim UnionSeparator As String
        Try

            ' The connection is released in Finally on every path, including the early exit when
            ' no rows are found.
            oCon = New General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)

            ' Count is the number of GASn column groups queried for the model: 6, 2, 1, 4, or 5
            ' for any model not listed.
            If Me.m_LogModel = "EAGLE2" Then
                Count = 6
            ElseIf Me.m_LogModel = "CX-2" Then
                Count = 2
            ElseIf Me.m_LogModel = "GP-03" Or Me.m_LogModel = "HS-03" Or Me.m_LogModel = "CO-03" Or Me.m_LogModel = "OX-03" Then
                Count = 1
            ElseIf Me.m_LogModel = "GX-2009" Then
                'ｶﾗﾑ数を1個減らした
                Count = 4
            Else
                'ｶﾗﾑ数を1個減らした
                Count = 5
            End If

            UnionSeparator = ""
            sSQL = ""

            Dim j As Integer
            ' Each pass adds a SELECT that renames GASj's columns to shared aliases, and the
            ' passes are joined with UNION ALL; for Count 2, this yields "SELECT 1 AS GASNO ...
            ' UNION ALL SELECT 2 AS GASNO ...". The GetValue indexes 0 to 13 below follow this
            ' alias order, so reordering the list breaks every read.
            For j = 1 To Count
                sSQL += UnionSeparator
                sSQL += "SELECT "
                sSQL += j & " AS GASNO ,"
                sSQL += " GAS" & j & "FULL AS FULLSCALE ,"
                sSQL += " GAS" & j & "NAME AS SENSOR ,"
                sSQL += " GAS" & j & "UNIT AS UNIT ,"
                sSQL += " GAS" & j & "DESIT AS DIGIT ,"
                sSQL += " FOLDERID ,"
                sSQL += " SERIALNO ,"
                sSQL += " GAS" & j & "RATIO AS RATIO ,"
                sSQL += " GAS" & j & "_IRHIFS AS IRHIFS, "
                sSQL += " GAS" & j & "_IRHICHG AS IRHICHG, "
                sSQL += " GAS" & j & "_IRHIPNT AS IRHIPNT, "
                sSQL += " GAS" & j & "_IRHIUNIT AS IRHIUNIT, "

                sSQL += " GAS" & j & "POINT AS POINT, "
                sSQL += " GAS" & j & "ENABLE AS ENABLE"
                sSQL += " FROM LOG_HEAD"
                ' Single quotes in the sample ID are doubled, so the value stays inside its SQL
                ' string literal.
                sSQL += " WHERE [NAMES] = '" & Replace(Me.m_LogSamID, "'", "''") & "'"
                UnionSeparator = " UNION ALL "
            Next

            ' ORDER BY is added only when there is a union, and it makes row order match GASNO,
            ' which the GasCount-based slot index relies on.
            If Count > 1 Then sSQL += " ORDER BY GASNO"

            ' Cleared before the read so that a query with no rows leaves it empty for Load.
            Me.m_folder = ""

            oRead = oCon.SelectSql(sSQL)

            Do While oRead.Read()

                If asNew Then
                    Me.m_Graph.PointDatas.Add(New General.Graph.PointData)
                End If

                ' For these two models, when the last row is reached, slot 0 is not enabled and
                ' this row's ENABLE is true, the last channel's values are also copied into slot
                ' 0, so the first box and series show it.
                If (m_LogModel = "GX-2012" Or m_LogModel = "Gas Tracer") And GasCount = Count Then
                    If Not m_Graph.PointDatas(0).Enable And oRead.GetValue(13) = True Then

                        m_Graph.PointDatas(0).SensorNo = oRead.GetValue(0)
                        m_Graph.PointDatas(0).DefMinY = -0.001 * oRead.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).DefMaxY = oRead.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).MinY = -0.001 * oRead.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).MaxY = oRead.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).OldMinY = -0.001 * oRead.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).OldMaxY = oRead.GetValue(1) * m_Graph.DataMagnification
                        m_Graph.PointDatas(0).Caption = oRead.GetValue(2)
                        m_Graph.PointDatas(0).Unit = oRead.GetValue(3)
                        m_Graph.PointDatas(0).Digit = oRead.GetValue(4)
                        m_Graph.PointDatas(0).FullScale = oRead.GetValue(1)

                        m_Graph.PointDatas(0).Ratio = oRead.GetValue(7)
                        m_Graph.PointDatas(0).IrHighFS = oRead.GetValue(8)
                        m_Graph.PointDatas(0).IrHighChg = oRead.GetValue(9)
                        m_Graph.PointDatas(0).IrHighPoint = oRead.GetValue(10)
                        m_Graph.PointDatas(0).IrHighUnit = oRead.GetValue(11)

                        m_Graph.PointDatas(0).Point = oRead.GetValue(12)

                        m_Graph.PointDatas(0).Enable = oRead.GetValue(13)
                    End If
                End If

                m_Graph.PointDatas(GasCount - 1).SensorNo = oRead.GetValue(0)

                ' The Y range runs from -0.1% of full scale to full scale, both scaled by
                ' DataMagnification; with full scale 100 and magnification M, this gives -0.1·M to
                ' 100·M. Default, current and previous limits all start equal.
                m_Graph.PointDatas(GasCount - 1).DefMinY = -0.001 * oRead.GetValue(1) * m_Graph.DataMagnification

                m_Graph.PointDatas(GasCount - 1).DefMaxY = oRead.GetValue(1) * m_Graph.DataMagnification

                m_Graph.PointDatas(GasCount - 1).MinY = -0.001 * oRead.GetValue(1) * m_Graph.DataMagnification

                m_Graph.PointDatas(GasCount - 1).MaxY = oRead.GetValue(1) * m_Graph.DataMagnification

                m_Graph.PointDatas(GasCount - 1).OldMinY = -0.001 * oRead.GetValue(1) * m_Graph.DataMagnification

                m_Graph.PointDatas(GasCount - 1).OldMaxY = oRead.GetValue(1) * m_Graph.DataMagnification

                m_Graph.PointDatas(GasCount - 1).Caption = oRead.GetValue(2)
                m_Graph.PointDatas(GasCount - 1).Unit = oRead.GetValue(3)
                m_Graph.PointDatas(GasCount - 1).Digit = oRead.GetValue(4)
                ' Folder and serial are overwritten on every row, so the last row's values win;
                ' DBNull becomes an empty string.
                Me.m_folder = g_ClsStringHandler.DBNull2NullStr(oRead.GetValue(5))
                sSerial = g_ClsStringHandler.DBNull2NullStr(oRead.GetValue(6))

                '常時使われるようになるようにする
                m_Graph.PointDatas(GasCount - 1).FullScale = oRead.GetValue(1)

                '比率グラフの対応
                m_Graph.PointDatas(GasCount - 1).Ratio = oRead.GetValue(7)

                '以下 IR増加グラフ
                m_Graph.PointDatas(GasCount - 1).IrHighFS = oRead.GetValue(8)
                m_Graph.PointDatas(GasCount - 1).IrHighChg = oRead.GetValue(9)
                m_Graph.PointDatas(GasCount - 1).IrHighPoint = oRead.GetValue(10)
                m_Graph.PointDatas(GasCount - 1).IrHighUnit = oRead.GetValue(11)

                '常時使われるようになるようにする
                m_Graph.PointDatas(GasCount - 1).Point = oRead.GetValue(12)

                '常時使われるようになるようにする
                m_Graph.PointDatas(GasCount - 1).Enable = oRead.GetValue(13)
                ' GasCount is both the next slot index plus one and, after the loop, the number of
                ' rows read plus one.
                GasCount += 1

            Loop
            oRead.Close()

            ' No rows were read, so the user is told, the form is closed, and m_folder stays
            ' empty.
            If GasCount = 1 Then
                'GasCountが1でSELECTに失敗したことを前提に処理を行う。
                sMsg = g_ClsAppMessage.GetMessage("Message035")

                MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Exit Sub

            End If

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' An empty folder stops the file load, and Load then closes the form.
            Me.m_folder = ""
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Disconnect runs only when the connection object was created, so a failure inside the
            ' constructor is still reported by the Catch block.
            If oCon IsNot Nothing Then oCon.Disconnect()
        End Try
    End Sub

End Class
