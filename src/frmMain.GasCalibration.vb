' Runs one gas calibration step for a single cylinder across every docked device, then collects
' and checks the results. It fixes two deadlines up front: one for the calibration gas valve and
' one for the air pump valve on devices not using this cylinder. It then runs in phases: it polls
' flow and density while gas flows, sends calibration commands, waits for each device's result,
' closes outstanding air valves, and runs an EEPROM check on GX-2012 units. The phases share
' per-device flags (booleanTmp, booleanTmp2, err) and counters that track how many devices each
' phase still waits on. Commands are locked with CommandEnable(-2) before the writes and
' re-enabled at the end.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports JRO
Imports DockingE2.DBUtil
Imports System.Management

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' cylinderCnt is 1-based; device(cylinderCnt - 1) returns a flag string in which a "1" marks a
    ''' sensor fed by this cylinder. BaseTime is subtracted from both deadlines, and datRow supplies
    ''' the target values looked up per gas column.
    ''' </summary>
    Private Sub doCal(ByVal cylinderCnt As Short, ByVal datRow As DataRow, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal BaseTime As Short)

        Dim cradle As BaseCradle
        Dim device As BaseDevice
        Dim cylinderStr As Integer = CInt(datRow.Item("SolenoidNo"))
        Dim executeImmediatelyWaitingSecond As Integer
        Dim enumRtn As Integer
        Dim runningLoopCount As Integer = 0
        Dim runningLoopCount2 As Integer
        Dim SensorGroup As Integer
        Dim runningLoopCount3 As Integer
        Dim resultBoolean As Boolean
        Dim msgStr As String
        Dim valveOpenSeconds As Integer
        ' The air-calibration valve time becomes the deadline after which air pump valves are
        ' closed on devices that do not use this cylinder.
        executeImmediatelyWaitingSecond = g_Setting.ValveOpenTimeAirCalibration
        ' In Auto mode the gas time starts at 60 s and becomes 120 s if any EAGLE2 in Bump status
        ' has this cylinder flagged on a sensor of type 3 or 4 in positions 4 to 6. Any other
        ' setting is parsed as a number of seconds.
        If g_Setting.ValveOpenTimeCalibration = "Auto" Then
            valveOpenSeconds = 60
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    If device.Model = "EAGLE2" Then
                        Try
                            ' Both operands of And are evaluated, so the flag string is read even
                            ' when the device is not in Bump status.
                            If device.Status = BaseDevice.EnumStatus.Bump And InStr(device(cylinderCnt - 1), "1") <> 0 Then
                                runningLoopCount3 = 4
                                Do While runningLoopCount3 <= 6
                                    ' Substring is zero-based, so indexes 4 to 6 test the fifth to
                                    ' seventh flag characters. A type 3 match stops the scan,
                                    ' while a type 4 match keeps scanning; the result is 120
                                    ' either way.
                                    If device(cylinderCnt - 1).Substring(runningLoopCount3, 1) = "1" AndAlso device.SensorType.Read.Type(runningLoopCount3) = 3 Then
                                        valveOpenSeconds = 120
                                        Exit Do
                                    ElseIf device(cylinderCnt - 1).Substring(runningLoopCount3, 1) = "1" AndAlso device.SensorType.Read.Type(runningLoopCount3) = 4 Then
                                        valveOpenSeconds = 120
                                    End If
                                    runningLoopCount3 += 1
                                Loop
                            End If
                        Catch ex As Exception
                            ' This Catch is not inside a per-device handler, so the raised error
                            ' leaves doCal entirely after marking the device.
                            device.err = BaseDevice.EnumErr.CradleFault
                            msgStr = g_ClsAppMessage.GetMessage("Message000")
                            Err.Raise(vbObjectError + 513, , msgStr)
                        End Try
                    End If
                End If
            Next
        Else
            valveOpenSeconds = CInt(g_Setting.ValveOpenTimeCalibration)
        End If
        ' Example: Auto giving 120 s with BaseTime 30 closes the gas valve window 90 s from now.
        valveOpenSeconds -= BaseTime
        executeImmediatelyWaitingSecond -= BaseTime
        ' Both deadlines are fixed before stabirizeWait, so the time spent waiting there is taken
        ' out of the polling window rather than added to it.
        Dim dateValveCloseTime As Date = Now.AddSeconds(valveOpenSeconds)
        Dim dateCalibrationEndTime2 As Date = Now.AddSeconds(executeImmediatelyWaitingSecond)
        Call stabirizeWait(g_Setting.FlowCheckStartTime)
        Dim airRefreshPending As Boolean = False
        ' Each pass visits every cradle. A calibrating device with this cylinder flagged and no
        ' error gets a flow or AD read, a flow check and a density read, followed by a 1 s sleep.
        ' A pass with three such devices therefore takes at least 3 s.
        While Now < dateValveCloseTime
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    Try
                        ' Once device.err is non-zero, the device drops out of every branch that
                        ' requires err = 0 for the rest of this call.
                        If device.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(device(cylinderCnt - 1), "1") <> 0 AndAlso device.err = 0 Then
                            ' The same model list chooses GasCalibrationWrite over
                            ' GasCalibrationWrite2 in the write phase below.
                            If device.Model = "GX-2009" Or device.Model = "CX-2" Or device.Model = "GP-03" Or device.Model = "HS-03" Or device.Model = "CO-03" Or device.Model = "OX-03" Then
                                enumRtn = device.FlowVolumeRead()
                            Else
                                enumRtn = device.ADValueRead()
                            End If
                            ' Raising vbObjectError + 513 after setting err and logging tells the
                            ' per-device Catch that the failure is already recorded, so it leaves
                            ' err unchanged.
                            If enumRtn <> 0 Then
                                msgStr = g_ClsAppMessage.GetMessage("Message061")
                                WriteLogList(1, msgStr)
                                device.err = ERR_CONNECTION_OTHER
                                Err.Raise(vbObjectError + 513, , msgStr)
                            End If
                            ' Every failed flow check increments the cradle's error count. When
                            ' the count exceeds TimeOutB, the cradle valve is closed, the device
                            ' is marked AirFlow_Low and the count is reset. Example: with TimeOutB
                            ' 3, the fourth failure triggers this.
                            If Not FlowCheck(device) Then
                                ' The count is captured before the increment, so the trace line
                                ' shows the value from before this failure.
                                Dim lowFlowCount As Short = device.Cradle.CradleErrorCount
                                If device.Model = "EAGLE2" Then
                                    ' Each model family logs the comparison it is checked on:
                                    ' EAGLE2 uses the threshold against AD channel 6, GX-2012 and
                                    ' Gas Tracer use base flow plus threshold against channel 0,
                                    ' and the flow-volume models use the threshold against
                                    ' measured volume.
                                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.TRACE, "Low Flow (" & Trim(device.SerialNo) & ") [" & CStr(lowFlowCount) & "] " & device.FlowValueThreshold.Read & "<" & device.ADValue.Read.Ch(6))
                                ElseIf device.Model = "GX-2012" Or device.Model = "Gas Tracer" Then
                                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.TRACE, "Low Flow (" & Trim(device.SerialNo) & ") [" & CStr(lowFlowCount) & "] " & device.BaseFlow + device.FlowValueThreshold.Read & " > " & device.ADValue.Read.Ch(0))
                                ElseIf (device.Model = "GX-2009" Or device.Model = "CX-2") Or device.Model = "GP-03" Or device.Model = "OX-03" Or device.Model = "HS-03" Or device.Model = "CO-03" Then
                                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.TRACE, "Low Flow (" & Trim(device.SerialNo) & ") [" & CStr(lowFlowCount) & "] " & device.FlowValueThreshold.Read & " > " & device.FlowVolume.Read)
                                End If
                                device.Cradle.CradleErrorCount += 1
                                If device.Cradle.CradleErrorCount > g_Setting.TimeOutB Then
                                    device.Cradle.ElectromagneticValveControlWrite(BaseCradle.EnumValve.CLOSE)
                                    msgStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message050"), Trim(device.SerialNo), "", "")
                                    WriteLogList(1, msgStr)
                                    device.err = EnumError.AirFlow_Low
                                    device.Cradle.CradleErrorCount = 0
                                    Err.Raise(vbObjectError + 513, , msgStr)
                                End If
                            End If
                            enumRtn = device.NowDensityValueRead()
                            If enumRtn <> 0 Then
                                msgStr = g_ClsAppMessage.GetMessage("Message061")
                                WriteLogList(1, msgStr)
                                device.err = ERR_CONNECTION_OTHER
                                Err.Raise(vbObjectError + 513, , msgStr)
                            Else
                                msgStr = device.SerialNo & " = "
                                ' The log line lists the serial followed by every sensor's current
                                ' density value, separated by spaces.
                                For sensorIndex As Short = 0 To CShort(device.NowDensityValue.Read.SensorValue.Length - 1)
                                    msgStr = msgStr & device.NowDensityValue.Read.SensorValue(sensorIndex) & " "
                                Next
                                WriteLogList(2, "DN " & msgStr)
                            End If
                            System.Threading.Thread.Sleep(1000)
                        ElseIf (device.Status = BaseDevice.EnumStatus.Calibration Or device.Status = BaseDevice.EnumStatus.Bump) AndAlso InStr(device(cylinderCnt - 1), "1") = 0 AndAlso device.err = 0 Then
                            If device.BalvePomp.Read = 1 Then
                                If Now.CompareTo(dateCalibrationEndTime2) >= 0 Then
                                    enumRtn = device.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                                    If enumRtn <> 0 Then
                                        msgStr = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, msgStr)
                                        device.err = BaseDevice.EnumErr.SolenoidFault
                                        Err.Raise(vbObjectError + 513, , msgStr)
                                    End If
                                    ' The returned value replaces airRefreshPending, but a later
                                    ' device in the same pass can still set it back to True.
                                    airRefreshPending = RemainAirRefresh(cylinderCnt, frmMain.EnumStatus.CANCEL)
                                Else
                                    airRefreshPending = True
                                End If
                            End If
                        Else
                            ' The remaining devices only get an AD read while calibrating, and any
                            ' failure is ignored.
                            Try
                                If (device.Status = BaseDevice.EnumStatus.Calibration) Then
                                    enumRtn = device.ADValueRead()
                                End If
                            Catch procInst As Exception

                            End Try
                        End If
                    Catch ex As Exception
                        ' Exceptions other than the already-handled 513 are recorded as a cradle
                        ' fault tagged with the method name and logged with their stack trace.
                        If Err.Number <> vbObjectError + 513 Then
                            device.err = BaseDevice.EnumErr.CradleFault
                            device.ErrDescription = "6044:doCal() " & ex.Message
                            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        End If
                    End Try
                End If
            Next
        End While
        ' runningLoopCount is reused here to count the devices whose calibration command was sent
        ' and whose result is still owed.
        runningLoopCount = 0
        Call CommandEnable(-2)
        For Each cradle In g_Cradles
            device = cradle.Device
            If Not device Is Nothing Then
                ' Both flags are cleared on every device, so values left from an earlier call
                ' cannot count as pending results or EEPROM work.
                device.booleanTmp = False
                device.booleanTmp2 = False
                Try
                    If device.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(device(cylinderCnt - 1), "1") <> 0 AndAlso device.err = 0 Then
                        ' Both arrays have one slot per sensor command. Unflagged sensors get -1
                        ' and False, so the device is told to skip them.
                        Dim sensorVoltArray(device.SensorCmdCount - 1) As Single
                        Dim booleanDataArray(device.SensorCmdCount - 1) As Boolean
                        For SensorGroup = 1 To device.SensorCmdCount
                            If Mid(device(cylinderCnt - 1), SensorGroup, 1) = "1" Then
                                ' The column name is built from the sensor's gas name, unit,
                                ' auto-cal density and decimal point. sameGasCol may map it to
                                ' another column of datRow, and that column's value is the target
                                ' sent to the device.
                                Dim headerString As String = g_ClsOther.GasNameAndUnitStr(Trim(device.Name.Read.Data(SensorGroup - 1)), g_ClsOther.CodeUnitStr(CInt(device.Unit.Read.Data(SensorGroup - 1))), device.AutoCALDensity.Read.SensorValue(SensorGroup - 1), device.Point.Read.Point(SensorGroup - 1))
                                headerString = sameGasCol(datRow, headerString)
                                sensorVoltArray(SensorGroup - 1) = CSng(datRow.Item(headerString))
                                booleanDataArray(SensorGroup - 1) = True
                            Else
                                sensorVoltArray(SensorGroup - 1) = -1.0F
                                booleanDataArray(SensorGroup - 1) = False
                            End If
                        Next
                        msgStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message064"), Trim(device.SerialNo), "", "")
                        WriteLogList(1, msgStr)
                        ' Flow-volume models receive only which sensors to calibrate. All other
                        ' models receive the target values.
                        If device.Model = "GX-2009" Or device.Model = "CX-2" Or device.Model = "GP-03" Or device.Model = "HS-03" Or device.Model = "CO-03" Or device.Model = "OX-03" Then
                            enumRtn = device.GasCalibrationWrite(booleanDataArray)
                            If enumRtn <> 0 Then
                                msgStr = g_ClsAppMessage.GetMessage("Message061")
                                WriteLogList(1, msgStr)
                                device.err = ERR_CONNECTION_OTHER
                                Err.Raise(vbObjectError + 513, , msgStr)
                            End If
                        Else
                            enumRtn = device.GasCalibrationWrite2(sensorVoltArray)
                            If enumRtn <> 0 Then
                                msgStr = g_ClsAppMessage.GetMessage("Message061")
                                WriteLogList(1, msgStr)
                                device.err = ERR_CONNECTION_OTHER
                                Err.Raise(vbObjectError + 513, , msgStr)
                            End If
                        End If
                        ' booleanTmp marks this device as owing a result, and the counter grows by
                        ' one for it.
                        device.booleanTmp = True
                        runningLoopCount += 1
                    End If
                Catch procInst As Exception
                    If Err.Number <> vbObjectError + 513 Then
                        device.err = BaseDevice.EnumErr.CradleFault
                        device.ErrDescription = "4755:ExecuteCalibration() " & procInst.Message
                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, procInst.Message & vbCrLf & procInst.StackTrace)
                    End If
                End Try
            End If
        Next
        runningLoopCount2 = 0
        Dim needEepromEC As Boolean = False
        ' The loop runs until every device that owes a result has reported or failed. A check
        ' result of -5 means not ready yet and leads to a 1 s sleep and retry; any other non-zero
        ' value is a connection error.
        While runningLoopCount > 0
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    Try
                        ' booleanTmp2 is cleared for devices still owing a result, so afterwards
                        ' it records only whether this check had any passing sensor.
                        If device.booleanTmp Then device.booleanTmp2 = False
                        If device.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(device(cylinderCnt - 1), "1") <> 0 AndAlso device.booleanTmp AndAlso device.err = 0 Then
                            If device.Model = "CX-2" Then
                                enumRtn = device.GasCalibrationCheck()
                            Else
                                enumRtn = device.GasCalibrationCheck2()
                            End If
                            If enumRtn <> -5 Then
                                If enumRtn <> 0 Then
                                    msgStr = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(1, msgStr)
                                    device.err = ERR_CONNECTION_OTHER
                                    Err.Raise(vbObjectError + 513, , msgStr)
                                End If
                                ' For each flagged sensor, a SensorIsOK of 0 sets
                                ' CalibrationIsFail and any other value sets booleanTmp2. A
                                ' flagged sensor beyond the fourth sets needEepromEC, which adds a
                                ' 3 s pause before the end.
                                For SensorGroup = 1 To device.SensorCmdCount
                                    If Mid(device(cylinderCnt - 1), SensorGroup, 1) = "1" Then
                                        If device.GasCalibration.Write.SensorIsOK(SensorGroup - 1) = 0 Then
                                            device.CalibrationIsFail = True
                                        Else
                                            device.booleanTmp2 = True
                                        End If
                                        If SensorGroup > 4 Then
                                            needEepromEC = True
                                        End If
                                    End If
                                Next
                                device.booleanTmp = False
                                runningLoopCount -= 1
                                ' A GX-2012 with at least one passing sensor and no connection
                                ' error is queued for the EEPROM check through runningLoopCount2.
                                If device.Model = "GX-2012" Then
                                    If Not device.err = ERR_CONNECTION_OTHER And device.booleanTmp2 Then
                                        runningLoopCount2 += 1
                                    End If
                                End If
                            Else
                                System.Threading.Thread.Sleep(1000)
                            End If
                        ElseIf (device.Status = BaseDevice.EnumStatus.Calibration Or device.Status = BaseDevice.EnumStatus.Bump) AndAlso InStr(device(cylinderCnt - 1), "1") = 0 AndAlso device.err = 0 Then
                            If device.BalvePomp.Read = 1 Then
                                If Now.CompareTo(dateCalibrationEndTime2) >= 0 Then
                                    enumRtn = device.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                                    If enumRtn <> 0 Then
                                        msgStr = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, msgStr)
                                        device.err = BaseDevice.EnumErr.SolenoidFault
                                        Err.Raise(vbObjectError + 513, , msgStr)
                                    End If
                                    airRefreshPending = RemainAirRefresh(cylinderCnt, frmMain.EnumStatus.CANCEL)
                                Else
                                    airRefreshPending = True
                                End If
                            End If
                        End If
                    Catch procInst As Exception
                        If Err.Number <> vbObjectError + 513 Then
                            device.err = BaseDevice.EnumErr.CradleFault
                            device.ErrDescription = "6181:doCal() " & procInst.Message
                            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, procInst.Message & vbCrLf & procInst.StackTrace)
                        End If
                        ' An exception for a device that owes a result counts it as finished, so
                        ' one that keeps failing cannot hold the result loop open.
                        If device.booleanTmp Then
                            device.booleanTmp = False
                            runningLoopCount -= 1
                        End If
                    End Try
                End If
            Next
        End While
        ' Each pass clears the flag, and any device still before its air deadline, or any True
        ' returned by RemainAirRefresh, sets it again.
        While airRefreshPending
            airRefreshPending = False
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    Try
                        ' Only devices in calibration or bump status are served here. The loop
                        ' ends when RemainAirRefresh returns False or no device still waits for
                        ' air, and exceptions are dropped without logging.
                        If (device.Status = BaseDevice.EnumStatus.Calibration Or device.Status = BaseDevice.EnumStatus.Bump) AndAlso InStr(device(cylinderCnt - 1), "1") = 0 AndAlso device.err = 0 Then
                            If device.BalvePomp.Read = 1 Then
                                If Now.CompareTo(dateCalibrationEndTime2) >= 0 Then
                                    enumRtn = device.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                                    If enumRtn <> 0 Then
                                        msgStr = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(1, msgStr)
                                        device.err = BaseDevice.EnumErr.SolenoidFault
                                        Err.Raise(vbObjectError + 513, , msgStr)
                                    End If
                                    airRefreshPending = RemainAirRefresh(cylinderCnt, frmMain.EnumStatus.CANCEL)
                                    If Not airRefreshPending Then
                                        Exit For
                                    End If
                                Else
                                    airRefreshPending = True
                                End If
                            End If
                        End If
                    Catch procInst As Exception
                    End Try
                End If
            Next
            ' The sleep happens only before the air deadline. After it, passes repeat without
            ' delay until RemainAirRefresh returns False or no device sets the flag.
            If airRefreshPending AndAlso Now < dateCalibrationEndTime2 Then
                System.Threading.Thread.Sleep(1000)
            End If
        End While
        ' Queued GX-2012 devices are polled until EEPROM_Check returns True. Every other device
        ' costs a 100 ms sleep per pass, so the pass time grows with the number of cradles.
        While runningLoopCount2 > 0
            For Each cradle In g_Cradles
                device = cradle.Device
                If Not device Is Nothing Then
                    Try
                        If device.Model = "GX-2012" And device.Status = BaseDevice.EnumStatus.Calibration And device.booleanTmp2 And device.err = 0 Then
                            resultBoolean = EEPROM_Check(device, True)
                            If resultBoolean Then
                                device.booleanTmp2 = False
                                runningLoopCount2 -= 1
                            End If
                        Else
                            System.Threading.Thread.Sleep(100)
                        End If
                    Catch procInst As System.Threading.ThreadAbortException
                        runningLoopCount2 -= 1
                    Catch procInst As Exception
                        If Err.Number <> vbObjectError + 513 Then
                            device.err = BaseDevice.EnumErr.CradleFault
                            device.ErrDescription = "6224:doCal() " & procInst.Message
                            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, procInst.Message & vbCrLf & procInst.StackTrace)
                        End If
                        ' Any other exception also counts the device as done, so a failing unit
                        ' cannot keep this loop running.
                        runningLoopCount2 -= 1
                    End Try
                End If
            Next
        End While
        ' Sensors beyond the fourth position were calibrated, so a further 3 s is allowed before
        ' commands are re-enabled.
        If needEepromEC Then
            System.Threading.Thread.Sleep(3000)
        End If
        ' This re-enables the commands that were locked before the calibration writes; it is
        ' reached only when no error has left the method.
        Call CommandEnable(1)
    End Sub

End Class
