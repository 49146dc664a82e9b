' Copies the device's current settings into one row per log table (SETUP, OTHER, OPT, FACTORY,
' CAT_ALARM, INTERNAL, GASNAME, TABLE_DATA), all keyed by the same newID and run through the
' OleDbCon passed in. Each Insert_ routine builds a column list and then a value list in the same
' order, formatting most values with Val2SqlStr before ExecuteSql runs the statement. List-valued
' settings such as users, stations and the gas conversion table are flattened by the *2Csv helpers
' into text with one entry per line. The Csv2* routines parse that text back into the same
' in-memory lists.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class EAGLE2
	Inherits BaseDevice
	
	''' <summary>
	''' Columns and values pair by position, so adding a column means adding its value at the same
	''' position, and the last value must not be followed by a comma.
	''' </summary>
	Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
		Dim Data As String
		Data = "INSERT INTO SETUP("
		Data = Data & "ID, "
		Data = Data & "LBMODE,"
		Data = Data & "BARHOLE_TIME,"
		Data = Data & "AUTO_ZERO,"
		Data = Data & "CONVERSION,"
		Data = Data & "PASSWORD_ONOFF,"
		' The brackets quote these column names so the SQL engine does not read them as keywords.
		Data = Data & "[PASSWORD],"
		Data = Data & "[LANGUAGE],"
		Data = Data & "ALARM_PATTERN,"
		Data = Data & "CAL_LIMIT,"
		Data = Data & "ID_DISP,"
		Data = Data & "CAL_PAST_DUE_ACT,"
		Data = Data & "CAL_REMINDER,"
		Data = Data & "LUNCH_BREAK,"
		Data = Data & "ALARM_SILENCE,"
		Data = Data & "CONFIRMATION_BEEP,"
		Data = Data & "OVERWRITE,"
		Data = Data & "BACKLIGHT_TIME,"
		Data = Data & "CONTRAST,"
		Data = Data & "OXY_ALARM_TYPE,"
		Data = Data & "DATA_LOG_CLEAR,"
		Data = Data & "HC_MODE,"
		Data = Data & "BATTERY,"
		Data = Data & "SPAN_FACTOR,"
		Data = Data & "DATE_FORMAT"
		Data = Data & ") VALUES ("
		Data = Data & CStr(newID) & ","
		' LBMode fills two SETUP columns (LBMODE from Data1, BARHOLE_TIME from Data2); its Data3
		' goes to OTHER.LEAK_BUZZER in Insert_other.
		Data = Data & logOleDB.Val2SqlStr(LBMode.Data1) & ","
		Data = Data & logOleDB.Val2SqlStr(LBMode.Data2) & ","
		Data = Data & logOleDB.Val2SqlStr(AutoZero.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(ConversionOnOff.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(PasswordOnOff.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(Password.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(Language.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(AlarmPattern.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(CalibrationInterval.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(IDVisibleOnOff.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(CalibrationReminder.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(AlarmSilenceOnOff.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(ConfirmationBeep.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(LCDBacklightTime.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(LCDContrast.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(OxyAlarmType.Read) & ","
		Data = Data & logOleDB.Val2SqlStr(DataLogClear.Read) & ","
        ' FlammablePattern is split across tables: Data1 is stored here as HC_MODE and Data2
        ' becomes OTHER.CAT_UNIT.
        Data = Data & logOleDB.Val2SqlStr(FlammablePattern.Data1) & "," 'HCMODE
        Data = Data & logOleDB.Val2SqlStr(Battery.Read) & ","
        ' Only Data2 of DemandZeroSpanFCDisp is stored here; Data1 goes to FACTORY.DEMAND_ZERO.
        Data = Data & logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data2) & "," 'SPAN_FACTOR
        Data = Data & logOleDB.Val2SqlStr(DateTimeDisp.Read)
        Data = Data & ")"
		logOleDB.ExecuteSql(Data)
	End Sub
	
	''' <summary>
	''' Holds the leftover settings taken from parts of shared objects (LBMode.Data3,
	''' FlammablePattern.Data2) plus the manufacture number and OtherEV.
	''' </summary>
	Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
		Dim Data As String
		
		Data = "INSERT INTO OTHER("
		Data = Data & "ID, "
        Data = Data & "LEAK_BUZZER,"
        Data = Data & "FACTORY_SERIAL,"
        Data = Data & "CAT_UNIT,"
        Data = Data & "OTHER_EV"
        Data = Data & ") VALUES ("
		Data = Data & CStr(newID) & ","
        Data = Data & logOleDB.Val2SqlStr(LBMode.Data3) & "," 'LEAK_BUZZER
        Data = Data & logOleDB.Val2SqlStr(ManufactureNumber.Read) & "," 'SERIAL
        Data = Data & logOleDB.Val2SqlStr(FlammablePattern.Data2) & ","
        Data = Data & logOleDB.Val2SqlStr(OtherEV.Read)
        Data = Data & ")"
		logOleDB.ExecuteSql(Data)
	End Sub

    ''' <summary>
    ''' Writes five columns for each of three optional sensor slots, read from SensorType entries 4
    ''' to 6. The sensor type chooses what the slot holds. An IR sensor stores its auto-range
    ''' settings. A PID sensor stores only its low range in TYPE_FLAG, with zeros after it. Any
    ''' other type stores five zeros.
    ''' </summary>
    Private Sub Insert_opt(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim Data As String
        Dim i As Integer

        Data = "INSERT INTO OPT("
        Data = Data & "ID, "
        Data = Data & "TYPE_FLAG1,"
        Data = Data & "CHG_CONCENTRATION1,"
        Data = Data & "FULL_SCALE1,"
        Data = Data & "POINT1,"
        Data = Data & "UNIT1,"
        Data = Data & "TYPE_FLAG2,"
        Data = Data & "CHG_CONCENTRATION2,"
        Data = Data & "FULL_SCALE2,"
        Data = Data & "POINT2,"
        Data = Data & "UNIT2,"
        Data = Data & "TYPE_FLAG3,"
        Data = Data & "CHG_CONCENTRATION3,"
        Data = Data & "FULL_SCALE3,"
        Data = Data & "POINT3,"
        Data = Data & "UNIT3"
        Data = Data & ") VALUES ("
        Data = Data & CStr(newID) & ","

        For i = 0 To 2
            ' Slot i maps to sensor index i + 4, so i = 0 reads Type(4) and i = 2 reads Type(6).
            If SensorType.Read.Type(i + 4) = SensorTypePID.Ir Then
                '濃度レンジ切り替え
                Data = Data & logOleDB.Val2SqlStr(IRAutoRange.Read.SubAutoRange(i)) & ","
                Data = Data & logOleDB.Val2SqlStr(IRAutoRange.Read.changeDenst(i)) & ","
                Data = Data & logOleDB.Val2SqlStr(IRAutoRange.Read.IR_HiFullScale(i)) & ","
                Data = Data & logOleDB.Val2SqlStr(IRAutoRange.Read.IR_HiPoint(i)) & ","
                ' IIf leaves out the comma only after the last value of the last slot (i = 2), so
                ' the closing parenthesis follows it directly. Each branch must keep exactly five
                ' values, or the columns shift.
                Data = Data & logOleDB.Val2SqlStr(IRAutoRange.Read.IR_HiUnit(i)) & IIf(i < 2, ",", "")
            ElseIf SensorType.Read.Type(i + 4) = SensorTypePID.PID Then
                'PID
                Data = Data & logOleDB.Val2SqlStr(IRAutoRange.Read.PIDLowRange(i)) & ","
                ' These zeros are appended as bare numbers, not passed through Val2SqlStr.
                Data = Data & "0" & ","
                Data = Data & "0" & ","
                Data = Data & "0" & ","
                Data = Data & "0" & IIf(i < 2, ",", "")
            Else
                Data = Data & "0" & ","
                Data = Data & "0" & ","
                Data = Data & "0" & ","
                Data = Data & "0" & ","
                Data = Data & "0" & IIf(i < 2, ",", "")
            End If
        Next
        Data = Data & ")"
        logOleDB.ExecuteSql(Data)
    End Sub

	''' <summary>
	''' Stores the factory-level display switches together with the IR auto-range on/off flag.
	''' </summary>
	Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
		Dim Data As String
		
		Data = "INSERT INTO FACTORY("
		Data = Data & "ID, "
        Data = Data & "IR_AUTO_RANGE,"
        Data = Data & "LOGO_DISP,"
        Data = Data & "DEMAND_ZERO,"
        Data = Data & "ME_MARK_DISP,"
        Data = Data & "ALIVE_MARK_DISP,"
        Data = Data & "LOG_REMAIN_DISP,"
        Data = Data & "ALARM_SETTING_DISP,"
        Data = Data & "GAS_NAME_DISP,"
        Data = Data & "USER_LOGO,"
        Data = Data & "ALTERNATE_RANGE"
		Data = Data & ") VALUES ("
		Data = Data & CStr(newID) & ","
        Data = Data & logOleDB.Val2SqlStr(IRAutoRange.Read.AutoRange) & ","
        Data = Data & logOleDB.Val2SqlStr(LogoDisp.Read) & ","          'PID項目
        Data = Data & logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) & ","    'PID項目
        Data = Data & logOleDB.Val2SqlStr(MEDispAliveDisp.Data1) & ","         'PID項目
        Data = Data & logOleDB.Val2SqlStr(MEDispAliveDisp.Data2) & ","         'PID項目
        Data = Data & logOleDB.Val2SqlStr(LogaRemainDisp.Read) & ","   'PID項目
        Data = Data & logOleDB.Val2SqlStr(AlarmPointDisp.Read) & ","   'PID項目
        Data = Data & logOleDB.Val2SqlStr(GasNameDisp.Read) & ","   'PID項目
        Data = Data & logOleDB.Val2SqlStr(UserLogo.Read) & ","   'PID項目
        ' The three AlrRangeOnOff parts go into the single ALTERNATE_RANGE column, joined with +.
        ' Under Option Strict Off this adds numbers or joins strings, depending on the member
        ' types.
        Data = Data & logOleDB.Val2SqlStr(AlrRangeOnOff.Data1 + AlrRangeOnOff.Data2 + AlrRangeOnOff.Data3)
		Data = Data & ")"
		logOleDB.ExecuteSql(Data)
	End Sub
	
	''' <summary>
	''' SensorValue(0) to (3) fill PPM_WARNING, PPM_ALARM, VOL_WARNING and VOL_ALARM in that order.
	''' The inert settings follow them.
	''' </summary>
	Private Sub Insert_cat_alarm(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim Data As String
        Dim i As Integer

		Data = "INSERT INTO CAT_ALARM("
		Data = Data & "ID, "
        Data = Data & "PPM_WARNING,"
        Data = Data & "PPM_ALARM,"
        Data = Data & "VOL_WARNING,"
        Data = Data & "VOL_ALARM,"
        Data = Data & "OXY_INERT,"
        Data = Data & "OXY_INERT_1,"
        Data = Data & "OXY_INERT_2"
        Data = Data & ") VALUES ("
		Data = Data & CStr(newID) & ","
        For i = 0 To 3
            Data = Data & logOleDB.Val2SqlStr(CATAlarm.Read.SensorValue(i)) & ","
        Next
        Data = Data & logOleDB.Val2SqlStr(InertOnoff.Read) & ","
        Data = Data & logOleDB.Val2SqlStr(Inert1st) & ","
        Data = Data & logOleDB.Val2SqlStr(Inert2nd)
        Data = Data & ")"
        logOleDB.ExecuteSql(Data)
	End Sub
	
	''' <summary>
	''' Holds 27 values after ID: 7 scalar EV/DA values, 4 ME zero/span entries, 9 zero-calibration
	''' values and 7 span-calibration values, matching the columns in order.
	''' </summary>
	Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
		Dim Data As String
		Dim i As Integer
		
		Data = "INSERT INTO INTERNAL("
		Data = Data & "ID, "
        Data = Data & "NORMAL_EV,"
		Data = Data & "ME_EV,"
		Data = Data & "NORMAL_DA,"
		Data = Data & "ME_DA,"
		Data = Data & "H2_DA,"
		Data = Data & "NORMAL_ZERO_DA,"
		Data = Data & "ME_ZERO_DA,"
        Data = Data & "ME_ZERO_L,"
        Data = Data & "ME_ZERO_M,"
        Data = Data & "ME_ZERO_H,"
		Data = Data & "ME_SPAN,"
		Data = Data & "CAT_ZERO_L,"
		Data = Data & "CAT_ZERO_M,"
		Data = Data & "CAT_ZERO_H,"
		Data = Data & "OXY_ZERO,"
		Data = Data & "H2S_ZERO,"
		Data = Data & "CO_ZERO,"
		Data = Data & "OP1_ZERO,"
		Data = Data & "OP2_ZERO,"
		Data = Data & "OP3_ZERO,"
		Data = Data & "CAT_SPAN,"
		Data = Data & "OXY_SPAN,"
		Data = Data & "H2S_SPAN,"
		Data = Data & "CO_SPAN,"
		Data = Data & "OP1_SPAN,"
		Data = Data & "OP2_SPAN,"
		Data = Data & "OP3_SPAN"
		Data = Data & ") VALUES ("
		Data = Data & CStr(newID) & ","
		
        Data = Data & logOleDB.Val2SqlStr(CatMeEV.Data1) & ","
		Data = Data & logOleDB.Val2SqlStr(CatMeEV.Data2) & ","
		Data = Data & logOleDB.Val2SqlStr(CatMeH2DA.Data1) & ","
		Data = Data & logOleDB.Val2SqlStr(CatMeH2DA.Data2) & ","
		Data = Data & logOleDB.Val2SqlStr(CatMeH2DA.Data3) & ","
		Data = Data & logOleDB.Val2SqlStr(CatMeZeroDA.Data1) & ","
		Data = Data & logOleDB.Val2SqlStr(CatMeZeroDA.Data2) & ","
		' MEZeroSpan.Data(0..3) fill ME_ZERO_L, ME_ZERO_M, ME_ZERO_H and ME_SPAN.
		For i = 0 To 3
			Data = Data & logOleDB.Val2SqlStr(MEZeroSpan.Data(i)) & ","
		Next 
		' The nine zero values run CAT_ZERO_L/M/H, then OXY, H2S, CO and OP1 to OP3.
		For i = 0 To 8
			Data = Data & logOleDB.Val2SqlStr(ZeroCalibration.Read.SensorValue(i)) & ","
		Next 
		For i = 0 To 6
			' Seven span values cover CAT_SPAN to OP3_SPAN; IIf drops the comma after index 6, the
			' last value.
			Data = Data & logOleDB.Val2SqlStr(GasCalibration.Read.SensorValue(i)) & IIf(i < 6, ",", "")
		Next 
		Data = Data & ")"
		logOleDB.ExecuteSql(Data)
	End Sub
	
	''' <summary>
	''' The value loops run 6 long names, 4 ratios and 9 names, then isCATOther, for 20 values
	''' matching the 20 columns.
	''' </summary>
	Private Sub Insert_gasname(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim Data As String
        Dim i As Integer
        Data = "INSERT INTO GASNAME("
        Data = Data & "ID, "
        Data = Data & "CAT_LNAME,"
        Data = Data & "CAT_OTHER_LNAME,"
        Data = Data & "OP1_LNAME,"
        Data = Data & "OP2_LNAME,"
        Data = Data & "OP3_LNAME,"
        Data = Data & "TC_OTHER_LNAME,"
        Data = Data & "CAT_RATIO,"
        Data = Data & "CAT_OTHER_RATIO,"
        Data = Data & "TC_OTHER_RATIO,"
        Data = Data & "CAT_FACTOR_RATIO,"
        Data = Data & "CAT_NAME,"
        Data = Data & "OXY_NAME,"
        Data = Data & "H2S_NAME,"
        Data = Data & "CO_NAME,"
        Data = Data & "OPT1_NAME,"
        Data = Data & "OPT2_NAME,"
        Data = Data & "OPT3_NAME,"
        Data = Data & "CAT_OTHER_NAME,"
        Data = Data & "TC_OTHER_NAME,"
        Data = Data & "CAT_OTHER_SELECT"
        Data = Data & ") VALUES ("
        Data = Data & CStr(newID) & ","
        For i = 0 To 5
            Data = Data & logOleDB.Val2SqlStr(LongName.Read.Data(i)) & ","
        Next
        For i = 0 To 3
            Data = Data & logOleDB.Val2SqlStr(Ratio.Read.Data(i)) & ","
        Next
        For i = 0 To 8
            Data = Data & logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
        Next
        Data = Data & logOleDB.Val2SqlStr(isCATOther)
        Data = Data & ")"
        logOleDB.ExecuteSql(Data)
	End Sub
	
	''' <summary>
	''' The list-valued settings are stored as tab-separated text, one entry per line, made by the
	''' *2Csv helpers. Pid2Csv is called with 0 for the high range and 1 for the low range.
	''' </summary>
	Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
		Dim Data As String
		
		Data = "INSERT INTO TABLE_DATA("
		Data = Data & "ID, "
		Data = Data & "[USER],"
		Data = Data & "STATION,"
		Data = Data & "CONVERSION_COUNT,"
		Data = Data & "CAT_CONVERSION,"
		Data = Data & "PID_HIGH_RANGE,"
		Data = Data & "PID_LOW_RANGE"
		Data = Data & ") VALUES ("
		Data = Data & CStr(newID) & ","
		Data = Data & logOleDB.Val2SqlStr(UserList2Csv(vbTab)) & ","
		Data = Data & logOleDB.Val2SqlStr(StationList2Csv(vbTab)) & ","
        Data = Data & logOleDB.Val2SqlStr(ConvCnt.Read) & ","
        Data = Data & logOleDB.Val2SqlStr(Conversion2Csv(vbTab)) & ","
		Data = Data & logOleDB.Val2SqlStr(Pid2Csv(0, vbTab)) & ","
		Data = Data & logOleDB.Val2SqlStr(Pid2Csv(1, vbTab))
		Data = Data & ")"
		logOleDB.ExecuteSql(Data)
	End Sub
	
	
	''' <summary>
	''' Returns the highest sensor-command index whose GasCombination bitmask has bit ch set, or -1
	''' if no command has it. A later match overwrites an earlier one. Example: ch = 2 tests mask 4,
	''' and Sensor(i) = 6 matches because 6 And 4 = 4.
	''' </summary>
	Private Function ch2port(ByVal ch As Short) As Short
		
		Dim i As Integer
		Dim ret As Short
		
		ret = -1
        For i = 0 To m_SensorCmdCount - 1
            If (GasCombination.Read.Sensor(i) And 2 ^ ch) = 2 ^ ch Then ret = i
        Next
		
		ch2port = ret
		
	End Function
	
	''' <summary>
	''' Builds 128 lines of the form number, separator, station name, newline, numbered from 1.
	''' Example with a tab separator: "1&lt;TAB&gt;name&lt;CR&gt;&lt;LF&gt;".
	''' </summary>
	Private Function StationList2Csv(ByVal sep As String) As String
		
		Dim i As Integer
		Dim ret As String
		Dim nam(4) As String
		
		ret = ""
		
		For i = 0 To 127
			nam(0) = ret
			nam(1) = CStr(i + 1)
			nam(2) = sep
			nam(3) = StationID.Read.List(i)
			nam(4) = vbNewLine
			ret = nam(0) & nam(1) & nam(2) & nam(3) & nam(4)
		Next 
		
		StationList2Csv = ret
		
	End Function
	
	''' <summary>
	''' Inverse of StationList2Csv. It stores field 1 of each line into StationID slots in order,
	''' and stops when no newline is left or the list is full.
	''' </summary>
	Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
		
		Dim i As Integer
		Dim j As Integer
		Dim prt As String
		Dim nam() As String
		
		i = 0
		Do 
			' InStr finds the CR of the CR/LF pair. Mid(Sstr, j + 1) then skips only the CR, so
			' the next line starts with LF. That LF lands in nam(0), which is never read.
			j = InStr(Sstr, vbNewLine)
			If j = 0 Then Exit Do
			prt = Mid(Sstr, 1, j - 1)
			' Each line must contain the separator; otherwise Split returns one element and nam(1)
			' is out of range.
			nam = prt.Split(sep)
			StationID.Read.List(i) = nam(1)
			i = i + 1
			If i = StationID.Read.List.Length Then Exit Do
			Sstr = Mid(Sstr, j + 1)
		Loop 
		
	End Sub
	
	''' <summary>
	''' Same line format as StationList2Csv, but for the 32 user IDs.
	''' </summary>
	Private Function UserList2Csv(ByVal sep As String) As String
		
		Dim i As Integer
		Dim ret As String
		Dim nam(4) As String
		
		ret = ""
		
		For i = 0 To 31
			nam(0) = ret
			nam(1) = CStr(i + 1)
			nam(2) = sep
			nam(3) = UserID.Read.List(i)
			nam(4) = vbNewLine
			ret = nam(0) & nam(1) & nam(2) & nam(3) & nam(4)
		Next 
		
		UserList2Csv = ret
		
	End Function
	
	''' <summary>
	''' Parses UserList2Csv text back into UserID. It uses the same newline handling and stop rules
	''' as Csv2StationList.
	''' </summary>
	Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
		
		Dim i As Integer
		Dim j As Integer
		Dim prt As String
		Dim nam() As String
		
		i = 0
		Do 
			j = InStr(Ustr, vbNewLine)
			If j = 0 Then Exit Do
			prt = Mid(Ustr, 1, j - 1)
			nam = prt.Split(sep)
			UserID.Read.List(i) = nam(1)
			i = i + 1
			If i = UserID.Read.List.Length Then Exit Do
			Ustr = Mid(Ustr, j + 1)
		Loop 
		
	End Sub
	
	''' <summary>
	''' Emits 35 lines: the 5 user conversions first, then the 30 predefined ones. Numbering
	''' restarts at 1 for the second block. Each line holds number, short name, long name, factor to
	''' two decimals, warn, alarm and ratio, then "ME" or "Normal".
	''' </summary>
	Private Function Conversion2Csv(ByVal sep As String) As String
		
		Dim i As Integer
		Dim ret As String
		Dim nam(7) As String
		
		ret = ""
		
		For i = 0 To 4
			nam(0) = ret
			nam(1) = CStr(i + 1) & sep
			nam(2) = UserConv.Read(i).Sname & sep
			nam(3) = UserConv.Read(i).Lname & sep
			' Format with "0.00" rounds the factor to two decimals, so 1.234 is written as "1.23"
			' and reads back as 1.23.
			nam(4) = Format(UserConv.Read(i).factor, "0.00") & sep
			' User conversion i keeps its thresholds in ConvInfo(i + 30); predefined entries use
			' ConvInfo(0..29).
			nam(5) = g_ClsOther.GasValueAtFormat(ConvInfo.Read(i + 30).Warn, Point.Read.Point(0), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            nam(6) = g_ClsOther.GasValueAtFormat(ConvInfo.Read(i + 30).Alarm, Point.Read.Point(0), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            nam(7) = g_ClsOther.GasValueAtFormat(ConvInfo.Read(i + 30).Ratio, Point.Read.Point(0), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
			ret = nam(0) & nam(1) & nam(2) & nam(3) & nam(4) & nam(5) & nam(6) & nam(7) & IIf(ConvInfo.Read(i + 30).type = 1, "ME", "Normal") & vbNewLine
		Next 
		For i = 0 To 29
			nam(0) = ret
			nam(1) = CStr(i + 1) & sep
            nam(2) = PreDefConv.Read(i).Sname & sep
            nam(3) = PreDefConv.Read(i).Lname & sep
            nam(4) = Format(PreDefConv.Read(i).factor, "0.00") & sep
            nam(5) = g_ClsOther.GasValueAtFormat(ConvInfo.Read(i).Warn, Point.Read.Point(0), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            nam(6) = g_ClsOther.GasValueAtFormat(ConvInfo.Read(i).Alarm, Point.Read.Point(0), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            nam(7) = g_ClsOther.GasValueAtFormat(ConvInfo.Read(i).Ratio, Point.Read.Point(0), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            ret = nam(0) & nam(1) & nam(2) & nam(3) & nam(4) & nam(5) & nam(6) & nam(7) & IIf(ConvInfo.Read(i).type = 1, "ME", "Normal") & vbNewLine
		Next 
		
		Conversion2Csv = ret
		
	End Function
	
	Private Sub Csv2Conversion(ByVal sep As String, ByVal Ustr As String)
		
		Dim i As Integer
		Dim j As Integer
		Dim c As Integer
		Dim prt As String
		Dim nam() As String
		
		i = 0
		Do 
			j = InStr(Ustr, vbNewLine)
            If j = 0 Then Exit Do
			prt = Mid(Ustr, 1, j - 1)
			nam = prt.Split(sep)
            ' The line number in nam(0) is ignored; position in the text alone decides the target.
            ' The input must therefore keep Conversion2Csv's order and hold at most 35 lines,
            ' because i has no upper check.
            If (i < 5) Then
                UserConv.Read(i).Sname = nam(1)
                UserConv.Read(i).Lname = nam(2)
                UserConv.Read(i).factor = CSng(nam(3))
            Else
                PreDefConv.Read(i - 5).Sname = nam(1)
                PreDefConv.Read(i - 5).Lname = nam(2)
                PreDefConv.Read(i - 5).factor = CSng(nam(3))
            End If
			' Example: i = 2 gives c = 30, so ConvInfo(32); i = 7 gives c = -5, so PreDefConv(2)
			' and ConvInfo(2).
			c = IIf(i < 5, 30, -5)
			' The literal "*****" is read back as enumGasEventNODATA. Any other text goes through
			' CSng, which throws if it is not a number.
			If nam(4) = "*****" Then
				ConvInfo.Read(i + c).Warn = enumGasEventNODATA
			Else
				ConvInfo.Read(i + c).Warn = CSng(nam(4))
			End If
			If nam(5) = "*****" Then
				ConvInfo.Read(i + c).Alarm = enumGasEventNODATA
			Else
				ConvInfo.Read(i + c).Alarm = CSng(nam(5))
			End If
			If nam(6) = "*****" Then
				ConvInfo.Read(i + c).Ratio = enumGasEventNODATA
			Else
				ConvInfo.Read(i + c).Ratio = CSng(nam(6))
			End If
			' Only the exact text "ME" gives type 1; anything else, including "Normal", gives 0.
			ConvInfo.Read(i + c).type = IIf(nam(7) = "ME", 1, 0)
			i = i + 1
			Ustr = Mid(Ustr, j + 1)
		Loop 
		
	End Sub
End Class
