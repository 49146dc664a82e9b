' Runs the bump (gas response) test for docked devices and turns the outcome into device status,
' cradle LEDs and database history. Bump handles one device for one cylinder. When the cylinder's
' item mask selects sensors, it either reads the device's own bump verdicts or compares live
' readings with the expected concentrations in a PC data row. It stores the results in device
' buffers and in the PORT table. When the mask selects nothing, it manages the air purge instead.
' BumpResult runs afterwards over every cradle. It converts the BumpIsFail and LastStatus values
' that Bump left behind into LED colours and a settled status, then re-arms polling. The remaining
' helpers switch device features for the gas being applied, such as the flammable pattern, ppm
' range, dry mode and catalytic sensor. Each one decides from the same mask string, where a "1" at
' 1-based position n selects sensor n-1.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Drawing.Color
Imports System.Data.OleDb
Imports System.Threading

Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' cylinderCnt is 1-based and indexes dev.Item, whose string marks each selected sensor with
    ''' "1". datRow supplies the expected concentration for each gas column. doneBump is set True
    ''' only after a measured run completes, and remain is written only in the air-purge branch.
    ''' Failures end up in dev.err rather than being thrown to the caller.
    ''' </summary>
    Public Sub Bump(ByVal dev As BaseDevice, ByVal cylinderCnt As Short, ByVal datRow As DataRow,
                          ByVal logOleDB As OleDbCon, ByVal calDatePc As Date, ByVal testDate As Date,
                          ByVal timeoutDTAir As Date,
                          ByRef doneBump As Boolean, ByRef remain As Boolean)
        '----- DEFINE VARIABLES -----------------------------------------------
        Dim msg As String
        Dim ret As Integer
        Dim i As Integer
        Dim gasF As Integer
        Dim gas_name_and_unit As String
        Dim Density2 As Single
        Dim Density1 As Single
        Dim ThresholdPercent As Single
        Dim D60 As Single
        Dim sql As String
        Dim reader As OleDbDataReader

        Try
            '----- INITIALIZE VARIABLES -------------------------------------------
            '----- START MONITORING -----------------------------------------------
            If dev.status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev.Item(cylinderCnt - 1), "1") <> 0 And dev.err = 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message067"), Trim(dev.SerialNo))
                WriteLogList(LOG_LEVEL_1, msg)
                '-- only for command 7
                If UseBumpFunc(dev) Then
                    ' With the device bump function, the device judges the test itself and stamps
                    ' history with its own exec date. Otherwise only live concentrations are read,
                    ' history uses the PC's testDate, and the pass/fail decision is made below.
                    ret = dev.bumpExec()
                    If (ret <> 0) Then
                        msg = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(LOG_LEVEL_1, msg)
                        dev.err = ERR_CONNECTION_OTHER
                        ' Raising the marker number jumps to the generic Catch. That Catch ignores
                        ' this number, so ERR_CONNECTION_OTHER set here survives and no second log
                        ' entry is written.
                        Err.Raise(vbObjectError + 513, , msg)
                    End If
                    dev.setHeaderBuffer()
                    dev.setHistBuffer(dev.BumpResult.read.execDate(0))
                Else
                    ret = dev.NowDensityValueRead()
                    If (ret <> 0) Then
                        msg = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(LOG_LEVEL_1, msg)
                        dev.err = ERR_CONNECTION_OTHER
                        Err.Raise(vbObjectError + 513, , msg)
                    End If
                    dev.setHeaderBuffer()
                    dev.setHistBuffer(testDate)
                End If

                dev.did = True
                ' i is a 1-based character position in the mask, while the sensor arrays are
                ' 0-based, hence i - 1 throughout.
                For i = 1 To dev.SensorCmdCount
                    If Mid(dev.Item(cylinderCnt - 1), i, 1) = "1" Then
                        If UseBumpFunc(dev) Then
                            ' Judge 0 is a pass (gasF 2), and anything else is a fail (gasF 1).
                            ' BumpIsFail is only ever set True here, and a pass does not overwrite
                            ' LastStatus once it is set. One failing sensor therefore leaves the
                            ' whole device at BumpFail.
                            If dev.BumpResult.read.judge(i - 1) = 0 Then
                                gasF = 2
                                If Not (dev.BumpIsFail) Then
                                    dev.LastStatus = BaseDevice.EnumStatus.BumpSuccess
                                End If
                            Else
                                gasF = 1
                                dev.BumpIsFail = True
                                dev.LastStatus = BaseDevice.EnumStatus.BumpFail
                            End If
                            dev.setBumpBuffer(i - 1, dev.BumpResult.read.result(i - 1), dev.BumpResult.read.test(i - 1), gasF)
                        Else
                            'Get Gas name
                            gas_name_and_unit = g_ClsOther.GasNameAndUnitStr(Trim(dev.Name.read.Data(i - 1)), g_ClsOther.CodeUnitStr(dev.Unit.read.Data(i - 1)), dev.AutoCALDensity.read.SensorValue(i - 1), dev.Point.read.Point(i - 1))
                            'Fossible by German
                            gas_name_and_unit = sameGasCol(datRow, gas_name_and_unit)
                            'Read the Density
                            Density2 = datRow.Item(gas_name_and_unit)                                   'PC
                            ' Density2 is the expected value from the PC row, and Density1 is the
                            ' device reading. If the mapped column is absent from datRow, the
                            ' lookup throws and the Catch marks the device CradleFault.
                            Density1 = dev.NowDensityValue.read.SensorValue(i - 1)                      'Device
                            '----- CHECK BUMP RESULTS ---------------------------------------
                            If dev.BumpFunc.read = 1 Then
                                ' When the device reports BumpFunc 1, its own threshold applies.
                                ' Otherwise the global setting is used.
                                ThresholdPercent = dev.BumpCond.threshold
                            Else
                                ThresholdPercent = g_Setting.BumpTestThreshold

                            End If
                            '----- CHECK BUMP RESULTS2
                            'Falha da linha na %
                            If Density1 = &HDDBD Then                           'DDBD  Line Configuration failure
                                ' For this reading no bump buffer or LastBump entry is written for
                                ' the sensor. Only the fail flags are set.
                                gasF = 1
                                dev.BumpIsFail = True
                                dev.LastStatus = BaseDevice.EnumStatus.BumpFail

                            Else
                                'Calculation D60
                                If dev.SensorType.read.Type(i - 1) = SensorTypeEnum.enumSensorOXY Then                     '1:O2
                                    ' Oxygen tolerance is a percentage of the drop from 20.9. For
                                    ' example, with a cylinder of 18.0 and a threshold of 50, D60
                                    ' = 2.9 × 0.5 = 1.45, so readings from 16.55 to 19.45 pass.
                                    D60 = (20.9 - Density2) * (ThresholdPercent / 100)
                                Else
                                    ' Other gases use a percentage of the expected value. For
                                    ' example, with a cylinder of 50 and a threshold of 50, D60 =
                                    ' 25, so readings from 25 to 75 pass.
                                    D60 = Density2 * (ThresholdPercent / 100)
                                End If

                                'Yes
                                If System.Math.Abs(Density2 - Density1) <= D60 Then
                                    ' The boundary is inclusive: a difference exactly equal to D60
                                    ' counts as a pass.
                                    gasF = 2
                                    If Not (dev.BumpIsFail) Then
                                        dev.LastStatus = BaseDevice.EnumStatus.BumpSuccess
                                    End If
                                Else
                                    'No
                                    gasF = 1
                                    dev.BumpIsFail = True
                                    dev.LastStatus = BaseDevice.EnumStatus.BumpFail
                                End If
                                '----- SAVE HISTORY RESULT --------------------------------------
                                '-- save history in device(buffer)
                                dev.setBumpBuffer(i - 1, Density1, Density2, gasF)
                                '-- save calibration date in device(buffer)
                                If gasF = 2 Then
                                    ' A pass records the PC calibration date together with the
                                    ' reading and expected values as the sensor's latest bump.
                                    dev.LastBump.read.CalDate(i - 1) = calDatePc
                                    dev.LastBump.read.Before(i - 1) = Density1
                                    dev.LastBump.read.After(i - 1) = Density2
                                Else
                                    If gasF = 1 Then       'Bump Err
                                        ' On a fail, the sensor's previous bump date, result and
                                        ' concentration are reloaded from the PORT row, so
                                        ' LastBump keeps the earlier record. Column names are
                                        ' built from i, e.g. BUMP_DATE3 for i = 3.
                                        sql = "SELECT "
                                        sql = sql & "BUMP_DATE" & i & ","
                                        sql = sql & "BUMP_RESULT" & i & ","
                                        sql = sql & "BUMP_CONCENTRATION" & i
                                        sql = sql & " FROM PORT"
                                        sql = sql & "  WHERE ID = " & dev.ID

                                        reader = logOleDB.SelectSql(sql)
                                        ' If no PORT row matches dev.ID, GetValue throws and the
                                        ' Catch marks the device CradleFault.
                                        reader.Read()

                                        ' A NULL date becomes the initial date and NULL numbers
                                        ' become zero, so a sensor never bumped before gets empty
                                        ' values.
                                        dev.LastBump.read.CalDate(i - 1) = g_ClsStringHandler.DBNull2InitialDate(reader.GetValue(0))                           'CAL_DATE
                                        dev.LastBump.read.Before(i - 1) = g_ClsStringHandler.DBNull2Zero(reader.GetValue(1))                                   'CAL_RESULT
                                        dev.LastBump.read.After(i - 1) = g_ClsStringHandler.DBNull2Zero(reader.GetValue(2))                                    'CAL_CONCENTRATION

                                        reader.Close()
                                    End If

                                End If
                            End If

                        End If
                    End If
                Next i
                'Update new historie      01/02/2007
                dev.InsertBumpHist(logOleDB, dev.cradle.SerialNumber.read, calDatePc)
                ' For these models using the device bump function, the device's last-bump record
                ' is read back after history is inserted and before UpdatePortBump writes the port
                ' row.
                If (dev.Model = "GX-2012" Or dev.Model = "GX-2009" Or dev.Model = "GP-03" Or dev.Model = "HS-03" _
                    Or dev.Model = "CO-03" Or dev.Model = "OX-03") _
                    AndAlso UseBumpFunc(dev) Then
                    ret = dev.LastBumpRead()
                    If (ret <> 0) Then
                        msg = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(LOG_LEVEL_1, msg)
                        dev.err = ERR_CONNECTION_OTHER
                        Err.Raise(vbObjectError + 513, , msg)
                    End If
                Else
                End If
                dev.UpdatePortBump(logOleDB)
                ' doneBump is reached only if every step above succeeded, because any raised error
                ' skips this line.
                doneBump = True
            ElseIf dev.status = BaseDevice.EnumStatus.Bump AndAlso InStr(dev.Item(cylinderCnt - 1), "1") = 0 And dev.err = 0 Then
                If dev.BalvePomp.read = 1 Then
                    ' Before timeoutDTAir, remain stays True so the caller keeps waiting. At or
                    ' after it, the valve is closed and RemainAirRefresh decides remain.
                    If Now >= timeoutDTAir Then
                        ret = dev.BalvePompWrite(BaseCradle.EnumValve.CLOSE)
                        If (ret <> 0) Then
                            msg = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(LOG_LEVEL_1, msg)
                            ' A failed valve close is reported as SolenoidFault rather than as a
                            ' connection error.
                            dev.err = BaseDevice.EnumErr.SolenoidFault
                            Err.Raise(vbObjectError + 513, , msg)
                        End If

                        remain = RemainAirRefresh(cylinderCnt, EnumStatus.BUMP)
                    Else
                        remain = True
                    End If
                End If
            End If
        Catch abortEx As System.Threading.ThreadAbortException
            '(memo)It has often been intentionally canceled depending on timing.
            '      This thread is usually executing ParsePulling in the end.

        Catch Ex As Exception
            ' Only unexpected exceptions reach this point. They are logged and mark the device
            ' CradleFault. Errors raised deliberately above keep the err value already set.
            If Err.Number <> vbObjectError + 513 Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Ex.Message & vbNewLine & Ex.StackTrace)
                dev.err = BaseDevice.EnumErr.CradleFault
                dev.ErrDescription = "6973:ExecuteBump() " & Ex.Message
            End If
        End Try
    End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Functional details This function shows the bump results on the cradle LEDs
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub BumpResult(ByVal forceCalibration As Boolean, ByVal isAuto As Boolean)
        '----- DEFINE VARIABLES -----------------------------------------------
        Dim CR As BaseCradle
        Dim Dev As BaseDevice
        Dim ret As Integer

        ' Every cradle with a docked device is visited. Devices neither bumping nor in bump-to-cal
        ' calibration only get the error-LED check and the common reset at the end.
        For Each CR In g_Cradles
            Dev = CR.Device
            If Dev Is Nothing = False Then
                '----- Cradle LED ON----------------------------------------------------
                If (Dev.status = BaseDevice.EnumStatus.Bump) Or _
                   (Dev.bumpToCal And Dev.status = BaseDevice.EnumStatus.Calibration) Then
                    ' Status takes the result Bump stored in LastStatus, such as BumpSuccess or
                    ' BumpFail. In the bump-to-cal case it may instead be a calibration result.
                    Dev.status = Dev.LastStatus  'reset BumpToCal
                    '----- Cradle LED ON----------------------------------------------------
                    If Not (Dev.BumpIsFail) Then
                        ' The BUMP LED is green unless any sensor failed in any cylinder, because
                        ' BumpIsFail is sticky.
                        ret = Dev.cradle.CradleLEDWrite(BaseCradle.EnumLED.GREEN, BaseCradle.EnumLEDPosition.BUMP)
                    Else
                        ret = Dev.cradle.CradleLEDWrite(BaseCradle.EnumLED.RED, BaseCradle.EnumLEDPosition.BUMP)
                    End If
                    'Active Check with no calibration
                    If forceCalibration Then
                        ' With forceCalibration, the CAL LED also shows the calibration outcome
                        ' held in LastStatus. Other LastStatus values leave the CAL LED unchanged.
                        If Dev.LastStatus = BaseDevice.EnumStatus.CalibrationFail Then
                            ret = Dev.cradle.CradleLEDWrite(BaseCradle.EnumLED.RED, BaseCradle.EnumLEDPosition.CAL)
                            'Cal->Bump
                        ElseIf Dev.LastStatus = BaseDevice.EnumStatus.CalibrationSuccess Then
                            ret = Dev.cradle.CradleLEDWrite(BaseCradle.EnumLED.GREEN, BaseCradle.EnumLEDPosition.CAL)
                        End If
                    End If
                    ' Status is still Bump only if LastStatus was Bump, meaning no sensor verdict
                    ' was recorded. Such a device returns to Standby.
                    If Dev.status = BaseDevice.EnumStatus.Bump Then
                        Dev.status = BaseDevice.EnumStatus.Standby
                        ret = Dev.cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)         'Standbyに戻す際にLEDをオレンジにする
                    End If
                    'Active Check with no calibration

                Else
                    ' A device in BumpError with an error code blinks the BUMP LED. Low air flow
                    ' blinks green, and every other error blinks red.
                    If (Dev.status = BaseDevice.EnumStatus.BumpError) And Not (Dev.err = ERR_NONE) Then
                        Select Case Dev.err
                            Case EnumError.AirFlow_Low
                                ret = Dev.cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_GREEN, BaseCradle.EnumLEDPosition.BUMP)
                            Case Else
                                ret = Dev.cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_RED, BaseCradle.EnumLEDPosition.BUMP)
                        End Select
                    End If
                End If
                ' Polling is re-enabled and the auto power-off timer is restarted for every docked
                ' device, whichever branch ran.
                Dev.Cradle.EnablePolling = True
                If isAuto Then
                    CheckCalibrationDate(Dev, isAuto) 'New calibration sheduler
                End If
                Dev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
            End If
        Next
    End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Functional details This function checks the pump flow
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Function FlowCheck(ByVal dev As BaseDevice) As Boolean
        '----- DEFINE VARIABLES -----------------------------------------------
        Dim cnt As Short
        ' flowOk = True means the flow is acceptable. The function returns False on low or over
        ' flow, and models not listed always pass.
        Dim flowOk As Boolean

        ' The result starts as a pass, and only the model-specific checks below can clear it. cnt
        ' appears only in the log text.
        flowOk = True
        cnt = dev.cradle.CradleErrorCount
        If dev.Model = "EAGLE2" Then
            ' For EAGLE2, channel 6 at or above the threshold counts as low flow.
            If (dev.FlowValueThreshold.Read <= dev.ADValue.read.Ch(6)) Then
                flowOk = False
                g_AppLog.WriteLine(AppLog.EnumLogMode.RECEIVE, "Low Flow (" + Trim(dev.SerialNo) + ") [" & cnt & "] " & dev.FlowValueThreshold.Read & "<" & dev.ADValue.read.Ch(6))
            End If
        ElseIf dev.Model = "GX-2012" Then
            'Check the low flow
            If (dev.BaseFlow + dev.FlowValueThreshold.Read) > dev.ADValue.read.Ch(0) Then
                flowOk = False
                g_AppLog.WriteLine(AppLog.EnumLogMode.RECEIVE, "Low Flow (" + Trim(dev.SerialNo) + ") [" _
                                          & cnt & "] " & (dev.BaseFlow + dev.FlowValueThreshold.Read) & " > " & dev.ADValue.read.Ch(0))
            'Check the over flow
            ElseIf dev.FlowUpperLevel < dev.ADValue.read.Ch(0) Then
                flowOk = False
                g_AppLog.WriteLine(AppLog.EnumLogMode.RECEIVE, "Over Flow (" + Trim(dev.SerialNo) + ") [" _
                                          & cnt & "] " & dev.FlowUpperLevel & " < " & dev.ADValue.read.Ch(0))
            End If
        ElseIf dev.Model = "GX-2009" Or dev.Model = "CX-2" Or dev.Model = "GP-03" Or dev.Model = "OX-03" _
                                     Or dev.Model = "HS-03" Or dev.Model = "CO-03" Then
            g_MainForm.WriteLogList(LOG_LEVEL_2, dev.FlowValueThreshold.Read & " > " & dev.FlowVolume.Read)
            ' These models report a flow volume directly, and a volume below the threshold fails.
            If dev.FlowVolume.Read < dev.FlowValueThreshold.Read Then
                flowOk = False
                g_AppLog.WriteLine(AppLog.EnumLogMode.RECEIVE, "Low Flow (" + Trim(dev.SerialNo) + ") [" & cnt & "] " & dev.FlowValueThreshold.Read & " > " & dev.FlowVolume.Read)
            End If
        End If
        Return flowOk
    End Function

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Functional details
    '   This function specify subrutine for specify LEL test gases
    '       (1)LEL     :Methane
    '       (2)VOL     :Combustible
    ' Parameter
    '   Input
    '       dev
    '       cylinderCnt
    '       gasF
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private Function lelvol(ByRef dev As BaseDevice, ByVal cylinderCnt As Integer, ByRef gasF As Integer) As Integer
        '----- less than LOWER limit of measurement range
        Dim ret As Integer = 0

        Try
            ' Mask position 1 selects the LEL pattern and position 5 the VOL pattern. Position 1
            ' wins if both are set.
            If Mid(dev.Item(cylinderCnt - 1), 1, 1) = "1" Then
                If ret = 0 Then
                    ' FlammableNew chooses between the STATE and CONC sub-commands for the same
                    ' pattern.
                    If dev.FlammableNew = True Then
                        ret = dev.FlammablePatternWrite(SUBCMD_LEL_VOL_STATE, 0)
                    Else
                        ret = dev.FlammablePatternWrite(SUBCMD_LEL_VOL_CONC1, 0)
                    End If
                End If
                ' The LEL or VOL bit is added to the caller's gasF. When neither position is
                ' selected, gasF is reset to GAS_NULL, discarding any bits the caller had already
                ' set.
                gasF = gasF + GAS_LEL                                        'METHANE(LEL)
            ElseIf Mid(dev.Item(cylinderCnt - 1), 5, 1) = "1" Then
                If ret = 0 Then
                    If dev.FlammableNew = True Then
                        ret = dev.FlammablePatternWrite(SUBCMD_LEL_VOL_STATE2, 0)
                    Else
                        ret = dev.FlammablePatternWrite(SUBCMD_LEL_VOL_CONC2, 0)
                    End If
                End If
                gasF = gasF + GAS_VOL                                        'COMBUSTIBLE(VOL)
            Else
                gasF = GAS_NULL
            End If

        Catch Ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Ex.Message & vbNewLine & Ex.StackTrace)
        End Try

        ' If the write throws, the exception is only logged and ret keeps its last assigned value.
        Return ret
    End Function


    'PPM_ON/S_H_DRY ON
    Private Function ppmOn(ByVal cylinderCnt As Integer, ByVal onoff As Integer, ByVal DryFlag As Integer) As Integer
        '----- DEFINE VARIABLES -----------------------------------------------
        Dim Dev As BaseDevice = Nothing
        Dim ret As Integer
        Dim cnt As Integer = 0                                                            '2008/05/16 Add Cat On/Off 5回Err対応

        ' Every docked device's booleanTmp is cleared first. It ends True only for GX-2012 devices
        ' whose ppm range write succeeded during this call.
        For Each CR As BaseCradle In g_Cradles
            Dev = CR.Device
            If Dev Is Nothing = False Then
                Dev.booleanTmp = False
                If (Dev.status = BaseDevice.EnumStatus.Calibration Or Dev.status = BaseDevice.EnumStatus.Bump) And _
                Dev.err = ERR_NONE And Dev.Model = "GX-2012" Then
                    ' Only devices whose fourth sensor is the IR 10000 ppm CO2 type and whose mask
                    ' selects position 4 are switched.
                    If Dev.SensorType.Read.Type(3) = EnumCO2SensorType.IR_10000_PPM And Mid(Dev.Item(cylinderCnt - 1), 4, 1) = "1" Then                      '7:CO2
                        Dev.datetimeTmp = Now
                        ret = Dev.ppmRangeWrite(onoff)
                        ' In this single-line If, both statements after Else run only on success.
                        ' datetimeTmp was already stamped before the write.
                        If (ret <> 0) Then Dev.err = ERR_CONNECTION_OTHER Else Dev.booleanTmp = True : cnt = cnt + 1      '2009/04/07 Add 5回Err削除
                        'S.H DRY on/off
                        If onoff = 1 Then
                            ' When switching on, the dry flag is also written, even if the range
                            ' write just failed.
                            ret = Dev.ShDryWrite(DryFlag)                                                               '2009/12/28 S.H DRY ONのタイミングを修正
                            If (ret <> 0) Then Dev.err = ERR_CONNECTION_OTHER                                           '2009/04/07 Add 5回Err削除
                        End If
                    End If
                End If
            End If
        Next
    End Function
    'Shift wet / dry
    Private Function SHwet_dry(ByVal cylinderCnt As Integer, ByVal DryFlag As Integer) As Integer
        '----- DEFINE VARIABLES -----------------------------------------------
        Dim Dev As BaseDevice = Nothing
        Dim ret As Integer
        Dim cnt As Integer = 0                                                            '2008/05/16 Add Cat On/Off 5回Err対応

        ' Device selection is the same as in ppmOn, but only the dry flag is written. booleanTmp
        ' is cleared here and never set True.
        For Each CR As BaseCradle In g_Cradles
            Dev = CR.Device
            If Dev Is Nothing = False Then
                Dev.booleanTmp = False
                If (Dev.status = BaseDevice.EnumStatus.Calibration Or Dev.status = BaseDevice.EnumStatus.Bump) And _
                Dev.err = ERR_NONE And Dev.Model = "GX-2012" Then
                    If Dev.SensorType.Read.Type(3) = EnumCO2SensorType.IR_10000_PPM And Mid(Dev.Item(cylinderCnt - 1), 4, 1) = "1" Then                      '7:CO2
                        ret = Dev.ShDryWrite(DryFlag)                                                               '2009/12/28 S.H DRY ONのタイミングを修正
                        If (ret <> 0) Then Dev.err = ERR_CONNECTION_OTHER                                           '2009/04/07 Add 5回Err削除
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Devices without cat on/off support are skipped. When ShowOn is False, the cat sensor is
    ''' enabled only if mask position 1 is selected. booleanTmp and datetimeTmp record an enable and
    ''' its time.
    ''' </summary>
    Private Sub EnableCat(ByVal ShowOn As Boolean, ByRef dev As BaseDevice, Optional ByVal cylinderCnt As Short = 1)
        If dev.catOnOff <> DeviceItem.EnumFunctionStatus.NOTSUPPORT Then
            If ShowOn = False Then
                If Mid(dev.Item(cylinderCnt - 1), 1, 1) = "1" Then
                    dev.catOnOffWrite(DeviceItem.EnumFunctionStatus.ENABLE)
                    dev.datetimeTmp = Now
                    dev.booleanTmp = True
                Else
                    dev.catOnOffWrite(DeviceItem.EnumFunctionStatus.DISABLE)
                    dev.booleanTmp = False
                End If
            Else
                dev.catOnOffWrite(DeviceItem.EnumFunctionStatus.ENABLE)
                dev.datetimeTmp = Now
                dev.booleanTmp = True
            End If
        End If
    End Sub
    Private Sub CatOnOff(ByVal ShowOn As Boolean, ByRef dev As BaseDevice, Optional ByVal cylinderCnt As Short = 1)
        Dim Tmp As String
        Dim IsExist As Boolean = False
        Dim idx As Integer
        Dim SensorCode(6) As Integer

        If dev.catOnOff <> DeviceItem.EnumFunctionStatus.NOTSUPPORT Then
            If ShowOn = False Then
                Tmp = dev.Item(cylinderCnt - 1)
                ' Only sensors from index BUMP_COUNT onwards are scanned. Mid takes i + 1 because
                ' it is 1-based.
                For i As Integer = BUMP_COUNT To (dev.SensorCmdCount - 1)
                    If Mid(Tmp, (i + 1), 1) = "1" Then
                        ' A selected CO2 sensor, or a selected IR sensor named CH4, IBU or HC with
                        ' no unit, disables the cat sensor. Otherwise it is enabled.
                        If dev.SensorType.Read.Type(i) = SENSORTYPE_CO2 Then
                            IsExist = True
                        ElseIf dev.SensorType.Read.Type(i) = EnumSensorType.IR Then
                            If dev.Name.Read.Data(i) = "CH4" Or _
                            dev.Name.Read.Data(i) = "IBU" Or _
                            dev.Name.Read.Data(i) = "HC" Then
                                If dev.Unit.Read.Data(i) = DeviceItem.EnumUnit.NONE Then
                                    IsExist = True
                                End If
                            End If
                        End If
                    End If
                Next i

                If IsExist Then
                    dev.catOnOffWrite(DeviceItem.EnumFunctionStatus.DISABLE)
                    dev.booleanTmp = False
                Else
                    dev.catOnOffWrite(DeviceItem.EnumFunctionStatus.ENABLE)
                    dev.datetimeTmp = Now
                    dev.booleanTmp = True
                End If
            Else
                dev.catOnOffWrite(DeviceItem.EnumFunctionStatus.ENABLE)
                dev.datetimeTmp = Now
                dev.booleanTmp = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enabling is refused with -1 while this form owns an open frmConfig. Otherwise
    ''' CommandEnable(0) is called. A disable request does nothing and still returns ERR_NONE.
    ''' </summary>
    Public Function PollingEnable(ByVal IsEnable As Boolean) As Integer
        '----- CONTROL POLLING MONITORING -------------------------------------
        If IsEnable = True Then
            For Each f As Form In OwnedForms
                If TypeOf f Is frmConfig Then Return -1
            Next
            Call CommandEnable(0)
        Else
        End If
        Return ERR_NONE
    End Function

    ''' <summary>
    ''' Returns True as soon as any docked device has the given status, and False when no cradle
    ''' holds a device.
    ''' </summary>
    Public Function checkStatus(ByVal sts As BaseDevice.EnumStatus) As Boolean
        Dim Dev As BaseDevice
        Dim result As Boolean = False
        For Each CR As BaseCradle In g_Cradles
            Dev = CR.Device
            If Dev Is Nothing = False Then
                If Dev.status = sts Then
                    result = True
                    Exit For
                End If
            End If
        Next
        Return result
    End Function

End Class
