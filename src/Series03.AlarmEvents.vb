' Parses the alarm-event and trouble-event sectors of a binary flash dump file and stores them in
' the OLE DB log database. Each file-read method opens the dump and walks its sector in fixed-size
' blocks. For each block tagged 0xEE 0xEE it clears the shared header and event buffers, reads the
' header with SetHeader, then reads two-byte event records with SetEventData, which fill GasDatas
' and raise mDataCount. When the buffer holds events, an insert routine writes or reuses a
' Log_Head row and adds event rows. All writes for one file run in a transaction begun at the
' start, then committed at the end or rolled back on any exception.
Partial Public Class Series03
    Inherits BaseDevice

#Region "+++++ Parsing Alarm Sectors"

    '///////////////////////////////////////////////////////////////////////////////
    '// Function : Insert Alarm Trend Data Head Data
    '///////////////////////////////////////////////////////////////////////////////
    Private Sub InsertAlarmTrend(ByVal logOleDB As General.OleDbCon)

        ' Writes one alarm-type Log_Head row from GasBase and GasLists, but only when
        ' CheckDuplicate returns a negative value; otherwise nothing is written.
        Dim nGas As Integer
        Dim nRelNo As Long
        Dim Sql As String
        Dim Seq As Object

        '-----------------------------
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) < 0 Then

            '-----------------------------
            Sql = "SELECT MAX(SEQNO)+1"
            Sql = Sql & " FROM Log_Head"
            ' The next key is MAX(SEQNO)+1. On an empty table MAX yields NULL, which arrives as
            ' DBNull, so numbering starts at 1.
            Seq = logOleDB.SelectSqlScalar(Sql)
            If Seq Is DBNull.Value Then
                nRelNo = 1
            Else
                nRelNo = CLng(Seq)
            End If

            ' The value list is built by concatenation, so text values have single quotes doubled
            ' and dates are wrapped in # as Jet date literals formatted with LocaleDateFormat.
            Sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            Sql = Sql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Sql = Sql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            Sql = Sql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            Sql = Sql & ") Values ("

            Sql = Sql & nRelNo & ","
            ' An empty name is stored as a single space rather than an empty string; FolderID
            ' below is handled the same way.
            Sql = Sql & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            Sql = Sql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Sql = Sql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Sql = Sql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            Sql = Sql & CStr(HeaderTypeEnums.enumHeadAlarm) & ","
            Sql = Sql & "'" & Model & "',"
            Sql = Sql & RomNumber.Read & ","
            Sql = Sql & GasBase.Interval & ","
            Sql = Sql & GasBase.Sampling & ","
            Sql = Sql & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            Sql = Sql & GasBase.Dcount & ","
            Sql = Sql & GasBase.LunchBreak & ","
            Sql = Sql & GasBase.LEL_lo & ","
            Sql = Sql & GasBase.LEL_hi & ","
            Sql = Sql & GasBase.ppm_lo & ","
            Sql = Sql & GasBase.ppm_hi & ","
            Sql = Sql & GasBase.vol_lo & ","
            Sql = Sql & GasBase.vol_hi & ","

            ' Appends a group of 20 values per sensor, in the order of the Gas1 columns. Each
            ' group is followed by ',' except the last, which closes the statement with ');'. For
            ' example, with SensorCount 2 the first group ends with ',' and the second with ');'.
            For nGas = 0 To SensorCount - 1
                Sql = Sql & "'" & IIf(Len(GasLists(nGas).Names) > 0, Replace(GasLists(nGas).Names, "'", "''"), " ") & "','"
                ' FullScale and Digit go in as quoted text, while Points, written below, goes in
                ' as a bare number.
                Sql = Sql & GasLists(nGas).FullScale & "','"
                Sql = Sql & GasLists(nGas).Digit & "',"
                ' The Boolean is written as the literal True or False.
                Sql = Sql & IIf(GasLists(nGas).Enabled = True, "True", "False") & ","
                Sql = Sql & GasLists(nGas).Points & ",'"
                Sql = Sql & IIf(Len(GasLists(nGas).Units) > 0, Replace(GasLists(nGas).Units, "'", "''"), " ") & "','"

                Sql = Sql & GasLists(nGas).Max & "','"
                Sql = Sql & GasLists(nGas).Avr & "','"
                Sql = Sql & GasLists(nGas).Min & "',"
                Sql = Sql & "#" & Format(GasLists(nGas).MaxDate, LocaleDateFormat) & "#,"
                Sql = Sql & "#" & Format(GasLists(nGas).MinDate, LocaleDateFormat) & "#,'"
                Sql = Sql & GasLists(nGas).Warning & "','"
                Sql = Sql & GasLists(nGas).Alarm & "','"
                Sql = Sql & GasLists(nGas).Stel & "','"
                Sql = Sql & GasLists(nGas).Twa & "',"
                Sql = Sql & GasLists(nGas).Ratio & ","


                Sql = Sql & GasLists(nGas).IR_Hi_FullScale & ","
                Sql = Sql & GasLists(nGas).IR_Hi_Chg & ","
                Sql = Sql & GasLists(nGas).IR_Hi_Point & ",'"
                ' The IR unit has its quotes doubled, but an empty value is not replaced with a
                ' space as Names and Units are.
                Sql = Sql & Replace(GasLists(nGas).IR_Hi_Unit, "'", "''") & "'"

                Sql = Sql & IIf(nGas = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(Sql)

        End If


    End Sub

    '///////////////////////////////////////////////////////////////////////////////
    '// Function : File Read Alarm Events Sector
    '///////////////////////////////////////////////////////////////////////////////
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer

        ' Returns 0 after committing all events read from the file, or -9 after logging the
        ' exception and rolling back.
        Dim fn As Integer
        Dim FlashData() As Byte
        Dim Address As Long
        Dim TrendFoundSp As Long
        Dim st As Integer

        Try
            ' Begin must come before any insert so that the commit or rollback below covers every
            ' row added from this file.
            logOleDB.Begin()
            fn = FreeFile()    ' Get unused file number.

            ' Open file.
            FileOpen(fn, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Steps through block start addresses from the sector start up to the last block
            ' beginning at the end point. If Sp were 0, Ep 256 and the size 128, the addresses
            ' would be 0, 128 and 256.
            For Address = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ

                FlashData = getFlashDump(fn, Address, LG_ALARM_EVENT_SZ)
                ' Only blocks that start with 0xEE 0xEE are parsed. The mDataCount check below
                ' still runs for every address.
                If FlashData(0) = &HEE And FlashData(1) = &HEE Then

                    ' Big-endian 16-bit value from bytes 2 and 3; for example, bytes 0x01 and 0x2C
                    ' give 1*256+44 = 300.
                    TrendFoundSp = CLng(FlashData(2)) * 256 + CLng(FlashData(3))


                    ' Both buffers are cleared per block, so each block's header and events go
                    ' into their own insert.
                    Call ClearHeaderBuffer()
                    Call ClearEventBuffer()

                    st = 0
                    SetHeader(FlashData, st, logOleDB, 2)

                    ' Skips two bytes past where st stands after SetHeader to reach the first
                    ' event record. Each record is then two bytes: a gas code and an event code.
                    st = st + 2       '' Start
                    '----------------------------------
                    Do While st < FlashData.Length
                        ' A 0xFF byte marks the erased tail of the block and ends its events.
                        If FlashData(st) = &HFF Then Exit Do
                        ' A parse error returns False and ends only this block, instead of
                        ' aborting the whole file.
                        If Not SetEventData(FlashData, st, logOleDB) Then Exit Do

                        ' The loop also ends once st reaches the block size, or the buffer length
                        ' if that comes first.
                        If st >= LG_ALARM_EVENT_SZ Then Exit Do
                    Loop
                End If

                '-----------------------------------------------------
                If mDataCount > 0 Then InsertAlarmEvent(logOleDB)

            Next

            logOleDB.CommitSubTrans()
            Return 0


        Catch ex As Exception
            ' After logging, the rollback undoes every row inserted from this file, so a failed
            ' read leaves none of its data behind.
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' Runs on both the success and the failure path, so the file number is released either
            ' way.
            FileClose(fn)
        End Try


    End Function


    ''' <summary>
    ''' Reads one two-byte record at st and advances st by two through ByRef, so the caller's loop
    ''' resumes at the next record.
    ''' </summary>
    Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean

        ' Any exception, such as an index beyond vData, is caught and reported as False.
        ' mDataCount is raised only after both fields are set.
        Try
            '----------------------------

            GasDatas(mDataCount).GasNo = vData(st) - &H70   'Alarm Events Zone A~B 112~113
            ' For example, a code byte of 0x71 minus 0x70 gives GasNo 1.
            st = st + 1
            ' The raw event byte is mapped through CheckToEventValue before it is stored.
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(vData(st))
            st = st + 1

            ' Every event takes the header date rather than a time of its own. The Alarm_Event
            ' duplicate check can therefore tell events in one block apart only by gas and type.
            GasDatas(mDataCount).Dates = GasBase.Dates

            mDataCount = mDataCount + 1

            Return True

        Catch ex As Exception

            Return False
        End Try

    End Function

    '///////////////////////////////////////////////////////////////////////////////
    '// Function : Insert Alarm Events Data Head Data
    '///////////////////////////////////////////////////////////////////////////////
    Private Sub InsertAlarmEvent(ByVal logOleDB As General.OleDbCon)

        ' Makes sure an alarm-event Log_Head row exists, then adds each buffered event to
        ' Alarm_Event, linked by RelNo and skipping events already stored.
        Dim RelNo As Long
        Dim nGas As Integer, Count As Long
        Dim Sql As String
        Dim Seq As Object
        Dim nRow As Long

        '-----------------------------
        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)
        ' A non-negative CheckDuplicate result is the matching header's number and is used
        ' directly as RelNo. Only a negative result creates a new header.
        If RelNo < 0 Then

            '-----------------------------
            Sql = "SELECT MAX(SEQNO)+1"
            Sql = Sql & " FROM Log_Head"
            Seq = logOleDB.SelectSqlScalar(Sql)
            If Seq Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CLng(Seq)
            End If

            Sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            Sql = Sql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            Sql = Sql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            Sql = Sql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            Sql = Sql & ") Values ("

            Sql = Sql & RelNo & ","
            ' The event header gets the fixed name 'Alarm Events' and folder '-----' instead of
            ' GasBase.Names and FolderID.
            Sql = Sql & "'Alarm Events',"
            Sql = Sql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            Sql = Sql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            Sql = Sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            Sql = Sql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            Sql = Sql & CStr(HeaderTypeEnums.enumHeadAlarmEvent) & ","
            Sql = Sql & "'" & Model & "',"
            Sql = Sql & RomNumber.Read & ","
            Sql = Sql & GasBase.Interval & ","
            Sql = Sql & GasBase.Sampling & ","
            Sql = Sql & "'-----',"
            Sql = Sql & GasBase.Dcount & ","
            Sql = Sql & GasBase.LunchBreak & ","
            Sql = Sql & GasBase.LEL_lo & ","
            Sql = Sql & GasBase.LEL_hi & ","
            Sql = Sql & GasBase.ppm_lo & ","
            Sql = Sql & GasBase.ppm_hi & ","
            Sql = Sql & GasBase.vol_lo & ","
            Sql = Sql & GasBase.vol_hi & ","

            For nGas = 0 To SensorCount - 1
                Sql = Sql & "'" & IIf(Len(GasLists(nGas).Names) > 0, Replace(GasLists(nGas).Names, "'", "''"), " ") & "','"
                Sql = Sql & GasLists(nGas).FullScale & "','"
                Sql = Sql & GasLists(nGas).Digit & "',"
                Sql = Sql & IIf(GasLists(nGas).Enabled = True, "True", "False") & ","
                Sql = Sql & GasLists(nGas).Points & ",'"
                Sql = Sql & IIf(Len(GasLists(nGas).Units) > 0, Replace(GasLists(nGas).Units, "'", "''"), " ") & "','"
                Sql = Sql & GasLists(nGas).Max & "','"
                Sql = Sql & GasLists(nGas).Avr & "','"
                Sql = Sql & GasLists(nGas).Min & "',"
                Sql = Sql & "#" & Format(GasLists(nGas).MaxDate, LocaleDateFormat) & "#,"
                Sql = Sql & "#" & Format(GasLists(nGas).MinDate, LocaleDateFormat) & "#,'"
                Sql = Sql & GasLists(nGas).Warning & "','"
                Sql = Sql & GasLists(nGas).Alarm & "','"
                Sql = Sql & GasLists(nGas).Stel & "','"
                Sql = Sql & GasLists(nGas).Twa & "',"
                Sql = Sql & GasLists(nGas).Ratio & ","

                Sql = Sql & GasLists(nGas).IR_Hi_FullScale & ","
                Sql = Sql & GasLists(nGas).IR_Hi_Chg & ","
                Sql = Sql & GasLists(nGas).IR_Hi_Point & ",'"
                Sql = Sql & Replace(GasLists(nGas).IR_Hi_Unit, "'", "''") & "'"

                Sql = Sql & IIf(nGas = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(Sql)

        End If


        ' Walks the first mDataCount entries of GasDatas, which the parser filled in record order.
        For nRow = 0 To mDataCount - 1
            Sql = "SELECT count(*)"
            Sql = Sql & " FROM Alarm_Event"
            Sql = Sql & " Where RelNo=" & RelNo
            Sql = Sql & " And GasNo=" & GasDatas(nRow).GasNo
            Sql = Sql & " And Dates=#" & Format(GasDatas(nRow).Dates, LocaleDateFormat) & "#"
            Sql = Sql & " And Alarm_Type = " & GasDatas(nRow).Events & ";"
            Seq = logOleDB.SelectSqlScalar(Sql)
            ' An insert happens only when no row has the same RelNo, GasNo, Dates and Alarm_Type.
            ' Reading the same dump again therefore adds no duplicate events.
            If Seq = 0 Then
                Sql = "SELECT MAX(SEQNO)+1"
                Sql = Sql & " FROM Alarm_Event"
                ' Event keys use the same MAX+1 scheme as the header, starting at 1 on an empty
                ' table.
                Seq = logOleDB.SelectSqlScalar(Sql)
                If Seq Is DBNull.Value Then
                    Count = 1
                Else
                    Count = CLng(Seq)
                End If

                Sql = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                Sql = Sql & Count & "," & RelNo & ","
                Sql = Sql & GasDatas(nRow).GasNo & ","
                ' GasNo indexes GasLists directly. A gas code outside the sensor list throws here,
                ' and the exception reaches the caller's Catch, which rolls back the file.
                Sql = Sql & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(nRow).GasNo).Names, GasLists(GasDatas(nRow).GasNo).Units, GasLists(GasDatas(nRow).GasNo).FullScale, GasLists(GasDatas(nRow).GasNo).Points), "'", "''") & "',"
                Sql = Sql & GasDatas(nRow).Events & ","
                Sql = Sql & "#" & Format(GasDatas(nRow).Dates, LocaleDateFormat) & "#)"
                logOleDB.ExecuteSql(Sql)
            End If
        Next
    End Sub

#End Region

    '///////////////////////////////////////////////////////////////////////////////
    '// Function : File Read Trouble Events Sector
    '///////////////////////////////////////////////////////////////////////////////
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer

        ' Uses the same block walk as AlarmEventFileRead, over the trouble sector with
        ' LG_TROUBLE_EVENT_SZ blocks. It reuses SetEventData and hands the buffer to
        ' InsertTroubleEvent.
        Dim fn As Integer
        Dim FlashData() As Byte
        Dim Address As Long
        Dim TrendFoundSp As Long
        Dim TrendFoundEp As Long
        Dim st As Integer

        Try
            logOleDB.Begin()
            fn = FreeFile()    ' Get unused file number.

            ' Open file.
            FileOpen(fn, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Find trend empty position
            FlashData = getFlashDump(fn, EventTroubleSectorEp, 2)
            ' Two 0xFF bytes at the sector end point select the sector start as TrendFoundEp;
            ' otherwise the end point is kept.
            If (FlashData(0) = &HFF And FlashData(1) = &HFF) Then
                TrendFoundEp = EventTroubleSectorSp
            Else
                TrendFoundEp = EventTroubleSectorEp
            End If

            For Address = EventTroubleSectorSp To EventTroubleSectorEp + EventTroubleSectorSz - 1 Step LG_TROUBLE_EVENT_SZ

                FlashData = getFlashDump(fn, Address, LG_TROUBLE_EVENT_SZ)
                ' As in the alarm sector, only blocks tagged 0xEE 0xEE are parsed.
                If FlashData(0) = &HEE And FlashData(1) = &HEE Then

                    TrendFoundSp = CLng(FlashData(2)) * 256 + CLng(FlashData(3))
                    Call ClearHeaderBuffer()
                    Call ClearEventBuffer()

                    st = 0
                    SetHeader(FlashData, st, logOleDB, 2)

                    st = st + 2       ' Start
                    '----------------------------------
                    Do While st < FlashData.Length
                        If FlashData(st) = &HFF Then Exit Do
                        If Not SetEventData(FlashData, st, logOleDB) Then Exit Do

                        ' The loop also ends once st reaches the trouble block size, or the buffer
                        ' length if that comes first.
                        If st >= LG_TROUBLE_EVENT_SZ Then Exit Do
                    Loop
                End If

                '-----------------------------------------------------
                If mDataCount > 0 Then InsertTroubleEvent(logOleDB)

            Next

            ' The commit covers every trouble event inserted from this file; any exception instead
            ' returns -9 after a rollback.
            logOleDB.CommitSubTrans()
            Return 0


        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fn)
        End Try


    End Function

End Class
