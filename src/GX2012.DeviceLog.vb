' Prepares a GX2012 for log download and writes the downloaded data to the log database.
' Prepare_read sets the download status and cradle LEDs, then reads the station, user and serial
' identifiers. It uses getLastLoadDate to decide whether logs are due, and calls PreInserDeviceLog
' so the serial has an IDS row and an ID. InsertDeviceLog later writes one snapshot on the
' caller's connection in a fixed order: the IDS row first, then PORT and the remaining tables. The
' shared state includes g_deviceID, intTmp, datetimeTmp and LastBump, which InsertDeviceLog may
' refill before Insert_port reads it.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class GX2012
	Inherits BaseDevice
	
	
	''' <summary>
	''' Runs before a log read. Each failed device or cradle call only logs Message573 with the
	''' cradle address, and the sequence always continues to the end.
	''' </summary>
	Friend Overrides Sub Prepare_read()
		
		Dim ErrorMessage As String
		Dim lngReturnValue As Integer
		Dim intLoadLogs As Short
		Dim dtLastDownload As Date
		
		
		'UPGRADE_WARNING: Couldn't resolve default property of object Status. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6DA8A074-2A6A-4AE0-8C8E-77E526116A37"'
		Status = EnumStatus.Download
		'UPGRADE_WARNING: Couldn't resolve default property of object Status. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6DA8A074-2A6A-4AE0-8C8E-77E526116A37"'
		Status = EnumStatus.Download
		g_MainForm.RefreshDeviceList()
		g_MainForm.RefreshDeviceList()
		'*********************************************************
		lngReturnValue = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
		' A nonzero return means the LED write failed; the failure is logged but does not stop the
		' download.
		If lngReturnValue <> 0 Then
			ErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(Cradle.Address)), "", "")
			g_MainForm.WriteLogList(1, ErrorMessage)
		End If
		lngReturnValue = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
		If lngReturnValue <> 0 Then
			ErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(Cradle.Address)), "", "")
			g_MainForm.WriteLogList(1, ErrorMessage)
		End If
		
		'*********************************************************
		lngReturnValue = StationIDRead(True)
		' StationIDRead and UserIDRead fill Station and User, which getLastLoadDate and
		' PreInserDeviceLog use further down.
		If lngReturnValue <> 0 Then
			ErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(Cradle.Address)), "", "")
			g_MainForm.WriteLogList(1, ErrorMessage)
		End If
		lngReturnValue = UserIDRead(True)
		If lngReturnValue <> 0 Then
			ErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(Cradle.Address)), "", "")
			g_MainForm.WriteLogList(1, ErrorMessage)
		End If
		lngReturnValue = ManufactureNumberRead()
		If lngReturnValue <> 0 Then
			ErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(Cradle.Address)), "", "")
			g_MainForm.WriteLogList(1, ErrorMessage)
		Else
			' datetimeTmp is stamped only when the manufacture number was read without error.
			datetimeTmp = Now
		End If
		
		' The result is 1 when a download is due and 2 otherwise. For example, with
		' DownLoadInterval 7 and a last download 10 days ago, last+7 is 3 days in the past, so the
		' result is 1. With no prior download, the minimum date also gives 1.
		If g_Setting.MustReadLogs Then
			dtLastDownload = getLastLoadDate(SerialNo, Station, User)
			If dtLastDownload.AddDays(g_Setting.DownLoadInterval) < Now Then
				intLoadLogs = 1
			Else
				intLoadLogs = 2
			End If
		Else
			' When MustReadLogs is off, the result is always 2, whatever the history.
			intLoadLogs = 2
		End If
		' The decision is kept in intTmp so later steps of the download can read it.
		intTmp = intLoadLogs
		
		'-----------------------------------------------------------
		lngReturnValue = PreInserDeviceLog(Me)
		' A nonzero result (-10 on a database error) is only written to the debug output and does
		' not change the flow.
		If lngReturnValue <> 0 Then
			Debug.WriteLine("???")
		End If
		'-----------------------------------------------------------
		'UPGRADE_WARNING: Couldn't resolve default property of object Cradle.CradleStatus. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6DA8A074-2A6A-4AE0-8C8E-77E526116A37"'
		Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
		' Clearing the error count together with STS_NORMAL marks the cradle as healthy before the
		' list is redrawn.
		Cradle.CradleErrorCount = 0
		g_MainForm.RefreshDeviceList()
		
		' Message068 is filled with the trimmed serial number and the cradle's comm port.
		ErrorMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), Cradle.CommPort, "")
		
		g_MainForm.WriteLogList(1, ErrorMessage)
		
	End Sub
	
	''' <summary>
	''' Returns the latest LAST value in LOG_HEAD for this serial, station and user triple. It
	''' returns the time-only literal, which is the minimum date, when no rows match or when the
	''' query throws.
	''' </summary>
	Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
		Dim strMessage As String
		Dim strSQL As String
		'-------------------------------------------------
		Dim oleDB As OleDbCon = Nothing
		
		' The default is set before the Try, so an exception in the query still returns the
		' minimum date.
		getLastLoadDate = #12:00:00 AM#
		Try
			oleDB = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
			strSQL = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
			strSQL = strSQL & " FROM LOG_HEAD"
			strSQL = strSQL & " WHERE SERIALNO = " & oleDB.Val2SqlStr(SerialNo)
			strSQL = strSQL & " AND STATIONID = " & oleDB.Val2SqlStr(StationID)
			strSQL = strSQL & " AND USERID = " & oleDB.Val2SqlStr(UserID)
			Dim v As Object
			v = oleDB.SelectSqlScalar(strSQL)
			' MAX over zero matching rows yields NULL rather than no row, so DBNull is the "never
			' downloaded" case.
			If v Is DBNull.Value Then
				getLastLoadDate = #12:00:00 AM#
			Else
				getLastLoadDate = CType(v, Date)
			End If
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
			strMessage = g_ClsAppMessage.GetMessage("Message000")
			g_MainForm.WriteLogList(1, strMessage)
		Finally
			' The connection is closed on both success and failure paths.
			If Not oleDB Is Nothing Then
				oleDB.Disconnect()
				oleDB = Nothing
			End If
		End Try
		
	End Function
	
	''' <summary>
	''' Makes sure IDS has a row for dev.SerialNo, creating matching SETUP2012 and FACTORY2012 rows
	''' in one transaction. It returns 0 (the default) on success and when a ThreadAbortException is
	''' caught, and -10 on any other exception.
	''' </summary>
	Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
		Dim strMessage As String
		'-------------------------------------------------
		Dim oleDB As OleDbCon = Nothing
		Dim sql As String
		
		Try
			oleDB = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
			
			oleDB.BeginTrans()
			Try
				Dim deviceID As Integer
				deviceID = g_deviceID
				' The counter advances before the existence check, so every call consumes one
				' number even when no row is inserted.
				g_deviceID = g_deviceID + 1
				sql = "SELECT COUNT(*) AS NEW_ONE"
				sql = sql & " FROM IDS WHERE SERIALNO = " & oleDB.Val2SqlStr(dev.SerialNo)
				
				' A count of zero means this serial has never been stored, so the three rows must
				' be created.
				If oleDB.SelectSqlScalar(sql) = 0 Then
					'新資料
					sql = "INSERT INTO IDS"
					sql = sql & " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
					sql = sql & " VALUES ("
					sql = sql & " " & deviceID & ""
					' A new row gets TYPE -1 and, below, STATIONID and USERID -1, while the
					' readable Station and User fill STATION and [USER].
					sql = sql & " ,-1 "
					sql = sql & " ," & oleDB.Val2SqlStr(dev.Model)
					sql = sql & " ," & oleDB.Val2SqlStr(dev.SerialNo)
					sql = sql & " ," & oleDB.Val2SqlStr(-1)
					sql = sql & " ," & oleDB.Val2SqlStr(-1)
					sql = sql & " ," & oleDB.Val2SqlStr(dev.Station)
					sql = sql & " ," & oleDB.Val2SqlStr(dev.User)
					sql = sql & " ," & oleDB.Val2SqlStr(Now)
					sql = sql & " ," & oleDB.Val2SqlStr(Now)
					sql = sql & ")"
					oleDB.ExecuteSql(sql)
					sql = "INSERT INTO SETUP2012 (ID) VALUES (" & deviceID & ")"
					oleDB.ExecuteSql(sql)
					sql = "INSERT INTO FACTORY2012 (ID) VALUES (" & deviceID & ")"
					oleDB.ExecuteSql(sql)
				End If
				oleDB.CommitTrans()
				' dev.ID receives the number taken from g_deviceID, whether or not an insert ran.
				dev.ID = deviceID
			Finally
				If Not oleDB Is Nothing Then
					oleDB.Disconnect()
					oleDB = Nothing
				End If
			End Try
		Catch ex As Threading.ThreadAbortException
			
		Catch ex As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
			strMessage = g_ClsAppMessage.GetMessage("Message000")
			g_MainForm.WriteLogList(1, strMessage)
			PreInserDeviceLog = -10
		End Try
	End Function
	
	''' <summary>
	''' Writes a full log snapshot under newID on the caller's connection. It returns 0 on success
	''' and -1 if any step throws; m_ID is updated only when every step completes.
	''' </summary>
	Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date) As Integer
		
		Dim sql As String
		Dim intcount As Integer
		Dim rs As OleDb.OleDbDataReader
		
		
		InsertDeviceLog = 0
		
		Try
			'-------------------------------------------------
			
			Insert_ids(typ, newID, logOleDB, GetTime)
			
			' When BumpFunc reads 0, the last bump values are taken from this serial's first PORT
			' row in descending ID order. This must run before Insert_port, which writes LastBump into
			' the new row.
			If BumpFunc.Read = 0 Then
				' Builds three columns per sensor. For example, with SensorCmdCount 2 it selects
				' BUMP_DATE1, BUMP_RESULT1, BUMP_CONCENTRATION1, BUMP_DATE2, BUMP_RESULT2 and
				' BUMP_CONCENTRATION2, with no trailing comma.
				sql = "SELECT "
				For intcount = 1 To SensorCmdCount
					sql = sql & "BUMP_DATE" & intcount & ","
					sql = sql & "BUMP_RESULT" & intcount & ","
					sql = sql & "BUMP_CONCENTRATION" & intcount & IIf(intcount = SensorCmdCount, "", ",")
				Next intcount
				sql = sql & " FROM PORT"
				sql = sql & " WHERE ID IN (SELECT ID FROM IDS WHERE SERIALNO = ?)"
				sql = sql & "  ORDER BY ID DESC"
				' The ? placeholder is bound to SerialNo. The new PORT row is not written yet, so
				' the highest ID found is the previous snapshot.
				rs = logOleDB.SelectSql(sql, SerialNo)
				If rs.Read Then
					For intcount = 1 To SensorCmdCount
						' Each sensor owns a block of three columns starting at (n-1)*3, so sensor
						' 2 reads indexes 3, 4 and 5. DBNull values become the initial date or
						' zero.
						LastBump.Read.CalDate(intcount - 1) = g_ClsStringHandler.DBNull2InitialDate(rs.GetValue(0 + (intcount - 1) * 3))
						LastBump.Read.Before(intcount - 1) = g_ClsStringHandler.DBNull2Zero(rs.GetValue(1 + (intcount - 1) * 3))
						LastBump.Read.After(intcount - 1) = g_ClsStringHandler.DBNull2Zero(rs.GetValue(2 + (intcount - 1) * 3))
					Next intcount
					
				End If
				rs.Close()
			End If
			
			' Insert_port now writes LastBump, whether freshly read from the device or copied from
			' the previous PORT row.
			Insert_port(newID, logOleDB)
			
			InsertLastCalHist(logOleDB)
			
			Insert_setup(newID, logOleDB)
			Insert_factory(newID, logOleDB)
			Insert_other(newID, logOleDB)
			
			Insert_internal(newID, logOleDB)
			
			Insert_table_data(newID, logOleDB)
			
			m_ID = newID
			
		Catch ex As Exception
			InsertDeviceLog = -1
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
		End Try
	End Function
	
	''' <summary>
	''' Inserts the IDS header row for newID. OPERATOR and NOTE are copied from the serial's most
	''' recent row by LOAD_DATE, so user annotations carry over; both are empty when no earlier row
	''' exists or a value is NULL.
	''' </summary>
	Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date)
		
		Dim sql As String
		Dim note As String
		Dim operators As String
		
		
		note = ""
		operators = ""
		sql = "SELECT ID, NOTE, OPERATOR"
		sql = sql & " FROM IDS "
		sql = sql & " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
		sql = sql & " ORDER BY LOAD_DATE DESC "
		Dim rsDB As OleDb.OleDbDataReader
		rsDB = logOleDB.SelectSql(sql)
		' Only the first row of the descending LOAD_DATE order is used.
		If rsDB.Read() Then
			If rsDB.GetValue(1) IsNot DBNull.Value Then
				note = CStr(rsDB.GetValue(1))
			Else
				note = ""
			End If
			If rsDB.GetValue(2) IsNot DBNull.Value Then
				operators = CStr(rsDB.GetValue(2))
			Else
				operators = ""
			End If
		End If
		rsDB.Close()
		sql = "INSERT INTO IDS ("
		sql = sql & "ID, "
		sql = sql & "TYPE, "
		sql = sql & "MODEL, "
		sql = sql & "SERIALNO, "
		sql = sql & "STATIONID, "
		sql = sql & "USERID, "
		sql = sql & "STATION, "
		sql = sql & "[USER], "
		sql = sql & "DATE_TIME, "
		sql = sql & "LOAD_DATE, "
		sql = sql & "OPERATOR, "
		sql = sql & "[NOTE], "
		sql = sql & "TREND_CYCLE, "
		sql = sql & "ROMNO, "
		sql = sql & "[SUM],"
		sql = sql & "CRADLE_ROMNO, "
		sql = sql & "CRADLE_SUM, "
		sql = sql & "CRADLE_SERIALNO"
		sql = sql & ") VALUES ("
		sql = sql & " " & newID & ""
		' newID and typ are written directly into the SQL; the other values go through Val2SqlStr.
		sql = sql & " , " & typ
		sql = sql & " ," & logOleDB.Val2SqlStr(Model)
		sql = sql & " ," & logOleDB.Val2SqlStr(SerialNo)
		sql = sql & " ," & logOleDB.Val2SqlStr(-1)
		sql = sql & " ," & logOleDB.Val2SqlStr(-1)
		sql = sql & " ," & logOleDB.Val2SqlStr(Station)
		sql = sql & " ," & logOleDB.Val2SqlStr(User)
		' DATE_TIME comes from the device clock, while LOAD_DATE is the GetTime passed in by the
		' caller; both are formatted with LocaleDateFormat.
		sql = sql & " ," & logOleDB.Val2SqlStr(Format(DateTime.Read, LocaleDateFormat))
		sql = sql & " ," & logOleDB.Val2SqlStr(Format(GetTime, LocaleDateFormat))
		sql = sql & " ," & logOleDB.Val2SqlStr(operators)
		sql = sql & " ," & logOleDB.Val2SqlStr(note)
		sql = sql & " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
		sql = sql & " ," & logOleDB.Val2SqlStr(RomNumber.Read)
		sql = sql & " ," & logOleDB.Val2SqlStr(SUMValue.Read)
		' The cradle's ROM number, SUM value and serial are stored with the device's, so the
		' header records which cradle did the download.
		sql = sql & " ," & logOleDB.Val2SqlStr(Cradle.RomNumber.Read)
		sql = sql & " ," & logOleDB.Val2SqlStr(Cradle.SUMValue.Read)
		sql = sql & " ," & logOleDB.Val2SqlStr(Cradle.SerialNumber.Read)
		' Version Info
		sql = sql & ")"
		logOleDB.ExecuteSql(sql)
	End Sub
	
	''' <summary>
	''' Inserts one PORT row holding 20 columns per sensor after ID. For example, SensorCmdCount 4
	''' gives 81 columns, and the value loop must emit values in the same order.
	''' </summary>
	Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
		
		
		Dim sql As String
		Dim intcount As Integer
		
		sql = "INSERT INTO PORT("
		sql = sql & "ID, "
		For intcount = 1 To SensorCmdCount
			sql = sql & "GASNAME" & intcount & ","
			sql = sql & "SENSOR_TYPE" & intcount & ","
			sql = sql & "POINT" & intcount & ","
			sql = sql & "ZERO_SUPPRESS" & intcount & ","
			sql = sql & "FULL_SCALE" & intcount & ","
			sql = sql & "DIGIT" & intcount & ","
			sql = sql & "UNIT" & intcount & ","
			sql = sql & "WARNING" & intcount & ","
			sql = sql & "ALARM" & intcount & ","
			sql = sql & "STEL" & intcount & ","
			sql = sql & "TWA" & intcount & ","
			sql = sql & "CAL_DATE" & intcount & ","
			sql = sql & "CAL_BEFORE" & intcount & ","
			sql = sql & "CAL_AFTER" & intcount & ","
			sql = sql & "BUMP_DATE" & intcount & ","
			sql = sql & "BUMP_RESULT" & intcount & ","
			sql = sql & "BUMP_CONCENTRATION" & intcount & ","
			sql = sql & "AUTO_CAL" & intcount & ","
			sql = sql & "ZERO_FOLLOWER" & intcount & ","
			' IIf leaves out the comma after the last sensor's final column so the list closes
			' cleanly.
			sql = sql & "CHANNEL_MAP" & intcount & IIf(intcount < SensorCmdCount, ",", "")
		Next intcount
		sql = sql & ") VALUES ("
		sql = sql & " " & newID & ", "
		For intcount = 1 To SensorCmdCount
			' A gas name of "---" marks an empty slot. That slot stores SENSOR_TYPE -1 and
			' CHANNEL_MAP 0, while a used slot stores its real type and its 1-based sensor number
			' as CHANNEL_MAP.
			If AllGasData.Read.GasName(intcount - 1) <> "---" Then   '暫定
				sql = sql & logOleDB.Val2SqlStr(AllGasData.Read.GasName(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(SensorType.Read.Type(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(Point.Read.Point(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(ZeroSuppress.Data(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(AllGasData.Read.Digit(intcount - 1)) & ","
				' The unit is stored as the code string from StrUnitCode, not as the raw unit
				' value.
				sql = sql & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(intcount - 1))) & ","
				sql = sql & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(Format(LastCalibration.Read.CalDate(intcount - 1), LocaleDateFormat)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastCalibration.Read.After(intcount - 1)) & ","
				' The bump columns may hold values copied from the previous snapshot when BumpFunc
				' read 0.
				sql = sql & logOleDB.Val2SqlStr(Format(LastBump.Read.CalDate(intcount - 1), LocaleDateFormat)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastBump.Read.Before(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastBump.Read.After(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(intcount) & IIf(intcount < SensorCmdCount, ",", "")
			Else
				sql = sql & logOleDB.Val2SqlStr(AllGasData.Read.GasName(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(-1) & ","
				sql = sql & logOleDB.Val2SqlStr(Point.Read.Point(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(ZeroSuppress.Data(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(AllGasData.Read.Digit(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(intcount - 1))) & ","
				sql = sql & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(Format(LastCalibration.Read.CalDate(intcount - 1), LocaleDateFormat)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastCalibration.Read.After(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(Format(LastBump.Read.CalDate(intcount - 1), LocaleDateFormat)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastBump.Read.Before(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(LastBump.Read.After(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(intcount - 1)) & ","
				sql = sql & logOleDB.Val2SqlStr(0) & IIf(intcount < SensorCmdCount, ",", "")
			End If
		Next intcount
		sql = sql & ")"
		logOleDB.ExecuteSql(sql)
	End Sub
End Class
