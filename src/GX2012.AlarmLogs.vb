' Reads alarm trend and alarm event records from a binary flash dump file into an OleDb log
' database, and writes each trend header's readings to its own .Dat file. AlarmTrendFileRead walks
' the header sectors and fills the shared header state (GasBase, GasLists) through SetHeader. It
' writes each header's readings through SetAlarmData, then delays that header's Log_Head insert
' until the next header is found or the walk ends. InsertAlarmTrend uses CheckDuplicate to skip
' headers already stored and takes its record count from the .Dat file, so it must run after that
' file is written and before the header buffer is cleared. AlarmEventFileRead scans fixed-size
' event blocks, collects two-byte events into GasDatas through SetEventData and hands them to
' InsertAlarmEvent; both readers run inside one transaction that is committed at the end or rolled
' back on an exception.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports DockingE2.General
Partial Public Class GX2012
	Inherits BaseDevice
#Region "Local NVSys Veriables"

#End Region

#Region "Log File Functions"
    ''' <summary>
    ''' Returns the SEQNO of the first Log_Head row matching the current GasBase header, or -1 when
    ''' none matches, so callers treat 0 or more as a duplicate. Serial number, user and station
    ''' always filter; typ decides whether Dates is compared and which stored Types value is
    ''' required.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, _
            ByVal typ As HeaderTypeEnums) As Long
        Dim myDataReader1 As OleDbDataReader
        Dim nRecNo As Long
        Dim strSQL As String
        nRecNo = 0
        strSQL = "Select SEQNO From Log_Head Where "
        strSQL = strSQL & " SerialNo='" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "'"
        strSQL = strSQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'"
        strSQL = strSQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"
        Select Case typ
            Case HeaderTypeEnums.enumInterval
                ' Interval headers match on date and on a Types value chosen by Sampling: 0
                ' selects enumHeadInterval, any other value enumHeadBarhole.
                strSQL = strSQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If GasBase.Sampling = 0 Then
                    strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadInterval) & ";"
                Else
                    strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadBarhole) & ";"
                End If
            Case HeaderTypeEnums.enumHeadAlarm, HeaderTypeEnums.enumZeroSetting
                strSQL = strSQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadAlarm) & ";"
            ' No Dates condition here, so any row with this serial, user, station and type counts
            ' as a duplicate.
            Case HeaderTypeEnums.enumCalibration
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadHistory) & ";"
            Case HeaderTypeEnums.enumMuteActivate
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadBumpTest) & ";"
            ' Visual Basic Select Case does not fall through, so enumEventList, like enumOvDosage
            ' and enumManDosage, adds no Types condition and only the three identity columns
            ' filter.
            Case HeaderTypeEnums.enumEventList
            Case HeaderTypeEnums.enumBumpFailEvent
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadAlarmEvent) & ";"
            Case HeaderTypeEnums.enumBumpPassEvent
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadTrouble) & ";"
            Case HeaderTypeEnums.enumSensCalFailEvent
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadPower) & ";"
            Case HeaderTypeEnums.enumAlarmTrend
                strSQL = strSQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadSnapShot) & ";"
            Case HeaderTypeEnums.enumEventTrend
                strSQL = strSQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                strSQL = strSQL & " And Types=" & CStr(HeaderTypeEnums.enumHeadLeakSnapShot) & ";"
            Case HeaderTypeEnums.enumOvDosage
            Case HeaderTypeEnums.enumManDosage
        End Select
        ' Only the first row is read, and the reader is closed before returning.
        myDataReader1 = logOleDB.SelectSql(strSQL)
        If myDataReader1.Read Then
            nRecNo = CLng(myDataReader1.GetValue(0))
        Else
            nRecNo = -1
        End If
        myDataReader1.Close()
        Return nRecNo
    End Function
#End Region

#Region "Alarm Trend Funtction"

    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim baseSp, baseLatest, latestData As Long
        Dim aData() As Byte
        Dim noFF As Integer
        Dim baseP, i As Integer
        Dim trendIndex As Long
        Dim first As Boolean

        Try
            ' getAlarmSp supplies the first header sector, the last written one and a wrap flag; a
            ' start of -1 or a flag of 0 returns before any transaction begins.
            getAlarmSp(fpath, baseSp, baseLatest, noFF)
            If baseSp = -1 Or noFF = 0 Then
                Return False
            End If
            logOleDB.Begin()

            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

            ' first is True while no header is waiting to be inserted; it turns False after
            ' SetHeader and back to True once InsertAlarmTrend has run.
            first = True
            latestData = baseSp
            Do While True
                aData = getFlashDump(fno, latestData, AlarmHeadSectorSz)
                baseP = 0
                ' Only sectors starting with the EE EE marker hold a header; other sectors are
                ' skipped but still advance the walk.
                If aData(baseP) = &HEEUS And aData(baseP + 1) = &HEEUS Then
                    ' Trend slot number, big-endian from bytes 2 and 3: bytes 01 0A give 266.
                    trendIndex = CLng(aData(baseP + 2)) * &H100& + CLng(aData(baseP + 3))
                    ' The previous header is inserted now, while GasBase still holds it and its
                    ' .Dat file is complete; ClearHeaderBuffer and SetHeader below replace that
                    ' state.
                    If Not first Then
                        Call InsertAlarmTrend(logOleDB)
                        first = True
                    End If
                    Call ClearHeaderBuffer()
                    SetHeader(aData, baseP, logOleDB, 1)
                    first = False

                    ' Must equal the path InsertAlarmTrend opens to count records.
                    Dim path As String = String.Concat(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation), "_Trend\", ValideName(Trim(GasBase.SerialNo)), "\", g_ClsOther.SwitchRL(GasBase.FolderID), "\", ValideName(GasBase.Names), ".Dat")
                    Dim fno2 As Integer = FreeFile()
                    FileOpen(fno2, path, OpenMode.Binary, OpenAccess.Write)
                    Try
                        ' Trend data for a slot lies at a fixed stride from AlarmTrendSectorSp;
                        ' index 2 reads from AlarmTrendSectorSp + 2 * AlarmTrendSectorSz +
                        ' AlarmTrendSectorGap.
                        aData = getFlashDump(fno, AlarmTrendSectorSp + trendIndex * AlarmTrendSectorSz + AlarmTrendSectorGap, LG_ALARM_TREND_SZ)

                        baseP = 0
                        ' eData is the record's offset in intervals from the header date: the
                        ' first record lies 360 intervals before it and the 361st at it; with
                        ' Interval 10 the first is 3600 seconds earlier.
                        Dim eData As Integer = -360
                        For i = 1 To LG_ALARM_RECORD
                            SetAlarmData(aData, baseP, logOleDB, fno2, eData)
                            eData += 1
                        Next
                    Finally
                        FileClose(fno2)
                    End Try
                End If
                ' Without wrap the walk runs linearly to baseLatest. With noFF 3 the sectors form
                ' a ring: it runs to AlarmHeadSectorEp, restarts at AlarmHeadSectorSp and sets
                ' noFF to -1 so the linear branch then stops at baseLatest.
                If noFF <> 3 Then
                    If latestData < baseLatest Then
                        latestData = latestData + AlarmHeadSectorSz
                    Else
                        Exit Do
                    End If
                Else
                    If latestData < AlarmHeadSectorEp Then
                        latestData = latestData + AlarmHeadSectorSz
                    Else
                        latestData = AlarmHeadSectorSp
                        noFF = -1
                    End If
                End If
            Loop
            ' The last header found has no successor to trigger its insert, so it is stored here.
            If Not first Then
                Call InsertAlarmTrend(logOleDB)
                first = True
            End If
            logOleDB.CommitSubTrans()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fno)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Decodes one 16-byte trend record at st: a 2-byte prefix, six big-endian 2-byte readings, one
    ''' per channel, and 2 skipped bytes. Each reading goes to PutData as channel i + 1, timed at
    ''' Dates plus Apnt * Interval seconds and counted per channel in TimeCount.
    ''' </summary>
    Function SetAlarmData(ByVal vData() As Byte, ByRef st As Long, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim i, st2, st3, isNumResult2 As Integer
        Dim ned, ned2 As Double
        Dim datebib, datebib2 As Date
        Dim dataform As Integer = vData(st + 1)
        st = st + 2
        i = 0
        For st2 = st To st + 12 - 1 Step 2
            TimeCount(i) += 1
            datebib = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
            ' isConcentration returns 0 for an ordinary reading; any other result is stored as the
            ' value itself.
            isNumResult2 = isConcentration(vData(st2), vData(st2 + 1))
            If isNumResult2 = 0 Then
                If GasLists(i).Points <> enumGasEventNONE Then
                    ' The raw word goes through code2ppm and is divided by 10 to the channel's
                    ' decimal points, so a converted 125 with Points 1 becomes 12.5.
                    ned = g_ClsOther.code2ppm(CInt(CLng(vData(st2)) * &H100 + CLng(vData(st2 + 1))))
                    ned = ned / 10 ^ GasLists(i).Points
                Else
                    ned = enumGasEventNONE
                End If
            Else
                ned = isNumResult2
            End If

            Call PutData(TimeCount(i), Tfno, i + 1, ned, datebib)

            ' With m_Customize.Read 1 and a record at or after the header date, channel 4's bytes
            ' are also scaled by channel 5's decimal points and kept with channel 4's count and
            ' time, then written for channel 5 at i = 4; st3, ned2 and datebib2 are locals, so
            ' this depends on i = 3 running first in the same call.
            If Apnt >= 0 And m_Customize.Read = 1 Then
                If i = 3 Then
                    isNumResult2 = isConcentration(vData(st2), vData(st2 + 1))
                    If isNumResult2 = 0 Then
                        If GasLists(4).Points <> enumGasEventNONE Then
                            ned = g_ClsOther.code2ppm(CInt(CLng(vData(st2)) * &H100 + CLng(vData(st2 + 1))))
                            ned = ned / 10 ^ GasLists(4).Points
                        Else
                            ned = enumGasEventNONE
                        End If
                    Else
                        ned = isNumResult2
                    End If

                    st3 = TimeCount(i)
                    ned2 = ned
                    datebib2 = datebib
                ElseIf i = 4 Then
                    Call PutData(st3, Tfno, i + 1, ned2, datebib2)
                End If
            End If
            i += 1
        Next
        ' st was moved past the prefix only; 14 more bytes (12 read, 2 skipped) reach the next
        ' record.
        st = st + 14
        Return True
    End Function

    Private Sub InsertAlarmTrend(ByVal logOleDB As OleDbCon)

        ' For enumHeadAlarm, CheckDuplicate compares SerialNo, UserID, StationID, Dates and Types 2.
        ' An earlier alarm trend header with the same date therefore stops this insert.
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm) >= 0 Then Return

        Dim strSQL, strInsert As String

        Dim nRecNo As Long
        Dim sFile As String
        Dim nFile As Integer

        ' With an empty Names no file is opened and Dcount keeps the value GasBase already holds.
        If GasBase.Names <> "" Then
            sFile = String.Concat(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation), "_Trend\", ValideName(Trim(GasBase.SerialNo)), "\", g_ClsOther.SwitchRL(GasBase.FolderID), "\", ValideName(GasBase.Names), ".Dat")
            nFile = FreeFile()
            ' Dcount is the file length in 32-byte units plus mEventCount minus mUnitEventCount;
            ' an 11,552-byte file with equal counts gives 361.
            FileOpen(nFile, sFile, OpenMode.Binary, OpenAccess.Read)
            ' レコード数
            GasBase.Dcount = CLng(LOF(nFile) / 32 + mEventCount - mUnitEventCount)


            FileClose(nFile)
        End If

        strSQL = "SELECT MAX(SEQNO)+1"
        strSQL = strSQL & " FROM Log_Head"

        ' The new SEQNO is one above the current maximum; MAX over an empty table returns NULL,
        ' which yields 1.
        Dim rtv As Object = logOleDB.SelectSqlScalar(strSQL)
        If rtv Is System.DBNull.Value Then
            nRecNo = 1
        Else
            nRecNo = CLng(rtv)
        End If

        ' The column list names five gas groups, so the VALUES list lines up only when SensorCount
        ' is 5.
        strInsert = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
        strInsert = strInsert & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
        strInsert = strInsert & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
        strInsert = strInsert & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        strInsert = strInsert & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
        strInsert = strInsert & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
        strInsert = strInsert & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        strInsert = strInsert & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
        strInsert = strInsert & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
        strInsert = strInsert & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        strInsert = strInsert & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
        strInsert = strInsert & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
        strInsert = strInsert & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
        strInsert = strInsert & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
        strInsert = strInsert & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
        strInsert = strInsert & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
        strInsert = strInsert & ") Values (" & CStr(nRecNo) & ","
        strInsert = strInsert & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "'" & ","
        strInsert = strInsert & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#" & ","
        strInsert = strInsert & "#" & Format(GasBase.Last, LocaleDateFormat) & "#" & ","
        strInsert = strInsert & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
        strInsert = strInsert & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
        strInsert = strInsert & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
        strInsert = strInsert & CStr(HeaderTypeEnums.enumHeadAlarm) & ","
        If m_Customize.Read = 1 Then
            strInsert = strInsert & "'Gas Tracer',"
        Else
            strInsert = strInsert & "'GX-2012',"
        End If
        strInsert = strInsert & RomNumber.Read & ","
        strInsert = strInsert & CStr(GasBase.Interval) & ","
        strInsert = strInsert & CStr(GasBase.Sampling) & ","
        strInsert = strInsert & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "'" & ","
        strInsert = strInsert & CStr(GasBase.Dcount) & ","
        strInsert = strInsert & CStr(GasBase.LunchBreak) & ","
        strInsert = strInsert & CStr(GasBase.LEL_lo) & ","
        strInsert = strInsert & CStr(GasBase.LEL_hi) & ","
        strInsert = strInsert & CStr(GasBase.ppm_lo) & ","
        strInsert = strInsert & CStr(GasBase.ppm_hi) & ","
        strInsert = strInsert & CStr(GasBase.vol_lo) & ","
        strInsert = strInsert & CStr(GasBase.vol_hi) & ","
        Dim i As Integer
        For i = 0 To SensorCount - 1
            ' Each gas appends its values in its column group's order; text values get quotes
            ' doubled and a single space when empty.
            strInsert = strInsert & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & _
                    CStr(GasLists(i).FullScale) & "','" & _
                    CStr(GasLists(i).Digit) & "'," & _
                    IIf(GasLists(i).Enabled, "True", "False") & ","
            strInsert = strInsert & CStr(GasLists(i).Points) & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
            strInsert = strInsert & "'" & CStr(GasLists(i).Max) & "','" & CStr(GasLists(i).Avr) & "','" & CStr(GasLists(i).Min) & "',"
            strInsert = strInsert & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
            strInsert = strInsert & CStr(GasLists(i).Warning) & "','" & CStr(GasLists(i).Alarm) & "','"
            strInsert = strInsert & CStr(GasLists(i).Stel) & "','" & CStr(GasLists(i).Twa) & "',"
            strInsert = strInsert & CStr(GasLists(i).Ratio) & ","
            strInsert = strInsert & CStr(GasLists(i).IR_Hi_FullScale) & "," & CStr(GasLists(i).IR_Hi_Chg) & "," & CStr(GasLists(i).IR_Hi_Point) & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
            ' The last gas closes the VALUES list; every other one adds a separator.
            strInsert = strInsert & IIf(i = SensorCount - 1, ");", ",")

        Next i
        logOleDB.ExecuteSql(strInsert)


    End Sub

#End Region

#Region "Event Alarm Trend Functions"

    ''' <summary>
    ''' Reads every fixed-size event block from EventAlarmSectorSp through the end of the sector at
    ''' EventAlarmSectorEp and inserts each block's header and events; returns 0, or -9 after
    ''' logging and rollback.
    ''' </summary>
    Private Function AlarmEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim alarmSp, latestData As Long
        Dim aData() As Byte
        Dim baseP As Integer
        Dim last As Long

        Try
            logOleDB.Begin()

            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

            aData = getFlashDump(fno, EventAlarmSectorEp, 2)
            If aData(0) = &HFF And aData(1) = &HFF Then
                alarmSp = EventAlarmSectorSp
            Else
                alarmSp = EventAlarmSectorEp
            End If
            For latestData = EventAlarmSectorSp To EventAlarmSectorEp + EventAlarmSectorSz - 1 Step LG_ALARM_EVENT_SZ
                aData = getFlashDump(fno, latestData, LG_ALARM_EVENT_SZ)
                ' A block holds data only if it starts with EE EE; after SetHeader in mode 2, two
                ' more bytes are skipped before the events begin.
                If aData(0) = &HEEUS And aData(1) = &HEEUS Then
                    last = CLng(aData(2)) * &H100& + CLng(aData(3))
                    Call ClearHeaderBuffer()
                    Call ClearEventBuffer()
                    baseP = 0
                    SetHeader(aData, baseP, logOleDB, 2)
                    baseP = baseP + 2

                    ' Events run until an FF byte; the size check stops a block filled to its last
                    ' byte before aData(baseP) would be read past the end.
                    Do While Not (aData(baseP) = &HFFUS)
                        SetEventData(aData, baseP, logOleDB)
                        If baseP = LG_ALARM_EVENT_SZ Then Exit Do
                    Loop
                End If
                ' mDataCount is checked after every block, marked or not.
                If mDataCount > 0 Then
                    Call InsertAlarmEvent(logOleDB)
                End If
            Next
            logOleDB.CommitSubTrans()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fno)
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Reads one 2-byte event at st into the next GasDatas slot and advances st by 2: the first
    ''' byte minus 0x70 is the gas number (0x72 gives 2), and the second byte's decimal text goes
    ''' through CheckToEventValue. Returns False if a step throws, leaving mDataCount unchanged.
    ''' </summary>
    Function SetEventData(ByVal vData() As Byte, ByRef st As Integer, _
                                   ByVal logOleDB As OleDbCon) As Boolean
        Try
            GasDatas(mDataCount).GasNo = CInt(vData(st)) - &H70S
            st = st + 1
            GasDatas(mDataCount).Events = g_ClsOther.CheckToEventValue(CStr(CInt(vData(st))))
            st = st + 1
            GasDatas(mDataCount).Dates = GasBase.Dates
            mDataCount = mDataCount + 1
            SetEventData = True
        Catch ex As Exception
            SetEventData = False
        End Try
    End Function
#End Region

End Class
