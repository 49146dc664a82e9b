Imports DockingE2.General
Imports System.IO

Partial Public Class GX2009
    Inherits BaseDevice

#Region "Book Keeping files"
  
#End Region

#Region "Global Variable"

#End Region

#Region "Constants"
#End Region


    ''' <summary>
    ''' Returns the SEQNO of the first Log_Head row that matches this device's serial number, user
    ''' and station, or -1 when no row matches, so callers treat a negative result as "not yet
    ''' stored". The Select narrows the match further by type. Peak adds Dates and a Types value
    ''' chosen by Sampling: 0 gives enumHeadPeak and anything else gives enumHeadIntPeak. Alarm and
    ''' Online add Dates and their own Types. Event, IntTwa, Twa, IntEvent and Calibration add only
    ''' Types. Instant, Normal, Unknown and IntPeak add nothing, so they match on serial, user and
    ''' station alone.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long

        Dim duplicateCount As Long, SqlStrs As String
        Dim myDR As OleDb.OleDbDataReader

        duplicateCount = 0
        SqlStrs = "Select SEQNO From Log_Head Where "
        SqlStrs = SqlStrs & " SerialNo='" & g_ClsOther.ChkNulls(GasBase.SerialNo, SQLNull.chkString20) & "'"        'Serial Number
        SqlStrs = SqlStrs & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, SQLNull.chkString16) & "'"            'SamplingBy
        SqlStrs = SqlStrs & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, SQLNull.chkString16) & "'"

        Select Case typ
            Case HeaderTypeEnums.enumHeadInstant
            Case HeaderTypeEnums.enumHeadPeak
                SqlStrs = SqlStrs & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If GasBase.Sampling = 0 Then
                    SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadPeak & ";"
                Else
                    SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadIntPeak & ";"
                End If
            Case HeaderTypeEnums.enumHeadAlarm
                SqlStrs = SqlStrs & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadAlarm & ";"
            Case HeaderTypeEnums.enumHeadEvent
                SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadEvent & ";"
            Case HeaderTypeEnums.enumHeadIntTwa
                SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadIntTwa & ";"
            Case HeaderTypeEnums.enumHeadNormal
            Case HeaderTypeEnums.enumHeadTwa
                SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadTwa & ";"
            Case HeaderTypeEnums.enumHeadIntEvent
                SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadIntEvent & ";"
            Case HeaderTypeEnums.enumHeadCalibration
                SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadCalibration & ";"
            Case HeaderTypeEnums.enumHeadOnline
                SqlStrs = SqlStrs & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                SqlStrs = SqlStrs & " And Types=" & HeaderTypeEnums.enumHeadOnline & ";"
            Case HeaderTypeEnums.enumHeadUnknown
            Case HeaderTypeEnums.enumHeadIntPeak
        End Select
        ' Only the first row is read, so with several matches the result is whichever SEQNO the
        ' database returns first.
        myDR = logOleDB.SelectSql(SqlStrs)
        If myDR.Read Then
            duplicateCount = myDR.GetValue(0)
        Else
            duplicateCount = -1
        End If
        myDR.Close()
        Return duplicateCount
    End Function

#Region "Alarm Trend"
    ''' <summary>
    ''' Reads the alarm headers from a dump file. For each header it writes that header's trend
    ''' samples to a per-location .Dat file and adds one alarm Log_Head row, all inside one
    ''' sub-transaction. It returns 0 on success, and -9 after logging and rolling back on any
    ''' exception. When getAlarmSp reports no start (-1) or a mode of 0, nothing is read and 0 is
    ''' returned.
    ''' </summary>
    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim eFlashOffset As Long, sFlashOffset As Long, rFlashOffset As Integer, tRtn As Integer
        Dim tFno As Integer, eFno As Integer, sectorDatas() As Byte
        Dim ap As Integer, bp As Integer
        Dim loopcount As Long, DataOK As Boolean, pt As Integer
        Dim tFlashOffset As Long, tMainFileName As String, readDone As Boolean

        Try
            getAlarmSp(fpath, sFlashOffset, eFlashOffset, rFlashOffset)
            If sFlashOffset = -1 Or rFlashOffset = 0 Then
                readDone = False
            Else
                logOleDB.Begin()
                'Open File
                eFno = FreeFile()
                FileOpen(eFno, fpath, OpenMode.Binary, OpenAccess.Read)

                ' DataOK False means a header has been loaded into GasBase but not yet inserted.
                ' Starting at True keeps the first header from inserting an empty one.
                DataOK = True
                tFlashOffset = sFlashOffset
                Do
                    sectorDatas = getFlashDump(eFno, tFlashOffset, AlarmHeadSectorSz)
                    pt = 0
                    ' Only sectors beginning with two &HEE bytes are handled as headers. Others
                    ' are skipped, but the offset still advances.
                    If sectorDatas(pt) = &HEE And sectorDatas(pt + 1) = &HEE Then
                        ' Bytes 2 and 3 form a big-endian index of the trend block. For example,
                        ' &H01 &H02 gives 258.
                        loopcount = (sectorDatas(pt + 2) * 256L + sectorDatas(pt + 3))
                        ' Before the header buffer is overwritten, the previous header's row is
                        ' inserted, so each header is stored once, after its trend file is
                        ' complete.
                        If Not DataOK Then
                            Call InsertAlarmTrend(logOleDB)
                            DataOK = True
                        End If
                        ClearHeaderBuffer()
                        SetHeader(sectorDatas, pt, logOleDB, 1)
                        DataOK = False
                        ' The trend file path is the data location's main name plus "_Trend\",
                        ' then the serial number, the switched FolderID and the location name.
                        ' InsertAlarmTrend rebuilds this same path to measure the file, so the two
                        ' must stay identical.
                        tMainFileName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\"
                        tMainFileName = tMainFileName & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                        tFno = FreeFile()
                        FileOpen(tFno, tMainFileName, OpenMode.Binary, OpenAccess.Write)

                        Try
                            ' The trend block offset is AlarmTrendSectorSp + index *
                            ' AlarmTrendSectorSz + AlarmTrendSectorGap.
                            sectorDatas = getFlashDump(eFno, AlarmTrendSectorSp + (loopcount * AlarmTrendSectorSz) + AlarmTrendSectorGap, LG_ALARM_TREND_SZ)
                            pt = 0
                            ' ap is the record's position relative to the header time, in
                            ' intervals. The first record is timed 360 intervals before
                            ' GasBase.Dates and each later one is one interval later. With a 5 s
                            ' interval the first sample lands 1800 s before the header date.
                            ap = -360
                            For bp = 1 To LG_ALARM_RECORD
                                Call SetAlarmData(sectorDatas, pt, logOleDB, tFno, ap)
                                ap += 1
                            Next
                        Finally
                            ' The trend file is closed even when a record fails, so the outer
                            ' Catch can still roll back cleanly.
                            FileClose(tFno)
                        End Try

                    End If
                    ' For modes other than 3 the scan is linear. It checks before advancing, so
                    ' the sector at eFlashOffset itself is still processed before the loop exits.
                    If rFlashOffset <> 3 Then
                        If tFlashOffset < eFlashOffset Then
                            tFlashOffset += AlarmHeadSectorSz
                        Else
                            Exit Do
                        End If
                    Else
                        If tFlashOffset < AlarmHeadSectorEp Then
                            tFlashOffset += AlarmHeadSectorSz
                        Else
                            tFlashOffset = AlarmHeadSectorSp
                            rFlashOffset = -1
                        End If
                    End If
                Loop
                ' The last header found has no following header to trigger its insert, so it is
                ' flushed here before commit.
                If Not DataOK Then
                    Call InsertAlarmTrend(logOleDB)
                    DataOK = True
                End If
                logOleDB.CommitSubTrans()
                tRtn = 0
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            tRtn = -9
        Finally
            FileClose(eFno)
        End Try
        Return tRtn
    End Function


    ''' <summary>
    ''' Decodes one 16-byte trend record at st, writes its six channel values to the open trend file
    ''' Tfno, and advances st past the record. Byte st+1 is the sampling byte. The six 2-byte gas
    ''' values follow from st+2, and the record ends with 2 more bytes.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Long, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim i As Integer, sampling As Integer, ep As Integer, gasValue As Single
        Dim gval As Long, LoggingTime As Date, markerCode As Integer

        sampling = vData(st + 1) 'Sampling - 1 Byte
        st += 2
        i = 0

        ' The loop runs six times (i = 0 to 5), reading a big-endian pair per channel.
        For ep = st To (st + 12 - 1) Step 2
            ' TimeCount is a per-channel counter kept across calls. It is bumped before PutData,
            ' so each channel's first written sample is number 1 when the counters start at zero.
            TimeCount(i) += 1
            ' The timestamp is the header date plus Apnt * Interval seconds. With Apnt -360 and
            ' Interval 10 this is 3600 s before GasBase.Dates.
            LoggingTime = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
            markerCode = isConcentration(vData(ep), vData(ep + 1))
            ' A nonzero code from isConcentration is written as the value itself instead of a
            ' reading.
            If markerCode = 0 Then
                If GasLists(i).Points <> -101 Then
                    gval = g_ClsOther.code2ppm((vData(ep) * 256L + vData(ep + 1)))
                    ' Points sets the decimal places. A converted value of 1234 with Points 2
                    ' becomes 12.34.
                    gasValue = gval / (10 ^ GasLists(i).Points)
                Else
                    gasValue = -101
                End If
            Else
                gasValue = markerCode
            End If
            PutData(TimeCount(i), Tfno, i + 1, gasValue, LoggingTime)
            i += 1
        Next
        ' st now points 12 bytes past the data start. Adding 14 skips the 2 trailing bytes, for a
        ' stride of 16 per record.
        st += 14
        Return True
    End Function

    ''' <summary>
    ''' Inserts one alarm Log_Head row from GasBase and GasLists, but only when CheckDuplicate finds
    ''' no alarm row with the same serial number, user, station and date.
    ''' </summary>
    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)
        Dim SqlStrs As String, i As Integer, fno As Integer
        Dim sqlNum As Long, insertSqlStrs As String, objData As Object
        Dim tMainFileName As String

        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) < 0 Then    'Record does not exist
            ' Dcount is recomputed only when a location name exists. Otherwise the value already
            ' in GasBase is stored.
            If GasBase.Names <> "" Then
                tMainFileName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\"
                tMainFileName = tMainFileName & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                fno = FreeFile()
                FileOpen(fno, tMainFileName, OpenMode.Binary, OpenAccess.Read)

                ' Every 32 bytes of trend file counts as one record, so a 6400-byte file gives
                ' 200. This is then adjusted by mEventCount - mUnitEventCount.
                GasBase.Dcount = LOF(fno) / 32 + mEventCount - mUnitEventCount          'Find Records Size
                FileClose(fno)
            End If
            ' The next SEQNO is the current maximum plus one. An empty table makes MAX return
            ' DBNull, and numbering then starts at 1.
            SqlStrs = "SELECT MAX(SEQNO)+1"
            SqlStrs = SqlStrs & " FROM Log_Head"
            objData = logOleDB.SelectSqlScalar(SqlStrs)
            If objData Is DBNull.Value Then
                sqlNum = 1
            Else
                sqlNum = objData
            End If

            insertSqlStrs = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            insertSqlStrs = insertSqlStrs & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            insertSqlStrs = insertSqlStrs & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            insertSqlStrs = insertSqlStrs & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            insertSqlStrs = insertSqlStrs & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            insertSqlStrs = insertSqlStrs & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            insertSqlStrs = insertSqlStrs & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            insertSqlStrs = insertSqlStrs & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            insertSqlStrs = insertSqlStrs & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            insertSqlStrs = insertSqlStrs & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            insertSqlStrs = insertSqlStrs & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            insertSqlStrs = insertSqlStrs & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            insertSqlStrs = insertSqlStrs & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"

            insertSqlStrs = insertSqlStrs & ") Values ("
            insertSqlStrs = insertSqlStrs & sqlNum & ","                              'SeqNo
            ' Text fields double their single quotes so they fit inside the quoted literal. An
            ' empty name is stored as a single space.
            insertSqlStrs = insertSqlStrs & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"      'Location
            insertSqlStrs = insertSqlStrs & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            insertSqlStrs = insertSqlStrs & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            insertSqlStrs = insertSqlStrs & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, SQLNull.chkString16) & "',"      'SamplingBy
            insertSqlStrs = insertSqlStrs & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, SQLNull.chkString16) & "',"
            insertSqlStrs = insertSqlStrs & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, SQLNull.chkString20) & "',"      'Serial Number
            insertSqlStrs = insertSqlStrs & HeaderTypeEnums.enumHeadAlarm & ","
            insertSqlStrs = insertSqlStrs & "'" & Model & "',"
            insertSqlStrs = insertSqlStrs & RomNumber.Read & ","
            insertSqlStrs = insertSqlStrs & GasBase.Interval & ","
            insertSqlStrs = insertSqlStrs & GasBase.Sampling & ","
            insertSqlStrs = insertSqlStrs & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            insertSqlStrs = insertSqlStrs & GasBase.Dcount & ","
            insertSqlStrs = insertSqlStrs & GasBase.LunchBreak & ","
            insertSqlStrs = insertSqlStrs & GasBase.LEL_lo & ","
            insertSqlStrs = insertSqlStrs & GasBase.LEL_hi & ","
            insertSqlStrs = insertSqlStrs & GasBase.ppm_lo & ","
            insertSqlStrs = insertSqlStrs & GasBase.ppm_hi & ","
            insertSqlStrs = insertSqlStrs & GasBase.vol_lo & ","
            insertSqlStrs = insertSqlStrs & GasBase.vol_hi & ","

            ' Each sensor adds one group of 21 values in the listed column order. The column list
            ' names four gas groups, so SensorCount must be 4 for the values to line up.
            For i = 0 To SensorCount - 1
                insertSqlStrs = insertSqlStrs & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & _
                GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                insertSqlStrs = insertSqlStrs & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                insertSqlStrs &= GasLists(i).Max & "','" & _
                GasLists(i).Avr & "','" & _
                GasLists(i).Min & "',"
                insertSqlStrs &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"

                insertSqlStrs &= GasLists(i).Warning & "','" & _
                GasLists(i).Alarm & "','" & _
                GasLists(i).Stel & "','" & _
                GasLists(i).Twa & "'," & _
                GasLists(i).Ratio & ","

                insertSqlStrs &= GasLists(i).IR_Hi_FullScale & "," & _
                GasLists(i).IR_Hi_Chg & "," & _
                GasLists(i).IR_Hi_Point & ",'" & _
                Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                ' The statement's closing ");" is emitted only after the last sensor's group.
                ' Every earlier group ends with a comma.
                insertSqlStrs &= IIf(i = SensorCount - 1, ");", ",")
            Next

            logOleDB.ExecuteSql(insertSqlStrs)
        End If
    End Sub
#End Region

#Region "Alarm Event"
    ''' <summary>
    ''' Scans the whole event alarm area block by block and inserts one alarm event row per header
    ''' block that yields event data. The work runs inside one sub-transaction and returns 0, or -9
    ''' after logging and rollback on any exception.
    ''' </summary>
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim eFno As Integer, sDatas() As Byte, pt As Integer, tRtn As Integer
        Dim sFlashOffset As Long
        Dim logNo As Long, tFlashOffset As Long

        Try
            logOleDB.Begin()
            'Open File
            eFno = FreeFile()
            FileOpen(eFno, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Two &HFF bytes at the start of the last sector select EventAlarmSectorSp as
            ' sFlashOffset. Anything else selects EventAlarmSectorEp.
            sDatas = getFlashDump(eFno, EventAlarmSectorEp, 2)
            If sDatas(0) = &HFF And sDatas(1) = &HFF Then
                sFlashOffset = EventAlarmSectorSp
            Else
                sFlashOffset = EventAlarmSectorEp
            End If

            ' The range covers every LG_ALARM_EVENT_SZ block from the first sector through the end
            ' of the last one.
            For tFlashOffset = EventAlarmSectorSp To (EventAlarmSectorEp + EventAlarmSectorSz - 1) Step LG_ALARM_EVENT_SZ
                sDatas = getFlashDump(eFno, tFlashOffset, LG_ALARM_EVENT_SZ)
                If sDatas(0) = &HEE And sDatas(1) = &HEE Then
                    ' Bytes 2 and 3 form a big-endian log number. For example, &H00 &H07 gives 7.
                    logNo = sDatas(2) * 256L + sDatas(3)
                    Call ClearHeaderBuffer()
                    Call ClearEventBuffer()

                    pt = 0
                    Call SetHeader(sDatas, pt, logOleDB, 2)
                    ' Event entries start 2 bytes after where SetHeader left pt.
                    pt += 2
                    ' Each entry is 2 bytes. The loop stops at an &HFF byte or when pt reaches the
                    ' block end, so a full block needs no footer.
                    Do
                        If sDatas(pt) = &HFF Then        'look for footer
                            Exit Do
                        Else
                            Call SetEventData(sDatas, pt, logOleDB)
                            If pt = LG_ALARM_EVENT_SZ Then
                                Exit Do
                            End If
                        End If
                    Loop
                End If
                ' This check sits outside the header test, so an insert is attempted after any
                ' block where mDataCount is above zero.
                If mDataCount > 0 Then
                    Call InsertAlarmEvent(logOleDB)
                End If
            Next

            logOleDB.CommitSubTrans()
            tRtn = 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            tRtn = -9
        Finally
            FileClose(eFno)
        End Try
        Return tRtn
    End Function

    ''' <summary>
    ''' Appends one 2-byte event entry at st to GasDatas, stamped with the header date, and advances
    ''' st by 2. Any exception is swallowed and reported as False.
    ''' </summary>
    Public Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            ' The first byte carries the gas number offset by &H70. For example, &H72 gives gas 2.
            GasDatas(mDataCount).GasNo = vData(st) - &H70
            st += 1
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(vData(st))
            st += 1
            GasDatas(mDataCount).Dates = GasBase.Dates
            ' mDataCount is the write index into GasDatas and the count that AlarmEventFileRead
            ' checks before inserting.
            mDataCount += 1
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Class
