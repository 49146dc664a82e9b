' Saves the device's current settings as rows in four log tables, converts the station and user ID
' lists to and from separator-delimited text, maps a sensor channel to a port, and declares record
' structures for gas logs. Each Insert_ routine builds one INSERT statement by appending column
' names and then values in the same order. Every value is formatted with logOleDB.Val2SqlStr, and
' the statement is run through ExecuteSql. Because the caller supplies newID, one ID can link rows
' in SETUP2012, OTHER2012, FACTORY2012 and INTERNAL2012. The CSV export numbers its rows from 1,
' and the import puts the second field of each CRLF-ended line back into the list by position.
Imports System.Data.OleDb
Imports JRO
Partial Public Class Series03
    Inherits BaseDevice

#Region "データベース操作"
    ''' <summary>
    ''' The column list and the value list are matched only by position, so a new column must get
    ''' its value at the same place in the second list. Most values come from a setting's Read, but
    ''' the bump settings come from BumpCond fields and PumpOffDisplay is passed as it is.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)

        Dim sqlBody As String

        sqlBody = "INSERT INTO SETUP2012("
        sqlBody += "ID, "
        sqlBody += "BUMP_LIMIT,"
        sqlBody += "BUMP_REMINDER,"
        sqlBody += "BUMP_PAST_DUE_ACT,"
        sqlBody += "BUMP_TIME,"
        sqlBody += "BUMP_TOLERANCE,"
        sqlBody += "BUMP_CAL_TIME,"
        sqlBody += "BUMP_FAIL_CAL,"
        sqlBody += "DISP_MAX_SPAN,"
        sqlBody += "CONFIRMATION_BEEP,"
        sqlBody += "OVERWRITE,"
        sqlBody += "CAL_LIMIT,"
        sqlBody += "CAL_REMINDER,"
        sqlBody += "CAL_PAST_DUE_ACT,"
        sqlBody += "ID_DISP,"
        sqlBody += "PUMP_ONOFF_DISP,"
        sqlBody += "SENSOR_START,"
        sqlBody += "BUZZER_SELECT,"
        sqlBody += "ONE_TOUCH_CAL_TIME,"
        sqlBody += "WAKEUP_TIME,"
        sqlBody += "AUTO_WAKEUP,"
        sqlBody += "FAIL_ACT,"
        sqlBody += "BACKLIGHT_TIME,"
        sqlBody += "AUTO_ZERO,"
        sqlBody += "DEMAND_ZERO,"
        sqlBody += "POWER_OFF_PASSWORD_ONOFF,"
        sqlBody += "PASSWORD_ONOFF,"
        ' The brackets make the SQL read PASSWORD as a column name rather than as a keyword.
        sqlBody += "[PASSWORD]"
        sqlBody += ") VALUES ("

        ' newID is written as a bare number with CStr and does not go through Val2SqlStr. The last
        ' value has no trailing comma, so the closing ")" finishes the list.
        sqlBody += CStr(newID) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpInterval.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpReminder.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpPeriodCheckMethod.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpCond.BumpTime) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpCond.threshold) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpCond.BumpFailCalTime) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpCond.BumpFailCal) + ","
        sqlBody += logOleDB.Val2SqlStr(DispMaxSpan.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(ConfirmationBeep.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(CalibrationInterval.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(CalibrationReminder.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(IDVisibleOnOff.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(PumpOffDisplay) + ","
        sqlBody += logOleDB.Val2SqlStr(SensorStartDate.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(BuzzerSelection.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(AutoCalTime.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(AutoWakeUpTime.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(AutoWakeUP.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(FailAct.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(LCDBacklightTime.Read) + ","

        sqlBody += logOleDB.Val2SqlStr(AutoZero.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) + ","
        ' The Used member of the password protection setting fills POWER_OFF_PASSWORD_ONOFF, while
        ' PasswordOnOff fills PASSWORD_ONOFF.
        sqlBody += logOleDB.Val2SqlStr(PasswordProtection.Read.Used) + ","
        sqlBody += logOleDB.Val2SqlStr(PasswordOnOff.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(Password.Read)

        sqlBody += ")"

        logOleDB.ExecuteSql(sqlBody)
    End Sub

    ''' <summary>
    ''' OXY_ALARM_TYPE is included only when Model is exactly "OX-03". The column and its value use
    ''' the same test, so the column count and value count stay equal; for any other model the
    ''' column is left out of the statement.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)

        Dim sqlBody As String

        sqlBody = "INSERT INTO OTHER2012("
        sqlBody += "ID, "
        sqlBody += "SPEC_NO,"
        sqlBody += "FACTORY_SERIAL,"
        sqlBody += "BUMP_FUNC,"
        If Me.Model = "OX-03" Then sqlBody += "OXY_ALARM_TYPE,"
        sqlBody += "TWA_TYPE,"
        sqlBody += "DESTINATION,"
        sqlBody += "BATTERY"
        sqlBody += ") VALUES ("

        sqlBody += CStr(newID) + ","
        sqlBody += logOleDB.Val2SqlStr(SPENo.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(ManufactureNumber.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(BumpFunc.Read) + ","
        If Me.Model = "OX-03" Then sqlBody += logOleDB.Val2SqlStr(OxyAlarmType.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(TWAtype.Read) + ","
        ' The DESTINATION column is filled from the Language setting.
        sqlBody += logOleDB.Val2SqlStr(Language.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(Battery.Read)

        sqlBody += ")"

        logOleDB.ExecuteSql(sqlBody)
    End Sub

    ''' <summary>
    ''' HC_MODE takes FlammablePattern.Data1. The three data fields of LBMode fill LBMODE,
    ''' BARHOLE_TIME and LEAK_BUZZER in that order.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)

        Dim sqlBody As String

        sqlBody = "INSERT INTO FACTORY2012("
        sqlBody += "ID, "
        sqlBody += "HC_MODE,"
        sqlBody += "ALARM_PATTERN,"
        sqlBody += "ALARM_PATTERN2ND,"

        sqlBody += "LBMODE,"
        sqlBody += "BARHOLE_TIME,"
        sqlBody += "LEAK_BUZZER,"

        sqlBody += "ALARM_SILENCE,"
        sqlBody += "LUNCH_BREAK,"
        sqlBody += "DATA_LOG_CLEAR"


        sqlBody += ") VALUES ("

        sqlBody += CStr(newID) + ","
        sqlBody += logOleDB.Val2SqlStr(FlammablePattern.Data1) + ","
        sqlBody += logOleDB.Val2SqlStr(AlarmPattern.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(AlarmPattern2.Read) + ","

        sqlBody += logOleDB.Val2SqlStr(LBMode.Data1) + ","
        sqlBody += logOleDB.Val2SqlStr(LBMode.Data2) + ","
        sqlBody += logOleDB.Val2SqlStr(LBMode.Data3) + ","

        sqlBody += logOleDB.Val2SqlStr(AlarmSilenceOnOff.Read) + ","
        ' The LUNCH_BREAK column is filled from LaunchBreakOnOff.
        sqlBody += logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(DataLogClear.Read)

        sqlBody += ")"

        logOleDB.ExecuteSql(sqlBody)
    End Sub

    ''' <summary>
    ''' FLOW_OFFSET is filled from PressureOffset and FLOW_THRESHOLD from FlowValueThreshold.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)

        Dim sqlBody As String

        sqlBody = "INSERT INTO INTERNAL2012("
        sqlBody += "ID, "
        sqlBody += "FLOW_OFFSET,"
        sqlBody += "FLOW_THRESHOLD"

        sqlBody += ") VALUES ("

        sqlBody += CStr(newID) + ","
        sqlBody += logOleDB.Val2SqlStr(PressureOffset.Read) + ","
        sqlBody += logOleDB.Val2SqlStr(FlowValueThreshold.Read)

        sqlBody += ")"

        logOleDB.ExecuteSql(sqlBody)
    End Sub
#End Region

    ''' <summary>
    ''' Returns ch itself when it is below m_SensorCmdCount and the name stored at that index is not
    ''' "---"; otherwise it returns -1. For example, with m_SensorCmdCount = 4, ch = 4 gives -1, and
    ''' ch = 2 with name "---" gives -1.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim port As Short = -1
        ' The empty Then branch keeps port at -1 and skips the name lookup for a channel past the
        ' last sensor command.
        If (ch > m_SensorCmdCount - 1) Then
        Else
            If (m_name.Read.Data(ch) <> "---") Then port = ch
        End If
        ch2port = port
    End Function

#Region "CSV操作"
    ''' <summary>
    ''' Always writes 128 rows, for indexes 0 to 127, so the list must hold at least 128 entries.
    ''' With sep "," the first row is "1," followed by the ID and a CRLF.
    ''' </summary>
    Private Function StationList2Csv(ByVal sep As String) As String
        Dim retStr As String = ""
        Dim row As Integer

        For row = 0 To 127
            retStr += CStr(row + 1) + sep + StationID.Read.List(row) + vbCrLf
        Next
        Return retStr
    End Function
    ''' <summary>
    ''' Only field 1 of each line is stored, and the leading number is ignored, so the lines fill
    ''' list entries in file order. The loop stops when no CRLF is left, which means a final line
    ''' without CRLF is never read. It also stops once the list is full.
    ''' </summary>
    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        Dim lines As Integer
        Dim aryField() As String
        Dim newstr As String
        Dim pos As Integer

        lines = 0
        While (True)
            pos = InStr(Sstr, vbCrLf)
            If (pos = 0) Then
                Exit While
            End If
            newstr = Mid(Sstr, 1, pos - 1)
            aryField = newstr.Split(sep)
            ' A line with no separator has no field 1, so this index lookup fails for it.
            StationID.Read.List(lines) = aryField(1)
            lines += 1
            If (lines = StationID.Read.List.Length) Then
                Exit While
            End If
            ' InStr gives the position of the CR, so the remaining text starts at the LF. That LF
            ' goes into field 0 of the next line, which is discarded, so the stored ID is not
            ' affected.
            Sstr = Mid(Sstr, pos + 1)
        End While

    End Sub
    ''' <summary>
    ''' Uses the same 128-row numbered format as StationList2Csv, but reads the UserID list.
    ''' </summary>
    Private Function UserList2Csv(ByVal sep As String) As String
        Dim retStr As String = ""
        Dim row As Integer

        For row = 0 To 127
            retStr += CStr(row + 1) + sep + UserID.Read.List(row) + vbCrLf
        Next
        Return retStr
    End Function
    ''' <summary>
    ''' Works the same way as Csv2StationList, including the stop rules and the LF carried into
    ''' field 0, but writes into the UserID list.
    ''' </summary>
    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        Dim lines As Integer
        Dim aryField() As String
        Dim newstr As String
        Dim pos As Integer

        lines = 0
        While (True)
            pos = InStr(Ustr, vbCrLf)
            If (pos = 0) Then
                Exit While
            End If
            newstr = Mid(Ustr, 1, pos - 1)
            aryField = newstr.Split(sep)
            UserID.Read.List(lines) = aryField(1)
            lines += 1
            If (lines = UserID.Read.List.Length) Then
                Exit While
            End If
            Ustr = Mid(Ustr, pos + 1)
        End While

    End Sub

#End Region
    ''' <summary>
    ''' One gas alarm log entry: a sequence number, a gas number, a timestamp and an event code.
    ''' </summary>
    Private Structure GasAlarmValuesType
        Dim SeqNo As Long
        Dim GasNo As Integer
        Dim Dates As Date
        Dim Events As Integer
    End Structure
    ''' <summary>
    ''' One history entry with before and after values. It carries display scaling (full scale,
    ''' digit, point, unit) and a second IR_Hi set of scale fields.
    ''' </summary>
    Private Structure GasHistoryValuesType
        Dim SeqNo As Long
        Dim Before As Single
        Dim After As Single
        Dim GasName As String

        Dim BumpJudge As Integer
        Dim LunchBreak As Integer


        Dim FullScale As Single
        Dim Digit As Single
        Dim point As Integer
        Dim unit As String

        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
    End Structure
    ''' <summary>
    ''' Header data for one interval log: when it ran, who and where, the sampling settings, the
    ''' record count, and lo/hi pairs for LEL, ppm and vol.
    ''' </summary>
    Private Structure GasIntervalBaseInfoType
        Dim Names As String
        Dim LogNo As Long
        Dim Dates As Date
        Dim Last As Date
        Dim UserID As String
        Dim StationID As String
        Dim SerialNo As String
        Dim FolderID As String
        Dim Interval As Long
        Dim Sampling As Integer
        Dim BarHole As Boolean
        Dim Dcount As Long
        Dim LunchBreak As Integer
        Dim TWAtype As Integer
        Dim LEL_lo As Long
        Dim LEL_hi As Long
        Dim ppm_lo As Long
        Dim ppm_hi As Long
        Dim vol_lo As Long
        Dim vol_hi As Long
    End Structure
    ''' <summary>
    ''' Holds exactly six per-gas event fields, so each record carries events for at most six gases.
    ''' </summary>
    Private Structure GasIntervalEventType
        Dim SeqNo As Long
        Dim Dates As Date

        Dim Gas1Event As Integer
        Dim Gas2Event As Integer
        Dim Gas3Event As Integer
        Dim Gas4Event As Integer
        Dim Gas5Event As Integer
        Dim Gas6Event As Integer

        Dim BaseDate As Date
        Dim CommonData As String
    End Structure
    ''' <summary>
    ''' Per-gas summary for an interval log: scaling, average, max and min with their times, alarm
    ''' levels, and a CanInsert flag.
    ''' </summary>
    Private Structure GasIntervalListDataType
        Dim Names As String
        Dim FullScale As Single
        Dim Digit As Single
        Dim Points As Integer
        Dim Units As String
        Dim Avr As Single
        Dim Max As Single
        Dim Min As Single
        Dim MaxDate As Date
        Dim MinDate As Date
        Dim Enabled As Boolean
        Dim Warning As Single
        Dim Alarm As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
        Dim CanInsert As Boolean
    End Structure
    ''' <summary>
    ''' One snapshot sample, with its sequence number, value and event.
    ''' </summary>
    Private Structure SnapValuesType
        Dim SeqNo As Long
        Dim Values As Single
        Dim Events As Single
    End Structure

End Class
