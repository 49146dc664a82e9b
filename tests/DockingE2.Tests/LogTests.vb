Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Reflection
Imports DockingE2
Imports DockingE2.General

''' <summary>
''' Log viewer, trend, snapshot and certificate windows, driven through their own handlers on a
''' log database made for each test. Run under xvfb-run with MONO_IOMAP=all (the program's paths
''' use backslashes).
''' </summary>
<Collection("DockingE2 globals")>
Public Class LogTests
    Implements IDisposable

    Private Const SERIAL As String = "SN0001"
    Private Const MODEL As String = "EAGLE2"
    Private Const FOLDER As String = "05/24"
    Private Shared ReadOnly LOG_DATE As Date = New Date(2024, 5, 1, 10, 0, 0)
    Private Const SAMPLES As Integer = 30

    Private ReadOnly m_Guard As New ModalGuard
    Private ReadOnly m_Forms As New List(Of Form)
    ' Exceptions that escape a window's event handler (Load, Paint) end here under Mono.
    Private ReadOnly m_Errors As New List(Of String)
    Private ReadOnly m_OnError As Threading.ThreadExceptionEventHandler = Sub(s As Object, e As Threading.ThreadExceptionEventArgs) m_Errors.Add(e.Exception.ToString())

    Public Sub New()
        LogTestEnv.NewLogDb()
        AddHandler Application.ThreadException, m_OnError
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In New ArrayList(Application.OpenForms)
            If Not m_Forms.Contains(f) Then m_Forms.Add(f)
        Next
        For Each f As Form In m_Forms
            ' Dispose, not Close: frmLog's Closed handler needs the main window as its owner.
            f.Dispose()
        Next
        m_Guard.Dispose()
        RemoveHandler Application.ThreadException, m_OnError
    End Sub

    ''' <summary>Fails on any message box or dialog shown, or exception escaped from a handler.</summary>
    Private Sub AssertQuiet()
        m_Guard.AssertNone()
        If m_Errors.Count > 0 Then
            Throw New Xunit.Sdk.XunitException("exception in a window's handler: " & String.Join(vbLf, m_Errors))
        End If
    End Sub

#Region "Graph"

    <Fact>
    Public Sub Graph_DrawsTrendOnBitmap()
        Dim g As General.Graph = LogTestEnv.MakeGraph(100)
        Using bmp As New Bitmap(640, 400), gr As Graphics = Graphics.FromImage(bmp)
            gr.Clear(Color.White)
            g.Graphics = gr
            g.Width = bmp.Width
            g.Height = bmp.Height
            g.Pen.Color = Color.Gray
            g.Pen.DashStyle = Drawing2D.DashStyle.Dot
            g.DrawGraphYGraduation()
            g.Brush.Color = Color.Blue
            g.DrawGraphYLabel(0)
            g.Brush.Color = Color.Black
            g.DrawGraphXLabel()
            g.Pen.DashStyle = Drawing2D.DashStyle.Solid
            g.DrawGraphFrameLine()
            g.Pen.Width = 2
            g.Pen.Color = Color.Red
            g.DrawGraphLine(0)
            g.Pen.Width = 0
            g.DrawGraphHeader("Header")
            g.DrawGraphFooter("Footer")
            g.Pen.Color = Color.Green
            g.DrawCursor(50)
            g.Brush.Color = Color.Blue
            g.DrawEvent(g.DataX(20), 4, 6, "EVENT", 0)

            ' The series is a rising line from the bottom-left to the top-right of the plot.
            Assert.True(CountPixels(bmp, Color.Red, New Rectangle(g.MarginLeft, g.MarginTop, 60, bmp.Height - g.MarginTop - g.MarginBottom)) > 0, "no line near the start")
            Assert.True(CountPixels(bmp, Color.Green, New Rectangle(0, 0, bmp.Width, bmp.Height)) > 0, "no cursor")
            ' The frame is drawn where the margins put it.
            Assert.True(CountPixels(bmp, Color.Gray, New Rectangle(g.MarginLeft - 1, 150, 3, 100)) > 50, "no frame")
        End Using

        ' A point on the plot translates back to graph values.
        Dim p As Point = g.TranslatePoint(New Point(g.MarginLeft, 400 - g.MarginBottom), 0)
        Assert.Equal(CInt(g.MinX), p.X)
        Assert.Equal(CInt(g.PointDatas(0).MinY), p.Y)

        Dim n As Integer = 0
        For Each pd As General.Graph.PointData In g.PointDatas
            n += 1
        Next
        Assert.Equal(g.PointDatas.Count, n)
        Assert.Equal(99, g.DataUBound)
    End Sub

#End Region

#Region "History browsing and filters"

    <Fact>
    Public Sub History_BrowseFillsTreeAndList()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        Dim frm As frmLog = OpenLog()

        ' No filter boxes, by type: the type node with its month below.
        Dim typeNode As TreeNode = FindNode(frm.tvwHistory.Nodes, g_ClsAppMessage.GetMessage("String061"))
        Assert.NotNull(typeNode)
        Assert.Equal(5, typeNode.ImageIndex)
        Dim monthNode As TreeNode = FindNode(typeNode.Nodes, Format(LOG_DATE, "yyyy/MM"))
        Assert.NotNull(monthNode)

        ' A node with children lists its children.
        frm.tvwHistory.SelectedNode = typeNode
        Assert.Equal(1, frm.lvwHistory.Items.Count)
        Assert.Equal(monthNode.Text, frm.lvwHistory.Items(0).Text)

        ' A leaf lists its logs; the ID and log name sit in columns 11 and 12.
        frm.tvwHistory.SelectedNode = monthNode
        Assert.Equal(1, frm.lvwHistory.Items.Count)
        Dim item As ListViewItem = frm.lvwHistory.Items(0)
        Assert.Equal(SERIAL, item.SubItems(1).Text)
        Assert.Equal(MODEL, item.SubItems(4).Text)
        Assert.Equal("1", item.SubItems(11).Text)
        Assert.Equal("IV0001", item.SubItems(12).Text)

        ' Selecting it fills the log header.
        item.Selected = True
        Assert.Equal(SERIAL, frm.lhdHeader.txtSerialNo.Text)
        Assert.Equal(CStr(SAMPLES), frm.lhdHeader.txtSampleCount.Text)
        Assert.True(frm.lhdHeader.lvwSensor.Items.Count >= 1)
        AssertQuiet()
    End Sub

    <Fact>
    Public Sub History_FiltersRebuildTheTree()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        LogTestEnv.InsertLogHead(2, "IV0002", 1, LOG_DATE.AddMonths(1), SAMPLES, "SN0002")
        Dim frm As frmLog = OpenLog()

        ' By serial number: one root per device, saved to the settings in MAIN mode.
        frm.chkSerialNo.Checked = True
        Assert.True(g_Setting.frmLog_chkSerialNo)
        Assert.False(frm.grpBase.Visible)
        Assert.NotNull(FindNode(frm.tvwHistory.Nodes, SERIAL))
        Assert.NotNull(FindNode(frm.tvwHistory.Nodes, "SN0002"))
        Dim sn As TreeNode = FindNode(frm.tvwHistory.Nodes, SERIAL)
        Assert.Equal(20, sn.ImageIndex)
        Assert.NotNull(FindNode(sn.Nodes, g_ClsAppMessage.GetMessage("String061")))

        ' Back to no filter: the handler groups by date, the months are the roots, the types below.
        frm.chkSerialNo.Checked = False
        Assert.False(g_Setting.frmLog_chkSerialNo)
        Assert.True(frm.grpBase.Visible)
        Assert.True(frm.rdbDate.Checked)
        Dim may As TreeNode = FindNode(frm.tvwHistory.Nodes, Format(LOG_DATE, "yyyy/MM"))
        Assert.NotNull(may)
        Assert.NotNull(FindNode(frm.tvwHistory.Nodes, Format(LOG_DATE.AddMonths(1), "yyyy/MM")))
        Assert.NotNull(FindNode(may.Nodes, g_ClsAppMessage.GetMessage("String061")))

        ' By type, then by date again; the choice is saved in MAIN mode.
        frm.rdbType.Checked = True
        Assert.True(g_Setting.frmLog_rdbType)
        Assert.NotNull(FindNode(frm.tvwHistory.Nodes, g_ClsAppMessage.GetMessage("String061")))
        frm.rdbDate.Checked = True
        Assert.False(g_Setting.frmLog_rdbType)
        Assert.NotNull(FindNode(frm.tvwHistory.Nodes, Format(LOG_DATE, "yyyy/MM")))
        AssertQuiet()
    End Sub

#End Region

#Region "Trend and snapshot"

    <Fact>
    Public Sub Trend_OpensFromTheListAndDraws()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        Dim datFile As String = LogTestEnv.WriteTrendFile(SERIAL, FOLDER, "IV0001", LOG_DATE, SAMPLES)
        Assert.True(IO.File.Exists(datFile))
        Dim frm As frmLog = OpenLog()
        SelectLeaf(frm, "String061", LOG_DATE)
        frm.lvwHistory.Items(0).Selected = True

        CallPrivate(frm, "lvwHistory_DoubleClick", frm.lvwHistory, EventArgs.Empty)
        Application.DoEvents()
        AssertQuiet()

        Dim trend As frmTrend = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is frmTrend Then trend = DirectCast(f, frmTrend)
        Next
        Assert.NotNull(trend)
        m_Forms.Add(trend)

        ' One list row per sample of the trend file; the graph panel stays (a drawing error
        ' would hide it).
        Assert.Equal(SAMPLES, trend.lvwLogList.Items.Count)
        trend.picLogGraph.Refresh()
        Application.DoEvents()
        Assert.True(trend.pnlGraph.Visible)

        ' The form's own drawing onto a bitmap, as Save and Copy do.
        Dim g As General.Graph = CType(GetPrivate(trend, "m_Graph"), General.Graph)
        Assert.Equal(SAMPLES - 1, g.DataUBound)
        Using bmp As New Bitmap(600, 400), gr As Graphics = Graphics.FromImage(bmp)
            gr.Clear(Color.White)
            g.Graphics = gr
            g.Width = bmp.Width
            g.Height = bmp.Height
            CallPrivate(trend, "DrawGraph", False)
            Assert.True(CountPixels(bmp, g_Setting.TrendColor1, New Rectangle(g.MarginLeft, g.MarginTop, bmp.Width - g.MarginLeft - g.MarginRight, bmp.Height - g.MarginTop - g.MarginBottom)) > 0)
        End Using

        ' Drag-zoom over the middle of the plot: the X range narrows and the scroll bar opens.
        Dim w As Integer = trend.picLogGraph.Width
        Dim h As Integer = trend.picLogGraph.Height
        Dim x1 As Integer = g.MarginLeft + (w - g.MarginLeft - g.MarginRight) \ 4
        Dim x2 As Integer = w - g.MarginRight - (w - g.MarginLeft - g.MarginRight) \ 4
        Dim y1 As Integer = g.MarginTop + 5
        Dim y2 As Integer = h - g.MarginBottom - 5
        Dim oldSpan As Double = g.MaxX - g.MinX
        CallPrivate(trend, "picLogGraph_MouseDown", trend.picLogGraph, New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
        CallPrivate(trend, "picLogGraph_MouseMove", trend.picLogGraph, New MouseEventArgs(MouseButtons.Left, 0, (x1 + x2) \ 2, (y1 + y2) \ 2, 0))
        CallPrivate(trend, "picLogGraph_MouseMove", trend.picLogGraph, New MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0))
        CallPrivate(trend, "picLogGraph_MouseUp", trend.picLogGraph, New MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0))
        AssertQuiet()
        Assert.True(g.MaxX - g.MinX < oldSpan * 0.75, "zoom did not narrow the X range")
        Assert.True(trend.hsbLogGraph.Enabled)

        ' Restore brings the full range back.
        CallPrivate(trend, "btnRestore_Click", trend.btnRestore, EventArgs.Empty)
        Assert.Equal(oldSpan, g.MaxX - g.MinX)
        AssertQuiet()
    End Sub

    <Fact>
    Public Sub Trend_SingleSensorEventsMergeInTimeOrder()
        ' A GP-03 log has one sensor, so its events come from a single SELECT. They are stored
        ' out of SEQNO order: SEQNO 2 (at 65 s) before SEQNO 1 (at 35 s).
        Dim trend As frmTrend = OpenTrend(
            Sub()
                LogTestEnv.Exec("UPDATE LOG_HEAD SET MODEL = 'GP-03'")
                For Each seq As Integer In New Integer() {2, 1}
                    Dim d As Date = LOG_DATE.AddSeconds(30 * seq + 5)
                    LogTestEnv.Exec("INSERT INTO INTERVAL_EVENT (SEQNO, RELNO, DATETIMES, BASEDATE, GAS1EVENT, GAS2EVENT, GAS3EVENT, GAS4EVENT, GAS5EVENT, GAS6EVENT, COMMONDATA) VALUES (?,1,?,?,?,-101,-101,-101,-101,-101,'')", seq, d, d, enumGasEventALRM)
                Next
            End Sub)

        ' Both events are merged among the file's samples, each entry no earlier than the last.
        Dim g As General.Graph = CType(GetPrivate(trend, "m_Graph"), General.Graph)
        Assert.Equal(SAMPLES + 1, g.DataUBound)
        For n As Integer = 1 To g.DataUBound
            Assert.True(g.DataDate(n) >= g.DataDate(n - 1), "entry " & n & " at " & Format(g.DataDate(n), "HH:mm:ss") & " follows " & Format(g.DataDate(n - 1), "HH:mm:ss"))
        Next
    End Sub

    <Fact>
    Public Sub Snapshot_OpensFrmSnapWithItsRows()
        LogTestEnv.InsertLogHead(1, "SS0001", 11, LOG_DATE, 0)
        LogTestEnv.InsertSnapshot(1, 1, LOG_DATE, 12.5)
        LogTestEnv.InsertSnapshot(2, 1, LOG_DATE.AddMinutes(1), 20)
        Dim frm As frmLog = OpenLog()
        SelectLeaf(frm, "String070", LOG_DATE)
        Assert.Equal(1, frm.lvwHistory.Items.Count)
        frm.lvwHistory.Items(0).Selected = True

        CallPrivate(frm, "lvwHistory_DoubleClick", frm.lvwHistory, EventArgs.Empty)
        Application.DoEvents()
        AssertQuiet()

        Dim snap As frmSnap = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is frmSnap Then snap = DirectCast(f, frmSnap)
        Next
        Assert.NotNull(snap)
        m_Forms.Add(snap)
        Assert.Equal("1", snap.LogID)
        Assert.Equal(SERIAL, snap.LogSerialNo)
        Assert.Equal("SS0001", snap.LogSamID)
        ' Two snapshots, each with No, date and the one enabled sensor's value and status.
        Assert.Equal(2, snap.lvwSnap.Items.Count)
        Assert.Equal(4, snap.lvwSnap.Columns.Count)
        Assert.Contains("HC", snap.lvwSnap.Columns(2).Text)
        Assert.Contains("12.5", snap.lvwSnap.Items(0).SubItems(2).Text)
        Assert.Contains("20", snap.lvwSnap.Items(1).SubItems(2).Text)
    End Sub

#End Region

#Region "Delete"

    <Fact>
    Public Sub DeleteLog_RemovesRowsAndTrendFile()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        LogTestEnv.InsertLogHead(2, "IV0002", 1, LOG_DATE.AddDays(1), SAMPLES)
        LogTestEnv.InsertIntervalEvent(1, 1, LOG_DATE.AddMinutes(1))
        LogTestEnv.InsertIntervalEvent(2, 2, LOG_DATE.AddDays(1).AddMinutes(1))
        Dim datFile1 As String = LogTestEnv.WriteTrendFile(SERIAL, FOLDER, "IV0001", LOG_DATE, SAMPLES)
        Dim datFile2 As String = LogTestEnv.WriteTrendFile(SERIAL, FOLDER, "IV0002", LOG_DATE.AddDays(1), SAMPLES)
        Dim frm As frmLog = OpenLog()
        SelectLeaf(frm, "String061", LOG_DATE)
        Assert.Equal(2, frm.lvwHistory.Items.Count)

        ' mniDeleteList_Click asks for the password and a confirmation, then runs this.
        Dim item As ListViewItem = FindItem(frm.lvwHistory, "IV0001")
        item.Selected = True
        CallPrivate(frm, "deleteHistoryList")
        AssertQuiet()

        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 1"))
        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 1"))
        Assert.False(IO.File.Exists(datFile1), "trend file left")
        ' The other log stays, with its file, and the list shows it alone.
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 2"))
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 2"))
        Assert.True(IO.File.Exists(datFile2))
        Assert.Equal(1, frm.lvwHistory.Items.Count)
    End Sub

    <Fact>
    Public Sub DeleteMonth_FromTheList_RemovesItsLogsEventsAndFiles()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        LogTestEnv.InsertLogHead(2, "IV0002", 1, LOG_DATE.AddMonths(1), SAMPLES)
        LogTestEnv.InsertIntervalEvent(1, 1, LOG_DATE.AddMinutes(1))
        LogTestEnv.InsertIntervalEvent(2, 2, LOG_DATE.AddMonths(1).AddMinutes(1))
        Dim datFile1 As String = LogTestEnv.WriteTrendFile(SERIAL, FOLDER, "IV0001", LOG_DATE, SAMPLES)
        Dim datFile2 As String = LogTestEnv.WriteTrendFile(SERIAL, FOLDER, "IV0002", LOG_DATE.AddMonths(1), SAMPLES)
        Dim frm As frmLog = OpenLog()

        ' The type node lists its months; one month is deleted from that list.
        Dim typeNode As TreeNode = FindNode(frm.tvwHistory.Nodes, g_ClsAppMessage.GetMessage("String061"))
        frm.tvwHistory.SelectedNode = typeNode
        Assert.Equal(2, frm.lvwHistory.Items.Count)
        FindItem(frm.lvwHistory, Format(LOG_DATE, "yyyy/MM")).Selected = True
        CallPrivate(frm, "deleteHistoryList")
        AssertQuiet()

        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 1"))
        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 1"))
        Assert.False(IO.File.Exists(datFile1), "trend file left")
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 2"))
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 2"))
        Assert.True(IO.File.Exists(datFile2))
    End Sub

    <Fact>
    Public Sub DeleteMonth_FromTheTreeBySerial_KeepsOtherMonthsEvents()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        LogTestEnv.InsertLogHead(2, "IV0002", 1, LOG_DATE.AddMonths(1), SAMPLES)
        LogTestEnv.InsertIntervalEvent(1, 1, LOG_DATE.AddMinutes(1))
        LogTestEnv.InsertIntervalEvent(2, 2, LOG_DATE.AddMonths(1).AddMinutes(1))
        Dim frm As frmLog = OpenLog()
        frm.chkSerialNo.Checked = True
        Dim typeNode As TreeNode = FindNode(FindNode(frm.tvwHistory.Nodes, SERIAL).Nodes, g_ClsAppMessage.GetMessage("String061"))
        frm.tvwHistory.SelectedNode = FindNode(typeNode.Nodes, Format(LOG_DATE, "yyyy/MM"))

        ' mniDeleteTree_Click asks for the password and a confirmation, then runs this, which
        ' ends with its "deleted" message.
        CallPrivate(frm, "deleteHistoryTree")
        Application.DoEvents()
        Assert.Equal(1, m_Guard.Closed.Count)
        Assert.Contains(g_ClsAppMessage.GetMessage("Message593"), m_Guard.Closed(0))
        m_Guard.Closed.Clear()
        AssertQuiet()

        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 1"))
        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 1"))
        ' The other month's log keeps its events.
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 2"))
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 2"))
    End Sub

    <Fact>
    Public Sub DeleteMonth_FromTheListBySerial_KeepsOtherMonthsEvents()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        LogTestEnv.InsertLogHead(2, "IV0002", 1, LOG_DATE.AddMonths(1), SAMPLES)
        LogTestEnv.InsertIntervalEvent(1, 1, LOG_DATE.AddMinutes(1))
        LogTestEnv.InsertIntervalEvent(2, 2, LOG_DATE.AddMonths(1).AddMinutes(1))
        Dim frm As frmLog = OpenLog()
        frm.chkSerialNo.Checked = True
        ' The type node under the serial lists its months; one month is deleted from that list.
        frm.tvwHistory.SelectedNode = FindNode(FindNode(frm.tvwHistory.Nodes, SERIAL).Nodes, g_ClsAppMessage.GetMessage("String061"))
        Assert.Equal(2, frm.lvwHistory.Items.Count)
        FindItem(frm.lvwHistory, Format(LOG_DATE, "yyyy/MM")).Selected = True
        CallPrivate(frm, "deleteHistoryList")
        AssertQuiet()

        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 1"))
        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 1"))
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SEQNO = 2"))
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO = 2"))
    End Sub

#End Region

#Region "Certificate"

    <Fact>
    Public Sub Certificate_IssueCountsUpAndStores()
        Dim before As Integer = LogTestEnv.CertificateCount()
        ' A calibration log's header as frmLog fills it: the log's keys and one sensor row.
        Dim header As New LogHeader
        header.RELNO = 7
        header.SEQNO = 3
        header.txtSerialNo.Text = SERIAL
        header.txtDateTime.Text = Format(LOG_DATE, "G")
        header.lvwSensor.Items.Add("HC(100%LEL)").SubItems.AddRange(New String() {"0.0%LEL", "50.0%LEL"})
        Dim cert As New frmCertificate
        SetPrivate(header, "m_frmCertificate", cert)
        ' The dialog is accepted with its own OK button as soon as it shows.
        m_Guard.OnModal = Function(f As Form)
                              If f Is cert Then
                                  cert.txtLABO_NAME.Text = "Lab"
                                  cert.Button1.PerformClick()
                                  Return True
                              End If
                              Return False
                          End Function

        Assert.True(CBool(CallPrivate(header, "CertificateSet")))
        AssertQuiet()
        Assert.Equal(before + 1, LogTestEnv.CertificateCount())
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM T_CERTIFICATE WHERE RELNO = 7 AND SEQNO = 3 AND C_NUMBER = ?", before + 1))

        ' The same log again opens its stored certificate and issues no new number.
        Dim cert2 As New frmCertificate
        SetPrivate(header, "m_frmCertificate", cert2)
        m_Guard.OnModal = Function(f As Form)
                              If f Is cert2 Then cert2.Button1.PerformClick() : Return True
                              Return False
                          End Function
        Assert.True(CBool(CallPrivate(header, "CertificateSet")))
        Assert.Equal(g_CertificateGUID & "-" & CStr(before + 1), cert2.lblNumber_val.Text)
        Assert.Equal(before + 1, LogTestEnv.CertificateCount())
        AssertQuiet()
        header.Dispose()
    End Sub

#End Region

#Region "Save and copy"

    <Fact>
    Public Sub LogList_SaveWritesCsv()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        Dim frm As frmLog = OpenLog()
        SelectLeaf(frm, "String061", LOG_DATE)
        Dim path As String = NewOutputPath("csv")
        m_Guard.OnModal = AcceptSaveDialog(path)
        CallPrivate(frm, "btnSave_Click", frm.btnSave, EventArgs.Empty)
        AssertQuiet()
        ' The tree path, the column headers, then the row, cells joined by the list separator.
        Dim lines() As String = IO.File.ReadAllLines(path)
        Assert.Equal(3, lines.Length)
        Assert.Contains(Format(LOG_DATE, "yyyy/MM"), lines(0))
        Assert.Contains(SERIAL & separater(), lines(2))
        Assert.Contains(separater() & MODEL & separater(), lines(2))
    End Sub

    <Fact>
    Public Sub LogList_CopyPutsTabbedTextOnClipboard()
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        Dim frm As frmLog = OpenLog()
        SelectLeaf(frm, "String061", LOG_DATE)
        CallPrivate(frm, "btnClipBoard_Click", frm.btnClipBoard, EventArgs.Empty)
        AssertQuiet()
        Dim text As String = Clipboard.GetText()
        Assert.Contains(vbTab & SERIAL & vbTab, text)
        Assert.Contains(vbTab & MODEL & vbTab, text)
    End Sub

    <Fact>
    Public Sub Trend_SaveListWritesCsv()
        Dim trend As frmTrend = OpenTrend()
        trend.rdoList.Checked = True
        Dim path As String = NewOutputPath("csv")
        m_Guard.OnModal = AcceptSaveDialog(path)
        CallPrivate(trend, "btnSave_Click", trend.btnSave, EventArgs.Empty)
        AssertQuiet()
        Assert.Contains(SERIAL, IO.File.ReadAllText(path))
        ' One line per sample after the header lines.
        Assert.True(IO.File.ReadAllLines(path).Length >= SAMPLES, "too few lines")
    End Sub

    <Fact>
    Public Sub Trend_SaveGraphWritesBitmap()
        Dim trend As frmTrend = OpenTrend()
        trend.rdoGraph.Checked = True
        Dim path As String = NewOutputPath("bmp")
        m_Guard.OnModal = AcceptSaveDialog(path)
        CallPrivate(trend, "btnSave_Click", trend.btnSave, EventArgs.Empty)
        AssertQuiet()
        Using bmp As New Bitmap(path)
            Assert.Equal(trend.picLogGraph.Size, bmp.Size)
            Assert.True(CountPixels(bmp, g_Setting.TrendColor1, New Rectangle(0, 0, bmp.Width, bmp.Height)) > 0, "no trend line")
        End Using
    End Sub

    <Fact>
    Public Sub Trend_CopyPutsListTextOrGraphOnClipboard()
        Dim trend As frmTrend = OpenTrend()
        trend.rdoList.Checked = True
        CallPrivate(trend, "btnClipBoard_Click", trend.btnClipBoard, EventArgs.Empty)
        AssertQuiet()
        Assert.Contains(vbTab & SERIAL, Clipboard.GetText())
        ' The graph is drawn onto a bitmap and copied without error; Mono's X11 clipboard has no
        ' bitmap format, so the image cannot be read back here.
        trend.rdoGraph.Checked = True
        CallPrivate(trend, "btnClipBoard_Click", trend.btnClipBoard, EventArgs.Empty)
        AssertQuiet()
    End Sub

    <Fact>
    Public Sub Trend_StackedLayoutsKeepBothPanesInside()
        Dim trend As frmTrend = OpenTrend()
        ' Mono's Splitter keeps its designed height when docked on top (.NET's sets its thickness):
        ' splGraph's designed 4 x 412 filled the panel and pushed the other pane below it.
        CallPrivate(trend, "btnUpDown_Click", trend.btnUpDown, EventArgs.Empty)
        Assert.True(trend.pnlListAndGraph.ClientRectangle.Contains(trend.pnlGraph.Bounds), trend.pnlGraph.Bounds.ToString())
        CallPrivate(trend, "btnDownUp_Click", trend.btnDownUp, EventArgs.Empty)
        Assert.True(trend.pnlListAndGraph.ClientRectangle.Contains(trend.pnlList.Bounds), trend.pnlList.Bounds.ToString())
    End Sub

#End Region

#Region "Helpers"

    Private Function OpenTrend(Optional ByVal setup As Action = Nothing) As frmTrend
        LogTestEnv.InsertLogHead(1, "IV0001", 1, LOG_DATE, SAMPLES)
        If setup IsNot Nothing Then setup()
        LogTestEnv.WriteTrendFile(SERIAL, FOLDER, "IV0001", LOG_DATE, SAMPLES)
        Dim frm As frmLog = OpenLog()
        SelectLeaf(frm, "String061", LOG_DATE)
        frm.lvwHistory.Items(0).Selected = True
        CallPrivate(frm, "lvwHistory_DoubleClick", frm.lvwHistory, EventArgs.Empty)
        Application.DoEvents()
        AssertQuiet()
        For Each f As Form In Application.OpenForms
            If TypeOf f Is frmTrend Then m_Forms.Add(f) : Return DirectCast(f, frmTrend)
        Next
        Throw New Xunit.Sdk.XunitException("no trend window")
    End Function

    Private Shared Function NewOutputPath(ByVal ext As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(g_Setting.DataLocation), "out." & ext)
    End Function

    ''' <summary>
    ''' Fills a save dialog (under Mono a Form with a file name box and a Save button) with path
    ''' and accepts it.
    ''' </summary>
    Private Shared Function AcceptSaveDialog(ByVal path As String) As Func(Of Form, Boolean)
        Return Function(f As Form)
                   Dim box As ComboBox = Nothing
                   Dim save As Button = Nothing
                   Dim todo As New Stack(Of Control)
                   todo.Push(f)
                   Do While todo.Count > 0
                       Dim c As Control = todo.Pop()
                       If TypeOf c Is ComboBox AndAlso c.Text.StartsWith("Sample.") Then box = DirectCast(c, ComboBox)
                       If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Save" Then save = DirectCast(c, Button)
                       For Each child As Control In c.Controls
                           todo.Push(child)
                       Next
                   Loop
                   If box Is Nothing OrElse save Is Nothing Then Return False
                   box.Text = path
                   save.PerformClick()
                   Return True
               End Function
    End Function

    Private Function OpenLog() As frmLog
        g_Setting.frmLog_chkSerialNo = False
        g_Setting.frmLog_chkStationID = False
        g_Setting.frmLog_chkUserID = False
        g_Setting.frmLog_rdbType = True
        Dim frm As New frmLog(frmLog.enumWhereFrom.MAIN)
        m_Forms.Add(frm)
        frm.Show()
        Application.DoEvents()
        AssertQuiet()
        Return frm
    End Function

    ''' <summary>Selects the month leaf under the type node named by message key typeKey.</summary>
    Private Shared Sub SelectLeaf(ByVal frm As frmLog, ByVal typeKey As String, ByVal d As Date)
        Dim typeNode As TreeNode = FindNode(frm.tvwHistory.Nodes, g_ClsAppMessage.GetMessage(typeKey))
        Assert.NotNull(typeNode)
        Dim leaf As TreeNode = FindNode(typeNode.Nodes, Format(d, "yyyy/MM"))
        Assert.NotNull(leaf)
        frm.tvwHistory.SelectedNode = leaf
    End Sub

    Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
        Next
        Return Nothing
    End Function

    Private Shared Function FindItem(ByVal lvw As ListView, ByVal text As String) As ListViewItem
        For Each it As ListViewItem In lvw.Items
            For Each s As ListViewItem.ListViewSubItem In it.SubItems
                If s.Text = text Then Return it
            Next
        Next
        Throw New Xunit.Sdk.XunitException("no list item " & text)
    End Function

    Private Shared Function CountPixels(ByVal bmp As Bitmap, ByVal c As Color, ByVal r As Rectangle) As Integer
        Dim n As Integer = 0
        For x As Integer = Math.Max(0, r.Left) To Math.Min(bmp.Width, r.Right) - 1
            For y As Integer = Math.Max(0, r.Top) To Math.Min(bmp.Height, r.Bottom) - 1
                If bmp.GetPixel(x, y).ToArgb() = c.ToArgb() Then n += 1
            Next
        Next
        Return n
    End Function

    Friend Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Assert.NotNull(m)
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw New Xunit.Sdk.XunitException(name & " threw: " & ex.InnerException.ToString())
        End Try
    End Function

    Private Shared Function GetPrivate(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Private Shared Sub SetPrivate(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

#End Region

End Class

''' <summary>
''' Closes any modal window (a message box or dialog) that a code path under test opens, records
''' its text, and so turns it into a test failure instead of a hang. OnModal may handle a dialog
''' the test expects.
''' </summary>
Friend Class ModalGuard
    Implements IDisposable

    Private WithEvents m_Timer As New System.Windows.Forms.Timer With {.Interval = 100}
    Public ReadOnly Closed As New List(Of String)
    Public OnModal As Func(Of Form, Boolean)

    Public Sub New()
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        For Each f As Form In New ArrayList(Application.OpenForms)
            If Not f.Modal OrElse f.IsDisposed Then Continue For
            If OnModal IsNot Nothing AndAlso OnModal(f) Then Continue For
            Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Closed.Add(f.GetType().Name & " [" & f.Text & "] " & If(fi Is Nothing, "", CStr(fi.GetValue(f))))
            f.Close()
        Next
    End Sub

    Public Sub AssertNone()
        Application.DoEvents()
        If Closed.Count > 0 Then
            Dim log As String = LogTestEnv.AppLogText()
            Throw New Xunit.Sdk.XunitException("modal window(s) shown: " & String.Join(" | ", Closed) & vbLf & log)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Stop()
        m_Timer.Dispose()
    End Sub
End Class

''' <summary>
''' The program's globals for the log windows, and a fresh log database per test.
''' </summary>
Friend Module LogTestEnv

    Private m_Dir As String
    Private m_AppLogPath As String

    ''' <summary>
    ''' Sets the globals once: log, messages, helpers, settings (from the shipped SDMSys.mdb) and
    ''' the certificate counter row.
    ''' </summary>
    Private Sub Init()
        If m_Dir IsNot Nothing Then Exit Sub
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "DockingE2.LogTests." & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)

        If g_AppLog Is Nothing Then g_AppLog = New AppLog
        m_AppLogPath = IO.Path.Combine(dir, "app.log")
        g_AppLog.Open(m_AppLogPath, 2)
        If g_ClsAppMessage Is Nothing Then g_ClsAppMessage = New AppMessage
        If g_ClsStringHandler Is Nothing Then g_ClsStringHandler = New StringHandler
        If g_ClsOther Is Nothing Then g_ClsOther = New Other

        UseShippedSystemDb(dir)
        ' The certificate number needs the CERTIFICATE_COUNT row beside the station's GUID.
        Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
        Try
            If CInt(sys.SelectSqlScalar("SELECT COUNT(*) FROM M_RIGHTUSE WHERE [OBJECT] = 'CERTIFICATE_COUNT'")) = 0 Then
                sys.ExecuteSql("INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CERTIFICATE_COUNT', '0')")
            End If
        Finally
            sys.Disconnect()
        End Try
        ' Save as CSV reads the Windows list separator, a key Mono's registry lacks.
        If Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SDECIMAL) Is Nothing Then Microsoft.Win32.Registry.CurrentUser.CreateSubKey(SDECIMAL).SetValue("sList", ",")
        If g_CertificateGUID = "" Then g_CertificateGUID = Guid.NewGuid().ToString()

        If g_Setting Is Nothing Then
            g_Setting = New Setting(IO.Path.Combine(dir, "SDM-E2.ini"))
            g_Setting.ReadSetting()
        End If
        ' frmLog makes its trend and snapshot windows owned by the main window (not shown here).
        If g_MainForm Is Nothing Then g_MainForm = New frmMain
        m_Dir = dir
    End Sub

    ''' <summary>
    ''' g_SysDataLocation is StartupPath\SDMSys.mdb, and under a test host StartupPath is the
    ''' host's folder. Where no system database is there, a copy of the one shipped beside the
    ''' program is used.
    ''' </summary>
    Private Sub UseShippedSystemDb(ByVal dir As String)
        Dim current As String = g_SysDataLocation.Replace("\", "/")
        If IO.File.Exists(current) AndAlso New IO.FileInfo(current).Length > 4096 Then Exit Sub
        Dim exeDir As String = IO.Path.GetDirectoryName(New Uri(GetType(frmMain).Assembly.CodeBase).LocalPath)
        Dim copy As String = IO.Path.Combine(dir, "SDMSys.mdb")
        IO.File.Copy(IO.Path.Combine(exeDir, "SDMSys.mdb"), copy, True)
        GetType(frmMain).Assembly.GetType("DockingE2.mdlCalibrationStation").GetField("g_SysDataLocation", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(Nothing, copy)
    End Sub

    ''' <summary>
    ''' Makes an empty log database as the program does for a new data file and points the
    ''' settings at it.
    ''' </summary>
    Public Sub NewLogDb()
        Init()
        Dim path As String = IO.Path.Combine(IO.Path.Combine(m_Dir, Guid.NewGuid().ToString("N")), "SDMLog.mdb")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        IO.File.WriteAllBytes(path, New Byte() {})
        CreateConfigDb(path)
        CreateLoggerDb(path)
        AlterLoggerDb(path)
        g_Setting.DataLocation = path
    End Sub

    Public Function AppLogText() As String
        Try
            Using r As New IO.FileStream(m_AppLogPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite), sr As New IO.StreamReader(r)
                Return sr.ReadToEnd()
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            con.ExecuteSql(sql, values)
        Finally
            con.Disconnect()
        End Try
    End Sub

    Public Function Count(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Return CInt(con.SelectSqlScalar(sql, values))
        Finally
            con.Disconnect()
        End Try
    End Function

    Public Function CertificateCount() As Integer
        Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
        Try
            Return CInt(sys.SelectSqlScalar("SELECT ADMIN FROM M_RIGHTUSE WHERE [OBJECT] = 'CERTIFICATE_COUNT'"))
        Finally
            sys.Disconnect()
        End Try
    End Function

    ''' <summary>
    ''' One LOG_HEAD row of an EAGLE2: gas 1 enabled (HC, 0-100 %LEL), gases 2-7 filled but off.
    ''' </summary>
    Public Sub InsertLogHead(ByVal seq As Integer, ByVal names As String, ByVal types As Integer, ByVal dates As Date, ByVal dcount As Integer, Optional ByVal serial As String = "SN0001")
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Dim cols As New List(Of String)
            Dim vals As New List(Of Object)
            Dim add As Action(Of String, Object) = Sub(c As String, v As Object)
                                                       cols.Add(c)
                                                       vals.Add(v)
                                                   End Sub
            add("SEQNO", seq) : add("[NAMES]", names) : add("USERID", "U1") : add("STATIONID", "ST1")
            add("SERIALNO", serial) : add("ROMNUM", 0) : add("TYPES", types) : add("MODEL", "EAGLE2")
            add("LOGNO", seq) : add("DCOUNT", dcount) : add("FOLDERID", "05/24") : add("DATES", dates)
            add("[LAST]", dates.AddSeconds(10 * dcount)) : add("[INTERVAL]", 10) : add("SAMPLING", 10)
            add("LUNCHBREAK", 0) : add("LEL_LO", 0) : add("LEL_HI", 0) : add("PPM_LO", 0) : add("PPM_HI", 0)
            add("VOL_LO", 0) : add("VOL_HI", 0)
            For n As Integer = 1 To 7
                Dim g As String = "GAS" & CStr(n)
                add(g & "NAME", If(n = 1, "HC", "G" & CStr(n))) : add(g & "FULL", 100) : add(g & "DESIT", 1)
                add(g & "ENABLE", n = 1) : add(g & "POINT", 0) : add(g & "UNIT", "%LEL")
                add(g & "AVR", 10) : add(g & "MAX", 20) : add(g & "MIN", 0) : add(g & "WARNING", 10)
                add(g & "ALARM", 50) : add(g & "TWA", 0) : add(g & "STEL", 0)
                add(g & "MAXDATE", dates) : add(g & "MINDATE", dates) : add(g & "RATIO", 0)
                add(g & "_IRHIFS", -101) : add(g & "_IRHICHG", 0) : add(g & "_IRHIPNT", 0) : add(g & "_IRHIUNIT", "")
            Next
            con.ExecuteSql("INSERT INTO LOG_HEAD (" & String.Join(",", cols) & ") VALUES (" & String.Join(",", vals.Select(Function(v) "?")) & ")", vals.ToArray())
        Finally
            con.Disconnect()
        End Try
    End Sub

    Public Sub InsertIntervalEvent(ByVal seq As Integer, ByVal relno As Integer, ByVal d As Date)
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            con.ExecuteSql("INSERT INTO INTERVAL_EVENT (SEQNO, RELNO, DATETIMES, BASEDATE, GAS1EVENT, GAS2EVENT, GAS3EVENT, GAS4EVENT, GAS5EVENT, GAS6EVENT, COMMONDATA) VALUES (?,?,?,?,-101,-101,-101,-101,-101,-101,'')", _
                seq, relno, d, d)
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>One SNAPSHOT row with gas 1 (HC, 0-100 %LEL) enabled.</summary>
    Public Sub InsertSnapshot(ByVal seq As Integer, ByVal relno As Integer, ByVal d As Date, ByVal value As Double)
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Dim sql As String = "INSERT INTO SNAPSHOT (SEQNO, RELNO, USERID, STATIONID, SERIALNO, WRITEDATES, DATES"
            Dim v As String = "?,?,'U1','ST1','SN0001',?,?"
            Dim vals As New List(Of Object) From {seq, relno, d, d}
            For n As Integer = 1 To 5
                Dim g As String = "GAS" & CStr(n)
                sql &= "," & g & "NAME," & g & "FULL," & g & "DESIT," & g & "POINT," & g & "UNIT," & g & "ENABLE," & g & "VAL," & g & "STS"
                v &= ",?,100,1,1,'%LEL',?,?,0"
                vals.AddRange({If(n = 1, "HC", "G" & CStr(n)), n = 1, value})
            Next
            con.ExecuteSql(sql & ") VALUES (" & v & ")", vals.ToArray())
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the trend file of a log where the program looks for it, in modTrendFile's record
    ''' layout (8-byte date, six Singles; a real 0 stored as DUMMY_ZERO): one record every 10 s,
    ''' gas 1 rising from 1 to count %LEL. Returns its path. VB file numbers belong to one
    ''' assembly, so PutData cannot write to a file opened here.
    ''' </summary>
    Public Function WriteTrendFile(ByVal serial As String, ByVal folder As String, ByVal names As String, ByVal start As Date, ByVal count As Integer) As String
        Dim path As String = (g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(serial) & "\" & g_ClsOther.SwitchRL(folder) & "\" & ValideName(names) & ".Dat").Replace("\", "/")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        Using w As New IO.BinaryWriter(IO.File.Create(path))
            For r As Integer = 1 To count
                w.Write(start.AddSeconds(10 * (r - 1)).ToOADate())
                For mode As Integer = 1 To 6
                    w.Write(If(mode = 1, CSng(r), DUMMY_ZERO))
                Next
            Next
        End Using
        Return path
    End Function

    ''' <summary>A graph of count samples of one rising series, laid out as frmTrend does.</summary>
    Public Function MakeGraph(ByVal count As Integer) As General.Graph
        Dim g As New General.Graph
        g.DataMagnification = 100
        ReDim g.DataX(count - 1)
        ReDim g.DataDate(count - 1)
        ReDim g.DataType(count - 1)
        ReDim g.DataSEQNO(count - 1)
        ReDim g.DataXLabel(count - 1)
        Dim pd As New General.Graph.PointData
        g.PointDatas.Add(pd)
        ReDim pd.DataY(count - 1)
        pd.Enable = True
        pd.Caption = "HC"
        pd.Unit = "%LEL"
        pd.FullScale = 100
        pd.DefMinY = -0.001 * 100 * g.DataMagnification
        pd.DefMaxY = 100 * g.DataMagnification
        pd.MinY = pd.DefMinY
        pd.MaxY = pd.DefMaxY
        pd.PosX = 45
        Dim t0 As Date = New Date(2024, 5, 1, 10, 0, 0)
        Dim first As Long = CLng(t0.ToOADate * 10 ^ 8)
        For i As Integer = 0 To count - 1
            g.DataDate(i) = t0.AddSeconds(10 * i)
            g.DataX(i) = g.DataDate(i).ToOADate * 10 ^ 8 - first
            g.DataXLabel(i) = Format(g.DataDate(i), "HH:mm:ss")
            pd.DataY(i) = CSng(i) * g.DataMagnification
        Next
        g.MinX = g.DataX(0)
        g.MaxX = g.DataX(count - 1)
        g.DefMinX = g.MinX
        g.DefMaxX = g.MaxX
        g.MarginLeft = 90
        g.MarginRight = 75
        g.MarginTop = 40
        g.MarginBottom = 40
        g.StrFormatYLabel.Alignment = StringAlignment.Far
        Return g
    End Function

End Module
