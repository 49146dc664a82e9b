' Reads a calibration-history flash dump from a file and writes its records to an OleDb log
' database, and also writes buffered power-event records. CalibrationHistoryFileRead walks the
' calibration sector page by page and passes each marked page to GetHeader and SetHeader. It then
' feeds each record to SetCalData, which fills GasDataHist and mDates while mCount counts the
' filled slots. InsertCalHist flushes those slots whenever the header date changes, and once more
' at the end. Separately, SetPowerData fills GasDatas and mDataCount, which InsertPowerEvent
' writes as Power_Event rows under a Log_Head row.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Stores one power-event record at slot mDataCount and advances the count, so records are kept
    ''' in call order and GasDatas must already have room. Bytes 0-1 form a big-endian number
    ''' (0x01,0x2C gives 300), bytes from 2 go to logDate, and byte 8 equal to 1 sets Events.
    ''' Returns True whenever nothing throws.
    ''' </summary>
    Public Function SetPowerData(ByVal vData() As Byte) As Boolean

        With GasDatas(mDataCount)
            .GasNo = CLng(vData(0)) * 256 + CLng(vData(1))
            .Dates = logDate(vData, 2)
            .Events = IIf(vData(8) = 1, True, False)
        End With

        mDataCount += 1

        Return True

    End Function

    ''' <summary>
    ''' Writes the buffered power records under a Log_Head row of type enumHeadPower. A header found
    ''' by CheckDuplicate only has its LAST time refreshed; otherwise a new one is inserted. A
    ''' record is inserted only when no Power_Event row with the same RelNo and date exists, so
    ''' rereading the same dump adds no duplicates.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As General.OleDbCon)

        Dim sSql As String

        Dim lSeqNo As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        Dim ix As Integer

        If lSeqNo < 0 Then

            '다음값 구하기
            Dim o As Object
            ' MAX+1 yields DBNull on an empty table, so numbering then starts at 1.
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"
            o = logOleDB.SelectSqlScalar(sSql)
            If o Is System.DBNull.Value Then
                lSeqNo = 1
            Else
                lSeqNo = CLng(o)
            End If

            ' Text values have single quotes doubled before being embedded, while numbers are
            ' concatenated as they are and dates are wrapped in # as date literals.
            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sSql = sSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql = sSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSql = sSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sSql = sSql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sSql = sSql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            sSql = sSql & ") Values ("
            sSql = sSql & lSeqNo & ","
            sSql = sSql & "'Power Events',"
            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format(Now, LocaleDateFormat) & "#,"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, SQLNull.chkString16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, SQLNull.chkString16) & "',"
            sSql = sSql & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, SQLNull.chkString20), "'", "''") & "',"
            sSql = sSql & CStr(HeaderTypeEnums.enumHeadPower) & ","
            sSql = sSql & "'" & Replace(Model, "'", "''") & "',"
            sSql = sSql & RomNumber.Read & ","
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "'-----',"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"
            sSql = sSql & "0,"

            ' One group of sensor columns is appended per sensor, each followed by a comma except
            ' the last, which closes the statement.
            For ix = 0 To SensorCount - 1
                sSql = sSql & "'" & _
                       IIf(Len(GasLists(ix).Names) > 0, Replace(GasLists(ix).Names, "'", "''"), " ") & _
                       "','" & Replace(GasLists(ix).FullScale, "'", "''") & _
                       "','" & Replace(GasLists(ix).Digit, "'", "''") & _
                       "'," & IIf(GasLists(ix).Enabled, "True", "False") & _
                       ","
                sSql = sSql & GasLists(ix).Points & ",'" & _
                       IIf(Len(GasLists(ix).Units) > 0, Replace(GasLists(ix).Units, "'", "''"), " ") & _
                       "','"
                sSql = sSql & Replace(GasLists(ix).Max, "'", "''") & "','" & _
                       Replace(GasLists(ix).Avr, "'", "''") & "','" & _
                       Replace(GasLists(ix).Min, "'", "''") & "',"
                sSql = sSql & "#" & _
                       Format(GasLists(ix).MaxDate, LocaleDateFormat) & _
                       "#,#" & _
                       Format(GasLists(ix).MinDate, LocaleDateFormat) & _
                       "#,'"
                sSql = sSql & Replace(GasLists(ix).Warning, "'", "''") & "','" & _
                       Replace(GasLists(ix).Alarm, "'", "''") & "','" & _
                       Replace(GasLists(ix).Stel, "'", "''") & "','" & _
                       Replace(GasLists(ix).Twa, "'", "''") & "'," & _
                       GasLists(ix).Ratio & ","
                sSql = sSql & GasLists(ix).IR_Hi_FullScale & "," & _
                       GasLists(ix).IR_Hi_Chg & "," & _
                       GasLists(ix).IR_Hi_Point & ",'" & _
                       Replace(GasLists(ix).IR_Hi_Unit, "'", "''") & "'"

                sSql = sSql & IIf(ix = SensorCount - 1, ");", ",")
            Next

            logOleDB.ExecuteSql(sSql)

        Else

            ' An existing header keeps its SeqNo, so the power rows below still link to it through
            ' RelNo.
            sSql = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "#" & _
                    " where SeqNo = " & lSeqNo
            logOleDB.ExecuteSql(sSql)

        End If

        Dim lCount As Long
        Dim i As Long
        ' mDataCount is the number of slots SetPowerData has filled.
        For i = 0 To mDataCount - 1

            sSql = "SELECT count(*)"
            sSql = sSql & " FROM Power_Event"
            sSql = sSql & " Where RelNo=" & lSeqNo
            sSql = sSql & " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "# ;"
            Dim vCount As Object = logOleDB.SelectSqlScalar(sSql)

            ' Under Option Strict Off the Object count is compared directly, so zero means this
            ' header has no row for this date yet.
            If vCount = 0 Then

                '다음값 구하기
                Dim o As Object
                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM Power_Event"
                o = logOleDB.SelectSqlScalar(sSql)
                If o Is System.DBNull.Value Then
                    lCount = 1
                Else
                    lCount = CLng(o)
                End If

                sSql = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                sSql = sSql & lCount & ","
                sSql = sSql & lSeqNo & ","
                sSql = sSql & GasDatas(i).GasNo & ","
                sSql = sSql & "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#,"
                ' Events is a Boolean and is written as the text True or False.
                sSql = sSql & GasDatas(i).Events & ");"

                logOleDB.ExecuteSql(sSql)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Resets the header from the device's user, station and serial number and seeds one history
    ''' slot with the given date, so mCount starts at 1 and a later flush has one row to write.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)

        With GasBase

            .LogNo = 0

            .UserID = Me.User
            .StationID = Me.Station
            .SerialNo = Me.SerialNo

            .Interval = IntervalTrendCycle.Read
            .Dates = dates
            .LunchBreak = 0

            mDates(0) = dates
            mCount = 1

        End With

    End Sub

    ''' <summary>
    ''' Returns 0 after committing, or -9 after logging the exception and rolling back. With
    ''' subtrans True, all work runs inside one sub-transaction opened by Begin and closed by
    ''' CommitSubTrans. Otherwise a full transaction wraps everything, and each history flush gets
    ''' its own Begin/CommitSubTrans inside it.
    ''' </summary>
    Friend Function CalibrationHistoryFileRead( _
      ByVal cradle As String, _
      ByVal calDatePc As Date, _
      ByVal logOleDB As General.OleDbCon, _
      ByVal fpath As String, _
      ByVal subtrans As Boolean) As Integer

        Dim fp As Integer

        Try

            If subtrans Then
                logOleDB.Begin()
            Else
                logOleDB.BeginTrans()
            End If

            ' The file is closed in Finally whether the read succeeds or fails.
            fp = FreeFile()
            FileOpen(fp, fpath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)

            Dim buffer As Byte() = getFlashDump(fp, CalibrationSectorEp, 2)
            Dim spage As Long

            If buffer(0) = &HFFUI And buffer(1) = &HFFUI Then
                spage = CalibrationSectorSp
            Else
                spage = CalibrationSectorEp
            End If

            ClearHeaderBuffer()
            ClearHistBuffer()

            Dim eDump As Long
            ' Every page of the sector is visited, stepping LG_CALIBRATION_SZ bytes at a time;
            ' only pages starting with 0xEE 0xEE are read, the rest are skipped.
            For eDump = CalibrationSectorSp To CalibrationSectorEp + CalibrationSectorSz - 1 Step LG_CALIBRATION_SZ

                buffer = getFlashDump(fp, eDump, LG_CALIBRATION_SZ)

                If buffer(0) = &HEEUI And buffer(1) = &HEEUI Then

                    ' After the loop, m_lastCalpage holds the address of the last marked page.
                    m_lastCalpage = eDump

                    Dim logNo As Long = CLng(buffer(2)) * 256 + CLng(buffer(3))

                    Dim sCount As Integer = 0
                    GetHeader(buffer, sCount, 2)

                    ' A header date other than 1/1/1900 that differs from tmpGasBase.Dates starts
                    ' a new calibration group. The records gathered for the previous group are
                    ' therefore flushed and the buffers cleared before this page's records are
                    ' loaded.
                    If GasBase.Dates <> #1/1/1900# AndAlso tmpGasBase.Dates <> GasBase.Dates Then

                        If mCount > 0 Then

                            If subtrans Then
                            Else
                                logOleDB.Begin()
                            End If

                            InsertCalHist(logOleDB, cradle, calDatePc)

                            If subtrans Then
                            Else
                                logOleDB.CommitSubTrans()
                            End If

                        End If

                        ClearHeaderBuffer()
                        ClearHistBuffer()

                    End If

                    ' sCount is reset to 0 so SetHeader reads the header from the page start
                    ' again; records begin 2 bytes past where it leaves sCount.
                    sCount = 0
                    SetHeader(buffer, sCount, logOleDB, 2)

                    sCount += 2
                    ' Records are read until an erased 0xFF byte, a failed SetCalData or the page
                    ' end, and a 0xEE 0xEE pair met between records is stepped over.
                    Do While True

                        If buffer(sCount) = &HEEUI And buffer(sCount + 1) = &HEEUI Then
                            sCount += 2
                        End If

                        If buffer(sCount) = &HFFUI Then Exit Do

                        If Not SetCalData(buffer, sCount, logOleDB) Then Exit Do

                        ' Stop at the page's last byte, which holds no record; SetCalData moves
                        ' sCount forward by 5 or 6 each call, past the end for an unstored sensor.
                        If sCount >= LG_CALIBRATION_SZ - 1 Then Exit Do

                    Loop

                End If

            Next

            ' The last group has no later date change to trigger its flush, so it is written here.
            If mCount > 0 Then

                If subtrans Then
                Else
                    logOleDB.Begin()
                End If

                InsertCalHist(logOleDB, cradle, calDatePc)

                If subtrans Then
                Else
                    logOleDB.CommitSubTrans()
                End If

            End If

            If subtrans Then
                logOleDB.CommitSubTrans()
            Else
                logOleDB.CommitTrans()
            End If

            Return 0

        Catch ex As Exception

            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            If subtrans Then
                logOleDB.RollbackSubTrans()
            Else
                logOleDB.RollbackTrans()
            End If
            Return -9

        Finally

            FileClose(fp)

        End Try

    End Function

    ''' <summary>
    ''' Decodes one record at offset st into GasDataHist slot mCount and advances st past it.
    ''' Returns False with st unchanged if any step throws, such as a first byte below 0x60 giving a
    ''' negative index or a read beyond the buffer.
    ''' </summary>
    Public Function SetCalData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean

        Try

            Dim tVal As Long

            Dim digit As Integer
            Dim i As Integer
            ' The first byte gives both sensor index and record kind: 0x72 means sensor 2 with a
            ' 6-byte record (Sampling 1), and 0x61 means sensor 1 with a 5-byte record (Sampling
            ' 0).
            If vData(st) >= &H70 Then
                i = vData(st) - &H70
                GasBase.Sampling = &H1
            Else
                i = vData(st) - &H60
                GasBase.Sampling = &H0
            End If

            digit = GasLists(i).Points

            ' A sensor whose Points is -101 stores nothing, but st is still advanced below so the
            ' next record lines up.
            If digit <> -101 Then

                ' When the previous slot carries the same header date, mCount steps back so that
                ' all sensors of one calibration share a single slot instead of each opening a new
                ' row.
                If mCount > 0 Then
                    If mDates(mCount - 1) = GasBase.Dates Then
                        mCount -= 1
                    End If
                End If

                mDates(mCount) = GasBase.Dates

                ' The two value pairs map to Before and After by record kind: in a 6-byte record
                ' the first pair is After, and in a 5-byte record it is Before. A pair of 0xFE
                ' 0xFE stores enumGasEventIMPOSSIBLE instead of a value.
                If vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                    If GasBase.Sampling = &H1 Then
                        GasDataHist(i, mCount).After = enumGasEventIMPOSSIBLE
                    Else
                        GasDataHist(i, mCount).Before = enumGasEventIMPOSSIBLE
                    End If
                Else
                    ' The big-endian code is passed through code2ppm and divided by 10^Points; if
                    ' code2ppm yields 500 and Points is 1, the stored value is 50.
                    tVal = g_ClsOther.code2ppm(CLng(vData(st + 1)) * 256 + vData(st + 2))
                    If GasBase.Sampling = &H1 Then
                        GasDataHist(i, mCount).After = CSng((tVal / 10 ^ (digit)))
                    Else
                        GasDataHist(i, mCount).Before = CSng((tVal / 10 ^ (digit)))
                    End If
                End If

                If vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                    If GasBase.Sampling = &H1 Then
                        GasDataHist(i, mCount).Before = enumGasEventIMPOSSIBLE
                    Else
                        GasDataHist(i, mCount).After = enumGasEventIMPOSSIBLE
                    End If
                Else
                    tVal = g_ClsOther.code2ppm(CLng(vData(st + 3)) * 256 + vData(st + 4))
                    If GasBase.Sampling = &H1 Then
                        GasDataHist(i, mCount).Before = CSng((tVal / 10 ^ (digit)))
                    Else
                        GasDataHist(i, mCount).After = CSng((tVal / 10 ^ (digit)))
                    End If
                End If

                ' Only 6-byte records carry a judgement byte, stored plus one (byte 0 becomes 1);
                ' 5-byte records store 0.
                If GasBase.Sampling = &H1 Then
                    GasDataHist(i, mCount).BumpJudge = vData(st + 5) + 1
                Else
                    GasDataHist(i, mCount).BumpJudge = 0
                End If

                mCount += 1

            End If

            If GasBase.Sampling = &H1 Then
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
