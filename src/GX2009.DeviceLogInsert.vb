' Writes a snapshot of a connected device's settings into the log database and holds a few device
' command overrides. PreInserDeviceLog takes an ID from the shared counter g_deviceID and, only
' when the serial number has no IDS row yet, creates stub rows in IDS, SETUP2012 and FACTORY2012
' inside its own transaction. InsertDeviceLog works on a connection the caller supplies. It adds a
' new IDS row, may refresh LastBump from the newest PORT row, then writes PORT, SETUP2012,
' FACTORY2012, OTHER2012, INTERNAL2012 and TABLE_DATA2012 rows that all share newID. The LastBump
' refresh must come before Insert_port, because the PORT row copies LastBump.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports DockingE2.General

Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Returns -10 when an exception other than ThreadAbortException is caught. The success path
    ''' and the ThreadAbortException handler both fall through with no Return, so they yield the
    ''' Integer default 0.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim oleDB          As OleDbCon
        Dim sSql           As String
        Dim nNewID         As Integer
        Dim strLogMsg As String

        Try
            ' Opens a private connection with its own transaction, so this method commits
            ' independently of any connection used later by InsertDeviceLog.
            oleDB = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            oleDB.BeginTrans()

            Try
                ' The counter is advanced before any SQL runs, so the ID is consumed even if the
                ' inserts fail or the serial already exists. For example, g_deviceID 57 gives
                ' nNewID 57 and leaves the counter at 58.
                nNewID = g_deviceID
                g_deviceID = g_deviceID + 1

                sSql = "SELECT COUNT(*) AS NEW_ONE"
                sSql = sSql & " FROM IDS WHERE SERIALNO = " & oleDB.Val2SqlStr(dev.SerialNo)
                ' A count of zero means this serial number has never been logged, so only then are
                ' the stub rows created.
                If oleDB.SelectSqlScalar(sSql) = 0 Then
                    sSql = "INSERT INTO IDS"
                    sSql = sSql & " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                    sSql = sSql & " VALUES ("
                    sSql = sSql & " " & nNewID & ""
                    ' TYPE, STATIONID and USERID are written as -1, unlike the real log rows that
                    ' InsertDeviceLog writes later.
                    sSql = sSql & " ,-1 "
                    sSql = sSql & " ," & oleDB.Val2SqlStr(dev.Model)
                    sSql = sSql & " ," & oleDB.Val2SqlStr(dev.SerialNo)
                    sSql = sSql & " ," & oleDB.Val2SqlStr(-1)
                    sSql = sSql & " ," & oleDB.Val2SqlStr(-1)
                    sSql = sSql & " ," & oleDB.Val2SqlStr(dev.Station)
                    sSql = sSql & " ," & oleDB.Val2SqlStr(dev.User)
                    ' DATE_TIME and LOAD_DATE each call Now separately, so the two values can
                    ' differ by the time between the calls.
                    sSql = sSql & " ," & oleDB.Val2SqlStr(Now)
                    sSql = sSql & " ," & oleDB.Val2SqlStr(Now)
                    sSql = sSql & ")"
                    oleDB.ExecuteSql(sSql)

                    ' The SETUP2012 and FACTORY2012 companion rows carry only the ID, so every
                    ' other column gets whatever the table supplies.
                    sSql = "INSERT INTO SETUP2012 (ID) VALUES (" & nNewID & ")"
                    oleDB.ExecuteSql(sSql)

                    sSql = "INSERT INTO FACTORY2012 (ID) VALUES (" & nNewID & ")"
                    oleDB.ExecuteSql(sSql)

                End If
                ' The commit is reached only after all three inserts succeed; an exception skips
                ' both the commit and the dev.ID assignment.
                oleDB.CommitTrans()
                ' dev.ID receives the reserved ID even when the serial already existed and nothing
                ' was inserted.
                dev.ID = nNewID
            Finally
                ' Runs on success and on failure, so the connection is always released once the
                ' inner Try has been entered.
                If Not oleDB Is Nothing Then
                    oleDB.Disconnect()
                    oleDB = Nothing
                End If
            End Try
        Catch excp As ThreadAbortException
        Catch excp As Exception
            'IO 資料寫入失敗時
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, excp.Message & vbCrLf & excp.StackTrace)
            ' The user sees a catalog message in the main form's log list, while the exception
            ' text and stack trace go only to the application log.
            strLogMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strLogMsg)
            Return -10
        End Try
    End Function


    ''' <summary>
    ''' The caller owns logOleDB and any transaction on it, and this method never commits. typ
    ''' becomes IDS.TYPE and GetTime becomes IDS.LOAD_DATE. The first exception stops the remaining
    ''' inserts, is logged, and makes the result -1; statements already executed stay on the
    ''' caller's connection. m_ID is updated only when every step succeeds.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As DateTime) As Integer

        Dim sSql          As String
        ' 0 means every table was written; the catch handler changes it to -1.
        Dim Result        As Integer = 0

        Try
            'IDS Table
            '------------------------------------------------------------------------
            Insert_ids(typ, newID, logOleDB, GetTime)

            'FUNC Table
            '------------------------------------------------------------------------
            '----------------------BUMP LOG-----------------------------------------
            If BumpVer AndAlso BumpFunc.Read = eFuncSt.oN Then 'gx2009gas.cpp(22055)

                ' Builds three columns per sensor. The comma is dropped only at i = 4, so with
                ' SensorCmdCount 4 the list ends BUMP_DATE4,BUMP_RESULT4,BUMP_CONCENTRATION4
                ' followed by FROM.
                sSql = "SELECT "

                For i As Integer = 1 To SensorCmdCount

                    sSql = sSql & "BUMP_DATE" & i & ","
                    sSql = sSql & "BUMP_RESULT" & i & ","
                    sSql = sSql & "BUMP_CONCENTRATION" & i & IIf(i = 4, "", ",")
                Next i
                ' The newest PORT row by ID for this serial number is taken.
                sSql = sSql & " FROM PORT"
                ' The serial number is bound to the ? placeholder by the SelectSql overload, not
                ' concatenated into the text the way the other queries are.
                sSql = sSql & " WHERE ID IN (SELECT ID FROM IDS WHERE SERIALNO = ?)"
                sSql = sSql & "  ORDER BY ID DESC"

                ' Only the first row is read, which the descending order makes the highest ID,
                ' that is, the most recent earlier PORT snapshot.
                Dim oleDR As System.Data.OleDb.OleDbDataReader = logOleDB.SelectSql(sSql, SerialNo)

                ' If this serial has no PORT rows, LastBump keeps the values it already held.
                If oleDR.Read Then

                    For i As Integer = 1 To SensorCmdCount
                        ' Column index (i-1)*3 walks the triples. For sensor 3, columns 6, 7 and 8
                        ' are BUMP_DATE3, BUMP_RESULT3 and BUMP_CONCENTRATION3. DBNull becomes the
                        ' initial date or zero. Result goes to Before and concentration to After,
                        ' the same slots Insert_port writes back.
                        LastBump.Read.CalDate(i - 1) = g_ClsStringHandler.DBNull2InitialDate(oleDR.GetValue(0 + (i - 1) * 3))
                        LastBump.Read.Before(i - 1) = g_ClsStringHandler.DBNull2Zero(oleDR.GetValue(1 + (i - 1) * 3))
                        LastBump.Read.After(i - 1) = g_ClsStringHandler.DBNull2Zero(oleDR.GetValue(2 + (i - 1) * 3))

                    Next
                End If

                ' The reader is closed before Insert_port issues the next command on the same
                ' connection.
                oleDR.Close()
            End If

            'PORT Table
            '------------------------------------------------------------------------
            Insert_port(newID, logOleDB)
            ' Runs after the PORT row for newID exists and uses the same connection, so it shares
            ' the caller's transaction.
            InsertLastCalHist(logOleDB)

            'SETUP Table
            '------------------------------------------------------------------------
            Insert_setup(newID, logOleDB)

            'FACTORY Table
            '------------------------------------------------------------------------
            Insert_factory(newID, logOleDB)

            'OTHER Table
            '------------------------------------------------------------------------
            Insert_other(newID, logOleDB)

            'INTERNAL Table
            '------------------------------------------------------------------------
            Insert_internal(newID, logOleDB)

            'TABLE_DATA Table
            '------------------------------------------------------------------------ 
            Insert_table_data(newID, logOleDB)

            '記錄ID索引
            m_ID = CInt(newID)
        Catch e As Exception
            ' The error is recorded only in the application log; no message is written to the main
            ' form, unlike in PreInserDeviceLog.
            Result = -1
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, e.Message & vbCrLf & e.StackTrace)
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Carries NOTE and OPERATOR forward from this serial's latest IDS row, so text entered against
    ''' earlier logs follows the device into the new row. With no earlier row, both are written as
    ''' empty strings.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As DateTime)
        Dim oleDR As System.Data.OleDb.OleDbDataReader
        Dim sSql As String
        Dim Note As String
        Dim [Operator] As String

        Note = ""
        [Operator] = ""

        sSql = "SELECT ID, NOTE, OPERATOR"
        sSql = sSql & " FROM IDS "
        sSql = sSql & " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
        ' Descending LOAD_DATE makes the single Read below pick the most recently loaded row.
        sSql = sSql & " ORDER BY LOAD_DATE DESC "
        oleDR = logOleDB.SelectSql(sSql)
        If oleDR.Read Then
            ' The DBNull test is needed because CStr throws on DBNull.
            If oleDR.GetValue(1) IsNot DBNull.Value Then
                Note = CStr(oleDR.GetValue(1))
            Else
                Note = ""
            End If

            If oleDR.GetValue(2) IsNot DBNull.Value Then
                [Operator] = CStr(oleDR.GetValue(2))
            Else
                [Operator] = ""
            End If
        End If
        oleDR.Close()

        ' Declares 18 columns. The VALUES list below must keep the same count and order, because
        ' values are matched by position only.
        sSql = "INSERT INTO IDS ("
        sSql = sSql & "ID, "                        '1
        sSql = sSql & "TYPE, "
        sSql = sSql & "MODEL, "
        sSql = sSql & "SERIALNO, "
        sSql = sSql & "STATIONID, "
        sSql = sSql & "USERID, "                    '6
        sSql = sSql & "STATION, "
        sSql = sSql & "[USER], "
        sSql = sSql & "DATE_TIME, "
        sSql = sSql & "LOAD_DATE, "
        sSql = sSql & "OPERATOR, "
        sSql = sSql & "[NOTE], "
        sSql = sSql & "TREND_CYCLE, "
        sSql = sSql & "ROMNO, "
        sSql = sSql & "[SUM],"
        sSql = sSql & "CRADLE_ROMNO, "
        sSql = sSql & "CRADLE_SUM, "
        sSql = sSql & "CRADLE_SERIALNO"
        sSql = sSql & ") VALUES ("
        ' newID and typ are concatenated as bare numbers, while every other value goes through
        ' Val2SqlStr.
        sSql = sSql & " " & newID & ""
        sSql = sSql & " , " & typ
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Model)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(SerialNo)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(-1)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(-1)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Station)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(User)
        ' DATE_TIME takes the device's own clock reading, while LOAD_DATE takes the caller's
        ' GetTime.
        sSql = sSql & " ," & logOleDB.Val2SqlStr(DateTime.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(GetTime)
        sSql = sSql & " ," & logOleDB.Val2SqlStr([Operator])
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Note)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(RomNumber.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(SUMValue.Read)
        ' The last three columns come from the cradle object rather than from the instrument
        ' itself.
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Cradle.RomNumber.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Cradle.SUMValue.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Cradle.SerialNumber.Read)
        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)

    End Sub

    ''' <summary>
    ''' Writes one PORT row: ID plus 20 columns per sensor, so 81 columns when SensorCmdCount is 4.
    ''' Each branch of the VALUES loop emits exactly 20 values per sensor, in the column order built
    ''' by the first loop.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim sSql As String

        sSql = "INSERT INTO PORT("
        sSql = sSql & "ID, "                            '1

        For i As Integer = 1 To SensorCmdCount

            sSql = sSql & "GASNAME" & i & ","
            sSql = sSql & "SENSOR_TYPE" & i & ","
            sSql = sSql & "POINT" & i & ","
            sSql = sSql & "ZERO_SUPPRESS" & i & ","
            sSql = sSql & "FULL_SCALE" & i & ","
            sSql = sSql & "DIGIT" & i & ","
            sSql = sSql & "UNIT" & i & ","
            sSql = sSql & "WARNING" & i & ","
            sSql = sSql & "ALARM" & i & ","
            sSql = sSql & "STEL" & i & ","
            sSql = sSql & "TWA" & i & ","
            sSql = sSql & "CAL_DATE" & i & ","
            sSql = sSql & "CAL_BEFORE" & i & ","
            sSql = sSql & "CAL_AFTER" & i & ","
            sSql = sSql & "BUMP_DATE" & i & ","
            sSql = sSql & "BUMP_RESULT" & i & ","
            sSql = sSql & "BUMP_CONCENTRATION" & i & ","
            sSql = sSql & "AUTO_CAL" & i & ","
            sSql = sSql & "ZERO_FOLLOWER" & i & ","
            ' The comma is omitted after the last sensor's CHANNEL_MAP column so the list closes
            ' cleanly before the VALUES part.
            sSql = sSql & "CHANNEL_MAP" & i & IIf(i < SensorCmdCount, ",", "")

        Next i

        sSql = sSql & ") VALUES ("
        sSql = sSql & " " & newID & ", "

        For i As Integer = 1 To SensorCmdCount

            ' A gas name of "---" marks an empty slot. Such a slot stores SENSOR_TYPE -1 and
            ' CHANNEL_MAP 0, while a fitted slot stores its real type and its 1-based position,
            ' for example CHANNEL_MAP2 = 2.
            If AllGasData.Read.GasName(i - 1) <> "---" Then
                sSql = sSql & logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(SensorType.Read.Type(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) & ","
                ' The unit code is turned into its string form by StrUnitCode before quoting.
                sSql = sSql & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) & ","


                ' WARNING is taken from FirstAlarm and ALARM from SecondAlarm.
                sSql = sSql & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","
                ' The bump values come from LastBump, which InsertDeviceLog may just have reloaded
                ' from the previous PORT row.
                sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(i) & IIf(i < SensorCmdCount, ",", "")

            Else
                sSql = sSql & logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(-1) & ","
                sSql = sSql & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) & ","
                sSql = sSql & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
                sSql = sSql & logOleDB.Val2SqlStr(0) & IIf(i < SensorCmdCount, ",", "")

            End If

        Next i

        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)

    End Sub

    ''' <summary>
    ''' Writes 19 columns. CONFIRMATION_BEEP, OVERWRITE, ID_DISP and BACKLIGHT_TIME are fixed at -1,
    ''' and the trailing position numbers pair each value with its column.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim sSql As String

        sSql = "INSERT INTO SETUP2012("
        sSql = sSql & "ID, "                            '1
        sSql = sSql & "BUMP_LIMIT,"                     '2
        sSql = sSql & "BUMP_REMINDER,"                  '3
        sSql = sSql & "BUMP_PAST_DUE_ACT,"              '4
        sSql = sSql & "BUMP_TIME,"                      '5
        sSql = sSql & "BUMP_TOLERANCE,"                 '6
        sSql = sSql & "BUMP_CAL_TIME,"                  '7
        sSql = sSql & "BUMP_FAIL_CAL,"                  '8
        sSql = sSql & "CONFIRMATION_BEEP,"              '9
        sSql = sSql & "OVERWRITE,"                      '10
        sSql = sSql & "CAL_LIMIT,"                      '11
        sSql = sSql & "CAL_REMINDER,"                   '12
        sSql = sSql & "CAL_PAST_DUE_ACT,"               '13
        sSql = sSql & "ID_DISP,"                        '14
        sSql = sSql & "BACKLIGHT_TIME,"                 '15
        sSql = sSql & "AUTO_ZERO,"                      '16
        sSql = sSql & "DEMAND_ZERO,"                    '17
        sSql = sSql & "PASSWORD_ONOFF,"                 '18
        sSql = sSql & "[PASSWORD]"                      '19
        sSql = sSql & ") VALUES ("
        sSql = sSql & newID & ","                       '1      
        sSql = sSql & logOleDB.Val2SqlStr(BumpInterval.Read) & ","                  '2
        sSql = sSql & logOleDB.Val2SqlStr(BumpReminder.Read) & ","           '3
        sSql = sSql & logOleDB.Val2SqlStr(BumpPeriodCheckMethod.Read) & ","        '4
        ' The four BumpCond members are read as plain fields, without .Read.
        sSql = sSql & logOleDB.Val2SqlStr(BumpCond.BumpTime) & ","                  '5
        sSql = sSql & logOleDB.Val2SqlStr(BumpCond.threshold) & ","                 '6
        sSql = sSql & logOleDB.Val2SqlStr(BumpCond.BumpFailCalTime) & ","                 '7
        sSql = sSql & logOleDB.Val2SqlStr(BumpCond.BumpFailCal) & ","                 '8
        sSql = sSql & "-1,"                 '9
        sSql = sSql & "-1,"                             '10
        sSql = sSql & logOleDB.Val2SqlStr(CalibrationInterval.Read) & ","            '11
        sSql = sSql & logOleDB.Val2SqlStr(CalibrationReminder.Read) & ","            '12
        sSql = sSql & logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & ","        '13
        sSql = sSql & "-1,"                             '14
        sSql = sSql & "-1,"                             '15
        sSql = sSql & logOleDB.Val2SqlStr(AutoZero.Read) & ","                 '16
        ' DEMAND_ZERO is taken from Data1 of the combined DemandZeroSpanFCDisp setting.
        sSql = sSql & logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) & ","              '17
        sSql = sSql & logOleDB.Val2SqlStr(PasswordOnOff.Read) & ","            '18
        sSql = sSql & logOleDB.Val2SqlStr(Password.Read)           '19
        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)

    End Sub

    ''' <summary>
    ''' Only FACTORY_SERIAL, BUMP_FUNC, OXY_ALARM_TYPE and DESTINATION come from device readings;
    ''' DESTINATION holds the Language value.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim sSql As String

        sSql = "INSERT INTO OTHER2012("
        sSql = sSql & "ID, "                            '1
        sSql = sSql & "SPEC_NO,"                        '2
        sSql = sSql & "FACTORY_SERIAL,"                 '3
        sSql = sSql & "BOARD_TYPE,"                     '4
        sSql = sSql & "BUMP_FUNC,"                      '5
        sSql = sSql & "OXY_ALARM_TYPE,"                 '6
        sSql = sSql & "ALARM_FUNC,"                     '7
        sSql = sSql & "STEL_TWA_FUNC,"                  '8
        sSql = sSql & "DESTINATION,"                    '9
        sSql = sSql & "BATTERY,"                        '10
        sSql = sSql & "PEAK_BAR_DISP"                   '11
        sSql = sSql & ") VALUES ("
        sSql = sSql & newID & ","                       '1
        sSql = sSql & "'',"                      '2
        sSql = sSql & logOleDB.Val2SqlStr(ManufactureNumber.Read) & ","                '3
        sSql = sSql & "-1,"                             '4
        sSql = sSql & logOleDB.Val2SqlStr(BumpFunc.Read) & ","                  '5
        sSql = sSql & logOleDB.Val2SqlStr(OxyAlarmType.Read) & ","                 '6
        sSql = sSql & "-1,"                             '7
        sSql = sSql & "-1,"                             '8
        sSql = sSql & logOleDB.Val2SqlStr(Language.Read) & ","                  '9
        sSql = sSql & "-1,"                             '10
        sSql = sSql & "-1"                              '11
        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)

    End Sub

    ''' <summary>
    ''' ALARM_PATTERN is the only device value here; the other nine columns after ID are fixed at
    ''' -1.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As OleDbCon)

        Dim sSql As String

        sSql = "INSERT INTO FACTORY2012("
        sSql = sSql & "ID, "                            '1
        sSql = sSql & "HC_MODE,"                        '2
        sSql = sSql & "ALARM_PATTERN,"                  '3
        sSql = sSql & "LBMODE,"                         '4
        sSql = sSql & "BARHOLE_TIME,"                   '5
        sSql = sSql & "LEAK_BUZZER,"                    '6
        sSql = sSql & "PPM_AUTO,"                       '7
        sSql = sSql & "ALARM_SILENCE,"                  '8
        sSql = sSql & "LUNCH_BREAK,"                    '9
        sSql = sSql & "DATA_LOG_CLEAR"                  '10
        sSql = sSql & ") VALUES ("
        sSql = sSql & newID & ","                       '1
        sSql = sSql & "-1,"                             '2
        sSql = sSql & logOleDB.Val2SqlStr(AlarmPattern.Read) & ","              '3
        sSql = sSql & "-1,"                             '4
        sSql = sSql & "-1,"                             '5
        sSql = sSql & "-1,"                             '6
        sSql = sSql & "-1,"                             '7
        sSql = sSql & "-1,"                             '8
        sSql = sSql & "-1,"                             '9
        sSql = sSql & "-1"                              '10
        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)

    End Sub

    ''' <summary>
    ''' Every column after ID is written as the constant -1, so this row records no device reading.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As OleDbCon)

        Dim sSql As String

        sSql = "INSERT INTO INTERNAL2012("
        sSql = sSql & "ID, "                            '1
        sSql = sSql & "FLOW_OFFSET,"                    '2
        sSql = sSql & "FLOW_THRESHOLD,"                 '3
        sSql = sSql & "LEL_ZERO,"                       '32
        sSql = sSql & "OXY_ZERO,"                       '33
        sSql = sSql & "H2S_ZERO,"                       '34
        sSql = sSql & "CO_ZERO,"                        '41
        sSql = sSql & "VOL_ZERO,"                       '42
        sSql = sSql & "PPM_ZERO,"                       '43
        sSql = sSql & "LEL_SPAN,"                       '44
        sSql = sSql & "OXY_SPAN,"                       '45
        sSql = sSql & "H2S_SPAN,"                       '46
        sSql = sSql & "CO_SPAN,"                        '48
        sSql = sSql & "VOL_SPAN"                        '49
        sSql = sSql & ") VALUES ("
        sSql = sSql & newID & ","                       '1
        sSql = sSql & "-1,"                             '2
        sSql = sSql & "-1,"                             '3
        sSql = sSql & "-1,"                             '32
        sSql = sSql & "-1,"                             '33
        sSql = sSql & "-1,"                             '34
        sSql = sSql & "-1,"                             '41
        sSql = sSql & "-1,"                             '42
        sSql = sSql & "-1,"                             '43
        sSql = sSql & "-1,"                             '44
        sSql = sSql & "-1,"                             '45
        sSql = sSql & "-1,"                             '46
        sSql = sSql & "-1,"                             '48
        sSql = sSql & "-1"                              '49
        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)

    End Sub

    ''' <summary>
    ''' Every column after ID is written as the constant -1.
    ''' </summary>
    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As OleDbCon)

        Dim sSql As String
        Dim Head As String = ""

        sSql = "INSERT INTO TABLE_DATA2012("
        sSql = sSql & "ID, "                            '1
        sSql = sSql & "[USER],"
        sSql = sSql & "STATION,"
        sSql = sSql & "HC_NO,"
        sSql = sSql & "HC_LIST"
        sSql = sSql & ") VALUES ("
        sSql = sSql & newID & ","                       '1
        sSql = sSql & "-1,"                      '2
        sSql = sSql & "-1,"                '3
        sSql = sSql & "-1,"                             '4
        sSql = sSql & "-1"              '5
        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)

    End Sub

    ''' <summary>
    ''' Maps a channel to itself when it is in range and named, otherwise to -1. With
    ''' m_SensorCmdCount 4, ch 4 gives -1, ch 2 named "CO" gives 2, and ch 2 named "---" gives -1.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim nResult As Short = -1

        If ch > m_SensorCmdCount - 1 Then Return nResult

        If m_name.Read.Data(ch) <> "---" Then
            nResult = ch
        End If

        ch2port = nResult
    End Function

    ''' <summary>
    ''' Sends the RC command with sub-command R. A nonzero result from the send is passed back
    ''' unchanged, success gives 0, and any exception, including a Nothing dat, gives -9.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Dim nReturn As Integer
        Dim sCommand As String
        Dim sData As String
        Dim sBuf As String
        ' The ASCII EOT character, passed as the response end marker.
        Const strEndStr As String = EOT
        Try

            ' Setting m_CommTimeOut changes the shared field, so the value stays in force for
            ' later commands until something else sets it.
            m_CommTimeOut = g_Setting.TimeOutA
            sCommand = "RC"
            Dim sSubCommand As String = "R"
            ' PadRight only lengthens the text. "AB" becomes "AB" plus five spaces, and input
            ' longer than seven characters is sent unchanged.
            sData = dat.PadRight(7, " "c)
            sBuf = ""

            'Send "RC<Space>" command to port 
            nReturn = MakeCmdStrAndSendCmdStr(sCommand, sSubCommand, sData, strEndStr, sBuf, 10, "02")
            If nReturn <> 0 Then Return nReturn
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Has no body, so it returns the Integer default 0; the three overrides below behave the same
    ''' way.
    ''' </summary>
    Public Overrides Function AlarmPointDispRead() As Integer

    End Function

    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer

    End Function

    Public Overrides Function FlammablePatternRead() As Integer

    End Function

    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer

    End Function

End Class
