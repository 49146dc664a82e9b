Imports DockingE2.General
Imports System.Data.OleDb
Imports System.Threading

Partial Public Class Series03
    Inherits BaseDevice

    ''' <summary>
    ''' Runs the device read-out steps in a fixed order. A failing step only logs Message573 with
    ''' the cradle address, and the remaining steps still run, so a later step may work on data that
    ''' an earlier step failed to read. The device list is refreshed around the gas-data read so the
    ''' Download status shows while it runs.
    ''' </summary>
    Friend Overrides Sub Prepare_read()
        Status = EnumStatus.Download
        Me.Status = BaseDevice.EnumStatus.Download

        g_MainForm.RefreshDeviceList()
        Dim Errormessage As String
        Dim funReturn As Integer

        funReturn = AllGasDataRead()
        If funReturn <> NO_ERROR Then Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "") : g_MainForm.WriteLogList(1, Errormessage)
        g_MainForm.RefreshDeviceList()

        ' The CAL and BUMP LEDs each get their own write, so a failed write at one position does
        ' not stop the other.
        funReturn = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If funReturn <> NO_ERROR Then Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "") : g_MainForm.WriteLogList(1, Errormessage)

        funReturn = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If funReturn <> NO_ERROR Then Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "") : g_MainForm.WriteLogList(1, Errormessage)

        funReturn = StationIDRead()
        If funReturn <> NO_ERROR Then Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "") : g_MainForm.WriteLogList(1, Errormessage)

        funReturn = UserIDRead()
        If funReturn <> NO_ERROR Then Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "") : g_MainForm.WriteLogList(1, Errormessage)

        funReturn = ManufactureNumberRead()
        If funReturn <> NO_ERROR Then
            Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
            g_MainForm.WriteLogList(1, Errormessage)
        Else
            ' datetimeTmp takes the PC clock only when the manufacture number was read; on failure
            ' it keeps whatever value it held before.
            datetimeTmp = Now
        End If
        Dim lastLoad As Date
        Dim needDown As Short
        ' needDown is 1 when logs must be read and the last load is older than DownLoadInterval
        ' days, and 2 otherwise. With MustReadLogs off it is always 2.
        If g_Setting.MustReadLogs Then
            lastLoad = getLastLoadDate(SerialNo, Station, User)
            ' Example: a last load 10 days ago with an interval of 7 gives a date 3 days ago,
            ' which is before Now, so needDown is 1. With no earlier load, getLastLoadDate returns
            ' the default Date, so a normal interval also lands before Now and the value is 1.
            If lastLoad.AddDays(g_Setting.DownLoadInterval) < Now Then
                needDown = 1
            Else
                needDown = 2
            End If
        Else
            needDown = 2
        End If
        ' The choice is handed on through intTmp, not returned.
        intTmp = needDown
        ' PreInserDeviceLog assigns the device ID that later steps use. A nonzero return is only
        ' written to debug output and does not stop the read.
        funReturn = PreInserDeviceLog(Me)
        If funReturn <> NO_ERROR Then Debug.WriteLine("???")

        funReturn = FlowValueThresholdRead()
        If funReturn <> NO_ERROR Then Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "") : g_MainForm.WriteLogList(1, Errormessage)
        ' The cradle is marked normal with a zero error count even if a read above failed, because
        ' those failures were only logged.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0
        g_MainForm.RefreshDeviceList()
        ' The closing message names the trimmed serial number and the cradle's port.
        Errormessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), Cradle.CommPort, "")
        g_MainForm.WriteLogList(RichTextBoxStyle.Plain, Errormessage)

    End Sub

    ''' <summary>
    ''' Opens its own connection, separate from any log transaction, and returns the latest LAST
    ''' value in LOG_HEAD for the given serial, station and user.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        Dim olcdb As OleDbCon = Nothing
        Dim rData As Object
        Dim sLastDate As Date = #12:00:00 AM#
        Dim strErrMsg As String
        Dim strSql As String

        Try
            olcdb = New OleDbCon(g_Setting.DataLocation, "PASSWORD_PLACEHOLDER", 1000, 10)
            strSql = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            strSql += " FROM LOG_HEAD"
            strSql += " WHERE SERIALNO = " & olcdb.Val2SqlStr(SerialNo)
            strSql += " AND STATIONID = " & olcdb.Val2SqlStr(StationID)
            strSql += " AND USERID = " & olcdb.Val2SqlStr(UserID)
            rData = olcdb.SelectSqlScalar(strSql)
            ' MAX over no matching rows yields DBNull, which maps to the default Date, so the
            ' caller treats the device as never loaded.
            If rData Is DBNull.Value Then
                sLastDate = #12:00:00 AM#
            Else
                sLastDate = rData
            End If
            Return sLastDate
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strErrMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(RichTextBoxStyle.Plain, strErrMsg)
            ' On failure the error is logged and Message000 is shown. Exit Function then returns
            ' the function's default Date, the same result as when no rows match.
            Exit Function
        Finally
            ' The connection is closed on both the success and failure paths.
            If olcdb IsNot Nothing Then
                olcdb.Disconnect()
                olcdb = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reserves a device ID from g_deviceID. For a serial number not yet in IDS, it creates the IDS
    ''' row and the SETUP2012 and FACTORY2012 rows keyed by the same ID, all in one transaction.
    ''' Returns 0 on success and -10 when an exception was logged.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim strErrMsg As String
        Dim olcDLog As OleDbCon = Nothing
        Dim strSql As String
        Dim iTmp As Integer
        Dim lNewID As Integer
        Try
            olcDLog = New OleDbCon(g_Setting.DataLocation, "PASSWORD_PLACEHOLDER", 1000, 10)
            olcDLog.BeginTrans()
            Try
                ' The counter advances before anything is checked, so an ID is used up even when
                ' the serial already exists or the insert fails.
                lNewID = g_deviceID
                g_deviceID += 1
                strSql = "SELECT COUNT(*) AS NEW_ONE"
                strSql += " FROM IDS WHERE SERIALNO = " & olcDLog.Val2SqlStr(dev.SerialNo)
                ' Only a serial with no IDS row gets new rows. For a known serial nothing is
                ' inserted, but dev.ID is still set to the new ID below.
                If olcDLog.SelectSqlScalar(strSql) = 0 Then
                    strSql = "INSERT INTO IDS"
                    strSql += " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                    strSql += " VALUES ("
                    strSql += " " & lNewID.ToString() & ""
                    ' TYPE is stored as -1, and so are STATIONID and USERID; STATION and USER
                    ' carry the device's values.
                    strSql += " ,-1 "
                    strSql += " ," & olcDLog.Val2SqlStr(dev.Model)
                    strSql += " ," & olcDLog.Val2SqlStr(dev.SerialNo)
                    strSql += " ," & olcDLog.Val2SqlStr(-1)
                    strSql += " ," & olcDLog.Val2SqlStr(-1)
                    strSql += " ," & olcDLog.Val2SqlStr(dev.Station)
                    strSql += " ," & olcDLog.Val2SqlStr(dev.User)
                    strSql += " ," & olcDLog.Val2SqlStr(Now)
                    strSql += " ," & olcDLog.Val2SqlStr(Now)
                    strSql += ")"
                    olcDLog.ExecuteSql(strSql)

                    ' Insert SETUP and FACTORY table
                    strSql = "INSERT INTO SETUP2012 (ID) VALUES (" & lNewID.ToString & ")"
                    olcDLog.ExecuteSql(strSql)
                    strSql = "INSERT INTO FACTORY2012 (ID) VALUES (" & lNewID.ToString & ")"
                    olcDLog.ExecuteSql(strSql)
                End If
                olcDLog.CommitTrans()
                ' dev.ID is set only after the commit succeeds; after an exception it keeps its
                ' earlier value.
                dev.ID = lNewID
            Finally
                ' The connection is closed here, before the outer Catch logs the error.
                If olcDLog IsNot Nothing Then
                    olcDLog.Disconnect()
                    olcDLog = Nothing
                End If
            End Try
        Catch ex As ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strErrMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(RichTextBoxStyle.Plain, strErrMsg)
            iTmp = -10
        End Try
        ' iTmp is 0 unless the general Catch set it to -10. A ThreadAbortException is caught
        ' separately and is neither logged nor turned into -10.
        Return iTmp
    End Function

    ''' <summary>
    ''' Writes each table of one device log under newID on the caller's connection and returns
    ''' NO_ERROR or -1. m_ID is set to newID only when every step ran without an exception.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date) As Integer
        InsertDeviceLog = NO_ERROR
        Try

            Insert_ids(typ, newID, logOleDB, GetTime) ' Because parent key must exist

            Dim i As Integer
            ' When BumpFunc reads 0, the last bump values come from the database rather than the
            ' device, and they are loaded before Insert_port writes them.
            If BumpFunc.Read = 0 Then
                Dim strSQL As String
                strSQL = "SELECT "
                For i = 1 To SensorCmdCount
                    strSQL = strSQL & "BUMP_DATE" & i & ","
                    strSQL = strSQL & "BUMP_RESULT" & i & ","
                    strSQL = strSQL & "BUMP_CONCENTRATION" & i & IIf(i = SensorCmdCount, "", ",")
                Next
                strSQL = strSQL & " FROM PORT"
                strSQL = strSQL & " WHERE ID IN (SELECT ID FROM IDS WHERE SERIALNO = ?)"
                ' The new ID has no PORT row yet, so the newest PORT row of any earlier IDS entry
                ' for this serial supplies the values. Only the first row read is used.
                strSQL = strSQL & "  ORDER BY ID DESC"
                Dim rdrL As OleDbDataReader

                rdrL = logOleDB.SelectSql(strSQL, SerialNo)
                If rdrL.Read Then
                    For i = 1 To SensorCmdCount
                        ' Each sensor has three columns in the order date, result, concentration,
                        ' so sensor i starts at (i - 1) * 3; sensor 2 reads columns 3, 4 and 5.
                        ' Result goes to Before and concentration to After. Null dates become the
                        ' initial date and null numbers become zero.
                        LastBump.Read.CalDate(i - 1) = g_ClsStringHandler.DBNull2InitialDate(rdrL.GetValue(0 + (i - 1) * 3))
                        LastBump.Read.Before(i - 1) = g_ClsStringHandler.DBNull2Zero(rdrL.GetValue(1 + (i - 1) * 3))
                        LastBump.Read.After(i - 1) = g_ClsStringHandler.DBNull2Zero(rdrL.GetValue(2 + (i - 1) * 3))
                    Next i
                End If
                rdrL.Close()
            End If

            ' Insert_port must run after the block above, since it writes LastBump into the BUMP
            ' columns.
            Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            m_ID = CInt(newID)

        Catch ex As Exception
            InsertDeviceLog = -1
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Adds the IDS row for this load. NOTE and OPERATOR are carried over from the serial's most
    ''' recent row by LOAD_DATE, so text entered for earlier loads is kept.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date)
        Dim dr As OleDbDataReader
        Dim strSql As String
        Dim sNote As String = "", sOperator As String = ""
        strSql = "SELECT ID, NOTE, OPERATOR"
        strSql += " FROM IDS "
        strSql += " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
        strSql += " ORDER BY LOAD_DATE DESC "
        dr = logOleDB.SelectSql(strSql)
        ' With no earlier row, both stay empty strings; a DBNull field also becomes an empty
        ' string.
        If dr.Read() Then
            If dr.GetValue(1) IsNot DBNull.Value Then
                sNote = CStr(dr.GetValue(1))
            Else
                sNote = ""
            End If
            If dr.GetValue(2) IsNot DBNull.Value Then
                sOperator = CStr(dr.GetValue(2))
            Else
                sOperator = ""
            End If
        End If
        ' The reader is closed before the insert runs on the same connection.
        dr.Close()
        strSql = "INSERT INTO IDS ("
        strSql += "ID, "
        strSql += "TYPE, "
        strSql += "MODEL, "
        strSql += "SERIALNO, "
        strSql += "STATIONID, "
        strSql += "USERID, "
        strSql += "STATION, "
        strSql += "[USER], "
        strSql += "DATE_TIME, "
        strSql += "LOAD_DATE, "
        strSql += "OPERATOR, "
        strSql += "[NOTE], "
        strSql += "TREND_CYCLE, "
        strSql += "ROMNO, "
        strSql += "[SUM],"
        strSql += "CRADLE_ROMNO, "
        strSql += "CRADLE_SUM, "
        strSql += "CRADLE_SERIALNO"
        strSql += ") VALUES ("
        strSql += " " & newID & ""
        strSql += " , " & typ
        strSql += " ," & logOleDB.Val2SqlStr(Model)
        strSql += " ," & logOleDB.Val2SqlStr(SerialNo)
        strSql += " ," & logOleDB.Val2SqlStr(-1)
        strSql += " ," & logOleDB.Val2SqlStr(-1)
        strSql += " ," & logOleDB.Val2SqlStr(Station)
        strSql += " ," & logOleDB.Val2SqlStr(User)
        ' DATE_TIME takes DateTime.Read while LOAD_DATE takes the caller's GetTime, so the two
        ' columns can differ.
        strSql += " ," & logOleDB.Val2SqlStr(DateTime.Read)
        strSql += " ," & logOleDB.Val2SqlStr(GetTime)
        strSql += " ," & logOleDB.Val2SqlStr(sOperator)
        strSql += " ," & logOleDB.Val2SqlStr(sNote)
        strSql += " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
        strSql += " ," & logOleDB.Val2SqlStr(RomNumber.Read)
        strSql += " ," & logOleDB.Val2SqlStr(SUMValue.Read)
        ' The cradle's ROM number, sum value and serial number are stored beside the device's own.
        strSql += " ," & logOleDB.Val2SqlStr(Cradle.RomNumber.Read)
        strSql += " ," & logOleDB.Val2SqlStr(Cradle.SUMValue.Read)
        strSql += " ," & logOleDB.Val2SqlStr(Cradle.SerialNumber.Read)
        strSql += ")"
        logOleDB.ExecuteSql(strSql)
    End Sub

    ''' <summary>
    ''' Builds a single PORT row with 20 columns per sensor, each named with the sensor number as a
    ''' suffix. With SensorCmdCount 4, the row has ID plus 80 sensor columns.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim strSql As String
        Dim i As Integer
        strSql = "INSERT INTO PORT("
        strSql += "ID, "
        For i = 1 To SensorCmdCount
            strSql = strSql & "GASNAME" & i & ","
            strSql = strSql & "SENSOR_TYPE" & i & ","
            strSql = strSql & "POINT" & i & ","
            strSql = strSql & "ZERO_SUPPRESS" & i & ","
            strSql = strSql & "FULL_SCALE" & i & ","
            strSql = strSql & "DIGIT" & i & ","
            strSql = strSql & "UNIT" & i & ","
            strSql = strSql & "WARNING" & i & ","
            strSql = strSql & "ALARM" & i & ","
            strSql = strSql & "STEL" & i & ","
            strSql = strSql & "TWA" & i & ","
            strSql = strSql & "CAL_DATE" & i & ","
            strSql = strSql & "CAL_BEFORE" & i & ","
            strSql = strSql & "CAL_AFTER" & i & ","
            strSql = strSql & "BUMP_DATE" & i & ","
            strSql = strSql & "BUMP_RESULT" & i & ","
            strSql = strSql & "BUMP_CONCENTRATION" & i & ","
            strSql = strSql & "AUTO_CAL" & i & ","
            strSql = strSql & "ZERO_FOLLOWER" & i & ","
            ' Only the last sensor's CHANNEL_MAP omits the trailing comma, which closes the column
            ' list.
            strSql = strSql & "CHANNEL_MAP" & i & IIf(i < SensorCmdCount, ",", "")
        Next
        strSql = strSql & ") VALUES ("
        strSql = strSql & " " & newID & ", "
        For i = 1 To SensorCmdCount
            ' A sensor whose gas name is "---" is written with SENSOR_TYPE -1 and CHANNEL_MAP 0.
            ' Any other sensor gets its read sensor type and a CHANNEL_MAP equal to its number.
            If AllGasData.Read.GasName(i - 1) <> "---" Then
                strSql = strSql & logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(SensorType.Read.Type(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) & ","

                strSql = strSql & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(i) & IIf(i < SensorCmdCount, ",", "")
            Else
                ' This branch must emit the same 20 values in the same order as the column list
                ' and the other branch, or values land in the wrong columns.
                strSql = strSql & logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(-1) & ","
                strSql = strSql & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) & ","

                strSql = strSql & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","

                strSql = strSql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
                strSql = strSql & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
                ' A "---" sensor gets 0 here instead of its number, with the same comma rule as
                ' the column list.
                strSql = strSql & logOleDB.Val2SqlStr(0) & IIf(i < SensorCmdCount, ",", "")
            End If
        Next
        strSql = strSql & ")"
        logOleDB.ExecuteSql(strSql)
    End Sub

End Class
