' Reads calibration history out of a binary flash dump and turns it into database rows.
' CalibrationHistoryFileRead scans the dump block by block and hands each record to SetCalData.
' SetCalData fills GasDataHist(sensor, mCount) and mDates, which are shared with the header
' buffers in GasBase and with InsertCalHist. Pending rows are flushed through InsertCalHist
' whenever a block's header date starts a new calibration, and once more at the end.
' MakeCalErrHeader seeds the same GasBase, mDates and mCount state for a single dated row.
Partial Public Class GX2012
    Inherits BaseDevice

#Region "未使用・未完成"

    Private Sub InsertLeakSnap(ByVal logOleDB As General.OleDbCon)

        Dim headSeqNo As Long = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadLeakSnapShot)
        If headSeqNo < 0 Then
            Dim maxseq As Object
            Dim sql As String
            Dim i As Integer
            sql = "SELECT MAX(SEQNO)+1"
            sql &= " FROM Log_Head"

            maxseq = logOleDB.SelectSqlScalar(sql)
            If maxseq Is DBNull.Value Then
                headSeqNo = 1
            Else
                headSeqNo = CLng(maxseq)
            End If

            sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sql &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sql &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sql &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sql &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sql &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sql &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sql &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sql &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sql &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            sql &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sql &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sql &= "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            sql &= ") Values ("

            sql &= headSeqNo & ","
            sql &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            sql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            sql &= CStr(HeaderTypeEnums.enumHeadLeakSnapShot) & ","
            If m_Customize.Read = 1 Then
                sql &= "'Gas Tracer',"
            Else
                sql &= "'GX-2012',"
            End If
            sql &= RomNumber.Read & ","
            sql &= GasBase.Interval & ","
            sql &= GasBase.Sampling & ","
            sql &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            sql &= GasBase.Dcount & ","
            sql &= GasBase.LunchBreak & ","
            sql &= GasBase.LEL_lo & ","
            sql &= GasBase.LEL_hi & ","
            sql &= GasBase.ppm_lo & ","
            sql &= GasBase.ppm_hi & ","
            sql &= GasBase.vol_lo & ","
            sql &= GasBase.vol_hi & ","

            For i = 0 To SensorCount - 1
                sql &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                sql &= GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                sql &= "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                sql &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sql &= GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ","
                sql &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                sql &= IIf(i = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(sql)

            '--- LEAK SNAP TAKE ITEM SAVE
            sql = "SELECT MAX(SEQNO)+1"
            sql &= " FROM LEAK"

            maxseq = logOleDB.SelectSqlScalar(sql)
            Dim leakSeqNo As Long
            If maxseq Is DBNull.Value Then
                leakSeqNo = 1
            Else
                leakSeqNo = CLng(maxseq)
            End If

            sql = "Insert Into LEAK (SeqNo,"
            sql &= "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates, FolderID, Mode ,"
            sql &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts) values ("
            sql &= leakSeqNo & "," & headSeqNo & ","
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"
            sql &= "#" & Format(Now, LocaleDateFormat) & "#,"
            sql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sql &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            sql &= IIf(GasBase.LunchBreak = 2, "'PEAK'", "'BASE'") & ","
            i = 3
            sql &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
            sql &= "'" & GasLists(i).FullScale & "',"
            sql &= "'" & GasLists(i).Digit & "',"
            sql &= GasLists(i).Points & ",'"
            sql &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
            sql &= IIf(GasLists(i).Enabled, "True", "False") & ","
            sql &= "'" & GasDatasSnap(i).Values & "',"
            sql &= GasDatasSnap(i).Events & ");"
            logOleDB.ExecuteSql(sql)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Builds the header for one calibration row at `dates` from the device's user, station, serial
    ''' and trend interval, with LogNo and LunchBreak zeroed. Setting mCount to 1 with mDates(0)
    ''' makes that one row the only buffered entry.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As DateTime)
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
    ''' Reads every calibration block from the dump at fpath into history rows. Returns 0 on
    ''' success, or -9 after logging and rolling back what it began.
    ''' </summary>
    Friend Function CalibrationHistoryFileRead(ByVal cradle As String, ByVal calDatePc As DateTime, ByVal logOleDB As General.OleDbCon, ByVal fpath As String, ByVal subtrans As Boolean) As Integer
        ' Declared outside the Try so the Finally block can close the file whichever path is
        ' taken.
        Dim lg_FNo As Integer                  'Log File Number

        Try

            ' With subtrans True the whole read runs inside one sub-transaction and is committed
            ' or rolled back with the SubTrans calls. Otherwise it runs in a top-level
            ' transaction, and each flush below is also wrapped in its own Begin/CommitSubTrans
            ' pair.
            If subtrans = True Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If

            ' FreeFile supplies an unused file number, and the dump is opened read-only in binary
            ' mode for getFlashDump to read by offset.
            lg_FNo = FreeFile()
            FileOpen(lg_FNo, fpath, OpenMode.Binary, OpenAccess.Read)

            'LGファイルがChr(255),Chr(255)の場合とそうでない場合があるので調べる
            Dim headerData() As Byte = getFlashDump(lg_FNo, CalibrationSectorEp, 2)
            Dim CalibrationSectorRealSts As Long
            If headerData(0) = &HFFUL And headerData(1) = &HFFUL Then
                CalibrationSectorRealSts = CalibrationSectorSp
            Else
                CalibrationSectorRealSts = CalibrationSectorEp
            End If

            ' Empties the header and history buffers first, so rows left from an earlier read or
            ' from MakeCalErrHeader are not flushed with this dump's first calibration.
            ClearHeaderBuffer()
            ClearHistBuffer()

            ' Walks block offsets from CalibrationSectorSp upward in steps of LG_CALIBRATION_SZ.
            ' The last block visited is the last start that is still at or below
            ' CalibrationSectorEp + CalibrationSectorSz - 1.
            For sectorCount As Long = CalibrationSectorSp To CalibrationSectorEp + CalibrationSectorSz - 1 Step LG_CALIBRATION_SZ

                ' Only blocks whose first two bytes are both &HEE are parsed; every other block is
                ' passed over without touching the buffers.
                Dim lg_buf() As Byte = getFlashDump(lg_FNo, sectorCount, LG_CALIBRATION_SZ)
                If lg_buf(0) = &HEE And lg_buf(1) = &HEE Then

                    ' After the loop this holds the offset of the last marked block found.
                    m_lastCalpage = sectorCount 'last calibration seg save

                    Dim headerChk As Long = lg_buf(2) * 256 + lg_buf(3)
                    Dim logdp As Integer = 0

                    GetHeader(lg_buf, logdp, 2)

                    ' A GasBase date equal to the sentinel literal, or equal to tmpGasBase's date,
                    ' keeps the buffered rows so this block's records join the same calibration.
                    ' Any other date first writes the pending rows and clears the buffers.
                    If GasBase.Dates = #1/1/1900# OrElse (tmpGasBase.Dates = GasBase.Dates) Then
                        'エラーの場合と同じ日付は記録しない
                    Else
                        If mCount > 0 Then
                            ' The per-flush Begin/CommitSubTrans is skipped under subtrans,
                            ' because the caller's sub-transaction already covers it.
                            If subtrans = False Then logOleDB.Begin()
                            InsertCalHist(logOleDB, cradle, calDatePc)
                            If subtrans = False Then logOleDB.CommitSubTrans()
                        End If
                        ClearHeaderBuffer()
                        ClearHistBuffer()
                    End If

                    ' logdp is reset so SetHeader reads the header from the block's start again.
                    ' The 2 bytes skipped after it bring logdp to the first record.
                    logdp = 0
                    SetHeader(lg_buf, logdp, logOleDB, 2)

                    logdp = logdp + 2
                    ' Each pass consumes one record. An embedded &HEE &HEE pair is stepped over, a
                    ' leading &HFF byte ends the block, and a False from SetCalData also ends it.
                    ' For example, a record tagged &H72 moves logdp on by 6 and a record tagged
                    ' &H61 moves it on by 5.
                    While True
                        If lg_buf(logdp) = &HEE And lg_buf(logdp + 1) = &HEE Then logdp = logdp + 2
                        If lg_buf(logdp) = &HFFUL Then Exit While   '未使用の場合は先頭がChr(255)
                        If Not SetCalData(lg_buf, logdp, logOleDB) Then Exit While
                        ' Ends the block at its last byte, which holds no record, or past its end.
                        ' A block with no &HFF terminator relies on this check.
                        If logdp >= LG_CALIBRATION_SZ - 1 Then Exit While
                    End While
                End If
            Next

            'Save 残り
            If mCount > 0 Then
                ' Writes the rows still buffered after the last date change, since the loop only
                ' flushes when a new date appears.
                If subtrans = False Then logOleDB.Begin()
                InsertCalHist(logOleDB, cradle, calDatePc)
                If subtrans = False Then logOleDB.CommitSubTrans()
            End If

            ' Commits with the call that matches how the transaction was begun.
            If subtrans = True Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            If subtrans = True Then
                logOleDB.RollbackSubTrans()
            Else
                logOleDB.RollbackTrans()
            End If
            Return -9

        Finally
            ' Runs after both the return of 0 and the return of -9, so the file number is released
            ' even when parsing or a database call throws.
            FileClose(lg_FNo)

        End Try
    End Function

    ''' <summary>
    ''' Decodes one calibration record at vData(st) into the history buffers and advances st past
    ''' it. Any exception, such as an index beyond vData or beyond GasLists, returns False and
    ''' leaves st unchanged, which makes the caller stop reading the block.
    ''' </summary>
    Public Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean
        Try

            Dim sensor As Integer
            Dim Point As Integer
            Dim i As Long
            ' The tag byte selects the sensor and the record kind. &H72 gives sensor 2 with
            ' Sampling 1, and &H61 gives sensor 1 with Sampling 0.
            If vData(st) >= &H70 Then
                sensor = vData(st) - &H70
                GasBase.Sampling = 1
            Else
                sensor = vData(st) - &H60
                GasBase.Sampling = 0
            End If

            ' Points is the sensor's decimal-place count. When it equals enumGasEventNONE the
            ' record is skipped and nothing is stored, but st still advances below.
            Point = GasLists(sensor).Points

            If Point = enumGasEventNONE Then
            Else

                ' Records carrying the same date share one row. If mDates(2) already equals
                ' GasBase.Dates while mCount is 3, mCount drops to 2 so this sensor fills row 2,
                ' and the increment below returns it to 3.
                If mCount > 0 Then
                    If mDates(mCount - 1) = GasBase.Dates Then mCount -= 1
                End If
                mDates(mCount) = GasBase.Dates

                ' For Sampling 1 the first value pair belongs to After and the second to Before;
                ' for Sampling 0 the order is reversed. A &HFE &HFE pair marks that side
                ' enumGasEventIMPOSSIBLE instead of storing a reading.
                If vData(st + 1) = &HFE And vData(st + 2) = &HFE Then '未使用データ
                    If GasBase.Sampling = 1 Then
                        GasDataHist(sensor, mCount).After = enumGasEventIMPOSSIBLE   '--- Alarm Set After FreshAir
                    Else
                        GasDataHist(sensor, mCount).Before = enumGasEventIMPOSSIBLE   '--- Alarm Set Before Test
                    End If

                Else
                    ' The two bytes form a big-endian code, high byte first, which code2ppm
                    ' converts. The Long result is then divided by 10 to the power Point, so a
                    ' result of 1234 with Point 2 is stored as 12.34.
                    i = g_ClsOther.code2ppm((vData(st + 1) * 256) + vData(st + 2))

                    'Analog値の保存
                    If GasBase.Sampling = 1 Then
                        GasDataHist(sensor, mCount).After = i / (10 ^ Point)
                    Else
                        GasDataHist(sensor, mCount).Before = i / (10 ^ Point)
                    End If

                End If

                If vData(st + 3) = &HFE And vData(st + 4) = &HFE Then '未使用データ
                    If GasBase.Sampling = 1 Then
                        GasDataHist(sensor, mCount).Before = enumGasEventIMPOSSIBLE   '--- Alarm Set Before Test
                    Else
                        GasDataHist(sensor, mCount).After = enumGasEventIMPOSSIBLE   '--- Alarm Set After FreshAir
                    End If

                Else
                    ' This is the same decoding as above, applied to the second pair at st+3 and
                    ' st+4.
                    i = g_ClsOther.code2ppm((vData(st + 3) * 256) + vData(st + 4))

                    'Analog値の保存
                    If GasBase.Sampling = 1 Then
                        GasDataHist(sensor, mCount).Before = i / (10 ^ Point)
                    Else
                        GasDataHist(sensor, mCount).After = i / (10 ^ Point)
                    End If

                End If

                If GasBase.Sampling = 1 Then
                    ' Only Sampling 1 records carry a judge byte, at st+5. Its value plus one is
                    ' stored, so a byte of 0 becomes 1 and the stored 0 stays reserved for
                    ' Sampling 0 rows.
                    GasDataHist(sensor, mCount).BumpJudge = vData(st + 5) + 1
                Else
                    GasDataHist(sensor, mCount).BumpJudge = 0 '0(clear)
                End If

                mCount += 1
            End If

            ' Sampling 1 records are 6 bytes long because of the judge byte, and Sampling 0
            ' records are 5. GasBase.Sampling keeps the kind of the last record parsed.
            If GasBase.Sampling = 1 Then
                st += 6
            Else
                st += 5
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
