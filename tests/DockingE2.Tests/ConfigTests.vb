Imports System.Collections
Imports System.Collections.Generic
Imports System.Reflection
Imports DockingE2
Imports DockingE2.General

''' <summary>
''' The settings window (frmConfig) and the cylinder list (frmCylinder), opened as the main window
''' opens them (ShowDialog) and driven through their own handlers on a log database made for each
''' test. The message boxes on these paths are answered here and their texts recorded; any other
''' modal window fails the test. Run under xvfb-run with MONO_IOMAP=all (the program's paths use
''' backslashes).
''' </summary>
<Collection("DockingE2 globals")>
Public Class ConfigTests
    Implements IDisposable

    ''' <summary>
    ''' Serial of the device most tests add. AddDevice stores it as SERIALNO in IDS, LOG_HEAD and
    ''' CLATESTHIST, and FileOf uses it as a trend folder name.
    ''' </summary>
    Private Const SERIAL As String = "CF0001"
    ''' <summary>
    ''' Serial of a second device, used only where one device is exported and the other must stay as
    ''' it was.
    ''' </summary>
    Private Const OTHER_SERIAL As String = "CF0002"
    ''' <summary>
    ''' Trend subfolder given to FileOf, which runs it through SwitchRL before joining it into the
    ''' path.
    ''' </summary>
    Private Const FOLDER As String = "05/24"
    ''' <summary>
    ''' Base time of the rows AddDevice inserts: interval logs at it and one hour later, power logs
    ''' one and two days later.
    ''' </summary>
    Private Shared ReadOnly LOG_DATE As Date = New Date(2024, 5, 2, 9, 30, 0)

    ''' <summary>
    ''' Watches for modal windows while a test runs and hands each one to OnModal, which the
    ''' constructor sets. Tests call AssertNone once their dialog path is done.
    ''' </summary>
    Private ReadOnly m_Guard As New ModalGuard
    ''' <summary>Texts of the message boxes shown, in order.</summary>
    Private ReadOnly m_Shown As New List(Of String)
    ''' <summary>Answers for the next message boxes; OK when empty.</summary>
    Private ReadOnly m_Answers As New Queue(Of DialogResult)
    ''' <summary>
    ''' Forms under test. OnModal lets them stay open, and Dispose disposes every one still listed.
    ''' RunDialog's watchdog removes a dialog it has already disposed.
    ''' </summary>
    Private ReadOnly m_Dialogs As New List(Of Form)
    ''' <summary>
    ''' The g_Setting instance found at construction. Dispose compares it by reference to see
    ''' whether a saved dialog installed a new one.
    ''' </summary>
    Private ReadOnly m_OldSetting As Setting

    ''' <summary>
    ''' Each test gets its own log database. g_Cradles is shared across the collection, so it is
    ''' created only when no earlier test has made one.
    ''' </summary>
    Public Sub New()
        LogTestEnv.NewLogDb()
        If g_Cradles Is Nothing Then g_Cradles = New Cradles()
        m_OldSetting = g_Setting
        m_Guard.OnModal = AddressOf OnModal
    End Sub

    ''' <summary>
    ''' Dialogs are disposed before the guard, so the guard is still there while they close.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In m_Dialogs
            f.Dispose()
        Next
        m_Guard.Dispose()
        ' A saved dialog replaced g_Setting: the old one goes back, into the INI and M_RIGHTUSE too.
        If g_Setting IsNot m_OldSetting Then
            g_Setting = m_OldSetting
            g_Setting.WriteSetting()
        End If
    End Sub

#Region "Parameter tab"

    ''' <summary>
    ''' Each control is set to the opposite of the current setting, or to a fixed number, so each
    ''' assertion below passes only if the value was saved, whatever state the INI starts in. The
    ''' single queued Yes answers the save prompt.
    ''' </summary>
    <Fact>
    Public Sub Parameters_ChangedAndSaved_LandInIniAndSetting()
        Dim before As Setting = g_Setting
        Dim frm As New frmConfig
        Dim changePara As Boolean
        m_Answers.Enqueue(DialogResult.Yes)     ' Message005: save?

        Dim result As DialogResult = RunDialog(frm, Sub()
            ' Filling the controls from the settings is no edit.
            Assert.False(CBool(GetPrivate(frm, "m_IsModify")))
            ' Before any edit, the window must show the running settings; these two checks sample
            ' that.
            Assert.Equal(CInt(before.BumpTestInterval), CInt(frm.nudAutoBumpInterval.Value))
            Assert.Equal(CInt(before.CylinderWillExpireNotice), CInt(frm.nudExpireNotice.Value))

            frm.chkManualBump.Checked = Not before.CanBumpTest
            frm.chkAutoBump.Checked = Not before.AutoBumpTest
            frm.chkFastBump.Checked = Not before.FastBump
            ' A radio button cannot be unchecked directly, so the other button of each pair is
            ' checked to flip the all-gas choice.
            If before.AutoBumpAllGas Then frm.rdoBump4gas.Checked = True Else frm.rdoBumpAllgas.Checked = True
            ' The bump valve time is kept as text: both Setting objects and the INI are expected
            ' to hold "90".
            frm.cmbBumpTime.SelectedItem = "90"
            frm.nudAutoBumpInterval.Value = 7
            frm.nudThreshold.Value = 35
            frm.chkManualCal.Checked = Not before.CanCalibration
            frm.chkAutoCal.Checked = Not before.AutoCalibration
            If before.AutoCalAllGas Then frm.rdoCal4gas.Checked = True Else frm.rdoCalAllgas.Checked = True
            frm.nudAutoCalInterval.Value = 45
            frm.chkEveryTime.Checked = Not before.AutoCalibrationEveryTime
            ' A number typed into the box counts before the box has taken it as its value.
            frm.nudWaitTime.Text = "123"
            frm.chkDownLoad.Checked = Not before.MustReadLogs
            frm.chkClaerLog.Checked = Not before.ClearLogAfterStored
            frm.nudDownLoadInterval.Value = 5
            frm.nudAutoOffTime.Value = 600
            ' The new value comes from the window rather than from before. This one checkbox
            ' drives both CanDeviceParameterSetting and CanDeviceSensorSetting, which are checked
            ' below.
            changePara = Not frm.chkChangePara.Checked
            frm.chkChangePara.Checked = changePara
            frm.nudExpireNotice.Value = 20
            ' m_IsModify was False right after loading and only turns True after these edits.
            Assert.True(CBool(GetPrivate(frm, "m_IsModify")))
            ' Every save needs a password of 5 to 12 characters.
            frm.txtNewPassword.Text = "abcde1"
            frm.txtReNewPassword.Text = "abcde1"
            ' OK asks Message005 first. The queued Yes lets the save go ahead, and the window
            ' closes with DialogResult.OK.
            frm.btnOK.PerformClick()
        End Sub)

        ' Exactly one message box came up, and no other modal window.
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal(New String() {Msg("Message005")}, m_Shown.ToArray())
        m_Guard.AssertNone()

        ' The running settings and a fresh read of SDM-E2.ini and M_RIGHTUSE agree.
        Dim ini As String = g_Setting.IniFileName
        ' A new Setting read from the same INI must match the running one, and ReadSetting must
        ' return 0. The loop checks both objects value by value.
        Dim reread As New Setting(ini)
        Assert.Equal(0, reread.ReadSetting())
        For Each s As Setting In New Setting() {g_Setting, reread}
            Assert.Equal(Not before.CanBumpTest, s.CanBumpTest)
            Assert.Equal(Not before.AutoBumpTest, s.AutoBumpTest)
            Assert.Equal(Not before.FastBump, s.FastBump)
            Assert.Equal(Not before.AutoBumpAllGas, s.AutoBumpAllGas)
            Assert.Equal("90", s.ValveOpenTimeBumpTest)
            Assert.Equal(7, CInt(s.BumpTestInterval))
            Assert.Equal(35, CInt(s.BumpTestThreshold))
            Assert.Equal(Not before.CanCalibration, s.CanCalibration)
            Assert.Equal(Not before.AutoCalibration, s.AutoCalibration)
            Assert.Equal(Not before.AutoCalAllGas, s.AutoCalAllGas)
            Assert.Equal(45, CInt(s.CalibrationInterval))
            Assert.Equal(Not before.AutoCalibrationEveryTime, s.AutoCalibrationEveryTime)
            Assert.Equal(123, CInt(s.WaitingTimeForAutoProcess))
            Assert.Equal(Not before.MustReadLogs, s.MustReadLogs)
            Assert.Equal(Not before.ClearLogAfterStored, s.ClearLogAfterStored)
            Assert.Equal(5, CInt(s.DownLoadInterval))
            Assert.Equal(600, CInt(s.WaitingTimeForAutoPowerOff))
            Assert.Equal(changePara, s.CanDeviceParameterSetting)
            Assert.Equal(changePara, s.CanDeviceSensorSetting)
            Assert.Equal(20, CInt(s.CylinderWillExpireNotice))
            Assert.Equal("abcde1", s.Password)
        Next
        ' Raw INI reads pin down the section and the text form of each value. For example, a bump
        ' interval of 7 is stored as "7" under IntervalSetting.
        Dim file As New IniFile
        Assert.Equal("90", file.ReadValueFromIniFile("ParameterSetting", "ValveOpenTimeBumpTest", "", ini))
        Assert.Equal("123", file.ReadValueFromIniFile("ParameterSetting", "WaitingTimeForAutoProcess", "", ini))
        Assert.Equal("20", file.ReadValueFromIniFile("DisplaySetting", "CylinderWillExpireNotice", "", ini))
        Assert.Equal("7", file.ReadValueFromIniFile("IntervalSetting", "BumpTestInterval", "", ini))
        ' The main window follows the rights.
        Assert.Equal(g_Setting.CanBumpTest, g_MainForm.btnBump.Enabled)
    End Sub

    <Fact>
    Public Sub SavedSettings_KeepTheCylinderListVersion_SoTheNextReadAppendsNoCylinders()
        ' The cylinder count before the write is the reference. Reading back what the Clone wrote
        ' must give the same count, not a longer list.
        Dim count As Integer = g_Setting.CylinderCount
        ' The settings window saves a Clone of the running settings.
        Dim copy As Setting = g_Setting.Clone()
        Assert.Equal(0, copy.WriteSetting())
        ' WriteSetting records CylinderListVersion as "1" under the Last section. The count check
        ' below shows that a read of this INI adds no cylinders.
        Assert.Equal("1", New IniFile().ReadValueFromIniFile("Last", "CylinderListVersion", "", copy.IniFileName))
        Dim reread As New Setting(copy.IniFileName)
        Assert.Equal(0, reread.ReadSetting())
        Assert.Equal(count, reread.CylinderCount)
    End Sub

    <Fact>
    Public Sub Password_TooShort_IsRefused()
        ' The settings object and the stored password are captured so the test can show that the
        ' refusal changes neither g_Setting, M_RIGHTUSE nor the INI.
        Dim before As Setting = g_Setting
        Dim password As String = ReadRight("Password")
        Dim frm As New frmConfig
        ' Answers are used in order: the first OK closes the length warning, and the second
        ' confirms leaving without saving.
        m_Answers.Enqueue(DialogResult.OK)      ' Message095: the password length
        m_Answers.Enqueue(DialogResult.OK)      ' Message056: leave without saving

        Dim result As DialogResult = RunDialog(frm, Sub()
            frm.chkAutoCal.Checked = Not before.AutoCalibration
            ' Four characters is one short of the five-character minimum, so OK must refuse to
            ' save.
            frm.txtNewPassword.Text = "abcd"
            frm.txtReNewPassword.Text = "abcd"
            frm.btnOK.PerformClick()
            ' Refused: the window stays open with the edits.
            Assert.True(frm.Visible)
            Assert.Equal(Not before.AutoCalibration, frm.chkAutoCal.Checked)
            frm.btnCancel.PerformClick()
        End Sub)

        Assert.Equal(DialogResult.Cancel, result)
        Assert.Equal(New String() {Msg("Message095"), Msg("Message056")}, m_Shown.ToArray())
        m_Guard.AssertNone()
        Assert.Same(before, g_Setting)
        Assert.Equal(password, ReadRight("Password"))
        ' The INI holds the boolean's ToString form, so the unchanged value is compared as text.
        Assert.Equal(before.AutoCalibration.ToString(), New IniFile().ReadValueFromIniFile("ParameterSetting", "AutoCalibration", "", g_Setting.IniFileName))
    End Sub

    <Fact>
    Public Sub ParameterEdit_Cancelled_IsNotSaved()
        Dim before As Setting = g_Setting
        Dim interval As Integer = before.BumpTestInterval
        Dim frm As New frmConfig
        m_Answers.Enqueue(DialogResult.OK)      ' Message056: leave without saving

        Dim result As DialogResult = RunDialog(frm, Sub()
            ' The new interval is 9, or 8 when the current one is already 9, so it always differs
            ' from the saved value.
            frm.nudAutoBumpInterval.Value = If(interval = 9, 8, 9)
            frm.chkDownLoad.Checked = Not before.MustReadLogs
            frm.btnCancel.PerformClick()
        End Sub)

        ' Cancel after edits shows Message056; answering OK leaves with DialogResult.Cancel and
        ' nothing written.
        Assert.Equal(DialogResult.Cancel, result)
        Assert.Equal(New String() {Msg("Message056")}, m_Shown.ToArray())
        m_Guard.AssertNone()
        Assert.Same(before, g_Setting)
        Assert.Equal(interval, CInt(g_Setting.BumpTestInterval))
        Dim ini As String = g_Setting.IniFileName
        Assert.Equal(CStr(interval), New IniFile().ReadValueFromIniFile("IntervalSetting", "BumpTestInterval", "", ini))
        Assert.Equal(before.MustReadLogs.ToString(), New IniFile().ReadValueFromIniFile("ParameterSetting", "MustReadLogs", "", ini))
    End Sub

#End Region

#Region "Database tab"

    <Fact>
    Public Sub BrowsedFile_Refused_IsNotStored()
        ' Data location before browsing; a refused file must not replace it.
        Dim location As String = g_Setting.DataLocation
        Dim frm As New frmConfig
        ' The open dialog is given the system database (no IDS table) and its Open button.
        m_Guard.OnModal = Function(f As Form) DeviceTests.AnswerFileDialog(g_SysDataLocation)(f) OrElse OnModal(f)

        ' The guard first offers each modal window to the file-dialog answerer and falls back to
        ' OnModal for message boxes.
        RunDialog(frm, Sub()
            frm.tabOption.SelectedTab = frm.tpgDatabase
            ' The browse handler is invoked directly, with the button and the empty event
            ' arguments a click would pass.
            CallPrivate(frm, "btnRef_Click", frm.btnRef, EventArgs.Empty)
            ' Leaving the box checks the file.
            frm.btnCancel.Focus()
            ' DoEvents processes the focus change before the property is read.
            Application.DoEvents()
            ' m_SettingForInput is a non-public property, not a field, so it is read with
            ' GetProperty rather than GetPrivate. Its DataLocation must still be the one found
            ' before browsing.
            Assert.Equal(location, CType(frm.GetType().GetProperty("m_SettingForInput", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm, Nothing), Setting).DataLocation)
            frm.btnCancel.PerformClick()
        End Sub)

        ' Message090 is the only message box on this path.
        Assert.Equal(New String() {Msg("Message090")}, m_Shown.ToArray())
        m_Guard.AssertNone()
    End Sub

#End Region

#Region "Export and import"

    <Fact>
    Public Sub ExportWithRemove_ThenImport_RestoresDevice()
        ' Adds device 1 with log heads 1 to 4 and events 1 and 2, then writes a three-byte trend
        ' file where FileOf places it for that device.
        AddDevice(1, SERIAL, 1, 1)
        Dim trend As String = FileOf(g_Setting.DataLocation, SERIAL, FOLDER, "IV0001")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(trend))
        IO.File.WriteAllBytes(trend, New Byte() {1, 2, 3})
        ' The export target sits beside the log database, so its trend folder lands in the same
        ' directory.
        Dim exported As String = IO.Path.Combine(IO.Path.GetDirectoryName(g_Setting.DataLocation), "Export.mdb")

        Dim frm As New frmConfig
        m_Dialogs.Add(frm)
        ' The form is shown modeless and listed in m_Dialogs, so OnModal leaves it open and
        ' Dispose frees it. DoEvents lets it load and fill the device list.
        frm.Show()
        Application.DoEvents()
        Assert.Equal(1, frm.lvwDevice.Items.Count)
        Assert.Equal(SERIAL, frm.lvwDevice.Items(0).Text)

        ' Export to a new database and remove the device, as btnExport then the timer do it.
        frm.tabOption.SelectedTab = frm.tpgDatabase
        Application.DoEvents()
        frm.rboMDB.Checked = True
        frm.chkRemove.Checked = True
        ' The selection must hold exactly the one device before the work starts.
        frm.lvwDevice.Items(0).Selected = True
        Assert.Equal(1, frm.lvwDevice.SelectedItems.Count)
        ' One synchronous export with removal. Afterwards Message047 has been shown, IDS and
        ' LOG_HEAD are empty, the list is cleared, and the trend file exists under the exported
        ' database's trend folder.
        StartWork(frm, exported, False)
        Assert.Equal(New String() {Msg("Message047")}, m_Shown.ToArray())
        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM IDS"))
        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD"))
        Assert.Equal(0, frm.lvwDevice.Items.Count)
        Assert.True(IO.File.Exists(FileOf(exported, SERIAL, FOLDER, "IV0001")))
        ' With the original trend file deleted, its reappearance after the import can only come
        ' from the exported copy.
        IO.File.Delete(trend)

        ' Import it back.
        StartWork(frm, exported, True)
        ' Message046 follows the import. The counts match what AddDevice made: 4 log heads, 2
        ' interval events under type 1, 2 power events under type 7, 1 calibration row, plus the
        ' note and the HC port row.
        Assert.Equal(New String() {Msg("Message047"), Msg("Message046")}, m_Shown.ToArray())
        m_Guard.AssertNone()
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM IDS WHERE SERIALNO = ? AND [NOTE] = ?", SERIAL, "note " & SERIAL))
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM PORT WHERE GASNAME1 = 'HC' AND ID IN (SELECT ID FROM IDS WHERE SERIALNO = ?)", SERIAL))
        Assert.Equal(4, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SERIALNO = ?", SERIAL))
        Assert.Equal(2, LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO = ? AND TYPES = 1)", SERIAL))
        Assert.Equal(2, LogTestEnv.Count("SELECT COUNT(*) FROM POWER_EVENT WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO = ? AND TYPES = 7)", SERIAL))
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM CLATESTHIST WHERE SERIALNO = ?", SERIAL))
        Assert.Equal(1, frm.lvwDevice.Items.Count)
        Assert.Equal(SERIAL, frm.lvwDevice.Items(0).Text)
        ' The trend files come back with the logs.
        Assert.True(IO.File.Exists(trend))
        frm.Close()
    End Sub

    <Fact>
    Public Sub Import_OfExportedDatabase_RestoresItsRows()
        ' Two devices with separate keys. SERIAL uses log heads 1 to 4 and events 1 and 2;
        ' OTHER_SERIAL uses log heads 5 to 8 and events 5 and 6. Nothing collides before the
        ' import.
        AddDevice(1, SERIAL, 1, 1)
        AddDevice(2, OTHER_SERIAL, 5, 5)
        ' SERIAL's rows are kept without keys because the import may give them new ones. The other
        ' device's rows keep their keys, which must not change.
        Dim mine As Dictionary(Of String, List(Of String)) = DeviceRows(SERIAL)
        Dim others As Dictionary(Of String, List(Of String)) = DeviceRows(OTHER_SERIAL, True)
        Dim exported As String = IO.Path.Combine(IO.Path.GetDirectoryName(g_Setting.DataLocation), "One.mdb")
        Dim frm As New frmConfig
        m_Dialogs.Add(frm)

        ' The device list is passed as a quoted SQL literal, e.g. 'CF0001'.
        CallPrivate(frm, "ExportDataToMDB", "'" & SERIAL & "'", exported)
        CallPrivate(frm, "RemoveDevice", "'" & SERIAL & "'")
        Assert.Equal(0, LogTestEnv.Count("SELECT COUNT(*) FROM IDS WHERE SERIALNO = ?", SERIAL))
        ' When the file's device is not in the database, the import returns 0 and shows no message
        ' box.
        Assert.Equal(0, CInt(CallPrivate(frm, "ImportDataFromMDB", exported)))
        Assert.Empty(m_Shown)

        ' Every row comes back with its values (keys aside); the other device is untouched.
        Dim back As Dictionary(Of String, List(Of String)) = DeviceRows(SERIAL)
        For Each table As String In mine.Keys
            Assert.True(mine(table).Count > 0, table)
            Assert.Equal(mine(table), back(table))
        Next
        Dim othersNow As Dictionary(Of String, List(Of String)) = DeviceRows(OTHER_SERIAL, True)
        For Each table As String In others.Keys
            Assert.Equal(others(table), othersNow(table))
        Next
        ' New keys do not collide, and the logs' details follow their new headers.
        Assert.Equal(LogTestEnv.Count("SELECT COUNT(*) FROM IDS"), LogTestEnv.Count("SELECT COUNT(DISTINCT ID) FROM IDS"))
        ' Each key column is checked by comparing its row count with its distinct count; any
        ' duplicate key makes the two differ.
        Assert.Equal(LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD"), LogTestEnv.Count("SELECT COUNT(DISTINCT SEQNO) FROM LOG_HEAD"))
        Assert.Equal(LogTestEnv.Count("SELECT COUNT(*) FROM INTERVAL_EVENT"), LogTestEnv.Count("SELECT COUNT(DISTINCT SEQNO) FROM INTERVAL_EVENT"))
        Assert.Equal(LogTestEnv.Count("SELECT COUNT(*) FROM POWER_EVENT"), LogTestEnv.Count("SELECT COUNT(DISTINCT SEQNO) FROM POWER_EVENT"))

        ' The same file again asks first; Cancel imports nothing.
        m_Answers.Enqueue(DialogResult.Cancel)
        ' With Cancel queued, the prompt (Message055 and Message008 joined by a line break) ends
        ' the import with -2. After that the queue is empty, so OnModal answers OK, and the next
        ' import relies on this.
        Assert.Equal(-2, CInt(CallPrivate(frm, "ImportDataFromMDB", exported)))
        Assert.Equal(New String() {Msg("Message055") & vbCrLf & Msg("Message008")}, m_Shown.ToArray())
        Assert.Equal(2, LogTestEnv.Count("SELECT COUNT(*) FROM IDS"))
        ' There are still 2 devices and 8 log heads (4 each), so the cancelled import added
        ' nothing.
        Assert.Equal(8, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD"))

        ' OK imports it again: the file's latest calibration row replaces the one here, and the
        ' file keeps its own.
        Assert.Equal(0, CInt(CallPrivate(frm, "ImportDataFromMDB", exported)))
        ' After the second import, SERIAL still has one CLATESTHIST row here, not two.
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM CLATESTHIST WHERE SERIALNO = ?", SERIAL))
        ' The exported file is opened directly to show the import left its own row there.
        ' Disconnect releases the file afterwards.
        Dim file As New OleDbCon(exported, "", 1000, 10)
        Assert.Equal(1, CInt(file.SelectSqlScalar("SELECT COUNT(*) FROM CLATESTHIST WHERE SERIALNO = ?", SERIAL)))
        file.Disconnect()
        m_Guard.AssertNone()
    End Sub

    <Fact>
    Public Sub ExportWithRemove_WhenTheExportFails_KeepsTheDevice()
        ' Same setup as the export test: device 1, four log heads and a three-byte trend file.
        AddDevice(1, SERIAL, 1, 1)
        Dim trend As String = FileOf(g_Setting.DataLocation, SERIAL, FOLDER, "IV0001")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(trend))
        IO.File.WriteAllBytes(trend, New Byte() {1, 2, 3})
        Dim exported As String = IO.Path.Combine(IO.Path.GetDirectoryName(g_Setting.DataLocation), "Export.mdb")

        Dim frm As New frmConfig
        m_Dialogs.Add(frm)
        frm.Show()
        Application.DoEvents()
        frm.tabOption.SelectedTab = frm.tpgDatabase
        Application.DoEvents()
        frm.rboMDB.Checked = True
        frm.chkRemove.Checked = True
        frm.lvwDevice.Items(0).Selected = True
        ' The trend file is in use, so the folder copy at the end of the export fails.
        Using inUse As New IO.FileStream(trend, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            ' StartWork runs while the trend file is held with FileShare.None. The Using block
            ' releases it before the assertions.
            StartWork(frm, exported, False)
        End Using
        ' Message000 is the only message. The device rows, trend file and list entry all remain,
        ' so no removal followed the failed export.
        Assert.Equal(New String() {Msg("Message000")}, m_Shown.ToArray())
        Assert.Equal(1, LogTestEnv.Count("SELECT COUNT(*) FROM IDS WHERE SERIALNO = ?", SERIAL))
        Assert.Equal(4, LogTestEnv.Count("SELECT COUNT(*) FROM LOG_HEAD WHERE SERIALNO = ?", SERIAL))
        Assert.True(IO.File.Exists(trend))
        Assert.Equal(1, frm.lvwDevice.Items.Count)
        frm.Close()
    End Sub

#End Region

#Region "Cylinder list"

    <Fact>
    Public Sub Cylinder_Added_IsSavedToTCylinder()
        ' T_CYLINDER is in the system database every test shares, so its rows are saved first and
        ' put back in Finally, whatever happens.
        Dim saved As List(Of Object()) = CylinderRows()
        Try
            Dim frm As New frmCylinder
            Dim row As Integer = -1
            Dim expiry As New Date(2031, 6, 30)
            m_Answers.Enqueue(DialogResult.Yes)     ' Message005: save?

            RunDialog(frm, Sub()
                Dim dgv As DataGridView = frm.dgvCylinder
                ' The new cylinder goes into the first row whose name cell (column 1) is DBNull.
                ' Row r is stored as CYLINDERNO r + 1, as the query below assumes.
                For r As Integer = 0 To dgv.RowCount - 1
                    If dgv.Item(1, r).Value Is DBNull.Value Then row = r : Exit For
                Next
                Assert.True(row >= 0)
                ' Name: the list box laid over the cell, then leaving it.
                dgv.CurrentCell = dgv.Item(1, row)
                ' Making the name cell current must bring up cmbCylinder over it. Item 0
                ' corresponds to g_Setting.Cylinder(0) and PartNo(0), which are checked against
                ' NAME and LOTNO below.
                Assert.True(frm.cmbCylinder.Visible)
                frm.cmbCylinder.SelectedIndex = 0
                ' The leave handler is invoked directly, as leaving the box would run it.
                CallPrivate(frm, "cmbCylinder_Leave", frm.cmbCylinder, EventArgs.Empty)
                ' Expiry: the date picker laid over the cell.
                dgv.CurrentCell = dgv.Item(3, row)
                Assert.True(frm.dtpick.Visible)
                frm.dtpick.Value = expiry
                ' The same is done for the date picker. Column 3 is compared with EXPIRATION
                ' below, by date only.
                CallPrivate(frm, "dtpick_Leave", frm.dtpick, EventArgs.Empty)
                ' Column 4 holds the flag that is read back as ACTIVE.
                dgv.Item(4, row).Value = True
                frm.btnOK.PerformClick()
            End Sub)

            Assert.Equal(New String() {Msg("Message005")}, m_Shown.ToArray())
            m_Guard.AssertNone()
            Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
            Try
                ' rd is typed Object, so Read, GetValue and Close are bound late.
                Dim rd As Object = sys.SelectSql("SELECT NAME, LOTNO, EXPIRATION, ACTIVE FROM T_CYLINDER WHERE CYLINDERNO = ?", row + 1)
                Assert.True(rd.Read())
                Assert.Equal(g_Setting.Cylinder(0), CStr(rd.GetValue(0)))
                Assert.Equal(g_Setting.PartNo(0), CStr(rd.GetValue(1)))
                Assert.Equal(expiry, CDate(rd.GetValue(2)).Date)
                Assert.True(CBool(rd.GetValue(3)))
                rd.Close()
            Finally
                sys.Disconnect()
            End Try
        Finally
            RestoreCylinders(saved)
        End Try
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Message texts come from the program's own message table, so asserted texts match what the
    ''' program shows.
    ''' </summary>
    Private Shared Function Msg(ByVal key As String) As String
        Return g_ClsAppMessage.GetMessage(key)
    End Function

    ''' <summary>
    ''' Answers a message box from m_Answers and records its text; leaves the dialogs under test
    ''' alone. Anything else is closed by the guard and fails the test.
    ''' </summary>
    Private Function OnModal(ByVal f As Form) As Boolean
        ' A form under test counts as handled and is left open.
        If m_Dialogs.Contains(f) Then Return True
        ' Only message boxes carry the private msgbox_text field. Any other form gets False, which
        ' leaves it to the guard.
        Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If fi Is Nothing Then Return False
        m_Shown.Add(CStr(fi.GetValue(f)))
        ' When the answer queue is empty the answer is OK. The result is set before Close so that
        ' the box's ShowDialog returns it.
        f.DialogResult = If(m_Answers.Count > 0, m_Answers.Dequeue(), DialogResult.OK)
        f.Close()
        Return True
    End Function

    ''' <summary>
    ''' Shows dlg as the main window does (ShowDialog) and runs script on it once it is up, from a
    ''' timer of its own (message boxes are answered by the guard's timer). The script must close
    ''' the dialog with its buttons; a dialog left open or a failing script fails the test.
    ''' </summary>
    Private Function RunDialog(ByVal dlg As Form, ByVal script As Action) As DialogResult
        ' err carries a script failure out of the modal loop. started keeps the script from
        ' running twice if ticks queue up while it runs.
        Dim err As Exception = Nothing
        Dim started As Boolean = False
        m_Dialogs.Add(dlg)
        ' t checks every 100 ms for the dialog to be visible; watch fires 3 s after the script
        ' returns.
        Dim t As New System.Windows.Forms.Timer With {.Interval = 100}
        Dim watch As New System.Windows.Forms.Timer With {.Interval = 3000}
        AddHandler t.Tick, Sub(sender As Object, e As EventArgs)
                               ' Ticks before the dialog is shown are ignored, so the script only
                               ' ever sees a loaded window.
                               If started OrElse Not dlg.Visible Then Return
                               started = True
                               t.Stop()
                               Try
                                   ' Exceptions are caught here rather than left to escape into
                                   ' ShowDialog's message loop; they are rethrown once ShowDialog
                                   ' returns.
                                   script()
                               Catch ex As Exception
                                   err = ex
                               End Try
                               ' A dialog closes once its loop sees DialogResult; one still up later is stuck.
                               watch.Start()
                           End Sub
        ' If the dialog is still up 3 s after the script, it is disposed to end ShowDialog. It is
        ' also taken out of m_Dialogs so Dispose does not free it again.
        AddHandler watch.Tick, Sub(sender As Object, e As EventArgs)
                                   watch.Stop()
                                   If Not dlg.Visible Then Return
                                   If err Is Nothing Then err = New Xunit.Sdk.XunitException("the dialog was left open")
                                   m_Dialogs.Remove(dlg)
                                   dlg.Dispose()
                               End Sub
        t.Start()
        Dim result As DialogResult
        Try
            ' Runs the modal loop; both timers tick inside it, on this thread.
            result = dlg.ShowDialog()
        Finally
            t.Dispose()
            watch.Dispose()
        End Try
        If err IsNot Nothing Then
            ' The failure text carries every message box shown so far and the application log.
            Throw New Xunit.Sdk.XunitException("dialog script failed: " & err.ToString() & vbLf & String.Join(" | ", m_Shown) & vbLf & LogTestEnv.AppLogText())
        End If
        Return result
    End Function

    ''' <summary>Runs the export (import False) or import of file as btnExport/btnImport start it.</summary>
    Private Sub StartWork(ByVal frm As frmConfig, ByVal file As String, ByVal import As Boolean)
        ' Sets the fields that btnExport or btnImport would set, then runs one tick of tmrWait
        ' synchronously. The work completes within that tick, after which m_fmWaiting must be
        ' Nothing.
        SetPrivate(frm, "m_fileName", file)
        SetPrivate(frm, "m_import", import)
        SetPrivate(frm, "m_fmWaiting", New frmWaiting)
        CallPrivate(frm, "tmrWait_Tick", frm.tmrWait, EventArgs.Empty)
        Assert.Null(GetPrivate(frm, "m_fmWaiting"))
    End Sub

    ''' <summary>
    ''' One device with its settings row, two interval logs (seq, seq + 1) each with an event
    ''' (evSeq, evSeq + 1), two power logs (seq + 2, seq + 3) each with a power event, and its
    ''' latest calibration row.
    ''' </summary>
    Private Shared Sub AddDevice(ByVal id As Integer, ByVal serial As String, ByVal seq As Integer, ByVal evSeq As Integer)
        LogTestEnv.Exec("INSERT INTO IDS (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE, [NOTE]) VALUES (" & _
            "?, 1, 'EAGLE2', ?, 1, 2, 'ST1', 'U1', ?, ?, ?)", id, serial, LOG_DATE, LOG_DATE, "note " & serial)
        ' One PORT row keyed by the device ID, with gas HC; the export test looks for it after the
        ' import.
        LogTestEnv.Exec("INSERT INTO PORT (ID, GASNAME1, FULL_SCALE1, CAL_DATE1) VALUES (?, 'HC', 100, ?)", id, LOG_DATE)
        For i As Integer = 0 To 1
            LogTestEnv.InsertLogHead(seq + i, "IV000" & CStr(i + 1), 1, LOG_DATE.AddHours(i), 5, serial)
            LogTestEnv.InsertIntervalEvent(evSeq + i, seq + i, LOG_DATE.AddHours(i))
            ' Power logs of one device differ only by date, which the duplicate check of type 7 ignores.
            LogTestEnv.InsertLogHead(seq + 2 + i, "PW000" & CStr(i + 1), 7, LOG_DATE.AddDays(i + 1), 1, serial)
            LogTestEnv.Exec("INSERT INTO POWER_EVENT (SEQNO, RELNO, LOGCNT, DATES, POWER_TYPE) VALUES (?, ?, ?, ?, True)", _
                evSeq + i, seq + 2 + i, i + 1, LOG_DATE.AddDays(i + 1))
        Next
        ' The calibration row uses the device ID as its SEQNO, so two devices never share one.
        LogTestEnv.Exec("INSERT INTO CLATESTHIST (SEQNO, USERID, STATIONID, SERIALNO, WRITEDATES) VALUES (?, 'U1', 'ST1', ?, ?)", id, serial, LOG_DATE)
    End Sub

    ''' <summary>
    ''' A device's rows per table, each as its column values joined, sorted; ID, SEQNO and RELNO
    ''' left out unless withKeys.
    ''' </summary>
    Private Shared Function DeviceRows(ByVal serial As String, Optional ByVal withKeys As Boolean = False) As Dictionary(Of String, List(Of String))
        ' Each query takes the serial as its only parameter. PORT and the event tables reach the
        ' device through IDS or LOG_HEAD.
        Dim queries As New Dictionary(Of String, String) From {
            {"IDS", "SELECT * FROM IDS WHERE SERIALNO = ?"},
            {"PORT", "SELECT * FROM PORT WHERE ID IN (SELECT ID FROM IDS WHERE SERIALNO = ?)"},
            {"LOG_HEAD", "SELECT * FROM LOG_HEAD WHERE SERIALNO = ?"},
            {"INTERVAL_EVENT", "SELECT * FROM INTERVAL_EVENT WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO = ?)"},
            {"POWER_EVENT", "SELECT * FROM POWER_EVENT WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO = ?)"},
            {"CLATESTHIST", "SELECT * FROM CLATESTHIST WHERE SERIALNO = ?"}}
        Dim result As New Dictionary(Of String, List(Of String))
        Dim con As New OleDbCon(g_Setting.DataLocation, "", 1000, 10)
        Try
            For Each q As KeyValuePair(Of String, String) In queries
                Dim rows As New List(Of String)
                Dim rd As Object = con.SelectSql(q.Value, serial)
                While rd.Read()
                    Dim cells As New List(Of String)
                    For i As Integer = 0 To rd.FieldCount - 1
                        ' Column names are upper-cased so the key filter does not depend on their
                        ' case.
                        Dim name As String = rd.GetName(i).ToUpperInvariant()
                        If Not withKeys AndAlso (name = "ID" OrElse name = "SEQNO" OrElse name = "RELNO") Then Continue For
                        ' Values are formatted with the invariant culture, so dates and numbers
                        ' give the same text before and after a round trip. For example, a
                        ' POWER_EVENT row without keys keeps LOGCNT, DATES and POWER_TYPE.
                        cells.Add(name & "=" & Convert.ToString(rd.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                    Next
                    rows.Add(String.Join(";", cells))
                End While
                rd.Close()
                ' An ordinal sort makes the list independent of the order in which rows come back.
                rows.Sort(StringComparer.Ordinal)
                result.Add(q.Key, rows)
            Next
        Finally
            con.Disconnect()
        End Try
        Return result
    End Function

    Private Shared Function FileOf(ByVal mdb As String, ByVal serial As String, ByVal folder As String, ByVal names As String) As String
        ' The path is the database's main file name plus "_Trend", then the serial, the SwitchRL
        ' form of the folder, and the name with ".Dat". Backslashes become slashes so System.IO
        ' finds the file on Linux.
        Return (g_ClsStringHandler.GetMainFileName(mdb) & "_Trend\" & serial & "\" & g_ClsOther.SwitchRL(folder) & "\" & names & ".Dat").Replace("\", "/")
    End Function

    Private Shared Function ReadRight(ByVal name As String) As String
        Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
        Try
            ' Reads the ADMIN column of the M_RIGHTUSE row named by OBJECT; the password test
            ' compares it before and after.
            Return CStr(sys.SelectSqlScalar("SELECT ADMIN FROM M_RIGHTUSE WHERE [OBJECT] = ?", name))
        Finally
            sys.Disconnect()
        End Try
    End Function

    Private Shared Function CylinderRows() As List(Of Object())
        Dim rows As New List(Of Object())
        Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
        Try
            ' The six columns are read in the order RestoreCylinders inserts them.
            Dim rd As Object = sys.SelectSql("SELECT CYLINDERNO, LOTNO, EXPIRATION, NAME, ACTIVE, EXTENT FROM T_CYLINDER")
            While rd.Read()
                Dim row(5) As Object
                For i As Integer = 0 To 5
                    row(i) = rd.GetValue(i)
                Next
                rows.Add(row)
            End While
            rd.Close()
        Finally
            sys.Disconnect()
        End Try
        Return rows
    End Function

    ''' <summary>T_CYLINDER in the shipped SDMSys.mdb back as the test found it.</summary>
    Private Shared Sub RestoreCylinders(ByVal rows As List(Of Object()))
        Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
        Try
            ' Deletes every row, then reinserts each saved array as the six positional parameters.
            sys.ExecuteSql("DELETE FROM T_CYLINDER")
            For Each row As Object() In rows
                sys.ExecuteSql("INSERT INTO T_CYLINDER (CYLINDERNO, LOTNO, EXPIRATION, NAME, ACTIVE, EXTENT) VALUES (?,?,?,?,?,?)", row)
            Next
        Finally
            sys.Disconnect()
        End Try
    End Sub

    Private Shared Function GetPrivate(ByVal target As Object, ByVal name As String) As Object
        ' Covers instance non-public fields only. For a name that is not found, GetField returns
        ' Nothing and this line throws a NullReferenceException.
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Private Shared Sub SetPrivate(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    Private Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' Public is included so public handlers are found too; a name that is not found fails the
        ' Assert.
        Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Assert.NotNull(m)
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            ' Invoke wraps the method's exception, so its InnerException is reported to show where
            ' the code under test threw.
            Throw New Xunit.Sdk.XunitException(name & " threw: " & ex.InnerException.ToString())
        End Try
    End Function

#End Region

End Class
