' Prepares an EAGLE2 device for download and records its state in an OLE DB log database.
' Prepare_read blinks the cradle LEDs, reads the identity data from the device, decides whether
' logs are due and calls PreInserDeviceLog so that an IDS, SETUP and FACTORY row exists for the
' serial number and the device gets an ID. InsertDeviceLog later writes a full snapshot on a
' connection the caller supplies: it first runs getLastBumpData, which fills LastBump, and then
' the Insert_* methods, with Insert_port writing those LastBump values. The database helpers open
' their own connection and always disconnect it in a Finally block.
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Each LED or read step that returns a non-zero code logs Message573 with the cradle address
    ''' and then lets the method carry on, so one failed read does not stop the later steps or the
    ''' pre-insert.
    ''' </summary>
    Friend Overrides Sub Prepare_read()
        Status = EnumStatus.Download
        Status = EnumStatus.Download
        g_MainForm.RefreshDeviceList()

        Dim ErrMsg As String
        Dim Err As Integer = 0

        ' Both the CAL and BUMP LEDs are set to blinking orange while the device is being read.
        Err = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If Err Then
            ErrMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.Address), "", "")
            g_MainForm.WriteLogList(1, ErrMsg)
        End If
        Err = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If Err Then
            ErrMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.Address), "", "")
            g_MainForm.WriteLogList(1, ErrMsg)
        End If
        ' The station ID list, user ID list and station/user selection are read before
        ' PreInserDeviceLog runs, because it indexes the ID lists with the selected station and
        ' user numbers.
        Err = StationIDRead()
        If Err Then
            ErrMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.Address), "", "")
            g_MainForm.WriteLogList(1, ErrMsg)
        End If
        Err = UserIDRead()
        If Err Then
            ErrMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.Address), "", "")
            g_MainForm.WriteLogList(1, ErrMsg)
        End If
        Err = Station_UserRead()
        If Err Then
            ErrMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.Address), "", "")
            g_MainForm.WriteLogList(1, ErrMsg)
        End If
        Err = ManufactureNumberRead()
        If Err Then
            ErrMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(Cradle.Address), "", "")
            g_MainForm.WriteLogList(1, ErrMsg)
        Else
            ' datetimeTmp is stamped only when the manufacture number was read without error. On
            ' failure it keeps its earlier value.
            datetimeTmp = Now
        End If

        If g_Setting.MustReadLogs Then
            ' When no earlier log exists or the query fails, getLastLoadDate yields Date.MinValue,
            ' so the interval has always passed and logs count as due. Example: last load 10 days
            ' ago with DownLoadInterval 7 gives intTmp = 1.
            If getLastLoadDate(SerialNo, Station, User).AddDays(g_Setting.DownLoadInterval) < Now Then
                intTmp = 1
            Else
                intTmp = 2
            End If
        Else
            intTmp = 2
        End If

        ' Any non-zero result only writes a debug line; the rest of the method runs either way.
        Err = PreInserDeviceLog(Me)
        If Err <> 0 Then Debug.WriteLine("???")


        ' The cradle is marked normal and its error count is cleared no matter which reads failed
        ' above. Message068 then logs the trimmed serial number and the COM port.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0
        g_MainForm.RefreshDeviceList()
        ErrMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), Cradle.CommPort, "")
        g_MainForm.WriteLogList(1, ErrMsg)


    End Sub

    ''' <summary>
    ''' Returns the newest LAST value in LOG_HEAD for this serial, station ID and user ID. If the
    ''' query throws, the error is logged and shown, and the function falls through to the default
    ''' Date.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        Dim edbs As OleDbCon = Nothing
        Dim rtnValue As Date = Nothing
        Dim errMessage As String
        Dim sqlStr As String

        Try
            ' Each call opens its own connection, and the Finally block closes it on both the
            ' success path and the error path.
            edbs = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            sqlStr = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            sqlStr &= " FROM LOG_HEAD"
            sqlStr &= " WHERE SERIALNO = " & edbs.Val2SqlStr(SerialNo)
            sqlStr &= " AND STATIONID = " & edbs.Val2SqlStr(StationID)
            sqlStr &= " AND USERID = " & edbs.Val2SqlStr(UserID)

            Dim tmpValue As Object
            tmpValue = edbs.SelectSqlScalar(sqlStr)
            ' MAX over zero matching rows returns one row holding DBNull, not an empty result.
            ' That case is turned into the default Date.
            If tmpValue Is DBNull.Value Then
                rtnValue = Nothing
            Else
                rtnValue = tmpValue
            End If

            Return rtnValue

        Catch ex As Exception
            ' The full exception goes to the application log, while the user list shows only the
            ' generic Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            errMessage = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, errMessage)
        Finally
            If Not edbs Is Nothing Then
                edbs.Disconnect()
                edbs = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Makes sure an IDS row exists for dev.SerialNo, creating matching SETUP and FACTORY rows in
    ''' the same transaction, and gives dev an ID taken from the global g_deviceID counter. It
    ''' returns -10 when an exception is caught; the normal path has no explicit Return.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim logOleDB As OleDbCon = Nothing
        Dim errMessage As String

        Try
            logOleDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            ' The count check and the three inserts share one transaction. CommitTrans is reached
            ' only when every statement succeeded; otherwise the Finally block disconnects without
            ' committing.
            logOleDB.BeginTrans()
            Try

                Dim sqlStr As String
                ' The next counter value is taken and g_deviceID is advanced before the existence
                ' check, so the counter moves on every call, including calls where no row is
                ' inserted.
                Dim newID = g_deviceID
                g_deviceID += 1

                sqlStr = "SELECT COUNT(*) AS NEW_ONE"
                sqlStr &= " FROM IDS WHERE SERIALNO = " & logOleDB.Val2SqlStr(dev.SerialNo)
                ' A count of zero means this serial number has no IDS row yet. Only then are the
                ' IDS, SETUP and FACTORY rows created, all under newID.
                If logOleDB.SelectSqlScalar(sqlStr) = 0 Then
                    sqlStr = "INSERT INTO IDS"
                    sqlStr &= " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                    sqlStr &= " VALUES ("

                    sqlStr = sqlStr & " " & newID & ""   'key ID
                    sqlStr = sqlStr & " ,-1 "
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(dev.Model)
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(dev.SerialNo)    'key S/N
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(dev.Station_User.Read.Station)
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(dev.Station_User.Read.User)
                    ' Station and user numbers are 1-based, while the ID lists are 0-based.
                    ' Example: station 3 reads StationID.Read.List(2).
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(dev.StationID.Read.List(dev.Station_User.Read.Station - 1))
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(dev.UserID.Read.List(dev.Station_User.Read.User - 1))
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Now)
                    sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Now)
                    sqlStr = sqlStr & ")"
                    logOleDB.ExecuteSql(sqlStr)

                    ' SETUP and FACTORY get bare rows keyed only by ID, which ties them to the new
                    ' IDS row.
                    sqlStr = "INSERT INTO SETUP (ID) VALUES (" & newID & ")"
                    logOleDB.ExecuteSql(sqlStr)

                    sqlStr = "INSERT INTO FACTORY (ID) VALUES (" & newID & ")"
                    logOleDB.ExecuteSql(sqlStr)
                End If

                logOleDB.CommitTrans()
                ' dev.ID is assigned only after the commit. It gets newID whether or not the
                ' insert branch ran.
                dev.ID = newID
            Finally
                If Not logOleDB Is Nothing Then
                    logOleDB.Disconnect()
                    logOleDB = Nothing
                End If
            End Try

        Catch ex As Threading.ThreadAbortException
            '用來中斷目前執行總顯示錯誤訊息

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            errMessage = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, errMessage)
            ' -10 tells the caller the pre-insert failed. Prepare_read reacts to that only with a
            ' debug line.
            Return -10
        End Try
    End Function


    ''' <summary>
    ''' Fills LastBump for seven sensors from the PORT row of the highest IDS ID stored for this
    ''' serial number, then replaces any bump that is older than the last calibration. It has no
    ''' Catch, so exceptions pass to InsertDeviceLog.
    ''' </summary>
    Private Sub getLastBumpData()
        Dim edb As OleDbCon = Nothing

        Try
            edb = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            Dim sqlStr As String = " SELECT "
            sqlStr &= " MAX(ID)"
            sqlStr &= " FROM IDS "
            sqlStr &= " WHERE SERIALNO = " & edb.Val2SqlStr(SerialNo) & " "
            ' The highest ID for the serial number is taken as the most recent snapshot, and its
            ' PORT row is read below.
            Dim lastIDs As Integer = CInt(edb.SelectSqlScalar(sqlStr))

            sqlStr = " SELECT "
            ' Three columns per sensor are selected, 21 in all, with no comma after the seventh
            ' group.
            For i As Integer = 1 To 7
                sqlStr &= " BUMP_DATE" & i
                sqlStr &= ", BUMP_RESULT" & i
                sqlStr &= ", BUMP_CONCENTRATION" & i
                sqlStr &= IIf(i < 7, ",", "")
            Next

            sqlStr &= " FROM PORT "
            sqlStr &= " WHERE ID = " & lastIDs
            Dim rdr As OleDbDataReader = edb.SelectSql(sqlStr)
            Dim tmpbol As Boolean
            tmpbol = rdr.Read
            ' When no PORT row is found, every sensor gets the 1900-01-01 placeholder date and
            ' NODATA before and after values.
            If Not tmpbol Then
                For i = 0 To 7 - 1
                    LastBump.Read.CalDate(i) = #1/1/1900#
                    LastBump.Read.Before(i) = enumGasEventNODATA
                    LastBump.Read.After(i) = enumGasEventNODATA
                Next
            Else
                For i = 0 To 7 - 1
                    ' Sensor i reads reader columns i*3 to i*3+2. Example: i = 2 gives columns 6,
                    ' 7 and 8, which are BUMP_DATE3, BUMP_RESULT3 and BUMP_CONCENTRATION3. A null
                    ' date marks the whole sensor as having no data.
                    If rdr.GetValue(i * 3 + 0) Is DBNull.Value Then
                        LastBump.Read.CalDate(i) = #1/1/1900#
                        LastBump.Read.Before(i) = enumGasEventNODATA
                        LastBump.Read.After(i) = enumGasEventNODATA
                    Else
                        LastBump.Read.CalDate(i) = rdr.GetValue(i * 3 + 0)
                        LastBump.Read.Before(i) = rdr.GetValue(i * 3 + 1)
                        LastBump.Read.After(i) = rdr.GetValue(i * 3 + 2)
                    End If
                Next
            End If
            rdr.Close()

            ' A calibration newer than the stored bump counts as the latest bump. Example: bump
            ' 1900-01-01 and calibration last month give the calibration date, with the auto-cal
            ' density as both the before and the after value.
            For i As Integer = 0 To 7 - 1
                If LastCalibration.Read.CalDate(i) > LastBump.Read.CalDate(i) Then
                    LastBump.Read.CalDate(i) = LastCalibration.Read.CalDate(i)
                    LastBump.Read.Before(i) = AutoCALDensity.Read.SensorValue(i)
                    LastBump.Read.After(i) = AutoCALDensity.Read.SensorValue(i)
                End If
            Next

        Finally
            If Not edb Is Nothing Then
                edb.Disconnect()
                edb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes a complete snapshot under newID on the caller's connection. It returns 0 on success
    ''' and -1 on any exception, which is logged. The inserts that already ran before a failure are
    ''' not undone here.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long _
                                         , ByVal logOleDB As OleDbCon, ByVal GetTime As Date) As Integer

        InsertDeviceLog = 0
        Try

            ' This must run before Insert_port, which writes the BUMP columns from the LastBump
            ' values it prepares.
            getLastBumpData()

            Insert_ids(typ, newID, logOleDB, GetTime)
            Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_opt(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            Insert_gasname(newID, logOleDB)
            Insert_cat_alarm(newID, logOleDB)
            Insert_table_data(newID, logOleDB)
            ' m_ID is set only after every insert has succeeded.
            m_ID = CInt(newID)
        Catch ex As Exception
            InsertDeviceLog = -1
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Writes the IDS header row. OPERATOR and NOTE are copied from the serial number's most recent
    ''' IDS row, so they carry over from one download to the next.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long _
                 , ByVal logOleDB As OleDbCon, ByVal GetTime As Date)
        Dim sqlStr As String
        Dim note As String = ""
        Dim ope As String = ""
        sqlStr = "SELECT ID, NOTE, OPERATOR"
        sqlStr &= " FROM IDS "
        sqlStr &= " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
        sqlStr &= " ORDER BY LOAD_DATE DESC "
        Dim rdr = logOleDB.SelectSql(sqlStr)
        ' Only the first row is used; the descending LOAD_DATE order makes it the latest. With no
        ' earlier row, both values stay empty.
        If rdr.Read Then
            If Not rdr.GetValue(1) Is DBNull.Value Then note = rdr.GetValue(1) Else note = ""
            If Not rdr.GetValue(2) Is DBNull.Value Then ope = rdr.GetValue(2) Else ope = ""
        End If
        rdr.Close()

        sqlStr = "INSERT INTO IDS ("
        sqlStr = sqlStr & "ID, "
        sqlStr = sqlStr & "TYPE, "
        sqlStr = sqlStr & "MODEL, "
        sqlStr = sqlStr & "SERIALNO, "
        sqlStr = sqlStr & "STATIONID, "
        sqlStr = sqlStr & "USERID, "
        sqlStr = sqlStr & "STATION, "
        sqlStr = sqlStr & "[USER], "
        sqlStr = sqlStr & "DATE_TIME, "
        sqlStr = sqlStr & "LOAD_DATE, "
        sqlStr = sqlStr & "OPERATOR, "
        sqlStr = sqlStr & "[NOTE], "
        sqlStr = sqlStr & "TREND_CYCLE, "
        sqlStr = sqlStr & "ROMNO, "
        sqlStr = sqlStr & "[SUM],"
        sqlStr = sqlStr & "CRADLE_ROMNO, "
        sqlStr = sqlStr & "CRADLE_SUM, "
        sqlStr = sqlStr & "CRADLE_SERIALNO"
        sqlStr = sqlStr & ") VALUES ("

        sqlStr = sqlStr & " " & newID & ""   'key ID
        sqlStr = sqlStr & " , " & typ        'key Type            
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Model)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(SerialNo)    'key S/N
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Station_User.Read.Station)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Station_User.Read.User)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(StationID.Read.List(Station_User.Read.Station - 1))
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(UserID.Read.List(Station_User.Read.User - 1))
        ' DATE_TIME takes the device clock reading, while LOAD_DATE takes the GetTime supplied by
        ' the caller.
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(DateTime.Read)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(GetTime)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(ope)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(note)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(RomNumber.Read)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(SUMValue.Read)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Cradle.RomNumber.Read)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Cradle.SUMValue.Read)
        sqlStr = sqlStr & " ," & logOleDB.Val2SqlStr(Cradle.SerialNumber.Read)
        sqlStr = sqlStr & ")"
        logOleDB.ExecuteSql(sqlStr)
    End Sub

    ''' <summary>
    ''' Writes one PORT row with 20 columns per sensor for SensorCmdCount sensors. The column list
    ''' and the value list are built by two loops that must stay in the same order.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim sqlStr As String

        sqlStr = "INSERT INTO PORT("
        sqlStr = sqlStr & "ID, "


        ' Column names carry a 1-based sensor suffix. Example: SensorCmdCount = 2 gives ID plus 40
        ' columns, from GASNAME1 to CHANNEL_MAP2.
        For i As Integer = 1 To SensorCmdCount
            sqlStr = sqlStr & "GASNAME" & i & ","
            sqlStr = sqlStr & "SENSOR_TYPE" & i & ","
            sqlStr = sqlStr & "POINT" & i & ","
            sqlStr = sqlStr & "ZERO_SUPPRESS" & i & ","
            sqlStr = sqlStr & "FULL_SCALE" & i & ","
            sqlStr = sqlStr & "DIGIT" & i & ","
            sqlStr = sqlStr & "UNIT" & i & ","
            sqlStr = sqlStr & "WARNING" & i & ","
            sqlStr = sqlStr & "ALARM" & i & ","
            sqlStr = sqlStr & "STEL" & i & ","
            sqlStr = sqlStr & "TWA" & i & ","
            sqlStr = sqlStr & "CAL_DATE" & i & ","
            sqlStr = sqlStr & "CAL_BEFORE" & i & ","
            sqlStr = sqlStr & "CAL_AFTER" & i & ","
            sqlStr = sqlStr & "BUMP_DATE" & i & ","
            sqlStr = sqlStr & "BUMP_RESULT" & i & ","
            sqlStr = sqlStr & "BUMP_CONCENTRATION" & i & ","
            sqlStr = sqlStr & "AUTO_CAL" & i & ","
            sqlStr = sqlStr & "ZERO_FOLLOWER" & i & ","
            ' The comma is left off after the last sensor's final column, so the list closes
            ' cleanly before ") VALUES (".
            sqlStr = sqlStr & "CHANNEL_MAP" & i & IIf(i < SensorCmdCount, ",", "")
        Next

        sqlStr = sqlStr & ") VALUES ("
        sqlStr = sqlStr & " " & newID & ", "

        ' Values use index i - 1 to match the 1-based column suffix. The BUMP values come from
        ' LastBump as adjusted by getLastBumpData.
        For i As Integer = 1 To SensorCmdCount
            sqlStr = sqlStr & logOleDB.Val2SqlStr(Name.Read.Data(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(SensorType.Read.Type(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(FullScale.Read.Data(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(Digit.Read.Data(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(Unit.Read.Data(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
            sqlStr = sqlStr & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
            ' CHANNEL_MAP is filled from GasCombination, and the last value drops its comma just
            ' like the column list.
            sqlStr = sqlStr & logOleDB.Val2SqlStr(GasCombination.Read.Sensor(i - 1)) & IIf(i < SensorCmdCount, ",", "")
        Next

        sqlStr = sqlStr & ")"
        logOleDB.ExecuteSql(sqlStr)
    End Sub


End Class
