' Drives one Series03 gas instrument over the cradle's serial link using framed ASCII commands,
' and stores each reply's fields in members inherited from BaseDevice. The constructor sizes the
' per-sensor arrays for a single sensor and sets the fixed log-layout values. Every command method
' follows the same path: it sets m_CommTimeOut from g_Setting.TimeOutA, builds the command,
' subcommand and data, then calls MakeCmdStrAndSendCmdStr. That call frames the text, retries it
' and validates the reply. The method then slices the reply at fixed offsets, starting at
' character 10, into the matching m_ field, where the caller reads it after a 0 return.
Option Explicit On
Partial Public Class Series03
    Inherits BaseDevice

#Region " Save Structure and Wizard member  "

#Region " Class Members "
    'Head area
    Protected SnapSectorSp As Long
    Protected SnapSectorEp As Long
    Protected SnapSectorSz As Long

#End Region

#Region "Setup menu( only kind value)"
    ''' <summary>
    ''' Setup-menu reply holders. Each type's numeric suffix is kept exactly as declared and only
    ''' selects a structure shape.
    ''' </summary>
    Protected m_ADValueAdd As StructureCommandResponse38


    Protected m_AlarmPattern2 As StructureCommandResponse4
    Protected m_AutoStopTime As StructureCommandResponse4
    Protected m_AutoResetTime As StructureCommandResponse4
    Protected m_PasswordProtection As StructureCommandResponse20
    Protected m_BumpReminder As StructureCommandResponse4
    Protected m_BumpPeriodCheckMethod As StructureCommandResponse4
    Protected m_BuzzerSelection As StructureCommandResponse4
    Protected m_SPENo As StructureCommandResponse9
    Protected m_spanAllowDisp As StructureCommandResponse4
    Protected m_AfterFail As StructureCommandResponse4
    Protected m_StartDate As StructureCommandResponse9
    Protected m_TWAisAmount As StructureCommandResponse4


    Protected m_AutoWakeUP As StructureCommandResponse4
    Protected m_AutoWakeUpTime As StructureCommandResponse9


    Protected m_AutoCalTime As StructureCommandResponse4
    Protected m_AlarmTest As StructureCommandResponse4


    ''' <summary>
    ''' Held as a Short, unlike the structure-typed setup fields above it.
    ''' </summary>
    Private m_PumpOffDisplay As Short

#If False Then ' duplicate of Series03.DeviceLogTables.vb (the fuller copy), left out of the build
    Class GasIntervalBaseInfoType
        Public Rec_TryID As Long
        'Head area
        Public Data As String
        Public DataSize As Long
    End Class
    Class GasIntervalListDataType
        Public Name As String
        Public Unit As String
        Public FullScale As Single
        Public Digit As Single
    End Class
    Class GasIntervalEventType
        'Head area
        Public Ch As Long
        Public EventNo As Long
        Public Year As Integer
        Public Month As Integer
        Public Day As Integer
        Public Hour As Integer
        Public Minute As Integer
        Public Second As Integer
        Public EventType As Long
        Public EventCode As Long
        Public EventDetailCode As Long

    End Class
#End If

    ''' <summary>
    ''' Gas-interval working buffers. VB array bounds are upper indexes, so GasLists(1) holds two
    ''' entries and GasEvents(2048) holds 2049.
    ''' </summary>
    Private GasBase As GasIntervalBaseInfoType 'TumamiBinary
    Private tmpGasBase As GasIntervalBaseInfoType 'TumamiBinary
    Private GasLists(1) As GasIntervalListDataType
    Private tmpGasLists(1) As GasIntervalListDataType
    Private GasEvents(2048) As GasIntervalEventType
    Private TimeCount(1) As Long
    Private cntEvent As Integer
    Private curDate As Date
    Private mBinDumpPath As String
    Private mUnitEventCount As Long
    Private mEventCount As Long
    'Wizard Trend
#If False Then ' duplicate of Series03.DeviceLogTables.vb (the fuller copy), left out of the build
    Structure GasAlarmValuesType
        Dim Val As Single
        Dim StatusAlarm As Integer
        Dim StatusEvent As Integer
        <VBFixedArray(1)> Dim Reserve() As Byte
    End Structure

    Class SnapValuesType
        Public Val As Single
        Public StatusAlarm As Integer
        Public over As Integer
    End Class
#End If

    ''' <summary>
    ''' GasDatas(1024) gives 1025 slots, and GasDataHist(1, 512) gives 2 by 513 entries.
    ''' </summary>
    Private GasDatas(1024) As GasAlarmValuesType
    Private mDataCount As Long

    Private GasDataHist(1, 512) As GasHistoryValuesType

    Private GasDatasSnap(1) As SnapValuesType

#End Region


#End Region
#Region "AD Value "
    ''' <summary>
    ''' Configures the object for one sensor. Every per-sensor array is sized SensorCmdCount - 1 =
    ''' 0, so each holds only index 0. Some arrays use fixed bounds instead, such as (1) for two
    ''' entries, (6) for seven AD channels, and (127) for 128 station and user IDs. ReDim without
    ''' Preserve creates fresh arrays, so this sizing belongs only in construction.
    ''' </summary>
    Public Sub New()
        m_SensorCount = 1
        m_SensorCmdCount = 1
        m_SensorDataCount = 1
        m_Model = "03-Series"

        ReDim m_Sensor(m_SensorCmdCount - 1)

        ReDim m_Point.Read.Point(SensorCmdCount - 1)

        ReDim m_unit.Read.Data(SensorCmdCount - 1)
        ReDim m_SensorType.Read.Type(SensorCmdCount - 1)

        ReDim m_Ratio.Read.Data(1)
        ReDim m_FullScale.Read.Data(SensorCmdCount - 1)

        ReDim m_name.Read.Data(1)
        ReDim m_digit.Read.Data(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Read.SensorValue(1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_GasCalibration.Read.SensorValue(SensorCmdCount - 1)
        ReDim m_GasCalibration.Write.SensorIsOK(SensorCmdCount - 1)
        ReDim m_ZeroCalibration.Write.SensorIsOK(SensorCmdCount - 1)

        ReDim m_BumpResult.Read.judge(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.result(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.test(SensorCmdCount - 1)
        ReDim m_BumpResult.Read.execDate(SensorCmdCount - 1)

        ReDim m_StationID.Read.List(127)
        ReDim m_UserID.Read.List(127)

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

        ReDim m_ADValue.Read.Ch(6)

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

        ' The battery and flow values below are plain numbers handed to inherited fields; they are
        ' set as given and not interpreted here.
        m_battery.Read = 0


        m_FlowError = 2000

        m_BatteryErrorAlkali = 2060
        m_BatteryErrorNiMH = 2060

        ' Flash layout values for each log area: start (Sp), end (Ep) and size (Sz). In several
        ' areas, such as calibration and the two event areas, start and end are equal.
        IntervalSectorSp = &H1800
        IntervalSectorEp = &H50C0
        IntervalSectorSz = &H40

        CalibrationSectorSp = &H6500
        CalibrationSectorEp = &H6500
        CalibrationSectorSz = &HA00

        AlarmTrendSectorSp = &H200
        AlarmTrendSectorEp = &HB00
        AlarmTrendSectorSz = &H900
        AlarmTrendSectorGap = &H1F0

        AlarmHeadSectorSp = &H200
        AlarmHeadSectorEp = &HB00
        AlarmHeadSectorSz = &H900


        EventAlarmSectorSp = &H5100
        EventAlarmSectorEp = &H5100
        EventAlarmSectorSz = &HA00

        EventTroubleSectorSp = &H5B00
        EventTroubleSectorEp = &H5B00
        EventTroubleSectorSz = &HA00

        SnapSectorSp = &H0
        SnapSectorEp = &H0
        SnapSectorSz = &H0

        PowerSectorSp = 0
        PowerSectorEp = 0
        PowerSectorSz = &H200

        ' Record sizes for each log type. LG_ALARM_EVENT_SZ evaluates to &H10 * 8 = 128, matching
        ' the other 128-byte records.
        LG_POWER_SZ = 16
        LG_CALIBRATION_SZ = &H80
        LG_ALARM_EVENT_SZ = &H10 * 8
        LG_TROUBLE_EVENT_SZ = 128
        LG_SNAP_REC_SZ = 128
        LG_ALARM_HEAD_SZ = 128
        LG_ALARM_DATA_SZ = 4
        LG_ALARM_RECORD = 360

        ' The trailing & makes this a Long literal, 32768.
        FLASH_SIZE = &H8000&
        IRDA_GETN = 64
    End Sub
#End Region


#Region "solve the commucate(communication)"
    ''' <summary>
    ''' Builds one framed command and sends it up to g_Setting.MaxRetry times, returning 0 on
    ''' success or a negative code. The frame is STX, "00", chnl, cmd, ",", subcmd, ",", data, ETX,
    ''' then the two-character sum from CalculateSum, then endStr. For example, cmd "SZ" and subcmd
    ''' "R" with the default channel give STX "0002SZ,R," ETX, and the reply's data starts at index
    ''' 10.
    ''' </summary>
    Public Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, _
                        ByVal subcmd As String, ByVal data As String, _
                        ByVal endStr As String, ByRef retStr As String, _
                        Optional ByVal chkPos As Short = 10, Optional ByVal chnl As String = "02") As Integer
        Dim SerialNO As String
        SerialNO = "00"
        '
        Dim cmdStr As String
        cmdStr = Chr(2) & SerialNO & chnl & cmd & "," + subcmd + _
                    "," & data & Chr(3)
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
        '
        Dim i As Integer
        Dim ErrStr As String
        Dim tmp As Integer
        ' Each attempt clears retStr and raises SetPortSignal around the send, so the form shows
        ' port activity only while Cradle.SendCommand is running.
        For i = 1 To g_Setting.MaxRetry
            '
            If i > 1 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") ]")
            End If
            '
            retStr = ""
            g_MainForm.SetPortSignal = True
            tmp = Cradle.SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False
            '
            If tmp = -1 Then
                ErrStr = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ErrStr)
            End If
            '
            If tmp = 0 Then
                ' A reply shorter than 10 characters has no room for the header plus one data
                ' character, so it is rejected before the Substring calls below could throw.
                If retStr.Length < 10 Then
                    tmp = -4
                Else
                    If retStr.Substring(0, 1) <> Chr(2) Then tmp = -4
                    ' The first 8 characters are STX, serial, channel, the command letters and the
                    ' first comma. A reply must echo these, but the subcommand letter is not
                    ' compared.
                    If retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then tmp = -4
                End If
            End If
            '
            If tmp = 0 Then
                If Not ChechSum(retStr) Then
                    tmp = -2
                End If
            End If
            '
            If tmp = 0 Then
                ' chkPos defaults to 10, the first character after the echoed header. A NAK there
                ' gives -3, and Chr(26) there gives -5.
                If retStr.Substring(chkPos, 1) = NAK Then
                    tmp = -3
                End If
                If retStr.Substring(chkPos, 1) = Chr(26) Then
                    tmp = -5
                End If
            End If
            '
            If i > 1 Or tmp <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & tmp & " ]")
            End If

            ' -5 ends the method at once with no further retry, in the same way as success;
            ' callers in this class treat any nonzero result as a failure.
            If tmp = 0 Or tmp = -5 Then
                Return tmp
            End If


            ' Only codes that are negative and not -1, -3 or -4 (in practice -2, a checksum
            ' mismatch) switch the next attempt to send NAK in place of the data. Timeouts, NAK
            ' replies and header errors resend the original command unchanged.
            If ((tmp < 0) AndAlso (tmp <> -1)) And _
                (tmp <> -3) And (tmp <> -4) Then
                ' retry again
                cmdStr = Chr(2) & SerialNO & chnl & cmd & "," + subcmd + _
                "," & NAK & Chr(3)
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            Else
                cmdStr = Chr(2) & SerialNO & chnl & cmd & "," + subcmd + _
                    "," & data & Chr(3)
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            End If
        Next i
        ' Reached only when every attempt failed. The message reflects the last attempt's code,
        ' and that code is returned.
        ErrStr = "Command " & cmd & " "
        Select Case tmp
            Case -1
                ErrStr &= "Timeout error"
            Case -2
                ErrStr &= "Check sum error"
            Case -3
                ErrStr &= "Response error"
            Case -4
                ErrStr &= "Header error"
            Case Else
                ErrStr &= "COM error"
        End Select
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ErrStr)
        Return tmp
    End Function
    ''' <summary>
    ''' Binary counterpart of MakeCmdStrAndSendCmdStr. It builds the same frame on the fixed channel
    ''' "02" and asks Cradle.SendCommand for bytelen raw bytes in retBin. Nothing here checks the
    ''' header or checksum of the reply, so any nonzero result from the cradle simply triggers a
    ''' resend of the identical command.
    ''' </summary>
    Public Function SendStrReceiveBin(ByVal cmd As String, _
                ByVal subcmd As String, _
                ByVal data As String, _
                ByVal endStr As String, _
            ByRef retBin As Byte(), _
            ByVal bytelen As Integer) As Integer
        Dim SerialNO As String
        SerialNO = "00"
        '
        Dim chnl As String
        chnl = "02"
        '
        Dim cmdStr As String
        cmdStr = Chr(2) & SerialNO & chnl & cmd & "," + subcmd + _
                    "," & data & Chr(3)
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
        '
        Dim i As Integer
        Dim ErrStr As String, tmp As New Integer
        '
        For i = 1 To g_Setting.MaxRetry
            '
            If i > 1 Then
                g_MainForm.WriteLogList(2, "#" & chnl & " [ " & cmd & " " & subcmd & " (" & i & ") ]")
            End If
            '
            g_MainForm.SetPortSignal = True
            tmp = Cradle.SendCommand(cmdStr, retBin, bytelen)
            g_MainForm.SetPortSignal = False
            '
            If tmp = -1 Then
                ErrStr = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ErrStr)
            End If
            '
            If i > 1 Or tmp <> 0 Then
                g_MainForm.WriteLogList(2, "#" & Cradle.CommPort & " [ " & cmd & " " & subcmd & " (" & i & ") -> " & tmp & " ]")
            End If
            '
            If tmp = 0 Then
                Return tmp
            End If
            '
            cmdStr = Chr(2) & SerialNO & chnl & cmd & "," + subcmd + _
            "," & data & Chr(3)
            cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
        Next i
        ErrStr = "Command " & cmd & " "
        Select Case tmp
            Case -1
                ErrStr &= "Timeout error"
            Case -2
                ErrStr &= "Check sum error"
            Case -3
                ErrStr &= "Response error"
            Case -4
                ErrStr &= "Header error"
            Case Else
                ErrStr &= "COM error"
        End Select
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ErrStr)
        Return tmp
    End Function

    ''' <summary>
    ''' Checks a reply's trailing two-character sum. InStr is 1-based, so Substring(0, InStr(...))
    ''' keeps everything up to and including ETX. The sum is read from Length - 3, which assumes
    ''' exactly one terminator character after it. For a 20-character reply, the sum is characters
    ''' 17 and 18, and character 19 is the terminator.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim chkstr, ChkSumByte As String
        chkstr = cmdStr.Substring(0, InStr(cmdStr, Chr(CHAR_ETX)))
        ChkSumByte = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(chkstr) = ChkSumByte Then
            Return True
        Else
            Return False
        End If
    End Function


#End Region


#Region "Zero Calibration "


    ''' <summary>
    ''' Reads the stored zero-calibration value for each sensor. Each value is an 8-character hex
    ''' field, and fields are 9 characters apart (value plus separator), starting at offset 10. With
    ''' one sensor only characters 10 to 17 are read. A reply too short for these reads throws,
    ''' which becomes ERR_EXECPTION.
    ''' </summary>
    Public Overrides Function ZeroCalibrationRead() As Integer
        Try
            Dim tmp As Integer
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "SZ"
            subcmd = "R"

            data = ""

            tmpstr = ""

            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)

            If tmp <> 0 Then
                Return tmp

            End If
            Dim index As Integer
            Dim tmpval As String
            For index = 1 To SensorCmdCount
                tmpval = tmpstr.Substring(10 + (index - 1) * 9, 8).Trim
                ' An all-D field is stored as -1 in place of a converted value, so callers can
                ' tell that no reading exists.
                If tmpval = "DDDDDDDD" Then
                    m_ZeroCalibration.Read.SensorValue(index - 1) = -1
                Else
                    m_ZeroCalibration.Read.SensorValue(index - 1) = Hex2Single(tmpval)
                End If
            Next index
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    ''' <summary>
    ''' Sends the zero-calibration write command with empty data; it only confirms that the exchange
    ''' succeeded and parses nothing from the reply.
    ''' </summary>
    Public Overrides Function ZeroCalibrationWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "SZ"
            subcmd = "W"

            data = ""

            tmpstr = ""

            Dim tmp As Integer
            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)

            If tmp <> 0 Then
                Return tmp

            End If
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    ''' <summary>
    ''' Reads one result character per sensor, packed next to each other from offset 10. "1" is
    ''' stored as SensorIsOK 0 and "0" as 1. Any other character leaves that sensor's previous value
    ''' unchanged.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer

        Try
            Dim tmp As Integer
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "SZ"
            subcmd = "C"

            data = ""

            tmpstr = ""

            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)

            If tmp <> 0 Then
                Return tmp

            End If

            Dim index As Integer
            For index = 1 To SensorCmdCount
                If tmpstr.Substring(10 + (index - 1), 1) = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(index - 1) = 0

                ElseIf tmpstr.Substring(10 + (index - 1), 1) = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(index - 1) = 1
                End If

            Next index
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function

    ''' <summary>
    ''' Reads the span-calibration values with the same 9-character stride and all-D rule as
    ''' ZeroCalibrationRead.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer
        Try
            Dim tmp As Integer
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd, subcmd, data, tmpstr As String

            cmd = "S1"
            subcmd = "R"

            data = ""

            tmpstr = ""

            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)

            If tmp <> 0 Then
                Return tmp
            End If

            ' When the first data character is an ACK, the reply carries no values. The method
            ' returns 0 and leaves m_GasCalibration.Read.SensorValue as it was.
            If tmpstr.Substring(10, 1) = Chr(CHAR_ACK) Then
                Return 0
            End If

            Dim index As Integer
            Dim tmpsingle As String
            For index = 1 To SensorCmdCount
                tmpsingle = tmpstr.Substring(10 + (index - 1) * 9, 8).Trim
                If tmpsingle = "DDDDDDDD" Then
                    m_GasCalibration.Read.SensorValue(index - 1) = -1
                Else
                    m_GasCalibration.Read.SensorValue(index - 1) = Hex2Single(tmpsingle)
                End If
            Next index
            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
    ''' <summary>
    ''' Only isExec(0) is sent, turned into a one-character data field by Bool2OneZero. The reply's
    ''' per-sensor flags sit 2 characters apart (flag plus separator) and use the same inverted 1/0
    ''' mapping as ZeroCalibrationCheck.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
        Try
            Dim tmp As Integer
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd, subcmd, data, tmpstr As String

            cmd = "S1"
            subcmd = "W"

            data = g_ClsStringHandler.Bool2OneZero(isExec(0))
            tmpstr = ""

            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)

            If tmp <> 0 Then
                Return tmp
            End If

            Dim index As Integer
            For index = 1 To SensorCmdCount
                If tmpstr.Substring(10 + (index - 1) * 2, 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(index - 1) = 0
                ElseIf tmpstr.Substring(10 + (index - 1) * 2, 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(index - 1) = 1
                End If
            Next index

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function


    Public Overrides Function GasCalibrationCheck() As Integer

    End Function

#End Region

#Region "serial number"

    ''' <summary>
    ''' Clears the stored serial number first, so any failed exchange or exception leaves it as
    ''' Nothing instead of a stale value.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "IN"
            subcmd = "R"

            data = ""

            tmpstr = ""

            Dim tmp As Integer
            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)
            If tmp <> 0 Then
                Return tmp
            End If
            ' The serial number is a fixed 20-character field at offset 10. An all-blank field is
            ' stored as 20 dashes so that something is always shown.
            If tmpstr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = tmpstr.Substring(10, 20)
            End If

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try

    End Function
    ''' <summary>
    ''' Writes the serial number and then checks the device's echo. The value is padded to 20
    ''' characters, and PadRight never shortens it, so a longer input is sent and compared at full
    ''' length. The whole exchange is repeated until the echoed text matches. Each repeat is a full
    ''' MakeCmdStrAndSendCmdStr call with its own inner retries.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "IN"
            subcmd = "W"

            data = sno.PadRight(20)

            tmpstr = ""

            Dim tmp As Integer
            Dim Retry As Integer = 1
            Do
                tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)
                If tmp <> 0 Then
                    Return tmp
                End If

                If data = tmpstr.Substring(10, data.Length) Then
                    Exit Do
                End If

                ' Retry starts at 1 and is checked after a mismatch, so with MaxRetry = 3 the
                ' write is sent up to 4 times before ERR_RETRYOVER is returned.
                If Retry > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                Retry += 1
            Loop
            ' On success the echoed 20 characters become the cached read value, so no separate
            ' read is needed afterwards.
            m_SerialNumber.Read = tmpstr.Substring(10, 20)

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
#End Region
#Region " manufacture number read and write"
    ''' <summary>
    ''' Same layout as SerialNumberRead, a 20-character field at offset 10, but a blank field is
    ''' stored as it is, without dash substitution.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer
        Try
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "HN"
            subcmd = "R"

            data = ""

            tmpstr = ""

            Dim tmp As Integer
            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)
            If tmp <> 0 Then
                Return tmp
            End If
            m_ManufactureNumber.Read = tmpstr.Substring(10, 20)

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try

    End Function

    ''' <summary>
    ''' Same echo-verify loop as SerialNumberWrite, with up to MaxRetry + 1 full sends before
    ''' ERR_RETRYOVER. It caches the echoed 20 characters on success.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "HN"
            subcmd = "W"

            data = sno.PadRight(20)

            tmpstr = ""

            Dim tmp As Integer
            Dim Retry As Integer = 1
            Do
                tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)
                If tmp <> 0 Then
                    Return tmp
                End If

                If data = tmpstr.Substring(10, data.Length) Then
                    Exit Do
                End If

                If Retry > g_Setting.MaxRetry Then
                    Return CommErr.ERR_RETRYOVER
                End If
                Retry += 1
            Loop
            m_ManufactureNumber.Read = tmpstr.Substring(10, 20)

            Return 0
        Catch ex As Exception
            Return CommErr.ERR_EXECPTION
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Stores the 16 characters after the header in m_Station. Unlike the other command methods
    ''' here, it logs the exception message and stack trace before returning ERR_EXECPTION.
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer
        Try
            Dim tmp As Integer
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subcmd, data, tmpstr As String

            cmd = "XS"
            subcmd = "R"

            data = ""

            tmpstr = ""

            tmp = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(CHAR_EOT), tmpstr)

            If tmp <> 0 Then
                Return tmp

            End If
            m_Station = tmpstr.Substring(10, 16)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return CommErr.ERR_EXECPTION
        End Try

    End Function

End Class
