' Detects cradles on USB serial ports and runs automatic bump and calibration work from endless
' polling loops on the main form. ComCheckStart drives ComCheck, which about once a second calls
' GetCommPort. GetCommPort queries WMI for USB controller devices, matches known device-ID
' segments, reads each device's registry PortName, adds new cradle objects to g_Cradles and
' removes cradles it no longer finds. AutoProcessCheck scans the devices in g_Cradles and starts a
' run when a device waits in bump or calibration standby. Both loops share g_Cradles and flags
' such as m_EnableAutoProcess and g_InAutoProcess.
Imports DockingE2.General
Imports DockingE2.General.AppLog
Imports DockingE2.Device
Imports System.Management
Imports System.Threading
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Event Handlers"

#End Region '  "Event Handlers"

#Region "Methods"

    ''' <summary>
    ''' ComCheck loops forever on its own, so this outer loop only runs ComCheck again after an
    ''' exception escapes it, and each restart repeats ComCheck's 3-second startup wait.
    ''' </summary>
    Private Sub ComCheckStart()
        While True
            Try
                ComCheck()
            Catch ex2 As UnauthorizedAccessException
                g_AppLog.WriteLine(EnumLogMode.RELEASE, "UnauthorizedAccessException")
            Catch ex3 As Exception
                g_AppLog.WriteLine(EnumLogMode.RELEASE, ex3.Message & vbCrLf & ex3.StackTrace)
                g_AppLog.WriteLine(EnumLogMode.RELEASE, " ComCheckStart ")
            End Try

            Application.DoEvents()
            Thread.Sleep(100)
        End While

    End Sub

    ''' <summary>
    ''' Compares the cradle count before and after each scan to decide whether the device list must
    ''' be redrawn; the scan is skipped while g_EnableComCheck is False.
    ''' </summary>
    Private Sub ComCheck()
        Dim strUSBIOD As String = Nothing
        ' Waits three seconds once, before the first port scan.
        Thread.Sleep(3000)
        Dim i As Short
        Dim m_strLogText As String
        Dim tsPortCheck As Date
        ' tsPortCheck holds the earliest time of the next scan. Starting it at Now makes the first
        ' scan run at once.
        tsPortCheck = Now
        Do While True
            ' The 100 ms loop only scans when checking is enabled and the one-second interval set
            ' after the last scan has passed.
            If g_EnableComCheck AndAlso Now >= tsPortCheck Then
                Try
                    ' i holds the count before the scan, for the comparison that follows it.
                    i = g_Cradles.Count
                    Dim bRemoved As Boolean = False
                    Do While True
                        ' GetCommPort returns False whenever it removed at least one cradle, so
                        ' the scan repeats until a pass removes nothing. For example, if two
                        ' cradles are unplugged at once, the first pass removes both and returns
                        ' False, and the second pass returns True.
                        If GetCommPort() Then
                            Exit Do
                        End If
                        bRemoved = True

                        Application.DoEvents()
                        Thread.Sleep(10)
                    Loop
                    ' The next scan is timed from the end of this one, so a slow scan pushes later
                    ' scans back.
                    tsPortCheck = Now.AddSeconds(1)
                    ' The list is redrawn when the count changes or a cradle was removed, so
                    ' adding one cradle and losing another still redraws it.
                    If i <> g_Cradles.Count OrElse bRemoved Then
                        RefreshDeviceList()
                    End If
                Catch ex3 As UnauthorizedAccessException
                    g_AppLog.WriteLine(EnumLogMode.RELEASE, "UnauthorizedAccessException")
                Catch ex4 As Exception
                    g_AppLog.WriteLine(EnumLogMode.RELEASE, ex4.Message & vbCrLf & ex4.StackTrace)
                    ' The "?" fills the port slot of the removal message, because no port is known
                    ' at this point.
                    m_strLogText = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), "?", "", "")
                    WriteLogList(1, m_strLogText)
                End Try
            End If
            Thread.Sleep(100)
        Loop

    End Sub

    ''' <summary>
    ''' Returns True unless a cradle was removed. Each cradle's Confirm flag is cleared first, and
    ''' the scan sets it again for every port it finds. Cradles left unconfirmed are then aborted
    ''' and removed. If an exception ends the scan early, the removal sweep is skipped, so no cradle
    ''' is dropped on a failed scan.
    ''' </summary>
    Private Function GetCommPort() As Boolean
        Dim strSerialNo As String = ""
        Dim devPos As Integer
        Dim name As String
        Dim pos As Integer
        Dim UseDefaultKey As String = ""
        Dim xValue As String
        Dim Result As Boolean = True
        Dim USBDeviceWMIInfo As String
        Dim cradle As BaseCradle
        Dim QueryCollection As ManagementObjectCollection = Nothing
        Dim ManagementObject As ManagementObject
        Dim Searcher As ManagementObjectSearcher = Nothing
        Dim DeviceKey As Microsoft.Win32.RegistryKey
        Dim valueList() As String
        Try

            'check comm ports
            Dim s As BaseCradle
            ' This reset must come before the scan, because Confirm = False is how the sweep at
            ' the end spots cradles whose port is gone.
            For Each s In g_Cradles
                s.Confirm = False
            Next 'Get all USB ports.
            Searcher = New ManagementObjectSearcher("root\CIMV2", _
            "SELECT * FROM Win32_USBControllerDevice")

            'Loop through all USB ports with the search criteria.
            QueryCollection = Searcher.Get
            For Each ManagementObject In QueryCollection

                'Get the PNPDeviceID for each USB port, sample "USB\Vid_0403&Pid_6001\A60047X0".
                USBDeviceWMIInfo = CStr(ManagementObject.Item("Dependent")).ToUpper

                ' InStr returns a 1-based position, or 0 when the text is absent. "If pos" treats
                ' any nonzero value as True, so each branch runs only when its segment is found.
                pos = InStr(USBDeviceWMIInfo, "\VID_23B1&PID_0002\")
                If pos Then
                    ' The extraction starts one character past the end of the matched segment, and
                    ' the next line drops the last character. For example, if the text after the
                    ' segment is \A1B2" then A1B2" is taken and A1B2 remains as the serial number.
                    strSerialNo = Mid(USBDeviceWMIInfo, pos + Len("\VID_23B1&PID_0002\") + 1)
                    strSerialNo = Mid(strSerialNo, 1, Len(strSerialNo) - 1)
                    ' The registry path is built from the same segment and the serial number,
                    ' pointing at the device's "Device Parameters" subkey under
                    ' HKEY_LOCAL_MACHINE.
                    UseDefaultKey = "SYSTEM\CurrentControlSet\Enum\USB\\VID_23B1&PID_0002\\" & strSerialNo & "\Device Parameters"
                Else
                    ' Each later segment is tried only when the earlier ones were not found, so a
                    ' string holds one match at most. pos stays 0 when none is found.
                    pos = InStr(USBDeviceWMIInfo, "\dummy2012\")
                    If pos Then
                        strSerialNo = Mid(USBDeviceWMIInfo, pos + Len("\dummy2012\") + 1)
                        strSerialNo = Mid(strSerialNo, 1, Len(strSerialNo) - 1)
                        UseDefaultKey = "SYSTEM\CurrentControlSet\Enum\USB\\dummy2012\\" & strSerialNo & "\Device Parameters"
                    Else
                        pos = InStr(USBDeviceWMIInfo, "\dummy2009\")
                        If pos Then
                            strSerialNo = Mid(USBDeviceWMIInfo, pos + Len("\dummy2009\") + 1)
                            strSerialNo = Mid(strSerialNo, 1, Len(strSerialNo) - 1)
                            UseDefaultKey = "SYSTEM\CurrentControlSet\Enum\USB\\dummy2009\\" & strSerialNo & "\Device Parameters"
                        Else
                            pos = InStr(USBDeviceWMIInfo, "\dummy03\")
                            If pos Then
                                strSerialNo = Mid(USBDeviceWMIInfo, pos + Len("\dummy03\") + 1)
                                strSerialNo = Mid(strSerialNo, 1, Len(strSerialNo) - 1)
                                UseDefaultKey = "SYSTEM\CurrentControlSet\Enum\USB\\dummy03\\" & strSerialNo & "\Device Parameters"
                            Else
                                pos = InStr(USBDeviceWMIInfo, "\dummyCX2\")
                                If pos Then
                                    strSerialNo = Mid(USBDeviceWMIInfo, pos + Len("\dummyCX2\") + 1)
                                    strSerialNo = Mid(strSerialNo, 1, Len(strSerialNo) - 1)
                                    UseDefaultKey = "SYSTEM\CurrentControlSet\Enum\USB\\dummyCX2\\" & strSerialNo & "\Device Parameters"
                                End If
                            End If
                        End If
                    End If
                End If

                ' When no known segment matched, pos is 0 and the device is skipped without
                ' touching the registry.
                If pos Then
                    'Open the registry key for this device.
                    DeviceKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(UseDefaultKey)

                    ' OpenSubKey returns Nothing when the key is missing, for example for a device
                    ' with no port parameters, and such a device is then ignored.
                    If Not DeviceKey Is Nothing Then

                        'Get all value names for this USB device.
                        valueList = DeviceKey.GetValueNames
                        For devPos = 0 To valueList.GetUpperBound(0)

                            'Look for the Portname value for the USB serial port.
                            If valueList(devPos) = "PortName" Then
                                ' The PortName value is used as the cradle's port name, and
                                ' g_Cradles is searched by it to tell a new cradle from one
                                ' already known.
                                xValue = DeviceKey.GetValue(valueList(devPos))
                                cradle = g_Cradles.CradleByPort(xValue)
                                If cradle Is Nothing Then
                                    ' The cradle class is chosen by the same segments as the
                                    ' branch above, tested again against the WMI string. Each new
                                    ' cradle is created already confirmed, so the sweep below
                                    ' keeps it.
                                    If InStr(USBDeviceWMIInfo, "\VID_23B1&PID_0002\") Then

                                        Dim p As New CradleEAGLE2(xValue)
                                        p.DeviceID = strSerialNo
                                        p.Confirm = True
                                        g_Cradles.Add(p)
                                        name = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), p.CommPort, "", "")
                                        WriteLogList(1, name)
                                    ElseIf InStr(USBDeviceWMIInfo, "\dummy2012\") Then

                                        Dim p As New CradleGX2012(xValue)
                                        p.DeviceID = strSerialNo
                                        p.Confirm = True
                                        g_Cradles.Add(p)
                                        name = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), p.CommPort, "", "")
                                        WriteLogList(1, name)
                                    ElseIf InStr(USBDeviceWMIInfo, "\dummy2009\") Then

                                        Dim p As New CradleGX2009(xValue)
                                        p.DeviceID = strSerialNo
                                        p.Confirm = True
                                        g_Cradles.Add(p)
                                        name = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), p.CommPort, "", "")
                                        WriteLogList(1, name)
                                    ElseIf InStr(USBDeviceWMIInfo, "\dummyCX2\") Then

                                        Dim p As New CradleCX2(xValue)
                                        p.DeviceID = strSerialNo
                                        p.Confirm = True
                                        g_Cradles.Add(p)
                                        name = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), p.CommPort, "", "")
                                        WriteLogList(1, name)
                                    ElseIf InStr(USBDeviceWMIInfo, "\dummy03\") Then

                                        Dim p As New Cradle03(xValue)
                                        p.DeviceID = strSerialNo
                                        p.Confirm = True
                                        g_Cradles.Add(p)
                                        name = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), p.CommPort, "", "")
                                        WriteLogList(1, name)
                                    End If
                                Else
                                    ' An already known cradle is only marked as still present, so
                                    ' its existing object and state are kept.
                                    cradle.Confirm = True
                                End If
                            End If
                        Next
                        DeviceKey.Close()
                    End If
                End If
                ' Each WMI object is disposed inside the loop. The searcher and collection are
                ' released in the Finally block.
                ManagementObject.Dispose()
            Next

            ' The loop walks backwards because RemoveByPort shrinks g_Cradles, and a forward index
            ' would skip the item that moves into a removed slot.
            For devPos = g_Cradles.Count - 1 To 0 Step -1
                cradle = g_Cradles(devPos)
                If cradle.Confirm = False Then
                    Result = False
                    ' Polling is aborted before the cradle leaves the collection, and the log
                    ' message reads CommPort from the removed object afterwards.
                    cradle.AbortPolling()
                    g_Cradles.RemoveByPort(cradle.CommPort)
                    name = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), cradle.CommPort, "", "")
                    WriteLogList(1, name)
                End If
            Next

        Catch ex1 As UnauthorizedAccessException
            g_AppLog.WriteLine(EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
        Catch ex2 As Threading.ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If Not QueryCollection Is Nothing Then QueryCollection.Dispose()
            If Not Searcher Is Nothing Then Searcher.Dispose()
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Starts a bump or calibration run when it can. A run needs no device to be busy, at least one
    ''' device in standby, and the time m_AutoProcessTime to have passed. Bump wins when both kinds
    ''' of standby are present. m_EnableAutoProcess is cleared during a run so the next pass waits,
    ''' and the outer Finally resets g_InAutoProcess after every pass.
    ''' </summary>
    Friend Sub AutoProcessCheck()
        Dim nGas1SelResult As Short
        Dim nGas2SelResult As Short
        Dim strUSBIOD As String = Nothing
        ' Waits five seconds once, before the first check.
        Thread.Sleep(5000)
        Dim m_strLogText As String
        Dim cradle As BaseCradle
        Dim d As BaseDevice
        While True
            Try
                If m_EnableAutoProcess Then

                    Dim hasBusyItem As Boolean = False
                    Dim hasAutoBumpItem As Boolean = False
                    Dim hasAutoCalItem As Boolean = False
                    Dim hasCX2 As Boolean = False
                    Dim hasGX03 As Boolean = False
                    For Each cradle In g_Cradles
                        d = cradle.Device
                        If Not d Is Nothing Then
                            Select Case d.Status
                                ' A device in any active state marks the whole set busy. The gate
                                ' below then blocks every new run, whatever other devices are
                                ' waiting for.
                                Case BaseDevice.EnumStatus.Bump, BaseDevice.EnumStatus.ExtendOperation, BaseDevice.EnumStatus.Calibration, BaseDevice.EnumStatus.Stabilization
                                    hasBusyItem = True
                                Case BaseDevice.EnumStatus.BumpStandby
                                    hasAutoBumpItem = True
                                Case BaseDevice.EnumStatus.CalibrationStandby
                                    hasAutoCalItem = True
                            End Select
                            If d.Model = "CX-2" Then
                                hasCX2 = True
                            End If
                            If d.Model = "GP-03" Or d.Model = "HS-03" Or d.Model = "CO-03" Or d.Model = "OX-03" Then
                                hasGX03 = True
                            End If

                        End If
                    Next
                    ' AndAlso binds tighter than OrElse, so this reads as: busy, or (no bump
                    ' standby and no calibration standby), or before m_AutoProcessTime. In any of
                    ' those cases nothing happens this pass.
                    If hasBusyItem OrElse Not hasAutoBumpItem AndAlso Not hasAutoCalItem OrElse Now < m_AutoProcessTime Then
                    ElseIf hasAutoBumpItem Then
                        Try
                            m_EnableAutoProcess = False
                            g_InAutoProcess = True
                            ' Both dry-gas flags start at -1 and are set to 0 only by the caption
                            ' test below.
                            g_SHisDryGasZero = -1
                            g_SHisDryGasSpan = -1
                            ' g_AutoProcessType is 1 for bump and 0 for calibration.
                            g_AutoProcessType = 1
                            Dim fGasSelect As New frmGas1Select
                            With fGasSelect
                                .Visible = False
                                ' The gas selection form is never shown. BackGroundSetup and
                                ' BackGroundOk return the chosen gases through the two ByRef
                                ' results, and a negative value means no choice.
                                .BackGroundSetup()
                                .BackGroundOk(nGas1SelResult, nGas2SelResult)

                                ' When AutoBumpAllGas is 0 and no CX-2 is present, the second gas
                                ' is forced to -3, so the caption test below is skipped.
                                If g_Setting.AutoBumpAllGas = 0 And Not hasCX2 Then
                                    nGas2SelResult = -3
                                End If

                                If nGas2SelResult >= 0 Then
                                    ' Or here combines the two InStr positions bitwise, which is
                                    ' nonzero when either gas name occurs. The result then needs
                                    ' "ppm" in the same caption of the first column of
                                    ' dtbGasGroup.
                                    If (InStr(dtbGasGroup.Columns(1).Caption, "CH4") Or
                                        InStr(dtbGasGroup.Columns(1).Caption, "i-C4H10")) AndAlso
                                        InStr(dtbGasGroup.Columns(1).Caption, "ppm") Then
                                        g_SHisDryGasZero = 0
                                        g_SHisDryGasSpan = 0
                                    End If
                                End If

                                If nGas1SelResult >= 0 Then
                                    ' The order matters here: results are closed, the solenoid
                                    ' gases are set, the form status and polling command are set,
                                    ' and only then does the run start.
                                    Call CloseResult()
                                    setSolenoidGas(nGas1SelResult, nGas2SelResult)
                                    Status = EnumStatus.BUMP
                                    m_PollingThreadCommand = "ExecuteAutoBump"
                                    ExecuteAutoBump()
                                Else
                                    ' With no gas chosen, each waiting device returns to Standby
                                    ' and is marked selected. The loop below then clears the
                                    ' selection and flags the device as done, so the auto run does
                                    ' not pick it up again.
                                    For Each cradle In g_Cradles
                                        d = cradle.Device
                                        If Not d Is Nothing Then
                                            If d.Status = BaseDevice.EnumStatus.BumpStandby Then
                                                d.Status = BaseDevice.EnumStatus.Standby
                                                d.IsSelected = True
                                            End If
                                        End If
                                    Next
                                    RefreshDeviceListStatus()
                                    m_strLogText = g_ClsAppMessage.GetMessage("Message626")
                                    WriteLogList(1, m_strLogText)
                                End If

                                ' Devices still selected after a run, or after the fallback above,
                                ' have their selection cleared, polling re-enabled and
                                ' AutoBumpProcDone set.
                                For Each cradle In g_Cradles
                                    d = cradle.Device
                                    If Not d Is Nothing Then
                                        If d.IsSelected Then
                                            d.IsSelected = False
                                            d.Cradle.EnablePolling = True
                                            d.AutoBumpProcDone = True
                                        End If
                                    End If
                                Next
                            End With
                        Catch ex As Exception
                            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        Finally
                            ' m_EnableAutoProcess is restored even when the run fails, so later
                            ' passes can start new runs.
                            m_EnableAutoProcess = True
                        End Try
                    ElseIf hasAutoCalItem Then
                        Try
                            m_EnableAutoProcess = False
                            g_InAutoProcess = True
                            g_SHisDryGasZero = -1
                            g_SHisDryGasSpan = -1

                            ' The calibration path mirrors the bump path above. It uses
                            ' AutoCalAllGas, EnumStatus.CALIBRATION and ExecuteAutoCalibration.
                            g_AutoProcessType = 0
                            Dim fGasSelect As New frmGas1Select
                            With fGasSelect
                                .Visible = False
                                .BackGroundSetup()
                                .BackGroundOk(nGas1SelResult, nGas2SelResult)

                                If g_Setting.AutoCalAllGas = 0 And Not hasCX2 Then
                                    nGas2SelResult = -3
                                End If

                                If nGas2SelResult >= 0 Then
                                    If (InStr(dtbGasGroup.Columns(1).Caption, "CH4") Or
                                        InStr(dtbGasGroup.Columns(1).Caption, "i-C4H10")) AndAlso
                                        InStr(dtbGasGroup.Columns(1).Caption, "ppm") Then
                                        g_SHisDryGasZero = 0
                                        g_SHisDryGasSpan = 0
                                    End If
                                End If

                                If nGas1SelResult >= 0 Then
                                    Call CloseResult()
                                    setSolenoidGas(nGas1SelResult, nGas2SelResult)
                                    Status = EnumStatus.CALIBRATION
                                    m_PollingThreadCommand = "ExecuteAutoCalibration"
                                    ExecuteAutoCalibration()
                                Else
                                    For Each cradle In g_Cradles
                                        d = cradle.Device
                                        If Not d Is Nothing Then
                                            If d.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                                                d.Status = BaseDevice.EnumStatus.Standby
                                                d.IsSelected = True
                                            End If
                                        End If
                                    Next
                                    RefreshDeviceListStatus()
                                    m_strLogText = g_ClsAppMessage.GetMessage("Message626")
                                    WriteLogList(1, m_strLogText)
                                End If

                                ' After a calibration each selected device gets AutoCalProcDone
                                ' and saves its current status in intTmp. Unlike the bump path,
                                ' polling is not re-enabled here.
                                For Each cradle In g_Cradles
                                    d = cradle.Device
                                    If Not d Is Nothing Then
                                        If d.IsSelected Then
                                            d.IsSelected = False
                                            d.AutoCalProcDone = True
                                            d.intTmp = d.Status
                                        End If
                                    End If
                                Next
                            End With
                        Catch ex As Exception
                            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        Finally
                            m_EnableAutoProcess = True
                        End Try
                    End If
                End If

            Catch ex3 As UnauthorizedAccessException
                g_AppLog.WriteLine(EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
            Catch ex4 As Threading.ThreadAbortException
            Catch ex As Exception
                g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                ' The message is the same one used when a cradle is removed, with "?" in place of
                ' a port.
                m_strLogText = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), "?", "", "")
                WriteLogList(1, m_strLogText)
            Finally
                ' Runs after every pass, so g_InAutoProcess is True only while a run is in
                ' progress.
                g_InAutoProcess = False
            End Try
            Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>
    ''' When called off the UI thread, Invoke runs the dialog on the thread that owns the form and
    ''' blocks until it closes.
    ''' </summary>
    Private Sub ShowGasGroup(ByVal Value As Short)
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf ShowGasGroup_), Value)
        Else
            Call ShowGasGroup_(Value)
        End If
    End Sub

    ''' <summary>
    ''' Shows the gas group dialog modally, owned by this form. Cancel raises an error on purpose,
    ''' so that it follows the same path as a real failure.
    ''' </summary>
    Private Sub ShowGasGroup_(ByVal Value As Short)
        Dim frmOld As frmGasGroup
        Dim frmNew As New frmGasGroup

        Try
            frmOld = g_ClsOther.GetOwnedFormByType(Me, frmNew.GetType)
            Me.AddOwnedForm(frmNew)
            Dim r As DialogResult = frmNew.ShowDialog()
            Me.RemoveOwnedForm(frmNew)
            If r = DialogResult.Cancel Then
                ' The raised error moves Cancel into the Catch block. That block puts selected
                ' bump-standby devices back to their status saved in intTmp, re-enables their
                ' polling and turns auto processing back on.
                Err.Raise(vbObjectError + 513, , "")
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim b As BaseCradle
            Dim d As BaseDevice
            For Each b In g_Cradles
                d = b.Device
                If Not d Is Nothing Then
                    If d.IsSelected Then
                        If d.Status = BaseDevice.EnumStatus.BumpStandby Then
                            d.Status = CType(d.intTmp, BaseDevice.EnumStatus)
                            d.Cradle.EnablePolling = True
                        End If
                    End If
                End If
            Next
            Call RefreshDeviceListStatus()
            m_EnableAutoProcess = True
        Finally
            ' The dialog is disposed on every path, including Cancel and errors.
            frmNew.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' BeginInvoke queues the work on the form's UI thread and returns at once, so the caller does
    ''' not wait for any window to close.
    ''' </summary>
    Friend Sub CheckDeviceWin(ByVal serialNo As String, ByVal Model As String)
        Me.BeginInvoke(New DelegateStr2(AddressOf CheckDeviceWin_), serialNo, Model)
    End Sub

    ''' <summary>
    ''' Closes the open device window for the ejected serial number, choosing the window type by
    ''' model name. A window is closed only while its OK button is enabled. Other models are
    ''' ignored.
    ''' </summary>
    Private Sub CheckDeviceWin_(ByVal serialNo As String, ByVal Model As String)

        If Model = "EAGLE2" Then
            Dim f As frmDevice = GetDeviceFormBySerialNo(serialNo)
            If Not f Is Nothing Then
                If f.btnOK.Enabled Then
                    f.CloseByDeviceEject()
                End If
            End If

        ElseIf Model = "GX-2012" Or Model = "Gas Tracer" Then
            Dim f As frmDevice2012 = GetDeviceFormBySerialNo2012(serialNo)
            If Not f Is Nothing Then
                If f.btnOK.Enabled Then
                    f.CloseByDeviceEject()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty OwnedForms array has an upper bound of -1. So menus and commands are re-enabled
    ''' only when the form owns no dialogs.
    ''' </summary>
    Private Sub EnableMenuCheck()
        If Me.OwnedForms.GetUpperBound(0) < 0 Then
            Call EnableMenu(True)
            Call CommandEnable(0)
        End If

    End Sub

#End Region

End Class
