' Logging, worker-thread control, panel switching, the result window, keyboard shortcuts, the
' alternating bump/calibration loop and the auto-process due-date checks for the main form. Worker
' threads log through WriteLogList, which posts list updates to the UI thread with BeginInvoke and
' appends to daily files under a shared lock. Each public-facing method whose name lacks the
' trailing underscore marshals to its underscore twin with Invoke when called off the UI thread,
' because the twins touch controls. StopThread_ aborts the auto and command threads and sets
' g_LoadTestInterval to -1, which is also the exit signal for ExecuteAlternately. It then restarts
' the auto-check thread if that thread was running.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Threading
Imports System.Text

Imports DockingE2.General
Imports DockingE2.InlineDatabase
Imports DockingE2.Resource

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Thread Control"

    ''' <summary>
    ''' Entries with logMode 2 are dropped whenever LogListMode is 1. Each entry is shown in the
    ''' list and, when LogListSaveFile is on, written to a file. Any exception, including a thread
    ''' abort, is swallowed, so logging never fails the caller.
    ''' </summary>
    Public Sub WriteLogList(ByVal logMode As Short, ByVal logText As String)

        Dim strMinCurTime As String

        Dim strTime As String
        Dim strLogText As String
        Dim strFileName As String

        Dim fileStream As FileStream
        Dim writer As StreamWriter
        Const cThreadKey = "WriteLogList"
        ' The key is a string constant, so every caller locks the same object and file appends
        ' from different threads cannot interleave. The early Return inside the Try still runs
        ' Finally, so the lock is always released.
        Monitor.Enter(cThreadKey)
        Try
            If logMode = 2 And g_Setting.LogListMode = 1 Then Return

            strMinCurTime = Format(Now, "G")
            strTime = ""
            ' Indentation is two spaces per level above 1: logMode 1 gives no padding, and logMode
            ' 3 gives four spaces after the timestamp.
            strLogText = strMinCurTime & " " & "".PadRight((logMode - 1) * 2) & logText

            ' BeginInvoke queues the list update without waiting, so a worker thread holding the
            ' lock never blocks on the UI thread.
            Me.BeginInvoke(New DelegateStr(AddressOf WriteLogList_), strLogText)

            If g_Setting.LogListSaveFile Then

                ' The "s" format is yyyy-MM-ddTHH:mm:ss; its first ten characters with dashes
                ' removed give yyyyMMdd, so all entries for one day share one SDMyyyyMMdd.log
                ' file.
                strFileName = Application.StartupPath & "\log\SDM" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"

                ' FileMode.Append creates the file if it is absent, but the log folder must
                ' already exist; otherwise the exception is caught below and the entry is lost.
                fileStream = New FileStream(strFileName, FileMode.Append)
                writer = New StreamWriter(fileStream, Encoding.Default)
                writer.WriteLine(strLogText)
                writer.Close()

                ' When g_check is set, each cradle also gets its own per-port command file. That
                ' file receives the unindented text with a time stamp to hundredths of a second.
                If g_check = True Then
                    For I As Integer = 0 To g_Cradles.Count - 1
                        strFileName = Application.StartupPath & "\log\SDM" & g_Cradles(I).PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                        fileStream = New FileStream(strFileName, FileMode.Append)
                        writer = New StreamWriter(fileStream, Encoding.Default)
                        writer.WriteLine(Format(Now, "HH:mm:ss.ff") & " @ " & logText)
                        writer.Close()
                    Next
                End If

            End If
        Catch thx As ThreadAbortException
        Catch ex As Exception
        Finally
            Monitor.Exit(cThreadKey)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread only, reached through BeginInvoke. BeginUpdate and EndUpdate keep the
    ''' add-and-trim from causing two repaints.
    ''' </summary>
    Private Sub WriteLogList_(ByVal logText As String)
        lstLog.BeginUpdate()
        Dim intIndex As Integer = lstLog.Items.Add(logText)
        If mniAutoScroll.Checked = True Then
            lstLog.SelectedIndex = intIndex
        End If
        ' One oldest row is removed per added row, so once the list passes LogListRows its length
        ' stays constant.
        If lstLog.Items.Count > g_Setting.LogListRows Then
            lstLog.Items.RemoveAt(0)
        End If
        lstLog.EndUpdate()
    End Sub

    Public Sub StopThread()
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateNone(AddressOf StopThread_))
        Else
            Me.StopThread_()
        End If
    End Sub

    ''' <summary>
    ''' Only threads that are present and not Stopped are aborted, and the flags record which ones
    ''' were. The two flags decide the panel mode and whether the auto-check thread comes back.
    ''' </summary>
    Private Sub StopThread_()
        Dim blnStopCommand As Boolean = False
        Dim blnStopAuto As Boolean = False
        If Not (m_AutoProcThread Is Nothing) AndAlso m_AutoProcThread.ThreadState <> ThreadState.Stopped Then
            m_AutoProcThread.Abort()
            blnStopAuto = True
        End If
        If Not (m_CommandThread Is Nothing) AndAlso m_CommandThread.ThreadState <> ThreadState.Stopped Then
            m_CommandThread.Abort()
            blnStopCommand = True
        End If
        ' A negative interval is the condition ExecuteAlternately checks after each cycle to leave
        ' its loop.
        g_LoadTestInterval = -1
        pnlCommand.BackColor = SystemColors.Control
        pnlCancel.BackColor = SystemColors.Control
        Me.SetPortSignal = False
        ' Mode -1 leaves the command panel visible but disabled instead of usable.
        If blnStopCommand = True Then
            Me.CommandEnable(-1)
        End If
        Me.Status = EnumStatus.CANCEL
        ' A new Thread object is built because an aborted thread cannot be started again.
        ' IsBackground keeps it from holding the process open at exit.
        If blnStopAuto = True Then
            m_AutoProcThread = New Thread(New ThreadStart(AddressOf AutoProcessCheck))
            m_AutoProcThread.IsBackground = True
            m_AutoProcThread.Name = "AutoProcessCheck"
            m_AutoProcThread.Start()
        End If
    End Sub

    Friend Sub CommandEnable(ByVal type As Short)
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf CommandEnable_), type)
        Else
            CommandEnable_(type)
        End If
    End Sub

    ''' <summary>
    ''' Mode 0 shows a usable command panel and hides cancel. Mode 1 is the reverse. Mode -1 shows
    ''' the command panel disabled, and mode -2 shows the cancel panel disabled. Any other value
    ''' leaves both panels unchanged.
    ''' </summary>
    Private Sub CommandEnable_(ByVal type As Short)
        If type = 0 Then
            pnlCancel.Visible = False
            pnlCancel.Enabled = False
            pnlCommand.Visible = True
            pnlCommand.Enabled = True
        ElseIf type = 1 Then
            pnlCancel.Visible = True
            pnlCancel.Enabled = True
            pnlCommand.Visible = False
            pnlCommand.Enabled = False
        ElseIf type = -1 Then  ' polling stop
            pnlCancel.Visible = False
            pnlCancel.Enabled = False
            pnlCommand.Visible = True
            pnlCommand.Enabled = False
        ElseIf type = -2 Then  ' polling stop
            pnlCancel.Visible = True
            pnlCancel.Enabled = False
            pnlCommand.Visible = False
            pnlCommand.Enabled = False
        End If
    End Sub

    Private Sub StatusButtonText(ByVal type As Short)
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf StatusButtonText_), type)
        Else
            StatusButtonText_(type)
        End If
    End Sub

    ''' <summary>
    ''' The new frmStatus is created only to supply the type for the lookup. If no status form is
    ''' already owned, nothing changes. Type 1 selects String100, type 2 selects String102, and
    ''' anything else selects String099. Refresh repaints the button at once.
    ''' </summary>
    Private Sub StatusButtonText_(ByVal type As Short)
        Dim fsStatus As New frmStatus
        Dim frmChild As frmStatus = g_ClsOther.GetOwnedFormByType(Me, fsStatus.GetType)

        Dim strBtnText As String
        If Not frmChild Is Nothing Then
            fsStatus.Dispose() : fsStatus = Nothing
            If type = 1 Then
                strBtnText = g_ClsAppMessage.GetMessage("String100")
            ElseIf type = 2 Then
                strBtnText = g_ClsAppMessage.GetMessage("String102")
            Else
                strBtnText = g_ClsAppMessage.GetMessage("String099")
            End If
            frmChild.btnOK.Text = strBtnText
            frmChild.Refresh()
        End If
    End Sub

    Private Sub CloseResult()
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateNone(AddressOf CloseResult_))
        Else
            CloseResult_()
        End If
    End Sub

    ''' <summary>
    ''' Closes an open status form by running its OK handler directly with null arguments. If no
    ''' status form is open, nothing happens.
    ''' </summary>
    Private Sub CloseResult_()
        Dim fsStatus As New frmStatus
        Dim frmChild As frmStatus = g_ClsOther.GetOwnedFormByType(Me, fsStatus.GetType)
        If Not frmChild Is Nothing Then
            fsStatus.Dispose() : fsStatus = Nothing
            frmChild.btnOK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub ShowResult(ByVal Value As Short)
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf ShowResult_), Value)
        Else
            ShowResult_(Value)
        End If
    End Sub

    ''' <summary>
    ''' An existing status form is reused and restored if minimized; otherwise the new one is owned
    ''' and shown. In both cases the command panel is then set to mode -1 and the main form's
    ''' minimize box is turned off.
    ''' </summary>
    Private Sub ShowResult_(ByVal Value As Short)
        Dim fsStatus As New frmStatus
        Dim fsChild As frmStatus = g_ClsOther.GetOwnedFormByType(Me, fsStatus.GetType)
        If fsChild Is Nothing Then
            Me.AddOwnedForm(fsStatus)
            fsStatus.Show()
            fsStatus.RefreshResult(Value)
        Else
            fsStatus.Dispose() : fsStatus = Nothing
            fsChild.Visible = True
            If fsChild.WindowState = FormWindowState.Minimized Then fsChild.WindowState = FormWindowState.Normal
            fsChild.Show()
            fsChild.RefreshResult(Value)
        End If
        Me.CommandEnable(-1)
        Me.MinimizeBox = False
    End Sub

#End Region

    ''' <summary>
    ''' The If/ElseIf order decides which combination wins. Because Ctrl+Shift+D is tested before
    ''' Ctrl+D, the plain Ctrl+D branch only fires without Shift. In expressions such as e.Alt And
    ''' e.KeyCode = Keys.O, the comparison binds before And.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then
            Me.RefreshDeviceList()
        ElseIf e.KeyCode = Keys.F1 Then
            Dim CurTime As Date = Now()
            Dim intRet As Integer
            Try
                For I As Integer = 0 To g_Cradles.Count - 1
                    Dim dev As BaseDevice = g_Cradles(I).Device
                    If Not dev Is Nothing Then
                        ' Each connected device writes a part of its flash memory into
                        ' log\<name>_<model>.DAT. All devices share one timestamp, and any
                        ' exception stops the remaining devices silently.
                        Dim strFldr As String = Application.StartupPath & "\log\" & ValideName(dev.SerialNo) & "_" & dev.Model & ".DAT"
                        intRet = dev.FlashMemoryPartRead(strFldr, dev.Cradle.SerialNumber.Read, CurTime)
                    End If
                Next
            Catch ex As Exception
            End Try
        ElseIf e.KeyCode = Keys.Delete Then
            Me.DeleteDevice()
        ElseIf e.KeyCode = Keys.F12 Then
            ' Compaction is allowed only in STANDBY or POLLING_STOPPED, and only when checkStatus
            ' returns False for the Download status. PollingEnable(False) must return 0 before the
            ' database is compacted; polling is then re-enabled.
            If Me.Status <> EnumStatus.STANDBY And Me.Status <> EnumStatus.POLLING_STOPPED Then Exit Sub
            If checkStatus(BaseDevice.EnumStatus.Download) = True Then Exit Sub

            If PollingEnable(False) <> 0 Then Exit Sub
            Cursor.Current = Cursors.WaitCursor
            g_ClsOther.CompactMDB(g_Setting.DataLocation, "")
            Cursor.Current = Cursors.Default
            PollingEnable(True)
        ElseIf e.Alt And e.KeyCode = Keys.O Then
            ShowDeviceForm(True)
        ElseIf e.Alt And e.KeyCode = Keys.E Then
            mniEdit_Click(sender, e)
        ElseIf e.Alt And e.KeyCode = Keys.D Then
            mniDownload_Click(sender, e)
        ElseIf e.Alt And e.KeyCode = Keys.C Then
            mniClearLogs_Click(sender, e)
        ElseIf e.Alt And e.KeyCode = Keys.R Then
            For I As Integer = 0 To lvwDevice.Items.Count - 1
                lvwDevice.Items(I).BackColor = Color.LightGreen
            Next
        ElseIf e.Alt And e.KeyCode = Keys.B Then
            For I As Integer = 0 To lvwDevice.Items.Count - 1
                lvwDevice.Items(I).BackColor = Color.BlanchedAlmond
            Next
        ElseIf e.Alt And e.KeyCode = Keys.P Then
            mniPowerOff_Click(sender, e)
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.A Then
            ' StopThread sets Status to CANCEL. This loop then pumps messages every 100 ms and
            ' ends only when Status becomes STANDBY.
            Me.StopThread()
            Do Until g_MainForm.Status = EnumStatus.STANDBY
                Thread.Sleep(100)
                Application.DoEvents()
            Loop
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.D Then
            g_AppLog.Mode = AppLog.EnumLogMode.DEBUG
            g_Setting.LogListMode = 2
            Me.WriteLogList(2, "Debug Mode")
        ElseIf e.Control And e.KeyCode = Keys.D Then
            g_AppLog.Mode = AppLog.EnumLogMode.DEBUG
            g_Setting.LogListMode = 1
            Me.WriteLogList(1, "Debug Log")
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.Q Then
            StopThread()
            Do Until g_MainForm.Status = frmMain.EnumStatus.STANDBY
                Thread.Sleep(100)
                Application.DoEvents()
            Loop

            ' After the same wait, the current density is read once from each cradle's device and
            ' discarded, with "Force DN Check" logged per cradle.
            Dim I As Integer = 0
            Do While I <= g_Cradles.Count - 1
                Try
                    WriteLogList(2, "Force DN Check")
                    Dim dev As BaseDevice = g_Cradles(I).Device
                    If Not dev Is Nothing Then
                        Dim density As Integer = dev.NowDensityValueRead
                    End If
                Finally
                    I += 1
                End Try
            Loop
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.R Then
            ' The message is written before LogListMode becomes 1, so it shows only if the mode
            ' was not already 1.
            lstLog.Items.Clear()
            WriteLogList(2, "Release Mode")
            g_AppLog.Mode = AppLog.EnumLogMode.RELEASE
            g_Setting.LogListMode = 1
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.N Then
            ' LogListMode stays 2 here, so mode-2 entries keep appearing while the application log
            ' switches to RELEASE.
            lstLog.Items.Clear()
            WriteLogList(2, "(Release Mode)")
            g_AppLog.Mode = AppLog.EnumLogMode.RELEASE
            g_Setting.LogListMode = 2
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.P Then
            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
                WriteLogList(2, "Polling Enabled")
            End If
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.S Then
            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
                WriteLogList(2, "Polling Disabled")
            End If
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.C Then
            ' Opens the result window directly, with SingleCal here or 0 under Ctrl+Shift+T.
            ShowResult(BaseDevice.EnumTimeZone.SingleCal)
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.T Then
            ShowResult(0)
        ElseIf (e.Shift And e.Control) And e.KeyCode = Keys.L Then
            Try
                Cursor.Current = Cursors.WaitCursor
                ' If a waiting form is already open it is activated and the handler exits.
                ' Otherwise the handler pumps messages every 10 ms until polling is paused, then
                ' opens or restores the debug form. Polling is not re-enabled here.
                Dim fsWaiting As New frmWaiting
                Dim frmChild As Form = g_ClsOther.GetOwnedFormByType(Me, fsWaiting.GetType)
                If frmChild Is Nothing Then
                    Me.AddOwnedForm(fsWaiting)
                    fsWaiting.Show()
                Else
                    fsWaiting.Dispose() : fsWaiting = Nothing
                    frmChild.Activate()
                    Exit Sub
                End If
                Do While PollingEnable(False) <> 0
                    Thread.Sleep(10)
                    Application.DoEvents()
                Loop
                fsWaiting.Dispose() : fsWaiting = Nothing

                Dim fsDebug As New frmDebug
                frmChild = g_ClsOther.GetOwnedFormByType(Me, fsDebug.GetType)
                If frmChild Is Nothing Then
                    Me.AddOwnedForm(fsDebug)
                    fsDebug.Show()
                Else
                    fsDebug.Dispose() : fsDebug = Nothing
                    frmChild.Visible = True
                    If frmChild.WindowState = FormWindowState.Minimized Then
                        frmChild.WindowState = FormWindowState.Normal
                    Else
                        frmChild.Activate()
                    End If
                End If
            Catch Ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Ex.Message & vbNewLine & Ex.StackTrace)
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs on m_CommandThread. A thread name containing "FromCal" makes intLoop start at 1, and
    ''' odd counts run calibration while even counts run bump. The first run starts at once because
    ''' CurTime equals Now. Later runs start when g_LoadTestInterval seconds have passed, checked
    ''' once per second. Example: interval 600 and a FromCal name give calibration at 0 s, bump at
    ''' 600 s, then calibration. The exit test follows the first run, so a negative interval still
    ''' allows one cycle.
    ''' </summary>
    Private Sub ExecuteAlternately()
        Dim CurTime As Date = Now()
        Dim blnFirst As Boolean = True
        Dim intLoop As Integer
        Try
            If InStr(m_CommandThread.Name, "FromCal") > 0 Then
                intLoop = 1
            Else
                intLoop = 0
            End If

            Do While True
                If Now >= CurTime Then
                    blnFirst = True
                    If intLoop Mod 2 = 1 Then
                        StartCalibrationProcess()
                    Else
                        StartBumpProcess(False, False)
                    End If
                    CurTime = Now.AddSeconds(g_LoadTestInterval)
                    intLoop += 1
                End If
                If g_LoadTestInterval < 0 Then Exit Do
                If blnFirst = True Then
                    blnFirst = False
                    For J As Integer = 1 To m_selectedDeviceIDAry.Count
                        Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(CType(m_selectedDeviceIDAry(J - 1), String))
                        If Not dev Is Nothing Then
                            ' intLoop was already incremented, so its parity names the next
                            ' process. After a calibration run leaves intLoop even, the selected
                            ' devices are marked BumpStandby.
                            If intLoop Mod 2 = 1 Then
                                dev.Status = BaseDevice.EnumStatus.CalibrationStandby
                            Else
                                dev.Status = BaseDevice.EnumStatus.BumpStandby
                            End If
                        End If
                    Next
                    RefreshDeviceListStatus()
                End If
                Thread.Sleep(1000)
            Loop
        Catch thx As ThreadAbortException
        Catch ex As Exception
            ' A thread abort from StopThread_ ends the loop without a message. Any other error is
            ' logged and shown in a message box raised from this worker thread.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

#Region "m_AutoProcThread"
    ''' <summary>
    ''' The bump interval comes from the device when BumpFunc reads 1, and from the global setting
    ''' otherwise. Without a recorded bump date (LeastBumpDate returns 1/1/1900), the last
    ''' calibration date plus the global interval is used instead. A due bump sets BumpStandby,
    ''' schedules m_AutoProcessTime, blinks the bump LED orange and returns, skipping the
    ''' calibration check. Example: a bump 10 days ago with a 7-day interval is due.
    ''' </summary>
    Friend Sub CheckBumpAndCalibrationDate(ByVal dev As BaseDevice)
        Dim clsOleDB As OleDbCon = Nothing
        Try
            Dim intLedRet As Integer

            Dim intInterval As Integer
            If dev.BumpFunc.Read = 1 Then
                intInterval = dev.BumpInterval.Read
            Else
                intInterval = g_Setting.BumpTestInterval
            End If

            ' Status is reset first, so a device with nothing due ends in Standby.
            dev.Status = BaseDevice.EnumStatus.Standby

            Dim dBumpDate As Date = LeastBumpDate(dev.SerialNo)
            If dBumpDate <> #1/1/1900# Then
                If g_Setting.AutoBumpTest = True AndAlso dev.AutoBumpProcDone = False AndAlso Now > dBumpDate.AddDays(intInterval) Then
                    m_AutoProcessTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                    dev.Status = BaseDevice.EnumStatus.BumpStandby
                    intLedRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                    Return
                End If
            Else
                Dim dCalDate As Date = LeastCalDate(dev.SerialNo)
                If g_Setting.AutoBumpTest = True AndAlso dev.AutoBumpProcDone = False AndAlso Now > dCalDate.AddDays(g_Setting.BumpTestInterval) Then
                    m_AutoProcessTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                    dev.Status = BaseDevice.EnumStatus.BumpStandby
                    intLedRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                    Return
                End If
            End If
            CheckCalibrationDate(dev, True)
        Catch thx As ThreadAbortException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Calibration is due when the last calibration date plus the device's CalibrationInterval has
    ''' passed, or when AutoCalibrationEveryTime is set. Auto calibration must be on, not yet done
    ''' for this device, and forAuto must be True. LeastCalDate is called outside the Try. A caught
    ''' ThreadAbortException is still rethrown by the runtime at the end of the catch block.
    ''' </summary>
    Private Sub CheckCalibrationDate(ByVal dev As BaseDevice, ByVal forAuto As Boolean)
        Dim dCalDate As Date = LeastCalDate(dev.SerialNo)

        Try
            Dim intLedRet As Integer
            If g_Setting.AutoCalibration = True AndAlso dev.AutoCalProcDone = False AndAlso (Now > dCalDate.AddDays(dev.CalibrationInterval.Read) OrElse g_Setting.AutoCalibrationEveryTime = True) AndAlso forAuto = True Then
                m_AutoProcessTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoProcess)
                dev.Status = BaseDevice.EnumStatus.CalibrationStandby
                intLedRet = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
            End If
        Catch thx As ThreadAbortException
        Finally

        End Try
    End Sub

#End Region

End Class
