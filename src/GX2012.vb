' **********************
' GX-2012/GX-3R Class
' **********************

Partial Public Class GX2012
    Inherits BaseDevice
#Region " Constant "

    ' Flash Sector

    Protected SnapSectorSp As Long
    ''' <summary>
    ''' SnapSectorSp, SnapSectorEp and SnapSectorSz hold the start, end and block size of the
    ''' snapshot flash region. The constructor is where they are assigned.
    ''' </summary>
    Protected SnapSectorEp As Long
    Protected SnapSectorSz As Long

    ' Regulation Command 'AI,T'
    Protected m_ADValueAdd As BaseCommunication.StructureCommandResponse38

#End Region

#Region " Get Set Values and Commands "

    Private GasBase As GasIntervalBaseInfoType
    Private tmpGasBase As GasIntervalBaseInfoType

    ''' <summary>
    ''' A Visual Basic array declaration gives the upper index, not the count. GasLists and
    ''' tmpGasLists each hold six entries (0 to 5), and so does TimeCount.
    ''' </summary>
    Private GasLists(5) As GasIntervalListDataType
    Private tmpGasLists(5) As GasIntervalListDataType
    ''' <summary>
    ''' GasEvents holds 2049 entries, indices 0 to 2048.
    ''' </summary>
    Private GasEvents(2048) As GasIntervalEventType
    Private TimeCount(5) As Long
    Private cntEvent As Integer
    Private curDate As Date
    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private mEventCount As Long

    ''' <summary>
    ''' GasDatas has 1025 slots (0 to 1024). GasDataHist below is 7 by 513 and GasDatasSnap has five
    ''' slots (0 to 4).
    ''' </summary>
    Private GasDatas(1024) As GasAlarmValuesType
    Private mDataCount As Long
    'für GX-2780 kommt noch dazu, daß die Daten-Nummer nun auch mehrere Berichte Enthält
    Private GasDataHist(6, 512) As GasHistoryValuesType

    Private GasDatasSnap(4) As SnapValuesType

#End Region

#Region " Set Values and Commands "

    ''' <summary>
    ''' Each setting holder is a BaseCommunication response structure. m_HcTable is the only one
    ''' here whose Read part is an array, and the constructor sizes it and fills in its inner
    ''' arrays.
    ''' </summary>
    Protected m_BumpReminder As BaseCommunication.StructureCommandResponse4
    Protected m_BumpPeriodCheckMethod As BaseCommunication.StructureCommandResponse4
    Protected m_STEL_TWAFunction As BaseCommunication.StructureCommandResponse4
    Protected m_AlarmFunction As BaseCommunication.StructureCommandResponse4
    Protected m_HcTableNo As BaseCommunication.StructureCommandResponse4
    Protected m_HcTable As BaseCommunication.StructureCommandResponse39
    Protected m_SPENo As BaseCommunication.StructureCommandResponse9
    Protected m_DispPeakBar As BaseCommunication.StructureCommandResponse4
    Protected m_ppmAuto As BaseCommunication.StructureCommandResponse4
    Protected m_Customize As BaseCommunication.StructureCommandResponse4
    Protected m_ShDryAir As BaseCommunication.StructureCommandResponse4

#End Region

#Region " Start Calibration Command 'SC'"

    Private m_CalLimitChekALL As Short
    Private m_BumpLimitChekALL As Short

    Private m_PumpOffDisplay As Short

#End Region

    ''' <summary>
    ''' The constructor fixes the sensor counts and allocates every buffer that the command methods
    ''' later write into by index. A buffer shorter than a parse loop expects makes that method
    ''' throw, and the method then returns Ret.Others.
    ''' </summary>
    Sub New()
        MyBase.New()

        ' Arrays sized with an upper bound of SensorCmdCount - 1 hold SensorCmdCount elements.
        ' That is the same count the For i = 1 To SensorCmdCount parse loops use, so slot i - 1
        ' always exists.
        m_SensorCount = 5
        m_SensorCmdCount = 5
        m_SensorDataCount = 5

        ' Module Name
        m_Model = "GX-2012"

        m_Sensor = New String(m_SensorCmdCount - 1) {}
        m_Point.Read.Point = New Integer(SensorCmdCount - 1) {}
        m_unit.Read.Data = New String(SensorCmdCount - 1) {}
        m_SensorType.Read.Type = New Integer(SensorCmdCount - 1) {}
        ' Some buffers use fixed bounds instead of the sensor count. m_Ratio and
        ' m_ZeroCalibration.Read.SensorValue get five elements and m_name gets nine.
        m_Ratio.Read.Data = New Single(4) {}
        m_FullScale.Read.Data = New Single(SensorCmdCount - 1) {}
        m_name.Read.Data = New String(8) {}
        m_digit.Read.Data = New Single(SensorCmdCount - 1) {}
        m_ZeroCalibration.Read.SensorValue = New Single(4) {}
        m_ZeroCalibration.Write.SensorIsOK = New Integer(SensorCmdCount - 1) {}
        m_ZeroCalibration.Write.SensorIsOK = New Integer(SensorCmdCount - 1) {}
        m_GasCalibration.Read.SensorValue = New Single(SensorCmdCount - 1) {}
        m_GasCalibration.Write.SensorIsOK = New Integer(SensorCmdCount - 1) {}
        m_ZeroCalibration.Write.SensorIsOK = New Integer(SensorCmdCount - 1) {}
        m_BumpResult.Read.judge = New Integer(SensorCmdCount - 1) {}
        m_BumpResult.Read.result = New Single(SensorCmdCount - 1) {}
        m_BumpResult.Read.test = New Single(SensorCmdCount - 1) {}
        m_BumpResult.Read.execDate = New Date(SensorCmdCount - 1) {}
        ' The station and user ID lists get 128 entries, indices 0 to 127, which are exactly the
        ' indices StationIDRead requests and stores.
        m_StationID.Read.List = New String(127) {}
        m_UserID.Read.List = New String(127) {}
        m_GasCombination.Read.Sensor = New Integer(SensorCmdCount - 1) {}
        m_GasCombination.keep.Sensor = New Integer(SensorCmdCount - 1) {}
        m_FirstAlarm.Read.SensorValue = New Single(SensorCmdCount - 1) {}
        m_FirstAlarm.Write.SensorValue = New Single(SensorCmdCount - 1) {}
        m_SecondAlarm.Read.SensorValue = New Single(SensorCmdCount - 1) {}
        m_SecondAlarm.Write.SensorValue = New Single(SensorCmdCount - 1) {}
        m_STELAlarm.Read.SensorValue = New Single(SensorCmdCount - 1) {}
        m_STELAlarm.Write.SensorValue = New Single(SensorCmdCount - 1) {}
        m_TWAAlarm.Read.SensorValue = New Single(SensorCmdCount - 1) {}
        m_TWAAlarm.Write.SensorValue = New Single(SensorCmdCount - 1) {}
        m_AutoCALDensity.Read.SensorValue = New Single(SensorCmdCount - 1) {}
        m_AutoCALDensity.Write.SensorValue = New Single(SensorCmdCount - 1) {}
        m_NowDensityValue.Read.SensorValue = New Single(SensorCmdCount - 1) {}
        ' m_ADValue.Read.Ch has seven channels (0 to 6), independent of the sensor count.
        m_ADValue.Read.Ch = New Integer(6) {}
        m_GasCalibration.Write.SensorIsOK = New Integer(SensorCmdCount - 1) {}
        m_GasCalibration.Write.SensorIsOK = New Integer(SensorCmdCount - 1) {}
        m_LastCalibration.Read.Before = New Single(SensorCmdCount - 1) {}
        m_LastCalibration.Read.After = New Single(SensorCmdCount - 1) {}
        m_LastCalibration.Read.CalDate = New Date(SensorCmdCount - 1) {}
        m_LastBump.Read.Before = New Single(SensorCmdCount - 1) {}
        m_LastBump.Read.After = New Single(SensorCmdCount - 1) {}
        m_LastBump.Read.CalDate = New Date(SensorCmdCount - 1) {}
        m_AllGasData.Read.GasName = New String(SensorCmdCount - 1) {}
        m_AllGasData.Read.Unit = New String(SensorCmdCount - 1) {}
        m_AllGasData.Read.FullScale = New Single(SensorCmdCount - 1) {}
        m_AllGasData.Read.Digit = New Single(SensorCmdCount - 1) {}
        m_ZeroSuppress.Data = New Integer(SensorCmdCount - 1) {}
        m_AutoCALDensity.Write.SensorValue = New Single(SensorCmdCount - 1) {}
        m_ZeroFollower.Read.Sensor = New Integer(SensorCmdCount - 1) {}
        m_ZeroFollower.keep.Sensor = New Integer(SensorCmdCount - 1) {}

        ' Five table entries are created. Allocating the outer array does not create the members'
        ' arrays, so each entry's Name, FullScale, Digit, Unit and Ratio array is created here
        ' with two elements.
        m_HcTable.Read = New BaseCommunication.StructureCommandResponse39.StructureRead(4) {}
        m_HcTable.Read(0).Name = New String(1) {}
        m_HcTable.Read(0).FullScale = New Single(1) {}
        m_HcTable.Read(0).Digit = New Single(1) {}
        m_HcTable.Read(0).Unit = New String(1) {}
        m_HcTable.Read(0).Ratio = New Single(1) {}
        m_HcTable.Read(1).Name = New String(1) {}
        m_HcTable.Read(1).FullScale = New Single(1) {}
        m_HcTable.Read(1).Digit = New Single(1) {}
        m_HcTable.Read(1).Unit = New String(1) {}
        m_HcTable.Read(1).Ratio = New Single(1) {}
        m_HcTable.Read(2).Name = New String(1) {}
        m_HcTable.Read(2).FullScale = New Single(1) {}
        m_HcTable.Read(2).Digit = New Single(1) {}
        m_HcTable.Read(2).Unit = New String(1) {}
        m_HcTable.Read(2).Ratio = New Single(1) {}
        m_HcTable.Read(3).Name = New String(1) {}
        m_HcTable.Read(3).FullScale = New Single(1) {}
        m_HcTable.Read(3).Digit = New Single(1) {}
        m_HcTable.Read(3).Unit = New String(1) {}
        m_HcTable.Read(3).Ratio = New Single(1) {}
        m_HcTable.Read(4).Name = New String(1) {}
        m_HcTable.Read(4).FullScale = New Single(1) {}
        m_HcTable.Read(4).Digit = New Single(1) {}
        m_HcTable.Read(4).Unit = New String(1) {}
        m_HcTable.Read(4).Ratio = New Single(1) {}

        m_FlowError = 2000
        m_BatteryErrorAlkali = 3380
        m_BatteryErrorNiMH = 3440

        ' Each flash region is set as start, end and block size. Every end address here is below
        ' FLASH_SIZE (&H80000), the largest being &H78000.
        IntervalSectorSp = &H40000
        IntervalSectorEp = &H4FF00
        IntervalSectorSz = &H100

        CalibrationSectorSp = &H70000
        CalibrationSectorEp = &H78000
        CalibrationSectorSz = &H8000

        AlarmTrendSectorSp = &H10000
        AlarmTrendSectorEp = &H2B000
        AlarmTrendSectorSz = &H3000
        ' AlarmTrendSectorGap is set only for the trend region. The alarm head region that follows
        ' repeats the trend region's start, end and size exactly.
        AlarmTrendSectorGap = &H180

        AlarmHeadSectorSp = &H10000
        AlarmHeadSectorEp = &H2B000
        AlarmHeadSectorSz = &H3000

        EventAlarmSectorSp = &H50000
        EventAlarmSectorEp = &H58000
        EventAlarmSectorSz = &H8000
        EventTroubleSectorSp = &H60000
        EventTroubleSectorEp = &H68000
        EventTroubleSectorSz = &H8000

        SnapSectorSp = &H30000
        SnapSectorEp = &H3FF00
        SnapSectorSz = &H10000

        PowerSectorSp = &H0
        PowerSectorEp = &H8000
        PowerSectorSz = &H8000

        ' Most log record sizes are &H100 bytes. The exceptions are the alarm trend size (&H4000),
        ' the alarm data size (&H10) and LG_ALARM_RECORD (&H2D0).
        LG_POWER_SZ = &H100
        LG_CALIBRATION_SZ = &H100
        LG_ALARM_EVENT_SZ = &H100
        LG_TROUBLE_EVENT_SZ = &H100
        LG_SNAP_REC_SZ = &H100
        LG_ALARM_TREND_SZ = &H4000
        LG_ALARM_HEAD_SZ = &H100
        LG_ALARM_DATA_SZ = &H10
        LG_ALARM_RECORD = &H2D0

        FLASH_SIZE = &H80000
        IRDA_GETN = &H200
    End Sub

    ' Command Line and Send Command
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, _
                                            ByVal data As String, ByVal endStr As String, _
                                            ByRef retStr As String, _
                                            Optional ByVal chkPos As Short = 10) As Integer

        ' Header Module Address
        Dim BD As String = "00"
        ' BD and EX are fixed two-character header fields. With STX, a two-letter command and the
        ' comma, they form the first eight characters that every reply must echo.
        Dim EX As String = "02"

        ' Send String 
        Dim SndStr As String
        ' The frame is STX, BD, EX, cmd, comma, subcmd, comma, data, ETX, then the sum over
        ' everything up to and including ETX, then endStr. For cmd "SZ", subcmd "R" and empty
        ' data, the part before ETX is STX plus "0002SZ,R,", so reply data starts at index 10, the
        ' default chkPos.
        SndStr = Chr(&H2) & BD & EX & cmd & "," & subcmd & "," & data & Chr(&H3)
        SndStr = SndStr & CalculateSum(SndStr) & endStr

        ' Retry 
        Dim RetryNo As Integer = 1

        ' ComRet keeps the code of the latest attempt. The codes are 0 for success, -1 for timeout
        ' from Cradle.SendCommand, -2 for a checksum mismatch, -3 for NAK, -4 for a bad header and
        ' -5 for &H1A at chkPos. Any other value is reported as a COM error.
        Dim ComRet As Integer ' COMM RETURN

        ' Blank for error message
        Dim errMsg As String
        ' Each pass sends once and classifies the reply. The loop ends on 0 or -5, or once RetryNo
        ' passes g_Setting.MaxRetry, in which case the last ComRet is returned.
        Do

            ' If exceed max retry
            If RetryNo > g_Setting.MaxRetry Then

                ' Set Error Message
                errMsg = "Command " & cmd & " "
                ' This runs only after the final attempt, so the message names only the last
                ' failure even if earlier attempts failed differently.
                Select Case ComRet
                    Case -1
                        errMsg = errMsg & "Timeout error"
                    Case -2
                        errMsg = errMsg & "Check sum error"
                    Case -3
                        errMsg = errMsg & "Response error"
                    Case -4
                        errMsg = errMsg & "Header error"
                    Case Else
                        errMsg = errMsg & "COM error"
                End Select

                ' Write Log
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, errMsg)

                ' End
                MakeCmdStrAndSendCmdStr = ComRet ' Last Return value

                Exit Do
            End If

            ' Retry Less than 2 times
            If RetryNo > 1 Then
                ' Write Log
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & RetryNo & ") ]")
            End If

            ' retStr is cleared before every send, so each attempt is judged on its own reply
            ' only.
            retStr = ""

            ' Start Send Com
            g_MainForm.SetPortSignal = True ' Port Signal ON
            ' The port signal flag is on only for the duration of the send.
            ComRet = Cradle.SendCommand(SndStr, retStr) ' Send Data
            g_MainForm.SetPortSignal = False ' Port Signal OFF

            ' If time out
            If ComRet = -1 Then

                ' Set Error Message
                errMsg = "Command " & cmd & " Timeout error"

                ' Write Log
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, errMsg)

            End If

            ' check string
            If ComRet = 0 Then
                ' The header checks run before the checksum. ChechSum therefore only sees replies
                ' of at least ten characters that start with STX and echo the first eight sent
                ' characters. Any mismatch gives -4.
                If retStr.Length < 10 Then
                    ComRet = -4
                ElseIf retStr.Substring(0, 1) <> Chr(&H2) Then
                    ComRet = -4
                ElseIf retStr.Substring(0, 8) <> SndStr.Substring(0, 8) Then
                    ComRet = -4 ' Check Bd and Ex1
                End If
            End If

            ' If the command is correct response string
            If ComRet = 0 Then
                ' If the command doesn't match checksum
                If Not ChechSum(retStr) Then
                    ' This is reached only when the header matched, so -2 means a well-formed
                    ' frame arrived but its sum disagrees.
                    ComRet = -2 ' Check Sum Nothing
                End If
            End If

            ' If the command is correct response string
            If ComRet = 0 Then
                ' chkPos points at the first data character of the reply. A NAK there gives -3,
                ' and &H1A gives -5.
                If retStr.Substring(chkPos, 1) = NAK Then ' Check Response Position
                    ComRet = -3
                End If
                If retStr.Substring(chkPos, 1) = Chr(&H1A) Then ' Error
                    ComRet = -5
                End If
            End If

            ' Retry Less than 2 times
            If RetryNo > 1 Or ComRet <> 0 Then
                ' Write Log
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & RetryNo & ") -> " & ComRet & " ]")
            End If

            ' If the command is correct response string
            If ComRet = 0 Or ComRet = -5 Then
                ' Last Return value
                MakeCmdStrAndSendCmdStr = ComRet
                ' -5 ends the loop like success does, without further attempts. Callers that test
                ' Ret <> 0 pass it straight back.
                Exit Do
            End If

            ' If the value is command error 
            If ComRet < 0 AndAlso ComRet <> -1 And ComRet <> -3 And ComRet <> -4 Then
                ' After -2, or any other negative code except -1, -3 and -4, the next attempt
                ' sends NAK in place of the data field. After a timeout, a NAK reply, a bad header
                ' or a positive code, the original frame is sent again.
                SndStr = Chr(&H2) & BD & EX & cmd & "," & subcmd & "," & NAK & Chr(&H3)
                SndStr = SndStr & CalculateSum(SndStr) & endStr
            Else
                ' If the command is incorrect response string
                SndStr = Chr(&H2) & BD & EX & cmd & "," & subcmd & "," & data & Chr(&H3)
                SndStr = SndStr & CalculateSum(SndStr) & endStr
            End If
            ' RetryNo counts attempts. With MaxRetry 3, attempts 1 to 3 are sent and the fourth
            ' pass logs and returns.
            RetryNo += 1

        Loop

    End Function


    ' Command Line and Send Command
    Public Function SendStrReceiveBin(ByVal cmd As String, ByVal subcmd As String, _
                                       ByVal data As String, ByVal endStr As String, _
                                       ByRef retBin As Byte(), ByVal bytelen As Integer) As Integer

        ' Header Module Address
        Dim BD As String = "00"
        ' The frame is built as in MakeCmdStrAndSendCmdStr, but the reply is read as bytelen raw
        ' bytes into retBin. It is not checked here for header, checksum or NAK, so only
        ' SendCommand's code decides success.
        Dim EX As String = "02"

        ' Send String 
        Dim SndStr As String
        SndStr = Chr(&H2) & BD & EX & cmd & "," & subcmd & "," & data & Chr(&H3)
        SndStr = SndStr & CalculateSum(SndStr) & endStr

        ' Retry 
        Dim RetryNo As Integer = 1

        Dim ComRet As Integer ' COMM RETURN

        ' Blank for error message
        Dim errMsg As String
        ' The unchanged frame is retried until SendCommand returns 0 or MaxRetry attempts are used
        ' up. Unlike the text variant, there is no NAK resend and no early exit on -5.
        Do

            ' If exceed max retry
            If RetryNo > g_Setting.MaxRetry Then

                ' Set Error Message
                errMsg = "Command " & cmd & " "
                Select Case ComRet
                    Case -1
                        errMsg = errMsg & "Timeout error"
                    Case -2
                        errMsg = errMsg & "Check sum error"
                    Case -3
                        errMsg = errMsg & "Response error"
                    Case -4
                        errMsg = errMsg & "Header error"
                    Case Else
                        errMsg = errMsg & "COM error"
                End Select

                ' Write Log
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, errMsg)

                ' End
                SendStrReceiveBin = ComRet ' Last Return value

                Exit Do
            End If

            ' Retry Less than 2 times
            If RetryNo > 1 Then
                ' Write Log
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & RetryNo & ") ]")
            End If

            ' Start Send Com
            g_MainForm.SetPortSignal = True ' Port Signal ON
            ComRet = Cradle.SendCommand(SndStr, retBin, bytelen) ' Send Data
            g_MainForm.SetPortSignal = False ' Port Signal OFF

            ' If time out
            If ComRet = -1 Then

                ' Set Error Message
                errMsg = "Command " & cmd & " Timeout error"

                ' Write Log
                g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, errMsg)

            End If

            ' Retry Less than 2 times
            If RetryNo > 1 Or ComRet <> 0 Then
                ' Write Log
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & RetryNo & ") -> " & ComRet & " ]")
            End If

            ' If the command is correct response string
            If ComRet = 0 Then
                ' Last Return value
                SendStrReceiveBin = ComRet
                Exit Do
            End If

            ' If the command is incorrect response string
            SndStr = Chr(&H2) & BD & EX & cmd & "," & subcmd & "," & data & Chr(&H3)
            SndStr = SndStr & CalculateSum(SndStr) & endStr
            RetryNo += 1

        Loop

    End Function

    ''' <summary>
    ''' InStr is 1-based, so using its result as a length keeps the ETX. With ETX at index 9, InStr
    ''' gives 10 and Substring(0, 10) covers indices 0 to 9, the same span that was summed when
    ''' sending. The expected sum is the two characters before the reply's final character.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean

        ' Return string
        Dim gasStr As String = cmdStr.Substring(0, InStr(cmdStr, Chr(&H3)))

        ' Footer check 
        Dim chk As String = cmdStr.Substring(cmdStr.Length - 3, 2)

        ' Check Sum Value
        If CalculateSum(gasStr) = chk Then
            ' *** CheckSum OK
            ChechSum = True
        Else
            ' *** CheckSum NG
            ChechSum = False
        End If

    End Function

#Region " Start Calibration Command 'SC'"


    ''' <summary>
    ''' One 8-character hex field is read per sensor, spaced 9 apart from index 10, so five sensors
    ''' start at 10, 19, 28, 37 and 46. "DDDDDDDD" is stored as -1. An exception part-way through
    ''' returns Ret.Others, with earlier sensors already updated.
    ''' </summary>
    Public Overrides Function ZeroCalibrationRead() As Integer

        ' Each command method here sets m_CommTimeOut to g_Setting.TimeOutA before sending.
        Try
            ' ORIGINAL FOR CAL
            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "SZ"
            Dim SubCmd As String = "R"
            Dim strData As String = ""
            Dim cmdRet As String = ""

            Dim Ret As Integer = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)

            ' Check Return Value 
            If Ret <> 0 Then
                ' Any nonzero code, -5 included, is returned unchanged and the stored values keep
                ' their previous contents.
                Return Ret
            End If

            Dim tmp As String
            ' Substring
            For i As Integer = 1 To SensorCmdCount
                tmp = cmdRet.Substring(10 + (i - 1) * 9, 8).Trim ' To ASCII 
                If tmp = "DDDDDDDD" Then
                    m_ZeroCalibration.Read.SensorValue(i - 1) = -1
                Else
                    m_ZeroCalibration.Read.SensorValue(i - 1) = Hex2Single(tmp) ' To SINGLE
                End If
            Next

            ' Return Value
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception

            Return Cls_DockingE2.Ret.Others

        End Try

    End Function


    ''' <summary>
    ''' SZ,W is sent with no data. Only the reply code matters and nothing is parsed from it.
    ''' </summary>
    Public Overrides Function ZeroCalibrationWrite() As Integer


        Try

            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "SZ"

            Dim SubCmd As String = "W"
            Dim Ret As Integer
            Dim strData As String = ""
            Dim cmdRet As String = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)
            ' Check Return Value 
            If Ret <> 0 Then
                Return Ret
            End If

            ' Return Value
            Return Cls_DockingE2.Ret.Success

        Catch ex As Exception

            Return Cls_DockingE2.Ret.Others

        End Try

    End Function

    ''' <summary>
    ''' The reply carries one flag character per sensor, placed consecutively from index 10, so five
    ''' sensors use indices 10 to 14.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "SZ"

            Dim SubCmd As String = "C"
            Dim strData As String = ""
            Dim cmdRet As String = ""
            Dim Ret As Integer

            Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)

            ' Check Return Value 
            If Ret <> 0 Then
                Return Ret
            End If

            For i As Integer = 1 To SensorCmdCount
                ' The mapping is inverted: "1" stores 0 and "0" stores 1. Any other character
                ' leaves that sensor's previous entry untouched.
                If cmdRet.Substring(10 + (i - 1), 1) = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf cmdRet.Substring(10 + (i - 1), 1) = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next


            ' Return Value
            ZeroCalibrationCheck = Cls_DockingE2.Ret.Success

        Catch ex As Exception
            ZeroCalibrationCheck = Cls_DockingE2.Ret.Others

        End Try
    End Function

    ''' <summary>
    ''' This uses the same 9-character field layout as ZeroCalibrationRead but with the S1 command.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "S1"
            Dim SubCmd As String = "R"
            Dim Ret As Integer
            Dim strData As String = ""
            Dim cmdRet As String = ""
            Dim tmp As String
            Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)
            ' Check Return Value 
            If Ret <> 0 Then
                Return Ret
            End If

            ' Calibration Flag
            If cmdRet.Substring(10, 1) <> CTRL_ACK Then
                ' When the first data character is CTRL_ACK, nothing is parsed and Success is
                ' still returned, so SensorValue keeps its earlier contents.
                For i As Integer = 1 To SensorCmdCount
                    tmp = cmdRet.Substring(10 + (i - 1) * 9, 8).Trim ' To ASCII 
                    If tmp = "DDDDDDDD" Then
                        m_GasCalibration.Read.SensorValue(i - 1) = -1
                    Else
                        m_GasCalibration.Read.SensorValue(i - 1) = Hex2Single(tmp) ' To SINGLE
                    End If

                Next
            End If

            ' Return Value
            GasCalibrationRead = Cls_DockingE2.Ret.Success

        Catch ex As Exception
            GasCalibrationRead = Cls_DockingE2.Ret.Others

        End Try
    End Function

    Public Overrides Function GasCalibrationWrite(ByVal isExec As Boolean()) As Integer

    End Function

    ''' <summary>
    ''' dat is sent verbatim as the data field. Reply flags sit at every second character from index
    ''' 10 (10, 12, 14, 16, 18), with the same inverted "1"/"0" mapping as ZeroCalibrationCheck.
    ''' </summary>
    Public Overloads Function GasCalibrationWrite(ByVal dat As String) As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "S1"
            Dim SubCmd As String = "W"
            Dim strData As String
            strData = dat
            Dim cmdRet As String = ""
            Dim Ret As Integer
            Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)
            ' Check Return Value 
            If Ret <> 0 Then
                Return Ret
            End If

            ' Calibration Flag
            For i As Integer = 1 To SensorCmdCount
                If cmdRet.Substring(10 + (i - 1) * 2, 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf cmdRet.Substring(10 + (i - 1) * 2, 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next

            ' Return Value
            GasCalibrationWrite = Cls_DockingE2.Ret.Success

        Catch ex As Exception
            GasCalibrationWrite = Cls_DockingE2.Ret.Others

        End Try
    End Function

    Public Overrides Function GasCalibrationCheck() As Integer

    End Function


    ''' <summary>
    ''' Read is set to Nothing first, so a failed read leaves Nothing rather than the previous
    ''' serial number.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Try

            ' Serial Number
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "IN"
            Dim SubCmd As String = "R"
            Dim Ret As Integer
            Dim strData As String = ""
            Dim cmdRet As String = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)

            ' Check Return Value 
            If Ret <> 0 Then
                Return Ret
            End If

            ' No serial number set
            If cmdRet.Substring(10, 20).Trim = "" Then
                ' A blank 20-character field is replaced by 20 dashes. Otherwise the raw 20
                ' characters, including any padding, are stored.
                m_SerialNumber.Read = "--------------------"
            Else
                ' Serial Number
                m_SerialNumber.Read = cmdRet.Substring(10, 20)
            End If


            ' Return Value
            SerialNumberRead = Cls_DockingE2.Ret.Success

        Catch ex As Exception
            SerialNumberRead = Cls_DockingE2.Ret.Others

        End Try


    End Function

    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "IN"
            Dim SubCmd As String = "W"
            Dim Ret As Integer
            Dim strData As String = sno.PadRight(20)
            Dim cmdRet As String = ""
            Dim i As Integer = 1
            ' The number is written and the echo at index 10 compared, repeating until they match.
            ' With MaxRetry 3, a persistent mismatch gives four sends (i = 1 to 4) before
            ' SettingError, each with its own internal retries. PadRight never shortens, so a
            ' value longer than 20 characters is sent and compared whole.
            Do
                Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)

                ' Check Return Value 
                If Ret <> 0 Then
                    Return Ret
                End If

                ' Check serial number
                If strData = cmdRet.Substring(10, strData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                i += 1
            Loop
            ' The stored value is the device's 20-character echo, not sno.
            m_SerialNumber.Read = cmdRet.Substring(10, 20)
            ' Return Value
            SerialNumberWrite = Cls_DockingE2.Ret.Success

        Catch ex As Exception
            SerialNumberWrite = Cls_DockingE2.Ret.Others
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Unlike SerialNumberRead, a blank field is stored as returned, with no dash placeholder.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer

        Try


            ' Manufacture Number
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "HN"
            Dim SubCmd As String = "R"
            Dim Ret As Integer
            Dim strData As String = ""
            Dim cmdRet As String = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)

            ' Check Return Value 
            If Ret <> 0 Then
                Return Ret
            End If

            ' Manufacture Number
            m_ManufactureNumber.Read = cmdRet.Substring(10, 20)

            ' Return Value
            ManufactureNumberRead = Cls_DockingE2.Ret.Success

        Catch ex As Exception

            ManufactureNumberRead = Cls_DockingE2.Ret.Others

        End Try

    End Function


    ''' <summary>
    ''' This follows the same write-and-compare loop as SerialNumberWrite, using the HN command, so
    ''' SettingError likewise follows MaxRetry + 1 mismatched echoes.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer


        Try
            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "HN"
            Dim SubCmd As String = "W"
            Dim Ret As Integer
            Dim strData As String = sno.PadRight(20)
            Dim cmdRet As String = ""
            Dim i As Integer = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)

                ' Check Return Value 
                If Ret <> 0 Then
                    Return Ret
                End If

                ' Check manufacture number
                If strData = cmdRet.Substring(10, strData.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return Cls_DockingE2.Ret.SettingError
                End If
                i += 1
            Loop
            ' Manufacture Number
            m_ManufactureNumber.Read = cmdRet.Substring(10, 20)
            ' Return Value
            ManufactureNumberWrite = Cls_DockingE2.Ret.Success

        Catch ex As Exception
            ManufactureNumberWrite = Cls_DockingE2.Ret.Others
        End Try


    End Function


    Public Overrides Function StationIDRead() As Integer

        Try

            '----------------------
            ' StationIDRead Command
            '----------------------

            m_CommTimeOut = g_Setting.TimeOutA

            ' Make Commnad String and Send Command
            Dim CmdStr As String = "XS"
            Dim SubCmd As String = "R"
            Dim Ret As Integer
            Dim strData As String = ""
            Dim cmdRet As String = ""

            ' 128 separate XS reads are made, with the index sent as four hex digits (10 becomes
            ' "000A", 127 becomes "007F"). A 16-character ID is taken from index 15 of each reply.
            For i As Integer = 0 To 127
                strData = Hex(i).PadLeft(4, "0"c)
                cmdRet = ""
                Ret = MakeCmdStrAndSendCmdStr(CmdStr, SubCmd, strData, CTRL_EOT, cmdRet)

                ' Check Return Value 
                If Ret <> 0 Then
                    ' A failed read stops the loop. Entries already read stay updated and later
                    ' ones keep their earlier contents.
                    Return Ret
                End If
                ' Station ID 
                m_StationID.Read.List(i) = cmdRet.Substring(15, 16)
            Next

            ' Return Value
            StationIDRead = Cls_DockingE2.Ret.Success

        Catch ex As Exception
            ' This is the only method here that logs the exception message and stack trace before
            ' returning Ret.Others.
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            StationIDRead = Cls_DockingE2.Ret.Others

        End Try

    End Function


End Class
