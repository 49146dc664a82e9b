' Runs a bump test on the docked devices, started by hand from the Bump button or automatically.
' ManualBump checks the selected list items, marks each eligible device BumpStandby (saving its
' old status in intTmp) and shows the gas dialogs; then it starts a background thread. That thread
' calls StartBumpProcess, which holds m_LockBGProcess for the whole run and sets the per-device
' results and auto power-off times. RestoreSelectedStandby undoes the standby marks whenever the
' user backs out before the thread starts.
Imports System.Data.OleDb
Imports System.Threading
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Manual Bump"

    Private Sub btnBump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBump.Click
        ' Any failure while preparing the test is logged with its stack trace, and only a general
        ' error message is shown.
        Try

            ManualBump()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function canNewAction(ByVal dev As BaseDevice) As Boolean
        ' Returns False while the device is already in a bump or a calibration, or is waiting for
        ' one. ManualBump uses this to refuse a new run.
        Select Case dev.Status
            Case BaseDevice.EnumStatus.Bump, BaseDevice.EnumStatus.BumpStandby, BaseDevice.EnumStatus.Calibration, BaseDevice.EnumStatus.FirstCal
                canNewAction = False
            Case Else
                canNewAction = True
        End Select
    End Function

    ''' <summary>
    ''' Also rejects expired, low-battery, no-power and communication-error states.
    ''' </summary>
    Private Function canAction(ByVal dev As BaseDevice) As Boolean
        Select Case dev.Status
            Case BaseDevice.EnumStatus.DeviceExpire, BaseDevice.EnumStatus.BattLowAndBump, BaseDevice.EnumStatus.COMM_ERROR, BaseDevice.EnumStatus.BattLowAndFirstCal, BaseDevice.EnumStatus.BattLowAndCal, BaseDevice.EnumStatus.NO_POWER, BaseDevice.EnumStatus.Bump, BaseDevice.EnumStatus.BumpStandby, BaseDevice.EnumStatus.Calibration, BaseDevice.EnumStatus.FirstCal
                canAction = False
            Case Else
                canAction = True
        End Select
    End Function

    Private Sub ManualBump()

        If lvwDevice.SelectedItems.Count = 0 Then
            Dim msg As String = g_ClsAppMessage.GetMessage("Message044")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim deviceCount1 As Integer = 0
        Dim deviceCount2 As Integer = 0
        Dim cdevCount As Integer = 0

        Dim item As Object
        Dim dev As BaseDevice
        For Each item In lvwDevice.SelectedItems
            ' Each row is matched to a device through the text in its serial-number column. Rows
            ' with no matching device are skipped in every loop here.
            dev = g_Cradles.DeviceBySerialNo(item.SubItems(chdSerialNo.Index).Text)
            If dev IsNot Nothing Then
                If dev.Model = "CX-2" Then
                    deviceCount1 = deviceCount1 + 1
                ElseIf dev.Model = "GX-2009" Then
                    deviceCount2 = deviceCount2 + 1
                ElseIf dev.Model = "GX-2012" Then
                    deviceCount2 = deviceCount2 + 1
                ElseIf dev.Model = "GP-03" Or dev.Model = "HS-03" Or dev.Model = "CO-03" Or dev.Model = "OX-03" Then
                    cdevCount = cdevCount + 1
                End If
            End If
        Next
        ' A CX-2 may not be tested together with a GX-2009 or GX-2012. Other models, counted or
        ' not, do not affect this check.
        If deviceCount1 > 0 And deviceCount2 > 0 Then
            Dim msg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message644"), "CX-2", "", "")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Every docked device is checked, not just the selected ones, so one busy device anywhere
        ' blocks the whole manual bump.
        For Each cradle As BaseCradle In g_Cradles
            dev = cradle.Device
            If dev IsNot Nothing Then
                If canNewAction(dev) = False Then
                    Dim msg As String = g_ClsAppMessage.GetMessage("Message052")
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            End If
        Next

        Dim EAGLE2Exists As Boolean = False
        For Each cradle As BaseCradle In g_Cradles
            dev = cradle.Device
            If dev IsNot Nothing Then
                If dev.Model = "EAGLE2" Then EAGLE2Exists = True
            End If
        Next
        Dim count As Integer = 0
        Dim flag As Boolean = False
        For Each item In lvwDevice.SelectedItems
            dev = g_Cradles.DeviceBySerialNo(item.SubItems(chdSerialNo.Index).Text)
            If dev IsNot Nothing Then
                If canAction(dev) Then
                    ' Automatic processing is held off as soon as any device is claimed.
                    ' RestoreSelectedStandby turns it back on if the run is cancelled.
                    m_EnableAutoProcess = False
                    ' The old status is kept here so that a cancel can put it back.
                    dev.intTmp = dev.Status
                    dev.Status = BaseDevice.EnumStatus.BumpStandby
                    flag = True
                Else
                    ' Ineligible rows are deselected, so the restore and the serial list built
                    ' below only see devices that were marked BumpStandby.
                    item.Selected = False
                End If
            End If
        Next

        If flag = False Then
            Dim msg As String = g_ClsAppMessage.GetMessage("Message076")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim dr As Windows.Forms.DialogResult
        Try
            ' A Cancel in either dialog raises an error inside this Try. The Catch then logs it
            ' and undoes the standby marks, so both dialogs share one cancel path.
            dr = frmGas1Select.ShowDialog()
            If dr = System.Windows.Forms.DialogResult.Cancel Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message571")
                Err.Raise(vbObjectError + 513, , strMsg)
            End If
            dr = frmGasGroup.ShowDialog()
            If dr = System.Windows.Forms.DialogResult.Cancel Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message571")
                Err.Raise(vbObjectError + 513, , strMsg)
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            RestoreSelectedStandby(BaseDevice.EnumStatus.BumpStandby)

            Return
        End Try

        ' Polling stays off from here on. Only the purge-abort path below turns it back on before
        ' returning.
        Me.PollingEnable(False)

        Dim showMessage As Boolean
        ' The purge dialog appears only when g_SHisDryGasZero is not -1 and the last gas text
        ' contains both "CH4" and "vol%". For example, "CH4 vol%" qualifies, but "CH4 %LEL" does
        ' not.
        If g_SHisDryGasZero <> -1 AndAlso InStr(g_Setting.LastGas, "CH4") > 0 AndAlso InStr(g_Setting.LastGas, "vol%") > 0 Then
            showMessage = True
        Else
            showMessage = False
        End If
        If showMessage Then
            dr = frmGas2Purge.ShowDialog()
            If dr = System.Windows.Forms.DialogResult.Abort Then
                RestoreSelectedStandby(BaseDevice.EnumStatus.BumpStandby)
                Me.PollingEnable(True)
                Return
            End If
        End If

        ' The selected serial numbers are copied now so the background thread does not read the
        ' ListView selection. ExecuteManualBump uses this list to mark the devices standby again
        ' after each run.
        m_selectedDeviceIDAry.Clear()

        For i As Integer = 0 To lvwDevice.SelectedIndices.Count - 1
            m_selectedDeviceIDAry.Add(lvwDevice.SelectedItems(i).SubItems(chdSerialNo.Index).Text)
        Next

        ' The alternating thread is used only when a positive load-test interval is set and
        ' alternation is enabled; otherwise the manual bump loop runs.
        If g_LoadTestInterval > 0 And g_LoadTestAlternately Then
            m_CommandThread = New Thread(New ThreadStart(AddressOf ExecuteAlternately))
            m_CommandThread.Name = "ExecuteAlternatelyFromBump"
            ' As a background thread it does not keep the process alive when the application
            ' exits.
            m_CommandThread.IsBackground = True
            m_CommandThread.Start()
        Else
            m_CommandThread = New Thread(New ThreadStart(AddressOf ExecuteManualBump))
            m_CommandThread.Name = "ExecuteManualBump"
            m_CommandThread.IsBackground = True
            m_CommandThread.Start()
        End If
    End Sub

    Private Sub ExecuteManualBump()
        Dim StrMsg As String
        Dim startTime As DateTime = Now
        Dim isFirst As Boolean = True
        Try
            While True
                ' startTime begins at Now, so the first bump runs at once. Later runs wait until
                ' the interval has passed; with an interval of 60, the next run starts about 60
                ' seconds after the previous one returned.
                If Now >= startTime Then
                    isFirst = True
                    StartBumpProcess(chkAuto.Checked, False)
                    startTime = Now.AddSeconds(g_LoadTestInterval)
                End If
                ' A negative interval makes this a single run. An interval of zero or more repeats
                ' the bump until the thread is aborted.
                If g_LoadTestInterval < 0 Then
                    Exit While
                End If
                ' isFirst is set again after each run, so the saved devices are put back to
                ' BumpStandby and the list is refreshed once per run. That readies them for the
                ' next cycle.
                If isFirst = True Then
                    isFirst = False
                    For i As Integer = 1 To m_selectedDeviceIDAry.Count
                        Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(m_selectedDeviceIDAry(i - 1))
                        If dev IsNot Nothing Then
                            dev.Status = BaseDevice.EnumStatus.BumpStandby
                        End If
                    Next
                    RefreshDeviceListStatus()
                End If
                ' This polls the clock once a second rather than sleeping through the whole
                ' interval.
                Thread.Sleep(1000)
            End While
        Catch ea As ThreadAbortException
            'do nothing

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            StrMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(StrMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub

    Private Sub ExecuteAutoBump()
        Try
            ' The automatic path reports failures in the log list instead of a message box, so no
            ' dialog can block it.
            StartBumpProcess(g_Setting.CalibrationAfterTestFailure, True)
        Catch ea As ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            WriteLogList(1, strMsg)
        End Try
    End Sub

    Private Sub StartBumpProcess(ByVal IsCalibration As Boolean, ByVal isAuto As Boolean)
        Dim ret As Integer
        ' Holding m_LockBGProcess keeps this run from overlapping any other work that takes the
        ' same lock.
        SyncLock (m_LockBGProcess)
            Try
                g_EnableComCheck = False
                Status = frmMain.EnumStatus.BUMP
                ' Invoke hands the UI update to the form's thread and waits for it, since this
                ' method runs on a worker thread.
                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), CShort(1))
                StatusButtonText(2)

                ret = ExecuteBump(IsCalibration, isAuto)
                ' On failure, devices still in Bump become BumpError, and every docked device gets
                ' the failure power-off delay. On success, only BumpSuccess devices get the
                ' success delay, and only when that setting is not zero.
                If ret <> 0 Then
                    For Each cradle As BaseCradle In g_Cradles
                        Dim dev As BaseDevice = cradle.Device
                        If dev IsNot Nothing Then
                            If dev.Status = BaseDevice.EnumStatus.Bump Then
                                dev.Status = BaseDevice.EnumStatus.BumpError
                            End If
                            dev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                        End If
                    Next
                Else
                    If g_Setting.WaitingTimeForAutoPowerOffAfterSuccess <> 0 Then
                        For Each cradle As BaseCradle In g_Cradles
                            Dim dev As BaseDevice = cradle.Device
                            If dev IsNot Nothing Then
                                If dev.Status = BaseDevice.EnumStatus.BumpSuccess Then
                                    dev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOffAfterSuccess)
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ea As ThreadAbortException
                ' An abort still reaches Finally, which restores the button text and STANDBY and
                ' turns the COM check back on.
                ret = -2
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
                WriteLogList(1, strMsg)
            Finally
                ' The button text, STANDBY state, UI and COM check are restored here whether the
                ' run succeeded, failed or was aborted.
                StatusButtonText(0)
                Status = frmMain.EnumStatus.STANDBY
                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), CShort(0))
                g_EnableComCheck = True
            End Try
        End SyncLock
    End Sub

    Private Function UseBumpFunc(ByVal dev As BaseDevice) As Boolean
        ' The bump function is on when the device's BumpFunc reads 1. A GX-2012 whose intTmp2 is 2
        ' is always treated as off.
        Dim ret As Boolean = IIf(dev.BumpFunc.Read = 1, True, False)
        If dev.Model = "GX-2012" AndAlso dev.intTmp2 = 2 Then
            ret = False
        End If
        Return ret
    End Function
#End Region

#Region "Manual functions"
    Private Function AirTime(ByVal CallF As Boolean, ByVal airOpen As Integer, ByVal gasF As Integer) As Integer
        ' At or above GAS_VOL the air time is at least 30: airOpen 12 gives 30, and 45 gives 45.
        ' Below it, CallF passes airOpen through unchanged, and otherwise the result is a fixed 5.
        If gasF >= GAS_VOL Then
            If airOpen >= 30 Then
                Return airOpen
            Else
                Return 30
            End If
        Else
            If CallF Then
                Return airOpen
            Else
                Return 5
            End If
        End If
    End Function
#End Region

    ''' <summary>
    ''' Gives the selected devices still in the standby status given their intTmp status back, so
    ''' a device whose status moved on in the meantime keeps its new status; then refreshes the
    ''' list and lets the automatic runs go on.
    ''' </summary>
    Private Sub RestoreSelectedStandby(ByVal standby As BaseDevice.EnumStatus)
        ' This works on the current selection, which ManualBump has already narrowed to the
        ' devices it marked.
        For Each item As ListViewItem In lvwDevice.SelectedItems
            Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(item.SubItems(chdSerialNo.Index).Text)
            If dev IsNot Nothing AndAlso dev.Status = standby Then dev.Status = dev.intTmp
        Next
        RefreshDeviceListStatus()
        ' Re-enables the automatic processing that ManualBump turned off when it claimed the
        ' devices.
        m_EnableAutoProcess = True
    End Sub

End Class
