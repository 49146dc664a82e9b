Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports DockingE2.General

''' <summary>
''' Tests of the device windows and of the members added to the detector classes: each family's
''' window opens read-only from a log database row written by that family's own insert code and is
''' found by the main window; the EAGLE2 window writes its settings to the detector of a stand-in
''' SDM-E2 cradle, which reads them back; the added history inserts store bump tests, calibrations
''' and power events once; the EAGLE2 window refuses values the detector cannot take before it
''' addresses the detector; the CX2 list writes refuse a list longer than the detector holds; the
''' timed notice closes itself. Forms are made on an STA thread; any message box that appears is
''' closed and fails the test. Run by tests/run (xvfb, MONO_IOMAP=all, the modem-line shim for the
''' stand-in cradle's pty, and the test output folder as StartupPath, where SDMSys.mdb and bmp\ are).
''' </summary>
<Collection("DockingE2 globals")>
Public Class DeviceTests
    Implements IDisposable

    ''' <summary>The date given to every date a detector read would have filled.</summary>
    Private Shared ReadOnly READ_DATE As Date = New Date(2024, 5, 1, 9, 0, 0)
    Private ReadOnly m_LogDb As String
    Private ReadOnly m_LogStart As Integer
    Private ReadOnly m_OldMaxRetry As Short
    Private ReadOnly m_OldTimeOutA As Single
    ''' <summary>
    ''' Answers a modal window that opens in RunOnSta (returns True when it did); anything it
    ''' leaves is closed and fails the test.
    ''' </summary>
    Private m_OnModal As Func(Of Form, Boolean)

    Public Sub New()
        ' The program's globals (messages, settings from the shipped SDMSys.mdb, the main window)
        ' and an empty log database made as the program makes one.
        MainTestEnv.Init()
        m_LogDb = g_Setting.DataLocation
        m_LogStart = LogTestEnv.AppLogText().Length
        If g_Cradles Is Nothing Then g_Cradles = New Cradles()
        m_OldMaxRetry = g_Setting.MaxRetry
        m_OldTimeOutA = g_Setting.TimeOutA
        g_Setting.MaxRetry = 1
        g_Setting.TimeOutA = 1
        g_deviceID = 1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        g_Setting.MaxRetry = m_OldMaxRetry
        g_Setting.TimeOutA = m_OldTimeOutA
    End Sub

#Region " Windows opened read-only from the log database "

    <Fact>
    Public Sub Gx2012Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New GX2012
        Dim id As Integer = InsertLogRow(dev, "GX12TEST0000000001", "GX-2012")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice2012(id)
                         ShowWatched(f)
                         ' The main window finds the open window of this family by its serial number.
                         shown("found") = g_MainForm.GetDeviceFormBySerialNo2012(f.txtHeaderSerialNo.Text) Is f
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("model") = f.txtHeaderModel.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("GX12TEST0000000001", Trim(shown("serial")))
        Assert.Equal("GX-2012", Trim(shown("model")))
        Assert.False(CBool(shown("editable")))
        Assert.True(CBool(shown("found")))
    End Sub

    <Fact>
    Public Sub Gx2009Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New GX2009
        Dim id As Integer = InsertLogRow(dev, "GX09TEST0000000001", "GX-2009")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice2009(id)
                         ShowWatched(f)
                         ' The main window finds the open window of this family by its serial number.
                         shown("found") = g_MainForm.GetDeviceFormBySerialNo2009(f.txtHeaderSerialNo.Text) Is f
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("GX09TEST0000000001", Trim(shown("serial")))
        Assert.False(CBool(shown("editable")))
        Assert.True(CBool(shown("found")))
    End Sub

    ''' <summary>
    ''' Reopening an open GX-2009 window for Edit (the main window calls ToEditMode and then
    ''' ReloadDevice with the newer log row) shows the sensors of that row, once each, and the grid
    ''' stays editable.
    ''' </summary>
    <Fact>
    Public Sub Gx2009Window_ReloadShowsTheSensorsOfTheNewerRow()
        Dim dev As New GX2009
        Dim alarms() As Single = dev.FirstAlarm.Read.SensorValue
        alarms(0) = 10
        Dim oldId As Integer = InsertLogRow(dev, "GX09TEST0000000002", "GX-2009")
        alarms(0) = 20
        Dim newId As Integer = InsertLogRow(dev, "GX09TEST0000000002", "GX-2009")

        Dim shown As New Dictionary(Of String, Object)
        Dim oldRight As Boolean = g_Setting.CanDeviceParameterSetting
        Dim oldSensor As Boolean = g_Setting.CanDeviceSensorSetting
        g_Setting.CanDeviceParameterSetting = True
        Try
            RunOnSta(Sub()
                         Using f As New frmDevice2009(newId)
                             ShowWatched(f)
                             shown("expected") = f.dgvSensor("Warning", 0).Value
                             f.Close()
                         End Using
                         Using f As New frmDevice2009(oldId)
                             ShowWatched(f)
                             shown("before") = f.dgvSensor("Warning", 0).Value
                             f.ToEditMode()
                             f.ReloadDevice(newId)
                             shown("after") = f.dgvSensor("Warning", 0).Value
                             shown("rows") = f.dgvSensor.Rows.Count
                             shown("readOnly") = f.dgvSensor.ReadOnly
                             CloseUnsaved(f)
                         End Using
                     End Sub)
        Finally
            ' Through the fields: each property sets both rights.
            SetField(g_Setting, "m_CanDeviceParameterSetting", oldRight)
            SetField(g_Setting, "m_CanDeviceSensorSetting", oldSensor)
        End Try

        Assert.NotEqual(CStr(shown("expected")), CStr(shown("before")))
        Assert.Equal(CStr(shown("expected")), CStr(shown("after")))
        Assert.Equal(4, CInt(shown("rows")))
        Assert.False(CBool(shown("readOnly")))
    End Sub

    <Fact>
    Public Sub Cx2Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New CX2
        dev.Station = "ST-CX2"
        dev.User = "US-CX2"
        Dim id As Integer = InsertLogRow(dev, "CX2TEST00001", "CX-2")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDeviceCX2(id)
                         ShowWatched(f)
                         ' The main window finds the open window of this family by its serial number.
                         shown("found") = g_MainForm.GetDeviceFormBySerialNoCX2(f.txtHeaderSerialNo.Text) Is f
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("station") = f.txtHeaderStationID.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("CX2TEST00001", Trim(shown("serial")))
        Assert.Equal("ST-CX2", Trim(shown("station")))
        Assert.False(CBool(shown("editable")))
        Assert.True(CBool(shown("found")))
    End Sub

    <Fact>
    Public Sub Series03Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As New Series03
        dev.Station = "ST-03"
        dev.User = "US-03"
        ' The automatic wake-up time as the detector gives it: yyMMddHHmm.
        SetStructField(dev, "m_AutoWakeUpTime", "Read", "2405010900")
        ' The sensor start date as the detector gives it: yyMMdd.
        SetStructField(dev, "m_StartDate", "Read", "240401")
        Dim id As Integer = InsertLogRow(dev, "GP03TEST00000001", "GP-03")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice03(id)
                         ShowWatched(f)
                         ' The main window finds the open window of this family by its serial number.
                         shown("found") = g_MainForm.GetDeviceFormBySerialNo03(f.txtHeaderSerialNo.Text) Is f
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("GP03TEST00000001", Trim(shown("serial")))
        Assert.False(CBool(shown("editable")))
        Assert.True(CBool(shown("found")))
    End Sub

    <Fact>
    Public Sub Eagle2Window_OpensReadOnlyFromItsOwnLogRow()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000001", "EAGLE2")

        Dim shown As New Dictionary(Of String, Object)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         shown("serial") = f.txtHeaderSerialNo.Text
                         shown("stations") = f.dgvStation.Rows.Count
                         shown("found") = g_MainForm.GetDeviceFormBySerialNo(f.txtHeaderSerialNo.Text) Is f
                         shown("editable") = f.pnlParameterSetting1.Enabled
                         f.Close()
                     End Using
                 End Sub)

        Assert.Equal("E2TEST00000000000001", Trim(shown("serial")))
        Assert.Equal(128, CInt(shown("stations")))
        Assert.False(CBool(shown("editable")))
        Assert.True(CBool(shown("found")))
    End Sub

#End Region

#Region " EAGLE2 window writing to the detector "

    ''' <summary>
    ''' The EAGLE2 window writes its settings to the detector in a stand-in SDM-E2 cradle (as its
    ''' save timer does, with polling stopped), and a second detector object reads them back; the
    ''' window's device log row holds them too. The conversion and PID tables the detector sent
    ''' pass the import's checks when exported and imported untouched; the names of a PID row
    ''' imported again with new ones reach the detector, and so does a gas chosen for the CAT row on
    ''' the gas name grid (sensor choice allowed). The detector's first log
    ''' rows are written by the cradle's own polling, as at docking. Needs
    ''' LD_PRELOAD=$(stubs/start --shim).
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_WritesSettingsThatReadBackFromTheDetector()
        Assert.True(IO.File.ReadAllText("/proc/self/maps").Contains("modemlines"),
                    "the test process needs LD_PRELOAD=<repo>/stubs/Cradle/bin/modemlines.so (printed by stubs/start --shim)")
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")) Then
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "DockingE2.DeviceTests." & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(folder)
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", folder)
        End If
        Dim oldCradles As Cradles = g_Cradles
        Dim oldInquiry As Short = g_Setting.InquiryInterval
        g_Cradles = New Cradles()
        g_Setting.MaxRetry = 2
        g_Setting.TimeOutA = 2
        g_Setting.InquiryInterval = 1
        g_Setting.CanDeviceSensorChoice = True
        Dim standIn As New StandInCradle("D" & Guid.NewGuid().ToString("N").Substring(0, 7).ToUpper(), New String() {})
        Try
            standIn.Start()
            Dim scan As MethodInfo = GetType(frmMain).GetMethod("GetCommPort", BindingFlags.Instance Or BindingFlags.NonPublic)
            Assert.True(CBool(scan.Invoke(g_MainForm, Nothing)))
            Dim cradle As BaseCradle = g_Cradles.CradleByPort(standIn.Port)
            Assert.NotNull(cradle)

            ' Docking: the polling thread reads the detector and stores its log rows.
            Dim dev As BaseDevice = Nothing
            Dim deadline As Date = Now.AddSeconds(180)
            Do
                dev = cradle.Device
                If dev IsNot Nothing AndAlso dev.Status = BaseDevice.EnumStatus.Standby AndAlso dev.LCDBacklightTime.Read > 0 Then Exit Do
                Assert.True(Now < deadline, "the detector was not read" & vbNewLine & AppLogText())
                Thread.Sleep(200)
            Loop
            cradle.EnablePolling = False
            Thread.Sleep(1500)
            Dim e2 As EAGLE2 = DirectCast(dev, EAGLE2)
            Dim firstId As Integer = e2.ID
            Dim newBacklight As Integer = If(e2.LCDBacklightTime.Read = 60, 90, 60)
            Dim newWarning As Single = 0

            Dim result As Integer = -99
            Dim red As List(Of String) = Nothing
            RunOnSta(Sub()
                         Using f As New frmDevice(firstId)
                             ShowWatched(f)
                             f.ToEditMode()
                             ' The conversion and PID tables the detector sent, exported and imported untouched.
                             For Each b As String In New String() {"btnConvExport", "btnConvImport", "btnPIDHighExport", "btnPIDHighImport", "btnPIDLowExport", "btnPIDLowImport"}
                                 m_OnModal = AnswerFileDialog(IO.Path.Combine(IO.Path.GetDirectoryName(m_LogDb), "Detector" & b.Substring(3, b.Length - 9) & ".csv"))
                                 CallPrivate(Of Object)(f, b & "_Click", Nothing, EventArgs.Empty)
                             Next
                             ' PID Low row 17 again with new names, which the detector keeps once for both tables.
                             Dim pidLow As String = IO.Path.Combine(IO.Path.GetDirectoryName(m_LogDb), "DetectorPIDLow.csv")
                             Dim fields() As String = IO.File.ReadAllText(pidLow).Split(","c)
                             fields(1) = "V1L" : fields(2) = "VOC LOW TEST"
                             IO.File.WriteAllText(pidLow, String.Join(",", fields))
                             m_OnModal = AnswerFileDialog(pidLow)
                             CallPrivate(Of Object)(f, "btnPIDLowImport_Click", Nothing, EventArgs.Empty)
                             m_OnModal = Nothing
                             red = (From g In New DataGridView() {f.dgvUserdefine, f.dgvHighRange, f.dgvLowRange} From c In g.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)())
                                    Where c.Style.BackColor = Drawing.Color.Red OrElse c.Style.ForeColor = Drawing.Color.Red Select g.Name & " " & c.RowIndex & "," & c.ColumnIndex).ToList()
                             f.nudBacklight.Value = newBacklight
                             ' A warning of the first sensor within its range and below its alarm.
                             Dim alarm As Single = CSng(f.dgvSensor.Item("Alarm", 2).Value)
                             newWarning = CSng(Math.Round(alarm / 2))
                             f.dgvSensor.Item("Warning", 2).Value = CStr(newWarning)
                             ' The CAT row's gas: the user-defined one, renamed, chosen in the gas name grid's editor.
                             f.dgvGasNameOther.Item("Name", 0).Value = "ABC"
                             f.dgvGasNameOther.Item("Long Name", 0).Value = "ABC TEST GAS"
                             f.dgvGasNameOther.Item(3, 0).Value = "20000"
                             f.dgvGasName.CurrentCell = f.dgvGasName.Item(1, 0)
                             CallPrivate(Of Object)(f, "dgvGasName_CellBeginEdit", f.dgvGasName, New DataGridViewCellCancelEventArgs(1, 0))
                             f.cmbGasName.SelectedIndex = f.cmbGasName.Items.Count - 1
                             CallPrivate(Of Object)(f, "cmbGasName_Leave", f.cmbGasName, EventArgs.Empty)
                             f.cmbStationID.SelectedIndex = 1
                             result = CallPrivate(Of Integer)(f, "SettingDeviceAndInsertDeviceLog", e2)
                             CloseUnsaved(f)
                         End Using
                     End Sub)
            Assert.Empty(red)
            Assert.True(result = 0, "SettingDeviceAndInsertDeviceLog returned " & result & vbNewLine & AppLogText())

            ' A new detector object reads what the detector now holds.
            Dim again As New EAGLE2
            again.Cradle = cradle
            Assert.Equal(0, again.LCDBacklightTimeRead())
            Assert.Equal(newBacklight, again.LCDBacklightTime.Read)
            Assert.Equal(0, again.GasPointRead())
            Assert.Equal(0, again.FirstAlarmRead())
            Assert.Equal(newWarning, again.FirstAlarm.Read.SensorValue(2))
            Assert.Equal(0, again.StationIDRead())
            Assert.Equal(0, again.UserIDRead())
            Assert.Equal(0, again.Station_UserRead())
            Assert.Equal(2, again.Station_User.Read.Station)
            Assert.Equal(0, again.PIDNameRead(16))
            Assert.Equal("V1L", again.PIDtable.Read(16).Name)
            Assert.Equal("VOC LOW TEST", again.PIDtable.Read(16).LongName.TrimEnd())
            Assert.Equal(0, again.GasNameRead())
            Assert.Equal({"ABC", "CO ", "ABC"}, {again.Name.Read.Data(0), again.Name.Read.Data(4), again.Name.Read.Data(7)})
            Assert.Equal(0, again.GasRatioRead())
            Assert.Equal({20000.0F, 20000.0F, 100.0F, 100.0F}, again.Ratio.Read.Data.Take(4))
            Assert.Equal(0, again.isCATOtherRead())
            Assert.Equal(1S, again.isCATOther)
            Assert.Equal(0, again.LongNameRead(0))
            Assert.Equal("ABC TEST GAS", again.LongName.Read.Data(0).TrimEnd())

            ' The window's device log row: a new ID with the written values.
            Assert.NotEqual(firstId, e2.ID)
            Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
            Try
                Assert.Equal(newBacklight, CInt(con.SelectSqlScalar("SELECT BACKLIGHT_TIME FROM SETUP WHERE ID = ?", e2.ID)))
                Assert.Equal(newWarning, CSng(con.SelectSqlScalar("SELECT WARNING3 FROM PORT WHERE ID = ?", e2.ID)))
                Assert.Equal("ABC", CStr(con.SelectSqlScalar("SELECT CAT_NAME FROM GASNAME WHERE ID = ?", e2.ID)))
                Assert.Equal("ABC TEST GAS", CStr(con.SelectSqlScalar("SELECT CAT_LNAME FROM GASNAME WHERE ID = ?", e2.ID)).TrimEnd())
            Finally
                con.Disconnect()
            End Try
        Finally
            For i As Integer = g_Cradles.Count - 1 To 0 Step -1
                Dim c As BaseCradle = g_Cradles(i)
                c.EnablePolling = False
                c.AbortPolling()
                c.Dispose(True)
            Next
            standIn.Stop()
            g_Cradles = oldCradles
            g_Setting.InquiryInterval = oldInquiry
        End Try
    End Sub

#End Region

#Region " Histories stored by the added insert code "

    ''' <summary>
    ''' EAGLE2.InsertBumpHist: a bump test buffered by setHeaderBuffer, setHistBuffer and
    ''' setBumpBuffer (as the bump job does) is stored under a 'Bump Test' header (Types 10), with
    ''' this PC's cradle and date; storing it again adds nothing.
    ''' </summary>
    <Fact>
    Public Sub Eagle2_BumpTestIsStoredOnceUnderABumpTestHeader()
        Dim dev As EAGLE2 = NewEagle2()
        Dim serial As String = "E2BUMP00000000000001"
        PrepareForHistory(dev, serial, "EAGLE2")
        Dim testDate As New Date(2024, 5, 2, 10, 0, 0)
        dev.setHeaderBuffer()
        dev.setHistBuffer(testDate)
        ' Port 0 (channel 0): 50 applied, 48 read, passed.
        dev.setBumpBuffer(0, 48, 50, 1)
        dev.err = 0

        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            dev.InsertBumpHist(con, "CRADLE01", testDate.AddMinutes(-5))
            dev.InsertBumpHist(con, "CRADLE01", testDate.AddMinutes(-5))

            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM LOG_HEAD WHERE TYPES = 10 AND SERIALNO = ?", serial)))
            Assert.Equal("Bump Test", CStr(con.SelectSqlScalar("SELECT [NAMES] FROM LOG_HEAD WHERE TYPES = 10 AND SERIALNO = ?", serial)))
            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM BUMP WHERE SERIALNO = ?", serial)))
            Dim rd = con.SelectSql("SELECT GAS1BEFORE, GAS1AFTER, GAS1JUDGE, CRADLE, DATES, DATE_PC FROM BUMP WHERE SERIALNO = ?", serial)
            Try
                Assert.True(rd.Read())
                Assert.Equal(50.0, CDbl(rd.GetValue(0)))
                Assert.Equal(48.0, CDbl(rd.GetValue(1)))
                Assert.Equal(1, CInt(rd.GetValue(2)))
                Assert.Equal("CRADLE01", CStr(rd.GetValue(3)))
                Assert.Equal(testDate, CDate(rd.GetValue(4)))
                Assert.Equal(testDate.AddMinutes(-5), CDate(rd.GetValue(5)))
            Finally
                rd.Close()
            End Try
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' EAGLE2.InsertCalHist: the PC's calibration date (cal_Date_Pc) is stored as that date
    ''' whatever the PC's culture writes first, day or month.
    ''' </summary>
    <Fact>
    Public Sub Eagle2_CalibrationPcDateIsStoredAsThatDateUnderADayFirstCulture()
        Dim dev As EAGLE2 = NewEagle2()
        Dim serial As String = "E2CALPC0000000000001"
        PrepareForHistory(dev, serial, "EAGLE2")
        Dim calDate As New Date(2024, 5, 3, 11, 0, 0)
        dev.setHeaderBuffer()
        dev.setHistBuffer(calDate)
        dev.setBumpBuffer(0, 20.5F, 19.8F, 0)
        Dim oldCulture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
            dev.InsertCalHist(con, "CRADLE01", calDate.AddMinutes(-5))
            Thread.CurrentThread.CurrentCulture = oldCulture
            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM CHISTORY WHERE SERIALNO = ?", serial)))
            Assert.Equal(calDate.AddMinutes(-5), CDate(con.SelectSqlScalar("SELECT CAL_DATE_PC FROM CHISTORY WHERE SERIALNO = ?", serial)))
        Finally
            Thread.CurrentThread.CurrentCulture = oldCulture
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' GX2012.InsertCalHist: a calibration buffered for the detector is stored under a
    ''' 'Calibration Histories' header (Types 3); with no PC date (12/31/1899) the cradle stays
    ''' empty; storing it again adds nothing.
    ''' </summary>
    <Fact>
    Public Sub Gx2012_CalibrationIsStoredOnceUnderACalibrationHeader()
        Dim dev As New GX2012
        Dim serial As String = "GX12CAL00000000001"
        PrepareForHistory(dev, serial, "GX-2012")
        Dim calDate As New Date(2024, 5, 3, 11, 0, 0)
        dev.setHeaderBuffer()
        dev.setHistBuffer(calDate)
        ' Channel 0 before and after the calibration.
        dev.setBumpBuffer(0, 20.5F, 19.8F, 0)

        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            dev.InsertCalHist(con, "CRADLE02", #12/31/1899#)
            dev.InsertCalHist(con, "CRADLE02", #12/31/1899#)

            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM LOG_HEAD WHERE TYPES = 3 AND SERIALNO = ?", serial)))
            Assert.Equal("Calibration Histories", CStr(con.SelectSqlScalar("SELECT [NAMES] FROM LOG_HEAD WHERE TYPES = 3 AND SERIALNO = ?", serial)))
            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM CHISTORY WHERE SERIALNO = ?", serial)))
            Dim rd = con.SelectSql("SELECT GAS1BEFORE, GAS1AFTER, CRADLE, DATES FROM CHISTORY WHERE SERIALNO = ?", serial)
            Try
                Assert.True(rd.Read())
                Assert.Equal(19.8, CDbl(rd.GetValue(0)), 3)
                Assert.Equal(20.5, CDbl(rd.GetValue(1)), 3)
                Assert.Equal("", CStr(rd.GetValue(2)))
                Assert.Equal(calDate, CDate(rd.GetValue(3)))
            Finally
                rd.Close()
            End Try
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' GX2009.PowerOnOffEventFileRead: the power records of a flash dump (count, date, 1 = on) are
    ''' stored under the detector's 'Power Events' header (Types 7); reading the dump again adds
    ''' nothing.
    ''' </summary>
    <Fact>
    Public Sub Gx2009_PowerEventsOfAFlashDumpAreStoredOnce()
        Dim dev As New GX2009
        Dim serial As String = "GX09PWR00000000001"
        PrepareForHistory(dev, serial, "GX-2009")
        ' The GX-2009 flash: power records of 256 bytes from 0x000000, unused bytes 0xFF.
        Dim dump(&H80000 - 1) As Byte
        For i As Integer = 0 To dump.Length - 1
            dump(i) = &HFF
        Next
        Dim records()() As Byte = {New Byte() {0, 1, 24, 5, 4, 8, 30, 0, 1}, New Byte() {0, 2, 24, 5, 4, 17, 45, 10, 0}}
        For r As Integer = 0 To records.Length - 1
            Array.Copy(records(r), 0, dump, r * 256, records(r).Length)
        Next
        Dim path As String = IO.Path.Combine(IO.Path.GetDirectoryName(m_LogDb), serial & ".DAT")
        IO.File.WriteAllBytes(path, dump)

        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            For pass As Integer = 1 To 2
                ' As DownloadLogs: each reader runs in a sub-transaction of the download's.
                con.BeginTrans()
                Dim ret As Integer = CallPrivate(Of Integer)(dev, "PowerOnOffEventFileRead", dev.ID, con, path)
                Assert.True(ret = 0, "PowerOnOffEventFileRead returned " & ret & vbNewLine & AppLogText())
                con.CommitTrans()
            Next

            Dim relNo As Object = con.SelectSqlScalar("SELECT SEQNO FROM LOG_HEAD WHERE TYPES = 7 AND SERIALNO = ?", serial)
            Assert.NotNull(relNo)
            Assert.Equal("Power Events", CStr(con.SelectSqlScalar("SELECT [NAMES] FROM LOG_HEAD WHERE SEQNO = ?", relNo)))
            Assert.Equal(2, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM POWER_EVENT WHERE RELNO = ?", relNo)))
            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM POWER_EVENT WHERE POWER_TYPE <> 0 AND DATES = ?", New Date(2024, 5, 4, 8, 30, 0))))
            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM POWER_EVENT WHERE POWER_TYPE = 0 AND DATES = ?", New Date(2024, 5, 4, 17, 45, 10))))
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Series03.CalibrationHistoryFileRead: a page of bump records whose last record, of a sensor
    ''' the header does not hold, steps past the page end still has its bump test stored.
    ''' </summary>
    <Fact>
    Public Sub Series03_BumpPageWhoseLastRecordStepsPastItsEndIsStored()
        Dim dev As New Series03
        Dim serial As String = "GP03BMP0000000000001"
        PrepareForHistory(dev, serial, "GP-03")
        ' The 03 flash: calibration pages of 128 bytes from 0x6500, unused bytes 0xFF.
        Dim dump(&H8000 - 1) As Byte
        For i As Integer = 0 To dump.Length - 1
            dump(i) = &HFF
        Next
        Dim page(127) As Byte
        page(0) = &HEE : page(1) = &HEE
        Text.Encoding.ASCII.GetBytes(serial).CopyTo(page, 38)
        ' One sensor block (slot 0, %LEL, full scale 100, no limits), its end, the date
        ' 2024-05-03 11:00:00, lunch break and TWA type: the records start at 97.
        page(60) = &H2
        Text.Encoding.ASCII.GetBytes("LEL").CopyTo(page, 61)
        page(72) = 100 : page(74) = 1 : page(75) = &H10
        For i As Integer = 76 To 85
            page(i) = &HDD
        Next
        Array.Copy(New Byte() {24, 5, 3, 11, 0, 0}, 0, page, 87, 6)
        ' Three 8-byte bump records of sensor 0, then one of sensor 1 at 121, which ends at 129.
        For r As Integer = 0 To 2
            Array.Copy(New Byte() {0, 0, &H70, 0, 20, 0, 19, 0}, 0, page, 97 + r * 8, 8)
        Next
        Array.Copy(New Byte() {0, 0, &H71, 0, 20, 0, 19}, 0, page, 121, 7)
        Array.Copy(page, 0, dump, &H6500, page.Length)
        Dim path As String = IO.Path.Combine(IO.Path.GetDirectoryName(m_LogDb), serial & ".DAT")
        IO.File.WriteAllBytes(path, dump)

        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            ' As DownloadLogs: the reader runs in a sub-transaction of the download's.
            con.BeginTrans()
            Dim ret As Integer = dev.CalibrationHistoryFileRead("", #1/1/1900#, con, path, True)
            con.CommitTrans()
            Assert.True(ret = 0, "CalibrationHistoryFileRead returned " & ret & vbNewLine & AppLogText())
            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM BUMP WHERE SERIALNO = ?", serial)))
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Series03.IntervalTrendFileRead: a session whose data block holds no sample (erased flash
    ''' right after its EE EE) is stored under its header (Types 1): its trend file is closed
    ''' before the insert opens it to count the samples.
    ''' </summary>
    <Fact>
    Public Sub Series03_IntervalSessionWithAnEmptyDataBlockIsStored()
        Dim dev As New Series03
        Dim serial As String = "GP03IVL0000000000001"
        PrepareForHistory(dev, serial, "GP-03")
        ' The 03 flash: interval area from 0x1800 in sectors of 0x40, unused bytes 0xFF.
        Dim dump(&H8000 - 1) As Byte
        For i As Integer = 0 To dump.Length - 1
            dump(i) = &HFF
        Next
        ' Header (95 bytes): EE EE, log 1, type 0, user, station, serial, interval 10 s, sensor 0
        ' (%LEL, full scale 100), end tag, start 2024-05-04 08:30:00, lunch break, TWA type.
        Dim hdr(94) As Byte
        hdr(0) = &HEE : hdr(1) = &HEE : hdr(3) = 1
        Text.Encoding.ASCII.GetBytes("USER".PadRight(16), 0, 16, hdr, 5)
        Text.Encoding.ASCII.GetBytes("STATION".PadRight(16), 0, 16, hdr, 21)
        Text.Encoding.ASCII.GetBytes(serial, 0, 20, hdr, 38)
        hdr(59) = 10
        hdr(60) = &H2
        Text.Encoding.ASCII.GetBytes("LEL".PadRight(10), 0, 10, hdr, 61)
        hdr(72) = 100 : hdr(74) = 1 : hdr(75) = &H10
        hdr(84) = &HDD : hdr(85) = &HDD
        hdr(86) = &H9
        Array.Copy(New Byte() {24, 5, 4, 8, 30, 0}, 0, hdr, 87, 6)
        Array.Copy(hdr, 0, dump, &H1800, hdr.Length)
        ' Its data block (EE EE) holds no sample; the rest of the sector is unused, and the next
        ' session's header starts the next sector, an hour later.
        dump(&H185F) = &HEE : dump(&H1860) = &HEE
        Array.Copy(hdr, 0, dump, &H1880, hdr.Length)
        dump(&H1880 + 3) = 2 : dump(&H1880 + 90) = 9
        Dim path As String = IO.Path.Combine(IO.Path.GetDirectoryName(m_LogDb), serial & ".DAT")
        IO.File.WriteAllBytes(path, dump)

        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            ' As DownloadLogs: the reader runs in a sub-transaction of the download's.
            con.BeginTrans()
            Dim ret As Integer = CallPrivate(Of Integer)(dev, "IntervalTrendFileRead", dev.ID, con, path)
            Assert.True(ret = 0, "IntervalTrendFileRead returned " & ret & vbNewLine & AppLogText())
            con.CommitTrans()

            Assert.Equal(1, CInt(con.SelectSqlScalar("SELECT COUNT(*) FROM LOG_HEAD WHERE TYPES = 1 AND SERIALNO = ? AND DATES = ?", serial, New Date(2024, 5, 4, 8, 30, 0))))
        Finally
            con.Disconnect()
        End Try
    End Sub

#End Region

#Region " Rules the writes rest on "

    ''' <summary>
    ''' The 03 window's write sends CheckFactoryValue(1) to AlarmPatternWrite and (2) to
    ''' AlarmPattern2ndWrite: each is its own latching box.
    ''' </summary>
    <Fact>
    Public Sub Series03Window_WritesEachAlarmLatchingToItsOwnCommand()
        Dim sent(1) As Integer
        RunOnSta(Sub()
                     Using f As New frmDevice03()
                         f.chkAlarmLatching.Checked = True
                         f.chkAlarmLatching2nd.Checked = False
                         sent(0) = CallPrivate(Of Integer)(f, "CheckFactoryValue", 1)
                         sent(1) = CallPrivate(Of Integer)(f, "CheckFactoryValue", 2)
                     End Using
                 End Sub)

        Assert.Equal(New Integer() {1, 0}, sent)
    End Sub

    ''' <summary>
    ''' A warning above the sensor's full scale is refused before the detector is addressed:
    ''' SerialNumberRead, the first exchange, would have cleared SerialNumber.Read.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_RefusesAlarmOutsideFullScaleBeforeWriting()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000002", "EAGLE2")
        SetStructField(dev, "m_SerialNumber", "Read", "E2TEST00000000000002")

        Dim result As Integer = 0
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         Dim fullScale As Single = CSng(f.dgvSensor.Item("FULL_SCALE", 0).Value)
                         f.dgvSensor.Item("Warning", 0).Value = CStr(fullScale + 1)
                         result = CallPrivate(Of Integer)(f, "SettingDeviceAndInsertDeviceLog", dev)
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Assert.Equal(-1, result)
        Assert.Equal("E2TEST00000000000002", dev.SerialNumber.Read)
    End Sub

    ''' <summary>
    ''' The sensor grid's own edit check refuses a warning above full scale and accepts one below.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_SensorGridEditRefusesAlarmOutsideFullScale()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000003", "EAGLE2")

        Dim tooHigh, inRange As Boolean
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         Dim fullScale As Single = CSng(f.dgvSensor.Item("FULL_SCALE", 0).Value)
                         f.dgvSensor.CurrentCell = f.dgvSensor.Item("Warning", 0)
                         tooHigh = ValidateSensorEdit(f, CStr(fullScale + 1))
                         inRange = ValidateSensorEdit(f, CStr(fullScale / 2))
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Assert.True(tooHigh, "a warning above full scale must be cancelled")
        Assert.False(inRange, "a warning within full scale must be accepted")
    End Sub

    ''' <summary>
    ''' The EAGLE2 holds 128 station IDs; a 129th row in the station list is refused before the
    ''' detector is addressed.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_RefusesStationListLongerThanDetectorHolds()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TEST00000000000004", "EAGLE2")
        SetStructField(dev, "m_SerialNumber", "Read", "E2TEST00000000000004")

        Dim result As Integer = 0
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         f.dgvStation.Rows.Add(New String() {"129", "EXTRA"})
                         result = CallPrivate(Of Integer)(f, "SettingDeviceAndInsertDeviceLog", dev)
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Assert.Equal(-1, result)
        Assert.Equal("E2TEST00000000000004", dev.SerialNumber.Read)
    End Sub

    ''' <summary>
    ''' The CX2 list writes refuse more entries than the detector's 128 slots before the exchange
    ''' starts (the command timeout is set only once a frame is about to go out).
    ''' </summary>
    <Fact>
    Public Sub Cx2_StationAndUserListsLongerThanDetectorHoldsAreRefused()
        Dim dev As New CX2
        Dim tooLong(128) As String
        For i As Integer = 0 To tooLong.Length - 1
            tooLong(i) = "ID" & i
        Next
        SetField(dev, "m_CommTimeOut", -7)

        Assert.Equal(-9, dev.StationIDWrite(tooLong))
        Assert.Equal(-9, dev.UserIDWrite(tooLong))
        Assert.Equal(-7, CInt(GetField(dev, "m_CommTimeOut")))
        Assert.Equal(128, dev.StationID.Read.List.Length)
        Assert.Null(dev.StationID.Read.List(0))
    End Sub

#End Region

#Region " Timed notice "

    <Fact>
    Public Sub TimingDialog_ShowsBothMessagesAndClosesItself()
        Dim texts As New List(Of String)
        Dim elapsed As TimeSpan
        RunOnSta(Sub()
                     Using f As New frmTimingDialog
                         f.Message1 = "first line"
                         f.Message2 = "second line"
                         f.CloseSecond = 1
                         AddHandler f.Shown, Sub() texts.AddRange(New String() {f.lblMessage1.Text, f.lblMessage2.Text})
                         Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
                         f.ShowDialog()
                         elapsed = sw.Elapsed
                     End Using
                 End Sub)

        Assert.Equal(New String() {"first line", "second line"}, texts.ToArray())
        Assert.InRange(elapsed.TotalSeconds, 0.5, 10)
    End Sub

    ''' <summary>
    ''' A detector taken out of its cradle closes its window once the ten-second notice is gone.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_ClosesAfterTheEjectNotice()
        Dim id As Integer = InsertLogRow(NewEagle2(), "E2TEST00000000000003", "EAGLE2")
        Dim closed As Boolean
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         f.CloseByDeviceEject()
                         closed = f.IsDisposed OrElse Not f.Visible
                     End Using
                 End Sub)
        Assert.True(closed)
    End Sub

#End Region

#Region " Helpers "

    ''' <summary>
    ''' What the program logged, for failure messages.
    ''' </summary>
    Private Function AppLogText() As String
        Dim text As String = LogTestEnv.AppLogText()
        Return text.Substring(Math.Min(m_LogStart, text.Length))
    End Function

    ''' <summary>
    ''' Fills every empty text of the detector (as a detector read would), gives it the serial
    ''' number, model and IDs, docks it in a stand-in cradle and lets the family's own
    ''' InsertDeviceLog write the log rows. Returns the new device log ID.
    ''' </summary>
    Private Function InsertLogRow(ByVal dev As BaseDevice, ByVal serial As String, ByVal model As String) As Integer
        FillEmptyTexts(dev, 0)
        dev.SerialNo = serial
        SetField(dev, "m_Model", model)
        SetStructField(dev, "m_SerialNumber", "Read", serial)
        ' Settings a detector read gives, within the ranges the windows show.
        SetStructField(dev, "m_CalibrationInterval", "Read", 30)
        SetStructField(dev, "m_IntervalTrendCycle", "Read", 60)
        SetStructField(dev, "m_LCDBacklightTime", "Read", 30)
        SetStructField(dev, "m_LCDContrast", "Read", 8)
        SetStructField(dev, "m_BumpInterval", "Read", 30)
        SetStructField(dev, "m_BumpCond", "BumpTime", 30)
        SetStructField(dev, "m_BumpCond", "threshold", 20)
        SetStructField(dev, "m_BumpCond", "BumpFailCalTime", 90)
        If dev.Station = "" Then dev.Station = "STATION"
        If dev.User = "" Then dev.User = "USER"
        Dim cradle As New FakeCradle
        FillEmptyTexts(cradle, 0)
        dev.Cradle = cradle

        ' As at docking: PreInserDeviceLog registers the serial number, then the download's
        ' InsertDeviceLog writes the full rows.
        Dim ret As Integer = CallPrivate(Of Integer)(dev, "PreInserDeviceLog", dev)
        Assert.True(ret = 0, "PreInserDeviceLog returned " & ret & vbNewLine & AppLogText())
        Dim id As Integer = g_deviceID
        g_deviceID += 1
        Dim con As New OleDbCon(m_LogDb, "<MDB_PASSWORD>", 1000, 10)
        Try
            ret = dev.InsertDeviceLog(1, id, con, Now)
            Assert.True(ret = 0, "InsertDeviceLog returned " & ret & vbNewLine & AppLogText())
        Finally
            con.Disconnect()
        End Try
        Return id
    End Function

    ''' <summary>
    ''' A detector as after a download, for the history inserts: texts and dates filled, serial
    ''' number, model and IDs set, sensors 1 to 6 named and each channel on its own port.
    ''' </summary>
    Private Shared Sub PrepareForHistory(ByVal dev As BaseDevice, ByVal serial As String, ByVal model As String)
        FillEmptyTexts(dev, 0)
        dev.SerialNo = serial
        SetField(dev, "m_Model", model)
        SetStructField(dev, "m_SerialNumber", "Read", serial)
        ' The ROM number is stored as a number.
        SetStructField(dev, "m_RomNumber", "Read", "100")
        If dev.Station = "" Then dev.Station = "STATION"
        If dev.User = "" Then dev.User = "USER"
        For i As Integer = 0 To dev.SensorCmdCount - 1
            dev.Name.Read.Data(i) = "G" & (i + 1)
            dev.FullScale.Read.Data(i) = 100
            dev.Digit.Read.Data(i) = 1
            dev.GasCombination.Read.Sensor(i) = CInt(2 ^ i)
            ' Unit code 1 (%LEL), as the detector gives it.
            dev.Unit.Read.Data(i) = "1"
        Next
    End Sub

    ''' <summary>
    ''' An EAGLE2 with a station and user in use (entry 1 of each list), as after a download.
    ''' </summary>
    Private Function NewEagle2() As EAGLE2
        Dim dev As New EAGLE2
        FillEmptyTexts(dev, 0)
        For i As Integer = 0 To dev.StationID.Read.List.Length - 1
            dev.StationID.Read.List(i) = ("ST" & (i + 1)).PadRight(16)
        Next
        For i As Integer = 0 To dev.UserID.Read.List.Length - 1
            dev.UserID.Read.List(i) = ("US" & (i + 1)).PadRight(16)
        Next
        Dim su As ValueType = CType(GetField(dev, "m_station_user"), ValueType)
        Dim rd As ValueType = CType(su.GetType().GetField("Read").GetValue(su), ValueType)
        rd.GetType().GetField("Station").SetValue(rd, 1)
        rd.GetType().GetField("User").SetValue(rd, 1)
        su.GetType().GetField("Read").SetValue(su, rd)
        SetField(dev, "m_station_user", su)
        ' Sensors: full scale 100 with no decimals, names set.
        For i As Integer = 0 To dev.SensorCmdCount - 1
            dev.Name.Read.Data(i) = "G" & i
            dev.FullScale.Read.Data(i) = 100
            dev.Digit.Read.Data(i) = 1
        Next
        ' A detector's password has 4 digits; the window's password box keeps the focus (and the
        ' window open) with any other length.
        SetStructField(dev, "m_Password", "Read", "1234")
        Return dev
    End Function

    ''' <summary>
    ''' Replaces every Nothing text and every empty date (fields, array elements, and those inside
    ''' structures and arrays of structures) of the object target with "" and READ_DATE, as a
    ''' detector read fills them, so that the insert code stores no NULL text or year-1 date.
    ''' </summary>
    Private Shared Sub FillEmptyTexts(ByVal target As Object, ByVal depth As Integer)
        FillFields(target.GetType(), Function(f) f.GetValue(target), Sub(f, v) f.SetValue(target, v), depth)
    End Sub

    ''' <summary>
    ''' As FillEmptyTexts for a boxed structure. It is typed ValueType because Visual Basic copies
    ''' a boxed structure whenever it passes it on as Object, which would lose the changes.
    ''' </summary>
    Private Shared Sub FillStructTexts(ByVal target As ValueType, ByVal depth As Integer)
        FillFields(target.GetType(), Function(f) f.GetValue(target), Sub(f, v) f.SetValue(target, v), depth)
    End Sub

    Private Shared Sub FillFields(ByVal t As Type, ByVal getter As Func(Of FieldInfo, Object), ByVal setter As Action(Of FieldInfo, Object), ByVal depth As Integer)
        If depth > 5 Then Exit Sub
        Do While t IsNot Nothing AndAlso t IsNot GetType(Object) AndAlso t IsNot GetType(ValueType)
            For Each f As FieldInfo In t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                Dim ft As Type = f.FieldType
                If ft Is GetType(String) Then
                    If getter(f) Is Nothing Then setter(f, "")
                ElseIf ft Is GetType(Date) Then
                    If CDate(getter(f)) = Date.MinValue Then setter(f, READ_DATE)
                ElseIf ft.IsArray Then
                    Dim arr As Array = TryCast(getter(f), Array)
                    If arr IsNot Nothing AndAlso arr.Rank = 1 Then
                        For i As Integer = 0 To arr.Length - 1
                            If ft.GetElementType() Is GetType(String) Then
                                If arr.GetValue(i) Is Nothing Then arr.SetValue("", i)
                            ElseIf ft.GetElementType() Is GetType(Date) Then
                                If CDate(arr.GetValue(i)) = Date.MinValue Then arr.SetValue(READ_DATE, i)
                            ElseIf IsPlainStructure(ft.GetElementType()) Then
                                Dim el As ValueType = CType(arr.GetValue(i), ValueType)
                                FillStructTexts(el, depth + 1)
                                arr.SetValue(el, i)
                            End If
                        Next
                    End If
                ElseIf IsPlainStructure(ft) Then
                    Dim boxed As ValueType = CType(getter(f), ValueType)
                    FillStructTexts(boxed, depth + 1)
                    setter(f, boxed)
                End If
            Next
            t = t.BaseType
        Loop
    End Sub
    Private Shared Function IsPlainStructure(ByVal t As Type) As Boolean
        Return t.IsValueType AndAlso Not t.IsPrimitive AndAlso Not t.IsEnum AndAlso t IsNot GetType(Date) AndAlso t IsNot GetType(Decimal)
    End Function

    Private Shared Function FindField(ByVal t As Type, ByVal name As String) As FieldInfo
        Do While t IsNot Nothing
            Dim f As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f
            t = t.BaseType
        Loop
        Throw New MissingFieldException(name)
    End Function

    Private Shared Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return FindField(target.GetType(), name).GetValue(target)
    End Function

    Private Shared Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        FindField(target.GetType(), name).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Sets member of the structure held in field name of target (e.g. m_SerialNumber.Read).
    ''' </summary>
    Private Shared Sub SetStructField(ByVal target As Object, ByVal name As String, ByVal member As String, ByVal value As Object)
        Dim boxed As ValueType = CType(GetField(target, name), ValueType)
        Dim m As FieldInfo = boxed.GetType().GetField(member)
        If value IsNot Nothing OrElse Not m.FieldType.IsValueType Then
            m.SetValue(boxed, value)
        End If
        SetField(target, name, boxed)
    End Sub

    Private Shared Function CallPrivate(Of T)(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As T
        Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return CType(m.Invoke(target, args), T)
    End Function

    ''' <summary>
    ''' Runs the sensor grid's Validating check on text as the editing text box would, and returns
    ''' whether the edit was cancelled.
    ''' </summary>
    Private Shared Function ValidateSensorEdit(ByVal f As frmDevice, ByVal text As String) As Boolean
        Dim box As New TextBox With {.Text = text}
        Dim e As New ComponentModel.CancelEventArgs
        f.GetType().GetMethod("dgvSensor_Validating", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, New Object() {box, e})
        Return e.Cancel
    End Function

    ''' <summary>
    ''' Runs body on a new STA thread (as the program's UI thread) and rethrows what it threw.
    ''' Every modal window that opens meanwhile (a message box; frmTimingDialog excepted) is closed
    ''' by a watchdog timer and fails the test, as does an exception that reaches the message
    ''' loop.
    ''' </summary>
    Private Sub RunOnSta(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim unexpected As New List(Of String)
        Dim th As New Thread(Sub()
                                 Dim onError As ThreadExceptionEventHandler = Sub(sender, e) unexpected.Add(e.Exception.ToString())
                                 AddHandler Application.ThreadException, onError
                                 Dim watchdog As New System.Windows.Forms.Timer With {.Interval = 200}
                                 AddHandler watchdog.Tick, Sub()
                                                               For Each other As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                                                   If other.Modal AndAlso Not TypeOf other Is frmTimingDialog AndAlso Not (m_OnModal IsNot Nothing AndAlso m_OnModal(other)) Then
                                                                       Dim fi As FieldInfo = other.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                                                       Dim text As String = If(fi Is Nothing, other.Text, CStr(fi.GetValue(other)))
                                                                       unexpected.Add(other.GetType().Name & ": " & text)
                                                                       other.Close()
                                                                   End If
                                                               Next
                                                           End Sub
                                 watchdog.Start()
                                 Try
                                     body()
                                 Catch ex As Exception
                                     failure = ex
                                 Finally
                                     watchdog.Stop()
                                     watchdog.Dispose()
                                     RemoveHandler Application.ThreadException, onError
                                 End Try
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        th.Start()
        If Not th.Join(TimeSpan.FromMinutes(2)) Then
            Throw New TimeoutException("the form did not finish within two minutes")
        End If
        Assert.True(unexpected.Count = 0, "unexpected window: " & String.Join(" | ", unexpected) & vbNewLine & AppLogText())
        If failure IsNot Nothing Then
            Throw New Exception(failure.Message & vbNewLine & AppLogText(), failure)
        End If
    End Sub

    ''' <summary>
    ''' Fills a file dialog (under Mono a Form with an editable file name box and a Save or Open
    ''' button) with path and accepts it, and closes the message box whose text is done.
    ''' </summary>
    Friend Shared Function AnswerFileDialog(ByVal path As String, Optional ByVal done As String = "Export Complete") As Func(Of Form, Boolean)
        Return Function(f As Form)
                   Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                   If fi IsNot Nothing Then
                       If CStr(fi.GetValue(f)) <> done Then Return False
                       f.Close()
                       Return True
                   End If
                   Dim box As ComboBox = Nothing
                   Dim accept As Button = Nothing
                   Dim todo As New Stack(Of Control)
                   todo.Push(f)
                   Do While todo.Count > 0
                       Dim c As Control = todo.Pop()
                       If TypeOf c Is ComboBox AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then box = DirectCast(c, ComboBox)
                       If TypeOf c Is Button AndAlso (c.Text.Replace("&", "") = "Save" OrElse c.Text.Replace("&", "") = "Open") Then accept = DirectCast(c, Button)
                       For Each child As Control In c.Controls
                           todo.Push(child)
                       Next
                   Loop
                   If box Is Nothing OrElse accept Is Nothing Then Return False
                   box.Text = path
                   accept.PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Closes a device window whose grid the test edited, without its "save changes?" prompt.
    ''' </summary>
    Private Shared Sub CloseUnsaved(ByVal f As Form)
        SetField(f, "m_IsModify", False)
        SetField(f, "m_IsModifyComment", False)
        f.Close()
    End Sub

    ''' <summary>
    ''' Shows f as the main window's ShowDeviceForm does (owned by the main window) and lets it
    ''' load.
    ''' </summary>
    Private Shared Sub ShowWatched(ByVal f As Form)
        g_MainForm.AddOwnedForm(f)
        f.Show()
        Application.DoEvents()
    End Sub

#End Region

#Region " Device windows: save after the detector left "

    ''' <summary>
    ''' Each device window's OK turns its cradle's polling off and starts the timed save; when the
    ''' detector has left the cradle by the timer tick, the tick turns that cradle's polling back
    ''' on and closes the window after the eject notice, with no error box.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_SaveAfterTheDetectorLeftTurnsPollingBackOnAndCloses()
        SaveAfterTheDetectorLeft(NewEagle2(), "E2SAVE00000000000001", "EAGLE2", Function(id) New frmDevice(id))
    End Sub

    <Fact>
    Public Sub Gx2009Window_SaveAfterTheDetectorLeftTurnsPollingBackOnAndCloses()
        Dim dev As New GX2009
        dev.StationID.Read.List(0) = "STATION"
        dev.UserID.Read.List(0) = "USER"
        SetStructField(dev, "m_Password", "Read", "1234")
        SaveAfterTheDetectorLeft(dev, "GX09SAVE0000000001", "GX-2009", Function(id) New frmDevice2009(id))
    End Sub

    <Fact>
    Public Sub Gx2012Window_SaveAfterTheDetectorLeftTurnsPollingBackOnAndCloses()
        Dim dev As New GX2012
        ' The station and user in use are in the detector's lists, as after a download.
        dev.StationID.Read.List(0) = "STATION"
        dev.UserID.Read.List(0) = "USER"
        ' A password of 4 digits, which the window's password box needs to let the window close.
        SetStructField(dev, "m_Password", "Read", "1234")
        SaveAfterTheDetectorLeft(dev, "GX12SAVE0000000001", "GX-2012", Function(id) New frmDevice2012(id))
    End Sub

    Private Sub SaveAfterTheDetectorLeft(ByVal dev As BaseDevice, ByVal serial As String, ByVal model As String, ByVal newWindow As Func(Of Integer, Form))
        Dim id As Integer = InsertLogRow(dev, serial, model)
        Dim cradle As New FakeCradle
        Dim oldCradles As Cradles = g_Cradles
        g_Cradles = New Cradles()
        g_Cradles.Add(cradle)
        cradle.EnablePolling = True
        m_OnModal = Function(box As Form)
                        Dim fi As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                        If fi Is Nothing OrElse CStr(fi.GetValue(box)) <> g_ClsAppMessage.GetMessage("Message005") Then Return False
                        box.DialogResult = DialogResult.Yes
                        Return True
                    End Function
        Dim shown As New Dictionary(Of String, Object)
        Try
            RunOnSta(Sub()
                         Dim f As Form = newWindow(id)
                         ShowWatched(f)
                         dev.SerialNo = f.Controls.Find("txtHeaderSerialNo", True)(0).Text
                         cradle.Device = dev
                         dev.Cradle = cradle
                         SetField(f, "m_IsModify", True)
                         CallPrivate(Of Object)(f, "btnOK_Click", f.Controls.Find("btnOK", True)(0), EventArgs.Empty)
                         shown("pollingInSave") = cradle.EnablePolling
                         ' The detector is taken out before the tick.
                         cradle.Device = Nothing
                         CallPrivate(Of Object)(f, "tmrSave_Tick", Nothing, EventArgs.Empty)
                         shown("closed") = f.IsDisposed
                         If Not f.IsDisposed Then CloseUnsaved(f)
                     End Sub)
        Finally
            m_OnModal = Nothing
            g_Cradles = oldCradles
        End Try

        Assert.False(CBool(shown("pollingInSave")))
        Assert.True(cradle.EnablePolling, "the cradle's polling stays off")
        Assert.True(CBool(shown("closed")), "the window stays open")
    End Sub

#End Region

End Class

''' <summary>
''' Stand-in for a docking station in the tests that only need a detector's cradle data (ROM
''' number, serial number) for the log rows. Its port "none" never opens, and every cradle command
''' answers 0.
''' </summary>
Friend Class FakeCradle
    Inherits BaseCradle

    Public Sub New()
        MyBase.New("none")
    End Sub

    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Return 0
    End Function
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Return 0
    End Function
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Return 0
    End Function
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Return 0
    End Function
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Return 0
    End Function
    Public Overrides Function BalvePompCradleRead() As Integer
        Return 0
    End Function
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Return 0
    End Function
    Public Overrides Function SerialNumberRead() As Integer
        Return 0
    End Function
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Return 0
    End Function
    Public Overrides Function RomNumberRead() As Integer
        Return 0
    End Function
    Public Overrides Function SUMValueRead() As Integer
        Return 0
    End Function
    Public Overrides Function ChargeStateRead() As Integer
        Return 0
    End Function
    Public Overrides Function ChargeStart() As Integer
        Return 0
    End Function
    Public Overrides Function ChargeStop() As Integer
        Return 0
    End Function
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Return 0
    End Function
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Return 0
    End Function
End Class
