' Reads alarm trend data out of a binary flash dump and stores it both in the OleDb log database
' and in per-header trend .Dat files. It also writes interval headers and their events into
' Log_Head and Interval_Event. AlarmTrendFileRead walks the header sectors between the addresses
' from getAlarmSp and loads each header into the shared GasBase/GasLists state through SetHeader.
' It then rebuilds that header's trend file and hands each 4-byte sample to SetAlarmData, which
' writes it through PutData. A loaded header is stored only when the next header is found or the
' scan ends, so GasBase must still hold it at that moment.
Imports System.IO

Partial Public Class Series03
    Inherits BaseDevice

#Region "GasIntervalVariant"
#End Region

    ''' <summary>
    ''' Writes one Log_Head row for the interval header held in GasBase/GasLists and one
    ''' Interval_Event row per entry of GasEvents(0 .. mEventCount-1). Each event is linked to the
    ''' header through RelNo. Nothing is written for single-point samples without BarHole, or when
    ''' CheckDuplicate finds a matching head.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As General.OleDbCon)
        '-------------------------------------------------------------------------------
        ' Purpose:      寫入Interval資料
        ' 若為單點資料則不存入
        '-------------------------------------------------------------------------------
        Dim TmpInt, log_file As Integer
        Dim seqno As Long
        Dim fnm, sqlstr As String
        Dim n As Object
        Dim mEventSeqNo As Long
        Dim high_o2, high_combs As Boolean

        ' Sampling 1 with BarHole set is not skipped and goes on to be stored.
        If GasBase.Sampling = 1 And (GasBase.BarHole = False) Then
            '單點不存
            Exit Sub
        End If

        '檢查時間是否重複
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) >= 0 Then
            Exit Sub
        End If

        ' Counts events flagged by an O2 or bump-error code on any channel while no channel 2-6
        ' code falls below -101; those events are subtracted from Dcount below.
        mUnitEventCount = 0
        For TmpInt = 0 To CInt(mEventCount - 1)
            high_o2 = False : high_combs = False
            Select Case GasEvents(TmpInt).Gas1Event
                Case -173 'O2 low
                    high_o2 = True
                Case -174 'O2 high
                    high_o2 = True
                Case -175 'O2 over range
                    high_o2 = True
                Case -137 'Bump Error
                    high_o2 = True
            End Select
            ' -137 is also below -101, but the first matching Case wins, so a bump error on
            ' channels 2-6 sets high_o2 and not high_combs. Example: Gas1 -174 with Gas2 -120 sets
            ' both flags, so that event is not counted.
            Select Case GasEvents(TmpInt).Gas2Event
                Case -137 'Bump Error
                    high_o2 = True
                Case Is < -101 'Off,Initial,Warm,Calibration
                    high_combs = True
            End Select
            Select Case GasEvents(TmpInt).Gas3Event
                Case -137 'Bump Error
                    high_o2 = True
                Case Is < -101 'Off,Initial,Warm,Calibration
                    high_combs = True
            End Select
            Select Case GasEvents(TmpInt).Gas4Event
                Case -137 'Bump Error
                    high_o2 = True
                Case Is < -101 'Off,Initial,Warm,Calibration
                    high_combs = True
            End Select
            Select Case GasEvents(TmpInt).Gas5Event
                Case -137 'Bump Error
                    high_o2 = True
                Case Is < -101 'Off,Initial,Warm,Calibration
                    high_combs = True
            End Select
            Select Case GasEvents(TmpInt).Gas6Event
                Case -137 'Bump Error
                    high_o2 = True
                Case Is < -101 'Off,Initial,Warm,Calibration
                    high_combs = True
            End Select
            ' Example: an event whose only code is Gas1 -173 raises mUnitEventCount by one.
            If high_o2 = True And high_combs = False Then
                mUnitEventCount += 1
            End If
        Next

        '計算資料總筆數
        If GasBase.Names <> "" Then
            ' The trend file path is built from the same parts as in AlarmTrendFileRead; FileOpen
            ' raises if the file is not there.
            fnm = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(GasBase.SerialNo)) _
                 & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & modTrendFile.ValideName(GasBase.Names) & ".Dat"
            log_file = FreeFile()
            FileOpen(log_file, fnm, OpenMode.Binary, OpenAccess.Read)
            ' Treats the file as 32-byte records plus events: a 3200-byte file with 5 events, 2 of
            ' them counted above, gives 100 + 5 - 2 = 103.
            GasBase.Dcount = (LOF(log_file) / 32) + mEventCount - mUnitEventCount
            FileClose(log_file)
        Else
            GasBase.Dcount = mEventCount - mUnitEventCount
        End If

        'check Log_Head Primary key
        '取得Log_Head的最大值
        sqlstr = "SELECT MAX(SEQNO)+1"
        sqlstr = sqlstr & " FROM Log_Head"
        n = logOleDB.SelectSqlScalar(sqlstr)
        If n Is DBNull.Value Then
            seqno = 1
        Else
            seqno = CLng(n)
        End If

        'Store to Log_Head Table
        sqlstr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
        sqlstr = sqlstr & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
        sqlstr = sqlstr & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
        sqlstr = sqlstr & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
        sqlstr = sqlstr & ") Values ("
        sqlstr = sqlstr & seqno & ","
        sqlstr = sqlstr & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
        sqlstr = sqlstr & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        sqlstr = sqlstr & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        sqlstr = sqlstr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        sqlstr = sqlstr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        sqlstr = sqlstr & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
        ' Types must match what CheckDuplicate searches for: enumHeadInterval when Sampling is 0,
        ' otherwise 9.
        If GasBase.Sampling = 0 Then
            sqlstr = sqlstr & CStr(HeaderTypeEnums.enumHeadInterval) & ","
        Else
            sqlstr = sqlstr & 9 & ","
        End If
        sqlstr = sqlstr & "'" & Replace(Model, "'", "''") & "',"
        sqlstr = sqlstr & RomNumber.Read & ","
        sqlstr = sqlstr & GasBase.Interval & ","
        sqlstr = sqlstr & GasBase.Sampling & ","
        sqlstr = sqlstr & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
        sqlstr = sqlstr & GasBase.Dcount & ","
        sqlstr = sqlstr & GasBase.LunchBreak & ","
        sqlstr = sqlstr & GasBase.LEL_lo & ","
        sqlstr = sqlstr & GasBase.LEL_hi & ","
        sqlstr = sqlstr & GasBase.ppm_lo & ","
        sqlstr = sqlstr & GasBase.ppm_hi & ","
        sqlstr = sqlstr & GasBase.vol_lo & ","
        sqlstr = sqlstr & GasBase.vol_hi & ","

        ' Appends one block of values per sensor; the last sensor's block closes the VALUES list
        ' with ");" and the others end with a comma.
        For TmpInt = 0 To SensorCount - 1
            sqlstr = sqlstr & "'" & IIf(Len(GasLists(TmpInt).Names) > 0, Replace(GasLists(TmpInt).Names, "'", "''"), " ") & "','" & _
            GasLists(TmpInt).FullScale & "','" & GasLists(TmpInt).Digit & "'," & _
            IIf(GasLists(TmpInt).Enabled, "True", "False") & ","
            sqlstr = sqlstr & GasLists(TmpInt).Points & ",'" & IIf(Len(GasLists(TmpInt).Units) > 0, Replace(GasLists(TmpInt).Units, "'", "''"), " ") & "','"
            sqlstr = sqlstr & GasLists(TmpInt).Max & "','" & GasLists(TmpInt).Avr & "','" & GasLists(TmpInt).Min & "',"
            sqlstr = sqlstr & "#" & Format(GasLists(TmpInt).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(TmpInt).MinDate, LocaleDateFormat) & "#,'"
            sqlstr = sqlstr & GasLists(TmpInt).Warning & "','" & GasLists(TmpInt).Alarm & "','" & GasLists(TmpInt).Stel & "','" & GasLists(TmpInt).Twa & "',"
            sqlstr = sqlstr & GasLists(TmpInt).Ratio & ","
            sqlstr = sqlstr & GasLists(TmpInt).IR_Hi_FullScale & "," & GasLists(TmpInt).IR_Hi_Chg & "," & GasLists(TmpInt).IR_Hi_Point & ",'" & Replace(GasLists(TmpInt).IR_Hi_Unit, "'", "''") & "'"
            sqlstr = sqlstr & IIf(TmpInt = SensorCount - 1, ");", ",")
        Next TmpInt
        logOleDB.ExecuteSql(sqlstr)

        'Interval Event Seq
        sqlstr = "SELECT MAX(SEQNO)+1"
        sqlstr = sqlstr & " FROM INTERVAL_EVENT"
        n = logOleDB.SelectSqlScalar(sqlstr)
        If n Is DBNull.Value Then
            mEventSeqNo = 1
        Else
            mEventSeqNo = CLng(n)
        End If

        'Store Event
        For TmpInt = 0 To CInt(mEventCount - 1)
            sqlstr = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
            sqlstr = sqlstr & "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
            sqlstr = sqlstr & mEventSeqNo & "," & seqno & ","
            sqlstr = sqlstr & "#" & Format(GasEvents(TmpInt).Dates, LocaleDateFormat) & "#,"
            sqlstr = sqlstr & "#" & Format(GasEvents(TmpInt).BaseDate, LocaleDateFormat) & "#,"
            sqlstr = sqlstr & GasEvents(TmpInt).Gas1Event & ","
            sqlstr = sqlstr & GasEvents(TmpInt).Gas2Event & ","
            sqlstr = sqlstr & GasEvents(TmpInt).Gas3Event & ","
            sqlstr = sqlstr & GasEvents(TmpInt).Gas4Event & ","
            sqlstr = sqlstr & GasEvents(TmpInt).Gas5Event & ","
            sqlstr = sqlstr & GasEvents(TmpInt).Gas6Event & ","
            sqlstr = sqlstr & "'" & Replace(GasEvents(TmpInt).CommonData, "'", "''") & "');"
            logOleDB.ExecuteSql(sqlstr)
            mEventSeqNo += 1
        Next

    End Sub

    ''' <summary>
    ''' Returns the SEQNO of the first Log_Head row with the same serial number, user and station,
    ''' narrowed by a type-specific filter, or -1 when none matches. The key fields go through the
    ''' same ChkNulls/ChkNullsQuotes calls and lengths as the insert, so the strings compare equal.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As General.OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Dim sqlstr As String
        Dim fRec As OleDb.OleDbDataReader
        CheckDuplicate = 0
        sqlstr = "Select SEQNO From Log_Head Where "
        sqlstr = sqlstr & " SerialNo='" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "'"
        sqlstr = sqlstr & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'"
        sqlstr = sqlstr & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"

        ' ManualBump, FreshMix, Peak1 and Peak2 add no filter, so any head with the same serial,
        ' user and station matches for them.
        Select Case typ
            Case HeaderTypeEnums.enumHeadManualBump
            ' Interval heads also match on Dates and on the same Types rule as InsertInterval.
            Case HeaderTypeEnums.enumHeadInterval
                sqlstr = sqlstr & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If GasBase.Sampling = 0 Then
                    sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadInterval) & ";"
                Else
                    sqlstr = sqlstr & " And Types=" & CStr(9) & ";"
                End If
            Case HeaderTypeEnums.enumHeadPumpRun
                sqlstr = sqlstr & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadPumpRun) & ";"
            Case HeaderTypeEnums.enumHeadFresh
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadFresh) & ";"
            Case HeaderTypeEnums.enumHeadBumpTest
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadBumpTest) & ";"
            Case HeaderTypeEnums.enumHeadFreshMix
            Case HeaderTypeEnums.enumHeadExpire
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadExpire) & ";"
            Case HeaderTypeEnums.enumHeadAlarmCount
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadAlarmCount) & ";"
            Case HeaderTypeEnums.enumHeadEvent
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadEvent) & ";"
            Case HeaderTypeEnums.enumHeadRoll
                sqlstr = sqlstr & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadRoll) & ";"
            Case HeaderTypeEnums.enumHeadBurn
                sqlstr = sqlstr & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                sqlstr = sqlstr & " And Types=" & CStr(HeaderTypeEnums.enumHeadBurn) & ";"
            Case HeaderTypeEnums.enumHeadPeak1
            Case HeaderTypeEnums.enumHeadPeak2
        End Select

        fRec = logOleDB.SelectSql(sqlstr)
        ' Only the first returned row is used.
        If fRec.Read = True Then
            CheckDuplicate = CLng(fRec.GetValue(0))
        Else
            CheckDuplicate = -1
        End If
        fRec.Close()

    End Function

    ''' <summary>
    ''' Scans the header sectors of the flash dump at fpath inside one transaction. It commits and
    ''' returns 0 on success; on any exception it logs, rolls back and returns -9. When getAlarmSp
    ''' reports start -1 or rotary 0, it leaves before opening the dump and returns 0 with nothing
    ''' written.
    ''' </summary>
    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As General.OleDbCon, ByVal fpath As String) As Integer
        Dim DataReady As Boolean
        Dim fno As Integer
        Dim Ary() As Byte
        Dim start, stop_ As Long
        Dim rotary As Integer
        Dim ptr, offset, i As Integer
        Dim head_ptr, sector_ptr As Long
        Dim count, fno2 As Integer
        Dim fnm As String
        Dim fg As Boolean
        Dim d2 As Single
        Dim j, k As Integer
        Dim lastDate As Date
        Try
            getAlarmSp(fpath, start, stop_, rotary)

            If ((start = -1) Or (rotary = 0)) Then
                DataReady = False
                Exit Function
            End If

            logOleDB.Begin()
            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

            ' fg True means no header is waiting to be stored. It turns False once SetHeader loads
            ' one and True again after InsertAlarmTrend stores it.
            fg = True 'true = do not insert
            head_ptr = start
            Do
                Ary = getFlashDump(fno, head_ptr, AlarmHeadSectorSz)
                ptr = 0
                ' Two 238 bytes mark a sector holding a header; other sectors are skipped but
                ' still advance head_ptr.
                If ((Ary(ptr) = 238 And Ary(ptr + 1) = 238)) Then '' has header.

                    ' Bytes 2 and 3 give the trend sector index, high byte first: 1 and 4 give
                    ' 260.
                    sector_ptr = CLng(Ary(ptr + 2)) * 256& + CLng(Ary(ptr + 3))
                    ' Stores the previous header before ClearHeaderBuffer and SetHeader overwrite
                    ' GasBase.
                    If (fg = False) Then
                        InsertAlarmTrend(logOleDB)
                        fg = True
                    End If

                    ClearHeaderBuffer()
                    SetHeader(Ary, ptr, logOleDB, 1)
                    fg = False
                    fnm = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(GasBase.SerialNo)) & _
                    "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & modTrendFile.ValideName(GasBase.Names) & ".Dat"
                    If Not Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(GasBase.SerialNo)) & _
                    "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                        Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(GasBase.SerialNo)) & _
                        "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                    End If

                    ' The trend file is first pre-filled with LG_ALARM_RECORD records on 6
                    ' channels, all enumGasEventNONE, timestamped in Interval steps from Dates -
                    ' (LG_ALARM_RECORD/2)*Interval seconds. With 10 records and a 60 s interval,
                    ' record 1 sits at Dates-300 s and record 6 at Dates.
                    fno2 = FreeFile()
                    FileOpen(fno2, fnm, OpenMode.Binary, OpenAccess.Write)
                    d2 = enumGasEventNONE 'Initial
                    Try
                        i = CInt(-(LG_ALARM_RECORD / 2))
                        For k = 1 To LG_ALARM_RECORD
                            lastDate = DateAdd("s", i * GasBase.Interval, GasBase.Dates)
                            For j = 1 To 6
                                PutData(k, fno2, j, d2, lastDate)
                            Next
                            i += 1
                        Next
                    Finally
                    End Try

                    Try
                        ' Reads the trend sector named by the header. Its samples are 4-byte slots
                        ' from AlarmTrendSectorGap on: slot LG_ALARM_RECORD/2 belongs to Dates,
                        ' lower slots lie before it and higher ones after.
                        Ary = getFlashDump(fno, AlarmTrendSectorSp + sector_ptr * AlarmTrendSectorSz, AlarmTrendSectorSz)

                        '資料由舊中查有資料
                        '無資料補無資料
                        count = 0
                        i = -1 'rise a index ==>decrement
                        ' Walks the earlier half newest-first, with i from -1 down to
                        ' -LG_ALARM_RECORD/2. Once an all-zero slot is met, count stays above 0
                        ' and every older slot is zeroed, so its valid bit is clear and
                        ' SetAlarmData writes NONE for it.
                        For k = 1 To CInt(LG_ALARM_RECORD / 2)
                            ptr = CInt(AlarmTrendSectorGap + (LG_ALARM_RECORD / 2 + i) * 4)
                            If Ary(ptr) = 0 And Ary(ptr + 1) = 0 And Ary(ptr + 2) = 0 And Ary(ptr + 3) = 0 Then
                                count += 1
                            End If
                            If count > 0 Then
                                For j = ptr To ptr + 3
                                    Ary(j) = 0
                                Next
                            End If

                            '無資料時位置
                            If count = 1 Then
                                offset = CInt(AlarmTrendSectorGap + (LG_ALARM_RECORD / 2 + i + 1) * 4)
                                If Ary(offset + 2) = 0 And Ary(offset + 3) = 0 Then
                                    For j = offset To offset + 1
                                        Ary(j) = 0
                                    Next
                                    SetAlarmData(Ary, offset, logOleDB, fno2, i + 1)
                                End If
                            End If

                            'Dont check Real Start Time to next interval.
                            SetAlarmData(Ary, ptr, logOleDB, fno2, i)

                            i -= 1
                        Next k


                        count = 0
                        ' The forward half starts at the slot for Dates (i = 0) and relies on
                        ' SetAlarmData advancing ptr by 4 on each call. After the first all-zero
                        ' slot, every later slot is zeroed and written as NONE.
                        ptr = CInt(AlarmTrendSectorGap + LG_ALARM_RECORD / 2 * 4)
                        i = 0
                        For k = 1 To CInt(LG_ALARM_RECORD / 2)
                            If Ary(ptr) = 0 And Ary(ptr + 1) = 0 And Ary(ptr + 2) = 0 And Ary(ptr + 3) = 0 Then
                                count = 1
                            End If
                            If count = 1 Then
                                For j = ptr To ptr + 3
                                    Ary(j) = 0
                                Next
                            End If

                            SetAlarmData(Ary, ptr, logOleDB, fno2, i)

                            i += 1
                        Next k
                    Finally
                        ' fno2 is closed even when reading the sector or writing samples throws.
                        FileClose(fno2)
                    End Try
                End If

                ' Without rotary 3, header sectors are read from start until head_ptr reaches
                ' stop_. With rotary 3 the scan runs on to AlarmHeadSectorEp and ends there,
                ' resetting head_ptr to AlarmHeadSectorSp and rotary to -1.
                If rotary <> 3 Then
                    If head_ptr < stop_ Then
                        head_ptr += AlarmHeadSectorSz
                    Else
                        Exit Do
                    End If
                Else
                    If head_ptr < AlarmHeadSectorEp Then
                        head_ptr += AlarmHeadSectorSz
                    Else
                        head_ptr = AlarmHeadSectorSp
                        rotary = -1
                        Exit Do
                    End If
                End If
            Loop

            ' The last header found has no following header to trigger its insert, so it is stored
            ' here.
            If fg = False Then
                InsertAlarmTrend(logOleDB)
                fg = True
            End If

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fno)
        End Try
    End Function

    ''' <summary>
    ''' Decodes one 4-byte slot at st: byte 1 is a flag byte whose bit 0 marks valid data, and bytes
    ''' 2-3 hold the reading. The value goes to channel 1 of the trend file at record Apnt +
    ''' LG_ALARM_RECORD/2 + 1 with timestamp Dates + Apnt*Interval. It leaves st 4 bytes further on
    ''' for the caller and always returns True.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim d As Single
        Dim day As Integer = vData(st + 1)
        st += 2

        ' Apnt = -LG_ALARM_RECORD/2 gives record 1, matching pre-fill record k = 1; Apnt 0 gives
        ' record LG_ALARM_RECORD/2 + 1.
        TimeCount(0) = CLng(Apnt + LG_ALARM_RECORD / 2 + 1)

        'Trend File Data Valid
        Dim lastDate As Date = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
        Dim c As Integer
        If (day And 1) = 1 Then ' is valid
            ' isConcentration returns 0 for a plain reading; any other result is stored as the
            ' value itself.
            c = isConcentration(vData(st), vData(st + 1))
            ' A plain reading is the 16-bit value, high byte first, scaled by GasLists(0).Points:
            ' bytes 1 and 44 give 300, which becomes 30.0 with 1 point.
            If c = 0 Then
                'Normal case
                d = (CLng(vData(st)) * 256& + CLng(vData(st + 1))) / (10 ^ GasLists(0).Points)
            Else
                d = c
            End If
        Else
            ' A cleared valid bit yields enumGasEventNONE, which is how zeroed slots become empty
            ' records.
            d = enumGasEventNONE
        End If
        PutData(TimeCount(0), Tfno, 1, d, lastDate)
        st += 2
        Return True
    End Function

End Class
