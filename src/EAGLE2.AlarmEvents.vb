' Reads alarm-event records from a binary flash dump file and writes them into the Log_Head and
' Alarm_Event tables of an OleDb log database, and separately writes an alarm-type header row for
' a trend file. AlarmEventFileRead opens one transaction and walks the dump in fixed-size records.
' For each record marked 0xEE 0xEE it fills the shared header fields through SetHeader and the
' shared GasDatas list through SetEventData, then hands both to InsertAlarmEvent. GasBase,
' GasLists, GasDatas and mDataCount are the state passed between these steps, so parsing must
' finish before an insert reads them. Every insert takes its next SeqNo as the table's
' MAX(SeqNo)+1.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.IO.Ports

Partial Public Class EAGLE2
	Inherits BaseDevice

    ''' <summary>
    ''' Writes one Log_Head row of the alarm header type, built from GasBase and the six GasLists
    ''' slots, unless such a header already exists. It has no error handler, so a missing trend file
    ''' or a failed insert raises to the caller.
    ''' </summary>
    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)
        Dim indx As Integer
        Dim fNo As Integer
        Dim trendFilePath As String
        Dim SQL As String
        Dim lRelNo As Long
        Dim vBuf As Object

        ' A non-negative result from CheckDuplicate means a matching header row already exists, so
        ' importing the same data again adds no second header.
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) >= 0 Then Exit Sub

        If GasBase.Names <> "" Then
            ' The trend file is only looked for when the header has a name; with an empty name
            ' Dcount keeps whatever value it already had.
            trendFilePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"

            fNo = FreeFile()
            FileOpen(fNo, trendFilePath, OpenMode.Binary, OpenAccess.Read)
            ' The record count is the trend file length in 32-byte records plus the event
            ' adjustment. For example, a 3200-byte file with mEventCount 5 and mUnitEventCount 2
            ' gives 100 + 5 - 2 = 103.
            GasBase.Dcount = (LOF(fNo) / 32) + mEventCount - mUnitEventCount
            FileClose(fNo)
        End If

        ' On an empty table MAX returns NULL and NULL+1 stays NULL, which comes back as DBNull and
        ' starts numbering at 1. Otherwise a table whose largest SeqNo is 41 yields 42.
        SQL = "SELECT MAX(SEQNO)+1"
        SQL = SQL & " FROM Log_Head"
        vBuf = logOleDB.SelectSqlScalar(SQL)

        If vBuf Is System.DBNull.Value Then
            lRelNo = 1
        Else
            lRelNo = CLng(vBuf)
        End If

        ' The column list has 21 header columns, then six blocks of 20 columns each, one per gas
        ' slot. The values below must follow exactly this order. Note that each GasNDESIT column
        ' receives the slot's Digit value.
        SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
        SQL = SQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
        SQL = SQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
        SQL = SQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        SQL = SQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
        SQL = SQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
        SQL = SQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        SQL = SQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
        SQL = SQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
        SQL = SQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        SQL = SQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
        SQL = SQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
        SQL = SQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
        SQL = SQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
        SQL = SQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
        SQL = SQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
        SQL = SQL & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
        SQL = SQL & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
        SQL = SQL & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
        SQL = SQL & ") Values ("

        SQL = SQL & lRelNo & ","
        ' Single quotes are doubled so the text stays inside the SQL literal; for example, a'b
        ' becomes a''b. An empty name is stored as a single space.
        SQL = SQL & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
        ' Dates are wrapped in # marks as Jet/Access date literals and formatted with
        ' LocaleDateFormat.
        SQL = SQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        SQL = SQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
        ' The Types value is what separates this header from the alarm-event header written by
        ' InsertAlarmEvent, which uses enumHeadAlarmEvent.
        SQL = SQL & CStr(HeaderTypeEnums.enumHeadAlarm) & ","
        SQL = SQL & "'" & Me.Model & "',"
        SQL = SQL & Me.RomNumber.Read & ","
        SQL = SQL & GasBase.Interval & ","
        SQL = SQL & GasBase.Sampling & ","
        SQL = SQL & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
        SQL = SQL & GasBase.Dcount & ","
        SQL = SQL & GasBase.LunchBreak & ","
        SQL = SQL & GasBase.LEL_lo & ","
        SQL = SQL & GasBase.LEL_hi & ","
        SQL = SQL & GasBase.PPM_lo & ","
        SQL = SQL & GasBase.PPM_hi & ","
        SQL = SQL & GasBase.VOL_lo & ","
        SQL = SQL & GasBase.VOL_hi & ","

        ' Slots 0 to 5 fill the six GasN column blocks in order.
        For indx = 0 To 5
            SQL = SQL & "'" & IIf(Len(GasLists(indx).Names) > 0, Replace(GasLists(indx).Names, "'", "''"), " ") & "',"
            SQL = SQL & GasLists(indx).FullScale & ","
            SQL = SQL & GasLists(indx).Digit & ","
            ' Booleans are written as the literal words True and False.
            SQL = SQL & IIf(GasLists(indx).Enabled, "True", "False") & ","
            SQL = SQL & GasLists(indx).Points & ","
            SQL = SQL & "'" & IIf(Len(GasLists(indx).Units) > 0, Replace(GasLists(indx).Units, "'", "''"), " ") & "',"
            SQL = SQL & GasLists(indx).Max & ","
            SQL = SQL & GasLists(indx).Avr & ","
            SQL = SQL & GasLists(indx).Min & ","
            SQL = SQL & "#" & Format(GasLists(indx).MaxDate, LocaleDateFormat) & "#,"
            SQL = SQL & "#" & Format(GasLists(indx).MinDate, LocaleDateFormat) & "#,"
            SQL = SQL & GasLists(indx).Warning & ","
            SQL = SQL & GasLists(indx).Alarm & ","
            SQL = SQL & GasLists(indx).Stel & ","
            SQL = SQL & GasLists(indx).Twa & ","
            SQL = SQL & GasLists(indx).Ratio & ","
            SQL = SQL & GasLists(indx).IR_Hi_FullScale & ","
            SQL = SQL & GasLists(indx).IR_Hi_Chg & ","
            ' Unlike names and units, an empty IR_Hi_Unit is not replaced by a space and is
            ' written as ''.
            SQL = SQL & GasLists(indx).IR_Hi_Point & ",'"
            SQL = SQL & Replace(GasLists(indx).IR_Hi_Unit, "'", "''") & "'"
            ' The last slot closes the VALUES list and ends the statement; earlier slots end with
            ' a comma.
            SQL = SQL & IIf(indx = 5, ");", ",")
        Next
        logOleDB.ExecuteSql(SQL)

    End Sub

    ''' <summary>
    ''' Imports every alarm-event record from the dump file at fpath inside one transaction. It
    ''' returns 0 after committing, or -9 after logging and rolling back when any step throws,
    ''' including a failure inside InsertAlarmEvent.
    ''' </summary>
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fNo As Integer
        Dim bytDatas() As Byte
        Dim lposs, leposs, offSet, lCounts As Long
        Dim cst As Integer
        Try
            ' Every header and event insert made by the loop below belongs to this transaction, so
            ' a failure leaves none of this import's rows behind.
            logOleDB.Begin()

            fNo = FreeFile()
            FileOpen(fNo, fpath, OpenMode.Binary, OpenAccess.Read)

            bytDatas = getFlashDump(fNo, EventAlarmSectorEp, 2)
            If (bytDatas(0) = &HFF) And (bytDatas(1) = &HFF) Then
                lposs = EventAlarmSectorSp
            Else
                lposs = EventAlarmSectorEp
            End If
            ClearHeaderBuffer()
            ClearEventBuffer()
            ' leposs is the last byte of the Ep sector. The scan therefore runs from the start of
            ' the Sp sector through the end of the Ep sector, one LG_ALARM_EVENT_SZ record at a
            ' time.
            leposs = EventAlarmSectorEp + EventAlarmSectorSz - 1
            For offSet = EventAlarmSectorSp To leposs Step LG_ALARM_EVENT_SZ
                bytDatas = getFlashDump(fNo, offSet, LG_ALARM_EVENT_SZ)
                'Begin to Set Infomation
                If bytDatas(0) = &HEE And bytDatas(1) = &HEE Then
                    ' A record starting with 0xEE 0xEE carries a header. Bytes 2 and 3 form a
                    ' big-endian count; for example, 0x01 0x02 gives 1*256 + 2 = 258.
                    lCounts = bytDatas(2) * 256 + bytDatas(3)
                    ' The buffers are cleared per header record so events parsed from an earlier
                    ' record are not written again under this record's header.
                    ClearHeaderBuffer()
                    ClearEventBuffer()

                    cst = 0
                    ' Event pairs begin wherever cst stands after SetHeader plus the further
                    ' 2-byte skip.
                    Call SetHeader(bytDatas, cst, logOleDB, 2)
                    cst = cst + 2

                    'Begin to set Datas
                    Do
                        ' A 0xFF byte where a gas number would be ends the event list for this
                        ' record.
                        If bytDatas(cst) = &HFF Then
                            Exit Do
                        End If
                        ' Each call consumes two bytes, a gas byte and an event byte, and advances
                        ' cst through the ByRef argument.
                        Call SetEventData(bytDatas, cst, logOleDB)
                        ' The loop stops once the cursor reaches the end of the record.
                        If cst = LG_ALARM_EVENT_SZ Then Exit Do
                    Loop
                End If
                ' Events are written only when at least one was parsed. InsertAlarmEvent checks
                ' each event for an existing row before inserting it.
                If mDataCount > 0 Then Call InsertAlarmEvent(logOleDB)
            Next
            logOleDB.CommitSubTrans()
            AlarmEventFileRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            AlarmEventFileRead = -9
        Finally
            ' The file is closed on both the success path and the failure path.
            FileClose(fNo)
        End Try

    End Function

    ''' <summary>
    ''' Appends one event to GasDatas from the two bytes at st, advances st past them, and returns
    ''' True. On an exception it logs the error and returns False.
    ''' </summary>
    Private Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try

            ' The gas byte is offset by 0x70; for example, 0x73 becomes slot 3. InsertAlarmEvent
            ' uses this value to index GasLists, so bytes 0x70 to 0x75 map to the six slots.
            GasDatas(mDataCount).GasNo = vData(st) - &H70
            st = st + 1
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(vData(st))
            st = st + 1
            ' Each event takes the timestamp of its record's header. Events from one record
            ' therefore share Dates and differ only by GasNo and Alarm_Type in the duplicate
            ' check.
            GasDatas(mDataCount).Dates = GasBase.Dates
            ' mDataCount is both the next free GasDatas slot and the number of events pending
            ' insert.
            mDataCount = mDataCount + 1
            SetEventData = True
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            SetEventData = False
        End Try
    End Function

    ''' <summary>
    ''' Ensures an alarm-event header exists in Log_Head, reusing a matching one when found. It then
    ''' inserts each pending GasDatas event into Alarm_Event unless an identical row is already
    ''' linked to that header.
    ''' </summary>
    Private Sub InsertAlarmEvent(ByVal logOleDB As OleDbCon)
        Dim indx As Integer
        Dim ii As Integer
        Dim lRelNo As Long
        Dim lSeqNo As Long
        Dim SQL As String
        Dim vBuf As Object
        Try

            ' A non-negative result is the SeqNo of an existing header, which becomes the RelNo
            ' for the events. A negative result means a new header is inserted below.
            lRelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)
            If lRelNo < 0 Then

                SQL = "SELECT MAX(SEQNO)+1"
                SQL = SQL & " FROM Log_Head"
                vBuf = logOleDB.SelectSqlScalar(SQL)

                If vBuf Is System.DBNull.Value Then
                    lRelNo = 1
                Else
                    lRelNo = CLng(vBuf)
                End If

                SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
                SQL = SQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
                SQL = SQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
                SQL = SQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                SQL = SQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
                SQL = SQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
                SQL = SQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                SQL = SQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
                SQL = SQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
                SQL = SQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                SQL = SQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
                SQL = SQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
                SQL = SQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                SQL = SQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
                SQL = SQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
                SQL = SQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
                SQL = SQL & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
                SQL = SQL & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
                SQL = SQL & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
                SQL = SQL & ") Values ("

                SQL = SQL & lRelNo & ","
                ' This header uses the fixed name 'Alarm Events' and the placeholder folder
                ' '-----' in place of GasBase.Names and FolderID.
                SQL = SQL & "'Alarm Events',"
                SQL = SQL & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
                SQL = SQL & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
                SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
                SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
                SQL = SQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                SQL = SQL & CStr(HeaderTypeEnums.enumHeadAlarmEvent) & ","
                SQL = SQL & "'" & Me.Model & "',"
                SQL = SQL & Me.RomNumber.Read & ","
                SQL = SQL & GasBase.Interval & ","
                SQL = SQL & GasBase.Sampling & ","
                SQL = SQL & "'-----',"
                SQL = SQL & GasBase.Dcount & ","
                SQL = SQL & GasBase.LunchBreak & ","
                SQL = SQL & GasBase.LEL_lo & ","
                SQL = SQL & GasBase.LEL_hi & ","
                SQL = SQL & GasBase.PPM_lo & ","
                SQL = SQL & GasBase.PPM_hi & ","
                SQL = SQL & GasBase.VOL_lo & ","
                SQL = SQL & GasBase.VOL_hi & ","

                For indx = 0 To 5
                    SQL = SQL & "'" & IIf(Len(GasLists(indx).Names) > 0, Replace(GasLists(indx).Names, "'", "''"), " ") & "',"
                    SQL = SQL & GasLists(indx).FullScale & ","
                    SQL = SQL & GasLists(indx).Digit & ","
                    SQL = SQL & IIf(GasLists(indx).Enabled, "True", "False") & ","
                    SQL = SQL & GasLists(indx).Points & ","
                    SQL = SQL & "'" & IIf(Len(GasLists(indx).Units) > 0, Replace(GasLists(indx).Units, "'", "''"), " ") & "',"
                    SQL = SQL & GasLists(indx).Max & ","
                    SQL = SQL & GasLists(indx).Avr & ","
                    SQL = SQL & GasLists(indx).Min & ","
                    SQL = SQL & "#" & Format(GasLists(indx).MaxDate, LocaleDateFormat) & "#,"
                    SQL = SQL & "#" & Format(GasLists(indx).MinDate, LocaleDateFormat) & "#,"
                    SQL = SQL & GasLists(indx).Warning & ","
                    SQL = SQL & GasLists(indx).Alarm & ","
                    SQL = SQL & GasLists(indx).Stel & ","
                    SQL = SQL & GasLists(indx).Twa & ","
                    SQL = SQL & GasLists(indx).Ratio & ","
                    SQL = SQL & GasLists(indx).IR_Hi_FullScale & ","
                    SQL = SQL & GasLists(indx).IR_Hi_Chg & ","
                    SQL = SQL & GasLists(indx).IR_Hi_Point & ",'"
                    SQL = SQL & Replace(GasLists(indx).IR_Hi_Unit, "'", "''") & "'"
                    SQL = SQL & IIf(indx = 5, ");", ",")
                Next
                logOleDB.ExecuteSql(SQL)
            End If

            ' An event is only inserted when no row exists with the same RelNo, GasNo, Dates and
            ' Alarm_Type, so importing the same dump twice adds no duplicate events.
            For ii = 0 To mDataCount - 1
                SQL = "SELECT count(*)"
                SQL = SQL & " FROM Alarm_Event"
                SQL = SQL & " Where RelNo=" & lRelNo
                SQL = SQL & " And GasNo=" & GasDatas(ii).GasNo
                SQL = SQL & " And Dates=#" & Format(GasDatas(ii).Dates, LocaleDateFormat) & "#"
                SQL = SQL & " And Alarm_Type = " & GasDatas(ii).Events & ";"

                vBuf = logOleDB.SelectSqlScalar(SQL)

                ' With Option Strict Off, this compares the scalar count to 0 through late
                ' binding.
                If vBuf = 0 Then

                    ' Alarm_Event keeps its own SeqNo sequence, numbered the same way as Log_Head:
                    ' MAX+1, or 1 when the table is empty.
                    SQL = "SELECT MAX(SEQNO)+1"
                    SQL = SQL & " FROM Alarm_Event"
                    vBuf = logOleDB.SelectSqlScalar(SQL)
                    If vBuf Is System.DBNull.Value Then
                        lSeqNo = 1
                    Else
                        lSeqNo = CLng(vBuf)
                    End If

                    SQL = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                    SQL = SQL & lSeqNo & ","
                    SQL = SQL & lRelNo & ","
                    SQL = SQL & GasDatas(ii).GasNo & ","
                    ' The stored gas name is built from the GasLists slot the event points to,
                    ' combining its name, units, full scale and points.
                    SQL = SQL & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(ii).GasNo).Names, GasLists(GasDatas(ii).GasNo).Units, GasLists(GasDatas(ii).GasNo).FullScale, GasLists(GasDatas(ii).GasNo).Points), "'", "''") & "',"
                    SQL = SQL & GasDatas(ii).Events & ","
                    SQL = SQL & "#" & Format(GasDatas(ii).Dates, LocaleDateFormat) & "#)"
                    logOleDB.ExecuteSql(SQL)
                End If
            Next
        Catch ex As Exception
            ' Errors are logged and rethrown, so the caller's transaction rolls back the rows
            ' inserted before the failure.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Throw
        End Try

    End Sub

End Class
