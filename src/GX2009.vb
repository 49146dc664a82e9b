' Drives a four-sensor gas detector through the cradle's serial link by sending framed text
' commands and parsing fixed-position replies, and it also sets up the detector's per-sensor
' arrays and flash memory layout. The constructor sizes every per-sensor array from SensorCmdCount
' and records the start, end and record sizes of each flash region. Every read or write method
' sets m_CommTimeOut, sends one command through MakeCmdStrAndSendCmdStr, and then reads fields
' starting at character 10 of the reply. MakeCmdStrAndSendCmdStr handles framing, checksum,
' validation and retries for all of them, and SendStrReceiveBin is the variant that expects a
' binary reply. Results come back as baser_SUCCESS, a negative protocol code, or -9 when an
' exception is caught.
Imports System.Management

Partial Public Class GX2009
    Inherits BaseDevice

    Protected m_ADValueAdd As BaseCommunication.StructureCommandResponse38

#Region "Storage Address Define"
    '0x040000 - 0x04FF7F - Gas Interval
    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType
    ''' <summary>
    ''' VB arrays are declared by their upper bound, so this holds six entries, indexes 0 to 5.
    ''' </summary>
    Private GasLists(0 To 5) As GasIntervalListDataType
    Private tmpGasLists(0 To 5) As GasIntervalListDataType
    ''' <summary>
    ''' The upper bound is inclusive, so this holds 2049 entries.
    ''' </summary>
    Private GasEvents(0 To 2048) As GasIntervalEventType
    Private TimeCount(0 To 5) As Long
    Private cntEvent As Integer
    Private curDate As DateTime

    Private mBinDumpPath As String

    Private mUnitEventCount As Long
    Private mEventCount As Long

    Protected m_BumpVer As Boolean = False

    ''' <summary>
    ''' The upper bound is inclusive, so this holds 1025 entries.
    ''' </summary>
    Private GasDatas(0 To 1024) As GasAlarmValuesType
    Private mDataCount As Long

    '0x050000 - 0x05FFFF - Gas History
    Private GasDataHist(0 To 6, 0 To 512) As GasHistoryValuesType
    Private GasDatasSnap(0 To 4) As SnapValuesType

    Protected m_BumpReminder As BaseCommunication.StructureCommandResponse4

    Protected m_BumpPeriodCheckMethod As BaseCommunication.StructureCommandResponse4


    '----------------------------------------------------------------------------
    '   所有機型同容量設定
    '----------------------------------------------------------------------------

    Public Sub New()
        ' Four sensors. SensorCmdCount sizes most arrays below and sets the channel count in every
        ' parse loop of this class.
        Me.m_SensorCount = 4
        Me.m_SensorCmdCount = 4
        Me.m_SensorDataCount = 4

        Me.m_Model = "GX-2009"

        ' An upper bound of SensorCmdCount - 1 gives exactly one slot per sensor, indexes 0 to 3,
        ' which matches the ch - 1 indexing in the parse loops.
        ReDim Me.m_Sensor(0 To Me.m_SensorCmdCount - 1)
        ReDim Me.m_Point.Read.Point(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_unit.Read.Data(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_SensorType.Read.Type(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_Ratio.Read.Data(0 To 3)
        ReDim Me.m_FullScale.Read.Data(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_name.Read.Data(0 To 3)
        ReDim Me.m_digit.Read.Data(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Read.SensorValue(0 To 3)
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.Read.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.judge(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.result(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.test(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.execDate(0 To Me.SensorCmdCount - 1)
        ' Room for 128 entries, indexes 0 to 127.
        ReDim Me.m_StationID.Read.List(0 To 127)
        ReDim Me.m_UserID.Read.List(0 To 127)
        ReDim Me.m_GasCombination.Read.Sensor(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_GasCombination.keep.Sensor(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_FirstAlarm.Read.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_FirstAlarm.Write.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_SecondAlarm.Read.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_SecondAlarm.Write.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_STELAlarm.Read.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_STELAlarm.Write.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_TWAAlarm.Read.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_TWAAlarm.Write.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Read.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Write.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_NowDensityValue.Read.SensorValue(0 To Me.SensorCmdCount - 1)
        ' Eight channels, independent of the sensor count.
        ReDim Me.m_ADValue.Read.Ch(0 To 7)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.Before(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.After(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.CalDate(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.Before(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.After(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.CalDate(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.GasName(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.Unit(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.FullScale(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.Digit(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroSuppress.Data(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Write.SensorValue(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroFollower.Read.Sensor(0 To Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroFollower.keep.Sensor(0 To Me.SensorCmdCount - 1)

        Me.m_BumpInterval.Read = -1
        Me.m_battery.Read = 1
        Me.m_BatteryErrorAlkali = 2460      '2460
        Me.m_BatteryErrorNiMH = 2460        '2460
        ' The interval region runs from 0x40000 to 0x4FF00 in 0x100 steps: 0xFF00 / 0x100 gives
        ' 255 blocks.
        Me.IntervalSectorSp = &H40000    '0x040000
        Me.IntervalSectorEp = &H4FF00    '0x04FF00
        Me.IntervalSectorSz = &H100      '0x000100

        ' The calibration region is a single 0x8000 block, because start plus size equals the end
        ' address exactly.
        Me.CalibrationSectorSp = &H70000    '0x070000
        Me.CalibrationSectorEp = &H78000    '0x078000
        Me.CalibrationSectorSz = &H8000     '0x008000

        ' (0x2B000 - 0x10000) / 0x3000 = 0x1B000 / 0x3000, which gives 9 trend sectors. The gap of
        ' 384 equals 0x180, as the trailing comment notes.
        Me.AlarmTrendSectorSp = &H10000         '0x010000
        Me.AlarmTrendSectorEp = &H2B000         '0x02B000
        Me.AlarmTrendSectorSz = &H3000          '0x003000
        Me.AlarmTrendSectorGap = 384            '0x000180

        ' The alarm head region uses the same start, end and size as the alarm trend region above.
        Me.AlarmHeadSectorSp = &H10000          '0x010000
        Me.AlarmHeadSectorEp = &H2B000          '0x02B000
        Me.AlarmHeadSectorSz = &H3000           '0x003000

        ' One 0x8000 block from 0x50000 to 0x58000. The trouble and power regions below have the
        ' same single-block shape.
        Me.EventAlarmSectorSp = &H50000     '0x050000
        Me.EventAlarmSectorEp = &H58000     '0x058000
        Me.EventAlarmSectorSz = &H8000      '0x008000

        Me.EventTroubleSectorSp = &H60000   '0x060000
        Me.EventTroubleSectorEp = &H68000   '0x068000
        Me.EventTroubleSectorSz = &H8000    '0x008000

        Me.PowerSectorSp = &H0              '0x000000
        Me.PowerSectorEp = &H8000           '0x008000
        Me.PowerSectorSz = &H8000           '0x008000

        Me.LG_POWER_SZ = 256
        Me.LG_CALIBRATION_SZ = 256
        Me.LG_ALARM_EVENT_SZ = 256
        Me.LG_TROUBLE_EVENT_SZ = 256
        Me.LG_SNAP_REC_SZ = 256
        ' A trend record is 0x4000 (16384) bytes, while every other record size here is 256.
        Me.LG_ALARM_TREND_SZ = &H4000       '0x004000
        Me.LG_ALARM_HEAD_SZ = 256
        Me.LG_ALARM_DATA_SZ = 16

        Me.LG_ALARM_RECORD = 720

        ' 0x80000 is 524288 bytes. The highest region end set above is 0x78000, which lies inside
        ' it.
        Me.FLASH_SIZE = &H80000         '0x080000
        Me.IRDA_GETN = 512
    End Sub

#End Region

    ''' <summary>
    ''' Sends one framed command and returns baser_SUCCESS, or -5 when the device answers with SUBS;
    ''' neither case is retried. Any other result is retried until g_Setting.MaxRetry attempts have
    ''' been made, and then the last code is returned and logged. chkPos is the index of the reply's
    ''' status character, and retStr holds the raw reply on return.
    ''' </summary>
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Short = 10, Optional ByVal chnl As String = "02") As Integer
        Const stn As String = "00"
        Dim cmdStr As String = ""
        Dim tryCnt As Integer
        Dim res As Integer
        Dim errStr As String = ""

        ' Frame layout: STX, station "00", channel, command, comma, subcommand, comma, data, ETX.
        ' The checksum is computed over all of that, including ETX, and is followed by the
        ' terminator endStr.
        cmdStr = STX & stn & chnl & cmd & "," & subcmd & "," & data & ETX
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr

        ' The limit test runs at the top of the loop, so at most MaxRetry sends happen. If
        ' MaxRetry is below 1, nothing is sent and res is returned at its Integer default of 0.
        tryCnt = 1
        Do
            If tryCnt > g_Setting.MaxRetry Then
                errStr = "Command " & cmd & " "

                ' -5 never reaches this text, because it is returned at once. Codes from
                ' SendCommand other than -1 fall into the COM error text.
                Select Case res
                    Case -1
                        errStr = errStr & "Timeout error"
                    Case -2
                        errStr = errStr & "Check sum error"
                    Case -3
                        errStr = errStr & "Response error"
                    Case -4
                        errStr = errStr & "Header error"
                    Case Else
                        errStr = errStr & "COM error"
                End Select

                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
                MakeCmdStrAndSendCmdStr = res
                Exit Function
            End If

            If tryCnt > 1 Then

                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & tryCnt & ") ]")

            End If

            ' The reply buffer is emptied before each attempt, so an earlier attempt's text is not
            ' carried into this one.
            retStr = ""

            g_MainForm.SetPortSignal = True
            res = Cradle.SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False

            ' A timeout is logged on every attempt it happens, in addition to the summary line
            ' written when retries run out.
            If res = -1 Then
                errStr = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
            End If

            If res = GLOBALS.baser_SUCCESS Then
                ' The length test comes first so the 8-character header comparison cannot run past
                ' a short reply.
                If retStr.Length < 10 Then
                    res = -4
                ElseIf retStr.Substring(0, 1) <> STX Then
                    res = -4

                ElseIf retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then
                    res = -4
                End If
            End If

            If res = GLOBALS.baser_SUCCESS Then
                ' The checksum is checked only after the header has passed.
                If ChechSum(retStr) = False Then
                    res = -2
                End If
            End If

            If res = GLOBALS.baser_SUCCESS Then
                ' The status character sits at chkPos, index 10 by default. NACK becomes -3, and
                ' SUBS becomes -5, which ends the call at once below.
                If retStr.Substring(chkPos, 1) = NACK Then
                    res = -3
                End If

                If retStr.Substring(chkPos, 1) = SUBS Then
                    res = -5
                End If
            End If

            If tryCnt > 1 Or res <> GLOBALS.baser_SUCCESS Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & tryCnt & ") -> " & res & " ]")
            End If


            If res = GLOBALS.baser_SUCCESS Or res = -5 Then
                MakeCmdStrAndSendCmdStr = res
                Exit Function
            Else

                ' The retry frame carries NAK in place of the data only for negative codes other
                ' than -1, -3 and -4. For example, -2 gives Not(False OrElse False) = True, so a
                ' NAK frame is sent. -1, -3 and -4 resend the original data.
                If ((Not (res >= 0 OrElse res = -1)) And (res <> -3) And (res <> -4)) Then
                    cmdStr = STX & stn & chnl & cmd & "," & subcmd & "," & NAK & ETX
                    cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
                Else
                    cmdStr = STX & stn & chnl & cmd & "," & subcmd & "," & data & ETX
                    cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
                End If

            End If
            tryCnt += 1
        Loop
    End Function

    ''' <summary>
    ''' Follows the same retry loop as MakeCmdStrAndSendCmdStr, but the reply goes into a byte array
    ''' and bytelen is passed straight to Cradle.SendCommand. Success depends only on SendCommand's
    ''' result, with no header, checksum or status checks, and the channel is always "02".
    ''' </summary>
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        Const stn As String = "00"
        Const chnl As String = "02"
        Dim cmdStr As String = ""
        Dim tryCnt As Integer
        Dim res As Integer
        Dim errStr As String = ""


        cmdStr = STX & stn & chnl & cmd & "," & subcmd & "," & data & ETX
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr

        tryCnt = 1
        Do
            If tryCnt > g_Setting.MaxRetry Then
                errStr = "Command " & cmd & " "

                Select Case res
                    Case -1
                        errStr = errStr & "Timeout error"
                    Case -2
                        errStr = errStr & "Check sum error"
                    Case -3
                        errStr = errStr & "Response error"
                    Case -4
                        errStr = errStr & "Header error"
                    Case Else
                        errStr = errStr & "COM error"
                End Select

                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
                SendStrReceiveBin = res
                Exit Function
            End If

            If tryCnt > 1 Then

                g_MainForm.WriteLogList(2, "#" & chnl & " [ " & cmd & " " & subcmd & " (" & tryCnt & ") ]")

            End If


            g_MainForm.SetPortSignal = True
            res = Cradle.SendCommand(cmdStr, retBin, bytelen)
            g_MainForm.SetPortSignal = False

            If res = -1 Then
                errStr = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, errStr)
            End If


            If tryCnt > 1 Or res <> GLOBALS.baser_SUCCESS Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & tryCnt & ") -> " & res & " ]")
            End If


            If res = GLOBALS.baser_SUCCESS Then
                SendStrReceiveBin = res
                Exit Function

            Else

                ' This rebuilds exactly the frame made before the loop, so every retry resends the
                ' original data.
                cmdStr = STX & stn & chnl & cmd & "," & subcmd & "," & data & ETX
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr

            End If
            tryCnt += 1
        Loop


    End Function

    ''' <summary>
    ''' Recomputes the checksum of a reply and compares it with the two characters the reply
    ''' carries.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim tmpStr As String
        Dim sum As String

        ' InStr is 1-based, so its result used as a length includes ETX itself. For example, ETX
        ' at index 14 gives InStr 15, and Substring(0, 15) covers indexes 0 to 14. This matches
        ' the span summed when the frame was sent.
        tmpStr = cmdStr.Substring(0, InStr(cmdStr, ETX))
        ' The checksum is read from the two characters just before the last one, so the reply must
        ' end with exactly one terminator character. For a 20-character reply, indexes 17 and 18
        ' are compared.
        sum = cmdStr.Substring(cmdStr.Length - 3, 2)

        If CalculateSum(tmpStr) = sum Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "----- Drift Control -----"
    ''' <summary>
    ''' Reads the stored zero value of each sensor. The reply holds one 9-character slot per sensor
    ''' starting at index 10, and each slot begins with a 4-digit hex value.
    ''' </summary>
    Public Overrides Function ZeroCalibrationRead() As Integer
        Dim res As Integer
        Dim tmpStr As String
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String
        Dim ch As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.SZ
            subCmd = CMD_READ
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If

            For ch = 1 To Me.SensorCmdCount

                ' Sensor 3 reads indexes 28 to 31 (10 + 2 * 9). A value of "00A0" is stored as
                ' 160, and "****" marks a sensor with no value and is stored as -1.
                tmpStr = retData.Substring(10 + (ch - 1) * 9, 4).Trim
                If tmpStr = "****" Then
                    Me.m_ZeroCalibration.Read.SensorValue(ch - 1) = -1
                Else
                    Me.m_ZeroCalibration.Read.SensorValue(ch - 1) = CInt("&H" & tmpStr)
                End If


            Next


            Return GLOBALS.baser_SUCCESS
        Catch ex As Exception

            ' A reply too short for the slots makes Substring throw, which is reported here as -9.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the write subcommand with empty data. Success only means the reply passed the framing
    ''' checks; nothing is parsed.
    ''' </summary>
    Public Overrides Function ZeroCalibrationWrite() As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.SZ
            subCmd = CMD_WRITE
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads one status character per sensor, starting at index 10.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String
        Dim ch As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.SZ
            subCmd = CMD_CHECK
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If

            For ch = 1 To Me.SensorCmdCount

                ' The mapping is inverted: "1" stores 0 and "0" stores 1. Any other character
                ' leaves the earlier value in place. For example, "1010" gives sensors 1 and 3 the
                ' value 0, and sensors 2 and 4 the value 1.
                If retData.Substring(10 + (ch - 1), 1) = "1" Then
                    Me.m_ZeroCalibration.Write.SensorIsOK(ch - 1) = 0
                ElseIf retData.Substring(10 + (ch - 1), 1) = "0" Then
                    Me.m_ZeroCalibration.Write.SensorIsOK(ch - 1) = 1
                End If
            Next


            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

#End Region

#Region "----- Gas Calibration -----"
    ''' <summary>
    ''' Reads span values using the same 9-character slot layout as ZeroCalibrationRead.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String
        Dim ch As Integer
        Dim tmpStr As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.S1
            subCmd = CMD_READ
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If


            ' If index 10 holds ACK, no values are parsed and SensorValue keeps its earlier
            ' contents, yet success is still returned.
            If retData.Substring(10, 1) <> ACK Then

                For ch = 1 To Me.SensorCmdCount

                    tmpStr = retData.Substring(10 + (ch - 1) * 9, 4).Trim
                    If tmpStr = "****" Then
                        Me.m_GasCalibration.Read.SensorValue(ch - 1) = -1
                    Else
                        Me.m_GasCalibration.Read.SensorValue(ch - 1) = CInt("&H" & tmpStr)
                    End If


                Next

            End If

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' isExec needs at least SensorCmdCount entries. A shorter array throws inside the loop and the
    ''' method returns -9 before anything is sent.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String
        Dim ch As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.S1
            subCmd = CMD_WRITE
            data = ""

            retData = ""


            For ch = 0 To Me.SensorCmdCount - 1
                ' The data field gets one character per sensor, in sensor order.
                data = data & g_ClsStringHandler.Bool2OneZero(isExec(ch))
            Next

            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If

            ' The reply is decoded with the same inverted 1/0 mapping as ZeroCalibrationCheck.
            For ch = 1 To Me.SensorCmdCount

                If retData.Substring(10 + (ch - 1), 1) = "1" Then
                    Me.m_GasCalibration.Write.SensorIsOK(ch - 1) = 0
                ElseIf retData.Substring(10 + (ch - 1), 1) = "0" Then
                    Me.m_GasCalibration.Write.SensorIsOK(ch - 1) = 1
                End If
            Next

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Public Overrides Function GasCalibrationCheck() As Integer

    End Function
#End Region

    ''' <summary>
    ''' Reads the 20-character serial number field at index 10 of the reply.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String

        Try
            ' Cleared first, so a failed or aborted read leaves Nothing instead of an older
            ' number.
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = Condition.IN
            subCmd = CMD_READ
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If

            If retData.Substring(10, 20).Trim = "" Then
                ' A field that is all blanks is shown as twenty dashes.
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retData.Substring(10, 20)
            End If

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the serial number and checks that the device echoes it back. PadRight only lengthens
    ''' the value, so input longer than 20 characters is sent and compared in full.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String
        Dim tmpTryCount As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = Condition.IN
            subCmd = CMD_WRITE
            data = sno.PadRight(20)

            retData = ""
            tmpTryCount = 1
            ' Each pass is a full MakeCmdStrAndSendCmdStr call with its own retries. A mismatched
            ' echo causes a resend, up to MaxRetry + 1 passes, and then -5 is returned. With
            ' MaxRetry 3, the fourth mismatch returns -5.
            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

                If res <> GLOBALS.baser_SUCCESS Then
                    Return res
                End If

                '─── 確認讀/寫數字是否相同
                If data = retData.Substring(10, data.Length) Then
                    Exit Do
                End If

                If tmpTryCount > g_Setting.MaxRetry Then
                    Return -5
                Else
                    tmpTryCount += 1
                End If

            Loop
            ' The cached value is taken from the device's echo, so it matches the device without a
            ' separate read.
            Me.m_SerialNumber.Read = retData.Substring(10, 20)

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the 20 characters at index 10 as they are, with no placeholder for a blank field.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String

        Try
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.HN
            subCmd = CMD_READ
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If


            m_ManufactureNumber.Read = retData.Substring(10, 20)


            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Uses the same echo-and-verify loop as SerialNumberWrite, including the -5 result after
    ''' MaxRetry + 1 mismatches.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String
        Dim tmpTryCount As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.HN
            subCmd = CMD_WRITE
            data = sno.PadRight(20)

            retData = ""
            tmpTryCount = 1
            Do
                res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

                If res <> GLOBALS.baser_SUCCESS Then
                    Return res
                End If

                '─── 確認讀/寫數字是否相同
                If data = retData.Substring(10, data.Length) Then
                    Exit Do
                End If

                If tmpTryCount > g_Setting.MaxRetry Then
                    Return -5
                Else
                    tmpTryCount += 1
                End If

            Loop
            Me.m_ManufactureNumber.Read = retData.Substring(10, 20)

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

#Region " ----- Station -----"
    ''' <summary>
    ''' Reads the 16-character station field at index 10. Unlike most methods here, it logs the
    ''' exception message and stack trace before returning -9.
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.XS
            subCmd = CMD_READ
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If
            Me.m_Station = retData.Substring(10, 16)

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overloads Function StationIDRead(ByVal current As Boolean) As Integer

    End Function

    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer

    End Function

    ''' <summary>
    ''' Pads the station to 16 characters with spaces and caches the 16 characters the device
    ''' echoes. There is no verify loop, and longer input is sent without truncation.
    ''' </summary>
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.XS
            subCmd = CMD_WRITE
            data = Station.PadRight(16, " "c)

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If

            Me.m_Station = retData.Substring(10, 16)

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Stores the 16 characters at index 10 of the reply in m_User.
    ''' </summary>
    Public Overrides Function UserIDRead() As Integer
        Dim res As Integer
        Dim cmd As String
        Dim subCmd As String
        Dim data As String
        Dim retData As String

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd = GasSensor.XZ
            subCmd = CMD_READ
            data = ""

            retData = ""
            res = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retData)

            If res <> GLOBALS.baser_SUCCESS Then
                Return res
            End If

            Me.m_User = retData.Substring(10, 16)

            Return GLOBALS.baser_SUCCESS

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Public Overloads Function UserIDRead(ByVal current As Boolean) As Integer

    End Function

    Public Overrides Function UserIDWrite(ByVal lst() As String) As Integer

    End Function
End Class
