Imports System.Threading
Imports System.ComponentModel
Imports DockingE2.General

Partial Public Class frmMain

    ''' <summary>
    ''' CANCEL shares its value with BaseDevice.EnumStatus.Calibration (6) and BUMP with
    ''' BaseDevice.EnumStatus.Bump (3): RemainAirRefresh and WarmUpWait compare device statuses with
    ''' EnumStatus.CANCEL during a calibration and with EnumStatus.BUMP during a bump test.
    ''' </summary>
    Public Enum EnumStatus
        ''' <summary>
        ''' Members take implicit values counting up from 0 in this order. Inserting or reordering a
        ''' member moves BUMP and CANCEL away from the device statuses they are compared with.
        ''' </summary>
        STANDBY
        POLLING_STOPPED
        CALIBRATION
        BUMP
        LEAK
        ERROR_
        CANCEL
    End Enum

    ''' <summary>
    ''' Log levels for WriteLogList; Information is level 1, shown in every list mode.
    ''' </summary>
    Public Enum enumLogList
        ''' <summary>
        ''' The calls in ExecuteBump pass the literal 1 to WriteLogList, which is the value of this
        ''' member.
        ''' </summary>
        Information = 1
    End Enum

    Private Structure PrintAttr
        Dim Width As Single
        Dim StrFormat As StringFormat
    End Structure

#Region "Invoke delegates"
    ''' <summary>
    ''' Control.Invoke needs a delegate instance. These typed delegates let calls from worker
    ''' threads be marshalled to the UI thread; RefreshDeviceList uses DelegateNone for the
    ''' parameterless rebuild.
    ''' </summary>
    Private Delegate Sub DelegateNone()
    Private Delegate Sub DelegateShort(ByVal value As Short)
    Private Delegate Sub DelegateStr(ByVal value As String)
    Private Delegate Sub DelegateStr2(ByVal value1 As String, ByVal value2 As String)
    Private Delegate Sub DelegateBoolean(ByVal value As Boolean)
#End Region

    ''' <summary>
    ''' Rebuilds the device list on the UI thread. Callers on cradle or worker threads wait until
    ''' the rebuild has finished, as with RefreshDeviceListStatus.
    ''' </summary>
    Public Sub RefreshDeviceList()
        ' InvokeRequired is true on any thread other than the one that created the form. Invoke
        ' runs the rebuild there synchronously and rethrows any exception it raises back on the
        ' calling thread.
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateNone(AddressOf RefreshDeviceList_))
        Else
            ' On the UI thread the rebuild is called directly, with no marshalling.
            RefreshDeviceList_()
        End If
    End Sub

#Region "Form events"

    ''' <summary>
    ''' Prepares the window from the settings, fills the list, then starts the cradle scan and the
    ''' automatic bump/calibration check. Both threads are background threads.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The font is applied before the list is filled, so the items are created with the
            ' configured font.
            Me.Font = g_Setting.Font

            ' The sorter lvwDevice_ColumnClick reads back from the list, so it is set on the list
            ' at once (column 0, ascending: the bracketed cradle address).
            m_Comp = New General.Comparer
            lvwDevice.ListViewItemSorter = m_Comp

            ' The form starts idle, with commands and menu enabled, before either background
            ' thread can start a command.
            Status = EnumStatus.STANDBY
            CommandEnable(0)
            EnableMenu(True)

            ' Same rules as frmConfig.ApplySetting.
            btnBump.Enabled = g_Setting.CanBumpTest
            btnCalibration.Enabled = g_Setting.CanCalibration
            ' Automatic processing needs both bump test and calibration to be allowed. If either
            ' is off, the box is unchecked as well as disabled, so an earlier checked state cannot
            ' carry over.
            If g_Setting.CanBumpTest = False Or g_Setting.CanCalibration = False Then
                chkAuto.Enabled = False
                chkAuto.Checked = False
            Else
                chkAuto.Enabled = True
            End If

            ' Checking the radio raises rdoView_CheckedChanged if its state changes, and that
            ' handler applies View.Details to the list.
            rdoDetails.Checked = True
            tmrStatusTime.Enabled = True

            ' Load already runs on the UI thread, so the rebuild is called directly. The list is
            ' complete before the scan and auto-check threads start.
            RefreshDeviceList_()

            ' The flag is set before the scan thread starts. Closing clears it again before it
            ' aborts the thread.
            g_EnableComCheck = True
            m_COMCheckThread = New Thread(New ThreadStart(AddressOf ComCheckStart))
            ' Background threads do not keep the process alive once the main window has closed.
            m_COMCheckThread.IsBackground = True
            m_COMCheckThread.Name = "ComCheck"
            m_COMCheckThread.Start()

            m_AutoProcThread = New Thread(New ThreadStart(AddressOf AutoProcessCheck))
            m_AutoProcThread.IsBackground = True
            m_AutoProcThread.Name = "AutoProcessCheck"
            m_AutoProcThread.Start()
        Catch ex As Exception
            ' A failure here is logged with its stack trace and the generic Message000 is shown.
            ' The window still opens, with whatever was set up before the failure.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the cradle scan, the automatic check and any running command, then stops every
    ''' cradle's polling and closes its port, as an unplugged cradle is removed in GetCommPort.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            ' The scan flag and the clock timer are stopped first, so neither acts while the
            ' threads and cradles are being torn down.
            g_EnableComCheck = False
            tmrStatusTime.Enabled = False
            ' Threads that were never created are Nothing and are skipped. Abort raises
            ' ThreadAbortException inside a running ExecuteBump, and its handlers flush air and
            ' restore the devices. Abort does not wait for that cleanup to finish.
            For Each t As Thread In New Thread() {m_COMCheckThread, m_AutoProcThread, m_CommandThread}
                If Not t Is Nothing AndAlso t.IsAlive Then
                    t.Abort()
                End If
            Next
            ' The loop runs backwards because RemoveByPort takes the cradle out of g_Cradles. A
            ' forward index would skip the entry that moves into the removed slot.
            For I As Integer = g_Cradles.Count - 1 To 0 Step -1
                Dim cradle As BaseCradle = g_Cradles(I)
                ' Polling is stopped before the cradle is removed by its port.
                cradle.AbortPolling()
                g_Cradles.RemoveByPort(cradle.CommPort)
            Next
        Catch ex As Exception
            ' Errors during closing are only logged. e.Cancel is never set, so the window closes
            ' anyway.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The clock in the status bar; the timer is enabled in Load.
    ''' </summary>
    Private Sub tmrStatusTime_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrStatusTime.Tick
        ' The "G" format gives the general date and long time in the current culture.
        lblDateTime.Text = Format(Now, "G")
    End Sub

#End Region

#Region "Buttons and list"

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel ends the command in progress through StopThread.
        Me.StopThread()
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows frmConfig as a dialog owned by this window, so PollingEnable and RefreshDeviceList_
    ''' see it while it is open. The list is rebuilt afterwards with the settings now in force,
    ''' and the commands a refresh turned off meanwhile come back once no owned form is open.
    ''' </summary>
    Private Sub btnConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Try
            Dim fConfig As New frmConfig
            ' Registering the dialog as owned makes it appear in Me.OwnedForms while ShowDialog
            ' blocks.
            Me.AddOwnedForm(fConfig)
            fConfig.ShowDialog()
            ' The form is removed from OwnedForms before Dispose, so later searches of OwnedForms
            ' never meet a disposed form.
            Me.RemoveOwnedForm(fConfig)
            fConfig.Dispose()
            RefreshDeviceList()
            EnableMenuCheck()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the cylinder list as a dialog owned by this window.
    ''' </summary>
    Private Sub btnCylinders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCylinders.Click
        Try
            Dim fCylinder As New frmCylinder
            Me.AddOwnedForm(fCylinder)
            ' Same ownership pattern as the settings dialog. Nothing is rebuilt afterwards.
            fCylinder.ShowDialog()
            Me.RemoveOwnedForm(fCylinder)
            fCylinder.Dispose()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the log viewer for all devices. An open viewer (also one opened from a device
    ''' window) is switched back to the MAIN view instead of opening a second one.
    ''' </summary>
    Private Sub btnViewLogs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        Try
            Dim fLog As frmLog = Nothing
            ' Only forms owned by this window are searched. Exit For keeps the first frmLog found,
            ' so at most one viewer is reused.
            For Each f As Form In Me.OwnedForms
                If TypeOf f Is frmLog Then
                    fLog = DirectCast(f, frmLog)
                    Exit For
                End If
            Next

            If fLog Is Nothing Then
                ' Load runs initialView.
                fLog = New frmLog(frmLog.enumWhereFrom.MAIN)
                Me.AddOwnedForm(fLog)
                fLog.Show()
            Else
                ' The reused viewer is reset to the all-device view. whereFrom goes back to MAIN
                ' and SerialNo is cleared so it is no longer limited to one device, then
                ' initialView reloads it.
                fLog.whereFrom = frmLog.enumWhereFrom.MAIN
                fLog.SerialNo = ""
                fLog.initialView()
                ' Visible is set in case the viewer was hidden rather than closed.
                fLog.Visible = True
                ' A minimized viewer is restored, which brings it forward. Otherwise Activate
                ' gives it focus.
                If fLog.WindowState = FormWindowState.Minimized Then
                    fLog.WindowState = FormWindowState.Normal
                Else
                    fLog.Activate()
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' RefreshDeviceList_ reads the box, so the list is rebuilt with or without the stored
    ''' devices that are not docked.
    ''' </summary>
    Private Sub chkConnectedDevice_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConnectedDevice.CheckedChanged
        Me.RefreshDeviceList()
    End Sub

    Private Sub rdoView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoDetails.CheckedChanged, rdoLargeIcon.CheckedChanged
        ' One handler serves both radios, and it fires for the radio being unchecked as well.
        ' Testing which radio is now checked means the view is set once, to the right mode.
        If rdoDetails.Checked Then
            lvwDevice.View = View.Details
        ElseIf rdoLargeIcon.Checked Then
            lvwDevice.View = View.LargeIcon
        End If
    End Sub

    ''' <summary>
    ''' Log lines are often wider than the list; a double click shows the whole line as the list's
    ''' tool tip.
    ''' </summary>
    Private Sub lstLog_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLog.DoubleClick
        ' SelectedIndex is -1 when no line is selected, so a double click on empty space changes
        ' nothing.
        If lstLog.SelectedIndex >= 0 Then
            ttpMain.SetToolTip(lstLog, CStr(lstLog.SelectedItem))
        End If
    End Sub

#End Region

#Region "Bump"

    ''' <summary>
    ''' Bump-tests every docked device in BumpStandby against each cylinder row of
    ''' dtbSolenoidAndGas, in table order, the counterpart of ExecuteCalibration. Unless FastBump is
    ''' set, fresh air runs first (AirCal 1: flow check, no zero). For each row the cylinder is
    ''' opened for ValveOpenTimeBumpTest seconds ("Auto": 60, or 120 for an EAGLE2 with a type 3 or
    ''' 4 sensor among sensors 5-7 on that gas) with the flow watched, then Bump judges each device
    ''' against the row. With IsCalibration a device that fails is calibrated at once on the same
    ''' gas (BumpToCal, doCal with the gas time already spent). An air flush, BumpResult and the
    ''' result window end the run. Returns CONTINUE_PROCESS when no device is selected or the run
    ''' completes, RESUME_PROCESS when getSolenoid reports -1, and -1 after an error reaches the
    ''' outer handler.
    ''' </summary>
    Private Function ExecuteBump(ByVal IsCalibration As Boolean, ByVal isAuto As Boolean) As Integer

        ' One run-wide timestamp, set just before the main Try.
        Dim dtTestDate As Date
        Dim dev As BaseDevice
        Dim tmpCode As Integer
        Dim str As String
        ' Set once fresh air starts or any cylinder valve is opened. The abort and error handlers
        ' run the closing air flush only when it is set.
        Dim bHaveOpened As Boolean = False
        ' Set once Bump has judged any device. It decides whether the result window is shown after
        ' an abort, whether a later stop of the rows counts as an error, and it is passed to
        ' AirTime.
        Dim bShowResult As Boolean = False
        ' Set once a device calibrated after a failed bump has a result. It makes the Finally
        ' store calibration results through getCalResult.
        Dim bCalDone As Boolean = False
        ' Set when an EAGLE2's catalytic sensor has been switched off for a cylinder.
        ' restoreDevices switches it back on for every EAGLE2 and then clears the flag.
        Dim bIsEAGLE2_EnableCat As Boolean = False
        ' Passed to lelvol for each GX-2012 cylinder and later to AirTime, which sizes the closing
        ' air flush.
        Dim lElvolAirStart As Integer = 0
        ' Filled by Bump. doneBump tells the judging step that a device got a result. remain keeps
        ' the remaining-air loop running while any air-side device still needs time.
        Dim doneBump As Boolean
        Dim remain As Boolean
        ' Length of the fresh-air phase. It is also the offset for dtAirEnd on every cylinder.
        Dim airSec As Integer = g_Setting.ValveOpenTimeAirBumpTest

        ' Puts back the flammable pattern a GX-2012 had when it was selected (lelvol changes it for
        ' each cylinder) and waits for the EEPROM write where the unit needs one.
        Dim restorePattern As Action(Of BaseDevice) =
            Sub(d As BaseDevice)
                ' intTmp2 is -1 unless the device was selected for this run and its pattern was
                ' saved, so unselected devices are left alone.
                If d.Model = "GX-2012" AndAlso d.intTmp2 <> -1 Then
                    Dim idx As Integer
                    ' FlammableNew units get pattern 5 and skip the EEPROM step. Older units get
                    ' their saved pattern back, then an EEPROM write and a check.
                    If d.FlammableNew Then
                        idx = 5
                    Else
                        idx = d.intTmp2
                    End If
                    ' A nonzero return from any write is treated as failure: Message061 is logged
                    ' and the device is marked SolenoidFault.
                    If d.FlammablePatternWrite(idx, 0) <> 0 Then
                        WriteLogList(1, g_ClsAppMessage.GetMessage("Message061"))
                        d.err = BaseDevice.EnumErr.SolenoidFault  '-5
                    ElseIf Not d.FlammableNew Then
                        If d.EEPROMWrite <> 0 Then
                            WriteLogList(1, g_ClsAppMessage.GetMessage("Message061"))
                            d.err = BaseDevice.EnumErr.SolenoidFault  '-5
                        Else
                            ' Reached only after FlammablePatternWrite and EEPROMWrite both
                            ' returned 0.
                            EEPROM_Check(d, True)
                        End If
                    End If
                End If
            End Sub

        ' Closing work for every docked device: pump valve shut, EAGLE2 catalytic sensor back on,
        ' GX-2012 ppm range and flammable pattern restored. Failures are only logged.
        Dim restoreDevices As Action =
            Sub()
                ' -1 means no dry-gas zero setting. Otherwise this pairs with the ppmOn(1, 1, ...)
                ' call made before fresh air.
                If g_SHisDryGasZero <> -1 Then ppmOn(1, 0, 0)
                For Each pCradle As BaseCradle In g_Cradles
                    Dim d As BaseDevice = pCradle.Device
                    If Not d Is Nothing Then
                        Try
                            ' Every docked device is restored, whether or not it was selected for
                            ' the run.
                            d.booleanTmp2 = False
                            ' The pump valve is closed on all docked devices, including those that
                            ' never opened it.
                            d.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                            If bIsEAGLE2_EnableCat AndAlso d.Model = "EAGLE2" Then
                                CatOnOff(True, d, 1)
                            End If
                            restorePattern(d)
                        Catch ex As Threading.ThreadAbortException
                        Catch ex As Exception
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        End Try
                    End If
                Next
                ' Cleared so that a later call leaves EAGLE2 catalytic sensors alone unless one
                ' has been switched off again.
                bIsEAGLE2_EnableCat = False
            End Sub

        ' One timestamp keys the whole run: the PC date of the bump history, LastBump dates and
        ' any calibration done on a failed device.
        dtTestDate = Now
        ' Starts as Nothing so the Finally can tell whether a connection was opened before
        ' disconnecting.
        Dim OleDbCon As General.OleDbCon = Nothing
        Try
            For Each pCradle As BaseCradle In g_Cradles
                dev = pCradle.Device
                If Not dev Is Nothing Then
                    ' Per-run fields are reset on every docked device. An err or Did left from an
                    ' earlier run cannot count in this one, and intTmp2 = -1 keeps restorePattern
                    ' away from unselected devices.
                    dev.intTmp2 = -1
                    dev.err = 0
                    dev.Did = False
                    ' Only devices waiting in BumpStandby join the run; all others are marked
                    ' unselected.
                    If dev.Status = BaseDevice.EnumStatus.BumpStandby Then
                        dev.Status = BaseDevice.EnumStatus.Bump
                        ' Polling stops on each selected cradle before any command is sent. The
                        ' half-second pause is per device, so four selected devices add about 2 s
                        ' before the run starts.
                        dev.Cradle.EnablePolling = False
                        Thread.Sleep(500)
                        ' LastStatus stays Bump until Bump records a result; BumpResult then puts
                        ' a device without a result back to Standby.
                        dev.LastStatus = dev.Status
                        dev.BumpToCal = False
                        dev.BumpIsFail = False
                        dev.CalibrationIsFail = False
                        ' UseBumpFunc and the pattern restore read the pattern saved here.
                        dev.intTmp2 = dev.FlammablePattern.Data1
                        ' The return codes of the LED writes are not checked; the LEDs are only an
                        ' indicator. With calibration the CAL LED is turned off until a failed
                        ' bump moves the device to calibration.
                        tmpCode = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                        If IsCalibration Then
                            tmpCode = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                        End If
                        ' IsSelected marks the devices of this run for the calibration-error
                        ' history written in the Finally.
                        dev.IsSelected = True
                    Else
                        dev.IsSelected = False
                    End If
                End If
            Next

            ' Shows the new Bump statuses before the slow cylinder lookup.
            RefreshDeviceListStatus()

            m_EnableAutoProcess = True
            ' Builds a comma-separated list of the selected serials, e.g. "S1" and "S2" give
            ' "S1,S2". separator is empty only before the first serial.
            Dim strAllSerialNo As String = ""
            Dim separator As String = ""
            For Each pCradle As BaseCradle In g_Cradles
                dev = pCradle.Device
                If Not dev Is Nothing Then
                    If dev.Status = BaseDevice.EnumStatus.Bump Then
                        strAllSerialNo += separator + dev.SerialNo
                        separator = ","
                    End If
                End If
            Next
            ' No device was selected. Nothing was opened and no statuses changed, so the caller
            ' just continues.
            If strAllSerialNo = "" Then
                Return BaseDevice.EnumErr.CONTINUE_PROCESS
            End If

            ' getSolenoid fills dtbSolenoidAndGas with the cylinder rows for these serials. Each
            ' device then gives one sensor string per row through its default indexer.
            Dim sErr As Integer = getSolenoid(strAllSerialNo, dtbSolenoidAndGas, False)
            If sErr < 0 Then
                ' -1 abandons the whole run: devices go back to Standby with polling on and a
                ' steady orange bump LED. -2 only logs Message049, and the run goes on with the
                ' table it has.
                Select Case sErr
                    Case -1
                        For Each pCradle As BaseCradle In g_Cradles
                            dev = pCradle.Device
                            If Not dev Is Nothing Then
                                If dev.Status = BaseDevice.EnumStatus.Bump Then
                                    dev.Status = BaseDevice.EnumStatus.Standby
                                    dev.Cradle.EnablePolling = True
                                    tmpCode = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                End If
                            End If
                        Next
                        str = g_ClsAppMessage.GetMessage("Message048")
                        WriteLogList(1, str)
                        Return BaseDevice.EnumErr.RESUME_PROCESS
                    Case -2
                        str = g_ClsAppMessage.GetMessage("Message049")
                        WriteLogList(1, str)
                End Select
            End If

            ' A device that no cylinder row serves goes back to Standby.
            For Each pCradle As BaseCradle In g_Cradles
                dev = pCradle.Device
                If Not dev Is Nothing Then
                    Dim bHasGas As Boolean = False
                    ' Each dev(row) string has one character per sensor, with "1" where that
                    ' sensor takes the row's gas. For example, "0000100" contains a 1 at position
                    ' 5, so the device has gas.
                    For Idx As Integer = 0 To dtbSolenoidAndGas.Rows.Count - 1
                        If InStr(dev(Idx), "1") > 0 Then
                            bHasGas = True
                        End If
                    Next
                    ' Every docked device is scanned, but only those in Bump are sent back. The
                    ' loop goes on even if none is left, and later steps then find no Bump device.
                    If dev.Status = BaseDevice.EnumStatus.Bump And bHasGas = False Then
                        dev.Status = BaseDevice.EnumStatus.Standby
                        dev.Cradle.EnablePolling = True
                        tmpCode = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message579"), Trim(dev.SerialNo), "", "")
                        WriteLogList(1, str)
                    End If
                End If
            Next

            RefreshDeviceListStatus()

            Try
                ' Opened only after the early returns. The Finally below disconnects it on every
                ' path that reaches this point.
                OleDbCon = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

                Try

#Region "Fresh air"
                    For Each pCradle As BaseCradle In g_Cradles
                        dev = pCradle.Device
                        If Not dev Is Nothing Then
                            ' Every docked EAGLE2 gets its catalytic sensor enabled at the start,
                            ' selected or not.
                            If dev.Model = "EAGLE2" Then
                                EnableCat(True, dev, 1)
                            End If
                            ' FastBump skips opening pump valves and the whole fresh-air phase.
                            If dev.Status = BaseDevice.EnumStatus.Bump AndAlso Not g_Setting.FastBump Then
                                tmpCode = dev.BalvePompWrite(BaseCradle.EnumValve.OPEN)
                                If tmpCode <> 0 Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, str)
                                    dev.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                End If
                            End If
                        End If
                    Next

                    ' -1 means no dry-gas zero setting. Otherwise it is applied before fresh air,
                    ' and restoreDevices reverses it.
                    If g_SHisDryGasZero <> -1 Then
                        ppmOn(1, 1, g_SHisDryGasZero)
                    End If

                    If Not g_Setting.FastBump Then
                        bHaveOpened = True
                        ' The return code of the fresh-air step is not checked; setProcErrorLog
                        ' below acts on device errors instead.
                        tmpCode = AirCal(1, airSec, -1)

                        ' Pump valves stay open only on devices that take the first cylinder.
                        For Each pCradle As BaseCradle In g_Cradles
                            dev = pCradle.Device
                            If Not dev Is Nothing Then
                                ' dev(0) is the first row's map, so a pump valve stays open only
                                ' on devices that take the first cylinder.
                                If dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev(0), "1") = 0 Then
                                    tmpCode = dev.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                                    If tmpCode <> 0 Then
                                        str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, str)
                                        dev.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' Applied only when a dry-gas span setting exists (not -1).
                    If g_SHisDryGasSpan <> -1 Then
                        SHwet_dry(1, g_SHisDryGasSpan)
                    End If

                    ' Devices that failed so far become BumpError; with none left the run stops.
                    tmpCode = setProcErrorLog(dtTestDate, BaseDevice.EnumStatus.Bump, OleDbCon, dtTestDate, 0)
                    ' vbObjectError + 513 is the marker for an error already logged. Handlers that
                    ' see it skip logging the exception again.
                    If tmpCode <> 0 Then Err.Raise(vbObjectError + 513)
#End Region

                    Dim IsFirstGas As Boolean = True
                    ' SolenoidIdx is 1-based: dev(SolenoidIdx - 1) is this row's map and
                    ' dev(SolenoidIdx - 2) the row before it. On the third row, for example, these
                    ' are dev(2) and dev(1).
                    Dim SolenoidIdx As Short = 1
                    Dim lastSolinNo As Integer = 0

                    ' SolenoidIdx counts every row, skipped ones too, so it stays aligned with the
                    ' devices' gas map entries by row position.
                    For Each sRowDtbSolenoid As DataRow In dtbSolenoidAndGas.Rows
                        ' Rows whose Application is 0 are passed over. They only advance
                        ' SolenoidIdx.
                        If sRowDtbSolenoid("Application") > 0 Then

#Region "Close the previous cylinder"
                            If Not IsFirstGas Then
                                For Each pCradle As BaseCradle In g_Cradles
                                    dev = pCradle.Device
                                    If Not dev Is Nothing Then
                                        Try
                                            ' InStr returns a position, which counts as True when
                                            ' nonzero. A device on the previous row gets its
                                            ' pattern restored. Its cylinder valve is closed only
                                            ' if it does not take this row too; otherwise the
                                            ' valve is switched below.
                                            If (dev.Status = BaseDevice.EnumStatus.Bump Or dev.Status = BaseDevice.EnumStatus.Calibration) AndAlso InStr(dev(SolenoidIdx - 2), "1") Then
                                                restorePattern(dev)
                                                If InStr(dev(SolenoidIdx - 1), "1") = 0 Then
                                                    tmpCode = dev.Cradle.ElectromagneticValveControlWrite(BaseCradle.EnumValve.CLOSE)
                                                    If tmpCode <> 0 Then
                                                        str = g_ClsAppMessage.GetMessage("Message061")
                                                        WriteLogList(1, str)
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Threading.ThreadAbortException
                                        Catch ex As Exception
                                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                        End Try
                                    End If
                                Next
                            End If
#End Region

#Region "Open this cylinder"
                            lastSolinNo = sRowDtbSolenoid("SolenoidNo")
                            For Each pCradle As BaseCradle In g_Cradles
                                dev = pCradle.Device
                                If Not dev Is Nothing Then
                                    Try
                                        ' Devices that already carry an error are not given this
                                        ' cylinder.
                                        If (dev.Status = BaseDevice.EnumStatus.Bump Or dev.Status = BaseDevice.EnumStatus.Calibration) AndAlso InStr(dev(SolenoidIdx - 1), "1") AndAlso dev.err = 0 Then
                                            If dev.Model = "EAGLE2" Then
                                                CatOnOff(False, dev, SolenoidIdx)
                                                bIsEAGLE2_EnableCat = True
                                            ElseIf dev.Model = "GX-2012" Then
                                                ' A GX-2012 has its flammable pattern changed for
                                                ' this row before the valve opens; restorePattern
                                                ' undoes this when the next row starts or the run
                                                ' ends.
                                                tmpCode = lelvol(dev, SolenoidIdx, lElvolAirStart)
                                                If tmpCode <> 0 Then
                                                    str = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(1, str)
                                                    dev.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                    ' Raising the marker ends the work for this device
                                                    ' only. The catch below keeps its SolenoidFault, and
                                                    ' the loop moves on to the next cradle.
                                                    Err.Raise(vbObjectError + 513, , str)
                                                End If
                                            End If
                                            tmpCode = dev.BalvePompWrite(BaseCradle.EnumValve.OPEN)
                                            If tmpCode <> 0 Then
                                                str = g_ClsAppMessage.GetMessage("Message061")
                                                WriteLogList(1, str)
                                                dev.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                Err.Raise(vbObjectError + 513, , str)
                                            End If
                                            ' The valve index is SolenoidNo minus 1 as text.
                                            tmpCode = dev.Cradle.ElectromagneticValveControlWrite(CStr(lastSolinNo - 1))
                                            If tmpCode <> 0 Then
                                                str = g_ClsAppMessage.GetMessage("Message061")
                                                WriteLogList(1, str)
                                                dev.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                Err.Raise(vbObjectError + 513, , str)
                                            End If
                                            bHaveOpened = True
                                        End If
                                    Catch ex As Threading.ThreadAbortException
                                    Catch ex As Exception
                                        ' Errors that are not the marker come from an unexpected
                                        ' exception. They mark the device CradleFault and record
                                        ' the message.
                                        If Err.Number <> vbObjectError + 513 Then
                                            dev.err = BaseDevice.EnumErr.CradleFault  '-9
                                            dev.ErrDescription = "ExecuteBump() " & ex.Message
                                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                        End If
                                    End Try
                                End If
                            Next

                            WarmUpWait(SolenoidIdx, EnumStatus.BUMP)

                            ' For example, SolenoidNo 4 turns sigSolenoid2 off, stores the
                            ' cylinder name as LastGas and turns sigSolenoid4 green. SolenoidNo 2
                            ' instead turns sigSolenoid3 off and leaves LastGas unchanged.
                            If lastSolinNo = 2 Then
                                SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
                            Else
                                SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
                                g_Setting.LastGas = sRowDtbSolenoid("CylinderName")
                            End If
                            SolenoidSignal("sigSolenoid" & lastSolinNo, Signal.EnumSignal.GREEN)

                            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), sRowDtbSolenoid("CylinderName"), "", "")
                            WriteLogList(1, str)
                            For Each pCradle As BaseCradle In g_Cradles
                                ' Low-flow counts start again for each cylinder, so readings from
                                ' the previous gas never add up toward TimeOutB.
                                pCradle.CradleErrorCount = 0
                            Next
#End Region

#Region "Apply the gas"
                            Dim gasSec As Integer
                            If g_Setting.ValveOpenTimeBumpTest = "Auto" Then
                                gasSec = 60
                                For Each pCradle As BaseCradle In g_Cradles
                                    dev = pCradle.Device
                                    If Not dev Is Nothing Then
                                        If dev.Model = "EAGLE2" AndAlso dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev(SolenoidIdx - 1), "1") <> 0 Then
                                            ' Indices 4 to 6 are read as characters 5 to 7 of the
                                            ' map string. One qualifying EAGLE2 raises the gas
                                            ' time to 120 s for every device on this cylinder.
                                            For sensorIdx As Integer = 4 To 6
                                                If Mid(dev(SolenoidIdx - 1), sensorIdx + 1, 1) = "1" AndAlso (dev.SensorType.Read.Type(sensorIdx) = 3 OrElse dev.SensorType.Read.Type(sensorIdx) = 4) Then
                                                    gasSec = 120
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            Else
                                ' A setting that is neither "Auto" nor numeric makes CInt throw.
                                ' The handler below then marks the remaining Bump devices
                                ' CradleFault.
                                gasSec = CInt(g_Setting.ValveOpenTimeBumpTest)
                            End If
                            Dim dtGasStart As Date = Now
                            ' dtGasEnd is fixed before the stabilizing wait. The wait therefore
                            ' uses up part of the gas time rather than adding to it.
                            Dim dtGasEnd As Date = dtGasStart.AddSeconds(gasSec)
                            ' Devices that took the previous cylinder but not this one keep their
                            ' pump on air until this time; Bump then shuts it.
                            Dim dtAirEnd As Date = dtGasStart.AddSeconds(airSec)
                            stabirizeWait(g_Setting.FlowCheckStartTime)

                            ' Each pass reads every device on gas and sleeps 1 s after each
                            ' reading, so three devices on gas make a pass of about 3 s. Devices
                            ' in Bump that skip this row are handed to Bump for their air phase
                            ' instead.
                            While Now < dtGasEnd
                                Dim bSlept As Boolean = False
                                For Each pCradle As BaseCradle In g_Cradles
                                    dev = pCradle.Device
                                    If Not dev Is Nothing Then
                                        Try
                                            If dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev(SolenoidIdx - 1), "1") <> 0 AndAlso dev.err = 0 Then
                                                ' These models report flow volume; all others are
                                                ' read through their AD values.
                                                If dev.Model = "GX-2009" Or dev.Model = "CX-2" Or dev.Model = "GP-03" Or dev.Model = "HS-03" Or dev.Model = "CO-03" Or dev.Model = "OX-03" Then
                                                    tmpCode = dev.FlowVolumeRead()
                                                Else
                                                    tmpCode = dev.ADValueRead()
                                                End If
                                                If tmpCode <> 0 Then
                                                    str = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(1, str)
                                                    dev.err = ERR_CONNECTION_OTHER
                                                    Err.Raise(vbObjectError + 513, , str)
                                                End If
                                                ' Low-flow readings add up per cradle; past TimeOutB the
                                                ' cylinder is shut for that cradle and the device fails.
                                                If Not FlowCheck(dev) Then
                                                    dev.Cradle.CradleErrorCount += 1
                                                    ' With TimeOutB at 5, the sixth low-flow reading on
                                                    ' a cradle closes its cylinder valve and fails the
                                                    ' device.
                                                    If dev.Cradle.CradleErrorCount > g_Setting.TimeOutB Then
                                                        dev.Cradle.ElectromagneticValveControlWrite(BaseCradle.EnumValve.CLOSE)
                                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message050"), Trim(dev.SerialNo), "", "")
                                                        WriteLogList(1, str)
                                                        dev.err = EnumError.AirFlow_Low
                                                        dev.Cradle.CradleErrorCount = 0
                                                        Err.Raise(vbObjectError + 513, , str)
                                                    End If
                                                End If
                                                Thread.Sleep(1000)
                                                bSlept = True
                                            ElseIf dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev(SolenoidIdx - 1), "1") = 0 AndAlso dev.err = 0 Then
                                                ' Bump is called with dtAirEnd for a device that is
                                                ' not on this cylinder. It handles that device's air
                                                ' side while the gas runs for the others.
                                                Bump(dev, SolenoidIdx, sRowDtbSolenoid, OleDbCon, dtTestDate, dtTestDate, dtAirEnd, doneBump, remain)
                                            End If
                                        Catch ex As Threading.ThreadAbortException
                                        Catch ex As Exception
                                            If Err.Number <> vbObjectError + 513 Then
                                                dev.err = BaseDevice.EnumErr.CradleFault  '-9
                                                dev.ErrDescription = "ExecuteBump() " & ex.Message
                                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                            End If
                                        End Try
                                    End If
                                Next
                                ' When no device is on gas, the sleep keeps the loop from spinning
                                ' until dtGasEnd.
                                If Not bSlept Then Thread.Sleep(1000)
                            End While
#End Region

#Region "Judge"
                            ' Commands are switched with CommandEnable(-2) while devices are
                            ' judged and back with CommandEnable(1) once judging ends.
                            CommandEnable(-2)
                            Dim bToCal As Boolean = False
                            ' Each cylinder's readings get their own test date (one bump row per
                            ' cylinder); the run's date goes with them as the PC date.
                            Dim dtJudged As Date = Now
                            For Each pCradle As BaseCradle In g_Cradles
                                dev = pCradle.Device
                                If Not dev Is Nothing Then
                                    If dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev(SolenoidIdx - 1), "1") <> 0 AndAlso dev.err = 0 Then
                                        doneBump = False
                                        ' doneBump is cleared first, so bShowResult and the move
                                        ' to calibration follow only from this call's result.
                                        Bump(dev, SolenoidIdx, sRowDtbSolenoid, OleDbCon, dtTestDate, dtJudged, dtAirEnd, doneBump, remain)
                                        If doneBump Then
                                            bShowResult = True
                                            ' With calibration after a failed bump, the failed
                                            ' device is calibrated now, on the gas it has.
                                            If IsCalibration AndAlso dev.BumpIsFail Then
                                                dev.BumpToCal = True
                                                dev.CalibrationIsFail = False
                                                dev.Status = BaseDevice.EnumStatus.Calibration
                                                tmpCode = dev.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                            End If
                                        End If
                                    End If
                                    ' This also picks up devices moved to calibration on this row;
                                    ' bToCal then runs doCal once for all of them.
                                    If dev.Status = BaseDevice.EnumStatus.Calibration AndAlso dev.BumpToCal AndAlso InStr(dev(SolenoidIdx - 1), "1") <> 0 AndAlso dev.err = 0 Then
                                        bToCal = True
                                    End If
                                End If
                            Next
                            CommandEnable(1)

                            If bToCal Then
                                ' The time the gas has already flowed is taken off the valve time.
                                doCal(SolenoidIdx, sRowDtbSolenoid, OleDbCon, CShort(Math.Min(Now.Subtract(dtGasStart).TotalSeconds, Short.MaxValue)))
                                For Each pCradle As BaseCradle In g_Cradles
                                    dev = pCradle.Device
                                    If Not dev Is Nothing Then
                                        If dev.Status = BaseDevice.EnumStatus.Calibration AndAlso dev.BumpToCal AndAlso InStr(dev(SolenoidIdx - 1), "1") <> 0 Then
                                            ' A device with an error becomes CalibrationError. The
                                            ' others keep Status Calibration and get a pass or
                                            ' fail LastStatus, which the Finally uses to store
                                            ' results.
                                            If dev.err <> 0 Then
                                                dev.Status = BaseDevice.EnumStatus.CalibrationError
                                            ElseIf dev.CalibrationIsFail Then
                                                dev.LastStatus = BaseDevice.EnumStatus.CalibrationFail
                                                bCalDone = True
                                            Else
                                                dev.LastStatus = BaseDevice.EnumStatus.CalibrationSuccess
                                                bCalDone = True
                                            End If
                                        End If
                                    End If
                                Next
                            End If
#End Region

#Region "Remaining air"
                            ' Repeats Bump for devices that skipped this cylinder until none
                            ' reports remain, with one second between passes.
                            Do
                                remain = False
                                For Each pCradle As BaseCradle In g_Cradles
                                    dev = pCradle.Device
                                    If Not dev Is Nothing Then
                                        If dev.Status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev(SolenoidIdx - 1), "1") = 0 AndAlso dev.err = 0 Then
                                            Bump(dev, SolenoidIdx, sRowDtbSolenoid, OleDbCon, dtTestDate, dtTestDate, dtAirEnd, doneBump, remain)
                                        End If
                                    End If
                                Next
                                If Not remain Then Exit Do
                                Thread.Sleep(1000)
                            Loop
#End Region

                            ' From here on, each processed row closes the previous cylinder before
                            ' it opens its own.
                            IsFirstGas = False
                            ' Failed devices become BumpError, and later rows no healthy device
                            ' needs are dropped. With no device left the rows end here.
                            tmpCode = setProcErrorLog(dtTestDate, BaseDevice.EnumStatus.Bump, OleDbCon, dtTestDate, SolenoidIdx)
                            If tmpCode <> 0 Then
                                ' If a device was already judged or calibrated, the rows just stop
                                ' and the closing flush and results follow normally. Otherwise the
                                ' stop is handed to the error handler.
                                If bShowResult = False And bCalDone = False Then Err.Raise(vbObjectError + 513)
                                Exit For
                            End If
                        End If

                        ' Incremented for skipped rows too, so the row position and the map index
                        ' stay in step.
                        SolenoidIdx += 1
                    Next

                    ' Closing air flush.
                    tmpCode = AirCal(2, AirTime(bShowResult, airSec, lElvolAirStart), -1)
                    If tmpCode <> 0 Then
                        Err.Raise(vbObjectError + 513)
                    End If

                    restoreDevices()

                    ' The index one past the last row makes the final error pass cover the whole
                    ' table.
                    tmpCode = setProcErrorLog(dtTestDate, BaseDevice.EnumStatus.Bump, OleDbCon, dtTestDate, dtbSolenoidAndGas.Rows.Count + 1)

                Catch ex As Threading.ThreadAbortException
                    ' After an abort, air is flushed only if fresh air or a cylinder was ever
                    ' opened. The devices are restored in any case.
                    If bHaveOpened Then tmpCode = AirCal(2, AirTime(bShowResult, airSec, lElvolAirStart), -1)
                    restoreDevices()

                Catch ex As Exception
                    If Err.Number <> vbObjectError + 513 Then
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    End If
                    For Each pCradle As BaseCradle In g_Cradles
                        dev = pCradle.Device
                        If Not dev Is Nothing Then
                            ' Devices still in Bump without an error are marked CradleFault, so
                            ' the error pass below records them instead of leaving them unjudged.
                            If dev.Status = BaseDevice.EnumStatus.Bump AndAlso dev.err = BaseDevice.EnumErr.NONE Then
                                dev.err = BaseDevice.EnumErr.CradleFault  '-9
                                dev.ErrDescription = "ExecuteBump()"
                            End If
                        End If
                    Next
                    tmpCode = setProcErrorLog(dtTestDate, BaseDevice.EnumStatus.Bump, OleDbCon, dtTestDate, dtbSolenoidAndGas.Rows.Count + 1)

                    If bHaveOpened Then tmpCode = AirCal(2, AirTime(bShowResult, airSec, lElvolAirStart), -1)
                    restoreDevices()
                End Try

            Finally
                ' Devices calibrated after a failed bump get their calibration results stored, as
                ' ExecuteCalibration does; getCalResult reads only devices with Did set.
                If bCalDone Then
                    For Each pCradle As BaseCradle In g_Cradles
                        dev = pCradle.Device
                        If Not dev Is Nothing Then
                            ' Devices with an error or in CalibrationError get Did = False and are
                            ' left out of getCalResult.
                            dev.Did = dev.BumpToCal AndAlso dev.Status = BaseDevice.EnumStatus.Calibration AndAlso dev.err = 0
                        End If
                    Next
                    getCalResult(dtTestDate, OleDbCon)
                End If
                For Each pCradle As BaseCradle In g_Cradles
                    dev = pCradle.Device
                    If Not dev Is Nothing AndAlso dev.IsSelected Then
                        ' A bump-to-calibration that ended in error still gets an error header and
                        ' a calibration history row under the run's date and the cradle's serial
                        ' number.
                        If dev.BumpToCal AndAlso dev.Status = BaseDevice.EnumStatus.CalibrationError AndAlso dev.err <> 0 Then
                            dev.MakeCalErrHeader(dtTestDate)
                            dev.InsertCalHist(OleDbCon, dev.Cradle.SerialNumber.Read, dtTestDate)
                        End If
                    End If
                Next
                ' The connection is released after the calibration rows are written and before
                ' BumpResult runs.
                If Not OleDbCon Is Nothing Then
                    OleDbCon.Disconnect()
                    OleDbCon = Nothing
                End If
            End Try

            ' BumpResult settles each device's final status before ShowResult displays it.
            BumpResult(IsCalibration, isAuto)
            ShowResult(0)

        Catch ex As Threading.ThreadAbortException
            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String174"), "", "")
            WriteLogList(1, str)
            BumpResult(IsCalibration, isAuto)
            If bShowResult Then ShowResult(0)

        Catch ex As Exception
            ' The marker means the cause was already logged, so only unexpected errors are logged
            ' here with Message000.
            If Err.Number <> vbObjectError + 513 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                str = g_ClsAppMessage.GetMessage("Message000")
                WriteLogList(1, str)
            End If

            ' Devices still in the run are marked; StartBumpProcess then turns those left in Bump
            ' into BumpError.
            For Each pCradle As BaseCradle In g_Cradles
                dev = pCradle.Device
                If Not dev Is Nothing Then
                    If dev.Status = BaseDevice.EnumStatus.Bump AndAlso dev.err = BaseDevice.EnumErr.NONE Then
                        dev.err = BaseDevice.EnumErr.CradleFault  '-9
                        dev.ErrDescription = "ExecuteBump() ?"
                    End If
                    ' A device that was calibrating after a failed bump cannot finish, so it
                    ' becomes CalibrationError.
                    If dev.Status = BaseDevice.EnumStatus.Calibration AndAlso dev.BumpToCal Then
                        dev.Status = BaseDevice.EnumStatus.CalibrationError
                    End If
                    ' Polling resumes on every docked cradle, selected or not.
                    dev.Cradle.EnablePolling = True
                End If
            Next

            ShowResult(0)
            str = g_ClsAppMessage.GetMessage("Message092")
            WriteLogList(1, str)
            ' -1 tells the caller that the run ended through an unexpected error.
            Return -1
        End Try

        ' This is also reached after the inner handler has dealt with an error: those devices are
        ' already marked, and the results have been shown.
        Return BaseDevice.EnumErr.CONTINUE_PROCESS

    End Function

#End Region

End Class
