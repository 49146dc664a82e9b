Option Strict Off
Option Explicit On

Imports System.IO

Imports DockingBase
Imports DockingE2.BaseCommunication
Imports DockingE2.General

Partial Public Class CX2
	Inherits DockingE2.BaseDevice

    ''' <summary>
    ''' Writes an interval header into Log_Head plus one Interval_Event row per event, unless
    ''' CheckDuplicate finds a matching header. It returns that header's SEQNO when one exists.
    ''' After a fresh insert the result stays at CheckDuplicate's -1, so callers cannot read the new
    ''' SeqNo from the return value.
    ''' </summary>
    Private Function InsertInterval(ByVal logOleDB As OleDbCon) As Long
        InsertInterval = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval)
        ' A negative result means no match, because CheckDuplicate yields -1 only in that case and
        ' otherwise returns the stored SEQNO.
        If InsertInterval < 0 Then
            Dim curSerial As Long, eventSerial As Long, m_File As Integer
            ' The trend folder is touched only for named logs; an empty Names goes straight to the
            ' database work.
            If GasBase.Names <> "" Then
                Dim dataFileLocation As String
                ' The path has the shape <main file name of DataLocation>_Trend\<trimmed
                ' serial>\<folder>\<name>.Dat. The same prefix is rebuilt on the next two lines
                ' and again in InsertAlarmTrend, so a layout change must be made in every copy.
                dataFileLocation = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                ' CreateDirectory runs only when the folder is missing, so the file opened below
                ' always has an existing parent directory.
                If Not Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                    Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                End If

                ' FreeFile supplies an unused VB file number for the FileOpen/FileClose pair that
                ' follows.
                m_File = FreeFile()
                FileOpen(m_File, dataFileLocation, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)
                FileClose(m_File)
            End If
            Dim mySql As String
            ' The next header key is MAX(SEQNO)+1 over the whole table; for example, existing keys
            ' up to 41 give 42.
            mySql = "SELECT MAX(SEQNO)+1"
            mySql = mySql & " FROM Log_Head"
            Dim objData As Object
            objData = logOleDB.SelectSqlScalar(mySql)
            ' On an empty Log_Head, MAX returns NULL, which arrives as DBNull, so numbering starts
            ' at 1.
            If objData Is DBNull.Value Then
                curSerial = 1
            Else
                curSerial = CLng(objData)
            End If

            ' The column list names only Gas1 and Gas2 fields, twenty per gas. The sensor loop
            ' appends twenty values per sensor, so the column and value counts agree only when
            ' SensorCount is 2.
            mySql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak," _
             & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit," _
             & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio," _
             & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit," _
             & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit," _
             & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio," _
             & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit" _
             & ") Values ("
            mySql = mySql & curSerial & ","
            ' An empty name is stored as a single space. Single quotes are doubled so the value
            ' stays inside its SQL string literal.
            mySql = mySql & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates are wrapped in # delimiters and formatted with LocaleDateFormat.
            ' CheckDuplicate formats the same Dates the same way, and its date match depends on
            ' both using one format.
            mySql = mySql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            mySql = mySql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            mySql = mySql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            mySql = mySql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            mySql = mySql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' Types is the interval enum when Sampling is 0 and the literal 9 otherwise.
            ' CheckDuplicate applies the identical rule, and the two must stay in step or an
            ' existing header goes unrecognised and a second copy is inserted.
            If GasBase.Sampling = 0 Then
                mySql = mySql & CStr(HeaderTypeEnums.enumHeadInterval) & ","
            Else
                mySql = mySql & 9 & ","
            End If
            mySql = mySql & "'" & Model & "',"
            mySql = mySql & RomNumber.Read & ","
            mySql = mySql & GasBase.Interval & ","
            mySql = mySql & GasBase.Sampling & ","
            mySql = mySql & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            mySql = mySql & GasBase.Dcount & ","
            mySql = mySql & GasBase.LunchBreak & ","
            Dim nG As Integer
            ' For each gas, the values follow the column order: name, full scale, digit, enable,
            ' points, unit, Max/Avr/Min, their dates, Warning, Alarm, Stel, Twa, Ratio and the
            ' four IR_Hi fields.
            For nG = 0 To SensorCount - 1
                mySql = mySql & "'" & IIf(Len(GasLists(nG).Names) > 0, Replace(GasLists(nG).Names, "'", "''"), " ") & "',"
                mySql = mySql & "'" & GasLists(nG).FullScale & "',"
                mySql = mySql & "'" & GasLists(nG).Digit & "',"
                ' Enabled is written as the bare literal True or False, not as a quoted string.
                mySql = mySql & IIf(GasLists(nG).Enabled, "True", "False") & ","
                ' The opening quote for the Units value is appended here and closed on the next
                ' line.
                mySql = mySql & GasLists(nG).Points & ",'"
                mySql = mySql & IIf(Len(GasLists(nG).Units) > 0, Replace(GasLists(nG).Units, "'", "''"), " ") & "',"
                mySql = mySql & "'" & GasLists(nG).Max & "','" & GasLists(nG).Avr & "',"
                mySql = mySql & "'" & GasLists(nG).Min & "',"
                mySql = mySql & "#" & Format(GasLists(nG).MaxDate, LocaleDateFormat) & "#,"
                mySql = mySql & "#" & Format(GasLists(nG).MinDate, LocaleDateFormat) & "#,"
                mySql = mySql & "'" & GasLists(nG).Warning & "',"
                mySql = mySql & "'" & GasLists(nG).Alarm & "',"
                mySql = mySql & "'" & GasLists(nG).Stel & "',"
                mySql = mySql & "'" & GasLists(nG).Twa & "',"
                mySql = mySql & GasLists(nG).Ratio & ","
                mySql = mySql & GasLists(nG).IR_Hi_FullScale & ","
                mySql = mySql & GasLists(nG).IR_Hi_Chg & ","
                mySql = mySql & GasLists(nG).IR_Hi_Point & ","
                mySql = mySql & "'" & Replace(GasLists(nG).IR_Hi_Unit, "'", "''") & "'"
                ' Only the last sensor closes the VALUES list with ");"; each earlier sensor ends
                ' with a comma ahead of the next gas's values.
                mySql = mySql & IIf(nG = SensorCount - 1, ");", ",")
            Next nG
            ' The header is written before its events, and its curSerial becomes the RelNo of
            ' every event row below.
            logOleDB.ExecuteSql(mySql)
            ' Event keys are numbered independently of header keys, with the same MAX+1 rule and
            ' the same empty-table-gives-1 rule.
            mySql = "SELECT MAX(SEQNO)+1"
            mySql = mySql & " FROM INTERVAL_EVENT"
            objData = logOleDB.SelectSqlScalar(mySql)
            If objData Is DBNull.Value Then
                eventSerial = 1
            Else
                eventSerial = CLng(objData)
            End If
            ' With mEventCount at 0, only the header is inserted.
            For nG = 0 To (mEventCount - 1)
                mySql = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
                mySql = mySql & "Gas1Event,Gas2Event,COMMONDATA) Values ("
                ' RelNo ties each event to its header. For example, with curSerial 42 and a
                ' starting eventSerial of 100, three events get SeqNo 100, 101 and 102, all with
                ' RelNo 42.
                mySql = mySql & eventSerial & "," & curSerial & ","
                mySql = mySql & "#" & Format(GasEvents(nG).Dates, LocaleDateFormat) & "#,"
                mySql = mySql & "#" & Format(GasEvents(nG).BaseDate, LocaleDateFormat) & "#,"
                mySql = mySql & GasEvents(nG).Gas1Event & ","
                mySql = mySql & GasEvents(nG).Gas2Event & ","
                ' CommonData is the only event field quoted and escaped; Gas1Event and Gas2Event
                ' are appended unquoted.
                mySql = mySql & "'" & Replace(GasEvents(nG).CommonData, "'", "''") & "');"
                logOleDB.ExecuteSql(mySql)
                eventSerial = eventSerial + 1
            Next nG

        End If
    End Function

    ''' <summary>
    ''' Looks for an existing Log_Head row for the same serial, user and station, narrowed by type.
    ''' Returns the first matching SEQNO, or -1 when no row matches.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        CheckDuplicate = 0
        Dim mySql As String
        Dim LogHead As OleDb.OleDbDataReader
        ' SerialNo, UserID and StationID pass through the same ChkNulls/ChkNullsQuotes calls and
        ' lengths the inserts use, so the WHERE clause compares values in the form they were
        ' stored.
        mySql = "Select SEQNO From Log_Head Where " _
         & " SerialNo='" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "'" _
         & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'" _
         & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"
        Select Case typ
            ' These empty cases add no filter. For them, and for any type not listed, every header
            ' with the same serial, user and station counts as a match, whatever its type or date.
            Case HeaderTypeEnums.enumHeadBatteryDischarge, HeaderTypeEnums.enumHeadMemoryFull_OverOneYear
            Case HeaderTypeEnums.enumHeadInterval
                ' Interval headers also match on the exact start date, so one instrument can hold
                ' many, one per start time.
                mySql = mySql & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If GasBase.Sampling = 0 Then
                    mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadInterval & ";"
                Else
                    mySql = mySql & " And Types=" & 9 & ";"
                End If
            Case HeaderTypeEnums.enumHeadAlarm
                mySql = mySql & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadAlarm & ";"
            Case HeaderTypeEnums.enumHeadCalibration
                ' Calibration and memory-state headers match on type only, so an earlier header of
                ' the same type counts as a match regardless of its date.
                mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadCalibration & ";"
            Case HeaderTypeEnums.enumHeadCalibrationNeeded
                mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadCalibrationNeeded & ";"
            Case HeaderTypeEnums.enumHeadMemoryActivate
                mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadMemoryActivate & ";"
            Case HeaderTypeEnums.enumHeadMemoryPending
                mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadMemoryPending & ";"
            Case HeaderTypeEnums.enumHeadMemoryReady
                mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadMemoryReady & ";"
            Case HeaderTypeEnums.enumHeadInitial
                ' Initial headers, like interval and alarm headers, are keyed by start date as
                ' well as type.
                mySql = mySql & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                mySql = mySql & " And Types=" & HeaderTypeEnums.enumHeadInitial & ";"
            Case HeaderTypeEnums.enumHeadBumpCheck, HeaderTypeEnums.enumHeadSensorResponse
            Case HeaderTypeEnums.enumHeadMemoryAutoStopped, HeaderTypeEnums.enumHeadMemoryMaunalStopped
        End Select

        ' Only the first row is read. With no ORDER BY, which SEQNO comes back when several rows
        ' match depends on the row order the provider returns.
        LogHead = logOleDB.SelectSql(mySql)
        If LogHead.Read() Then
            CheckDuplicate = CLng(LogHead.GetValue(0))
        Else
            CheckDuplicate = -1
        End If

        ' The reader is closed on both the found and the not-found path.
        LogHead.Close()

    End Function

    ''' <summary>
    ''' Creates an alarm header in Log_Head, unless CheckDuplicate finds a matching alarm header.
    ''' For named logs it also writes a trend .Dat file pre-filled with idle values. Like
    ''' InsertInterval, it returns the existing SEQNO or -1 after inserting, and it writes no
    ''' Interval_Event rows.
    ''' </summary>
    Private Function InsertAlarmTrend(ByVal logOleDB As OleDbCon) As Long
        InsertAlarmTrend = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm)
        If InsertAlarmTrend < 0 Then
            Dim curSerial As Long, m_File As Integer
            If GasBase.Names <> "" Then
                Dim dataFileLocation As String
                dataFileLocation = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                If Not Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                    Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                End If

                m_File = FreeFile()
                ' The file is opened for binary write here, unlike the read-only open in
                ' InsertInterval.
                FileOpen(m_File, dataFileLocation, OpenMode.Binary, OpenAccess.Write, OpenShare.Default, -1)
                Dim AlarmValue As Single, nTime As Integer
                ' Every sample written is SENSOR_IDLE, so the file holds placeholder values with
                ' real timestamps.
                AlarmValue = SENSOR_IDLE
                Dim ST As Integer, tempDate As Date, nI As Integer
                Try
                    ' ST starts at minus half the record count, which centres the timestamps on
                    ' GasBase.Dates. For example, with LG_ALARM_RECORD 4 and Interval 10, ST runs
                    ' -2 to 1, giving Dates-20s, -10s, +0s and +10s.
                    ST = CInt(-1 * (LG_ALARM_RECORD / 2))
                    For nTime = 1 To LG_ALARM_RECORD
                        ' DateAdd with "s" treats Interval as a number of seconds.
                        tempDate = DateAdd("s", ST * GasBase.Interval, GasBase.Dates)
                        ' Each record calls PutData six times, passing the record number, file
                        ' number, index 1 to 6, the idle value and the record's timestamp.
                        For nI = 1 To 6
                            Call PutData(nTime, m_File, nI, AlarmValue, tempDate)
                        Next
                        ST = ST + 1
                    Next
                Finally
                    ' Finally closes the file even if PutData or DateAdd throws, so the file
                    ' number is released before the exception propagates.
                    FileClose(m_File)
                End Try

            End If
            Dim mySql As String
            mySql = "SELECT MAX(SEQNO)+1"
            mySql = mySql & " FROM Log_Head"
            Dim objData As Object
            objData = logOleDB.SelectSqlScalar(mySql)
            If objData Is DBNull.Value Then
                curSerial = 1
            Else
                curSerial = CLng(objData)
            End If

            mySql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            mySql = mySql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            mySql = mySql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            mySql = mySql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            mySql = mySql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            mySql = mySql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            mySql = mySql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit"
            mySql = mySql & ") Values ("
            mySql = mySql & curSerial & ","
            mySql = mySql & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            mySql = mySql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            ' Last is stamped with the current time, not GasBase.Last as in the interval header.
            mySql = mySql & "#" & Format(Now, LocaleDateFormat) & "#,"
            mySql = mySql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            mySql = mySql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            mySql = mySql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' Types is always the alarm enum here, with no Sampling check, which matches the alarm
            ' branch of CheckDuplicate.
            mySql = mySql & HeaderTypeEnums.enumHeadAlarm & ","
            mySql = mySql & "'" & Model & "',"
            mySql = mySql & RomNumber.Read & ","
            mySql = mySql & GasBase.Interval & ","
            mySql = mySql & GasBase.Sampling & ","
            mySql = mySql & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            mySql = mySql & GasBase.Dcount & ","
            mySql = mySql & GasBase.LunchBreak & ","
            ' The six LEL/ppm/vol low and high columns appear only in alarm headers, right after
            ' LunchBreak in both the column list and the values.
            mySql = mySql & GasBase.LEL_lo & ","
            mySql = mySql & GasBase.LEL_hi & ","
            mySql = mySql & GasBase.ppm_lo & ","
            mySql = mySql & GasBase.ppm_hi & ","
            mySql = mySql & GasBase.vol_lo & ","
            mySql = mySql & GasBase.vol_hi & ","
            Dim nG As Integer
            ' The per-sensor layout is the same as in InsertInterval, so the two-sensor column
            ' count applies here too.
            For nG = 0 To SensorCount - 1
                mySql = mySql & "'" & IIf(Len(GasLists(nG).Names) > 0, Replace(GasLists(nG).Names, "'", "''"), " ") & "',"
                mySql = mySql & "'" & GasLists(nG).FullScale & "',"
                mySql = mySql & "'" & GasLists(nG).Digit & "',"
                mySql = mySql & IIf(GasLists(nG).Enabled, "True", "False") & ","
                mySql = mySql & GasLists(nG).Points & ",'"
                mySql = mySql & IIf(Len(GasLists(nG).Units) > 0, Replace(GasLists(nG).Units, "'", "''"), " ") & "',"
                mySql = mySql & "'" & GasLists(nG).Max & "','" & GasLists(nG).Avr & "',"
                mySql = mySql & "'" & GasLists(nG).Min & "',"
                mySql = mySql & "#" & Format(GasLists(nG).MaxDate, LocaleDateFormat) & "#,"
                mySql = mySql & "#" & Format(GasLists(nG).MinDate, LocaleDateFormat) & "#,"
                mySql = mySql & "'" & GasLists(nG).Warning & "',"
                mySql = mySql & "'" & GasLists(nG).Alarm & "',"
                mySql = mySql & "'" & GasLists(nG).Stel & "',"
                mySql = mySql & "'" & GasLists(nG).Twa & "',"
                mySql = mySql & GasLists(nG).Ratio & ","
                mySql = mySql & GasLists(nG).IR_Hi_FullScale & ","
                mySql = mySql & GasLists(nG).IR_Hi_Chg & ","
                mySql = mySql & GasLists(nG).IR_Hi_Point & ","
                mySql = mySql & "'" & Replace(GasLists(nG).IR_Hi_Unit, "'", "''") & "'"
                mySql = mySql & IIf(nG = SensorCount - 1, ");", ",")
            Next nG
            logOleDB.ExecuteSql(mySql)

        End If
    End Function

    ''' <summary>
    ''' Decodes one two-byte event record from vData, starting at st, into the next GasDatas slot.
    ''' st is ByRef and advances past each byte consumed, so a caller walking a packet resumes at
    ''' the following record.
    ''' </summary>
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            ' The gas number is the raw byte minus 112; for example, byte 113 gives 1.
            GasDatas(mDataCount).GasNo = vData(st) - 112
            st = st + 1

            ' The byte is passed to CheckToEventValue as its decimal text; for example, 5 becomes
            ' "5".
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CStr(vData(st)))
            st = st + 1

            ' Each event takes the log's start date rather than a time of its own.
            GasDatas(mDataCount).Dates = GasBase.Dates

            ' mDataCount advances only after all fields are set, so it counts completed slots.
            mDataCount = mDataCount + 1
            Return True
        Catch ex As Exception
            ' Any exception, such as an index past the end of vData or GasDatas, returns False
            ' without incrementing mDataCount. If the second byte read fails, st has already moved
            ' one byte.
            Return False
        End Try

    End Function

End Class
