' Drives an EAGLE2 device through the serial cradle using framed ASCII commands. Each frame is
' STX, station "00", receiver "02", command, subcommand and comma-separated data, then ETX, a
' CalculateSum checksum and a terminator. The constructor sizes the per-sensor arrays inherited
' from BaseDevice and sets the flash region layout. Each read and write override sends one frame
' through MakeCmdStrAndSendCmdStr, which retries, checks the reply's header, checksum and
' acknowledge character, and returns an error code. The override then parses one-character fields
' at a two-character stride from offset 10. The write overrides resend until the device echoes the
' same data, then refresh the cached Read arrays from that echo.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

    Private GasBase, tmpGasBase As GasIntervalBaseInfoType
    ''' <summary>
    ''' These are upper bounds, not lengths. GasLists and tmpGasLists hold six entries (0–5),
    ''' TimeCount six, GasEvents 2049, GasDatas 1025, and GasDataHist 7 by 513.
    ''' </summary>
    Private GasLists(5), tmpGasLists(5) As GasIntervalListDataType
    Private GasEvents(2048) As GasIntervalEventType
    Private TimeCount(5) As Long
    Private cntEvent As Integer
    Private curDate As DateTime

    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private mEventCount As Long

    Private GasDatas(1024) As GasAlarmValuesType
    Private mDataCount As Long
    Private GasDataHist(6, 512) As GasHistoryValuesType
    'IRの自動更新情報
    Protected m_InertOnoff As BaseCommunication.StructureCommandResponse4
    Protected m_Inert1st As Single
    Protected m_Inert2nd As Single
    Protected m_isCATOther As Short

    ''' <summary>
    ''' m_SensorCmdCount (7) is one more than m_SensorCount (6). Arrays ReDim'd to SensorCmdCount -
    ''' 1 below get one slot per command field, the same count that the parse loops in this file
    ''' walk.
    ''' </summary>
    Public Sub New()
        Me.m_SensorCount = 6
        Me.m_SensorCmdCount = 7
        Me.m_SensorDataCount = 6
        Me.m_Model = "EAGLE2"

        ReDim m_Sensor(m_SensorCmdCount - 1)
        ReDim m_Point.Read.Point(SensorCmdCount - 1)

        ReDim m_unit.Read.Data(SensorCmdCount - 1)
        ReDim m_SensorType.Read.Type(SensorCmdCount - 1)
        ' Some arrays use fixed upper bounds instead of the sensor counts (m_Ratio 4, m_name 8,
        ' zero-calibration readings 8, ADValue 25), so changing the counts does not resize them.
        ReDim m_Ratio.Read.Data(4)
        ReDim m_FullScale.Read.Data(SensorCmdCount - 1)

        ReDim m_name.Read.Data(8)
        ReDim m_digit.Read.Data(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Read.SensorValue(8)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_GasCalibration.Read.SensorValue(SensorCmdCount - 1)  'IRがDATA_SENSOR_COUNT ＋１増やされた
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_StationID.Read.List(127)
        ReDim m_UserID.Read.List(31)

        ReDim m_GasCombination.Read.Sensor(SensorCmdCount - 1)
        ReDim m_GasCombination.keep.Sensor(SensorCmdCount - 1)
        ReDim m_FirstAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_FirstAlarm.Write.SensorValue(SensorCmdCount - 1)
        ReDim m_SecondAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_SecondAlarm.Write.SensorValue(SensorCmdCount - 1)
        ReDim m_STELAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_STELAlarm.Write.SensorValue(SensorCmdCount - 1)
        ReDim m_TWAAlarm.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_TWAAlarm.Write.SensorValue(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Write.SensorValue(SensorCmdCount - 1)
        ReDim m_NowDensityValue.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_ADValue.Read.Ch(25)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.Before(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.After(SensorCmdCount - 1)
        ReDim m_LastCalibration.Read.CalDate(SensorCmdCount - 1)
        ReDim m_LastBump.Read.Before(SensorCmdCount - 1)
        ReDim m_LastBump.Read.After(SensorCmdCount - 1)
        ReDim m_LastBump.Read.CalDate(SensorCmdCount - 1)

        ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
        ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)
        ReDim m_ZeroSuppress.Data(SensorCmdCount - 1)
        ReDim m_AutoCALDensity.Write.SensorValue(SensorCmdCount - 1)
        ReDim m_ZeroFollower.Read.Sensor(SensorCmdCount - 1)
        ReDim m_ZeroFollower.keep.Sensor(SensorCmdCount - 1)
        ReDim m_MEZeroSpan.Data(4)

        ReDim m_UserConv.Read(4)
        ReDim m_PreDefConv.Read(29)
        ReDim m_ConvInfo.Read(34)
        ReDim m_PIDtable.Read(16)
        ' Each of the 17 PID table rows (upper bound 16) needs its own two-element arrays (upper
        ' bound 1) for every per-row field. The row's arrays must exist before any element is
        ' assigned.
        For id As Integer = 0 To m_PIDtable.Read.Length - 1
            ReDim m_PIDtable.Read(id).Point(1)
            ReDim m_PIDtable.Read(id).FullScale(1)
            ReDim m_PIDtable.Read(id).Unit(1)
            ReDim m_PIDtable.Read(id).Digit(1)
            ReDim m_PIDtable.Read(id).Warn(1)
            ReDim m_PIDtable.Read(id).Alarm(1)
            ReDim m_PIDtable.Read(id).Stel(1)
            ReDim m_PIDtable.Read(id).Twa(1)
            ReDim m_PIDtable.Read(id).AutoCal(1)
            ReDim m_PIDtable.Read(id).Factor(1)
        Next

        ' IR auto-range starts at 0, and its per-range tables have four entries each (upper bound
        ' 3).
        Me.m_IRAutoRange.Read.AutoRange = 0
        ReDim m_IRAutoRange.Read.changeDenst(3)
        ReDim m_IRAutoRange.Read.IR_HiFullScale(3)
        ReDim m_IRAutoRange.Read.IR_HiPoint(3)
        ReDim m_IRAutoRange.Read.IR_HiUnit(3)
        ReDim m_IRAutoRange.Read.SubAutoRange(3)
        ReDim m_IRAutoRange.Read.PIDLowRange(3)

        ReDim m_LongName.Read.Data(6)
        ReDim m_CATAlarm.Read.SensorValue(4)

        Me.m_FlowError = 1650
        Me.m_BatteryErrorAlkali = 1740
        Me.m_BatteryErrorNiMH = 1840

        ' Each flash region is a start address, an end address and an erase unit. The interval
        ' region runs from &H0 to &H2E0000 in &H10000 (64 KiB) units, which is &H2E = 46 units.
        ' The regions that follow sit above it.
        Me.IntervalSectorSp = &H0
        Me.IntervalSectorEp = &H2E0000
        Me.IntervalSectorSz = &H10000

        Me.CalibrationSectorSp = &H2F0000
        Me.CalibrationSectorEp = &H300000
        Me.CalibrationSectorSz = &H10000

        ' Alarm trend and alarm header are given the same range, &H310000 to &H3A0000. The trend
        ' area also carries a gap value of &H6980.
        Me.AlarmTrendSectorSp = &H310000
        Me.AlarmTrendSectorEp = &H3A0000
        Me.AlarmTrendSectorSz = &H10000
        Me.AlarmTrendSectorGap = &H6980

        Me.AlarmHeadSectorSp = &H310000
        Me.AlarmHeadSectorEp = &H3A0000
        Me.AlarmHeadSectorSz = &H10000

        Me.EventAlarmSectorSp = &H3B0000
        Me.EventAlarmSectorEp = &H3C0000
        Me.EventAlarmSectorSz = &H10000

        Me.EventTroubleSectorSp = &H3D0000
        Me.EventTroubleSectorEp = &H3E0000
        Me.EventTroubleSectorSz = &H10000

        ' The work and power areas use smaller &H2000 (8 KiB) units near the top of the 4 MiB
        ' flash. The alarm work area has an extra address, ESp, at &H3FC000.
        Me.AlarmWorkSectorSp = &H3F4000
        Me.AlarmWorkSectorEp = &H3F6000
        Me.AlarmWorkSectorESp = &H3FC000
        Me.AlarmWorkSectorSz = &H2000

        Me.PowerSectorSp = &H3F8000
        Me.PowerSectorEp = &H3FA000
        Me.PowerSectorSz = &H2000

        ' Record sizes within those regions. LG_ALARM_TREND_SZ equals LG_ALARM_RECORD times
        ' LG_ALARM_DATA_SZ: &H2D0 * &H10 = &H2D00, that is 720 * 16 = 11520 bytes. LG_SNAP_REC_SZ
        ' is zero.
        Me.LG_POWER_SZ = &H10
        Me.LG_CALIBRATION_SZ = &H100
        Me.LG_ALARM_EVENT_SZ = &H100
        Me.LG_TROUBLE_EVENT_SZ = &H100
        Me.LG_SNAP_REC_SZ = &H0
        Me.LG_ALARM_TREND_SZ = &H2D00
        Me.LG_ALARM_HEAD_SZ = &H200
        Me.LG_ALARM_DATA_SZ = &H10
        Me.LG_ALARM_RECORD = &H2D0
        Me.FLASH_SIZE = 4 * 1024 * 1024
        Me.IRDA_GETN = 1024

        Me.m_BumpFunc.Read = 0

    End Sub
    'Eagle2用(1.5ドットスタート)
    'ステートマシン。ここでは完全な制御を行う。
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, _
                                        ByVal data As String, ByVal endStr As String, _
                                        ByRef retStr As String, _
                                        Optional ByVal chkPos As Int16 = 10) As Integer
        ' The addresses are fixed. With a two-letter command, the first eight characters of the
        ' frame are STX, "00", "02", the command and a comma, and the reply must echo exactly
        ' these.
        Dim StationAddress As String = "00"
        Dim RecvAddress As String = "02"
        Dim sndData As String
        Dim i As Integer
        Dim ret As Integer 'Cradle.SendCommandの戻り値を取る。
        Dim msg As String

        sndData = Chr(&H2) & StationAddress & RecvAddress & cmd & "," & subcmd & "," & data & Chr(&H3)
        ' The checksum covers STX through ETX inclusive, and endStr follows outside it. ChechSum
        ' checks replies over the same span.
        sndData = sndData & CalculateSum(sndData) & endStr
        i = 1
        ' The attempt counter i starts at 1, and the limit test runs before each send, so at most
        ' MaxRetry sends happen. The last attempt's error is logged and returned. Example: with
        ' MaxRetry 3, attempts 1–3 send, and the fourth pass returns the third attempt's code.
        Do
            If i > g_Setting.MaxRetry Then
                msg = "Command " & cmd & " "
                Select Case ret
                    Case -1 : msg = msg & "Timeout error"
                    Case -2 : msg = msg & "Check sum error"
                    Case -3 : msg = msg & "Response error"
                    Case -4 : msg = msg & "Header error"
                    Case Else : msg = msg & "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, msg)
                Return ret
            ElseIf i > 1 Then
                g_MainForm.WriteLogList(
                2,
                "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]"
                )
            End If
            ' Clearing retStr keeps an earlier reply from being checked after a failed attempt.
            retStr = ""

            g_MainForm.SetPortSignal = True
            ret = Cradle.SendCommand(sndData, retStr)
            g_MainForm.SetPortSignal = False


            If ret = -1 Then
                msg = "Command " & cmd & " " & "Timeout error" & " in " & Cradle.CommPort
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, msg)
            End If
            ' These checks run only after a successful exchange, and each is gated on ret still
            ' being 0. The length test therefore guards the Substring calls after it. Any mismatch
            ' in length, leading STX or the echoed eight-character header becomes -4.
            If ret = 0 Then   'OK
                If retStr.Length < 10 Then ret = -4
                If ret = 0 AndAlso retStr.Substring(0, 1) <> Chr(&H2) Then ret = -4
                If ret = 0 AndAlso retStr.Substring(0, 8) <> sndData.Substring(0, 8) Then ret = -4
            End If
            If ret = 0 Then
                If Not ChechSum(retStr) Then
                    ret = -2
                End If
            End If
            If ret = 0 Then
                ' With the default chkPos of 10, this is the first data character, just after STX,
                ' "00", "02", the command, the comma, the subcommand and a comma. Character code
                ' 21 (NAK) turns the result into -3, and code 26 turns it into -5.
                If retStr.Substring(chkPos, 1) = Chr(21) Then ret = -3
                If retStr.Substring(chkPos, 1) = Chr(26) Then ret = -5
            End If
            If i > 1 Or Not ret = 0 Then
                g_MainForm.WriteLogList(
                2,
                "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & ret & " ]"
                )
            End If
            ' -5 returns at once without a retry, like success. The callers in this file return on
            ' any nonzero code, so -5 reaches them as a failure.
            If ret = 0 Or ret = -5 Then
                Return ret
            ElseIf (ret < 0 AndAlso ret <> -1) And _
                ret <> -3 And ret <> -4 Then
                '再生成
                sndData = Chr(&H2) & StationAddress & RecvAddress & cmd & "," & subcmd & "," & Chr(&H15) & Chr(&H3)
                sndData = sndData & CalculateSum(sndData) & endStr
            Else
                '再生成
                sndData = Chr(&H2) & StationAddress & RecvAddress & cmd & "," & subcmd & "," & data & Chr(&H3)
                sndData = sndData & CalculateSum(sndData) & endStr
            End If
            i += 1
        Loop
    End Function

    ''' <summary>
    ''' Binary-reply variant. It has the same frame, retry limit and logging, but Cradle.SendCommand
    ''' fills retBin and is given bytelen bytes to expect. No header, checksum or NAK check is made
    ''' here, and every nonzero result resends the unchanged frame.
    ''' </summary>
    Private Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, _
                        ByVal data As String, ByVal endStr As String, _
                        ByRef retBin() As Byte, _
                        ByVal bytelen As Integer) As Integer
        Dim StationAddress As String = "00"
        Dim RecvAddress As String = "02"
        Dim sndData As String
        Dim i As Integer
        Dim ret As Integer 'Cradle.SendCommandの戻り値を取る。
        Dim msg As String

        sndData = Chr(&H2) & StationAddress & RecvAddress & cmd & "," & subcmd & "," & data & Chr(&H3)
        sndData = sndData & CalculateSum(sndData) & endStr

        i = 1
        Do
            If i > g_Setting.MaxRetry Then
                msg = "Command " & cmd & " "
                Select Case ret
                    Case -1 : msg = msg & "Timeout error"
                    Case -2 : msg = msg & "Check sum error"
                    Case -3 : msg = msg & "Response error"
                    Case -4 : msg = msg & "Header error"
                    Case Else : msg = msg & "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, msg)

                Return ret
            ElseIf i > 1 Then
                g_MainForm.WriteLogList(
                2,
                "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]"
                )
            End If


            g_MainForm.SetPortSignal = True
            ret = Cradle.SendCommand(sndData, retBin, bytelen)
            g_MainForm.SetPortSignal = False
            If ret = -1 Then
                msg = "Command " & cmd & " " & "Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, msg)
            End If
            If i > 1 Or Not ret = 0 Then
                g_MainForm.WriteLogList(
                2,
                "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & ret & " ]"
                )
            End If
            If ret = 0 Then
                Return ret
            Else
                '再生成
                sndData = Chr(&H2) & StationAddress & RecvAddress & cmd & "," & subcmd & "," & data & Chr(&H3)
                sndData = sndData & CalculateSum(sndData) & endStr
            End If
            i += 1
        Loop
    End Function

    ''' <summary>
    ''' Recomputes the sum over the reply up to and including the first ETX. InStr is 1-based, so
    ''' its result is the length of that prefix. The sum is compared with the two characters before
    ''' the last one, so the reply must end with a two-character sum and then a single terminator
    ''' character.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim sendData As String
        Dim chkSum As String

        sendData = cmdStr.Substring(0, InStr(cmdStr, Chr(&H3)))
        chkSum = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(sendData) = chkSum Then
            ChechSum = True
        Else
            ChechSum = False
        End If
    End Function


    Public Overrides Function GasSensorTypeRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "IT"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer
            Dim i As Integer
            Dim wk As String

            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, MES_EOT, retStr)
            If ret <> 0 Then
                Return ret
            End If

            ' Field i (1–7) is one character at offset 10 + 2(i − 1), that is 10, 12, …, 22, with
            ' commas between. A hex digit is stored as its value ("A" becomes 10), and "@" is
            ' stored as 16. A non-hex character makes CInt throw, and the method returns
            ' CmdUnknowError.
            For i = 1 To Me.SensorCmdCount
                wk = retStr.Substring(10 + ((i - 1) * 2), 1)
                If wk <> "@" Then
                    Me.m_SensorType.Read.Type(i - 1) = CInt("&H" & wk)
                Else
                    Me.m_SensorType.Read.Type(i - 1) = 16
                End If
            Next i

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' 旧タイプ(Model No 1.1/1.2)
    ''' </summary>
    Public Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "IT"
            Dim subcmd As String = "W"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim keepData As String = ""
            Dim ret As Integer
            Dim i As Integer

            Dim delim As String = ""
            ' A value of 16 is sent as "@", and any other value as Hex. Inputs must be 0–15 or 16
            ' so every field stays one character wide for the fixed-stride echo parse. Example:
            ' {1, 2, 16, …} is sent as "1,2,@,…".
            For i = 0 To SensorCmdCount - 1
                If sensorValue(i) = 16 Then
                    data &= delim & "@"
                Else
                    data &= delim & Hex(sensorValue(i))
                End If
                delim = ","
            Next
            i = 1
            ' The device echoes the data it stored, and the loop resends until the echo from
            ' offset 10 equals data. The limit test follows the comparison, so MaxRetry 3 allows
            ' four sends before SetCommandWriteError. A transport failure on any send returns at
            ' once.
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, MES_EOT, retStr)
                If ret <> 0 Then
                    Return ret
                End If
                If data = retStr.Substring(10, data.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                i += 1
            Loop

            ' The cache is refreshed from the echoed reply, not from sensorValue, so it holds what
            ' the device reported.
            For i = 1 To Me.SensorCmdCount
                keepData = retStr.Substring(10 + ((i - 1) * 2), 1)
                If keepData <> "@" Then
                    Me.m_SensorType.Read.Type(i - 1) = CInt("&H" & keepData)
                Else
                    Me.m_SensorType.Read.Type(i - 1) = 16
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function GasPointRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "GP"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer
            Dim i As Integer
            Dim wk As String

            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, MES_EOT, retStr)
            If ret <> 0 Then
                Return ret
            End If
            ' Same stride as the sensor-type read, but there is no "@" case. A "@" field makes
            ' CInt throw, and the method returns CmdUnknowError.
            For i = 1 To Me.SensorCmdCount
                wk = retStr.Substring(10 + ((i - 1) * 2), 1)
                Me.m_Point.Read.Point(i - 1) = CInt("&H" & wk)
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' 旧タイプ(Model No 1.1/1.2)
    ''' </summary>
    Public Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "GP"
            Dim subcmd As String = "W"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim keepData As String = ""
            Dim ret As Integer
            Dim i As Integer
            Dim wk As String

            Dim delim As String = ""
            ' Values are sent through Hex only, so 16 would become "10" and shift every later
            ' field. Inputs must therefore be 0–15.
            For i = 0 To SensorCmdCount - 1
                data &= delim & Hex(sensorValue(i))
                delim = ","
            Next
            i = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, MES_EOT, retStr)
                If ret <> 0 Then
                    Return ret
                End If
                ' Same echo comparison and retry limit as GasSensorTypeWrite.
                If data = retStr.Substring(10, data.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                i += 1
            Loop

            ' m_Point is refreshed from the echo with the same parse as GasPointRead.
            For i = 1 To Me.SensorCmdCount
                wk = retStr.Substring(10 + ((i - 1) * 2), 1)
                Me.m_Point.Read.Point(i - 1) = CInt("&H" & wk)
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function ZeroSuppressRead() As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "US"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim ret As Integer
            Dim i As Integer
            Dim wk As String

            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, MES_EOT, retStr)
            If ret <> 0 Then
                Return ret
            End If
            For i = 1 To Me.SensorCmdCount
                ' "@" maps to 16 as in the sensor-type read. Other characters must be hex digits.
                wk = retStr.Substring(10 + ((i - 1) * 2), 1).Trim
                If wk = "@" Then
                    Me.m_ZeroSuppress.Data(i - 1) = 16
                Else
                    Me.m_ZeroSuppress.Data(i - 1) = CInt("&H" & wk)
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "US"
            Dim subcmd As String = "W"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim keepData As String = ""
            Dim ret As Integer
            Dim i As Integer

            Dim delim As String = ""
            ' Values are written as one hex digit, with 16 sent as "@", matching how they are read
            ' back, so the 2-character stride holds.
            data &= delim & If(sensorValue(0) = 16, "@", Hex(sensorValue(0)))
            delim = ","
            ' sensorValue(1) is never sent, because the second field is always "@". After the echo
            ' parse, m_ZeroSuppress.Data(1) is therefore 16 whatever the caller passed.
            data &= delim & "@"  'comb=?  0=no 1=com 2=diff 3=ratio
            For i = 2 To SensorCmdCount - 1
                data &= delim & If(sensorValue(i) = 16, "@", Hex(sensorValue(i)))
            Next
            i = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, MES_EOT, retStr)
                If ret <> 0 Then
                    Return ret
                End If
                ' The same echo loop as the other writes: MaxRetry + 1 sends at most before
                ' SetCommandWriteError.
                If data = retStr.Substring(10, data.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                i += 1
            Loop
            ' The cache is refreshed from the echo, mapping "@" to 16, so it matches what
            ' ZeroSuppressRead would return.
            For i = 1 To Me.SensorCmdCount
                keepData = retStr.Substring(10 + ((i - 1) * 2), 1).Trim
                If keepData = "@" Then
                    Me.m_ZeroSuppress.Data(i - 1) = 16
                Else
                    Me.m_ZeroSuppress.Data(i - 1) = CInt("&H" & keepData)
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

End Class
