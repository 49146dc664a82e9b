' Records calibration or bump-test results in a log database by building SQL text and running it
' through the OleDbCon wrapper. InsertCalHist first finds or creates a Log_Head header row. It
' then adds one child row per entry in mDates, to cHistory when GasBase.Sampling is 0 or to bump
' otherwise, and ties each child to the header through RelNo. InsertLastCalHist replaces the
' cLatestHist row for a serial, user and station with readings taken from the device properties.
' New SeqNo values come from MAX(SEQNO)+1, text has its single quotes doubled, and dates are
' written between # delimiters using LocaleDateFormat.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Management

Partial Public Class CX2
    Inherits BaseDevice

    '//log_head、cHistory へ保存
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As DockingE2.General.OleDbCon, ByVal cradle As String, ByVal calDatePc As System.DateTime)

        Dim buf As String
        Dim bufSql As String
        Dim i As Integer
        ' j first holds the child SeqNo and is later reused as the sensor index. The SeqNo is
        ' already appended to bufSql before the sensor loop overwrites j.
        Dim j As Long

        '//log_headのSEQNO取得
        Dim seqNoLogHead As Long = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadHistory)
        ' A negative result from CheckDuplicate means no matching header was found, so a new
        ' Log_Head row is inserted. Otherwise the returned value is the existing header's SeqNo,
        ' and only its Last timestamp is refreshed.
        If seqNoLogHead < 0 Then

            ' MAX(SEQNO)+1 yields NULL on an empty table, which arrives as DBNull and maps to 1. A
            ' table whose highest SeqNo is 41 gives 42.
            buf = "SELECT MAX(SEQNO)+1"
            buf = buf & " FROM Log_Head"
            Dim tmp As Object = logOleDB.SelectSqlScalar(buf)
            If tmp Is DBNull.Value Then
                seqNoLogHead = 1L
            Else
                seqNoLogHead = CLng(tmp)
            End If

            '//log_head へのレコード追加
            bufSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak," _
                & "LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            bufSql = bufSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            bufSql = bufSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            bufSql = bufSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            bufSql = bufSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            bufSql = bufSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            'SDM-E対応
            bufSql = bufSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit"
            bufSql = bufSql & ") Values ("
            bufSql = bufSql & CStr(seqNoLogHead) & ","
            ' A Sampling of 0 names the header 'Calibration Histories' and sets Types to
            ' enumHeadHistory. Any other value names it 'Bump Test' and sets Types to
            ' enumHeadBumpTest. The same test later chooses between the cHistory and bump child
            ' tables.
            If GasBase.Sampling = 0 Then
                bufSql = bufSql & "'Calibration Histories',"
            Else
                bufSql = bufSql & "'Bump Test',"
            End If
            ' Dates and Last both take the current time when the header is created. The update
            ' branch touches only Last.
            bufSql = bufSql & "#" & VB.Format(Now, LocaleDateFormat) & "#,"
            bufSql = bufSql & "#" & VB.Format(Now, LocaleDateFormat) & "#,"
            bufSql = bufSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            bufSql = bufSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            ' SerialNo goes through ChkNulls with a length of 20 and then has its quotes doubled
            ' here. UserID and StationID instead use ChkNullsQuotes with 16.
            bufSql = bufSql & "'" & VB.Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            If GasBase.Sampling = 0 Then
                bufSql = bufSql & CStr(mdlCalibrationStation.HeaderTypeEnums.enumHeadHistory) & ","
            Else
                bufSql = bufSql & CStr(mdlCalibrationStation.HeaderTypeEnums.enumHeadBumpTest) & ","
            End If
            bufSql = bufSql & "'" & VB.Replace(Model, "'", "''") & "',"
            bufSql = bufSql & RomNumber.Read & ","
            bufSql = bufSql & CStr(GasBase.Interval) & ","
            bufSql = bufSql & CStr(GasBase.Sampling) & ","
            ' FolderID is always written as the fixed text '-----'.
            bufSql = bufSql & "'-----',"
            bufSql = bufSql & CStr(GasBase.Dcount) & ","
            bufSql = bufSql & CStr(GasBase.LunchBreak) & ","
            bufSql = bufSql & CStr(GasBase.LEL_lo) & ","
            bufSql = bufSql & CStr(GasBase.LEL_hi) & ","
            bufSql = bufSql & CStr(GasBase.ppm_lo) & ","
            bufSql = bufSql & CStr(GasBase.ppm_hi) & ","
            bufSql = bufSql & CStr(GasBase.vol_lo) & ","
            bufSql = bufSql & CStr(GasBase.vol_hi) & ","
            ' Each pass appends 20 values in the same order as one Gas block of columns. The value
            ' list therefore lines up with the Gas1 and Gas2 columns when SensorCount is 2.
            For i = 0 To SensorCount - 1
                ' An empty gas name is stored as a single space rather than an empty string. Units
                ' get the same treatment two lines below.
                bufSql = bufSql & "'" & IIf(Len(GasLists(i).Names) > 0, VB.Replace(GasLists(i).Names, "'", "''"), " ") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).FullScale, "'", "''") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).Digit, "'", "''") & "',"
                bufSql = bufSql & IIf(GasLists(i).Enabled, "True", "False") & ","
                bufSql = bufSql & GasLists(i).Points & ",'"
                bufSql = bufSql & IIf(Len(GasLists(i).Units) > 0, VB.Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).Max, "'", "''") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).Avr, "'", "''") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).Min, "'", "''") & "',"
                bufSql = bufSql & "#" & VB.Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                bufSql = bufSql & "#" & VB.Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                bufSql = bufSql & VB.Replace(GasLists(i).Warning, "'", "''") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).Alarm, "'", "''") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).Stel, "'", "''") & "','"
                bufSql = bufSql & VB.Replace(GasLists(i).Twa, "'", "''") & "',"
                bufSql = bufSql & GasLists(i).Ratio & ","
                'SDM-E対応
                bufSql = bufSql & GasLists(i).IR_Hi_FullScale & ","
                bufSql = bufSql & GasLists(i).IR_Hi_Chg & ","
                bufSql = bufSql & GasLists(i).IR_Hi_Point & ",'"
                bufSql = bufSql & VB.Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                ' After the last sensor the statement is closed with ");", and after every other
                ' sensor a comma follows. With SensorCount 2, sensor 0 ends in "," and sensor 1
                ' ends in ");".
                bufSql = bufSql & IIf(i = (SensorCount - 1), ");", ",")

            Next
            logOleDB.ExecuteSql(bufSql)
        Else
            ' For an existing header, only Last is updated. The gas settings stored when the
            ' header was created are left unchanged.
            bufSql = "UPDATE LOG_HEAD SET [LAST] = #" & VB.Format(Now, LocaleDateFormat) & "# where SeqNo = " & CStr(seqNoLogHead)
            logOleDB.ExecuteSql(bufSql)
        End If

        ' mDates and GasDataHist are walked in step: index i picks the record date and the second
        ' index of GasDataHist.
        If GasBase.Sampling = 0 Then
            For i = 0 To mCount - 1

                '//cHistoryのSEQNO取得
                buf = "SELECT count(*)"
                buf = buf & " FROM cHistory"
                ' Counting rows with the same RelNo and Dates lets a repeated call skip records
                ' already stored for this header. As a result, only new dates are inserted.
                buf = buf & " Where RelNo=" & CStr(seqNoLogHead)
                buf = buf & " And Dates=#" & VB.Format(mDates(i), LocaleDateFormat) & "#"

                Dim tmp As Object
                tmp = logOleDB.SelectSqlScalar(buf)
                ' With Option Strict Off, comparing the scalar Object to 0 is late bound, so the
                ' numeric count is compared directly.
                If tmp = 0 Then
                    buf = "SELECT MAX(SEQNO)+1"
                    buf = buf & " FROM cHistory"
                    tmp = logOleDB.SelectSqlScalar(buf)
                    If tmp Is DBNull.Value Then
                        j = 1L
                    Else
                        j = CLng(tmp)
                    End If

                    '//cHistory へのレコード追加
                    bufSql = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                    bufSql = bufSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                    bufSql = bufSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                    bufSql = bufSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                    'SDM-E対応
                    bufSql = bufSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit"
                    bufSql = bufSql & ") Values ("
                    bufSql = bufSql & CStr(j) & ","
                    bufSql = bufSql & CStr(seqNoLogHead) & ",'"
                    bufSql = bufSql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    bufSql = bufSql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    bufSql = bufSql & VB.Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
                    ' Cradle, cal_Date_Pc and the value of err are written only when calDatePc is
                    ' not 12/31/1899 and the record date is on or after it. For example, with
                    ' calDatePc at 10:00, a record at 10:05 gets the cradle, while one at 09:55
                    ' gets an empty cradle, 12/31/1899 and 0.
                    If calDatePc <> #12/31/1899# Then
                        If mDates(i) >= calDatePc Then
                            bufSql = bufSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                            bufSql = bufSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                            bufSql = bufSql & GasBase.LunchBreak & ","
                            bufSql = bufSql & "'" & VB.Replace(cradle, "'", "''") & "',"
                            bufSql = bufSql & "#" & Format(calDatePc, LocaleDateFormat) & "#,"
                            bufSql = bufSql & err & ","
                        Else
                            bufSql = bufSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                            bufSql = bufSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                            bufSql = bufSql & GasBase.LunchBreak & ","
                            bufSql = bufSql & "'',#12/31/1899#, 0,"
                        End If
                    Else
                        bufSql = bufSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                        bufSql = bufSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                        bufSql = bufSql & GasBase.LunchBreak & ","
                        bufSql = bufSql & "'',#12/31/1899#, 0,"
                    End If

                    ' Each sensor contributes 13 values matching the Gas block columns: nine
                    ' settings and readings plus four IR_Hi fields. Unlike the header, empty names
                    ' and units are not replaced with a space.
                    For j = 0 To (SensorCount - 1)
                        bufSql = bufSql & "'" & VB.Replace(GasLists(j).Names, "'", "''") & "','"
                        bufSql = bufSql & VB.Replace(GasLists(j).FullScale, "'", "''") & "','"
                        bufSql = bufSql & VB.Replace(GasLists(j).Digit, "'", "''") & "',"
                        bufSql = bufSql & GasLists(j).Points & ",'"
                        bufSql = bufSql & VB.Replace(GasLists(j).Units, "'", "''") & "',"
                        bufSql = bufSql & GasLists(j).Ratio & ","
                        ' Enabled is concatenated directly, so it appears as the Boolean text True
                        ' or False.
                        bufSql = bufSql & GasLists(j).Enabled & ",'"
                        ' GasDataHist is indexed by sensor first and record second, so (j, i) is
                        ' sensor j's reading for date i.
                        bufSql = bufSql & VB.Replace(GasDataHist(j, i).Before, "'", "''") & "','"
                        bufSql = bufSql & VB.Replace(GasDataHist(j, i).After, "'", "''") & "',"
                        'SDM-E対応
                        bufSql = bufSql & GasLists(j).IR_Hi_FullScale & ","
                        bufSql = bufSql & GasLists(j).IR_Hi_Chg & ","
                        bufSql = bufSql & GasLists(j).IR_Hi_Point & ",'"
                        bufSql = bufSql & VB.Replace(GasLists(j).IR_Hi_Unit, "'", "''") & "'"

                        bufSql = bufSql & IIf(j = (SensorCount - 1), ");", ",")
                    Next
                    logOleDB.ExecuteSql(bufSql)
                End If
            Next
        Else
            ' The bump branch follows the cHistory flow, including the duplicate-date check, SeqNo
            ' allocation and cradle rule, but writes to the bump table and uses the Date_Pc
            ' column.
            For i = 0 To mCount - 1

                '//bumpのSEQNO取得
                buf = "SELECT count(*)"
                buf = buf & " FROM bump"
                buf = buf & " Where RelNo=" & CStr(seqNoLogHead)
                buf = buf & " And Dates=#" & VB.Format(mDates(i), LocaleDateFormat) & "#"

                Dim ret As Object
                ret = logOleDB.SelectSqlScalar(buf)
                If ret = 0 Then
                    buf = "SELECT MAX(SEQNO)+1"
                    buf = buf & " FROM bump"

                    ret = logOleDB.SelectSqlScalar(buf)
                    If ret Is DBNull.Value Then
                        j = 1L
                    Else
                        j = CLng(ret)
                    End If

                    '//bump へのレコード追加
                    bufSql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                    ' Bump rows carry no IR_Hi columns; each sensor block ends with a Judge column
                    ' instead, giving 10 values per sensor.
                    bufSql = bufSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                    bufSql = bufSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge"
                    bufSql = bufSql & ") Values ("
                    bufSql = bufSql & CStr(j) & ","
                    bufSql = bufSql & CStr(seqNoLogHead) & ",'"
                    bufSql = bufSql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    bufSql = bufSql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    bufSql = bufSql & VB.Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
                    If calDatePc <> #12/31/1899# Then
                        If mDates(i) >= calDatePc Then
                            bufSql = bufSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                            bufSql = bufSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                            bufSql = bufSql & GasBase.LunchBreak & ","
                            bufSql = bufSql & "'" & VB.Replace(cradle, "'", "''") & "',"
                            bufSql = bufSql & "#" & Format(calDatePc, LocaleDateFormat) & "#,"
                            bufSql = bufSql & err & ","
                        Else
                            bufSql = bufSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                            bufSql = bufSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                            bufSql = bufSql & GasBase.LunchBreak & ","
                            bufSql = bufSql & "'',#12/31/1899#, 0,"
                        End If
                    Else
                        bufSql = bufSql & "#" & Format(Now, LocaleDateFormat) & "#,"
                        bufSql = bufSql & "#" & Format(mDates(i), LocaleDateFormat) & "#,"
                        bufSql = bufSql & GasBase.LunchBreak & ","
                        bufSql = bufSql & "'',#12/31/1899#, 0,"
                    End If

                    For j = 0 To (SensorCount - 1)
                        bufSql = bufSql & "'" & VB.Replace(GasLists(j).Names, "'", "''") & "','"
                        bufSql = bufSql & VB.Replace(GasLists(j).FullScale, "'", "''") & "','"
                        bufSql = bufSql & VB.Replace(GasLists(j).Digit, "'", "''") & "',"
                        bufSql = bufSql & GasLists(j).Points & ",'"
                        bufSql = bufSql & VB.Replace(GasLists(j).Units, "'", "''") & "',"
                        bufSql = bufSql & GasLists(j).Ratio & ","
                        bufSql = bufSql & GasLists(j).Enabled & ",'"
                        bufSql = bufSql & VB.Replace(GasDataHist(j, i).Before, "'", "''") & "','"
                        bufSql = bufSql & VB.Replace(GasDataHist(j, i).After, "'", "''") & "',"
                        ' BumpJudge is appended without quotes, so its text form must be a valid
                        ' SQL literal for the Judge column.
                        bufSql = bufSql & GasDataHist(j, i).BumpJudge
                        bufSql = bufSql & IIf(j = (SensorCount - 1), ");", ",")
                    Next
                    logOleDB.ExecuteSql(bufSql)
                Else
                End If
            Next
        End If
    End Sub

    '//cLatestHist へ保存
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As DockingE2.General.OleDbCon)

        Dim bufSql As String
        Dim i As Integer
        Dim buf As String
        Dim ret As Object
        Dim j As Long

        ' Deleting first leaves at most one latest row per SerialNo, UserID and StationID once the
        ' insert below runs. The values come from the SerialNo, User and Station members rather
        ' than GasBase.
        bufSql = "Delete From cLatestHist Where "
        bufSql = bufSql & " SerialNo='" & VB.Replace(mdlCalibrationStation.g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "'"
        bufSql = bufSql & " And UserID='" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        bufSql = bufSql & " And StationID ='" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(Station, 16) & "'"
        logOleDB.ExecuteSql(bufSql)

        '//cLatestHistのSEQNO取得
        buf = "SELECT MAX(SEQNO)+1"
        buf = buf & " FROM cLatestHist"

        ret = logOleDB.SelectSqlScalar(buf)
        If ret Is DBNull.Value Then
            j = 1L
        Else
            j = CLng(ret)
        End If

        bufSql = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        bufSql = bufSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        bufSql = bufSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After"
        bufSql = bufSql & ") Values ("
        bufSql = bufSql & CStr(j) & ",'"
        bufSql = bufSql & g_ClsOther.ChkNullsQuotes(User, 16) & "','"
        bufSql = bufSql & VB.Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "','"
        bufSql = bufSql & g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        bufSql = bufSql & "#" & VB.Format(Now, LocaleDateFormat) & "#,"
        ' CalLimit takes the value read from CalibrationPeriodCheckMethod.
        bufSql = bufSql & CalibrationPeriodCheckMethod.Read & ","
        ' This loop runs over SensorCmdCount rather than SensorCount. Each value except the enable
        ' flag and the calibration date goes through Val2SqlStr for SQL formatting.
        For i = 0 To SensorCmdCount - 1
            bufSql = bufSql & logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
            bufSql = bufSql & logOleDB.Val2SqlStr(FullScale.Read.Data(i)) & ","
            bufSql = bufSql & logOleDB.Val2SqlStr(Digit.Read.Data(i)) & ","
            bufSql = bufSql & logOleDB.Val2SqlStr(Point.Read.Point(i)) & ","
            bufSql = bufSql & logOleDB.Val2SqlStr(Unit.Read.Data(i)) & ","
            ' Only the first sensor stores its real Ratio value; every other sensor gets the fixed
            ' value -101.
            If i = 0 Then
                bufSql = bufSql & logOleDB.Val2SqlStr(Ratio.Read.Data(i)) & ","
            Else
                bufSql = bufSql & logOleDB.Val2SqlStr(-101) & ","
            End If
            ' A sensor counts as enabled when its ch2port entry is anything other than -1.
            bufSql = bufSql & IIf(Not ch2port(i) = -1, "True", "False") & ","
            bufSql = bufSql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i)) & ","
            ' The calibration date is written with # delimiters and LocaleDateFormat instead of
            ' Val2SqlStr, matching the date handling in InsertCalHist.
            bufSql = bufSql & "#" & VB.Format(LastCalibration.Read.CalDate(i), LocaleDateFormat) & "#,"
            bufSql = bufSql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i)) & ","
            bufSql = bufSql & logOleDB.Val2SqlStr(LastCalibration.Read.After(i))
            ' As in the other inserts, the last sensor closes the value list and every earlier
            ' sensor is followed by a comma.
            bufSql = bufSql & IIf(i = (SensorCmdCount - 1), ");", ",")
        Next
        logOleDB.ExecuteSql(bufSql)

    End Sub

End Class
