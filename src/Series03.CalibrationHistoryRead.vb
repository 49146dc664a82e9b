' Reads calibration history from a binary flash dump file and writes bump-test history rows into
' an OleDb log database. CalibrationHistoryFileRead walks the calibration pages, and SetCalData
' decodes each record into the shared buffers mDates, GasDataHist and mCount. Whenever a page
' header's date differs from the group already gathered, those buffers are flushed through
' InsertCalHist and then cleared. InsertBumpHist reads the same buffers and writes a Log_Head row
' plus one bump row per gathered date. The flag subtrans selects whether the whole read joins an
' outer sub-transaction or runs its own transaction with a sub-transaction per flush.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports DockingE2.General
Imports DockingE2.SQL

Partial Public Class Series03
    Inherits BaseDevice
    '---------------------------------------------------------------------
#Region "Class Variable"
    '---------------------------------------------------------------------
#End Region
    '---------------------------------------------------------------------
#Region "Devices Log - OleDB [Calibration]"
    '---------------------------------------------------------------------
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As DateTime, ByVal logOleDB As General.OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer
        Dim iFileNo As Integer
        Dim CalBuff() As Byte
        Dim iPosi As Long
        Dim iTopPosi As Long
        Dim Cnt As Integer
        Dim ex As Exception
        Dim tmpPage As Long
        ' With subtrans set, the read joins the caller's transaction through Begin; otherwise it
        ' opens its own with BeginTrans. The commit and the rollback at the end use the same
        ' pairing.
        Try
            If (subtrans = True) Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If
            iFileNo = FreeFile()
            FileOpen(iFileNo, fpath, OpenMode.Binary, OpenAccess.Read)
            CalBuff = getFlashDump(iFileNo, CalibrationSectorEp, 2)           'Caution Last Data Page
            If CalBuff(0) = &HFF& And CalBuff(1) = &HFF& Then
                iTopPosi = CalibrationSectorSp 'Blank page
            Else
                iTopPosi = CalibrationSectorEp
            End If

            ' Both buffers are emptied before the walk, so nothing gathered by an earlier read
            ' reaches the first flush.
            ClearHeaderBuffer()
            ClearHistBuffer()

            ' Pages are visited in steps of LG_CALIBRATION_SZ, from CalibrationSectorSp through
            ' the last byte of the sector that starts at CalibrationSectorEp. Only pages whose
            ' first two bytes are 0xEE 0xEE are parsed.
            For iPosi = CalibrationSectorSp To (CalibrationSectorEp + CalibrationSectorSz - 1) Step LG_CALIBRATION_SZ
                CalBuff = getFlashDump(iFileNo, iPosi, LG_CALIBRATION_SZ)
                If CalBuff(0) = &HEE And CalBuff(1) = &HEE Then
                    ' After the walk this holds the offset of the last page that started with the
                    ' 0xEE 0xEE marker.
                    m_lastCalpage = iPosi

                    tmpPage = CalBuff(2) * 256 + CalBuff(3)

                    Cnt = 0
                    ' When GasBase still has its 1900-01-01 date, or its date equals tmpGasBase's,
                    ' the gathered records stay in the buffers. Otherwise they are written out and
                    ' cleared before this page's header takes over.
                    Call GetHeader(CalBuff, Cnt, 2)
                    '前回の読み込み
                    If GasBase.Dates = #1/1/1900# OrElse tmpGasBase.Dates = GasBase.Dates Then
                        '初回とPreとCurが等しい場合省く
                    Else

                        ' In the own-transaction mode, each flush runs in its own sub-transaction
                        ' inside the outer BeginTrans.
                        If mCount > 0 Then

                            If subtrans = False Then
                                logOleDB.Begin()
                            End If

                            InsertCalHist(logOleDB, cradle, calDatePc)
                            If subtrans = False Then
                                logOleDB.CommitSubTrans()
                            End If
                        End If
                        ' The buffers are cleared only after a flush, so records from pages that
                        ' share a date accumulate into one group.
                        Call ClearHeaderBuffer()
                        Call ClearHistBuffer()
                    End If

                    Cnt = 0
                    ' SetHeader advances Cnt through the header, and the extra 2 steps past the
                    ' following bytes to the first record.
                    Call SetHeader(CalBuff, Cnt, logOleDB, 2)
                    Cnt = Cnt + 2

                    ' The loop steps over any 0xEE 0xEE marker inside the page. It stops at a 0xFF
                    ' byte, at a record SetCalData fails to decode, or once Cnt reaches the final
                    ' byte of the page.
                    Do
                        If CalBuff(Cnt) = &HEE And CalBuff(Cnt + 1) = &HEE Then
                            Cnt = Cnt + 2
                        End If
                        If CalBuff(Cnt) = &HFF& Then Exit Do
                        If Not SetCalData(CalBuff, Cnt, logOleDB) Then Exit Do
                        ' The last byte holds no record, and a record of an unstored sensor may
                        ' step past the page end.
                        If (Cnt >= LG_CALIBRATION_SZ - 1) Then
                            Exit Do
                        End If
                    Loop
                End If
            Next


            ' The last group has no later header with a different date, so it is flushed here.
            If mCount > 0 Then

                If subtrans = False Then
                    logOleDB.Begin()
                End If

                InsertCalHist(logOleDB, cradle, calDatePc)
                If subtrans = False Then
                    logOleDB.CommitSubTrans()
                End If
            End If

            If subtrans = True Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If
            Return 0
        Catch ex
            ' Any exception rolls back the whole read in the matching mode and returns -9, while
            ' success returns 0.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            If subtrans = True Then
                logOleDB.RollbackSubTrans()
            Else
                logOleDB.RollbackTrans()
            End If
            Return -9
        Finally
            ' The file is closed in Finally, so both the success path and the failure path release
            ' the file number.
            FileClose(iFileNo)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one record starting at st and moves st to the next record. It fills the slot mCount
    ''' of GasDataHist and mDates for the sensor that the record names.
    ''' </summary>
    Public Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean
        '/* CALIBRATION RECORD - appears multiple times per page */
        Try
            Dim seqNo As Integer
            Dim gasNo As Integer
            Dim reading As Long
            Dim tmpPoints As Integer

            ' st moves by 2, so the gas byte is the original st+2. The two readings follow at
            ' +3..+4 and +5..+6, and the judge byte of an after-test record sits at +7.
            seqNo = (vData(st + 2) * 256) + vData(st + 3)
            st = st + 2

            ' The gas byte carries both the sensor index and the phase. For example, 0x72 gives
            ' sensor 2 after the test, and 0x61 gives sensor 1 before it.
            If vData(st) >= &H70 Then
                gasNo = vData(st) - &H70
                GasBase.Sampling = 1                    'After Test
            Else
                gasNo = vData(st) - &H60
                GasBase.Sampling = 0                    'Before Test
            End If

            ' Sensors whose Points is -101 get no data, but st still advances below so parsing
            ' stays aligned.
            tmpPoints = GasLists(gasNo).Points
            If tmpPoints <> -101 Then
                ' A record with the same date as the previous slot reuses that slot. Several
                ' sensors from one test therefore fill one row of GasDataHist.
                If mCount > 0 Then
                    If mDates(mCount - 1) = GasBase.Dates Then
                        mCount = mCount - 1
                    End If
                End If

                mDates(mCount) = GasBase.Dates


                ' The first reading goes to After for an after-test record and to Before for a
                ' before-test record. The second reading goes to the other field. A pair of 0xFE
                ' bytes stores enumGasEventIMPOSSIBLE instead of a value.
                If vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                    If GasBase.Sampling = 1 Then        'After Test
                        GasDataHist(gasNo, mCount).After = enumGasEventIMPOSSIBLE            'EOR
                    Else
                        GasDataHist(gasNo, mCount).Before = enumGasEventIMPOSSIBLE           'EOR
                    End If
                Else
                    ' The raw big-endian code passes through code2ppm and is then scaled by the
                    ' sensor's decimal places. For example, 123 with Points = 1 stores 12.3.
                    reading = g_ClsOther.code2ppm((vData(st + 1) * 256) + vData(st + 2))
                    If GasBase.Sampling = 1 Then        'After Test
                        GasDataHist(gasNo, mCount).After = CSng(reading / (10 ^ tmpPoints))
                    Else
                        GasDataHist(gasNo, mCount).Before = CSng(reading / (10 ^ tmpPoints))
                    End If
                End If

                If vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                    If GasBase.Sampling = 1 Then        'After Test
                        GasDataHist(gasNo, mCount).Before = enumGasEventIMPOSSIBLE           'EOR
                    Else
                        GasDataHist(gasNo, mCount).After = enumGasEventIMPOSSIBLE            'EOR
                    End If
                Else
                    reading = g_ClsOther.code2ppm((vData(st + 3) * 256) + vData(st + 4))
                    If GasBase.Sampling = 1 Then        'After Test
                        GasDataHist(gasNo, mCount).Before = CSng(reading / (10 ^ tmpPoints))
                    Else
                        GasDataHist(gasNo, mCount).After = CSng(reading / (10 ^ tmpPoints))
                    End If
                End If

                ' Only after-test records carry a judge byte, and it is stored plus one.
                ' Before-test rows get 0.
                If GasBase.Sampling = 1 Then        'After Test
                    GasDataHist(gasNo, mCount).BumpJudge = vData(st + 5) + 1
                Else
                    GasDataHist(gasNo, mCount).BumpJudge = 0
                End If
                mCount = mCount + 1
            End If
            ' to next record - either Before Caibration Record or Historical Record
            If GasBase.Sampling = 1 Then        'After Test
                ' Counted from the original st, an after-test record takes 8 bytes and a
                ' before-test record 7. For example, from st = 10 the next record starts at 18 or
                ' 17.
                st = st + 6
            Else
                st = st + 5
            End If
            Return True
        Catch ex As Exception
            ' Returning False, for example after an index past the buffer's end, ends the caller's
            ' loop for this page.
            SetCalData = False
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function

#End Region
    '---------------------------------------------------------------------
#Region "Devices Log - OleDB [Bump]"
    '---------------------------------------------------------------------
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)
        Dim i As Integer
        Dim bumpSeqNo As Long
        ' A negative result from CheckDuplicate means no matching bump-test header exists, so a
        ' new Log_Head row is created first.
        Dim RelNo As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        Dim strSql As String
        Dim objHead As Object
        Dim strHeadSql As String
        Dim idx As Integer
        Dim objBump As Object
        Dim strBumpSql As String

        If RelNo < 0 Then
            ' New keys are MAX(SEQNO)+1. An empty table gives DBNull, which starts the numbering
            ' at 1.
            strHeadSql = "SELECT MAX(SEQNO)+1"
            strHeadSql &= " FROM Log_Head"
            objHead = logOleDB.SelectSqlScalar(strHeadSql)
            If objHead Is DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CLng(objHead)
            End If
            strSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            strSql &= ") Values ("
            strSql = strSql & RelNo & ","
            ' The header gets the fixed name 'Bump Test', the bump-test type code and '-----' as
            ' FolderID. The remaining fields come from GasBase.
            strSql &= "'Bump Test',"
            strSql = strSql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strSql = strSql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            strSql = strSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSql = strSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strSql = strSql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            strSql = strSql & CStr(HeaderTypeEnums.enumHeadBumpTest) & ","
            strSql = strSql & "'" & Replace(Model, "'", "''") & "',"
            strSql = strSql & RomNumber.Read & ","
            strSql = strSql & GasBase.Interval & ","
            strSql = strSql & GasBase.Sampling & ","
            strSql &= "'-----',"
            strSql = strSql & GasBase.Dcount & ","
            strSql = strSql & GasBase.LunchBreak & ","
            strSql = strSql & GasBase.LEL_lo & ","
            strSql = strSql & GasBase.LEL_hi & ","
            strSql = strSql & GasBase.ppm_lo & ","
            strSql = strSql & GasBase.ppm_hi & ","
            strSql = strSql & GasBase.vol_lo & ","
            strSql = strSql & GasBase.vol_hi & ","
            ' Sensor settings are appended per sensor, and the statement is closed after the last
            ' one. Text values have single quotes doubled.
            For i = 0 To SensorCount - 1
                strSql = strSql & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                strSql = strSql & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                strSql = strSql & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                strSql = strSql & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                strSql = strSql & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ","
                strSql = strSql & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                strSql = strSql & IIf(i = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(strSql)
        End If

        ' Each gathered date becomes one bump row, unless a row with this RelNo and date already
        ' exists.
        For idx = 0 To mCount - 1
            strBumpSql = "SELECT count(*)"
            strBumpSql &= " FROM bump"
            strBumpSql = strBumpSql & " Where RelNo=" & RelNo
            strBumpSql = strBumpSql & " And Dates=#" & Format(mDates(idx), LocaleDateFormat) & "#"
            objBump = logOleDB.SelectSqlScalar(strBumpSql)
            If objBump = 0 Then
                strBumpSql = "SELECT MAX(SEQNO)+1"
                strBumpSql &= " FROM bump"
                objBump = logOleDB.SelectSqlScalar(strBumpSql)
                If objBump Is DBNull.Value Then
                    bumpSeqNo = 1
                Else
                    bumpSeqNo = CLng(objBump)
                End If
                strSql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                strSql &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                strSql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
                strSql &= ") Values ("
                strSql = strSql & bumpSeqNo & "," & RelNo & ",'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                ' The cradle, the PC date and err are written only when calDatePc is not the
                ' 1899-12-31 value and the row's date is on or after calDatePc. Otherwise the row
                ' gets an empty cradle, 1899-12-31 and 0.
                If calDatePc <> #12/31/1899# Then
                    If mDates(idx) >= calDatePc Then
                        strSql = strSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(idx), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                    Else
                        strSql = strSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(idx), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                Else
                    strSql = strSql & "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(idx), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                End If
                ' Slot idx of GasDataHist supplies each sensor's Before, After and BumpJudge
                ' values for this row.
                For i = 0 To SensorCount - 1
                    strSql = strSql & "'" & Replace(GasLists(i).Names, "'", "''") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & GasLists(i).Points & ",'" & Replace(GasLists(i).Units, "'", "''") & "'," & GasLists(i).Ratio & ","
                    strSql = strSql & GasLists(i).Enabled & ",'"
                    strSql = strSql & GasDataHist(i, idx).Before & "','"
                    strSql = strSql & GasDataHist(i, idx).After & "',"
                    strSql = strSql & GasDataHist(i, idx).BumpJudge & ","
                    strSql = strSql & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                    strSql = strSql & IIf(i = SensorCount - 1, ");", ",")
                Next
                logOleDB.ExecuteSql(strSql)
            End If
        Next
    End Sub

#End Region
End Class
