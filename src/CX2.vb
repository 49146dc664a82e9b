' Drives a two-sensor gas detector over the cradle's serial link: it builds framed text commands,
' sends them with retries, checks the replies and stores the parsed per-sensor values in the
' inherited Read and Write structures. MakeCmdStrAndSendCmdStr is the shared transport for text
' replies, and SendStrReceiveBin is the transport for fixed-length binary replies. Every alarm and
' density method sets the communication timeout, calls MakeCmdStrAndSendCmdStr, and then decodes
' four-character fields that start at reply offset 10. Each write method sends the formatted
' values and repeats the exchange until the device echoes the same data, then refreshes the
' matching Read array from that echo. The constructor must run first, because it fixes the sensor
' counts and sizes the arrays that the parsers index.
Imports DockingE2.General
Partial Public Class CX2
    Inherits BaseDevice

    '制御用変数

    'Read SeqxCount
    Protected SeqCount As Integer


    ''' <summary>
    ''' 90 * 4 = 360. The constructor copies this value into LG_ALARM_RECORD as the alarm record
    ''' limit.
    ''' </summary>
    Protected Const LimitDataNumber As Integer = 90 * 4
    Protected Const ALARM_INTERVAL As Integer = 5
    Protected Const AlarmTrendLine As Integer = 181
    Protected m_ADValueAdd As StructureCommandResponse38


    '何分割して管理するかの分割数
    '1. baseInfo Read  5分割
    '2. Lists Read 60分割

    'BaseInfo 用変数 各センサごとの持ち時間
    Dim GasBase, tmpGasBase As GasIntervalBaseInfoType

    'Lists 継続ポイント
    Dim GasLists(2), tmpGasLists(2) As GasIntervalListDataType
    ''' <summary>
    ''' In VB an array bound is the last index, so this holds 2049 events (0..2048), and
    ''' GasLists(2), tmpGasLists(2) and TimeCount(2) each hold three entries.
    ''' </summary>
    Dim GasEvents(2048) As GasIntervalEventType 'イベント 128(max128 cx2の場合
    Dim TimeCount(2) As Long
    Dim cntEvent As Integer

    'BINファイル名生成用変数
    Private curDate As Date
    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private mEventCount As Long

    'Read Sample Call More point
    Protected m_BumpVer As Boolean = False
    ''' <summary>
    ''' GasDatas holds 1025 entries (0..1024), GasDataHist is a 3 x 513 grid and GasDatasSnap holds
    ''' three entries, all independent of the two-sensor count set in the constructor.
    ''' </summary>
    Dim GasDatas(1024) As GasAlarmValuesType
    Dim mDataCount As Long
    Dim GasDataHist(2, 512) As GasHistoryValuesType 'CX2 3point
    Dim GasDatasSnap(2) As SnapValuesType

    Protected m_ColdType As StructureCommandResponse4             'Alarm Pattern 2
    Protected m_AlarmPattern2 As StructureCommandResponse4             'Alarm Pattern 2
    Protected m_Vibration As StructureCommandResponse4            'Vibration Alarm
    Protected m_DispWarmUpTime As StructureCommandResponse4       'Warm Up Time(char)
    Protected m_WarmUpTime As StructureCommandResponse4           'Warm Up Time (int)

    ''' <summary>
    ''' Sets the model to two sensors for counting, commands and data. It then sizes the per-sensor
    ''' arrays with upper bound SensorCmdCount - 1 (= 1, two elements), so the parsers' index i - 1
    ''' stays in range. A few arrays use fixed bounds instead: Ratio and name use 1, ZeroCalibration
    ''' readings use 2, AD channels use 7 (eight entries), and the station and user lists use 127
    ''' (128 entries).
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.m_SensorCount = 2
        Me.m_SensorCmdCount = 2
        Me.m_SensorDataCount = 2
        Me.m_Model = "CX-2"

        ' These ReDims read SensorCmdCount, so they have to stay after the count assignments
        ' above.
        ReDim Me.m_Sensor(Me.m_SensorCmdCount - 1)
        ReDim Me.m_Point.Read.Point(SensorCmdCount - 1)
        ReDim Me.m_unit.Read.Data(SensorCmdCount - 1)
        ReDim Me.m_SensorType.Read.Type(Me.SensorCmdCount - 1)
        ReDim Me.m_Ratio.Read.Data(1)
        ReDim Me.m_FullScale.Read.Data(Me.SensorCmdCount - 1)
        ReDim Me.m_name.Read.Data(1)
        ReDim Me.m_digit.Read.Data(Me.SensorCmdCount - 1)

        'Sequence Chack
        '0. Setup
        ' CX2 ZeroBase 用　環境ごとの書き込み
        '      Read  OK/NG
        ReDim Me.m_ZeroCalibration.Read.SensorValue(2)   '3個しかないよう
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.judge(SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.result(SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.test(SensorCmdCount - 1)
        ReDim Me.m_BumpResult.Read.execDate(SensorCmdCount - 1)
        ReDim Me.m_StationID.Read.List(127)
        ReDim Me.m_UserID.Read.List(127)
        ReDim Me.m_GasCombination.Read.Sensor(Me.SensorCmdCount - 1)
        ReDim Me.m_GasCombination.keep.Sensor(Me.SensorCmdCount - 1)
        ReDim Me.m_FirstAlarm.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_FirstAlarm.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_SecondAlarm.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_SecondAlarm.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_STELAlarm.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_STELAlarm.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_TWAAlarm.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_TWAAlarm.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_NowDensityValue.Read.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_ADValue.Read.Ch(7)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_GasCalibration.Write.SensorIsOK(Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.Before(Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.After(Me.SensorCmdCount - 1)
        ReDim Me.m_LastCalibration.Read.CalDate(Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.Before(Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.After(Me.SensorCmdCount - 1)
        ReDim Me.m_LastBump.Read.CalDate(Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.GasName(Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.Unit(Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.FullScale(Me.SensorCmdCount - 1)
        ReDim Me.m_AllGasData.Read.Digit(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroSuppress.Data(Me.SensorCmdCount - 1)
        ReDim Me.m_AutoCALDensity.Write.SensorValue(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroFollower.Read.Sensor(Me.SensorCmdCount - 1)
        ReDim Me.m_ZeroFollower.keep.Sensor(Me.SensorCmdCount - 1)

        '' DeviceStatusInfo用
        Me.m_battery.Read = 0
        ' The Alkali and NiMH battery thresholds are both set to the same value, 1630.
        Me.m_BatteryErrorAlkali = 1630
        Me.m_BatteryErrorNiMH = 1630

        ' Both intervals are copied from the global settings once, when the object is built.
        Me.m_CalibrationInterval.Read = mdlCalibrationStation.g_Setting.CalibrationInterval
        Me.m_BumpInterval.Read = mdlCalibrationStation.g_Setting.BumpTestInterval


        ' 2015/04/14 ALARM RECORDs maximum is less than old dig
        Me.LG_ALARM_RECORD = LimitDataNumber


        m_BumpFunc.Read = 0

    End Sub
    ''' <summary>
    ''' Wraps data in a frame of STX, address "00", channel (default "02"), cmd, ",", subcmd, ",",
    ''' data and ETX, then appends the CalculateSum checksum and endStr, and sends it through
    ''' Cradle.SendCommand with up to g_Setting.MaxRetry attempts. It returns 0 on success, returns
    ''' cERR_INVALID_DATA at once when the device answers SUB at chkPos, or returns the last failure
    ''' code after the final attempt. retStr holds the raw reply of the last attempt. chkPos is the
    ''' offset of the reply status character: 1+2+2+2+1+1+1 = 10 when cmd has two characters and
    ''' subcmd has one.
    ''' </summary>
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String, Optional ByVal chkPos As Int16 = 10, Optional ByVal chnl As String = "02") As Integer
        Dim adr As String = "00"
        Dim cmdStr, err As String
        Dim retry, retMain As Integer

        cmdStr = vbStx & adr & chnl & cmd & "," & subcmd & "," & data & vbEtx  'chnl 02
        cmdStr &= Me.CalculateSum(cmdStr) & endStr

        ' retry counts attempts from 1, and each failed attempt increments it and jumps back to
        ' executeRetry, so with MaxRetry = 3 at most three frames go out. If MaxRetry is below 1,
        ' the first check returns the initial retMain of 0 without sending anything.
        retry = 1

executeRetry:
        ' Maps the final failure code to a text for the application log; any code not listed is
        ' logged as a COM error.
        If retry > mdlCalibrationStation.g_Setting.MaxRetry Then
            err = "Command " & cmd & " "
            Select Case retMain
                Case cERR_TIME_OUT
                    err &= "Timeout error"
                Case cERR_CHECK_SUM
                    err &= "Check sum error"

                Case cERR_RESPONSE
                    err &= "Response error"

                Case cERR_HEADER2
                    err &= "Header error"

                Case Else
                    err &= "COM error"

            End Select

            'ログファイル書き込み

            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, err)
            Return retMain
        End If

        If retry > 1 Then
            mdlCalibrationStation.g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") ]")
        End If

        ' retStr is emptied before every attempt, so each send starts from a blank reply.
        retStr = ""
        ' The main form's port signal is raised only for the duration of the SendCommand call.
        mdlCalibrationStation.g_MainForm.SetPortSignal = True
        retMain = Cradle.SendCommand(cmdStr, retStr)
        mdlCalibrationStation.g_MainForm.SetPortSignal = False

        ' A timeout is logged on every attempt, in addition to the summary written once the
        ' retries run out.
        If retMain = cERR_TIME_OUT Then
            err = "Command " & cmd & " Timeout error"
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, err)
        End If

        ' The header checks run in order: a length under 10, a missing STX, or first 8 characters
        ' that differ from the sent frame (STX, address, channel, two-character command and comma)
        ' all become cERR_HEADER2. The length test comes first so that the Substring calls cannot
        ' run past a short reply.
        If retMain = 0 Then
            If retStr.Length < 10 Then
                retMain = cERR_HEADER2
            ElseIf retStr.Substring(0, 1) <> vbStx Then
                retMain = cERR_HEADER2
            ElseIf retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then
                Debug.WriteLine(cmdStr)
                Debug.WriteLine(retStr)
                retMain = cERR_HEADER2
            End If

        End If

        If retMain = 0 Then
            ' Only a reply whose header passed is tested against its checksum.
            If Me.ChechSum(retStr) = False Then
                retMain = cERR_CHECK_SUM
            End If
        End If

        If retMain = 0 Then

            ' A NAK at chkPos becomes cERR_RESPONSE and is retried; a SUB becomes
            ' cERR_INVALID_DATA and is returned below without a retry.
            If retStr.Substring(chkPos, 1) = vbNak Then
                retMain = cERR_RESPONSE
            End If
            If retStr.Substring(chkPos, 1) = vbSub Then
                retMain = cERR_INVALID_DATA
            End If
        End If

        ' Every retry and every failed attempt is listed on the main form with the port, the
        ' command and the result code.
        If retry > 1 Or retMain <> 0 Then
            mdlCalibrationStation.g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & retMain & " ]")
        End If

        If retMain = 0 Or retMain = cERR_INVALID_DATA Then
            Return retMain
        End If

        ' For a negative code other than timeout, response or header error, the next attempt sends
        ' NAK in place of the data, with a freshly computed checksum. In every other case the
        ' original frame is rebuilt unchanged.
        If (retMain < 0 AndAlso retMain <> cERR_TIME_OUT) And (retMain <> cERR_RESPONSE) And (retMain <> cERR_HEADER2) Then
            cmdStr = vbStx & adr & chnl & cmd & "," & subcmd & "," & vbNak & vbEtx  'chnl 02
            cmdStr &= Me.CalculateSum(cmdStr) & endStr
        Else
            cmdStr = vbStx & adr & chnl & cmd & "," & subcmd & "," & data & vbEtx  'chnl 02
            cmdStr &= Me.CalculateSum(cmdStr) & endStr
        End If

        retry += 1
        GoTo executeRetry   'Warning!!! Do not put code between this line and executeRetry

    End Function
    ''' <summary>
    ''' Uses the same frame and retry loop as MakeCmdStrAndSendCmdStr, but the channel is fixed at
    ''' "02" and Cradle.SendCommand reads bytelen raw bytes into retBin. Only SendCommand's return
    ''' code is checked here, with no header, checksum or NAK/SUB test, so any nonzero code resends
    ''' the same frame until MaxRetry attempts are used.
    ''' </summary>
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        Dim adr As String = "00"
        Dim chnl As String = "02"
        Dim cmdStr, err As String
        Dim retry, retMain As Integer

        cmdStr = vbStx & adr & chnl & cmd & "," & subcmd & "," & data & vbEtx  'chnl 02
        cmdStr &= Me.CalculateSum(cmdStr) & endStr
        retry = 1

executeRetry:
        If retry > mdlCalibrationStation.g_Setting.MaxRetry Then
            err = "Command " & cmd & " "
            Select Case retMain
                Case cERR_TIME_OUT
                    err &= "Timeout error"

                Case cERR_CHECK_SUM
                    err &= "Check sum error"

                Case cERR_RESPONSE
                    err &= "Response error"

                Case cERR_HEADER2
                    err &= "Header error"

                Case Else
                    err &= "COM error"

            End Select

            'ログファイル書き込み
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, err)
            Return retMain

        End If


        If retry > 1 Then
            mdlCalibrationStation.g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") ]")
        End If

        mdlCalibrationStation.g_MainForm.SetPortSignal = True
        retMain = Cradle.SendCommand(cmdStr, retBin, bytelen)
        mdlCalibrationStation.g_MainForm.SetPortSignal = False

        If retMain = cERR_TIME_OUT Then
            err = "Command " & cmd & " Timeout error"
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, err)
        End If

        If retry > 1 Or retMain <> 0 Then
            mdlCalibrationStation.g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & retMain & " ]")
        End If

        If retMain = 0 Then
            Return retMain
        End If

        'Transfer LogList Data

        cmdStr = vbStx & adr & chnl & cmd & "," & subcmd & "," & data & vbEtx  'chnl 02
        ' Every retry repeats the original request byte for byte, including its checksum.
        cmdStr &= Me.CalculateSum(cmdStr) & endStr

        retry += 1
        GoTo executeRetry   'Warning!!! Do not put code between this line and executeRetry

    End Function


    ''' <summary>
    ''' Splits the reply at its first ETX. The part up to and including ETX is summed with
    ''' CalculateSum, and the two characters just before the last character are taken as the
    ''' received checksum, so exactly one terminator must follow the checksum. InStr is 1-based, so
    ''' its result equals the length of the prefix through ETX; when there is no ETX the prefix is
    ''' empty.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim st As String = cmdStr.Substring(0, InStr(cmdStr, vbEtx))
        Dim sum As String = cmdStr.Substring(cmdStr.Length - 3, 2)
        If Me.CalculateSum(st) = sum Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Reads the live readings with command DN, subcommand R, and fills
    ''' m_NowDensityValue.Read.SensorValue for each sensor. It returns cERR_NORMAL on success, or
    ''' the transport error code. It returns cERR_INVALID_DATA when the reply carries ACK at offset
    ''' 10 instead of data, and -9 on any exception, such as a reply too short to slice.
    ''' </summary>
    Public Overrides Function NowDensityValueRead() As Integer

        Dim cmd, str As String
        Dim retMain As Integer
        Dim retstr, sensorStr As String
        Dim sensorValue As Int16
        Dim i As Integer

        Try
            'ComPort設定
            Me.m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = Command.DN
            str = "R"
            retstr = ""
            retMain = Me.MakeCmdStrAndSendCmdStr(cmd, str, "", vbEot, retstr)

            If retMain <> cERR_NORMAL Then
                Return retMain

            ElseIf retstr.Substring(10, 1) <> vbAck Then
                For i = 1 To Me.SensorCmdCount
                    ' Sensor i's field is the four characters at 10 + (i - 1) * 5, with the fifth
                    ' character acting as a separator, so sensor 1 starts at 10 and sensor 2 at
                    ' 15.
                    sensorStr = retstr.Substring(10 + (i - 1) * 5, 4).Trim
                    If sensorStr <> "****" Then
                        ' Int16 hex parsing reads the field as two's complement, so "FFFF" gives
                        ' -1 and any value from 8000 upward comes out negative.
                        sensorValue = Int16.Parse(sensorStr, Globalization.NumberStyles.HexNumber)
                        ' Scales by the sensor's decimal point count: hex "00C8" is 200, and with
                        ' Point 1 this gives 200 * 0.1 = 20.
                        Me.m_NowDensityValue.Read.SensorValue(i - 1) = sensorValue * (0.1 ^ Me.m_Point.Read.Point(i - 1))
                    Else
                        ' A "****" field is not parsed; the fixed value 56797 is stored in its
                        ' place.
                        Me.m_NowDensityValue.Read.SensorValue(i - 1) = 56797
                    End If

                Next i

            Else
                Return cERR_INVALID_DATA

            End If

            Return cERR_NORMAL

        Catch exc As Exception
            Return -9

        End Try


    End Function

    ''' <summary>
    ''' Reads the first-alarm levels with A1 R. Each four-character field gets an "&amp;H" prefix
    ''' and is passed to CheckToGasValuePoint with the sensor's decimal point count. The result
    ''' therefore depends on m_Point.Read.Point already holding the device's decimal counts.
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer

        Dim cmd, str As String
        Dim retMain As Integer
        Dim retstr, sensorStr As String
        Dim i As Integer

        Try
            'ComPort設定
            Me.m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = Command.A1
            str = "R"
            retstr = ""
            retMain = Me.MakeCmdStrAndSendCmdStr(cmd, str, "", vbEot, retstr)

            If retMain <> cERR_NORMAL Then
                Return retMain
            Else
                For i = 1 To Me.SensorCmdCount
                    sensorStr = "&H" & retstr.Substring(10 + (i - 1) * 5, 4)
                    Me.m_FirstAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr, Me.m_Point.Read.Point(i - 1))
                Next i
            End If

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function
    ''' <summary>
    ''' Formats each sensorValue with GasValueAtFormatSendPoint at that sensor's decimal count and
    ''' joins the results with commas, so two formatted fields X and Y become "X,Y". sensorValue
    ''' needs at least SensorCmdCount entries. After a confirmed write, m_FirstAlarm.Read is
    ''' refilled from the device's echo rather than from sensorValue.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer

        Dim ret, cnt As Integer
        Dim cmd, dtstr, str, ds, sensorstr As String
        Dim retstr As String
        Dim i As Integer
        Dim sensorStr2 As String


        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA


            cmd = Command.A1
            str = "W"

            dtstr = ""
            ds = ""

            For i = 0 To Me.SensorCmdCount - 1
                sensorstr = mdlCalibrationStation.g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), Me.m_Point.Read.Point(i))
                dtstr &= ds & sensorstr
                ds = ","
            Next i

            cnt = 1
            retstr = ""

            ' Each pass is a full MakeCmdStrAndSendCmdStr exchange with its own retries, and a
            ' transport error returns at once. The write counts as done only when the reply echoes
            ' dtstr starting at offset 10. Otherwise it is sent again, and cnt is tested before it
            ' is incremented, so with MaxRetry = 3 the fourth mismatch returns cERR_INVALID_DATA.
            Do
                'check sum の作成
                ret = MakeCmdStrAndSendCmdStr(cmd, str, dtstr, vbEot, retstr)

                If ret <> 0 Then
                    Return ret
                End If

                ' A reply shorter than 10 + dtstr.Length makes Substring throw, which ends in the
                ' -9 return.
                If dtstr = retstr.Substring(10, dtstr.Length) Then
                    Exit Do
                ElseIf cnt > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                cnt = cnt + 1
            Loop

            ' Parsing the echo keeps the Read values equal to what the device confirmed.
            For i = 1 To Me.SensorCmdCount
                sensorStr2 = "&H" & retstr.Substring(10 + (i - 1) * 5, 4)
                Me.m_FirstAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr2, Me.m_Point.Read.Point(i - 1))
            Next i

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function
    ''' <summary>
    ''' Works the same way as FirstAlarmRead, using command A2 and filling m_SecondAlarm.Read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer

        Dim cmd, str As String
        Dim retMain As Integer
        Dim retstr, sensorStr As String
        Dim i As Integer

        Try
            'ComPort設定
            Me.m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = Command.A2
            str = "R"
            retstr = ""
            retMain = Me.MakeCmdStrAndSendCmdStr(cmd, str, "", vbEot, retstr)

            If retMain <> cERR_NORMAL Then
                Return retMain
            Else
                For i = 1 To Me.SensorCmdCount
                    sensorStr = "&H" & retstr.Substring(10 + (i - 1) * 5, 4)
                    Me.m_SecondAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr, Me.m_Point.Read.Point(i - 1))
                Next i
            End If

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function
    ''' <summary>
    ''' Follows the same format, echo check and refresh as FirstAlarmWrite, using command A2 and
    ''' m_SecondAlarm.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer

        Dim ret, cnt As Integer
        Dim cmd, dtstr, str, ds, sensorstr As String
        Dim retstr As String
        Dim i As Integer
        Dim sensorStr2 As String


        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA


            cmd = Command.A2
            str = "W"

            dtstr = ""
            ds = ""

            For i = 0 To Me.SensorCmdCount - 1
                sensorstr = mdlCalibrationStation.g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), Me.m_Point.Read.Point(i))
                dtstr &= ds & sensorstr
                ds = ","
            Next i

            cnt = 1
            retstr = ""

            Do
                'check sum の作成
                ret = MakeCmdStrAndSendCmdStr(cmd, str, dtstr, vbEot, retstr)

                If ret <> 0 Then
                    Return ret
                End If

                If dtstr = retstr.Substring(10, dtstr.Length) Then
                    Exit Do
                ElseIf cnt > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                cnt = cnt + 1
            Loop

            For i = 1 To Me.SensorCmdCount
                sensorStr2 = "&H" & retstr.Substring(10 + (i - 1) * 5, 4)
                Me.m_SecondAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr2, Me.m_Point.Read.Point(i - 1))
            Next i

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function
    ''' <summary>
    ''' Uses the literal command "AS" with the same reply layout and decoding as the other alarm
    ''' reads, filling m_STELAlarm.Read.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer

        Dim cmd, str As String
        Dim retMain As Integer
        Dim retstr, sensorStr As String
        Dim i As Integer


        Try
            'ComPort設定
            Me.m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "AS"
            str = "R"
            retstr = ""
            retMain = Me.MakeCmdStrAndSendCmdStr(cmd, str, "", vbEot, retstr)

            If retMain <> cERR_NORMAL Then
                Return retMain
            Else
                For i = 1 To Me.SensorCmdCount
                    sensorStr = "&H" & retstr.Substring(10 + (i - 1) * 5, 4)
                    Me.m_STELAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr, Me.m_Point.Read.Point(i - 1))
                Next i
            End If

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function
    ''' <summary>
    ''' Follows the same write-and-echo cycle with "AS". Unlike the other alarm writes, the echoed
    ''' fields are trimmed before the "&amp;H" prefix is added.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer

        Dim ret, cnt As Integer
        Dim cmd, dtstr, str, ds, sensorstr As String
        Dim retstr As String
        Dim i As Integer
        Dim sensorStr2 As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA


            cmd = "AS"
            str = "W"

            dtstr = ""
            ds = ""

            For i = 0 To Me.SensorCmdCount - 1
                sensorstr = mdlCalibrationStation.g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), Me.m_Point.Read.Point(i))
                dtstr &= ds & sensorstr
                ds = ","
            Next i


            cnt = 1
            retstr = ""

            Do
                'check sum の作成
                ret = MakeCmdStrAndSendCmdStr(cmd, str, dtstr, vbEot, retstr)

                If ret <> 0 Then
                    Return ret
                End If

                If dtstr = retstr.Substring(10, dtstr.Length) Then
                    Exit Do
                ElseIf cnt > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                cnt = cnt + 1
            Loop

            For i = 1 To Me.SensorCmdCount
                sensorStr2 = "&H" & retstr.Substring(10 + (i - 1) * 5, 4).Trim
                Me.m_STELAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr2, Me.m_Point.Read.Point(i - 1))
            Next i

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function
    ''' <summary>
    ''' Reads the TWA levels with the literal command "AW", decoding each field the same way as the
    ''' other alarm reads.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer

        Dim cmd, str As String
        Dim retMain As Integer
        Dim retstr As String
        Dim sensorStr As String
        Dim i As Integer

        Try
            'ComPort設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "AW"
            str = "R"
            retstr = ""

            retMain = MakeCmdStrAndSendCmdStr(cmd, str, "", vbEot, retstr)

            If retMain <> cERR_NORMAL Then
                Return retMain
            Else
                For i = 1 To Me.SensorCmdCount
                    sensorStr = "&H" & retstr.Substring(10 + (i - 1) * 5, 4)
                    Me.m_TWAAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr, Me.m_Point.Read.Point(i - 1))
                Next i

            End If

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function
    ''' <summary>
    ''' Uses the same format, echo loop and refresh with "AW", refilling m_TWAAlarm.Read from the
    ''' echoed reply.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer

        Dim ret As Integer
        Dim cmd As String
        Dim sensorStr As String
        Dim cnt As Integer
        Dim str As String
        Dim dtstr As String
        Dim retstr As String
        Dim ds As String
        Dim i As Integer
        Dim sensorStr2 As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA


            cmd = "AW"
            str = "W"

            dtstr = ""
            ds = ""

            For i = 0 To Me.SensorCmdCount - 1
                sensorStr = mdlCalibrationStation.g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), Me.m_Point.Read.Point(i))
                dtstr &= ds & sensorStr
                ds = ","
            Next i

            cnt = 1
            retstr = ""

            Do
                'check sum の作成
                ret = MakeCmdStrAndSendCmdStr(cmd, str, dtstr, vbEot, retstr)

                If ret <> 0 Then
                    Return ret
                End If

                ' The echo comparison is an exact string match, so any difference in padding or
                ' case between the sent and returned fields counts as a mismatch and triggers a
                ' resend.
                If dtstr = retstr.Substring(10, dtstr.Length) Then
                    Exit Do
                ElseIf cnt > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return cERR_INVALID_DATA
                End If
                cnt = cnt + 1
            Loop

            For i = 1 To Me.SensorCmdCount
                sensorStr2 = "&H" & retstr.Substring(10 + (i - 1) * 5, 4)
                Me.m_TWAAlarm.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(sensorStr2, Me.m_Point.Read.Point(i - 1))
            Next i

            Return cERR_NORMAL


        Catch exc As Exception
            Return -9

        End Try


    End Function


End Class
