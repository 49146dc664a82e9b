Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports DockingE2
Imports DockingE2.General

''' <summary>
''' Calibration and bump test, manual and automatic, on an EAGLE2 in a stand-in SDM-E2 cradle
''' (stubs/Cradle). The main window is opened as Main opens it: its cradle scan finds the stand-in,
''' the cradle's polling docks the detector, and the runs go through frmMain's own threads
''' (ExecuteManualCalibration, ExecuteManualBump, AutoProcessCheck) to the result window and the
''' log database. Run with tests/run (LD_PRELOAD of the modem-line shim, MONO_REGISTRY_PATH).
''' </summary>
<Collection("DockingE2 globals")>
Public Class CalibrationTests
    Implements IDisposable

    Private Const WAIT_CONNECT_SECONDS As Integer = 180
    Private Const WAIT_RUN_SECONDS As Integer = 240

    Private ReadOnly m_Guard As New ModalGuard
    Private ReadOnly m_OldMain As frmMain
    Private ReadOnly m_OldCradles As Cradles
    Private ReadOnly m_StandIns As New List(Of StandInCradle)
    Private ReadOnly m_Saved As New Dictionary(Of String, Object)
    Private m_Main As frmMain

    Public Sub New()
        Assert.True(IO.File.ReadAllText("/proc/self/maps").Contains("modemlines"),
                    "the test process needs LD_PRELOAD=<repo>/stubs/Cradle/bin/modemlines.so (printed by stubs/start --shim)")
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")) Then
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "DockingE2.CalibrationTests." & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(folder)
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", folder)
        End If
        MainTestEnv.Init()
        m_OldMain = g_MainForm
        m_OldCradles = g_Cradles
        g_Cradles = New Cradles()
        If g_deviceID < 1000 Then g_deviceID = 1000

        ' An unanswered command costs TimeOutA x MaxRetry; the stand-in answers at once. The gas
        ' times are short; the air times are at their minimum (15 s). Nothing runs by itself.
        Save("MaxRetry", CShort(2))
        Save("TimeOutA", CSng(2))
        Save("InquiryInterval", CShort(1))
        Save("FlowCheckStartTime", CShort(0))
        Save("ValveOpenTimeAirCalibration", CShort(15))
        Save("ValveOpenTimeAirBumpTest", CShort(15))
        Save("ValveOpenTimeCalibration", "3")
        Save("ValveOpenTimeBumpTest", "3")
        Save("FastBump", True)
        Save("BumpTestThreshold", CShort(50))
        Save("AutoBumpTest", False)
        Save("AutoCalibration", False)
        Save("AutoCalibrationEveryTime", False)
        Save("CalibrationAfterTestFailure", False)
        Save("WaitingTimeForAutoProcess", CShort(1))
        Save("MustReadLogs", False)
        Save("AutoBumpAllGas", True)
        g_LoadTestInterval = -1
        g_SHisDryGasZero = -1
        g_SHisDryGasSpan = -1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Main IsNot Nothing AndAlso Not m_Main.IsDisposed Then
            ' The result and log windows go with it.
            For Each owned As Form In m_Main.OwnedForms
                owned.Dispose()
            Next
            ' Closing stops the threads and the cradles.
            m_Main.Close()
            m_Main.Dispose()
        End If
        For Each s As StandInCradle In m_StandIns
            s.Stop()
        Next
        g_Cradles = m_OldCradles
        g_MainForm = m_OldMain
        g_LoadTestInterval = -1
        For Each kv As KeyValuePair(Of String, Object) In m_Saved
            GetType(Setting).GetProperty(kv.Key).SetValue(g_Setting, kv.Value, Nothing)
        Next
        m_Guard.Dispose()
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' The stand-in detector's sensors O2 (slot 3), H2S (4) and CO (5) named, used (on the
    ''' detector's channels 1, 2 and 3: UG holds each sensor's channel bits), and given the
    ''' calibration gases of its inlets: O2 12.0 vol% and H2S 25.0 ppm in inlet 1 (the mixed
    ''' cylinder, solenoid 2), CO 100 ppm in inlet 2 (a single-gas cylinder, solenoid 3). The ROM
    ''' number is numeric: the history inserts write it into the SQL unquoted.
    ''' </summary>
    Private Shared ReadOnly GasOptions() As String = {
        "--set", "GN=---,---,---,O2 ,H2S,CO ,---,---,---",
        "--set", "UG=0,0,1,2,4,0,0",
        "--set", "SA=0000,0000,0078,00FA,0064,0000,0000",
        "--set", "VP=20001"}

    ''' <summary>Sets a setting for this test and keeps its old value for Dispose.</summary>
    Private Sub Save(ByVal name As String, ByVal value As Object)
        Dim p As PropertyInfo = GetType(Setting).GetProperty(name)
        m_Saved(name) = p.GetValue(g_Setting, Nothing)
        p.SetValue(g_Setting, value, Nothing)
    End Sub

    ''' <summary>
    ''' Plugs in a stand-in cradle with a docked EAGLE2 and opens the main window, whose cradle
    ''' scan finds it.
    ''' </summary>
    Private Function Plug(ByVal options() As String) As StandInCradle
        Dim s As New StandInCradle("C" & Guid.NewGuid().ToString("N").Substring(0, 7).ToUpper(), options)
        m_StandIns.Add(s)
        s.Start()
        m_Main = New frmMain
        g_MainForm = m_Main
        m_Main.Show()
        Return s
    End Function

    ''' <summary>
    ''' Plugs in a stand-in cradle with a docked EAGLE2, opens the main window (its cradle scan
    ''' finds the cradle) and waits until the detector's parameters are read and stored.
    ''' </summary>
    Private Function Dock(ByVal ParamArray options() As String) As BaseDevice
        Dim s As StandInCradle = Plug(options)
        Dim dev As BaseDevice = Nothing
        WaitFor(Function()
                    Dim c As BaseCradle = g_Cradles.CradleByPort(s.Port)
                    If c Is Nothing Then Return False
                    dev = c.Device
                    Return dev IsNot Nothing AndAlso dev.Status = BaseDevice.EnumStatus.Standby AndAlso dev.LCDBacklightTime.Read = 30
                End Function, WAIT_CONNECT_SECONDS, "the detector docked and read")
        ' The list shows the docked detector.
        WaitFor(Function() RowOf(dev) IsNot Nothing, 30, "the detector in the list")
        Return dev
    End Function

    Private Function RowOf(ByVal dev As BaseDevice) As ListViewItem
        m_Main.RefreshDeviceList()
        For Each item As ListViewItem In m_Main.lvwDevice.Items
            If item.SubItems(m_Main.chdSerialNo.Index).Text = dev.SerialNo Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pumps the window's messages until done is true. A modal window that opens meanwhile fails
    ''' the test (ModalGuard closes it).
    ''' </summary>
    Private Sub WaitFor(ByVal done As Func(Of Boolean), ByVal seconds As Integer, ByVal what As String)
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If m_Guard.Closed.Count > 0 Then m_Guard.AssertNone()
            If done() Then Exit Sub
            Assert.True(Now < deadline, what & " within " & seconds & " s" & vbNewLine & LogTestEnv.AppLogText())
            Thread.Sleep(50)
        Loop
    End Sub

    Private Function Field(ByVal name As String) As FieldInfo
        Return GetType(frmMain).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
    End Function

    ''' <summary>
    ''' What ManualCalibration and ManualBump do once their dialogs are answered: the device goes
    ''' to standby for the run, the gas selection (frmGas1Select, as the automatic run uses it,
    ''' hidden) and the cylinder rows (setSolenoidGas, as frmGasGroup's OK) are made, and the
    ''' command thread starts. Returns the thread.
    ''' </summary>
    Private Function StartManual(ByVal dev As BaseDevice, ByVal calibration As Boolean, Optional ByVal adjustGas As Action = Nothing) As Thread
        Dim row As ListViewItem = RowOf(dev)
        row.Selected = True
        dev.intTmp = dev.Status
        dev.Status = If(calibration, BaseDevice.EnumStatus.CalibrationStandby, BaseDevice.EnumStatus.BumpStandby)
        Dim gas1 As Short
        Dim gas2 As Short
        Dim selectGas As New frmGas1Select
        selectGas.BackGroundSetup()
        selectGas.BackGroundOk(gas1, gas2)
        setSolenoidGas(-1, -1)
        If adjustGas IsNot Nothing Then adjustGas()
        Assert.True(dtbSolenoidAndGas.Rows.Count > 0, "no cylinder row for the detector's gases")
        m_Main.PollingEnable(False)

        Dim selected As ArrayList = CType(Field("m_selectedDeviceIDAry").GetValue(m_Main), ArrayList)
        selected.Clear()
        selected.Add(dev.SerialNo)
        Dim name As String = If(calibration, "ExecuteManualCalibration", "ExecuteManualBump")
        Dim mi As MethodInfo = GetType(frmMain).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim t As New Thread(Sub() mi.Invoke(m_Main, Nothing))
        t.IsBackground = True
        t.Name = name
        Field("m_CommandThread").SetValue(m_Main, t)
        t.Start()
        Return t
    End Function

    Private Function ResultWindow() As frmStatus
        For Each f As Form In m_Main.OwnedForms
            If TypeOf f Is frmStatus Then Return DirectCast(f, frmStatus)
        Next
        Return Nothing
    End Function

    ''' <summary>The row of the result window for dev: cradle, serial, model, bump, calibration.</summary>
    Private Function ResultRow(ByVal dev As BaseDevice) As String()
        Dim w As frmStatus = ResultWindow()
        Assert.NotNull(w)
        For Each item As ListViewItem In w.lvwResult.Items
            If item.SubItems(1).Text = dev.SerialNo Then
                Return item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()
            End If
        Next
        Assert.True(False, "no result row for " & dev.SerialNo)
        Return Nothing
    End Function

    Private Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Return con.SelectSqlScalar(sql, values)
        Finally
            con.Disconnect()
        End Try
    End Function

    ''' <summary>Bump rows of dev in which the named gas got the judgement given (1 fail, 2 pass).</summary>
    Private Shared Function BumpRowsJudging(ByVal dev As BaseDevice, ByVal gas As String, ByVal judge As Integer) As Integer
        Dim n As Integer = 0
        For g As Integer = 1 To 6
            n += CInt(Scalar("SELECT COUNT(*) FROM BUMP WHERE TRIM(SERIALNO) = ?" &
                             " AND TRIM(GAS" & g & "NAME) = ? AND GAS" & g & "JUDGE = ?", dev.SerialNo.Trim(), gas, judge))
        Next
        Return n
    End Function

#End Region

#Region "Manual runs"

    <Fact>
    Public Sub ManualCalibration_EndsInResultWindowWithRowsInLogDb()
        Dim dev As BaseDevice = Dock(GasOptions)
        Dim t As Thread = StartManual(dev, True)
        ' While the run goes on, the window shows it and offers only Cancel.
        WaitFor(Function() m_Main.Status = frmMain.EnumStatus.CALIBRATION, 30, "the window in calibration")
        Assert.True(m_Main.pnlCancel.Visible)
        Assert.False(m_Main.btnConfig.Enabled)

        WaitFor(Function() Not t.IsAlive, WAIT_RUN_SECONDS, "the calibration run")
        WaitFor(Function() ResultWindow() IsNot Nothing AndAlso m_Main.Status = frmMain.EnumStatus.STANDBY, 30, "the result window")
        Assert.Equal(BaseDevice.EnumStatus.CalibrationSuccess, dev.Status)
        Dim row() As String = ResultRow(dev)
        Assert.Equal("EAGLE2", row(2))
        Assert.Equal("-", row(3))
        Assert.Equal("PASS", row(4))
        Assert.True(m_Main.pnlCommand.Visible)

        ' The new calibration is stored: the latest calibration rows and the sensors' dates.
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM CLATESTHIST WHERE SERIALNO = ? OR SERIALNO = ?", dev.SerialNo.Trim(), dev.SerialNo)) > 0)
        Dim calDate As Date = CDate(Scalar("SELECT CAL_DATE3 FROM PORT WHERE ID = ?", dev.ID))
        Assert.Equal(Today, calDate.Date)
        ' The detector now reads the cylinder's value in that gas.
        Assert.Equal(12.0F, dev.LastCalibration.Read.After(2))

        ' OK closes the result window and gives the commands back.
        ResultWindow().btnOK_Click(Nothing, EventArgs.Empty)
        WaitFor(Function() ResultWindow() Is Nothing, 10, "the result window closed")
        Assert.True(m_Main.MinimizeBox)
        Assert.True(m_Main.pnlCommand.Enabled)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub FailedSpan_GivesFailedCalibrationResult()
        Dim dev As BaseDevice = Dock(GasOptions)
        ' The H2S sensor (slot 4) stops answering its span: the test tells the detector, through
        ' the program's own command with polling stopped, that the slot holds no sensor, so the
        ' span the program sends for it is refused (result 0).
        dev.Cradle.EnablePolling = False
        Thread.Sleep(2000)
        Dim types() As Integer = CType(dev.SensorType.Read.Type.Clone(), Integer())
        types(3) = 16
        Assert.Equal(0, dev.GasSensorTypeWrite(types))
        dev.Cradle.EnablePolling = True

        Dim t As Thread = StartManual(dev, True)
        WaitFor(Function() Not t.IsAlive, WAIT_RUN_SECONDS, "the calibration run")
        WaitFor(Function() ResultWindow() IsNot Nothing AndAlso m_Main.Status = frmMain.EnumStatus.STANDBY, 30, "the result window")
        Assert.True(dev.CalibrationIsFail)
        Assert.Equal(BaseDevice.EnumStatus.CalibrationFail, dev.Status)
        Assert.Equal("FAIL", ResultRow(dev)(4))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub ManualBump_EndsInResultWindowWithRowsInLogDb()
        Dim dev As BaseDevice = Dock(GasOptions)
        m_Main.chkAuto.Checked = False
        Dim t As Thread = StartManual(dev, False)
        WaitFor(Function() m_Main.Status = frmMain.EnumStatus.BUMP, 30, "the window in bump test")
        Assert.True(m_Main.pnlCancel.Visible)

        WaitFor(Function() Not t.IsAlive, WAIT_RUN_SECONDS, "the bump run")
        WaitFor(Function() ResultWindow() IsNot Nothing AndAlso m_Main.Status = frmMain.EnumStatus.STANDBY, 30, "the result window")
        Assert.False(dev.BumpIsFail)
        Assert.Equal(BaseDevice.EnumStatus.BumpSuccess, dev.Status)
        Dim row() As String = ResultRow(dev)
        Assert.Equal("PASS", row(3))
        Assert.Equal("-", row(4))
        Assert.Equal("Bump Test Result", ResultWindow().Text)

        ' The bump test is stored: its header, one row per test, and the sensors' bump dates.
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM LOG_HEAD WHERE NAMES = 'Bump Test' AND TRIM(SERIALNO) = ?", dev.SerialNo.Trim())) > 0)
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM BUMP WHERE TRIM(SERIALNO) = ?", dev.SerialNo.Trim())) > 0)
        Dim bumpDate As Date = CDate(Scalar("SELECT BUMP_DATE5 FROM PORT WHERE ID = ?", dev.ID))
        Assert.Equal(Today, bumpDate.Date)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub BumpOutOfThreshold_Fails_WithinPasses()
        Dim dev As BaseDevice = Dock(GasOptions)
        ' Threshold 10 %: the detector reads H2S 25.0 and CO 100 in the cylinders' gases.
        g_Setting.BumpTestThreshold = 10
        m_Main.chkAuto.Checked = False
        Dim t As Thread = StartManual(dev, False,
                                      Sub()
                                          For Each r As DataRow In dtbSolenoidAndGas.Rows
                                              ' 25.0 is within 10 % of 27.5 (2.75): passes.
                                              If Not r.IsNull("H2S(25.0ppm)") AndAlso CSng(r("H2S(25.0ppm)")) > 0 Then r("H2S(25.0ppm)") = 27.5F
                                              ' 100 is outside 10 % of 112 (11.2): fails.
                                              If Not r.IsNull("CO(100ppm)") AndAlso CSng(r("CO(100ppm)")) > 0 Then r("CO(100ppm)") = 112.0F
                                          Next
                                      End Sub)
        WaitFor(Function() Not t.IsAlive, WAIT_RUN_SECONDS, "the bump run")
        WaitFor(Function() ResultWindow() IsNot Nothing AndAlso m_Main.Status = frmMain.EnumStatus.STANDBY, 30, "the result window")
        Assert.True(dev.BumpIsFail)
        Assert.Equal(BaseDevice.EnumStatus.BumpFail, dev.Status)
        Assert.Equal("FAIL", ResultRow(dev)(3))
        ' The judgement of each sensor is in the bump rows: H2S passed (2), CO failed (1).
        Assert.True(BumpRowsJudging(dev, "H2S", 2) > 0)
        Assert.True(BumpRowsJudging(dev, "CO", 1) > 0)
        Assert.Equal(0, BumpRowsJudging(dev, "CO", 2))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub FailedBump_WithAuto_IsCalibratedOnTheSameGas()
        Dim dev As BaseDevice = Dock(GasOptions)
        g_Setting.BumpTestThreshold = 10
        ' "Calibrate after a failed bump".
        m_Main.chkAuto.Checked = True
        Dim t As Thread = StartManual(dev, False,
                                      Sub()
                                          For Each r As DataRow In dtbSolenoidAndGas.Rows
                                              If Not r.IsNull("CO(100ppm)") AndAlso CSng(r("CO(100ppm)")) > 0 Then r("CO(100ppm)") = 112.0F
                                          Next
                                      End Sub)
        WaitFor(Function() Not t.IsAlive, WAIT_RUN_SECONDS, "the bump run")
        WaitFor(Function() ResultWindow() IsNot Nothing AndAlso m_Main.Status = frmMain.EnumStatus.STANDBY, 30, "the result window")
        Assert.True(dev.BumpToCal)
        Assert.Equal(BaseDevice.EnumStatus.CalibrationSuccess, dev.Status)
        Dim row() As String = ResultRow(dev)
        Assert.Equal("FAIL", row(3))
        Assert.Equal("PASS", row(4))
        ' The detector was calibrated to the cylinder's CO value.
        Assert.Equal(112.0F, dev.LastCalibration.Read.After(4))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub CancelDuringBump_FlushesWithAirAndReturnsToStandby()
        Dim dev As BaseDevice = Dock(GasOptions)
        m_Main.chkAuto.Checked = False
        g_Setting.ValveOpenTimeBumpTest = "60"
        Dim t As Thread = StartManual(dev, False)
        ' Cancel once the first cylinder is open.
        WaitFor(Function() m_Main.sigSolenoid2.Signal = Signal.EnumSignal.GREEN, 60, "the first cylinder open")
        Dim cancelled As Date = Now
        MainTests.CallPrivate(m_Main, "btnCancel_Click", m_Main.btnCancel, EventArgs.Empty)
        WaitFor(Function() Not t.IsAlive, 90, "the bump run to stop")
        WaitFor(Function() m_Main.Status = frmMain.EnumStatus.STANDBY AndAlso m_Main.pnlCommand.Visible, 30, "the window back in standby")
        ' The closing air flush ran (air valve open, cylinders shut) well before the 60 s of gas.
        Assert.True(Now.Subtract(cancelled).TotalSeconds < 60)
        Assert.Equal(Signal.EnumSignal.GREEN, m_Main.sigSolenoid1.Signal)
        ' No result was recorded: the device is back in standby, polled again.
        Assert.Equal(BaseDevice.EnumStatus.Standby, dev.Status)
        Assert.True(dev.Cradle.EnablePolling)
        Assert.Equal(-1, g_LoadTestInterval)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM BUMP WHERE TRIM(SERIALNO) = ?", dev.SerialNo.Trim())))
        ' The log tells of a bump test cancelled, not a calibration.
        Assert.DoesNotContain(m_Main.lstLog.Items.Cast(Of Object)(), Function(o) o.ToString().Contains(g_ClsAppMessage.GetMessage("Message093")))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub WarmUp_WaitsThreeSecondsAfterTheCatIsSwitchedOn()
        Dim dev As BaseDevice = Dock(GasOptions)
        dev.Cradle.EnablePolling = False
        Dim oldStatus As BaseDevice.EnumStatus = dev.Status
        Try
            ' A calibrating EAGLE2 whose sensor 1 takes the first cylinder; its cat was just
            ' switched on (as CatOnOff does).
            dev.CylinderGasMapRedim(0)
            dev(0) = "1"
            dev.Status = BaseDevice.EnumStatus.Calibration
            dev.datetimeTmp = Now
            dev.booleanTmp = True
            Dim mi As MethodInfo = GetType(frmMain).GetMethod("WarmUpWait", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim started As Date = Now
            mi.Invoke(m_Main, New Object() {1, frmMain.EnumStatus.CANCEL})
            Assert.False(dev.booleanTmp)
            Assert.True(Now.Subtract(started).TotalMilliseconds >= 2900, "the warm-up was not waited for")
        Finally
            dev.Status = oldStatus
            dev.Cradle.EnablePolling = True
        End Try
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub ManualBump_PurgeAbort_PutsTheDetectorBack()
        Dim dev As BaseDevice = Dock(GasOptions)
        RowOf(dev).Selected = True
        Save("LastGas", "CH4 50vol%")
        m_Guard.OnModal = Function(frm As Form) As Boolean
                              If TypeOf frm Is frmGas1Select OrElse TypeOf frm Is frmGasGroup Then
                                  ' Both gas dialogs answer OK, with a dry-gas zero chosen, so the
                                  ' purge question follows.
                                  g_SHisDryGasZero = 0
                                  frm.DialogResult = DialogResult.OK
                                  Return True
                              End If
                              If TypeOf frm Is frmGas2Purge Then
                                  DirectCast(frm, frmGas2Purge).btnAbort.PerformClick()
                                  Return True
                              End If
                              Return False
                          End Function
        Try
            GetType(frmMain).GetMethod("btnBump_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(m_Main, New Object() {m_Main.btnBump, EventArgs.Empty})
        Finally
            m_Guard.OnModal = Nothing
            g_SHisDryGasZero = -1
            g_SHisDryGasSpan = -1
        End Try
        Assert.Equal(BaseDevice.EnumStatus.Standby, dev.Status)
        Assert.True(CBool(Field("m_EnableAutoProcess").GetValue(m_Main)))
        Assert.Null(Field("m_CommandThread").GetValue(m_Main))
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub CalibrationGas_WithADetectorBumpingOnAir_EndsAtTheAirDeadline()
        Dim dev As BaseDevice = Dock(GasOptions)
        dev.Cradle.EnablePolling = False
        Thread.Sleep(2000)
        Dim oldStatus As BaseDevice.EnumStatus = dev.Status
        ' A bumping detector that takes no gas from this cylinder and has its pump on for air.
        dev.CylinderGasMapRedim(0)
        dev(0) = "0"
        Assert.Equal(0, dev.BalvePompWrite(1))
        dev.Status = BaseDevice.EnumStatus.Bump
        Dim cylinders As New DataTable
        cylinders.Columns.Add("SolenoidNo", GetType(Integer))
        Dim row As DataRow = cylinders.Rows.Add(2)
        Dim mi As MethodInfo = GetType(frmMain).GetMethod("doCal", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim t As New Thread(Sub() mi.Invoke(m_Main, New Object() {CShort(1), row, Nothing, CShort(0)}))
        t.IsBackground = True
        t.Start()
        Try
            WaitFor(Function() Not t.IsAlive, 60, "the cylinder's run")
        Finally
            If t.IsAlive Then t.Abort()
            dev.Status = oldStatus
            dev.Cradle.EnablePolling = True
        End Try
        Assert.Equal(0, dev.BalvePomp.Read)
        m_Guard.AssertNone()
    End Sub

#End Region

#Region "Automatic runs and their schedule"

    ''' <summary>
    ''' Sets every sensor's last bump and calibration date of the detector's stored record.
    ''' </summary>
    Private Sub SetLastDates(ByVal dev As BaseDevice, ByVal bumpDate As Date, ByVal calDate As Date)
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            Dim sql As String = "UPDATE PORT SET "
            Dim values As New List(Of Object)
            For n As Integer = 1 To 7
                sql &= If(n > 1, ",", "") & "BUMP_DATE" & n & " = ?,CAL_DATE" & n & " = ?"
                values.Add(bumpDate)
                values.Add(calDate)
            Next
            values.Add(dev.ID)
            con.ExecuteSql(sql & " WHERE ID = ?", values.ToArray())
        Finally
            con.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub DueDateCheck_AtItsBoundary()
        Dim dev As BaseDevice = Dock(GasOptions)
        ' The check is run here; the automatic run it schedules is kept far off.
        dev.Cradle.EnablePolling = False
        Thread.Sleep(2000)
        g_Setting.WaitingTimeForAutoProcess = 3600
        g_Setting.AutoBumpTest = True
        g_Setting.AutoCalibration = True
        Dim bumpDays As Integer = g_Setting.BumpTestInterval
        Dim calDays As Integer = dev.CalibrationInterval.Read
        dev.AutoBumpProcDone = False
        dev.AutoCalProcDone = False

        ' Last bump exactly the interval ago: due from the start of today.
        SetLastDates(dev, Today.AddDays(-bumpDays).AddHours(15), Today)
        m_Main.CheckBumpAndCalibrationDate(dev)
        Assert.Equal(BaseDevice.EnumStatus.BumpStandby, dev.Status)

        ' One day later it is not due yet, and neither is the calibration.
        SetLastDates(dev, Today.AddDays(1 - bumpDays), Today.AddDays(1 - calDays))
        m_Main.CheckBumpAndCalibrationDate(dev)
        Assert.Equal(BaseDevice.EnumStatus.Standby, dev.Status)

        ' The calibration interval reached: the device waits for an automatic calibration.
        SetLastDates(dev, Today.AddDays(1 - bumpDays), Today.AddDays(-calDays))
        m_Main.CheckBumpAndCalibrationDate(dev)
        Assert.Equal(BaseDevice.EnumStatus.CalibrationStandby, dev.Status)

        ' A device that had its automatic bump is not asked again.
        dev.AutoBumpProcDone = True
        dev.AutoCalProcDone = True
        SetLastDates(dev, Today.AddDays(-bumpDays), Today.AddDays(-calDays))
        m_Main.CheckBumpAndCalibrationDate(dev)
        Assert.Equal(BaseDevice.EnumStatus.Standby, dev.Status)
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub AutoBump_RunsWhenDue_AndEndsInResultWindow()
        ' No bump is stored and the factory calibration (2024) is far more than the bump interval
        ' ago: the cradle's check after docking finds the detector due, and the automatic thread
        ' started by Load runs the bump without any dialog.
        g_Setting.AutoBumpTest = True
        g_Setting.AutoBumpAllGas = True
        g_Setting.WaitingTimeForAutoProcess = 1
        Dim s As StandInCradle = Plug(GasOptions)
        Dim dev As BaseDevice = Nothing
        WaitFor(Function()
                    Dim c As BaseCradle = g_Cradles.CradleByPort(s.Port)
                    If c Is Nothing Then Return False
                    dev = c.Device
                    Return dev IsNot Nothing AndAlso dev.AutoBumpProcDone AndAlso ResultWindow() IsNot Nothing AndAlso m_Main.Status = frmMain.EnumStatus.STANDBY
                End Function, WAIT_CONNECT_SECONDS + WAIT_RUN_SECONDS, "the automatic bump test")
        Assert.Equal(BaseDevice.EnumStatus.BumpSuccess, dev.Status)
        Assert.Equal("PASS", ResultRow(dev)(3))
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM BUMP WHERE TRIM(SERIALNO) = ?", dev.SerialNo.Trim())) > 0)
        ' With this bump stored, the next check finds nothing due.
        g_Setting.WaitingTimeForAutoProcess = 3600
        dev.Cradle.EnablePolling = False
        m_Main.CheckBumpAndCalibrationDate(dev)
        Assert.Equal(BaseDevice.EnumStatus.Standby, dev.Status)
        m_Guard.AssertNone()
    End Sub

#End Region

    <Fact>
    Public Sub ManualRuns_AcceptAnIdleDockedDetector_AndRefuseOneInAProcess()
        Dim main As New frmMain
        Dim canAction As MethodInfo = GetType(frmMain).GetMethod("canAction", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim dev As New EAGLE2
        dev.Status = BaseDevice.EnumStatus.Standby
        Assert.True(CBool(canAction.Invoke(main, {dev})))
        dev.Status = BaseDevice.EnumStatus.Calibration
        Assert.False(CBool(canAction.Invoke(main, {dev})))
        main.Dispose()
    End Sub

    <Fact>
    Public Sub CylinderRows_OfTwoGroupsWithTheSameGas_BothHoldIt()
        ' A single-gas group H2S and a mix holding the same H2S, then O2 (slot rows 0 to 3).
        g_MixCnt = 4
        dtbGasGroup.Rows.Clear()
        dtbGasGroup.Columns.Clear()
        dtbGasGroup.Columns.Add("Unit SerialNo", GetType(String))
        dtbGasGroup.Columns.Add("H2S(25.0ppm)", GetType(String))
        dtbGasGroup.Columns.Add(STDGAS & "H2S(25.0)+O2(12.0)", GetType(String))
        For i As Integer = 0 To 3
            dtbGasGroup.Rows.Add(" ")
        Next
        dtbGasGroup.Rows(0)(1) = "H2S(25.0ppm)"
        dtbGasGroup.Rows(0)(2) = "H2S(25.0ppm)"
        dtbGasGroup.Rows(1)(2) = "O2(12.0vol%)"

        setSolenoidGas(-1, -1)

        Assert.Equal(2, dtbSolenoidAndGas.Rows.Count)
        Assert.Equal(25.0F, CSng(dtbSolenoidAndGas.Rows(0)("H2S(25.0ppm)")))
        Assert.Equal(25.0F, CSng(dtbSolenoidAndGas.Rows(1)("H2S(25.0ppm)")))
        Assert.Equal(12.0F, CSng(dtbSolenoidAndGas.Rows(1)("O2(12.0vol%)")))
    End Sub

    <Fact>
    Public Sub GasGroups_OfAGX2009AndTwoCX2_CountEveryDetector()
        ' Cradles that are not polled, all waiting for calibration: a GX-2009 with CH4, O2, H2S
        ' and CO in its mix, then two CX-2 each with O2 (port 0, mixed) and CO (port 1, single).
        Dim gx As New GX2009
        Dim cx1 As New CX2
        Dim cx2 As New CX2
        Dim gases(,) As Object = {{"CH4", "1", 50.0F}, {"O2", "0", 12.0F}, {"H2S", "2", 25.0F}, {"CO", "2", 50.0F}}
        For Each dev As BaseDevice In New BaseDevice() {gx, cx1, cx2}
            Dim crd As BaseCradle = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(CradleCX2)), BaseCradle)
            dev.SerialNo = "SN" & g_Cradles.Count
            dev.Cradle = crd
            dev.Status = BaseDevice.EnumStatus.CalibrationStandby
            For port As Integer = 0 To dev.SensorCmdCount - 1
                Dim g As Integer = If(dev Is gx, port, 1 + port * 2)
                dev.Name.Read.Data(port) = CStr(gases(g, 0))
                dev.Unit.Read.Data(port) = CStr(gases(g, 1))
                dev.AutoCALDensity.Read.SensorValue(port) = CSng(gases(g, 2))
                dev.GasCombination.Read.Sensor(port) = 1 << port
            Next
            crd.Device = dev
            g_Cradles.Add(crd)
        Next
        Dim gas1 As Short
        Dim gas2 As Short
        getGasGroup(0, gas1, gas2)

        ' Each detector row counts in at least one group.
        Assert.Equal(4 + 3, dtbGasGroup.Rows.Count)
        For r As Integer = 4 To 6
            Dim counted As Boolean = False
            For c As Integer = 1 To dtbGasGroup.Columns.Count - 1
                If Not dtbGasGroup.Rows(r).IsNull(c) AndAlso CInt(dtbGasGroup.Rows(r)(c)) > 0 Then counted = True
            Next
            Assert.True(counted, CStr(dtbGasGroup.Rows(r)(0)) & vbLf & LogTestEnv.AppLogText())
        Next
    End Sub
End Class
