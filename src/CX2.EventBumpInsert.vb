Option Strict Off
Option Explicit On

Partial Public Class CX2
    Inherits BaseDevice


    ''' <summary>
    ''' Writes each of the first mEventCount entries of GasEvents to Interval_Event under header
    ''' RelNo. An entry is skipped when a row with the same RelNo, BaseDate and Datetimes already
    ''' exists. SeqNo is read once as MAX(SEQNO)+1 before the loop and then counted up per inserted
    ''' row, so inserted rows get consecutive numbers and skipped ones use none. Example: the
    ''' table's maximum is 41, there are three events and the second is already stored, so the new
    ''' rows are numbered 42 and 43.
    ''' </summary>
    Private Sub InsertIntervalEvent(ByVal logOleDB As General.OleDbCon, ByVal RelNo As Integer)
        Dim sSql As String
        Dim vCnt As Object
        Dim EventCnt As Long
        Dim i As Long

        ' MAX over an empty table gives NULL, which comes back as DBNull and is mapped to 1 below.
        sSql = "SELECT MAX(SEQNO)+1"
        sSql = sSql & " FROM INTERVAL_EVENT"

        vCnt = logOleDB.SelectSqlScalar(sSql)

        If vCnt Is DBNull.Value Then
            EventCnt = 1
        Else
            EventCnt = CType(vCnt, Long)
        End If

        For i = 0 To mEventCount - 1
            sSql = "SELECT count(*)"
            sSql = sSql & " FROM Interval_Event"
            sSql = sSql & " Where RelNo=" & RelNo
            ' Both dates go in as #-delimited literals in LocaleDateFormat, the same form the
            ' insert below uses, so the count compares values written the same way.
            sSql = sSql & " And BaseDate=#" & Format(GasEvents(i).BaseDate, LocaleDateFormat) & "#"
            sSql = sSql & " And Datetimes=#" & Format(GasEvents(i).Dates, LocaleDateFormat) & "#;"

            vCnt = logOleDB.SelectSqlScalar(sSql)

            ' A count of zero means the event is not stored yet. With Option Strict Off, the
            ' Object result is compared late-bound.
            If vCnt = 0 Then
                sSql = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
                sSql = sSql & "Gas1Event,Gas2Event,COMMONDATA) Values ("
                sSql = sSql & EventCnt & ","
                sSql = sSql & RelNo & ","
                sSql = sSql & "#" & Format(GasEvents(i).Dates, LocaleDateFormat) & "#,"
                sSql = sSql & "#" & Format(GasEvents(i).BaseDate, LocaleDateFormat) & "#,"
                sSql = sSql & GasEvents(i).Gas1Event & ","
                sSql = sSql & GasEvents(i).Gas2Event & ","
                ' CommonData is the only quoted text column here, and its single quotes are
                ' doubled so the value stays inside its literal. Gas1Event and Gas2Event go in
                ' unquoted, as they convert to text.
                sSql = sSql & "'" & Replace(GasEvents(i).CommonData, "'", "''") & "');"

                logOleDB.ExecuteSql(sSql)

                ' This is only advanced after an insert, so duplicates leave no gap in SeqNo.
                EventCnt = EventCnt + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds or creates this detector's Log_Head row of type enumHeadPower, then files each of the
    ''' first mDataCount GasDatas entries in Power_Event under it. A new header takes MAX(SeqNo)+1
    ''' and the name 'Power Events', with Dates and Last both set to the PC's current time. An
    ''' existing header only has Last moved to now. Either statement runs once, at the ExecuteSql
    ''' after the If.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As General.OleDbCon)
        Dim RelNo As Long
        Dim sSql As String
        Dim vCnt As Object
        Dim EventCnt As Long
        Dim i As Long, j As Integer

        ' A result below zero means no matching header exists. Otherwise it is that header's
        ' SeqNo, which every event row below uses as RelNo.
        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        If RelNo < 0 Then
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"
            vCnt = logOleDB.SelectSqlScalar(sSql)
            If vCnt Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CType(vCnt, Long)
            End If
            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sSql = sSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql = sSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSql = sSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio"

            sSql = sSql & ") Values ("
            sSql = sSql & RelNo & ","
            sSql = sSql & "'Power Events',"
            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            sSql = sSql & CStr(HeaderTypeEnums.enumHeadPower) & ","
            sSql = sSql & "'" & Model & "',"
            sSql = sSql & Me.RomNumber.Read & ","
            ' Interval, Sampling, Dcount, LunchBreak and the six LEL/ppm/vol range columns are all
            ' written as 0 and FolderID as '-----'. The bump header instead fills these from
            ' GasBase.
            sSql = sSql & "0,"           'Interval
            sSql = sSql & "0,"           'Sampling
            sSql = sSql & "'-----',"     'FolderID
            sSql = sSql & "0,"           'Dcount
            sSql = sSql & "0,"           '중간제로 시간
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"

            ' Each pass appends the 16 values of one sensor: Gas1 first, then Gas2. The column
            ' list names exactly two sensors, so SensorCount must be 2 for the value count to
            ' match the columns. Every pass but the last ends with a comma; the last closes the
            ' VALUES list with ");".
            For j = 0 To SensorCount - 1
                ' An empty name (and, below, an empty unit) is replaced by one space before the
                ' quotes are doubled, so the text column never receives a zero-length string.
                sSql = sSql & "'" & Replace(IIf(Len(GasLists(j).Names) > 0, GasLists(j).Names, " "), "'", "''") & "','"
                ' FullScale, Digit, Max, Avr, Min, Warning, Alarm, Stel and Twa are written inside
                ' quotes, while Enabled, Points and Ratio go in unquoted.
                sSql = sSql & GasLists(j).FullScale & "','"
                sSql = sSql & GasLists(j).Digit & "',"
                sSql = sSql & IIf(GasLists(j).Enabled, "True", "False") & ","
                sSql = sSql & GasLists(j).Points & ",'"
                sSql = sSql & Replace(IIf(Len(GasLists(j).Units) > 0, GasLists(j).Units, " "), "'", "''") & "','"
                sSql = sSql & GasLists(j).Max & "','"
                sSql = sSql & GasLists(j).Avr & "','"
                sSql = sSql & GasLists(j).Min & "',"
                sSql = sSql & "#" & Format(GasLists(j).MaxDate, LocaleDateFormat) & "#,"
                sSql = sSql & "#" & Format(GasLists(j).MinDate, LocaleDateFormat) & "#,'"
                sSql = sSql & GasLists(j).Warning & "','"
                sSql = sSql & GasLists(j).Alarm & "','"
                sSql = sSql & GasLists(j).Stel & "','"
                sSql = sSql & GasLists(j).Twa & "',"
                sSql = sSql & GasLists(j).Ratio
                sSql = sSql & IIf(j = SensorCount - 1, ");", ",")
            Next
        Else
            ' For an existing header only Last changes. The gas columns keep the values stored
            ' when the header was created.
            sSql = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & RelNo
        End If

        logOleDB.ExecuteSql(sSql)

        ' An entry is skipped when a Power_Event row with the same RelNo and Dates exists. Unlike
        ' InsertIntervalEvent, the next SeqNo is queried again before each insert, so it follows
        ' rows written earlier in this loop. Example: the maximum is 7 and two events are new, so
        ' they get 8 and then 9.
        For i = 0 To mDataCount - 1

            sSql = "SELECT count(*)"
            sSql = sSql & " FROM Power_Event"
            sSql = sSql & " Where RelNo=" & RelNo
            sSql = sSql & " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "# ;"

            vCnt = logOleDB.SelectSqlScalar(sSql)

            If vCnt = 0 Then
                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM Power_Event"
                vCnt = logOleDB.SelectSqlScalar(sSql)
                If vCnt Is DBNull.Value Then
                    EventCnt = 1
                Else
                    EventCnt = CType(vCnt, Long)
                End If
                sSql = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                sSql = sSql & EventCnt & ","
                sSql = sSql & RelNo & ","
                ' LogCnt takes GasNo, and Power_Type takes Events converted with CStr.
                sSql = sSql & GasDatas(i).GasNo & ","
                sSql = sSql & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#,"
                sSql = sSql & CStr(GasDatas(i).Events) & ");"

                logOleDB.ExecuteSql(sSql)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Prepares the buffers for a single history entry at dates. GasBase gets the detector's user,
    ''' station and serial number and the value read for IntervalTrendCycle, with LogNo and
    ''' LunchBreak set to zero. mDates gets one date and mCount is set to 1, so InsertBumpHist's
    ''' loop then handles exactly that entry. GasLists and GasDataHist are not touched and keep what
    ''' they held.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        GasBase.LogNo = 0
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0
        mDates(0) = dates
        mCount = 1
    End Sub

    ''' <summary>
    ''' Finds or creates the Log_Head row of type enumHeadBumpTest, then writes one bump row per
    ''' entry of mDates(0 .. mCount-1) not yet stored for that header and date. Unlike the power
    ''' header, the header's dates, interval, sampling, count and range columns come from GasBase,
    ''' and an existing header is left unchanged. Each bump row carries the before, after and judge
    ''' values of GasDataHist(sensor, entry).
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)           'Bump Test History Save
        Dim RelNo As Long
        Dim sSql As String
        Dim vCnt As Object
        Dim EventCnt As Long
        Dim j As Integer, i As Integer

        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)      'loghead에 입력하기 전에 체크해야됨.
        If RelNo < 0 Then
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"

            vCnt = logOleDB.SelectSqlScalar(sSql)

            If vCnt Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CType(vCnt, Long)
            End If

            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sSql = sSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql = sSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSql = sSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio"

            sSql = sSql & ") Values ("
            sSql = sSql & RelNo & ","
            sSql = sSql & "'Bump Test',"
            sSql = sSql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            ' MakeCalErrHeader sets GasBase.Dates but not GasBase.Last, so Last is whatever
            ' GasBase already held.
            sSql = sSql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"

            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

            sSql = sSql & CStr(HeaderTypeEnums.enumHeadBumpTest) & ","
            sSql = sSql & "'" & Model & "',"
            sSql = sSql & Me.RomNumber.Read & ","
            sSql = sSql & GasBase.Interval & ","           'Interval
            sSql = sSql & GasBase.Sampling & ","           'Sampling
            sSql = sSql & "'-----',"     'FolderID
            sSql = sSql & GasBase.Dcount & ","           'Dcount
            sSql = sSql & GasBase.LunchBreak & ","           '중간제로 시간
            sSql = sSql & GasBase.LEL_lo & ","
            sSql = sSql & GasBase.LEL_hi & ","
            sSql = sSql & GasBase.ppm_lo & ","
            sSql = sSql & GasBase.ppm_hi & ","
            sSql = sSql & GasBase.vol_lo & ","
            sSql = sSql & GasBase.vol_hi & ","

            ' This uses the same two-sensor layout as the power header, so SensorCount must again
            ' be 2.
            For j = 0 To SensorCount - 1
                sSql = sSql & "'" & Replace(IIf(Len(GasLists(j).Names) > 0, GasLists(j).Names, " "), "'", "''") & "','"
                sSql = sSql & GasLists(j).FullScale & "','"
                sSql = sSql & GasLists(j).Digit & "',"
                sSql = sSql & IIf(GasLists(j).Enabled, "True", "False") & ","
                sSql = sSql & GasLists(j).Points & ",'"
                sSql = sSql & Replace(IIf(Len(GasLists(j).Units) > 0, GasLists(j).Units, " "), "'", "''") & "','"
                sSql = sSql & GasLists(j).Max & "','"
                sSql = sSql & GasLists(j).Avr & "','"
                sSql = sSql & GasLists(j).Min & "',"
                sSql = sSql & "#" & Format(GasLists(j).MaxDate, LocaleDateFormat) & "#,"
                sSql = sSql & "#" & Format(GasLists(j).MinDate, LocaleDateFormat) & "#,'"
                sSql = sSql & GasLists(j).Warning & "','"
                sSql = sSql & GasLists(j).Alarm & "','"
                sSql = sSql & GasLists(j).Stel & "','"
                sSql = sSql & GasLists(j).Twa & "',"
                sSql = sSql & GasLists(j).Ratio
                sSql = sSql & IIf(j = SensorCount - 1, ");", ",")
            Next

            logOleDB.ExecuteSql(sSql)       'loghead가 insert 되어야만 updatehead가 된다.
        End If

        ' Each entry is checked on RelNo and its own date, and SeqNo is queried again before each
        ' insert, as for power events.
        For i = 0 To mCount - 1

            sSql = "SELECT count(*)"
            sSql = sSql & " FROM bump"
            sSql = sSql & " Where RelNo=" & RelNo
            sSql = sSql & " And Dates=#" & Format(mDates(i), LocaleDateFormat) & "#"
            vCnt = logOleDB.SelectSqlScalar(sSql)

            If vCnt = 0 Then
                'ID 증가 prosess
                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM bump"
                vCnt = logOleDB.SelectSqlScalar(sSql)

                If vCnt Is DBNull.Value Then
                    EventCnt = 1
                Else
                    EventCnt = CType(vCnt, Long)
                End If

                sSql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                sSql = sSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge"
                sSql = sSql & ") Values ("
                sSql = sSql & EventCnt & ","
                sSql = sSql & RelNo & ",'"
                sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                sSql = sSql & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                ' A calDatePc of #12/31/1899# marks no PC date. In that case, and for entries
                ' dated before calDatePc, the row gets an empty cradle, #12/31/1899# as Date_Pc
                ' and 0 as process_err. Only entries at or after calDatePc record the cradle,
                ' calDatePc and err. Example: calDatePc is 10:00, so an entry at 09:59 is stored
                ' without a cradle and one at 10:00 with it.
                If calDatePc <> #12/31/1899# Then
                    If mDates(i) >= calDatePc Then
                        ' In all three branches WriteDates is the PC's current time, Dates is the
                        ' entry's own time and LunchBreak comes from GasBase.
                        sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                        sSql = sSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ","                     'LunchBreak 
                        sSql = sSql & "'" & Replace(cradle, "'", "''") & "',"
                        sSql = sSql & "#" & Format(calDatePc, LocaleDateFormat) & "#,"
                        sSql = sSql & err & ","
                    Else
                        sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                        sSql = sSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ","                     'LunchBreak 
                        sSql = sSql & "'',#12/31/1899#, 0,"
                    End If
                Else
                    sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                    sSql = sSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                    sSql = sSql & GasBase.LunchBreak & ","                     'LunchBreak 
                    sSql = sSql & "'',#12/31/1899#, 0,"
                End If

                ' The column order differs from the header's: Ratio and Enabled come before the
                ' results, and names and units are not replaced by a space when empty.
                For j = 0 To SensorCount - 1
                    sSql = sSql & "'" & Replace(GasLists(j).Names, "'", "''") & "','"
                    sSql = sSql & GasLists(j).FullScale & "','"
                    sSql = sSql & GasLists(j).Digit & "',"
                    sSql = sSql & GasLists(j).Points & ",'"
                    sSql = sSql & Replace(GasLists(j).Units, "'", "''") & "',"
                    sSql = sSql & GasLists(j).Ratio & ","

                    ' Enabled is concatenated directly, so it goes in as the Boolean's text, True
                    ' or False.
                    sSql = sSql & GasLists(j).Enabled & ",'"
                    ' Before and After of sensor j for entry i are quoted, and BumpJudge is
                    ' written unquoted.
                    sSql = sSql & GasDataHist(j, i).Before & "','"
                    sSql = sSql & GasDataHist(j, i).After & "',"
                    sSql = sSql & GasDataHist(j, i).BumpJudge
                    sSql = sSql & IIf(j = SensorCount - 1, ");", ",")
                Next
                logOleDB.ExecuteSql(sSql)
            End If
        Next
    End Sub

End Class
