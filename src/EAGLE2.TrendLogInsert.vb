' Imports an instrument's interval and alarm trend logs into database tables and a per-log binary
' trend file, working from state shared across the partial class (GasBase, GasLists, GasEvents,
' mEventCount, TimeCount). InsertInterval first asks CheckDuplicate whether a matching Log_Head
' row exists. If none does, it writes one header row and then one Interval_Event row per event,
' each linked to that header. AlarmTrendFileRead walks the alarm header sectors of a flash dump
' inside one transaction. For each header found, it loads the header through SetHeader and decodes
' that alarm's trend block record by record through SetAlarmData, which writes values with
' PutData; InsertAlarmTrend flushes each pending header before the next one is loaded and once
' more after the loop.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "Declare Variables and Structure"
#End Region

    ''' <summary>
    ''' Writes the interval header and its events only when CheckDuplicate finds no header with the
    ''' same serial, user, station, start date and type code, so running the import again for the
    ''' same log adds no rows.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
        'Log file
        Dim dataFile As Integer

        'Insert Header data
        Dim strInsert As String
        Dim strQuery As String
        Dim tmp As Object

        'Insert Event
        Dim EventSeqNo As Long
        Dim HeadSeqNo As Long

        Dim i As Integer

        Dim li_Sub_Gas1 As Integer
        Dim li_Sub_Gas2 As Integer
        Dim li_Sub_Gas3 As Integer
        Dim li_Sub_Gas4 As Integer
        Dim li_Sub_Gas5 As Integer
        Dim li_Sub_Gas6 As Integer
        Dim blnGas1Sub As Boolean
        Dim blnGas2Sub As Boolean

        Dim filePath As String

        ' When Sampling is 1 and BarHole is off, nothing is written at all.
        Dim SamplingDebug = (GasBase.Sampling = 1) And (GasBase.BarHole = False)
        If SamplingDebug = True Then Exit Sub
        If GasBase.BarHole = True Then
            Dim ChkDate As Boolean
            ' A bar-hole log that spans less than one interval is skipped; for example, Dates
            ' 10:00:00, Interval 60 and Last 10:00:30 give 10:01:00, which is later than Last, so
            ' the sub exits.
            ChkDate = GasBase.Dates.AddSeconds(GasBase.Interval) > GasBase.Last
            If ChkDate = True Then Exit Sub
        End If

        ' Insert header
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) < 0 Then

            ' Counts the events that pass the test below; they are subtracted from the event total
            ' when Dcount is computed.
            mUnitEventCount = 0

            ' Select Case takes the first matching case, so -137 on channels 2 to 6 sets only the
            ' Gas1 flag and never the Gas2 flag, even though -137 is below -101.
            For Sub_i As Integer = 0 To mEventCount - 1
                blnGas1Sub = False
                blnGas2Sub = False
                li_Sub_Gas1 = GasEvents(Sub_i).Gas1Event
                Select Case li_Sub_Gas1
                    Case enumGasEventOpeLEL, enumGasEventOpePPM, enumGasEventOpeVOL, -137
                        blnGas1Sub = True
                End Select

                li_Sub_Gas2 = GasEvents(Sub_i).Gas2Event
                Select Case li_Sub_Gas2
                    Case -137
                        blnGas1Sub = True
                    Case Is < -101
                        blnGas2Sub = True
                End Select
                li_Sub_Gas3 = GasEvents(Sub_i).Gas3Event
                Select Case li_Sub_Gas3
                    Case -137
                        blnGas1Sub = True
                    Case Is < -101
                        blnGas2Sub = True
                End Select
                li_Sub_Gas4 = GasEvents(Sub_i).Gas4Event
                Select Case li_Sub_Gas4
                    Case -137
                        blnGas1Sub = True
                    Case Is < -101
                        blnGas2Sub = True
                End Select
                li_Sub_Gas5 = GasEvents(Sub_i).Gas5Event
                Select Case li_Sub_Gas5
                    Case -137
                        blnGas1Sub = True
                    Case Is < -101
                        blnGas2Sub = True
                End Select
                li_Sub_Gas6 = GasEvents(Sub_i).Gas6Event
                Select Case li_Sub_Gas6
                    Case -137
                        blnGas1Sub = True
                    Case Is < -101
                        blnGas2Sub = True
                End Select

                ' An event is counted only if some channel set the Gas1 flag and no channel from 2
                ' to 6 held another value below -101; for example, Gas1Event -137 with Gas3Event
                ' -120 is not counted.
                If blnGas1Sub = True And blnGas2Sub = False Then
                    mUnitEventCount = mUnitEventCount + 1
                End If
            Next Sub_i

            ' With a log name, Dcount is the existing .Dat file's length in 32-byte records plus
            ' the uncounted events; for example, 3200 bytes, 10 events and 2 counted give 100 + 10
            ' - 2 = 108. The file is opened only to read its length, so it must already exist.
            If GasBase.Names <> "" Then
                filePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" _
                        & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" _
                        & ValideName(GasBase.Names) & ".Dat"
                dataFile = FreeFile()
                FileOpen(dataFile, filePath, OpenMode.Binary, OpenAccess.Read)
                GasBase.Dcount = (LOF(dataFile) / 32) + mEventCount - mUnitEventCount

                FileClose(dataFile)
            Else
                GasBase.Dcount = mEventCount - mUnitEventCount

            End If

            ' The next header number is MAX+1; an empty table yields DBNull, and numbering then
            ' starts at 1.
            strQuery = "SELECT MAX(SEQNO)+1"
            strQuery = strQuery & " FROM Log_Head"

            tmp = logOleDB.SelectSqlScalar(strQuery)

            If tmp Is (DBNull.Value) Then
                HeadSeqNo = 1
            Else
                HeadSeqNo = CLng(tmp)
            End If

            'Insert The First Header
            '_____________________Begin Insert The Head____________________________________
            strInsert = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"

            ' The value list built below must follow this column order exactly, since the values
            ' are positional.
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

            strInsert = strInsert & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"

            strInsert = strInsert & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"

            strInsert = strInsert & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"

            strInsert = strInsert & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"

            strInsert = strInsert & ") Values ("

            ' Every text value has its single quotes doubled; an empty name or folder is stored as
            ' a single space.
            strInsert = strInsert & CStr(HeadSeqNo) & ","

            strInsert = strInsert & "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates are written as #...# literals in LocaleDateFormat, the same format
            ' CheckDuplicate uses, so a stored date compares equal on a later run.
            strInsert = strInsert & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            strInsert = strInsert & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"

            ' UserID, StationID and SerialNo pass through the same helpers and lengths as in
            ' CheckDuplicate, so the stored values match the duplicate query.
            strInsert = strInsert & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strInsert = strInsert & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strInsert = strInsert & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"

            ' The type code chosen here must match the one CheckDuplicate builds for the same
            ' Sampling value, or duplicates would not be found.
            If GasBase.Sampling = 0 Then ' DEBUG
                strInsert = strInsert & CStr(HeadTypeCodesEnum.cstNBIType) & ","
            Else
                strInsert = strInsert & CStr(HeadTypeCodesEnum.cstNBIType_GB) & ","
            End If

            strInsert = strInsert & "'" & Model & "',"
            strInsert = strInsert & RomNumber.Read & ","
            strInsert = strInsert & CStr(GasBase.Interval) & ","
            strInsert = strInsert & CStr(GasBase.Sampling) & ","

            strInsert = strInsert & "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            strInsert = strInsert & CStr(GasBase.Dcount) & ","
            strInsert = strInsert & CStr(GasBase.LunchBreak) & ","

            strInsert = strInsert & CStr(GasBase.LEL_lo) & "," '32
            strInsert = strInsert & CStr(GasBase.LEL_hi) & "," '31
            strInsert = strInsert & CStr(GasBase.ppm_lo) & "," '37
            strInsert = strInsert & CStr(GasBase.ppm_hi) & "," '36
            strInsert = strInsert & CStr(GasBase.vol_lo) & "," '36
            strInsert = strInsert & CStr(GasBase.vol_hi) & "," '36

            ' Each of the six channels adds 20 values in the same order as one GasN column group,
            ' from Name through IRHiUnit.
            For i = 0 To 5 'Gas Max 6 Channel
                strInsert = strInsert & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
                strInsert = strInsert & CStr(GasLists(i).FullScale) & ","
                strInsert = strInsert & CStr(GasLists(i).Digit) & ","
                ' Enabled is written as the literal True or False rather than as a number.
                strInsert = strInsert & IIf(GasLists(i).Enabled = True, "True", "False") & ","
                strInsert = strInsert & CStr(GasLists(i).Points) & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"


                strInsert = strInsert & CStr(GasLists(i).Max) & "," 'Gas " & i & " Max
                strInsert = strInsert & CStr(GasLists(i).Avr) & "," 'Gas " & i & " Avr
                strInsert = strInsert & CStr(GasLists(i).Min) & "," 'Gas " & i & " Min

                strInsert = strInsert & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                strInsert = strInsert & "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,"

                strInsert = strInsert & CStr(GasLists(i).Warning) & "," 'Gas " & i & " Warning
                strInsert = strInsert & CStr(GasLists(i).Alarm) & "," 'Gas " & i & " Alarm
                strInsert = strInsert & CStr(GasLists(i).Stel) & "," 'Gas " & i & " Stel
                strInsert = strInsert & CStr(GasLists(i).Twa) & "," 'Gas " & i & " Twa

                strInsert = strInsert & CStr(GasLists(i).Ratio) & "," 'Gas " & i & " Ratio                

                strInsert = strInsert & CStr(GasLists(i).IR_Hi_FullScale) & "," 'Gas " & i & " Conc_FS
                strInsert = strInsert & CStr(GasLists(i).IR_Hi_Chg) & "," 'Gas " & i & " Multi_F
                ' IR_Hi_Unit has its quotes doubled but, unlike the other text fields, is not
                ' replaced by a space when empty.
                strInsert = strInsert & CStr(GasLists(i).IR_Hi_Point) & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                ' The sixth channel closes the statement instead of adding a separator.
                strInsert = strInsert & IIf(i = 5, ");", ",")
            Next
            logOleDB.ExecuteSql(strInsert)

            'Find current Event Sequence no
            strQuery = "SELECT MAX(SEQNO)+1"
            strQuery = strQuery & " FROM INTERVAL_EVENT"

            ' The event numbers are read once here and then incremented in the loop rather than
            ' queried again for each row.
            tmp = logOleDB.SelectSqlScalar(strQuery)

            If tmp Is (DBNull.Value) Then
                EventSeqNo = 1
            Else
                EventSeqNo = CLng(tmp)
            End If

            ' Each event row carries HeadSeqNo as RelNo, which links it to the header inserted
            ' just above.
            For i = 0 To mEventCount - 1
                strInsert = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
                strInsert = strInsert & "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event) Values ("

                strInsert = strInsert & CStr(EventSeqNo) & ","
                strInsert = strInsert & CStr(HeadSeqNo) & ","

                strInsert = strInsert & "#" & Format(GasEvents(i).Dates, LocaleDateFormat) & "#,"
                strInsert = strInsert & "#" & Format(GasEvents(i).BaseDate, LocaleDateFormat) & "#,"
                strInsert = strInsert & CStr(GasEvents(i).Gas1Event) & ","
                strInsert = strInsert & CStr(GasEvents(i).Gas2Event) & ","
                strInsert = strInsert & CStr(GasEvents(i).Gas3Event) & ","
                strInsert = strInsert & CStr(GasEvents(i).Gas4Event) & ","
                strInsert = strInsert & CStr(GasEvents(i).Gas5Event) & ","
                strInsert = strInsert & CStr(GasEvents(i).Gas6Event) & ");"

                logOleDB.ExecuteSql(strInsert)

                EventSeqNo = EventSeqNo + 1
            Next i
            '_____________________End Insert Even____________________________________
        End If

    End Sub

    'Check return value : -1 = No Duplicate Data , other dupicate data and return SeqNoMatch
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        ' Filters on serial, user and station, then adds type-specific conditions. Daily,
        ' Calibration and 26Interval add none, so for those types any header for the same serial,
        ' user and station counts as a match.
        Dim m_sqlReader As Data.OleDb.OleDbDataReader
        Dim SeqNoMatch As Long 'Match SeqNo value

        Dim strSQL As String
        'Applied following condition to check header exit
        strSQL = "Select SEQNO From Log_Head Where "
        strSQL = strSQL & " SerialNo='" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "'"
        strSQL = strSQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'"
        strSQL = strSQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'"

        Select Case typ
            Case HeaderTypeEnums.enumHeadDaily
            Case HeaderTypeEnums.enumHeadInterval
                ' For interval headers, the start date and the Sampling-dependent type code must
                ' both match, mirroring the values InsertInterval writes.
                strSQL = strSQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                If GasBase.Sampling = 0 Then ' DEBUG
                    strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cstNBIType) & ";"
                Else
                    strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cstNBIType_GB) & ";"
                End If


            Case HeaderTypeEnums.enumHeadManual
                strSQL = strSQL & " And Dates=#" & Format(GasBase.Dates, LocaleDateFormat) & "#"
                strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cstBarholeType) & ";"
            Case HeaderTypeEnums.enumHeadCommon
                strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cstCommonType) & ";"
            Case HeaderTypeEnums.enumHeadAlarm
                strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cstAlarmLogType) & ";"
            Case HeaderTypeEnums.enumHeadCalibration
            Case HeaderTypeEnums.enumHead83CommonFmt
                strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cst83CommonFmt) & ";"
            Case HeaderTypeEnums.enumHead26Commonfmt
                strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cst26CommonFmt) & ";"
            Case HeaderTypeEnums.enumHead26Interval

            Case HeaderTypeEnums.enumHead86CommonFmtGB
                strSQL = strSQL & " And Types=" & CStr(HeadTypeCodesEnum.cst86CommonFmtGB) & ";"
        End Select

        m_sqlReader = logOleDB.SelectSql(strSQL)

        ' Only the first row returned is used; with no row the result is -1, which is why
        ' InsertInterval tests for a negative value.
        If m_sqlReader.Read Then
            SeqNoMatch = CLng(m_sqlReader.GetValue(0))
        Else
            SeqNoMatch = -1
        End If
        ' The reader is closed before returning so the connection can run the next command.
        m_sqlReader.Close()

        Return SeqNoMatch
    End Function


    ''' <summary>
    ''' Returns 0 after a successful import and also when getAlarmSp reports nothing to read;
    ''' returns -9 after logging an exception and rolling back.
    ''' </summary>
    Private Function AlarmTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim ap As Long
        Dim dat() As Byte
        Dim pl As Integer
        Dim sectIdx As Integer
        Dim tfno As Integer
        Dim sectAddr As Long
        Dim dataAddr As Long
        Dim alarmNo As Long
        Dim Apnt As Integer
        Dim headwrite As Boolean
        Dim Pnt As Integer
        Dim trendFilePath As String
        Dim insHead As Boolean

        Try
            Call getAlarmSp(fpath, ap, sectAddr, sectIdx)
            ' A start address of -1 or a sector index of 0 ends the import before any transaction
            ' begins or any file is opened.
            If ap = -1 Or sectIdx = 0 Then insHead = False : GoTo EndSub
            ' All header and trend rows from this dump share one transaction, which is committed
            ' after the loop or rolled back in Catch.
            logOleDB.Begin()
            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)
            ' headwrite True means no header is waiting to be flushed through InsertAlarmTrend.
            headwrite = True
            dataAddr = ap

            Do
                dat = getFlashDump(fno, dataAddr, AlarmHeadSectorSz)
                pl = 0
                ' A header sector starts with two 0xEE bytes, followed by a big-endian alarm
                ' number; for example, bytes 00 05 give alarmNo 5.
                If dat(pl) = &HEE And dat(pl + 1) = &HEE Then ' Sector Select byte
                    alarmNo = CLng(dat(pl + 2)) * 256 + dat(pl + 3)

                    ' The previous alarm's header must be written before SetHeader overwrites the
                    ' shared header buffers.
                    If headwrite = False Then
                        Call InsertAlarmTrend(logOleDB)
                        headwrite = True
                    End If

                    ClearHeaderBuffer()
                    Call SetHeader(dat, pl, logOleDB, 1)

                    headwrite = False

                    ' Built the same way as the trend path in InsertInterval, from the header
                    ' fields SetHeader has just loaded.
                    trendFilePath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" _
                                    & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" _
                                    & ValideName(GasBase.Names) & ".Dat"

                    tfno = FreeFile() ' Open TrendFile data
                    FileOpen(tfno, trendFilePath, OpenMode.Binary, OpenAccess.Write)

                    Try
                        ' Each alarm's trend block sits at AlarmTrendSectorSp + alarmNo ×
                        ' AlarmTrendSectorSz + AlarmTrendSectorGap.
                        dat = getFlashDump(fno, AlarmTrendSectorSp + alarmNo * AlarmTrendSectorSz + AlarmTrendSectorGap, LG_ALARM_TREND_SZ)
                        pl = 0
                        ' Record k (counting from 1) gets offset k - 361, so the records are timed
                        ' relative to the header's Dates, starting 360 intervals before it.
                        Pnt = -360 '' Start time -360s
                        ' Each SetAlarmData call advances pl by 16 bytes, to the next record.
                        For Apnt = 1 To LG_ALARM_RECORD
                            Call SetAlarmData(dat, pl, logOleDB, tfno, Pnt)
                            Pnt = Pnt + 1
                        Next
                    Finally
                        ' The trend file is closed even if decoding throws, before the outer Catch
                        ' rolls back the transaction.
                        FileClose(tfno)
                    End Try
                End If
                ' The sector at dataAddr is read before this test, so the sector at sectAddr is
                ' still processed. With sectIdx 3, the scan runs to AlarmHeadSectorEp, wraps to
                ' AlarmHeadSectorSp, and then, with sectIdx -1, stops at sectAddr.
                If sectIdx <> 3 Then
                    If dataAddr < sectAddr Then
                        dataAddr = dataAddr + AlarmHeadSectorSz
                    Else
                        Exit Do
                    End If
                Else
                    If dataAddr < AlarmHeadSectorEp Then
                        dataAddr = dataAddr + AlarmHeadSectorSz
                    Else
                        dataAddr = AlarmHeadSectorSp
                        sectIdx = -1
                    End If
                End If
            Loop

            ' The last alarm's header is still pending after the loop and is written here.
            If headwrite = False Then
                Call InsertAlarmTrend(logOleDB)
                headwrite = True
            End If

            logOleDB.CommitSubTrans()

            AlarmTrendFileRead = 0
            GoTo EndSub
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            AlarmTrendFileRead = -9
            GoTo EndSub
        Finally
            ' Closes the dump file on every path out of the Try.
            FileClose(fno)
        End Try
EndSub:
    End Function

    ''' <summary>
    ''' Decodes one 16-byte record: two leading bytes are skipped, then six big-endian 2-byte
    ''' channel words are read, and two trailing bytes are skipped. For example, st 0 reads bytes 2
    ''' to 13 and leaves st at 16. The function always returns True.
    ''' </summary>
    Public Function SetAlarmData(ByVal vData() As Byte, ByRef st As Long, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer, ByVal Apnt As Integer) As Boolean
        Dim code As Integer
        Dim saveDate As Date
        Dim ch As Integer
        Dim pos As Integer
        Dim retval As Single
        Dim ppm As Long

        st = st + 2

        ch = 0
        For pos = st To st + 12 - 1 Step 2
            ' TimeCount holds a separate running counter per channel, which is passed to PutData.
            TimeCount(ch) = TimeCount(ch) + 1
            ' All six channels share one timestamp; for example, Apnt -360 with Interval 1 gives
            ' six minutes before GasBase.Dates.
            saveDate = DateAdd("s", Apnt * GasBase.Interval, GasBase.Dates)
            ' A nonzero result from isConcentration is stored as the value itself instead of a
            ' converted reading.
            code = isConcentration(vData(pos), vData(pos + 1))
            If code = 0 Then
                ' A channel whose Points is -101 stores -101 instead of a converted reading.
                If GasLists(ch).Points <> -101 Then
                    ppm = g_ClsOther.code2ppm(CInt(CLng(vData(pos)) * 256 + vData(pos + 1)))
                    ' The raw word is converted by code2ppm and scaled by the channel's decimal
                    ' places; for example, 1234 with Points 2 gives 12.34.
                    retval = ppm / Math.Pow(10, GasLists(ch).Points)
                Else
                    retval = -101
                End If
            Else
                retval = code
            End If

            ' PutData receives the channel number counting from 1.
            PutData(TimeCount(ch), Tfno, ch + 1, retval, saveDate)
            ch = ch + 1
        Next

        st = st + 14

        SetAlarmData = True
    End Function

End Class
