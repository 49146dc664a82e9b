' Part of the CX2 device class that copies the device's current settings into an OLE DB log
' database. PreInserDeviceLog opens its own connection and transaction, takes an ID from the
' shared g_deviceID counter and, for a serial number not yet in IDS, writes an IDS row plus
' SETUP2012 and FACTORY2012 rows that hold only the ID. InsertDeviceLog works on a connection and
' ID supplied by the caller. It writes one row per table (IDS, PORT, SETUP2012, FACTORY2012,
' OTHER2012, INTERNAL2012, TABLE_DATA2012), all keyed by the same ID, and records that ID in m_ID.
' getLastLoadDate reads the newest LAST value from LOG_HEAD, and ch2port maps a sensor channel to
' a port index.
Option Explicit On

Partial Public Class CX2
    Inherits BaseDevice

#Region " Log Entry OleDB "
    ''' <summary>
    ''' Get Last Load Date
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        ' Starts as Nothing so the Finally block can tell whether the connection was ever created
        ' before it disconnects.
        Dim tmp_OleDB As General.OleDbCon = Nothing
        Dim SQLstr As String
        Dim tmp_Message As String

        Dim ret As Date
        ' Nothing for a Date is the default date value, which is the result when no row matches.
        ' If an exception is caught, the function ends without a Return and also yields the
        ' default date.
        ret = Nothing
        Try
            tmp_OleDB = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            ' MAX over the matching rows gives one scalar, the newest LAST for this serial,
            ' station and user combination, so the order of rows does not matter.
            SQLstr = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            SQLstr &= " FROM LOG_HEAD"
            ' Each parameter goes into the SQL text through Val2SqlStr, so the key values become
            ' literals in the statement itself.
            SQLstr &= " WHERE SERIALNO = " & tmp_OleDB.Val2SqlStr(SerialNo)
            SQLstr &= " AND STATIONID = " & tmp_OleDB.Val2SqlStr(StationID)
            SQLstr &= " AND USERID = " & tmp_OleDB.Val2SqlStr(UserID)
            Dim date_buf As Object = tmp_OleDB.SelectSqlScalar(SQLstr)
            ' MAX over zero rows returns NULL, which the provider hands back as DBNull.Value;
            ' without this test the CType below would throw.
            If date_buf Is DBNull.Value Then
                ret = Nothing
            Else
                ret = CType(date_buf, Date)
            End If

            Return ret
        Catch exp As Exception
            ' On failure the full stack trace goes to the application log, and the user sees only
            ' the generic Message000 text in the main form's log list.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbNewLine & exp.StackTrace)
            tmp_Message = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, tmp_Message)
        Finally
            ' Runs on both the Return path and the exception path, so the connection is closed
            ' whichever way the query ends.
            If tmp_OleDB IsNot Nothing Then
                tmp_OleDB.Disconnect()
                tmp_OleDB = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns -10 when an exception is logged. In every other case it ends without a Return, which
    ''' gives the Integer default 0, and on success dev.ID holds the reserved ID.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim tmp_OleDB As General.OleDbCon = Nothing
        Dim tmp_Message As String
        Dim SQLstr As String
        Dim tmpID As Integer
        Try
            tmp_OleDB = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            ' The count check and the up to three inserts share one transaction, so IDS, SETUP2012
            ' and FACTORY2012 are committed together.
            tmp_OleDB.BeginTrans()
            Try
                ' The shared counter is advanced before the serial is checked, so each call uses
                ' up one ID even when nothing is inserted. For example, with g_deviceID at 7,
                ' tmpID becomes 7 and the counter becomes 8.
                tmpID = g_deviceID
                g_deviceID += 1
                'IDSにデータを挿入
                SQLstr = "SELECT COUNT(*) AS NEW_ONE"
                SQLstr &= " FROM IDS WHERE SERIALNO = " & tmp_OleDB.Val2SqlStr(dev.SerialNo)
                ' Rows are added only when no IDS row has this serial number. For a serial that is
                ' already known, nothing is inserted, but the commit still runs and dev.ID is
                ' still given tmpID.
                If tmp_OleDB.SelectSqlScalar(SQLstr) = 0 Then
                    SQLstr = "INSERT INTO IDS"
                    SQLstr &= " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                    SQLstr &= " VALUES ("
                    ' The ID is written as a bare numeric literal, not through Val2SqlStr.
                    SQLstr &= " " & tmpID & ""
                    SQLstr &= " ,-1 "   'LOGGERは「-1」固定
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(dev.Model)
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(dev.SerialNo)
                    ' STATIONID and USERID are both fixed at -1 here, just as Insert_ids does
                    ' later.
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(-1)
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(-1)
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(dev.Station)
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(dev.User)
                    ' DATE_TIME and LOAD_DATE each call Now separately, so the two stored times
                    ' can differ slightly.
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(Now)
                    SQLstr &= " ," & tmp_OleDB.Val2SqlStr(Now)
                    SQLstr &= ")"
                    tmp_OleDB.ExecuteSql(SQLstr)
                    'ダミー挿入
                    SQLstr = "INSERT INTO SETUP2012 (ID) VALUES (" & tmpID & ")"
                    tmp_OleDB.ExecuteSql(SQLstr)
                    SQLstr = "INSERT INTO FACTORY2012 (ID) VALUES (" & tmpID & ")"
                    tmp_OleDB.ExecuteSql(SQLstr)
                End If
                tmp_OleDB.CommitTrans()
                ' dev.ID is assigned only after CommitTrans returns, so a failed commit leaves the
                ' device's ID unchanged.
                dev.ID = tmpID
            Finally
                ' The inner Finally closes the connection before any exception reaches the outer
                ' handlers below.
                If tmp_OleDB IsNot Nothing Then
                    tmp_OleDB.Disconnect()
                    tmp_OleDB = Nothing
                End If
            End Try
        Catch exp As System.Threading.ThreadAbortException
            '何もしない
        Catch exp As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbNewLine & exp.StackTrace)
            tmp_Message = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, tmp_Message)
            Return -10
        End Try
    End Function
    ''' <summary>
    ''' Insert_Log
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As Date) As Integer
        ' 0 means every table was written, and -1 means one of the steps threw. The caller owns
        ' logOleDB, and this method neither opens, commits nor closes it, so rows written before a
        ' failing step stay unless the caller rolls them back.
        Dim ret As Integer = 0
        Try
            ' IDS is written first, and every later table reuses the same newID, so all rows for
            ' one load share that key.
            Insert_ids(typ, newID, logOleDB, GetTime)
            Insert_port(newID, logOleDB)
            '校正・バンプの最終情報を挿入
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            Insert_table_data(newID, logOleDB)

            ' CType from Long to Integer throws OverflowException when newID is above
            ' Integer.MaxValue. That exception is caught below and returns -1, and m_ID is left
            ' unchanged.
            m_ID = CType(newID, Integer)
        Catch exp As Exception
            ret = -1
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, exp.Message & vbNewLine & exp.StackTrace)
        End Try

        Return ret
    End Function
#Region "IDS Table Write"
    ''' <summary>
    ''' Writes the IDS header row for this load, using values read from the device members and the
    ''' caller's GetTime.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As Date)
        Dim strNote As String = ""
        Dim strOper As String = ""
        'Note,Operatorは前回のを使用
        Dim SQLstr As String = "SELECT ID, NOTE, OPERATOR"
        SQLstr &= " FROM IDS "
        SQLstr &= " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
        SQLstr &= " ORDER BY LOAD_DATE DESC "
        Dim dataReader As OleDb.OleDbDataReader
        dataReader = logOleDB.SelectSql(SQLstr)
        If dataReader.Read Then
            ' A NULL column would make CType throw, so it is turned into an empty string.
            If dataReader.GetValue(1) IsNot DBNull.Value Then
                strNote = CType(dataReader.GetValue(1), String)
            Else
                strNote = ""
            End If
            If dataReader.GetValue(2) IsNot DBNull.Value Then
                strOper = CType(dataReader.GetValue(2), String)
            Else
                strOper = ""
            End If
        End If
        ' The reader is closed before ExecuteSql so the shared connection is free for the INSERT.
        dataReader.Close()

        SQLstr = "INSERT INTO IDS ("
        SQLstr &= "ID, "
        SQLstr &= "TYPE, "
        SQLstr &= "MODEL, "
        SQLstr &= "SERIALNO, "
        SQLstr &= "STATIONID, "
        SQLstr &= "USERID, "
        SQLstr &= "STATION, "
        SQLstr &= "[USER], "
        SQLstr &= "DATE_TIME, "
        SQLstr &= "LOAD_DATE, "
        SQLstr &= "OPERATOR, "
        SQLstr &= "[NOTE], "
        SQLstr &= "TREND_CYCLE, "
        SQLstr &= "ROMNO, "
        SQLstr &= "[SUM],"
        SQLstr &= "CRADLE_ROMNO, "
        SQLstr &= "CRADLE_SUM, "
        SQLstr &= "CRADLE_SERIALNO"
        SQLstr &= ") VALUES ("
        SQLstr &= " " & newID & ""
        ' typ is concatenated as a raw number and becomes the TYPE column.
        SQLstr &= " , " & typ
        SQLstr &= " ," & logOleDB.Val2SqlStr(Model)
        SQLstr &= " ," & logOleDB.Val2SqlStr(SerialNo)
        SQLstr &= " ," & logOleDB.Val2SqlStr(-1)
        SQLstr &= " ," & logOleDB.Val2SqlStr(-1)
        SQLstr &= " ," & logOleDB.Val2SqlStr(Station)
        SQLstr &= " ," & logOleDB.Val2SqlStr(User)
        ' DATE_TIME takes the value read from the DateTime member, and LOAD_DATE takes GetTime
        ' from the caller.
        SQLstr &= " ," & logOleDB.Val2SqlStr(DateTime.Read)
        SQLstr &= " ," & logOleDB.Val2SqlStr(GetTime)
        SQLstr &= " ," & logOleDB.Val2SqlStr(strOper)
        SQLstr &= " ," & logOleDB.Val2SqlStr(strNote)
        SQLstr &= " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
        SQLstr &= " ," & logOleDB.Val2SqlStr(RomNumber.Read)
        SQLstr &= " ," & logOleDB.Val2SqlStr(SUMValue.Read)
        ' The last three columns come from the Cradle member's own ROM number, checksum and serial
        ' number reads.
        SQLstr &= " ," & logOleDB.Val2SqlStr(Cradle.RomNumber.Read)
        SQLstr &= " ," & logOleDB.Val2SqlStr(Cradle.SUMValue.Read)
        SQLstr &= " ," & logOleDB.Val2SqlStr(Cradle.SerialNumber.Read)
        SQLstr &= ")"
        logOleDB.ExecuteSql(SQLstr)
    End Sub
#End Region
#Region "PORT Table Write"
    ''' <summary>
    ''' Builds one wide PORT row with 20 columns per sensor, suffixed 1 to SensorCmdCount. For
    ''' example, with SensorCmdCount = 2 the statement lists ID, then GASNAME1 to CHANNEL_MAP1, then
    ''' GASNAME2 to CHANNEL_MAP2, which is 41 columns.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQLstr As String = "INSERT INTO PORT("
        SQLstr &= "ID, "
        For ii As Integer = 1 To SensorCmdCount
            SQLstr &= "GASNAME" & ii & ","
            SQLstr &= "SENSOR_TYPE" & ii & ","
            SQLstr &= "POINT" & ii & ","
            SQLstr &= "ZERO_SUPPRESS" & ii & ","
            SQLstr &= "FULL_SCALE" & ii & ","
            SQLstr &= "DIGIT" & ii & ","
            SQLstr &= "UNIT" & ii & ","
            SQLstr &= "WARNING" & ii & ","
            SQLstr &= "ALARM" & ii & ","
            SQLstr &= "STEL" & ii & ","
            SQLstr &= "TWA" & ii & ","
            SQLstr &= "CAL_DATE" & ii & ","
            SQLstr &= "CAL_BEFORE" & ii & ","
            SQLstr &= "CAL_AFTER" & ii & ","
            SQLstr &= "BUMP_DATE" & ii & ","
            SQLstr &= "BUMP_RESULT" & ii & ","
            SQLstr &= "BUMP_CONCENTRATION" & ii & ","
            SQLstr &= "AUTO_CAL" & ii & ","
            SQLstr &= "ZERO_FOLLOWER" & ii & ","
            ' The IIf leaves out the comma after the last sensor's CHANNEL_MAP so the column list
            ' closes cleanly.
            SQLstr &= "CHANNEL_MAP" & ii & IIf(ii < SensorCmdCount, ",", "")
        Next
        SQLstr &= ") VALUES ("
        SQLstr &= " " & newID & ", "
        ' Values are positional and must follow the column loop above exactly: 20 per sensor in
        ' the same order. The device arrays are zero-based, hence ii - 1.
        For ii As Integer = 1 To SensorCmdCount
            ' A gas name of "---" marks an empty slot. That slot gets SENSOR_TYPE -1 and
            ' CHANNEL_MAP 0, while a filled slot gets its 1-based slot number. For example, a
            ' filled slot 3 stores CHANNEL_MAP3 = 3 and an empty one stores 0. All other fields
            ' are copied as read in both cases.
            If AllGasData.Read.GasName(ii - 1) <> "---" Then
                SQLstr &= logOleDB.Val2SqlStr(AllGasData.Read.GasName(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(SensorType.Read.Type(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(Point.Read.Point(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(ZeroSuppress.Data(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(AllGasData.Read.FullScale(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(AllGasData.Read.Digit(ii - 1)) & ","
                ' The unit is stored as the string that g_ClsOther.StrUnitCode returns for the
                ' device's unit code, not as the raw code.
                SQLstr &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(ii - 1))) & ","
                ' WARNING and ALARM take the first and second alarm levels, and the last bump's
                ' Before and After values go to BUMP_RESULT and BUMP_CONCENTRATION.
                SQLstr &= logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastCalibration.Read.After(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastBump.Read.CalDate(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastBump.Read.Before(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastBump.Read.After(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(ii) & IIf(ii < SensorCmdCount, ",", "")
            Else
                SQLstr &= logOleDB.Val2SqlStr(AllGasData.Read.GasName(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(-1) & ","
                SQLstr &= logOleDB.Val2SqlStr(Point.Read.Point(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(ZeroSuppress.Data(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(AllGasData.Read.FullScale(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(AllGasData.Read.Digit(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(ii - 1))) & ","
                SQLstr &= logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastCalibration.Read.After(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastBump.Read.CalDate(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastBump.Read.Before(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(LastBump.Read.After(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(ii - 1)) & ","
                SQLstr &= logOleDB.Val2SqlStr(0) & IIf(ii < SensorCmdCount, ",", "")
            End If
        Next
        SQLstr &= ")"
        logOleDB.ExecuteSql(SQLstr)
    End Sub
#End Region
#Region "SETUP Table Write"
    ''' <summary>
    ''' Of the 16 columns, only BACKLIGHT_TIME and PASSWORD_ONOFF come from the device. PASSWORD is
    ''' an empty string literal, and the rest are fixed -1 values, matched to the column list by
    ''' position.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQLstr As String = "INSERT INTO SETUP2012("
        SQLstr &= "ID, "
        SQLstr &= "BUMP_TIME,"
        SQLstr &= "BUMP_TOLERANCE,"
        SQLstr &= "BUMP_CAL_TIME,"
        SQLstr &= "BUMP_FAIL_CAL,"
        SQLstr &= "CONFIRMATION_BEEP,"
        SQLstr &= "OVERWRITE,"
        SQLstr &= "CAL_LIMIT,"
        SQLstr &= "CAL_REMINDER,"
        SQLstr &= "CAL_PAST_DUE_ACT,"
        SQLstr &= "ID_DISP,"
        SQLstr &= "BACKLIGHT_TIME,"
        SQLstr &= "AUTO_ZERO,"
        SQLstr &= "DEMAND_ZERO,"
        SQLstr &= "PASSWORD_ONOFF,"
        SQLstr &= "[PASSWORD]"
        SQLstr &= ") VALUES ("
        SQLstr &= newID & ","             'ID
        SQLstr &= "-1,"                 'Bump Push Time
        SQLstr &= "-1,"                 'Bump Judge Tolerance
        SQLstr &= "-1,"             'Bump & Cal History
        SQLstr &= "-1,"      'Bump Fail-Cal
        SQLstr &= "-1,"         'Confirmation Beep
        SQLstr &= "-1,"                   '再キャリブレーション
        SQLstr &= "-1,"
        SQLstr &= "-1,"         'cal time
        SQLstr &= "-1,"
        SQLstr &= "-1,"              '表示ID
        ' Any column added to or removed from the list above needs a matching literal here, or the
        ' INSERT column and value counts no longer agree.
        SQLstr &= logOleDB.Val2SqlStr(LCDBacklightTime.Read) & ","   'Backlight Time
        SQLstr &= "-1,"         'Auto Zero
        SQLstr &= "-1,"       'Demand Zero
        SQLstr &= logOleDB.Val2SqlStr(PasswordOnOff.Read) & ","        'パスワード
        SQLstr &= "''"           'パスワード
        SQLstr &= ")"
        logOleDB.ExecuteSql(SQLstr)
    End Sub
#End Region
#Region "OTHER Table Write"
    ''' <summary>
    ''' Writes 15 columns. FACTORY_SERIAL comes from ManufactureNumber and DESTINATION from the
    ''' Language read, SPEC_NO is an empty string, and the unread functions are -1.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQLstr As String = "INSERT INTO OTHER2012("
        SQLstr &= "ID, "
        SQLstr &= "SPEC_NO,"
        SQLstr &= "FACTORY_SERIAL,"
        SQLstr &= "BOARD_TYPE,"
        SQLstr &= "BUMP_FUNC,"
        SQLstr &= "OXY_ALARM_TYPE,"
        SQLstr &= "ALARM_FUNC,"
        SQLstr &= "STEL_TWA_FUNC,"
        SQLstr &= "DESTINATION,"
        SQLstr &= "BATTERY,"
        SQLstr &= "COLD_DISTRICTS,"
        SQLstr &= "DISP_WARMUP_TIME,"
        SQLstr &= "WARMUP_TIME,"
        SQLstr &= "VIBRATION,"
        SQLstr &= "PEAK_BAR_DISP"
        SQLstr &= ") VALUES ("
        SQLstr &= newID & "," 'ID
        SQLstr &= "''," 'Spec No
        SQLstr &= logOleDB.Val2SqlStr(ManufactureNumber.Read) & "," 'Serial no
        SQLstr &= "-1," 'Board Type
        SQLstr &= logOleDB.Val2SqlStr(BumpFunc.Read) & "," 'Bump Function
        SQLstr &= logOleDB.Val2SqlStr(OxyAlarmType.Read) & "," 'Oxy Alarm Type
        SQLstr &= "-1," 'Alarm Function
        SQLstr &= "-1," 'STEL/TWA Function
        SQLstr &= logOleDB.Val2SqlStr(Language.Read) & "," 'Destination
        SQLstr &= "-1," 'Battery
        ' Cold type, both warm-up times and vibration are the remaining device reads, written in
        ' the same order as their columns.
        SQLstr &= logOleDB.Val2SqlStr(ColdType.Read) & "," 'Cold Type  コールドタイプ
        SQLstr &= logOleDB.Val2SqlStr(DispWarmUpTime.Read) & "," 'Display WarmUp Time
        SQLstr &= logOleDB.Val2SqlStr(WarmUpTime.Read) & "," 'Warm Up Time
        SQLstr &= logOleDB.Val2SqlStr(Vibration.Read) & "," 'Vibration
        SQLstr &= "-1" 'Peak Bar Display
        SQLstr &= ")"
        logOleDB.ExecuteSql(SQLstr)
    End Sub
#End Region
#Region "FACTORY Table Write"
    ''' <summary>
    ''' Writes 11 columns, and only the two alarm pattern reads come from the device. The remaining
    ''' values are -1.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQLstr As String = "INSERT INTO FACTORY2012("
        SQLstr &= "ID, "
        SQLstr &= "HC_MODE,"
        SQLstr &= "ALARM_PATTERN,"
        SQLstr &= "ALARM_PATTERN2ND,"
        SQLstr &= "LBMODE,"
        SQLstr &= "BARHOLE_TIME,"
        SQLstr &= "LEAK_BUZZER,"
        SQLstr &= "PPM_AUTO,"
        SQLstr &= "ALARM_SILENCE,"
        SQLstr &= "LUNCH_BREAK,"
        SQLstr &= "DATA_LOG_CLEAR"
        SQLstr &= ") VALUES ("
        SQLstr &= newID & ","              'ID
        SQLstr &= "-1,"                 'High Concentration Display
        ' ALARM_PATTERN and ALARM_PATTERN2ND take the first and second pattern reads, in that
        ' order.
        SQLstr &= logOleDB.Val2SqlStr(AlarmPattern.Read) & ","
        SQLstr &= logOleDB.Val2SqlStr(AlarmPattern2nd.Read) & ","
        SQLstr &= "-1,"
        SQLstr &= "-1,"
        SQLstr &= "-1,"
        SQLstr &= "-1,"
        SQLstr &= "-1,"
        SQLstr &= "-1,"
        SQLstr &= "-1"
        SQLstr &= ")"
        logOleDB.ExecuteSql(SQLstr)
    End Sub
    ''' <summary>
    ''' Writes the ID and -1 into all 13 flow offset, zero count and span count columns.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQLstr As String = "INSERT INTO INTERNAL2012("
        SQLstr &= "ID, "
        SQLstr &= "FLOW_OFFSET,"
        SQLstr &= "FLOW_THRESHOLD,"
        SQLstr &= "LEL_ZERO,"
        SQLstr &= "OXY_ZERO,"
        SQLstr &= "H2S_ZERO,"
        SQLstr &= "CO_ZERO,"
        SQLstr &= "VOL_ZERO,"
        SQLstr &= "PPM_ZERO,"
        SQLstr &= "LEL_SPAN,"
        SQLstr &= "OXY_SPAN,"
        SQLstr &= "H2S_SPAN,"
        SQLstr &= "CO_SPAN,"
        SQLstr &= "VOL_SPAN"
        SQLstr &= ") VALUES ("
        SQLstr &= newID & ","             'ID
        SQLstr &= "-1,"             'Sensor Flow Offset
        SQLstr &= "-1,"       'Sensor Flow Threshold
        SQLstr &= "-1,"              'LEL Zero Count
        SQLstr &= "-1,"           'O2 Zero Count
        SQLstr &= "-1,"          'H2S Zero Count
        SQLstr &= "-1,"           'CO Zero Count
        SQLstr &= "-1,"      'VOL Zero Count
        SQLstr &= "-1,"           'ppm Zero Count
        SQLstr &= "-1,"          'LEL Span Count
        SQLstr &= "-1,"           'O2 Span Count
        SQLstr &= "-1,"          'H2S Span Count
        SQLstr &= "-1,"           'CO Span Count
        SQLstr &= "-1"      'VOL Span Count
        SQLstr &= ")"
        logOleDB.ExecuteSql(SQLstr)
    End Sub
    ''' <summary>
    ''' Writes a TABLE_DATA2012 row whose USER, STATION, HC_NO and HC_LIST are all -1, keyed by
    ''' newID like the other tables.
    ''' </summary>
    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim SQLstr As String
        Dim WrtCount As String = ""
        SQLstr = "INSERT INTO TABLE_DATA2012("
        SQLstr &= "ID, "
        SQLstr &= "[USER],"
        SQLstr &= "STATION,"
        SQLstr &= "HC_NO,"
        SQLstr &= "HC_LIST"
        SQLstr &= ") VALUES ("
        SQLstr &= newID & ","
        SQLstr &= "-1,"
        SQLstr &= "-1,"
        SQLstr &= "-1,"
        SQLstr &= "-1"
        SQLstr &= ")"
        logOleDB.ExecuteSql(SQLstr)
    End Sub
#End Region
#End Region
#Region "プロパティ"
    Private Function ch2port(ByVal ch As Short) As Short
        Dim port As Short = -1
        Dim tmpch As Short = -1

        ' An in-range channel returns itself, or -1 when its name is "---". When ch is at or above
        ' m_SensorCmdCount, port keeps its initial -1. For example, with 4 sensors, ch 5 gives
        ' -1.
        If ch <= m_SensorCmdCount - 1 Then
            ' Here an empty channel is detected from m_name's Data array, while Insert_port tests
            ' AllGasData's GasName. Both use the same "---" marker.
            If m_name.Read.Data(CInt(ch)) <> "---" Then tmpch = ch

            port = tmpch
        End If
        Return port
    End Function
#End Region
#Region "機能"
#Region "Operation Monitor"
    Public Overrides Function AlarmPointDispRead() As Integer
    End Function
    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
    End Function
#End Region
#Region "Factory"
    Public Overrides Function FlammablePatternRead() As Integer
    End Function
    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
    End Function
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer

    End Function
    ''' <summary>
    ''' Always returns 0 without reading anything from the device.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer

        Return 0
    End Function
#End Region
    Public Overrides Function ConfirmationBeepRead() As Integer

    End Function
    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer

    End Function
    Public Overrides Function LBModeRead() As Integer

    End Function
    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer

    End Function
    Public Overrides Function LaunchBreakOnOffRead() As Integer

    End Function
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer

    End Function


    Public Overrides Function AlarmSilenceOnOffRead() As Integer

    End Function
    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer

    End Function
    Public Overrides Function IDVisibleOnOffRead() As Integer

    End Function
    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer

    End Function

    Public Overrides Function ZeroFollowerRead() As Integer

    End Function
    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer

    End Function
#Region "PID Lamp Name Read Write"
    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer

    End Function
    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer

    End Function
#End Region
    Public Overrides Function AlrRangeOnOffRead() As Integer

    End Function
    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer

    End Function
#Region "PPM Range Set Write"
    Public Overrides Function ppmRangeRead() As Integer

    End Function
    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer

    End Function
#End Region
    Public Overrides Function DataLogClearRead() As Integer

    End Function
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer

    End Function
    Public Overrides Function ShDryRead() As Integer

    End Function
#End Region
End Class
