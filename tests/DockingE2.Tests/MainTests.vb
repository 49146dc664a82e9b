Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports DockingE2
Imports DockingE2.General

''' <summary>
''' The main window's own jobs, driven through its handlers as the running program joins them:
''' start-up, the device list and its views, the connected-only filter, sorting, the clock, cancel,
''' and the password and purge dialogs. Run under xvfb-run with MONO_IOMAP=all.
''' </summary>
<Collection("DockingE2 globals")>
Public Class MainTests
    Implements IDisposable

    Private ReadOnly m_Guard As New ModalGuard
    Private ReadOnly m_OldMain As frmMain
    Private m_Main As frmMain

    Public Sub New()
        MainTestEnv.Init()
        m_OldMain = g_MainForm
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Main IsNot Nothing AndAlso Not m_Main.IsDisposed Then
            ' The result and log windows go with it.
            For Each owned As Form In m_Main.OwnedForms
                owned.Dispose()
            Next
            m_Main.Close()
            m_Main.Dispose()
        End If
        g_LoadTestInterval = -1
        g_MainForm = m_OldMain
        m_Guard.Dispose()
    End Sub

#Region "Helpers"

    ''' <summary>Opens the main window as Main does (Load runs) and makes it g_MainForm.</summary>
    Private Function ShowMain() As frmMain
        m_Main = New frmMain
        g_MainForm = m_Main
        m_Main.Show()
        Pump(300)
        Return m_Main
    End Function

    Friend Shared Sub Pump(ByVal ms As Integer)
        Dim until As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop While Now < until
    End Sub

    Friend Shared Function WaitFor(ByVal cond As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If cond() Then Return True
            Thread.Sleep(20)
        Loop While Now < until
        Return cond()
    End Function

    Friend Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Dim mi As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return mi.Invoke(target, args)
    End Function

    Friend Shared Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>
    ''' A detector stored in the log database (IDS and SETUP rows, TYPE -1 as for a device whose
    ''' settings were never read), as the list shows devices that are not docked.
    ''' </summary>
    Friend Shared Sub AddStoredDevice(ByVal id As Integer, ByVal serial As String, ByVal station As String, ByVal loadDate As Date)
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            con.ExecuteSql("INSERT INTO IDS (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE, TREND_CYCLE, CRADLE_SERIALNO) VALUES (" & _
                "?, -1, 'EAGLE2', ?, 0, 0, ?, 'USER', ?, ?, 0, 'CR0001')", id, serial, station, loadDate, loadDate)
            con.ExecuteSql("INSERT INTO SETUP (ID) VALUES (?)", id)
        Finally
            con.Disconnect()
        End Try
    End Sub

    Private Shared Function Serials(ByVal f As frmMain) As List(Of String)
        Dim l As New List(Of String)
        For Each item As ListViewItem In f.lvwDevice.Items
            l.Add(item.SubItems(f.chdSerialNo.Index).Text)
        Next
        Return l
    End Function

    Private Sub AddThreeDevices()
        AddStoredDevice(1, "SN-B", "ST2", New Date(2024, 3, 1, 9, 0, 0))
        AddStoredDevice(2, "SN-C", "ST1", New Date(2024, 3, 2, 9, 0, 0))
        AddStoredDevice(3, "SN-A", "ST3", New Date(2024, 3, 3, 9, 0, 0))
    End Sub

#End Region

    <Fact>
    Public Sub Load_PreparesWindowFromSettingsAndStartsThreads()
        g_Setting.CanBumpTest = True
        g_Setting.CanCalibration = False
        Dim f As frmMain
        Try
            f = ShowMain()
        Finally
            g_Setting.CanCalibration = True
        End Try

        Assert.Equal(frmMain.EnumStatus.STANDBY, f.Status)
        ' CommandEnable(0): commands shown and enabled, cancel hidden.
        Assert.True(f.pnlCommand.Visible)
        Assert.True(f.pnlCommand.Enabled)
        Assert.False(f.pnlCancel.Visible)
        Assert.True(f.btnConfig.Enabled)
        ' As frmConfig.ApplySetting: auto needs both rights.
        Assert.True(f.btnBump.Enabled)
        Assert.False(f.btnCalibration.Enabled)
        Assert.False(f.chkAuto.Enabled)
        Assert.True(g_EnableComCheck)
        Assert.True(f.tmrStatusTime.Enabled)
        Assert.True(CType(GetField(f, "m_COMCheckThread"), Thread).IsAlive)
        Assert.True(CType(GetField(f, "m_AutoProcThread"), Thread).IsAlive)

        ' Closing stops both threads.
        Dim comCheck As Thread = CType(GetField(f, "m_COMCheckThread"), Thread)
        Dim autoProc As Thread = CType(GetField(f, "m_AutoProcThread"), Thread)
        CallPrivate(f, "btnExit_Click", f.btnExit, EventArgs.Empty)
        Assert.True(WaitFor(Function() Not comCheck.IsAlive AndAlso Not autoProc.IsAlive, 10))
        Assert.False(g_EnableComCheck)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub List_ShowsStoredDevicesAndSwitchesViews()
        AddThreeDevices()
        Dim f As frmMain = ShowMain()

        Assert.Equal(3, f.lvwDevice.Items.Count)
        Assert.Contains("SN-A", Serials(f))
        Assert.Equal("----", f.lvwDevice.Items(0).SubItems(f.chdCOMM.Index).Text)
        ' Details is the view Load and every finished run choose.
        Assert.True(f.rdoDetails.Checked)
        Assert.Equal(View.Details, f.lvwDevice.View)

        f.rdoLargeIcon.Checked = True
        Assert.Equal(View.LargeIcon, f.lvwDevice.View)
        f.rdoDetails.Checked = True
        Assert.Equal(View.Details, f.lvwDevice.View)

        ' F5 rebuilds the list from the database.
        AddStoredDevice(4, "SN-D", "ST4", New Date(2024, 3, 4, 9, 0, 0))
        CallPrivate(f, "frmMain_KeyDown", f, New KeyEventArgs(Keys.F5))
        Assert.Equal(4, f.lvwDevice.Items.Count)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub ConnectedOnly_HidesDevicesNotDocked()
        AddThreeDevices()
        Dim f As frmMain = ShowMain()
        Assert.Equal(3, f.lvwDevice.Items.Count)

        ' No cradle holds any of them.
        f.chkConnectedDevice.Checked = True
        Assert.Equal(0, f.lvwDevice.Items.Count)

        f.chkConnectedDevice.Checked = False
        Assert.Equal(3, f.lvwDevice.Items.Count)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub ColumnClick_SortsAscendingThenDescending()
        AddThreeDevices()
        Dim f As frmMain = ShowMain()
        Dim onColumnClick As MethodInfo = GetType(ListView).GetMethod("OnColumnClick", BindingFlags.Instance Or BindingFlags.NonPublic)

        onColumnClick.Invoke(f.lvwDevice, New Object() {New ColumnClickEventArgs(f.chdSerialNo.Index)})
        Assert.Equal(New List(Of String) From {"SN-A", "SN-B", "SN-C"}, Serials(f))

        onColumnClick.Invoke(f.lvwDevice, New Object() {New ColumnClickEventArgs(f.chdSerialNo.Index)})
        Assert.Equal(New List(Of String) From {"SN-C", "SN-B", "SN-A"}, Serials(f))

        ' Another column starts ascending again: station ST1, ST2, ST3.
        onColumnClick.Invoke(f.lvwDevice, New Object() {New ColumnClickEventArgs(f.chdStationID.Index)})
        Assert.Equal(New List(Of String) From {"SN-C", "SN-B", "SN-A"}, Serials(f))
        onColumnClick.Invoke(f.lvwDevice, New Object() {New ColumnClickEventArgs(f.chdStationID.Index)})
        Assert.Equal(New List(Of String) From {"SN-A", "SN-B", "SN-C"}, Serials(f))

        ' The sort holds across a rebuild of the list.
        f.RefreshDeviceList()
        Assert.Equal(New List(Of String) From {"SN-A", "SN-B", "SN-C"}, Serials(f))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub SelectingRow_EnablesOnlyWhatAStoredDeviceAllows()
        AddThreeDevices()
        Dim f As frmMain = ShowMain()

        f.lvwDevice.Items(0).Selected = True
        Pump(100)
        ' Open works for a stored device; the instrument commands need a docked one.
        Assert.True(f.mniOpen.Enabled)
        Assert.False(f.mniEdit.Enabled)
        Assert.False(f.mniDownload.Enabled)

        f.lvwDevice.Items(0).Selected = False
        Pump(100)
        Assert.False(f.mniOpen.Enabled)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub Clock_ShowsCurrentTime()
        Dim f As frmMain = ShowMain()
        Assert.True(WaitFor(Function() f.lblDateTime.Text <> "", 5))
        Dim shown As Date = CDate(f.lblDateTime.Text)
        Assert.InRange(Math.Abs(Now.Subtract(shown).TotalSeconds), 0, 5)
        ' Date and time both fit the box at the window's font.
        Assert.InRange(TextRenderer.MeasureText(f.lblDateTime.Text, f.lblDateTime.Font).Width, 0, f.lblDateTime.ClientSize.Width)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub LogDoubleClick_ShowsWholeLineAsToolTip()
        Dim f As frmMain = ShowMain()
        Dim line As String = "a long line " & New String("x"c, 300)
        f.WriteLogList(1, line)
        Assert.True(WaitFor(Function() f.lstLog.Items.Count > 0, 5))
        f.lstLog.SelectedIndex = f.lstLog.Items.Count - 1
        CallPrivate(f, "lstLog_DoubleClick", f.lstLog, EventArgs.Empty)
        Assert.EndsWith(line, f.ttpMain.GetToolTip(f.lstLog))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub Cancel_StopsRunningBumpLoopAndReturnsToStandby()
        Dim f As frmMain = ShowMain()
        ' A manual bump loop that repeats at once (no device is waiting, so each run ends at
        ' once), started as ManualBump starts it.
        g_LoadTestInterval = 0
        Dim mi As MethodInfo = GetType(frmMain).GetMethod("ExecuteManualBump", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim t As New Thread(Sub() mi.Invoke(f, Nothing))
        t.IsBackground = True
        t.Name = "ExecuteManualBump"
        GetType(frmMain).GetField("m_CommandThread", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, t)
        t.Start()
        Pump(1500)
        Assert.True(t.IsAlive)

        CallPrivate(f, "btnCancel_Click", f.btnCancel, EventArgs.Empty)
        Assert.True(WaitFor(Function() Not t.IsAlive, 10))
        ' The negative interval ends the loops; the run's own Finally and the cancel both leave
        ' the window in standby with the commands shown.
        Assert.Equal(-1, g_LoadTestInterval)
        Assert.True(WaitFor(Function() f.Status = frmMain.EnumStatus.STANDBY, 10))
        Pump(300)
        Assert.True(f.pnlCommand.Visible)
        Assert.False(f.pnlCancel.Visible)
        ' The automatic check was restarted.
        Assert.True(CType(GetField(f, "m_AutoProcThread"), Thread).IsAlive)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub Status_KeepsRunningStatesAndMapsCancelToStandby()
        Dim f As frmMain = ShowMain()
        f.Status = frmMain.EnumStatus.BUMP
        Assert.Equal(frmMain.EnumStatus.BUMP, f.Status)
        ' BackProcess_ui picks the running branch from the stored status.
        CallPrivate(f, "BackProcess_ui", CShort(1))
        Assert.True(f.pnlCancel.Visible)
        Assert.False(f.btnConfig.Enabled)
        f.Status = frmMain.EnumStatus.CALIBRATION
        Assert.Equal(frmMain.EnumStatus.CALIBRATION, f.Status)

        f.Status = frmMain.EnumStatus.CANCEL
        Assert.Equal(frmMain.EnumStatus.STANDBY, f.Status)
        CallPrivate(f, "BackProcess_ui", CShort(0))
        Assert.True(f.pnlCommand.Visible)
        Assert.True(f.btnConfig.Enabled)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub Password_WrongKeepsDialogOpenRightClosesWithOK()
        g_Setting.Password = "secret1"
        Dim tries As Integer = 0
        Dim noteSeen As String = Nothing
        m_Guard.OnModal = Function(frm As Form) As Boolean
                              Dim p As frmPassword = TryCast(frm, frmPassword)
                              If p Is Nothing Then Return False
                              tries += 1
                              If tries = 1 Then
                                  p.txtPassword.Text = "wrong"
                                  p.btnOK.PerformClick()
                              ElseIf tries = 2 Then
                                  noteSeen = p.lblMessage.Text
                                  p.txtPassword.Text = "secret1"
                                  p.btnOK.PerformClick()
                              End If
                              Return True
                          End Function
        Dim f As New frmPassword
        Dim r As DialogResult = f.ShowDialog()
        f.Dispose()
        Assert.Equal(DialogResult.OK, r)
        Assert.False(String.IsNullOrEmpty(noteSeen))

        ' Cancel is what the delete paths test for.
        tries = 0
        m_Guard.OnModal = Function(frm As Form) As Boolean
                              Dim p As frmPassword = TryCast(frm, frmPassword)
                              If p Is Nothing Then Return False
                              p.btnCancel.PerformClick()
                              Return True
                          End Function
        f = New frmPassword
        Assert.Equal(DialogResult.Cancel, f.ShowDialog())
        f.Dispose()
        m_Guard.OnModal = Nothing
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub Gas2Purge_NamesLastGasAndAnswersOKOrAbort()
        g_Setting.LastGas = "CH4 50vol%"
        Dim text As String = Nothing
        m_Guard.OnModal = Function(frm As Form) As Boolean
                              If Not TypeOf frm Is frmGas2Purge Then Return False
                              Dim p As frmGas2Purge = DirectCast(frm, frmGas2Purge)
                              text = p.lblMessage.Text
                              p.btnAbort.PerformClick()
                              Return True
                          End Function
        ' The callers use the default instance.
        Assert.Equal(DialogResult.Abort, Global.DockingE2.My.MyProject.Forms.frmGas2Purge.ShowDialog())
        Assert.Contains("CH4 50vol%", text)

        m_Guard.OnModal = Function(frm As Form) As Boolean
                              If Not TypeOf frm Is frmGas2Purge Then Return False
                              DirectCast(frm, frmGas2Purge).btnOK.PerformClick()
                              Return True
                          End Function
        Assert.Equal(DialogResult.OK, Global.DockingE2.My.MyProject.Forms.frmGas2Purge.ShowDialog())
        m_Guard.OnModal = Nothing
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub Config_OpensAsOwnedDialog()
        Dim f As frmMain = ShowMain()
        Dim seen As New List(Of String)
        Dim pollingWhileOpen As Integer = 0
        Dim handled As New HashSet(Of Form)
        m_Guard.OnModal = Function(frm As Form) As Boolean
                              If Not TypeOf frm Is frmConfig Then Return False
                              ' A dialog still loading may ignore the first close; it is asked again
                              ' on the next tick but counted once.
                              If handled.Add(frm) Then
                                  seen.Add("frmConfig owned=" & (frm.Owner Is f))
                                  ' Polling stays refused while the settings are open.
                                  pollingWhileOpen = f.PollingEnable(True)
                                  ' A refresh meanwhile (a detector docked) turns the commands off.
                                  f.RefreshDeviceList()
                              End If
                              CallPrivate(frm, "btnCancel_Click", frm, EventArgs.Empty)
                              Return True
                          End Function
        CallPrivate(f, "btnConfig_Click", f.btnConfig, EventArgs.Empty)
        m_Guard.OnModal = Nothing
        Assert.Equal(New List(Of String) From {"frmConfig owned=True"}, seen)
        Assert.Equal(-1, pollingWhileOpen)
        Assert.Empty(f.OwnedForms)
        Assert.True(f.pnlCommand.Enabled)
        Assert.Equal(0, f.PollingEnable(True))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub ViewLogs_OpensOneLogWindowForAllDevices()
        Dim f As frmMain = ShowMain()
        CallPrivate(f, "btnViewLogs_Click", f.btnViewLogs, EventArgs.Empty)
        Pump(300)
        Dim logs As List(Of frmLog) = f.OwnedForms.OfType(Of frmLog)().ToList()
        Assert.Single(logs)
        Assert.True(logs(0).Visible)
        Assert.Equal(frmLog.enumWhereFrom.MAIN, logs(0).whereFrom)
        ' A second click brings the same window back.
        CallPrivate(f, "btnViewLogs_Click", f.btnViewLogs, EventArgs.Empty)
        Pump(300)
        Assert.Single(f.OwnedForms.OfType(Of frmLog)())
        logs(0).Dispose()
        m_Guard.AssertNone()
    End Sub

    ''' <summary>Answers every message box with OK and records its text.</summary>
    Private Shared Function AnswerBoxesOK(ByVal shown As List(Of String)) As Func(Of Form, Boolean)
        Return Function(frm As Form) As Boolean
                   Dim fi As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                   If fi Is Nothing Then Return False
                   shown.Add(CStr(fi.GetValue(frm)))
                   frm.DialogResult = DialogResult.OK
                   frm.Close()
                   Return True
               End Function
    End Function

    Private Shared Function CountRows(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Return CInt(con.SelectSqlScalar(sql, values))
        Finally
            con.Disconnect()
        End Try
    End Function

    <Fact>
    Public Sub SaveAndClipBoard_WriteTheDeviceList()
        AddThreeDevices()
        Dim f As frmMain = ShowMain()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "DockingE2.MainTests." & Guid.NewGuid().ToString("N") & ".csv")
        ' The save dialog is answered with a file name and its Save button.
        m_Guard.OnModal = DeviceTests.AnswerFileDialog(path, Nothing)
        CallPrivate(f, "btnSave_Click", f.btnSave, EventArgs.Empty)
        m_Guard.OnModal = Nothing
        Assert.True(IO.File.Exists(path))
        Dim csv As String = IO.File.ReadAllText(path)
        IO.File.Delete(path)
        For Each sn As String In {"SN-A", "SN-B", "SN-C"}
            Assert.Contains(sn, csv)
        Next

        CallPrivate(f, "btnClipBoard_Click", f.btnClipBoard, EventArgs.Empty)
        Dim text As String = Clipboard.GetText()
        ' The same rows as the file, tab-separated.
        For Each sn As String In {"SN-A", "SN-B", "SN-C"}
            Assert.Contains(sn & vbTab, text)
        Next
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub DeleteKey_RemovesStoredDataAfterPassword()
        AddThreeDevices()
        g_Setting.Password = "secret1"
        Dim f As frmMain = ShowMain()
        Dim shown As New List(Of String)
        Dim boxes As Func(Of Form, Boolean) = AnswerBoxesOK(shown)
        m_Guard.OnModal = Function(frm As Form) As Boolean
                              Dim p As frmPassword = TryCast(frm, frmPassword)
                              If p Is Nothing Then Return boxes(frm)
                              p.txtPassword.Text = "secret1"
                              p.btnOK.PerformClick()
                              Return True
                          End Function
        For Each item As ListViewItem In f.lvwDevice.Items
            item.Selected = item.SubItems(f.chdSerialNo.Index).Text = "SN-B"
        Next
        CallPrivate(f, "frmMain_KeyDown", f, New KeyEventArgs(Keys.Delete))
        m_Guard.OnModal = Nothing
        Assert.Equal(0, CountRows("SELECT COUNT(*) FROM IDS WHERE SERIALNO = 'SN-B'"))
        Assert.Equal(0, CountRows("SELECT COUNT(*) FROM SETUP WHERE ID = 1"))
        Assert.Equal(2, CountRows("SELECT COUNT(*) FROM IDS"))
        Assert.Equal(2, f.lvwDevice.Items.Count)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub F12_CompactsLogDatabaseAndKeepsItsRows()
        AddThreeDevices()
        Dim f As frmMain = ShowMain()
        Dim file As String = g_Setting.DataLocation.Replace("\", "/")
        Dim before As Date = IO.File.GetLastWriteTime(file)
        Thread.Sleep(1100)
        CallPrivate(f, "frmMain_KeyDown", f, New KeyEventArgs(Keys.F12))
        Assert.True(IO.File.GetLastWriteTime(file) > before)
        Assert.Equal(3, CountRows("SELECT COUNT(*) FROM IDS"))
        ' Polling was given back.
        Assert.Equal(0, f.PollingEnable(True))
        m_Guard.AssertNone()
    End Sub

    ''' <summary>
    ''' The instrument commands of the device menu and keys on an EAGLE2 docked in a stand-in
    ''' cradle: each is confirmed with OK and served by the cradle's polling thread.
    ''' </summary>
    <Fact>
    Public Sub DockedDetector_DownloadClearLogsFlashDumpAndPowerOff()
        Dim saved As New Dictionary(Of String, Object) From {
            {"MaxRetry", CShort(2)}, {"TimeOutA", CSng(2)}, {"InquiryInterval", CShort(1)},
            {"AutoBumpTest", False}, {"AutoCalibration", False}, {"MustReadLogs", False}, {"ClearLogAfterStored", False}}
        For Each key As String In saved.Keys.ToList()
            Dim p As PropertyInfo = GetType(Setting).GetProperty(key)
            Dim value As Object = saved(key)
            saved(key) = p.GetValue(g_Setting, Nothing)
            p.SetValue(g_Setting, value, Nothing)
        Next
        Dim oldCradles As Cradles = g_Cradles
        g_Cradles = New Cradles
        If g_deviceID < 1000 Then g_deviceID = 1000
        ' The ROM number is numeric, as CalibrationTests gives it: the log inserts write it unquoted.
        Dim s As New StandInCradle("M" & Guid.NewGuid().ToString("N").Substring(0, 7).ToUpper(), New String() {"--set", "VP=20001",
            "--flash", IO.Path.Combine(Application.StartupPath, "TwoIntervalLogs.bin"), "--set", "UA=0001,0000,00,0400,00,0000,00,00,00,00,00,00,00,00"})
        Try
            s.Start()
            Dim f As frmMain = ShowMain()
            Dim dev As BaseDevice = Nothing
            Assert.True(WaitFor(Function()
                                    Dim c As BaseCradle = g_Cradles.CradleByPort(s.Port)
                                    If c IsNot Nothing Then dev = c.Device
                                    Return dev IsNot Nothing AndAlso dev.Status = BaseDevice.EnumStatus.Standby AndAlso dev.LCDBacklightTime.Read = 30
                                End Function, 180), "the detector docked" & vbNewLine & LogTestEnv.AppLogText())
            Dim logText As Func(Of String, Boolean) = Function(key As String) f.lstLog.Items.Cast(Of Object)().Any(
                Function(o) o.ToString().Contains(g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage(key), Trim(dev.SerialNo), "", "")))
            ' A command is given once the cradle has finished the last one and polls again: the
            ' polling thread turns polling on early in a download and again at its end, after
            ' the LED writes, so a command given between the two is undone.
            Dim selectRow As Action = Sub()
                                          Assert.True(WaitFor(Function() dev.Cradle.EnablePolling, 30))
                                          Pump(2000)
                                          f.RefreshDeviceList()
                                          For Each item As ListViewItem In f.lvwDevice.Items
                                              item.Selected = item.SubItems(f.chdSerialNo.Index).Text = dev.SerialNo
                                          Next
                                      End Sub
            Dim dat As String = IO.Path.Combine(Application.StartupPath, "log", ValideName(dev.SerialNo) & "_" & dev.Model & ".DAT").Replace("\", "/")
            If IO.File.Exists(dat) Then IO.File.Delete(dat)
            Dim shown As New List(Of String)
            m_Guard.OnModal = AnswerBoxesOK(shown)

            ' Download: the flash is dumped to the .DAT file and read into the log database.
            selectRow()
            CallPrivate(f, "mniDownload_Click", f.mniDownload, EventArgs.Empty)
            Assert.Equal(1, shown.Count)
            Assert.True(WaitFor(Function() logText("Message088") OrElse dev.Status = BaseDevice.EnumStatus.Busy AndAlso Not dev.Downloaded, 240), "download ended" & vbNewLine & LogTestEnv.AppLogText())
            Assert.True(WaitFor(Function() dev.Status = BaseDevice.EnumStatus.Standby, 30))
            Assert.True(logText("Message088"), "download done" & vbNewLine & LogTestEnv.AppLogText())
            Assert.True(IO.File.Exists(dat))
            Assert.Equal(4194304L, New IO.FileInfo(dat).Length)
            ' The flash holds two interval logs of EG2-FLASH (TwoIntervalLogs.bin, made by genflash.py),
            ' past which the write pointer stands, the overwrite flag off: both are stored with trends.
            Assert.Equal(2, CountRows("SELECT COUNT(*) FROM Log_Head WHERE SerialNo = ? AND Types = 1", "EG2-FLASH".PadRight(20)))
            Assert.Equal(2, IO.Directory.GetFiles(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend/EG2-FLASH", "*.Dat", IO.SearchOption.AllDirectories).Length)

            ' Clear logs.
            selectRow()
            CallPrivate(f, "mniClearLogs_Click", f.mniClearLogs, EventArgs.Empty)
            Assert.Equal(2, shown.Count)
            Assert.True(WaitFor(Function() logText("Message096"), 60), "logs cleared" & vbNewLine & String.Join(vbNewLine, f.lstLog.Items.Cast(Of Object)()))

            ' F1: the flash dump of every docked detector.
            IO.File.Delete(dat)
            Assert.True(WaitFor(Function() dev.Status = BaseDevice.EnumStatus.Standby, 30))
            CallPrivate(f, "frmMain_KeyDown", f, New KeyEventArgs(Keys.F1))
            Assert.True(IO.File.Exists(dat))
            IO.File.Delete(dat)

            ' Power off: the detector leaves the list.
            selectRow()
            CallPrivate(f, "mniPowerOff_Click", f.mniPowerOff, EventArgs.Empty)
            Assert.Equal(3, shown.Count)
            Assert.True(WaitFor(Function() logText("Message589"), 60), "powered off" & vbNewLine & LogTestEnv.AppLogText())
            f.RefreshDeviceList()
            Assert.DoesNotContain(dev.SerialNo, Serials(f).Select(Function(x) x.Trim()))
            m_Guard.OnModal = Nothing
            m_Guard.AssertNone()
        Finally
            m_Guard.OnModal = Nothing
            If m_Main IsNot Nothing Then
                m_Main.Close()
                m_Main.Dispose()
            End If
            s.Stop()
            g_Cradles = oldCradles
            For Each kv As KeyValuePair(Of String, Object) In saved
                GetType(Setting).GetProperty(kv.Key).SetValue(g_Setting, kv.Value, Nothing)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Signal_DrawsLampForEachState()
        Using s As New Signal
            s.Size = New Size(20, 20)
            s.FrameWidth = 1
            s.c = Signal.EnumSignal.OFF
            Assert.Equal(Signal.EnumSignal.OFF, s.Signal)
            Using bmp As New Bitmap(20, 20)
                s.DrawToBitmap(bmp, New Rectangle(0, 0, 20, 20))
                Dim off As Color = bmp.GetPixel(10, 10)
                s.Signal = Signal.EnumSignal.GREEN
                s.DrawToBitmap(bmp, New Rectangle(0, 0, 20, 20))
                Dim onColor As Color = bmp.GetPixel(10, 10)
                Assert.NotEqual(off.ToArgb(), onColor.ToArgb())
                Assert.True(onColor.G > onColor.R AndAlso onColor.G > onColor.B)
            End Using
        End Using
    End Sub

End Class

''' <summary>
''' Globals for the main-window and calibration tests on top of LogTestEnv: a fresh log database,
''' a copy of the system database prepared as Main prepares it, the cradle list, no log files
''' written beside the test host, no repeated runs.
''' </summary>
Friend Module MainTestEnv

    Private m_SystemDbCopy As String

    ''' <summary>
    ''' g_SysDataLocation (StartupPath\SDMSys.mdb) is pointed, once per test run, at a copy of the
    ''' system database as it is then, so the tables Main adds never reach the file shipped
    ''' beside the program. Every later test reads and writes that copy.
    ''' </summary>
    Private Sub UseSystemDbCopy()
        If m_SystemDbCopy IsNot Nothing Then Exit Sub
        ' Main makes log\ beside the program at start; the flash dump writes there.
        IO.Directory.CreateDirectory(IO.Path.Combine(Application.StartupPath, "log"))
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "DockingE2.MainTests." & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        m_SystemDbCopy = IO.Path.Combine(dir, "SDMSys.mdb")
        Dim current As String = g_SysDataLocation.Replace("\", "/")
        If Not IO.File.Exists(current) OrElse New IO.FileInfo(current).Length <= 4096 Then
            ' Under a test host StartupPath is the host's folder: the shipped file is beside the program.
            current = IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(frmMain).Assembly.CodeBase).LocalPath), "SDMSys.mdb")
        End If
        IO.File.Copy(current, m_SystemDbCopy)
        GetType(frmMain).Assembly.GetType("DockingE2.mdlCalibrationStation").GetField("g_SysDataLocation", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(Nothing, m_SystemDbCopy)
    End Sub

    ''' <summary>
    ''' The tables Main creates in the system database at every start when they are missing
    ''' (the cradle display order and the standard gases), with Main's own DDL.
    ''' </summary>
    Private Sub PrepareSystemDb()
        Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
        Try
            If sys.chkTable("CRADLE_SNO", "M_CRADLE") = 0 Then
                sys.DDL("CREATE TABLE M_CRADLE (DISPLAY_ORDER INTEGER CONSTRAINT DISPLAY_ORDER PRIMARY KEY,CRADLE_SNO VARCHAR(20));")
            End If
            If sys.chkTable("SOLENOID", "M_STDGAS") = 0 Then
                sys.DDL("CREATE TABLE M_STDGAS (GAS VARCHAR(30) CONSTRAINT GAS PRIMARY KEY,SOLENOID INTEGER);")
            End If
        Finally
            sys.Disconnect()
        End Try
    End Sub

    Public Sub Init()
        UseSystemDbCopy()
        PrepareSystemDb()
        LogTestEnv.NewLogDb()
        If g_Cradles Is Nothing Then g_Cradles = New Cradles
        g_Setting.LogListSaveFile = False
        g_LoadTestInterval = -1
    End Sub

End Module
