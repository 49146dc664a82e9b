' Decodes calibration-history records from a binary flash-dump file into per-gas buffers, and
' writes power-event and calibration data into an OLE DB log database. CalibrationHistoryFileRead
' walks the dump in fixed-size pages. GetHeader and SetHeader load each page header, and
' SetCalData decodes the page's records into GasDataHist, mDates and GasLists. Records are
' buffered under mCount until the header date changes or the file ends, and InsertCalHist then
' writes them out. The methods share GasBase, GasLists, mDates and mCount, so buffers must be
' cleared after each flush. InsertPowerEvent finds or creates a Log_Head row and adds only those
' Power_Event rows whose dates are not already stored.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Management
Imports DockingE2.BaseCommunication
Imports DockingE2.ClsTools
Imports System.Math

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "global variables"
#End Region

#Region "Power event insert"
    ''' <summary>
    ''' Writes the buffered power events (GasDatas, mDataCount) under one Log_Head row of the power
    ''' header type, reusing an existing header when CheckDuplicate finds one.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As General.OleDbCon)
        Dim i As Integer, k As Long
        Dim SeqNo As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        Dim sSeq, SQLString As String, mExec As Object

        ' A negative SeqNo from CheckDuplicate means no matching header exists yet, so a new one
        ' is inserted.
        If SeqNo < 0 Then
            'INSERT LOG_HEAD
            sSeq = "SELECT MAX(SEQNO)+1"
            sSeq &= " FROM Log_Head"
            mExec = logOleDB.SelectSqlScalar(sSeq)
            ' MAX over an empty table yields DBNull, so the first header gets SeqNo 1.
            If mExec Is DBNull.Value Then
                SeqNo = 1
            Else
                SeqNo = mExec
            End If
            ' The VALUES list below must follow this column order exactly: 21 header columns, then
            ' 20 columns for each of the six gases.
            SQLString = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            SQLString &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SQLString &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SQLString &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            SQLString &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            SQLString &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            SQLString &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            SQLString &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            SQLString &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            SQLString &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            SQLString &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            SQLString &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            SQLString &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            SQLString &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            SQLString &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            SQLString &= "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
            SQLString &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            SQLString &= "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            SQLString &= "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
            SQLString &= ") Values ("
            SQLString &= SeqNo & ","
            SQLString &= "'Power Events',"
            ' Dates and Last both start at the current time; later calls only move Last forward.
            SQLString &= "#" & Format(Now, LocaleDateFormat) & "#,"
            SQLString &= "#" & Format(Now, LocaleDateFormat) & "#,"
            SQLString &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SQLString &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SQLString &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            SQLString &= CStr(HeaderTypeEnums.enumHeadPower) & ","
            SQLString &= "'" & Replace(Model, "'", "''") & "',"
            SQLString &= RomNumber.Read & ","
            ' Interval and Sampling are 0 and FolderID gets a dash placeholder; the eight zeros
            ' after it fill Dcount, LunchBreak and the six LEL/ppm/vol range columns.
            SQLString &= "0,"
            SQLString &= "0,"
            SQLString &= "'-----',"
            SQLString &= "0,"
            SQLString &= "0,"
            SQLString &= "0,"
            SQLString &= "0,"
            SQLString &= "0,"
            SQLString &= "0,"
            SQLString &= "0,"
            SQLString &= "0,"
            ' Each pass appends one gas slot's 20 values in column order, so index 0 maps to Gas1
            ' and index 5 to Gas6.
            For i = 0 To 5
                ' An empty name becomes a single space, and embedded single quotes are doubled so
                ' the SQL literal stays intact.
                SQLString &= "'" & Replace(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " "), "'", "''") & "',"
                SQLString &= GasLists(i).FullScale & ","
                SQLString &= GasLists(i).Digit & ","
                SQLString &= IIf(GasLists(i).Enabled, "True", "False") & ","
                SQLString &= GasLists(i).Points & ",'"
                SQLString &= Replace(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " "), "'", "''") & "',"
                SQLString &= GasLists(i).Max & ","
                SQLString &= GasLists(i).Avr & ","
                SQLString &= GasLists(i).Min & ","
                SQLString &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#"
                SQLString &= Format(GasLists(i).MinDate, LocaleDateFormat) & "#,"
                SQLString &= GasLists(i).Warning & ","
                SQLString &= GasLists(i).Alarm & ","
                SQLString &= GasLists(i).Stel & ","
                SQLString &= GasLists(i).Twa & ","
                SQLString &= GasLists(i).Ratio & ","
                SQLString &= GasLists(i).IR_Hi_FullScale & ","
                SQLString &= GasLists(i).IR_Hi_Chg & ","
                SQLString &= GasLists(i).IR_Hi_Point & ",'"
                ' Only the sixth gas closes the statement with ");"; every earlier one ends with a
                ' comma.
                SQLString &= Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'" & IIf(i = 5, ");", ",")
            Next
        Else
            ' For an existing header, only its LAST timestamp is refreshed.
            SQLString = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & SeqNo
        End If
        logOleDB.ExecuteSql(SQLString)

        ' INSERT ONLY NEWER DATE
        For k = 0 To mDataCount - 1
            ' A row counts as already stored when one exists for this header (RelNo) with the same
            ' timestamp, so re-reading the same events adds nothing.
            mExec = logOleDB.SelectSqlScalar("SELECT count(*)" & _
                                             " FROM Power_Event" & _
                                             " Where RelNo=" & SeqNo & _
                                             " And Dates=#" & Format(GasDatas(k).Dates, LocaleDateFormat) & "# ;")
            If mExec = 0 Then
                Dim seqPowerEvent As Long
                sSeq = "SELECT MAX(SEQNO)+1"
                sSeq &= " FROM Power_Event"
                ' The next SeqNo is recomputed for every insert, so each new row sees the rows
                ' added earlier in this loop.
                mExec = logOleDB.SelectSqlScalar(sSeq)
                If mExec Is DBNull.Value Then
                    seqPowerEvent = 1
                Else
                    seqPowerEvent = mExec
                End If

                SQLString = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                SQLString &= seqPowerEvent & ","
                SQLString &= SeqNo & ","
                ' LogCnt receives the record's GasNo and Power_Type receives its Events value.
                SQLString &= GasDatas(k).GasNo & ","
                SQLString &= "#" & Format(GasDatas(k).Dates, LocaleDateFormat) & "#,"
                SQLString &= GasDatas(k).Events & ");"
                logOleDB.ExecuteSql(SQLString)
            End If
        Next
    End Sub
#End Region



#Region "Calibration History"
    ''' <summary>
    ''' Prepares a header for a calibration-error entry and sets mCount to 1, so exactly one history
    ''' slot (index 0) carries the given date.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        GasBase.LogNo = 0
        ' Station and User are 1-based selections, hence the -1 when indexing the lists.
        GasBase.StationID = StationID.Read.List(Station_User.Read.Station - 1)
        GasBase.UserID = UserID.Read.List(Station_User.Read.User - 1)
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0
        mDates(0) = dates
        mCount = 1
    End Sub

    ''' <summary>
    ''' Reads the calibration sectors of a dump file and stores their history; returns 0 on success
    ''' or -9 after logging and rolling back.
    ''' </summary>
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As Date, ByVal logOleDB As General.OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer
        Dim fnum, pos, ret As Integer
        Dim m_sp As Long
        Dim iaddr As Long
        Dim bData() As Byte
        Dim hist_cnt As Long
        Try
            ' With subtrans the whole read runs as a sub-transaction of the caller's; otherwise it
            ' opens its own transaction, and each flush below is nested inside it as a
            ' sub-transaction.
            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If
            fnum = FreeFile()
            FileOpen(fnum, fpath, OpenMode.Binary, OpenAccess.Read)
            bData = getFlashDump(fnum, CalibrationSectorEp, 2)
            If bData(0) = 255 And bData(1) = 255 Then
                m_sp = CalibrationSectorSp
            Else
                m_sp = CalibrationSectorEp
            End If

            ClearHeaderBuffer()
            ClearHistBuffer()

            ' Covers every page from the start sector through the end of the last sector, one
            ' LG_CALIBRATION_SZ block at a time.
            For iaddr = CalibrationSectorSp To CalibrationSectorEp + CalibrationSectorSz - 1 Step LG_CALIBRATION_SZ
                bData = getFlashDump(fnum, iaddr, LG_CALIBRATION_SZ)
                ' Only pages beginning with two 238 bytes hold history; other pages are skipped
                ' whole.
                If bData(0) = 238 And bData(1) = 238 Then ' page start
                    m_lastCalpage = iaddr
                    ' Big-endian 16-bit count from bytes 2–3, e.g. 0x01,0x02 gives 258.
                    hist_cnt = CType(bData(2), Long) * 256 + bData(3) ' kind of serial no. 
                    pos = 0
                    GetHeader(bData, pos, 2)
                    ' A page whose date differs from the buffered one starts a new group, so the
                    ' buffered records are written first; 1/1/1900 marks an empty buffer with
                    ' nothing to flush.
                    If GasBase.Dates <> #1/1/1900# AndAlso tmpGasBase.Dates <> GasBase.Dates Then
                        If mCount > 0 Then
                            If Not subtrans Then logOleDB.Begin()
                            InsertCalHist(logOleDB, cradle, calDatePc)
                            If Not subtrans Then logOleDB.CommitSubTrans()
                        End If
                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If

                    pos = 0
                    ' SetHeader and GetHeader both read from offset 0 of the page; records start
                    ' two bytes after the position SetHeader leaves.
                    SetHeader(bData, pos, logOleDB, 2)
                    pos += 2

                    Do
                        ' A 238 pair inside the page is a marker and is stepped over; a 255 byte
                        ' means erased space, so no further records follow.
                        If bData(pos) = 238 And bData(pos + 1) = 238 Then pos += 2
                        If bData(pos) = 255 Then Exit Do

                        ' A record that fails to decode ends the page, but the records already
                        ' buffered are kept.
                        If Not SetCalData(bData, pos, logOleDB) Then Exit Do
                        ' A page ends when its records reach its last byte, which holds no
                        ' record, or step past it, or a 255 byte follows the last record.
                        If pos >= LG_CALIBRATION_SZ - 1 Then Exit Do

                    Loop
                End If
            Next

            ' Flushes the last group, which no later date change would trigger.
            If mCount > 0 Then
                If Not subtrans Then logOleDB.Begin()
                InsertCalHist(logOleDB, cradle, calDatePc)
                If Not subtrans Then logOleDB.CommitSubTrans()
            End If

            If subtrans Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If
            ret = 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            If subtrans Then
                logOleDB.RollbackSubTrans()
            Else
                logOleDB.RollbackTrans()
            End If
            ret = -9

        Finally
            ' Runs on both success and failure, so the dump file is never left open.
            FileClose(fnum)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Decodes one 10-byte record at st into the next history slot, advances st past it and returns
    ''' False if decoding throws.
    ''' </summary>
    Public Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean
        Dim unitTag As Integer
        Dim tmpVal As Long
        Dim ptr As Integer
        Dim pNum As Integer
        Try
            ' The first byte selects the gas slot, offset by 96, so 96 is gas 0 and 98 is gas 2.
            ptr = vData(st) - 96
            pNum = GasLists(ptr).Points
            If mCount > 0 Then
                ' A record with the same date as the previous slot overwrites that slot (mCount
                ' drops here and rises again below), so all gases of one calibration share a
                ' single slot.
                If mDates(mCount - 1) = GasBase.Dates Then
                    mCount -= 1
                End If
            End If
            mDates(mCount) = GasBase.Dates
            ' Two 254 bytes mean no reading was taken.
            If vData(st + 1) = 254 And vData(st + 2) = 254 Then
                GasDataHist(ptr, mCount).Before = enumGasEventIMPOSSIBLE
            Else
                ' Big-endian raw code converted by code2ppm and then scaled by the gas's decimal
                ' points, e.g. a result of 1234 with 1 point gives 123.4.
                tmpVal = g_ClsOther.code2ppm(vData(st + 1) * &H100& + vData(st + 2))
                GasDataHist(ptr, mCount).Before = tmpVal / (10 ^ pNum)
            End If
            If vData(st + 3) = 254 And vData(st + 4) = 254 Then
                GasDataHist(ptr, mCount).After = enumGasEventIMPOSSIBLE
            Else
                tmpVal = g_ClsOther.code2ppm(vData(st + 3) * &H100& + vData(st + 4))
                GasDataHist(ptr, mCount).After = tmpVal / (10 ^ pNum)
            End If

            st += 5
            ' Two 221 bytes mean the record has no IR high-range block; otherwise the next five
            ' bytes hold full scale, change and a unit/point tag.
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                unitTag = vData(st + 4)
                ' Low nibble of the tag is the decimal-point count; e.g. tag 0x21 gives 1 point.
                GasLists(ptr).IR_Hi_Point = (unitTag And 1) + (unitTag And 2) + (unitTag And 4) + (unitTag And 8)
                ' High nibble is the unit code; tag 0x21 gives 2, so ppm.
                unitTag = IIf((unitTag And 16) = 16, 1, 0) + IIf((unitTag And 32) = 32, 2, 0) + IIf((unitTag And 64) = 64, 4, 0) + IIf((unitTag And 128) = 128, 8, 0)
                Select Case unitTag
                    Case 0
                        GasLists(ptr).IR_Hi_Unit = "vol%"
                    Case 1
                        GasLists(ptr).IR_Hi_Unit = "%LEL"
                    Case 2
                        GasLists(ptr).IR_Hi_Unit = "ppm"
                    Case 3
                        GasLists(ptr).IR_Hi_Unit = "ppb"
                    Case Else
                        GasLists(ptr).IR_Hi_Unit = " "
                End Select

                ' Big-endian value scaled by the IR point count, e.g. 0x03,0xE8 (1000) with 1
                ' point gives 100.0.
                GasLists(ptr).IR_Hi_FullScale = ((vData(st) * &H100&) + vData(st + 1)) / (10 ^ GasLists(ptr).IR_Hi_Point)
                GasLists(ptr).IR_Hi_Chg = ((vData(st + 2) * &H100&) + vData(st + 3)) / (10 ^ GasLists(ptr).IR_Hi_Point)
            Else
            End If

            mCount += 1
            ' Steps over the five IR bytes whether or not they were present, so every record
            ' occupies 10 bytes.
            st += 5

            Return True
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            ' False makes the page loop stop reading that page.
            Return False
        End Try

    End Function

#End Region
End Class
