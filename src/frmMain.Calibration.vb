' Runs one multi-gas calibration pass over the docked instruments that are waiting for it, and
' drives cradle valves, pumps, solenoid signals and LEDs through a fixed order. ExecuteCalibration
' first moves waiting devices to Calibration and has getSolenoid fill dtbSolenoidAndGas with one
' row per cylinder. It then purges with air and walks the table row by row. For each row it opens
' the valve of every device whose per-row entry holds "1", and doCal calibrates against that gas.
' After each stage it writes a process error log keyed by dtCalDate and a step number, and a
' failed write raises vbObjectError + 513, the code the handlers treat as already reported. The
' normal, abort and error paths all close valves, restore GX-2012 flammable patterns and EAGLE2
' catalytic state, and wait for EEPROM verification before results are shown.
Imports System.Threading
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Management
Imports JRO
Imports System.Net.NetworkInformation
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns EnumErr.CONTINUE_PROCESS when no device is waiting or the run reaches its end,
    ''' including after an abort. It returns EnumErr.RESUME_PROCESS when getSolenoid reports -1, and
    ''' -1 when an unexpected error reaches the outermost handler. The device state it changes
    ''' (Status, LastStatus, err, Did, EnablePolling) is what CalResult and ShowResult read
    ''' afterwards.
    ''' </summary>
    Private Function ExecuteCalibration() As Integer

#Region "Dim"

        ' Set only after a device's cylinder valve has been selected without error. The abort and
        ' error handlers use it to run the final air purge only when some gas may actually have
        ' flowed.
        Dim bHaveCalibrated As Boolean = False
        ' One timestamp for the whole run, so every process error log row, calibration result and
        ' history entry written below shares the same key.
        Dim dtCalDate As Date
        Dim deviceInProcess As BaseDevice
        ' Status code from the most recent cradle or helper call, where 0 means success. It is
        ' overwritten by each call, so it must be read straight after the call that set it.
        Dim tmpCode As Integer
        Dim i As Integer
        ' Counts GX-2012 devices whose EEPROM write still needs confirming by EEPROM_Check. It is
        ' reset before each restore pass and counted down in the polling loops.
        Dim eepromPendingCount As Integer
        ' Becomes True once any EAGLE2 has had its catalytic sensor switched off with
        ' CatOnOff(False). Cleanup then switches it back on, and the flag is cleared once that
        ' pass is done.
        Dim bIsEAGLE2_EnableCat As Boolean = False
        ' Set only when the operator cancels the cylinder-change prompt. The error handler then
        ' skips fault marking, the error log write and the final air purge, because the stop was
        ' deliberate.
        Dim SHisDryGasFirst As Boolean = False
        ' True once at least one device has a calibration outcome recorded. It decides whether
        ' results are fetched, whether ShowResult runs after an abort, and the value passed to
        ' AirTime.
        Dim bShowResult As Boolean = False
        ' Passed to lelvol for each GX-2012 gas step and later handed to AirTime, so the final
        ' purge length can depend on it.
        Dim lElvolAirStart As Integer = 0
        Dim str As String

#End Region

        dtCalDate = Now
        ' Declared outside the inner Try so that the Finally further down can disconnect it
        ' whichever way the calibration ends.
        Dim OleDbCon As General.OleDbCon = Nothing
        Try
            ' First pass over every cradle: clears per-run fields on every docked device and
            ' promotes only those in CalibrationStandby. Everything below works only on devices
            ' whose Status is Calibration.
            For i = 0 To g_Cradles.Count - 1
                deviceInProcess = g_Cradles(i).Device
                If Not deviceInProcess Is Nothing Then
                    ' -1 marks "no flammable pattern captured". All later GX-2012 pattern restores
                    ' check intTmp2 <> -1, so devices not promoted here are never rewritten.
                    deviceInProcess.intTmp2 = -1
                    deviceInProcess.err = 0
                    deviceInProcess.Did = False
                    If deviceInProcess.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                        deviceInProcess.Status = BaseDevice.EnumStatus.Calibration
                        deviceInProcess.Cradle.EnablePolling = False
                        ' Polling is stopped before the pause, and the pause is repeated for each
                        ' promoted device. With four waiting devices the loop spends about two
                        ' seconds here before later cradle commands start.
                        Thread.Sleep(500)
                        deviceInProcess.LastStatus = deviceInProcess.Status
                        deviceInProcess.BumpToCal = False
                        deviceInProcess.BumpIsFail = False
                        deviceInProcess.CalibrationIsFail = False
                        ' Saves the device's current flammable pattern index. The cleanup passes
                        ' write pattern value 0 back at this index unless FlammableNew is set, in
                        ' which case index 5 is used.
                        deviceInProcess.intTmp2 = deviceInProcess.FlammablePattern.Data1
                        ' Blinking orange on the CAL position and the BUMP LED off show which
                        ' cradles were taken into this run.
                        tmpCode = deviceInProcess.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                        tmpCode = deviceInProcess.Cradle.CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                        ' IsSelected survives later status changes. The Finally uses it to write
                        ' calibration history only for devices that were part of this run.
                        deviceInProcess.IsSelected = True
                    Else
                        deviceInProcess.IsSelected = False
                    End If
                End If
            Next

            ' Redraws the device list so the promoted devices show their Calibration status before
            ' the gas table is looked up.
            RefreshDeviceListStatus()

            m_EnableAutoProcess = True
            ' Builds a comma-separated list of the serial numbers in Calibration. For example,
            ' three devices give "A,B,C"; the separator is empty only before the first entry.
            Dim strAllSerialNo As String = ""
            Dim separator As String = ""

            For Each pCradle As BaseCradle In g_Cradles
                deviceInProcess = pCradle.Device
                If Not deviceInProcess Is Nothing Then
                    If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then
                        strAllSerialNo += separator + deviceInProcess.SerialNo
                        separator = ","
                    End If
                End If
            Next
            ' With no device in Calibration there is nothing to do. Returning here skips the
            ' database connection, the valves and the result display.
            If strAllSerialNo = "" Then
                Return BaseDevice.EnumErr.CONTINUE_PROCESS
            End If
            str = g_ClsAppMessage.GetMessage("Message062")
            WriteLogList(EnumMessageType.ProcessInfo, str)

            Dim sRowDtbSolenoid As DataRow = Nothing
            Dim dtbRowOnUsing As DataRow = Nothing
            Dim sErr As Integer
            ' getSolenoid fills dtbSolenoidAndGas from the serial list. Each device's default
            ' indexer is then read by row position, and an entry containing "1" means the device
            ' takes that row's gas.
            sErr = getSolenoid(strAllSerialNo, dtbSolenoidAndGas, False)
            If sErr < 0 Then
                Select Case sErr
                    ' -1 aborts the whole run: every promoted device is put back to Standby with
                    ' polling on and a solid orange CAL LED, and the caller is told to resume.
                    Case -1
                        For Each pCradle As BaseCradle In g_Cradles
                            deviceInProcess = pCradle.Device
                            If Not deviceInProcess Is Nothing Then
                                If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then
                                    deviceInProcess.Status = BaseDevice.EnumStatus.Standby
                                    deviceInProcess.Cradle.EnablePolling = True
                                    tmpCode = deviceInProcess.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                End If
                            End If
                        Next
                        str = g_ClsAppMessage.GetMessage("Message048")
                        WriteLogList(EnumMessageType.ProcessInfo, str)
                        Return BaseDevice.EnumErr.RESUME_PROCESS

                    ' -2 is only logged; the run carries on with whatever rows the table holds.
                    Case -2
                        str = g_ClsAppMessage.GetMessage("Message049")
                        WriteLogList(EnumMessageType.ProcessInfo, str)

                End Select
            End If
#Region "Turn Off Solenoid/Pump and Air Valve"

            For Each pCradle As BaseCradle In g_Cradles
                deviceInProcess = pCradle.Device
                If Not deviceInProcess Is Nothing Then
                    Dim bHasGas As Boolean = False
                    ' bHasGas becomes True when any row's entry for the device contains
                    ' "1". Without such an entry the device goes back to Standby with polling on,
                    ' and its serial number is logged.
                    For Idx As Integer = 0 To dtbSolenoidAndGas.Rows.Count - 1
                        If InStr(deviceInProcess(Idx), "1") > 0 Then
                            bHasGas = True
                        End If
                    Next

                    If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration And bHasGas = False Then
                        deviceInProcess.Status = BaseDevice.EnumStatus.Standby
                        deviceInProcess.Cradle.EnablePolling = True
                        tmpCode = deviceInProcess.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message579"), Trim(deviceInProcess.SerialNo), "", "")
                        WriteLogList(EnumMessageType.ProcessInfo, str)
                    End If
                End If
            Next

#End Region

            RefreshDeviceListStatus()


            ' Configured air valve open time, used for the initial and intermediate air purges and
            ' as the base for AirTime at the end.
            Dim airValveOpenSeconds As Integer = g_Setting.ValveOpenTimeAirCalibration

            Dim newRowIndex As String = ""
            ' SolenoidNo of the latest row actually applied. It picks the solenoid signal to light
            ' and the cradle valve to select.
            Dim lastSolinNo As Integer = 0

            Try
                ' One connection serves every setProcErrorLog call and the history writes in the
                ' Finally.
                OleDbCon = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

                Try

#Region "Preparation process before calibration"

                    For Each pCradle As BaseCradle In g_Cradles
                        deviceInProcess = pCradle.Device
                        If Not deviceInProcess Is Nothing Then
                            ' EnableCat runs for every docked EAGLE2, whatever its status, before
                            ' any valve is opened.
                            If deviceInProcess.Model = "EAGLE2" Then
                                EnableCat(True, deviceInProcess, 1)
                            End If
                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then

                                ' Copies the first sensor of the current gas combination into the
                                ' keep slot before calibration starts changing the read values.
                                deviceInProcess.GasCombination.keep.Sensor(0) = deviceInProcess.GasCombination.Read.Sensor(0)

                                ' The pump valve opens unless dry-gas zero is set to 1. The one
                                ' exception is a GX-2012 whose sensor 3 is the 10000 ppm IR CO2
                                ' type and is part of the gas combination. A valve failure marks
                                ' only that device with SolenoidFault, and the run continues.
                                If g_SHisDryGasZero <> 1 OrElse (g_SHisDryGasZero = 1 AndAlso deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.SensorType.Read.Type(3) = EnumCO2SensorType.IR_10000_PPM AndAlso deviceInProcess.GasCombination.Read.Sensor(3) > 0) Then
                                    tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.OPEN)
                                    If tmpCode <> 0 Then
                                        str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumMessageType.ProcessInfo, str)
                                        deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' -1 means dry-gas zeroing is not configured. Any other value is passed to
                    ' ppmOn before the first air purge.
                    If g_SHisDryGasZero <> -1 Then
                        tmpCode = ppmOn(1, 1, g_SHisDryGasZero)  'Set Ppm on before calibration
                        If tmpCode <> 0 Then
                            str = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(EnumMessageType.ProcessInfo, str)
                        End If
                    End If

                    'record the process error
                    tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, 0)
                    ' A failed log write raises the already-reported code. The inner Catch then
                    ' marks every device still without an error and starts cleanup.
                    If tmpCode <> 0 Then Err.Raise(vbObjectError + 513)

                    ' Mode 0 air purge with the configured open time. It is the zero step before
                    ' any span gas is applied.
                    tmpCode = AirCal(0, airValveOpenSeconds, g_SHisDryGasZero)
                    If tmpCode <> 0 Then

                    End If

                    'record the process error
                    tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, 0)
                    If tmpCode <> 0 Then Err.Raise(vbObjectError + 513)


#End Region

#Region "Turn OFF air and LEL valve"
                    For Each pCradle As BaseCradle In g_Cradles
                        deviceInProcess = pCradle.Device
                        If Not deviceInProcess Is Nothing Then
                            ' Index 0 is the first table row. Devices that do not take the first
                            ' gas close their pump valve now; devices that do keep it open into
                            ' the gas loop.
                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(deviceInProcess(0), "1") = 0 Then
                                tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                                If tmpCode <> 0 Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(EnumMessageType.ProcessInfo, str)
                                    deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                End If
                            End If
                        End If
                    Next

                    ' Wet/dry span handling runs only when configured (not -1). A failure is
                    ' logged but does not stop the run.
                    If g_SHisDryGasSpan <> -1 Then
                        tmpCode = SHwet_dry(1, g_SHisDryGasSpan)

                        If tmpCode <> 0 Then
                            str = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(EnumMessageType.ProcessInfo, str)
                        End If
                    End If

                    'record the process error
                    tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, 0)
                    If tmpCode <> 0 Then Err.Raise(vbObjectError + 513)

#End Region

#Region "Select the first gas Span-Cal from the table"
                    Dim intSolNoBeforePrev As Integer = 0
                    Dim IsFirstCal As Boolean = True
                    ' 1-based position of the current row in dtbSolenoidAndGas, so SolenoidIdx - 1
                    ' indexes the current row and SolenoidIdx - 2 the previous one. It advances on
                    ' every row, including rows skipped for Application <= 0.
                    Dim SolenoidIdx As Short = 1
                    ' Becomes True once an applied row with SolenoidNo 3 has been processed. A
                    ' later applied row on solenoid 3 then triggers the cylinder-change prompt.
                    Dim Is3rdCal As Boolean = False

                    For Each sRowDtbSolenoid In dtbSolenoidAndGas.Rows
                        ' Rows with Application <= 0 are skipped, but SolenoidIdx still advances
                        ' so the device entries stay aligned with row positions.
                        If sRowDtbSolenoid("Application") > 0 Then
                            ' From the second applied row on, each device's valve state is first
                            ' switched from the previous gas to the current one.
                            If Not IsFirstCal Then
                                eepromPendingCount = 0
#Region "Turn OFF previous solenoid"

                                For Each pCradle As BaseCradle In g_Cradles
                                    deviceInProcess = pCradle.Device
                                    If Not deviceInProcess Is Nothing Then
                                        Try
                                            deviceInProcess.booleanTmp2 = False

                                            ' Devices that used the previous row's gas are handled
                                            ' first. Opening the pump is only the fallback for
                                            ' devices that take the current gas but not the
                                            ' previous one, so a device that takes both is not
                                            ' reopened here.
                                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(deviceInProcess(SolenoidIdx - 2), "1") Then
                                                ' Only GX-2012 units whose pattern was captured at
                                                ' selection (intTmp2 not -1) are handled here.
                                                ' FlammablePatternWrite is called with 0 at index 5
                                                ' when FlammableNew is set, otherwise at the saved
                                                ' index. Units without FlammableNew also need an
                                                ' EEPROMWrite and are counted in eepromPendingCount for the
                                                ' verify loop.
                                                If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 Then
                                                    Dim bytflammablePatternWriteIndex As Integer
                                                    If deviceInProcess.FlammableNew Then
                                                        bytflammablePatternWriteIndex = 5
                                                    Else
                                                        bytflammablePatternWriteIndex = deviceInProcess.intTmp2
                                                    End If

                                                    tmpCode = deviceInProcess.FlammablePatternWrite(bytflammablePatternWriteIndex, 0)

                                                    If tmpCode <> 0 Then
                                                        str = g_ClsAppMessage.GetMessage("Message061")
                                                        WriteLogList(EnumMessageType.ProcessInfo, str)

                                                        deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                        ' Raising inside this Try lands in the Catch below.
                                                        ' Since its number is the already-reported code, the
                                                        ' SolenoidFault set just above is kept, and the loop
                                                        ' moves on to the next cradle.
                                                        Err.Raise(vbObjectError + 513, , str)
                                                    End If

                                                    If Not deviceInProcess.FlammableNew Then
                                                        tmpCode = deviceInProcess.EEPROMWrite
                                                        If tmpCode <> 0 Then
                                                            str = g_ClsAppMessage.GetMessage("Message061")
                                                            WriteLogList(EnumMessageType.ProcessInfo, str)

                                                            deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                            Err.Raise(vbObjectError + 513, , str)
                                                        End If

                                                        deviceInProcess.booleanTmp2 = True
                                                        eepromPendingCount += 1
                                                    End If
                                                End If
                                            ElseIf deviceInProcess.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(deviceInProcess(SolenoidIdx - 1), "1") Then
                                                tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.OPEN)

                                                If tmpCode <> 0 Then
                                                    str = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(EnumMessageType.ProcessInfo, str)
                                                    deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                    Err.Raise(vbObjectError + 513, , str)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' Only unexpected exceptions overwrite err with
                                            ' CradleFault and are written to the application log.
                                            ' Deliberate raises keep the more specific error
                                            ' already set.
                                            If Err.Number <> vbObjectError + 513 Then
                                                deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                                deviceInProcess.ErrDescription = "4517:ExecuteCalibration() " & ex.Message
                                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                            End If
                                        End Try
                                    End If
                                Next
#End Region

                                ' Polls EEPROM_Check until every device counted in eepromPendingCount has
                                ' verified, or has thrown and been counted down. Devices not being
                                ' verified add a 100 ms pause to each pass.
                                While eepromPendingCount > 0

#Region "Check the pattern"
                                    For Each pCradle As BaseCradle In g_Cradles
                                        deviceInProcess = pCradle.Device
                                        If Not deviceInProcess Is Nothing Then
                                            Try
                                                If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 AndAlso deviceInProcess.booleanTmp2 Then
                                                    If EEPROM_Check(deviceInProcess, True) Then
                                                        deviceInProcess.booleanTmp2 = False
                                                        eepromPendingCount -= 1
                                                    End If
                                                Else
                                                    Thread.Sleep(100)
                                                End If
                                            Catch ex As Threading.ThreadAbortException
                                                eepromPendingCount -= 1
                                            Catch ex As Exception
                                                If Err.Number <> vbObjectError + 513 Then
                                                    deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                                    deviceInProcess.ErrDescription = "5187:ExecuteCalibration() " & ex.Message
                                                End If
                                                eepromPendingCount -= 1
                                            End Try
                                        End If
                                    Next
#End Region

                                End While

                                ' When dry-gas zeroing is configured, reaching solenoid 2 triggers
                                ' a ppm reset and a second mode 0 air purge with no dry-gas
                                ' argument. The log step is the row position, so a failed write
                                ' here raises and aborts.
                                If Not g_SHisDryGasZero = -1 And sRowDtbSolenoid("SolenoidNo") = 2 Then
                                    tmpCode = ppmOn(1, 0, g_SHisDryGasZero)
                                    If tmpCode <> 0 Then
                                        str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumMessageType.ProcessInfo, str)
                                    End If
                                    tmpCode = AirCal(0, airValveOpenSeconds, -1)
                                    If tmpCode <> 0 Then

                                    End If
                                    'record the process error
                                    tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, SolenoidIdx)
                                    If tmpCode <> 0 Then Err.Raise(vbObjectError + 513)
                                End If
#Region "Open Valve"

                                For Each pCradle As BaseCradle In g_Cradles
                                    deviceInProcess = pCradle.Device
                                    If Not deviceInProcess Is Nothing Then
                                        Try
                                            ' Devices that used the previous gas but do not take
                                            ' the current one have their cradle gas valve closed.
                                            ' Any failure in this block is swallowed, so a device
                                            ' that fails here stays in the run.
                                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(deviceInProcess(SolenoidIdx - 2), "1") AndAlso InStr(deviceInProcess(SolenoidIdx - 1), "1") = 0 Then

                                                tmpCode = deviceInProcess.Cradle.ElectromagneticValveControlWrite(BaseCradle.EnumValve.CLOSE)

                                                If tmpCode <> 0 Then
                                                    str = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(EnumMessageType.ProcessInfo, str)

                                                    Err.Raise(vbObjectError + 513, , str)
                                                End If
                                                ' Lit for each device whose valve was closed; the
                                                ' signal name is fixed and does not depend on the
                                                ' row.
                                                SolenoidSignal("sigSolenoid1", Signal.EnumSignal.GREEN)
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Next

#End Region
                            End If


                            ' The cylinder-change prompt appears only in manual runs; an auto
                            ' process never stops to ask the operator.
                            If (Not g_InAutoProcess) Then
                                If Is3rdCal And sRowDtbSolenoid("SolenoidNo") = 3 Then
                                    ' Close Valve

                                    Dim intSolNoBeforePrev1 As Short = 0
                                    Dim intSolNoBeforePrev2 As Short = 0
                                    ' Before the prompt, the pump and cradle valves of every
                                    ' Calibration device are closed. Any failure raises straight
                                    ' to the inner Catch, because this loop has no per-device Try.
                                    For Each pCradle As BaseCradle In g_Cradles
                                        deviceInProcess = pCradle.Device
                                        If Not deviceInProcess Is Nothing Then
                                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then
                                                If deviceInProcess.Model = "EAGLE2" Then
                                                    If InStr(deviceInProcess(SolenoidIdx - 1), "1") Then
                                                        ' EAGLE2 units that take this gas are counted by
                                                        ' cradle address: addresses below 6 go to the first
                                                        ' count, all others to the second. The counts choose
                                                        ' which message the operator sees.
                                                        If deviceInProcess.Cradle.Address < 6 Then
                                                            intSolNoBeforePrev1 += 1
                                                        Else
                                                            intSolNoBeforePrev2 += 1
                                                        End If
                                                    End If
                                                End If
                                                tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                                                If tmpCode <> 0 Then
                                                    str = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(EnumMessageType.ProcessInfo, str)

                                                    deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                    Err.Raise(vbObjectError + 513, , str)
                                                End If

                                                tmpCode = deviceInProcess.Cradle.ElectromagneticValveControlWrite(BaseCradle.EnumValve.CLOSE)
                                                If tmpCode <> 0 Then
                                                    str = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(EnumMessageType.ProcessInfo, str)
                                                    Err.Raise(vbObjectError + 513, , str)
                                                End If

                                            End If
                                        End If
                                    Next

                                    ExclusiveSolenoid("sigSolenoid1")
                                    ' Worked cases: with no EAGLE2 counted, Message624 is used.
                                    ' With only low addresses, Message636 gets "(1-5)"; with only
                                    ' high addresses it gets "(6-10)". When both groups have
                                    ' units, Message637 is used.
                                    If intSolNoBeforePrev1 = 0 And intSolNoBeforePrev2 = 0 Then
                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message624"), sRowDtbSolenoid("CylinderName"), "", "")
                                    ElseIf intSolNoBeforePrev1 > 0 And intSolNoBeforePrev2 = 0 Then
                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message636"), sRowDtbSolenoid("CylinderName"), "(1-5)", "")
                                    ElseIf intSolNoBeforePrev1 = 0 And intSolNoBeforePrev2 > 0 Then
                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message636"), sRowDtbSolenoid("CylinderName"), "(6-10)", "")
                                    Else
                                        str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message637"), sRowDtbSolenoid("CylinderName"), "", "")
                                    End If

                                    WriteLogList(EnumMessageType.ProcessInfo, str)
                                    ' MsgBox returns 1 for OK. Any other answer, including Cancel,
                                    ' sets SHisDryGasFirst and raises, which ends the gas loop
                                    ' through the inner Catch without marking devices as faulty.
                                    tmpCode = MsgBox(str, MsgBoxStyle.OkCancel)


                                    If tmpCode <> 1 Then
                                        SHisDryGasFirst = True
                                        Err.Raise(vbObjectError + 513)
                                    End If

#Region "Turn ON LEL Valve"

                                    For Each pCradle As BaseCradle In g_Cradles
                                        deviceInProcess = pCradle.Device
                                        If Not deviceInProcess Is Nothing Then
                                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then
                                                ' After the operator confirms, pumps are reopened
                                                ' for devices that take either the current or the
                                                ' previous gas.
                                                If (InStr(deviceInProcess(SolenoidIdx - 1), "1") <> 0 Or InStr(deviceInProcess(SolenoidIdx - 2), "1") <> 0) Then
                                                    tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.OPEN)
                                                    If tmpCode <> 0 Then
                                                        str = g_ClsAppMessage.GetMessage("Message061")
                                                        WriteLogList(EnumMessageType.ProcessInfo, str)

                                                        deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                        Err.Raise(vbObjectError + 513, , str)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
#End Region

                                End If
                            End If


                            ' Recorded here, before the valve selection below, because the cradle
                            ' valve index and the solenoid signals are both derived from it.
                            lastSolinNo = sRowDtbSolenoid("SolenoidNo")
#Region "Close CAT Valve"

                            For Each pCradle As BaseCradle In g_Cradles
                                deviceInProcess = pCradle.Device
                                If Not deviceInProcess Is Nothing Then
                                    Try
                                        ' Only devices in Calibration that take the current row's
                                        ' gas are switched onto it. Every other device keeps the
                                        ' valve state set earlier in this iteration.
                                        If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(deviceInProcess(SolenoidIdx - 1), "1") Then
                                            If deviceInProcess.Model = "EAGLE2" Then
                                                ' EAGLE2 units have their catalytic sensor switched
                                                ' off for this gas. The flag makes every cleanup
                                                ' path call CatOnOff(True) for each EAGLE2 later.
                                                CatOnOff(False, deviceInProcess, SolenoidIdx)
                                                bIsEAGLE2_EnableCat = True
                                            ElseIf deviceInProcess.Model = "GX-2012" Then
                                                ' GX-2012 units get lelvol for this row position. A
                                                ' non-zero result marks SolenoidFault and raises,
                                                ' which skips the valve selection for that device.
                                                tmpCode = lelvol(deviceInProcess, SolenoidIdx, lElvolAirStart)
                                                If tmpCode <> 0 Then
                                                    str = g_ClsAppMessage.GetMessage("Message061")
                                                    WriteLogList(EnumMessageType.ProcessInfo, str)

                                                    deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                    Err.Raise(vbObjectError + 513, , str)
                                                End If
                                            End If
                                            tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.OPEN)
                                            If tmpCode <> 0 Then
                                                str = g_ClsAppMessage.GetMessage("Message061")
                                                WriteLogList(EnumMessageType.ProcessInfo, str)

                                                deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                                Err.Raise(vbObjectError + 513, , str)
                                            End If
                                            ' The cradle valve index is the solenoid number minus
                                            ' one, passed as a string. For example, a row with
                                            ' SolenoidNo 3 selects valve "2".
                                            newRowIndex = CStr(lastSolinNo - 1)
                                            tmpCode = deviceInProcess.Cradle.ElectromagneticValveControlWrite(newRowIndex)
                                            If tmpCode <> 0 Then
                                                str = g_ClsAppMessage.GetMessage("Message061")
                                                WriteLogList(EnumMessageType.ProcessInfo, str)
                                                Err.Raise(vbObjectError + 513, , str)
                                            Else
                                                ' Reached only when the cradle valve write returns
                                                ' 0, so bHaveCalibrated means gas was actually
                                                ' routed to at least one device.
                                                bHaveCalibrated = True
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' As in the earlier loop, only unexpected exceptions
                                        ' become CradleFault; deliberate raises keep the
                                        ' SolenoidFault already recorded.
                                        If Err.Number <> vbObjectError + 513 Then
                                            deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                            deviceInProcess.ErrDescription = "4580:ExecuteCalibration() " & ex.Message
                                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                        End If
                                    End Try
                                End If
                            Next

#End Region

#Region "Warm up time"

                            ' Warm-up wait for this row position, passed the CANCEL status, before
                            ' the remaining air time and the calibration itself.
                            WarmUpWait(SolenoidIdx, EnumStatus.CANCEL)

#End Region

#Region "Remaining of Air Calibration"

                            ' Runs after the warm-up wait, with the same row position and the
                            ' CANCEL status, and before the solenoid signals are switched.
                            RemainAirRefresh(SolenoidIdx, EnumStatus.CANCEL)

#End Region

#Region "Close the previous SolenoidValve and Pump Valve"
                            ' For solenoid 2 the signal for solenoid 3 is turned off. For any
                            ' other number, signal 2 is turned off and the cylinder name is saved
                            ' as LastGas.
                            If lastSolinNo = 2 Then
                                SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
                            Else
                                SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
                                g_Setting.LastGas = sRowDtbSolenoid("CylinderName")
                            End If

                            ' The signal name is built from the number, so SolenoidNo 3 lights
                            ' "sigSolenoid3".
                            SolenoidSignal("sigSolenoid" & lastSolinNo, Signal.EnumSignal.GREEN)
#End Region

                            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message084"), sRowDtbSolenoid("CylinderName"), "", "")
                            WriteLogList(EnumMessageType.ProcessInfo, str)
                            ' Every cradle's error counter is reset so doCal starts each gas with
                            ' a fresh count.
                            For Each pCradle As BaseCradle In g_Cradles
                                pCradle.CradleErrorCount = 0
                            Next

#Region "Calibration begin"
                            ' Calibrates every participating device against this row's gas, using
                            ' the row position for the per-device entries and the shared
                            ' connection for logging.
                            doCal(SolenoidIdx, sRowDtbSolenoid, OleDbCon, 0)
#End Region

                            ' After the first applied row, every later applied row first goes
                            ' through the valve switch-over block above.
                            IsFirstCal = False
                            'record the process error
                            tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, SolenoidIdx)
                            'check and return the cradle status
                            For Each pCradle As BaseCradle In g_Cradles
                                deviceInProcess = pCradle.Device
                                If Not deviceInProcess Is Nothing Then
                                    ' Only devices that took this gas and have no error get a
                                    ' result. LastStatus becomes CalibrationSuccess or
                                    ' CalibrationFail from CalibrationIsFail, and Did marks the
                                    ' device for the result display.
                                    If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration AndAlso InStr(deviceInProcess(SolenoidIdx - 1), "1") AndAlso deviceInProcess.err = BaseDevice.EnumErr.NONE Then

                                        If Not deviceInProcess.CalibrationIsFail Then
                                            deviceInProcess.LastStatus = BaseDevice.EnumStatus.CalibrationSuccess
                                        Else
                                            deviceInProcess.LastStatus = BaseDevice.EnumStatus.CalibrationFail
                                        End If
                                        bShowResult = True
                                        deviceInProcess.Did = True

                                    End If
                                End If
                            Next

                            ' tmpCode here still holds the setProcErrorLog result. If no device
                            ' has a result yet, the run aborts through the Catch; otherwise the
                            ' gas loop stops and the run goes to the final purge with the results
                            ' so far.
                            If tmpCode <> 0 Then
                                If bShowResult = False Then Err.Raise(vbObjectError + 513)
                                Exit For
                            End If
                        End If



                        ' Checked on every row, applied or not, because lastSolinNo keeps its
                        ' value across skipped rows.
                        If lastSolinNo = 3 Then Is3rdCal = True

                        dtbRowOnUsing = sRowDtbSolenoid
                        SolenoidIdx += 1
                    Next
#End Region


                    ' Mode 2 air purge after the last gas. Its length comes from AirTime, using
                    ' whether any result exists, the base open time and the value lelvol left. A
                    ' failure raises into the inner Catch.
                    tmpCode = AirCal(2, AirTime(bShowResult, airValveOpenSeconds, lElvolAirStart), -1)
                    If tmpCode <> 0 Then
                        Err.Raise(vbObjectError + 513)
                    End If

#Region "Turn OFF air and LEL valve"
                    ' Restore pass run on normal completion. Unlike the gas loop, it closes the
                    ' pump valve on every docked device, not only those still in Calibration.
                    eepromPendingCount = 0
                    For Each pCradle As BaseCradle In g_Cradles
                        deviceInProcess = pCradle.Device
                        If Not deviceInProcess Is Nothing Then
                            Try
                                deviceInProcess.booleanTmp2 = False
                                tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                                If tmpCode <> 0 Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(EnumMessageType.ProcessInfo, str)

                                    deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                    Err.Raise(vbObjectError + 513, , str)
                                End If

                                ' GX-2012 units whose pattern was captured get ppmOn(1, 0, 0),
                                ' then pattern value 0 written back at index 5 (FlammableNew) or
                                ' at the saved index. Only units without FlammableNew also get an
                                ' EEPROMWrite and are queued for verification.
                                If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 Then
                                    tmpCode = ppmOn(1, 0, 0)
                                    If tmpCode <> 0 Then
                                        str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumMessageType.ProcessInfo, str)
                                        Err.Raise(vbObjectError + 513, , str)
                                    End If
                                    Dim bytflammablePatternWriteIndex As Integer
                                    If deviceInProcess.FlammableNew Then
                                        bytflammablePatternWriteIndex = 5
                                    Else
                                        bytflammablePatternWriteIndex = deviceInProcess.intTmp2
                                    End If

                                    tmpCode = deviceInProcess.FlammablePatternWrite(bytflammablePatternWriteIndex, 0)

                                    If tmpCode <> 0 Then
                                        str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumMessageType.ProcessInfo, str)

                                        deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                        Err.Raise(vbObjectError + 513, , str)
                                    End If

                                    If Not deviceInProcess.FlammableNew Then
                                        tmpCode = deviceInProcess.EEPROMWrite
                                        If tmpCode <> 0 Then
                                            str = g_ClsAppMessage.GetMessage("Message061")
                                            WriteLogList(EnumMessageType.ProcessInfo, str)

                                            deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                            Err.Raise(vbObjectError + 513, , str)
                                        End If

                                        deviceInProcess.booleanTmp2 = True
                                        eepromPendingCount += 1
                                    End If
                                End If
                            Catch ex As Exception
                                If Err.Number <> vbObjectError + 513 Then
                                    deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                    deviceInProcess.ErrDescription = "4882:ExecuteCalibration() " & ex.Message
                                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                                End If
                            Finally

                                ' Placed in Finally so an EAGLE2 gets its catalytic sensor back on
                                ' even when a raise above skipped the rest of that device's
                                ' restore.
                                If bIsEAGLE2_EnableCat AndAlso deviceInProcess.Model = "EAGLE2" Then
                                    CatOnOff(True, deviceInProcess, 1)
                                End If

                            End Try
                        End If
                    Next
                    ' Cleared here so that the abort or error handlers below do not switch the
                    ' catalytic sensor on a second time.
                    bIsEAGLE2_EnableCat = False
                    ' Same verification polling as in the gas loop. Each device that passes, or
                    ' throws, lowers the count once, and the loop ends at zero.
                    While eepromPendingCount > 0
                        For Each pCradle As BaseCradle In g_Cradles
                            deviceInProcess = pCradle.Device
                            If Not deviceInProcess Is Nothing Then
                                Try
                                    If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 AndAlso deviceInProcess.booleanTmp2 Then
                                        If EEPROM_Check(deviceInProcess, True) Then
                                            deviceInProcess.booleanTmp2 = False
                                            eepromPendingCount -= 1
                                        End If
                                    Else
                                        Thread.Sleep(100)
                                    End If

                                Catch ex As Threading.ThreadAbortException
                                    eepromPendingCount -= 1
                                Catch ex As Exception
                                    If Err.Number <> vbObjectError + 513 Then
                                        deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                        deviceInProcess.ErrDescription = "5187:ExecuteCalibration() " & ex.Message
                                    End If
                                    eepromPendingCount -= 1
                                End Try
                            End If
                        Next

                    End While

#End Region
                    ' Got to end all selected cylinder in auto process. So only record process error after all calibration process done
                    'record the process error
                    tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, dtbSolenoidAndGas.Rows.Count + 1)


                Catch ex As Threading.ThreadAbortException
                    ' Abort path: logs, resets the command buttons through CommandEnable(CANCEL),
                    ' and purges with air only if gas was routed. In .NET a ThreadAbortException
                    ' is thrown again at the end of this handler, so the Finally and the outer
                    ' abort handler still run.
                    str = g_ClsAppMessage.GetMessage("Message093")
                    WriteLogList(EnumMessageType.ProcessInfo, str)
                    CommandEnable(EnumStatus.CANCEL)

                    If bHaveCalibrated Then tmpCode = AirCal(2, AirTime(bShowResult, airValveOpenSeconds, lElvolAirStart), -1)

                    ' Same restore as on normal completion, but without a per-device Try, so a
                    ' raise from one device leaves the handler and skips the devices after it.
                    eepromPendingCount = 0
                    For Each pCradle As BaseCradle In g_Cradles
                        deviceInProcess = pCradle.Device
                        If Not deviceInProcess Is Nothing Then
                            deviceInProcess.booleanTmp2 = False
                            ' The result is not checked, so a valve that fails to close does not
                            ' stop the rest of this cleanup.
                            tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then

                            End If

                            If bIsEAGLE2_EnableCat AndAlso deviceInProcess.Model = "EAGLE2" Then
                                CatOnOff(True, deviceInProcess, 1)
                            End If

                            If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 Then
                                tmpCode = ppmOn(1, 0, 0)
                                If tmpCode <> 0 Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(EnumMessageType.ProcessInfo, str)
                                    Err.Raise(vbObjectError + 513, , str)
                                End If
                                Dim bytflammablePatternWriteIndex As Integer
                                If deviceInProcess.FlammableNew Then
                                    bytflammablePatternWriteIndex = 5
                                Else
                                    bytflammablePatternWriteIndex = deviceInProcess.intTmp2
                                End If

                                tmpCode = deviceInProcess.FlammablePatternWrite(bytflammablePatternWriteIndex, 0)

                                If tmpCode <> 0 Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(EnumMessageType.ProcessInfo, str)

                                    deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                    Err.Raise(vbObjectError + 513, , str)
                                End If

                                If Not deviceInProcess.FlammableNew Then
                                    tmpCode = deviceInProcess.EEPROMWrite
                                    If tmpCode <> 0 Then
                                        str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumMessageType.ProcessInfo, str)

                                        deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                        Err.Raise(vbObjectError + 513, , str)
                                    End If

                                    deviceInProcess.booleanTmp2 = True
                                    eepromPendingCount += 1
                                End If
                            End If
                        End If
                    Next
                    bIsEAGLE2_EnableCat = False
                    ' Waits for the EEPROM writes queued by this handler, counting down on success
                    ' or on any exception.
                    While eepromPendingCount > 0
                        For Each pCradle As BaseCradle In g_Cradles
                            deviceInProcess = pCradle.Device
                            If Not deviceInProcess Is Nothing Then
                                Try
                                    If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 AndAlso deviceInProcess.booleanTmp2 Then
                                        If EEPROM_Check(deviceInProcess, True) Then
                                            deviceInProcess.booleanTmp2 = False
                                            eepromPendingCount -= 1
                                        End If
                                    Else
                                        Thread.Sleep(100)
                                    End If

                                Catch ex1 As Threading.ThreadAbortException
                                    eepromPendingCount -= 1
                                Catch ex2 As Exception
                                    If Err.Number <> vbObjectError + 513 Then
                                        deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                        deviceInProcess.ErrDescription = "5187:ExecuteCalibration() " & ex2.Message
                                    End If
                                    eepromPendingCount -= 1
                                End Try
                            End If
                        Next

                    End While

                Catch ex As Exception

                    ' A cancelled cylinder prompt skips logging, fault marking and the error log
                    ' write, so devices keep whatever status and err they had.
                    If Not SHisDryGasFirst Then
                        If Err.Number <> vbObjectError + 513 Then
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        End If


                        ' Any device still in Calibration without a specific error is marked
                        ' CradleFault, so the error log and history do not show it as clean.
                        For Each pCradle As BaseCradle In g_Cradles
                            deviceInProcess = pCradle.Device
                            If Not deviceInProcess Is Nothing Then
                                If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then
                                    If deviceInProcess.err = BaseDevice.EnumErr.NONE Then
                                        deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                        deviceInProcess.ErrDescription = "5545:ExecuteCalibration()"
                                    End If
                                End If
                            End If
                        Next
                        ' Step Rows.Count + 1 is one past the last row position, the same step the
                        ' normal path logs when every row is done.
                        tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, dtbSolenoidAndGas.Rows.Count + 1)
                    End If


                    str = g_ClsAppMessage.GetMessage("Message093")
                    WriteLogList(EnumMessageType.ProcessInfo, str)
                    CommandEnable(EnumStatus.CANCEL)

                    ' The final purge runs only if gas was routed and the operator did not cancel
                    ' the cylinder prompt.
                    If bHaveCalibrated And Not SHisDryGasFirst Then tmpCode = AirCal(2, AirTime(bShowResult, airValveOpenSeconds, lElvolAirStart), -1)

                    ' Error-path restore, done the same way as the abort path: close pumps, switch
                    ' EAGLE2 catalytic sensors back on, restore GX-2012 patterns and verify EEPROM
                    ' writes.
                    eepromPendingCount = 0
                    For Each pCradle As BaseCradle In g_Cradles
                        deviceInProcess = pCradle.Device
                        If Not deviceInProcess Is Nothing Then
                            deviceInProcess.booleanTmp2 = False
                            tmpCode = deviceInProcess.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                            If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then

                            End If

                            If bIsEAGLE2_EnableCat AndAlso deviceInProcess.Model = "EAGLE2" Then
                                CatOnOff(True, deviceInProcess, 1)
                            End If

                            If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 Then
                                tmpCode = ppmOn(1, 0, 0)
                                If tmpCode <> 0 Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(EnumMessageType.ProcessInfo, str)
                                    Err.Raise(vbObjectError + 513, , str)
                                End If
                                Dim bytflammablePatternWriteIndex As Integer
                                If deviceInProcess.FlammableNew Then
                                    bytflammablePatternWriteIndex = 5
                                Else
                                    bytflammablePatternWriteIndex = deviceInProcess.intTmp2
                                End If

                                tmpCode = deviceInProcess.FlammablePatternWrite(bytflammablePatternWriteIndex, 0)

                                If tmpCode <> 0 Then
                                    str = g_ClsAppMessage.GetMessage("Message061")
                                    WriteLogList(EnumMessageType.ProcessInfo, str)

                                    deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                    Err.Raise(vbObjectError + 513, , str)
                                End If

                                If Not deviceInProcess.FlammableNew Then
                                    tmpCode = deviceInProcess.EEPROMWrite
                                    If tmpCode <> 0 Then
                                        str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumMessageType.ProcessInfo, str)

                                        deviceInProcess.err = BaseDevice.EnumErr.SolenoidFault  '-5
                                        Err.Raise(vbObjectError + 513, , str)
                                    End If

                                    deviceInProcess.booleanTmp2 = True
                                    eepromPendingCount += 1
                                End If
                            End If
                        End If
                    Next
                    bIsEAGLE2_EnableCat = False
                    While eepromPendingCount > 0
                        For Each pCradle As BaseCradle In g_Cradles
                            deviceInProcess = pCradle.Device
                            If Not deviceInProcess Is Nothing Then
                                Try
                                    If deviceInProcess.Model = "GX-2012" AndAlso deviceInProcess.intTmp2 <> -1 AndAlso deviceInProcess.booleanTmp2 Then
                                        If EEPROM_Check(deviceInProcess, True) Then
                                            deviceInProcess.booleanTmp2 = False
                                            eepromPendingCount -= 1
                                        End If
                                    Else
                                        Thread.Sleep(100)
                                    End If

                                Catch ex1 As Threading.ThreadAbortException
                                    eepromPendingCount -= 1
                                Catch ex2 As Exception
                                    If Err.Number <> vbObjectError + 513 Then
                                        deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                                        deviceInProcess.ErrDescription = "5187:ExecuteCalibration() " & ex2.Message
                                    End If
                                    eepromPendingCount -= 1
                                End Try
                            End If
                        Next

                    End While
                End Try

            Finally
                ' Results are fetched only when at least one device got a calibration outcome,
                ' whichever way the run ended.
                If bShowResult Then
                    str = g_ClsAppMessage.GetMessage("Message577")
                    WriteLogList(EnumMessageType.ProcessInfo, str)
                    getCalResult(dtCalDate, OleDbCon)
                End If

                ' Only devices taken into this run that ended in CalibrationError with an error
                ' code get an error header and a history row on the shared connection.
                For Each pCradle As BaseCradle In g_Cradles
                    deviceInProcess = pCradle.Device
                    If Not deviceInProcess Is Nothing AndAlso deviceInProcess.IsSelected Then
                        If deviceInProcess.Status = BaseDevice.EnumStatus.CalibrationError AndAlso deviceInProcess.err <> 0 Then
                            deviceInProcess.MakeCalErrHeader(dtCalDate)
                            deviceInProcess.InsertCalHist(OleDbCon, deviceInProcess.Cradle.SerialNumber.Read, dtCalDate)
                        End If
                    End If
                Next
                ' Disconnects and drops the connection last, after the history writes that still
                ' use it.
                If Not OleDbCon Is Nothing Then
                    OleDbCon.Disconnect()
                    OleDbCon = Nothing
                End If
            End Try

            ' Runs after a normal finish and after an abort handled by the inner Catch.
            CalResult()
            ShowResult(BaseDevice.EnumTimeZone.SingleCal)

            str = g_ClsAppMessage.GetMessage("Message063")
            WriteLogList(EnumMessageType.ProcessInfo, str)

        Catch ex As Threading.ThreadAbortException
            ' Outermost abort handler: logs the stop, evaluates results, and shows them only if
            ' any device finished a gas.
            str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String063"), "", "")
            WriteLogList(EnumMessageType.ProcessInfo, str)
            CalResult()
            If bShowResult Then ShowResult(BaseDevice.EnumTimeZone.SingleCal)

        Catch ex As Exception
            ' Errors raised as already reported were logged where they happened. Only unexpected
            ' ones go to the application log and get the generic message.
            If Err.Number <> vbObjectError + 513 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                str = g_ClsAppMessage.GetMessage("Message000")
                WriteLogList(EnumMessageType.ProcessInfo, str)
            End If

            ' Set when this handler had to mark a device itself, which means no process error log
            ' row exists yet for that failure.
            Dim bErrorFound As Boolean = False
            For Each pCradle As BaseCradle In g_Cradles
                deviceInProcess = pCradle.Device
                If Not deviceInProcess Is Nothing Then
                    If deviceInProcess.Status = BaseDevice.EnumStatus.Calibration Then
                        If deviceInProcess.err = BaseDevice.EnumErr.NONE Then
                            deviceInProcess.err = BaseDevice.EnumErr.CradleFault  '-9
                            deviceInProcess.ErrDescription = "5297:ExecuteCalibration() ?"
                            bErrorFound = True
                        End If
                    End If
                End If
            Next

            If bErrorFound Then
                ' The run's connection is already gone at this point, so a new one is opened just
                ' long enough to write the final log step.
                OleDbCon = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                tmpCode = setProcErrorLog(dtCalDate, BaseDevice.EnumStatus.Calibration, OleDbCon, dtCalDate, dtbSolenoidAndGas.Rows.Count + 1)
                OleDbCon.Disconnect()
                OleDbCon = Nothing
            End If

            ' Devices left in CalibrationError with an error get an auto power-off time
            ' WaitingTimeForAutoPowerOff seconds from now. Then every docked device has err
            ' cleared and polling switched back on.
            For Each pCradle As BaseCradle In g_Cradles
                deviceInProcess = pCradle.Device
                If Not deviceInProcess Is Nothing Then
                    If deviceInProcess.Status = BaseDevice.EnumStatus.CalibrationError And deviceInProcess.err <> 0 Then
                        deviceInProcess.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                    End If
                    deviceInProcess.err = 0
                    deviceInProcess.Cradle.EnablePolling = True
                End If
            Next

            ShowResult(BaseDevice.EnumTimeZone.SingleCal)
            str = g_ClsAppMessage.GetMessage("Message092")
            WriteLogList(EnumMessageType.ProcessInfo, str)
            ' -1 tells the caller the calibration ended through an unexpected error rather than
            ' through a normal or aborted finish.
            Return -1
        Finally
        End Try

        ' Reached after a normal finish or an abort; the caller continues its process either way.
        Return BaseDevice.EnumErr.CONTINUE_PROCESS

    End Function

End Class
