' Copies the device's current setting values into a log database, one row per table, all keyed by
' the caller's newID. Each Insert_ method builds one INSERT statement, formats every value with
' Val2SqlStr, and runs it with ExecuteSql. The rows hold whatever the Read members contain when
' the method is called. The list and table converters turn fixed-size in-memory arrays into
' separator-delimited, CRLF-terminated text for TABLE_DATA2012, and the Csv2 methods parse that
' same layout back. The private structures group per-record fields for alarm, history, interval
' and snapshot data.
Imports DockingE2.BaseCommunication
Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' The column list and the value list are matched only by position, so a new column must go
    ''' into both lists at the same place. Several column names differ from their sources. For
    ''' example, BUMP_LIMIT gets BumpInterval and BUMP_REMINDER_GAS gets BumpLimitChekALL.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sql_cmd = "INSERT INTO SETUP2012("
        sql_cmd = sql_cmd & "ID, "
        sql_cmd = sql_cmd & "BUMP_LIMIT,"
        sql_cmd = sql_cmd & "BUMP_REMINDER,"
        sql_cmd = sql_cmd & "BUMP_REMINDER_GAS,"
        sql_cmd = sql_cmd & "BUMP_PAST_DUE_ACT,"
        sql_cmd = sql_cmd & "BUMP_TIME,"
        sql_cmd = sql_cmd & "BUMP_TOLERANCE,"
        sql_cmd = sql_cmd & "BUMP_CAL_TIME,"
        sql_cmd = sql_cmd & "BUMP_FAIL_CAL,"
        sql_cmd = sql_cmd & "CONFIRMATION_BEEP,"
        sql_cmd = sql_cmd & "OVERWRITE,"
        sql_cmd = sql_cmd & "CAL_LIMIT,"
        sql_cmd = sql_cmd & "CAL_REMINDER,"
        sql_cmd = sql_cmd & "CAL_REMINDER_GAS,"
        sql_cmd = sql_cmd & "CAL_PAST_DUE_ACT,"
        sql_cmd = sql_cmd & "ID_DISP,"
        sql_cmd = sql_cmd & "PUMP_ONOFF_DISP,"
        sql_cmd = sql_cmd & "BACKLIGHT_TIME,"
        sql_cmd = sql_cmd & "AUTO_ZERO,"
        sql_cmd = sql_cmd & "DEMAND_ZERO,"
        sql_cmd = sql_cmd & "PASSWORD_ONOFF,"
        ' The brackets quote PASSWORD as a column identifier. The last column has no trailing
        ' comma, and the last value below has none either.
        sql_cmd = sql_cmd & "[PASSWORD]"
        sql_cmd = sql_cmd & ") VALUES ("
        ' newID is joined as a bare number with no Val2SqlStr formatting, unlike every other
        ' value.
        sql_cmd = sql_cmd & newID & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpInterval.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpReminder.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpLimitChekALL) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpPeriodCheckMethod.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpCond.BumpTime) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpCond.threshold) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpCond.BumpFailCalTime) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpCond.BumpFailCal) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(ConfirmationBeep.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(CalibrationInterval.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(CalibrationReminder.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(CalLimitChekALL) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(IDVisibleOnOff.Read) & ","
        ' PUMP_ONOFF_DISP comes from PumpOffDisplay, and DEMAND_ZERO comes from
        ' DemandZeroSpanFCDisp.Data1, not from a Read member.
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(PumpOffDisplay) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(LCDBacklightTime.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(AutoZero.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(PasswordOnOff.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(Password.Read)
        sql_cmd = sql_cmd & ")"
        logOleDB.ExecuteSql(sql_cmd)
    End Sub

    ''' <summary>
    ''' Writes spec, serial and option settings. DESTINATION is filled from Language.Read and
    ''' BOARD_TYPE from Customize.Read, so the column names alone do not show the sources.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sql_cmd = "INSERT INTO OTHER2012("
        sql_cmd = sql_cmd & "ID, "
        sql_cmd = sql_cmd & "SPEC_NO,"
        sql_cmd = sql_cmd & "FACTORY_SERIAL,"
        sql_cmd = sql_cmd & "BOARD_TYPE,"
        sql_cmd = sql_cmd & "BUMP_FUNC,"
        sql_cmd = sql_cmd & "OXY_ALARM_TYPE,"
        sql_cmd = sql_cmd & "ALARM_FUNC,"
        sql_cmd = sql_cmd & "STEL_TWA_FUNC,"
        sql_cmd = sql_cmd & "DESTINATION,"
        sql_cmd = sql_cmd & "BATTERY,"
        sql_cmd = sql_cmd & "PEAK_BAR_DISP"
        sql_cmd = sql_cmd & ") VALUES ("
        sql_cmd = sql_cmd & newID & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(SPENo.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(ManufactureNumber.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(Customize.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(BumpFunc.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(OxyAlarmType.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(AlarmFunction.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(STEL_TWAFunction.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(Language.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(Battery.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(DispPeakBar.Read)
        sql_cmd = sql_cmd & ")"
        logOleDB.ExecuteSql(sql_cmd)
    End Sub

    ''' <summary>
    ''' LBMode supplies three consecutive columns: LBMODE gets Data1, BARHOLE_TIME gets Data2 and
    ''' LEAK_BUZZER gets Data3. HC_MODE comes from FlammablePattern.Data1.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sql_cmd = "INSERT INTO FACTORY2012("
        sql_cmd = sql_cmd & "ID, "
        sql_cmd = sql_cmd & "HC_MODE,"
        sql_cmd = sql_cmd & "ALARM_PATTERN,"
        sql_cmd = sql_cmd & "LBMODE,"
        sql_cmd = sql_cmd & "BARHOLE_TIME,"
        sql_cmd = sql_cmd & "LEAK_BUZZER,"
        sql_cmd = sql_cmd & "PPM_AUTO,"
        sql_cmd = sql_cmd & "ALARM_SILENCE,"
        sql_cmd = sql_cmd & "LUNCH_BREAK,"
        sql_cmd = sql_cmd & "DATA_LOG_CLEAR"
        sql_cmd = sql_cmd & ") VALUES ("
        sql_cmd = sql_cmd & newID & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(FlammablePattern.Data1) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(AlarmPattern.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(LBMode.Data1) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(LBMode.Data2) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(LBMode.Data3) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(ppmAuto.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(AlarmSilenceOnOff.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(DataLogClear.Read)
        sql_cmd = sql_cmd & ")"
        logOleDB.ExecuteSql(sql_cmd)
    End Sub

    ''' <summary>
    ''' Writes thirteen values after ID in this order: two flow values, five zero values, ShDry for
    ''' PPM_ZERO, then five span values. The two loops depend on this order.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim idx As Integer
        Dim sql_cmd = "INSERT INTO INTERNAL2012("
        sql_cmd = sql_cmd & "ID, "
        sql_cmd = sql_cmd & "FLOW_OFFSET,"
        sql_cmd = sql_cmd & "FLOW_THRESHOLD,"
        sql_cmd = sql_cmd & "LEL_ZERO,"
        sql_cmd = sql_cmd & "OXY_ZERO,"
        sql_cmd = sql_cmd & "H2S_ZERO,"
        sql_cmd = sql_cmd & "CO_ZERO,"
        sql_cmd = sql_cmd & "VOL_ZERO,"
        sql_cmd = sql_cmd & "PPM_ZERO,"
        sql_cmd = sql_cmd & "LEL_SPAN,"
        sql_cmd = sql_cmd & "OXY_SPAN,"
        sql_cmd = sql_cmd & "H2S_SPAN,"
        sql_cmd = sql_cmd & "CO_SPAN,"
        sql_cmd = sql_cmd & "VOL_SPAN"
        sql_cmd = sql_cmd & ") VALUES ("
        sql_cmd = sql_cmd & newID & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(PressureOffset.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(FlowValueThreshold.Read) & ","
        ' Sensor indices 0 to 4 fill LEL_ZERO through VOL_ZERO in column order. Each value gets a
        ' comma because PPM_ZERO and the span values follow.
        For idx = 0 To 4
            sql_cmd = sql_cmd & logOleDB.Val2SqlStr(ZeroCalibration.Read.SensorValue(idx)) & ","
        Next
        ' PPM_ZERO sits between the zero group and the span group, so this line must stay between
        ' the two loops.
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(ShDry.Read) & ","
        For idx = 0 To 4
            ' A comma follows only indices 0 to 3. Index 4 is the last value, so the closing
            ' parenthesis comes right after it.
            sql_cmd = sql_cmd & logOleDB.Val2SqlStr(GasCalibration.Read.SensorValue(idx)) & IIf(idx < 4, ",", "")
        Next
        sql_cmd = sql_cmd & ")"
        logOleDB.ExecuteSql(sql_cmd)
    End Sub

    ''' <summary>
    ''' The three text columns hold tab-separated serialized lists. Csv2UserList, Csv2StationList
    ''' and Csv2HcTable can read them back when given the same tab separator.
    ''' </summary>
    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sql_cmd, undone_sql As String
        undone_sql = ""
        sql_cmd = "INSERT INTO TABLE_DATA2012("
        sql_cmd = sql_cmd & "ID, "
        ' The brackets quote USER as a column identifier.
        sql_cmd = sql_cmd & "[USER],"
        sql_cmd = sql_cmd & "STATION,"
        sql_cmd = sql_cmd & "HC_NO,"
        sql_cmd = sql_cmd & "HC_LIST"
        sql_cmd = sql_cmd & ") VALUES ("
        sql_cmd = sql_cmd & newID & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(UserList2Csv(vbTab)) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(StationList2Csv(vbTab)) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(HcTableNo.Read) & ","
        sql_cmd = sql_cmd & logOleDB.Val2SqlStr(HcTable2Csv(vbTab))
        sql_cmd = sql_cmd & ")"
        logOleDB.ExecuteSql(sql_cmd)
    End Sub

    ''' <summary>
    ''' Maps a channel to a port. It returns -1 when the channel is beyond the last sensor command
    ''' or when that channel's name is "---". Otherwise the port equals the channel. For example,
    ''' with m_SensorCmdCount of 5, ch 5 gives -1, and ch 2 named "CO" gives 2.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim port As Short = -1
        If (ch > m_SensorCmdCount - 1) Then
        Else
            If Not (m_name.Read.Data(ch) = "---") Then port = ch
        End If
        ch2port = port
    End Function

    ''' <summary>
    ''' Always emits 128 lines, numbered from 1, so StationID.Read.List must have at least 128
    ''' entries. With a tab separator, the first line is "1", a tab, List(0), then CRLF.
    ''' </summary>
    Private Function StationList2Csv(ByVal sep As String) As String
        Dim i As Integer
        StationList2Csv = ""
        For i = 0 To 127
            StationList2Csv = StationList2Csv & i + 1 & sep & StationID.Read.List(i) & vbCrLf
        Next
    End Function

    ''' <summary>
    ''' Reads the text line by line and keeps only the second field of each line, Items(1). It stops
    ''' when no CRLF remains or when the list is full. A final line without a trailing CRLF is not
    ''' read.
    ''' </summary>
    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        Dim CRLF_pointer As Integer
        Dim List_seq As Integer
        Dim Items() As String

        List_seq = 0
        Do
            CRLF_pointer = InStr(Sstr, vbCrLf)
            If (CRLF_pointer = 0) Then Exit Do
            ' Each line must contain the separator, or Items(1) is out of range.
            Items = Mid(Sstr, 1, CRLF_pointer - 1).Split(sep)
            StationID.Read.List(List_seq) = Items(1)
            List_seq = List_seq + 1
            ' Stops after the last list slot, so a longer text cannot index past the array.
            If (List_seq = StationID.Read.List.Length) Then Exit Do
            ' Cutting from the character after CR leaves the LF at the front of the rest. The LF
            ' then joins the next line's number field, Items(0), which is never used, so Items(1)
            ' stays clean.
            Sstr = Mid(Sstr, CRLF_pointer + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Same layout as StationList2Csv but from UserID.Read.List, and it needs at least 128 entries.
    ''' </summary>
    Private Function UserList2Csv(ByVal sep As String) As String
        Dim i As Integer
        UserList2Csv = ""
        For i = 0 To 127
            UserList2Csv = UserList2Csv & i + 1 & sep & UserID.Read.List(i) & vbCrLf
        Next
    End Function

    ''' <summary>
    ''' Mirrors Csv2StationList for UserID. It keeps only Items(1) and stops at the last CRLF or
    ''' when the list is full.
    ''' </summary>
    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        Dim CRLF_pointer As Integer
        Dim List_seq As Integer
        Dim Items() As String

        List_seq = 0
        Do
            CRLF_pointer = InStr(Ustr, vbCrLf)
            If (CRLF_pointer = 0) Then Exit Do
            Items = Mid(Ustr, 1, CRLF_pointer - 1).Split(sep)
            UserID.Read.List(List_seq) = Items(1)
            List_seq = List_seq + 1
            If (List_seq = UserID.Read.List.Length) Then Exit Do
            Ustr = Mid(Ustr, CRLF_pointer + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Writes one CRLF-terminated line for each of the five entries, with two halves of five fields
    ''' each. The extra separator after the first half makes the row number repeat as a field. Entry
    ''' 1 becomes these fields: 0 is 1; 1 to 5 are Name0, FullScale0, Digit0, Unit0, Ratio0; 6 is 1;
    ''' 7 to 11 are Name1, FullScale1, Digit1, Unit1, Ratio1.
    ''' </summary>
    Private Function HcTable2Csv(ByVal sep As String) As String
        Dim i, j As Integer
        HcTable2Csv = ""
        For j = 0 To 4
            For i = 0 To 1
                HcTable2Csv = HcTable2Csv & j + 1
                HcTable2Csv = HcTable2Csv & sep & HcTable.Read(j).Name(i)
                HcTable2Csv = HcTable2Csv & sep & HcTable.Read(j).FullScale(i)
                HcTable2Csv = HcTable2Csv & sep & HcTable.Read(j).Digit(i)
                HcTable2Csv = HcTable2Csv & sep & HcTable.Read(j).Unit(i)
                HcTable2Csv = HcTable2Csv & sep & HcTable.Read(j).Ratio(i)
                If i = 0 Then HcTable2Csv = HcTable2Csv & sep
            Next
            HcTable2Csv = HcTable2Csv & vbCrLf
        Next
    End Function

    ''' <summary>
    ''' Reads the field positions written by HcTable2Csv: 1 to 5 for the first half and 7 to 11 for
    ''' the second. Fields 0 and 6 are the row numbers and are skipped. Each numeric field, Digit
    ''' included, goes through CSng, so it must parse as a number.
    ''' </summary>
    Private Sub Csv2HcTable(ByVal sep As String, ByVal Sstr As String)
        Dim CRLF_pointer As Integer
        Dim List_seq As Integer
        Dim Items() As String

        List_seq = 0
        Do
            CRLF_pointer = InStr(Sstr, vbCrLf)
            If (CRLF_pointer = 0) Then Exit Do
            Items = Mid(Sstr, 1, CRLF_pointer - 1).Split(sep)
            HcTable.Read(List_seq).Name(0) = Items(1)
            HcTable.Read(List_seq).FullScale(0) = CSng(Items(2))
            HcTable.Read(List_seq).Digit(0) = CSng(Items(3))
            HcTable.Read(List_seq).Unit(0) = Items(4)
            HcTable.Read(List_seq).Ratio(0) = CSng(Items(5))
            HcTable.Read(List_seq).Name(1) = Items(7)
            HcTable.Read(List_seq).FullScale(1) = CSng(Items(8))
            HcTable.Read(List_seq).Digit(1) = CSng(Items(9))
            HcTable.Read(List_seq).Unit(1) = Items(10)
            HcTable.Read(List_seq).Ratio(1) = CSng(Items(11))
            List_seq = List_seq + 1
            ' The LF left at the front of the rest only ends up in field 0 of the next line, which
            ' is ignored.
            Sstr = Mid(Sstr, CRLF_pointer + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Holds one alarm record: a sequence number, a gas index, a timestamp and an event code.
    ''' </summary>
    Private Structure GasAlarmValuesType
        Public SeqNo As Long
        Public GasNo As Integer
        Public Dates As Date
        Public Events As Integer
    End Structure

    ''' <summary>
    ''' Holds one history record for a gas: before and after values plus the scale fields FullScale,
    ''' Digit, unit and Ratio, the same set that HcTable entries carry. It also holds a second group
    ''' of IR_Hi_ scale fields.
    ''' </summary>
    Private Structure GasHistoryValuesType
        Public SeqNo As Long
        Public Before As Single
        Public After As Single
        Public GasName As String
        Public BumpJudge As Integer
        Public LunchBreak As Integer
        Public FullScale As Single
        Public Digit As Single
        Public point As Integer
        Public unit As String
        Public Ratio As Single
        Public IR_Hi_Chg As Single
        Public IR_Hi_Point As Integer
        Public IR_Hi_FullScale As Single
        Public IR_Hi_Unit As String
    End Structure

    ''' <summary>
    ''' Holds the header of one interval log: identifiers, timing, counts and three pairs of low and
    ''' high limits named LEL, ppm and vol.
    ''' </summary>
    Private Structure GasIntervalBaseInfoType
        Public Names As String
        Public LogNo As Long
        Public Dates As Date
        Public Last As Date
        Public UserID As String
        Public StationID As String
        Public SerialNo As String
        Public FolderID As String
        Public Interval As Long
        Public Sampling As Integer
        Public BarHole As Boolean
        Public Dcount As Long
        Public LunchBreak As Integer
        Public LEL_lo As Long
        Public LEL_hi As Long
        Public ppm_lo As Long
        Public ppm_hi As Long
        Public vol_lo As Long
        Public vol_hi As Long
    End Structure

    ''' <summary>
    ''' Holds one interval event row, with a separate event code for each of six gases.
    ''' </summary>
    Private Structure GasIntervalEventType
        Public SeqNo As Long
        Public Dates As Date
        Public Gas1Event As Integer
        Public Gas2Event As Integer
        Public Gas3Event As Integer
        Public Gas4Event As Integer
        Public Gas5Event As Integer
        Public Gas6Event As Integer
        Public BaseDate As Date
        Public CommonData As String
    End Structure

    ''' <summary>
    ''' Holds the summary for one gas in an interval log: scale fields, average, maximum and minimum
    ''' with their timestamps, alarm levels and flags.
    ''' </summary>
    Private Structure GasIntervalListDataType
        Public Names As String
        Public FullScale As Single
        Public Digit As Single
        Public Points As Integer
        Public Units As String
        Public Avr As Single
        Public Max As Single
        Public Min As Single
        Public MaxDate As Date
        Public MinDate As Date
        Public Enabled As Boolean
        Public Warning As Single
        Public Alarm As Single
        Public Stel As Single
        Public Twa As Single
        Public Ratio As Single
        Public IR_Hi_Chg As Single
        Public IR_Hi_Point As Integer
        Public IR_Hi_FullScale As Single
        Public IR_Hi_Unit As String
        Public CanInsert As Boolean
    End Structure

    ''' <summary>
    ''' Holds one snapshot sample: a sequence number, a value and an event.
    ''' </summary>
    Private Structure SnapValuesType
        Public SeqNo As Long
        Public Values As Single
        Public Events As Single
    End Structure

End Class
