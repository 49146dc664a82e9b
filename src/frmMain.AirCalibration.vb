' Runs an air (zero) calibration over every docked device and maps which gas cylinders each
' device's sensors need. AirCal calls ExclusiveSolenoid, closes each cradle valve and polls flow
' or AD readings until OpenSec seconds pass. When CalFlag is 0 it then writes a zero calibration
' to each eligible device, polls every device until its result arrives, and for GX-2012 devices
' repeats EEPROM_Check until it succeeds. getSolenoid fills each device's CylinderGasMap from
' dtbSolenoidAndGas and counts in the "Application" column how many sensors use each cylinder row.
' Both methods walk g_Cradles and keep per-device state in err, CradleErrorCount, booleanTmp and
' booleanTmp2, which later steps use to pick the devices they still handle.
Imports DockingE2.General
Imports DockingE2.General.AppLog

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    ''AirCal()----Zero Calibration

    Private Function AirCal(ByVal CalFlag As Short, ByVal OpenSec As Integer, ByVal isSHdry As Integer) As Integer
        'function AirCal stands for air calibration, it will measure gas sensor zero value in air and then save the measure value in device;
        'as to sample calculation, it will do calibration according to zero value below;
        'Case CalFlag:0 ->first air calibration, 1->second air calibration
        'add an argument 'isSHdry' to check if it's normal air(1) or dry air(0)

        Dim Time As Date, TimeCount As Integer
        ' booleanGasNeedCal is reset to False for each device before it is tested, so one device's
        ' result never carries over to the next.
        Dim booleanGasNeedCal As Boolean, Str As String
        ' i holds each read or write result and is also reused as the sensor loop index further
        ' down.
        Dim i As Integer
        Dim j As Short

        ' This runs before any cradle valve is closed and before the deadline is set, so it takes
        ' effect ahead of the whole measurement window.
        ExclusiveSolenoid("sigSolenoid1")

        ' isSHdry only chooses which message is logged here; the same flag later limits which
        ' devices are measured and zeroed.
        If isSHdry = 1 Then
            Str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message118"), "", "", "")
        Else
            Str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message086"), "", "", "")
        End If

        WriteLogList(EnumLogMode.DEBUG, Str)

        For Each clsCrd As BaseCradle In g_Cradles
            Dim clsDvc As BaseDevice
            clsDvc = clsCrd.Device
            If Not clsDvc Is Nothing Then
                Dim result As Integer
                ' Valves are closed cradle by cradle. A failure returns -2 at once, so cradles
                ' earlier in g_Cradles stay closed and later ones are never reached.
                result = clsDvc.Cradle.ElectromagneticValveControlWrite(BaseCradle.EnumValve.CLOSE)
                If Not result = 0 Then
                    Str = g_ClsAppMessage.GetMessage("Message061")
                    WriteLogList(EnumLogMode.DEBUG, Str)
                    Return -2
                End If
                ' The low-flow counter starts at zero for each device with a closed valve, so the
                ' TimeOutB limit below counts only readings taken in this call.
                clsDvc.Cradle.CradleErrorCount = 0
            End If
        Next
        ' The deadline is fixed before stabirizeWait runs, so any time spent there counts toward
        ' the OpenSec window.
        Time = Now
        Time = Time.AddSeconds(OpenSec)

        If CalFlag < 2 Then
            stabirizeWait(g_Setting.FlowCheckStartTime)
        End If
        ' Each pass takes about 1 s plus 100 ms for each device measured, so a 30 s window gives
        ' fewer than 30 passes when devices are docked.
        While Now < Time
            If CalFlag < 2 Then
                For Each clsCrd As BaseCradle In g_Cradles
                    Dim clsDvc As BaseDevice
                    clsDvc = clsCrd.Device
                    If Not clsDvc Is Nothing Then
                        Try
                            With clsDvc
                                ' Only devices in Bump or Calibration status with no error so far
                                ' are measured; a device that gets an err value drops out of later
                                ' passes.
                                If ((clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration) And clsDvc.err = 0) Then
                                    booleanGasNeedCal = False

                                    ' With isSHdry = 1, only a GX-2012 whose sensor 3 is an
                                    ' IR_10000_PPM CO2 type and is enabled in GasCombination goes
                                    ' on to the gas check. Every other device jumps to L0001 with
                                    ' booleanGasNeedCal still False. With isSHdry = 0, every
                                    ' device goes on to the check.
                                    If (isSHdry = 1) Then
                                        If (isSHdry = 1 And clsDvc.Model = "GX-2012") Then
                                            If clsDvc.SensorType.Read.Type(3) = EnumCO2SensorType.IR_10000_PPM Then
                                                If clsDvc.GasCombination.Read.Sensor(3) > 0 Then
                                                    'do nothing
                                                Else
                                                    GoTo L0001
                                                End If
                                            Else
                                                GoTo L0001
                                            End If
                                        Else
                                            GoTo L0001
                                        End If
                                    Else
                                        'do nothing
                                    End If
                                    ' A device is marked as needing gas if the device's indexed
                                    ' value contains a "1" for any row of dtbSolenoidAndGas. This
                                    ' is what lets it be measured when CalFlag is 1.
                                    For j = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                        If InStr(clsDvc(j), "1") > 0 Then
                                            booleanGasNeedCal = True
                                        End If
                                    Next j

' With CalFlag 0 every eligible device is measured. With CalFlag 1 only devices flagged above are
' measured, so a device that skipped to this label is left out.
L0001:
                                    If CalFlag = 0 OrElse (CalFlag = 1 And booleanGasNeedCal) Then
                                        ' These models supply a flow volume and the others an AD
                                        ' value. FlowCheck then judges the reading, and the log
                                        ' lines below show what each model compares.
                                        If clsDvc.Model = "GX-2009" Or clsDvc.Model = "CX-2" Or clsDvc.Model = "GP-03" Or clsDvc.Model = "HS-03" Or clsDvc.Model = "CO-03" Or clsDvc.Model = "OX-03" Then
                                            i = clsDvc.FlowVolumeRead
                                        Else
                                            i = clsDvc.ADValueRead
                                        End If

                                        If Not FlowCheck(clsDvc) Then
                                            Dim cradleErrCount As Short = clsDvc.Cradle.CradleErrorCount
                                            If clsDvc.Model = "EAGLE2" Then
                                                g_AppLog.WriteLine(AppLog.EnumLogMode.Info, "Low Flow (" & Trim(clsDvc.SerialNo) & ") [" & cradleErrCount & "] " & clsDvc.FlowValueThreshold.Read & "<" & clsDvc.ADValue.Read.Ch(6))
                                            ElseIf clsDvc.Model = "GX-2012" Then
                                                g_AppLog.WriteLine(AppLog.EnumLogMode.Info, "Low Flow (" & Trim(clsDvc.SerialNo) & ") [" & cradleErrCount & "] " & (clsDvc.BaseFlow + clsDvc.FlowValueThreshold.Read) & " > " & clsDvc.ADValue.Read.Ch(0))
                                            ElseIf clsDvc.Model = "GX-2009" Or clsDvc.Model = "CX-2" Or clsDvc.Model = "GP-03" Or clsDvc.Model = "OX-03" Or clsDvc.Model = "HS-03" Or clsDvc.Model = "CO-03" Then
                                                g_AppLog.WriteLine(AppLog.EnumLogMode.Info, "Low Flow (" & Trim(clsDvc.SerialNo) & ") [" & cradleErrCount & "] " & clsDvc.FlowValueThreshold.Read & " > " & clsDvc.FlowVolume.Read)
                                            End If

                                            ' The count is never lowered after a good reading, so
                                            ' low-flow readings add up over the whole window. For
                                            ' example, with TimeOutB = 5 the sixth low reading
                                            ' sets AirFlow_Low and resets the count.
                                            clsDvc.Cradle.CradleErrorCount += 1
                                            If clsDvc.Cradle.CradleErrorCount > g_Setting.TimeOutB Then
                                                Str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message050"), Trim(clsDvc.SerialNo), "", "")
                                                WriteLogList(EnumLogMode.DEBUG, Str)
                                                clsDvc.err = EnumError.AirFlow_Low
                                                clsDvc.Cradle.CradleErrorCount = 0
                                                ' The raise is caught below. It skips the 100 ms
                                                ' sleep, and its number tells the handler not to
                                                ' overwrite AirFlow_Low.
                                                Err.Raise(vbObjectError + 513, , Str)
                                            End If
                                        End If
                                        Threading.Thread.Sleep(100)
                                    End If
                                End If
                            End With
                        Catch ex As Threading.ThreadAbortException
                        Catch ex As Exception
                            ' Only unexpected exceptions replace err with EnumError.Exception.
                            ' Errors raised here with vbObjectError + 513 keep the specific code
                            ' set before the raise.
                            If Err.Number <> vbObjectError + 513 Then
                                clsDvc.err = EnumError.Exception
                                clsDvc.ErrDescription = "6606:AirCal() " & ex.Message
                            End If
                        End Try
                    End If
                Next clsCrd
            Else
                ' When CalFlag is 2 or more, devices in Calibration or Bump status are only read
                ' for AD values. There is no flow check, and any exception is ignored.
                For Each clsCrd As BaseCradle In g_Cradles
                    Dim clsDvc As BaseDevice
                    clsDvc = clsCrd.Device
                    If Not clsDvc Is Nothing Then
                        Try
                            If clsDvc.Status = BaseDevice.EnumStatus.Calibration Or clsDvc.Status = BaseDevice.EnumStatus.Bump Then
                                i = clsDvc.ADValueRead
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    System.Threading.Thread.Sleep(100)
                Next clsCrd
            End If
            ' The one-second pause comes after every device has been visited, so each device is
            ' read at most once per pass.
            Threading.Thread.Sleep(1000)
        End While

        Dim blnLrHR As boolean, iCountAirCalibrator as Integer, iCountResetZeroCalibration as Integer
        ' Only the CalFlag 0 pass writes and verifies zero calibration; for other flags the method
        ' returns 0 right after the measurement window.
        If CalFlag = 0 Then 'only Ex
            If ( isSHdry = 1 ) Then
                blnLrHR = true
                ' CheckComplete("LR") is called for each device that meets the same GX-2012
                ' IR_10000_PPM filter, and blnLrHR keeps the result of the last one called.
                For Each clsCrd As BaseCradle In g_Cradles
                    Dim clsDvc As BaseDevice
                    clsDvc = clsCrd.Device
                    If Not clsDvc Is Nothing Then
                        If ((clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration) And clsDvc.err = 0) Then
                            If (isSHdry = 1 And clsDvc.Model = "GX-2012") Then
                                If clsDvc.SensorType.Read.Type(3) = EnumCO2SensorType.IR_10000_PPM Then
                                    If clsDvc.GasCombination.Read.Sensor(3) > 0 Then
                                        blnLrHR = clsDvc.CheckComplete("LR")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' DoEvents lets the form process pending messages between devices during this
                    ' step.
                    Application.DoEvents()
                Next clsCrd
            Else
                'nothing to do
            End If
            iCountResetZeroCalibration = 0
            For Each clsCrd As BaseCradle In g_Cradles
                Dim clsDvc As BaseDevice
                clsDvc = clsCrd.Device
                If Not clsDvc Is Nothing Then
                    Try
                        ' Every docked device loses its waiting flag first, so only devices that
                        ' receive a zero write in this loop are polled below.
                        clsDvc.booleanTmp = False
                        If ((clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration) And clsDvc.err = 0) Then
                            ' This is the same isSHdry filter as the measurement loop. A device
                            ' that fails it goes to L0003, gets no zero write and is not counted.
                            If (isSHdry = 1) Then
                                If (isSHdry = 1 And clsDvc.Model = "GX-2012") Then
                                    If clsDvc.SensorType.Read.Type(3) = EnumCO2SensorType.IR_10000_PPM Then
                                        If clsDvc.GasCombination.Read.Sensor(3) > 0 Then
                                            'do nothing
                                        Else
                                            GoTo L0003
                                        End If
                                    Else
                                        GoTo L0003
                                    End If
                                Else
                                    GoTo L0003
                                End If
                            End If
                            Str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message085"), Trim(clsDvc.SerialNo), "", "")
                            WriteLogList(EnumLogMode.DEBUG, Str)
                            ' A nonzero result from the write is treated as a communication
                            ' failure: the device gets ZeroCalibration_Write and is left out of
                            ' the polling loop.
                            i = clsDvc.ZeroCalibrationWrite
                            If Not i = 0 Then
                                Str = g_ClsAppMessage.GetMessage("Message061")
                                WriteLogList(EnumLogMode.DEBUG, Str) 'Err Communication
                                clsDvc.err = EnumError.ZeroCalibration_Write
                                Err.Raise(vbObjectError + 513, , Str)
                            End If
                            ' booleanTmp2 is cleared here and set again only when a sensor passes,
                            ' so it later marks GX-2012 devices that need the EEPROM step.
                            clsDvc.booleanTmp2 = False
                            clsDvc.booleanTmp = True
                            ' The count is taken again after each pass of the While loop below,
                            ' from the devices that are still docked and still waiting.
                            iCountResetZeroCalibration = iCountResetZeroCalibration + 1
L0003:
                        End If
                    Catch ex As Threading.ThreadAbortException
                    Catch ex As Exception
                        If Err.Number <> vbObjectError + 513 Then
                            clsDvc.err = EnumError.Exception
                            clsDvc.ErrDescription = "6674:AirCal() " & ex.Message
                        End If
                    End Try
                End If
            Next clsCrd

            ' TimeCount is shared by all devices, so the one-minute limit counts total waits
            ' across devices, not waits per device.
            iCountAirCalibrator = 0
            TimeCount = 0

            ' The loop ends when no device is still in a calibration status with err 0 and
            ' booleanTmp set; a device leaves through success, an error or undocking.
            While iCountResetZeroCalibration > 0
                For Each clsCrd As BaseCradle In g_Cradles
                    Dim clsDvc As BaseDevice
                    clsDvc = clsCrd.Device
                    If Not clsDvc Is Nothing Then
                        Try
                            ' booleanTmp marks a device whose zero write was sent but whose result
                            ' has not yet been read.
                            If ((clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration) And clsDvc.err = 0 And clsDvc.booleanTmp = True) Then
                                i = clsDvc.ZeroCalibrationCheck
                                ' ZeroCalibrationCheck returning EnumError.ZeroCalibration_Write
                                ' means the result is still pending and the device waits. Any
                                ' other nonzero value is a failure, and 0 means the sensor results
                                ' can be read.
                                If Not i = EnumError.ZeroCalibration_Write Then
                                    If Not i = 0 Then
                                        Str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumLogMode.DEBUG, Str)
                                        clsDvc.err = EnumError.ZeroCalibration_Write
                                        Err.Raise(vbObjectError + 513, , Str)
                                    End If
                                    ' Only sensors with a non-empty name are checked. The first
                                    ' sensor with SensorIsOK = 0 fails the whole device and skips
                                    ' the sensors after it.
                                    For i = 1 To clsDvc.SensorCount
                                        If clsDvc.Sensor(i - 1) <> "" Then
                                            If clsDvc.ZeroCalibration.Write.SensorIsOK(i - 1) = 0 Then
                                                WriteLogList(EnumLogMode.INFO, "Zero Calibration failed")
                                                Str = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message581"), Trim(clsDvc.SerialNo), "", "")
                                                WriteLogList(EnumLogMode.DEBUG, Str)
                                                clsDvc.err = EnumError.ZeroCalibration_Failed
                                                Err.Raise(vbObjectError + 513, , Str)
                                            Else
                                                clsDvc.booleanTmp2 = True
                                            End If
                                        End If
                                    Next i
                                    ' Clearing booleanTmp takes the device out of the recount, so
                                    ' it is not checked again.
                                    clsDvc.booleanTmp = False
                                    iCountResetZeroCalibration = iCountResetZeroCalibration - 1
                                    ' Only a GX-2012 with at least one passing sensor is counted
                                    ' for the EEPROM loop below.
                                    If clsDvc.Model = "GX-2012" AndAlso clsDvc.booleanTmp2 = True Then
                                        iCountAirCalibrator = iCountAirCalibrator + 1
                                    End If
                                Else
                                    ' Each waiting check adds 1 and sleeps 1 s. The 62nd wait in
                                    ' total fails the device being checked; for example, three
                                    ' waiting devices reach it in about 21 passes.
                                    If TimeCount > 60 Then '1 minute
                                        WriteLogList(EnumLogMode.INFO, "Zero Calibration Timeout")
                                        Str = g_ClsAppMessage.GetMessage("Message061")
                                        WriteLogList(EnumLogMode.DEBUG, Str)
                                        clsDvc.err = EnumError.ZeroCalibration_Failed
                                        Err.Raise(vbObjectError + 513, , Str)
                                    End If
                                    TimeCount = TimeCount + 1
                                    Threading.Thread.Sleep(1000)
                                End If
                            End If
                        Catch ex As Threading.ThreadAbortException
                            iCountResetZeroCalibration = iCountResetZeroCalibration - 1
                        Catch ex As Exception
                            If Err.Number <> vbObjectError + 513 Then
                                clsDvc.err = EnumError.Exception
                                clsDvc.ErrDescription = "6746:AirCal() " & ex.Message
                            End If
                            iCountResetZeroCalibration = iCountResetZeroCalibration - 1
                        End Try
                    End If
                Next clsCrd
                ' Only devices still docked, still in a calibration status and still waiting
                ' are counted for the next pass.
                iCountResetZeroCalibration = 0
                For Each clsCrd As BaseCradle In g_Cradles
                    Dim clsDvc As BaseDevice = clsCrd.Device
                    If Not clsDvc Is Nothing AndAlso ((clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration) And clsDvc.err = 0 And clsDvc.booleanTmp = True) Then
                        iCountResetZeroCalibration = iCountResetZeroCalibration + 1
                    End If
                Next clsCrd
            End While

            ' Each GX-2012 that passed zero calibration is retried until EEPROM_Check returns
            ' True, it gets an error, it leaves calibration status or it is undocked.
            While iCountAirCalibrator > 0
                For Each clsCrd As BaseCradle In g_Cradles
                    Dim clsDvc As BaseDevice
                    clsDvc = clsCrd.Device
                    If Not clsDvc Is Nothing Then
                        Try
                            If (clsDvc.Model = "GX-2012" And _
                                ((clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration) And clsDvc.err = 0 And clsDvc.booleanTmp2 = True)) Then
                                ' A True result clears booleanTmp2, so the recount after the pass
                                ' no longer includes this device.
                                If EEPROM_Check(clsDvc, True) Then
                                    clsDvc.booleanTmp2 = False
                                    iCountAirCalibrator = iCountAirCalibrator - 1
                                End If
                            Else
                                ' Devices not waiting on the EEPROM step add only a 100 ms pause
                                ' to the pass.
                                Threading.Thread.Sleep(100)
                            End If
                        Catch ex As Threading.ThreadAbortException
                            iCountAirCalibrator = iCountAirCalibrator - 1
                        Catch ex As Exception
                            If Err.Number <> vbObjectError + 513 Then
                                clsDvc.err = EnumError.Exception
                                clsDvc.ErrDescription = "6790:AirCal() " & ex.Message
                            End If
                            iCountAirCalibrator = iCountAirCalibrator - 1
                        End Try
                    End If
                Next clsCrd
                ' Only GX-2012 devices still docked, still in a calibration status and still
                ' waiting are counted for the next pass.
                iCountAirCalibrator = 0
                For Each clsCrd As BaseCradle In g_Cradles
                    Dim clsDvc As BaseDevice = clsCrd.Device
                    If Not clsDvc Is Nothing AndAlso (clsDvc.Model = "GX-2012" And _
                        ((clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration) And clsDvc.err = 0 And clsDvc.booleanTmp2 = True)) Then
                        iCountAirCalibrator = iCountAirCalibrator + 1
                    End If
                Next clsCrd
            End While
        End If
        ' The return is 0 even when devices failed; each device's outcome is left in its err and
        ' ErrDescription fields.
        AirCal = 0
    End Function

    ''' <summary>
    ''' Returns 0 when every gas to calibrate has a cylinder. Returns -2 when some enabled sensor
    ''' has no cylinder. Returns -1 when some cylinder row has an Application count of 0; this is
    ''' checked last, so it replaces -2. The "Application" column is only incremented here, so it
    ''' must be zero on entry. If an exception occurs, -2 is returned unless -1 was already reached.
    ''' </summary>
    Friend Function getSolenoid(ByVal serialNoStr As String, ByVal dtbSolenoidAndGas As DataTable, ByVal Standby As Boolean) As Integer
        'Get solenoid status (0/1) for pumpping gases into the probe under calibration.

        Dim i As Integer
        ' j indexes cylinder rows of dtbSolenoidAndGas. Each row has one map string per device,
        ' with one character per sensor.
        Dim j As Short
        Dim gasNameAndUnitStr As String
        Dim needToPumpGasBoolean As Boolean
        Dim iCountGas As Integer
        Dim rowTmpTotalCount As DataRow = Nothing
        ' Gas columns are looked up from index 4 onward; the columns before it are never compared
        ' as gas names.
        Dim iColStart As Integer = 4

        Dim solenoidRtnStatus As Integer = 0

        Try

            For Each clsCrd As BaseCradle In g_Cradles
                Dim clsDvc As BaseDevice
                clsDvc = clsCrd.Device
                If Not clsDvc Is Nothing Then
                    ' Each device's map array is sized from dtbGasGroup and cleared to empty
                    ' strings, even for devices that are not mapped later.
                    clsDvc.CylinderGasMapRedim(dtbGasGroup.Columns.Count - 2)

                    For i = 0 To dtbGasGroup.Columns.Count - 2
                        clsDvc.CylinderGasMap(i) = ""
                    Next i

                    ' Both halves of the Or need Bump or Calibration status, so Standby does not
                    ' change which devices are mapped.
                    If (Not Standby And (clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration)) Or (Standby And (clsDvc.Status = BaseDevice.EnumStatus.Bump Or clsDvc.Status = BaseDevice.EnumStatus.Calibration)) Then
                        For i = 0 To clsDvc.SensorCmdCount - 1
                            ' The key joins the sensor's name, unit text, AutoCAL density and
                            ' decimal point, and IsSameGas compares it with each gas column name.
                            gasNameAndUnitStr = g_ClsOther.GasNameAndUnitStr(Trim(clsDvc.Name.Read.Data(i)), g_ClsOther.CodeUnitStr(CInt(clsDvc.Unit.Read.Data(i))), clsDvc.AutoCALDensity.Read.SensorValue(i), clsDvc.Point.Read.Point(i))
                            For j = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                ' Adding "0" to every row keeps the strings aligned: after sensor
                                ' i each string has i + 1 characters, and character i + 1 belongs
                                ' to sensor i.
                                clsDvc.CylinderGasMap(j) = clsDvc.CylinderGasMap(j) & "0"
                            Next j

                            ' Sensors with a zero GasCombination value keep only zeros and never
                            ' set -2. A GX-2012 sensor with isEnableHC False is skipped the same
                            ' way.
                            If clsDvc.GasCombination.Read.Sensor(i) > 0 Then
                                'if gx-2012 sensor type is ir 100% do not need calibration
                                If clsDvc.Model = "GX-2012" AndAlso Not isEnableHC(i, clsDvc) Then
                                    'do nothning.
                                Else
                                    For iCountGas = iColStart To dtbSolenoidAndGas.Columns.Count - 1
                                        ' Only the first matching gas column is used, and within
                                        ' it only the first row with a value, so each sensor is
                                        ' given at most one cylinder.
                                        If IsSameGas(gasNameAndUnitStr, dtbSolenoidAndGas.Columns(iCountGas).ColumnName) Then
                                            For j = 0 To dtbSolenoidAndGas.Rows.Count - 1 'C1,C2,C3,C4 ....
                                                If Not dtbSolenoidAndGas.Rows(j).Item(dtbSolenoidAndGas.Columns(iCountGas).ColumnName) Is DBNull.Value Then
                                                    rowTmpTotalCount = dtbSolenoidAndGas.Rows(j)
                                                    ' Each sensor mapped to a row raises that row's
                                                    ' Application count by one; the final check uses
                                                    ' this count to find unused cylinders.
                                                    rowTmpTotalCount("Application") += 1
                                                    ' Mid keeps the first i characters and puts "1" in
                                                    ' place of the "0" just added. For example, for
                                                    ' sensor 2 a map "000" becomes "001".
                                                    clsDvc.CylinderGasMap(j) = Mid(clsDvc.CylinderGasMap(j), 1, i) & "1"
                                                    Exit For
                                                End If
                                            Next j
                                            Exit For
                                        End If
                                    Next iCountGas

                                    needToPumpGasBoolean = False
                                    For j = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                        ' Character i + 1 of every row is checked. If no row gives
                                        ' this sensor a "1", no cylinder holds its gas and the
                                        ' status becomes -2.
                                        If Mid(clsDvc.CylinderGasMap(j), i + 1, 1) = "1" Then
                                            needToPumpGasBoolean = True
                                        End If
                                    Next j
                                    If (needToPumpGasBoolean = False) Then
                                        solenoidRtnStatus = -2
                                    End If
                                End If
                            End If

                        Next i

                        ' The serial number and each row map are logged for every mapped device,
                        ' so the log shows sensor-to-cylinder assignments row by row.
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SerialNo=" & clsDvc.SerialNo)
                        For j = 0 To dtbSolenoidAndGas.Rows.Count - 1
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "GASMAP=" & clsDvc.CylinderGasMap(j))
                        Next j
                    End If
                End If
            Next clsCrd
            ' This runs after all devices are mapped, so -1 means no docked device uses that
            ' cylinder row.
            For j = 0 To dtbSolenoidAndGas.Rows.Count - 1
                If dtbSolenoidAndGas.Rows(j).Item("Application") = 0 Then
                    solenoidRtnStatus = -1
                End If
            Next j

        Catch ex As Exception
            ' The exception is logged, and the maps are treated as incomplete.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            If solenoidRtnStatus = 0 Then
                solenoidRtnStatus = -2
            End If
        End Try

        ' The status is returned after the Try block, so both the normal path and the exception
        ' path return the same variable.
        getSolenoid = solenoidRtnStatus


    End Function

#End Region

#Region " Class Variable area "

#End Region


End Class
