Imports DockingE2.BaseCommunication
Imports DockingE2.General
Imports DockingE2.Constants


Partial Public Class Series03
    Inherits BaseDevice


    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a '...' SQL literal (O'Neil becomes
    ''' O''Neil), and turns Nothing into an empty string; it does not add the surrounding quotes.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function


    ''' <summary>
    ''' 履歴テーブル書き込み
    ''' </summary>
    ''' <param name="logOleDB"></param>
    ''' <param name="cradle"></param>
    ''' <param name="calDatePc"></param>
    ''' <remarks></remarks>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim i As Integer, insCount As Long
        Dim parSeq As Long
        Dim sql As String
        Dim obj As Object
        Dim idx As Integer
        Dim k As Integer
        Dim obj1 As Object

        ' The measurement mode picks the header type: calibration records go under the history
        ' header type, and every other mode is stored as a bump test. The same test decides the
        ' child table further down.
        If GasBase.Sampling = MeasModeEnums.calibration Then
            parSeq = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)
        Else
            parSeq = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        End If

        ' A negative result from CheckDuplicate leads to creating a new Log_Head row. Any other
        ' value is reused as the parent sequence number, so the header insert is skipped and only
        ' the child rows below are written.
        If parSeq < 0 Then

            '親テーブルのシーケンス番号最大取得
            sql = "SELECT MAX(SEQNO)+1"
            sql &= " FROM Log_Head"
            ' MAX over an empty table returns NULL, which arrives as DBNull, so numbering starts
            ' at 1. Otherwise it continues from the current maximum, e.g. 41 gives 42.
            obj = logOleDB.SelectSqlScalar(sql)
            If obj Is DBNull.Value Then
                parSeq = 1
            Else
                parSeq = CLng(obj)
            End If

            'Log_Headの書き込み
            '---  Dataの部分  ---
            '項目数はあらかじめセットしておくこと(MAX)
            sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"

            sql &= ") Values ("
            sql &= parSeq & ","
            ' The Names text and the Types value written a few lines later both follow the same
            ' mode test as the CheckDuplicate call. This keeps a header's label and its type
            ' consistent.
            If GasBase.Sampling = MeasModeEnums.calibration Then
                sql &= "'Calibration Histories',"
            Else
                sql &= "'Bump Test',"
            End If
            ' Dates are written as #...# date literals in LocaleDateFormat, the same format used
            ' for every date comparison and insert in this class.
            sql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            If GasBase.Sampling = MeasModeEnums.calibration Then
                sql &= CStr(HeaderTypeEnums.enumHeadHistory) & ","
            Else
                sql &= CStr(HeaderTypeEnums.enumHeadBumpTest) & ","
            End If
            sql &= "'" & SqlText(Model) & "',"
            sql &= RomNumber.Read & ","
            sql &= GasBase.Interval & ","
            sql &= GasBase.Sampling & ","
            ' FolderID is always written as the fixed text '-----' for headers created here.
            sql &= "'-----',"
            sql &= GasBase.Dcount & ","
            sql &= GasBase.LunchBreak & ","
            sql &= GasBase.LEL_lo & ","
            sql &= GasBase.LEL_hi & ","
            sql &= GasBase.ppm_lo & ","
            sql &= GasBase.ppm_hi & ","
            sql &= GasBase.vol_lo & ","
            sql &= GasBase.vol_hi & ","

            ' Each sensor appends one block of values in the same order as the Gas1 column group.
            ' The last sensor closes the statement. For example, with SensorCount 3, sensors 0 and
            ' 1 end with "," and sensor 2 ends with ");".
            For i = 0 To SensorCount - 1
                ' An empty or Nothing name is stored as a single space, because Len of Nothing is
                ' 0. Units get the same treatment two lines down.
                sql &= "'" & SqlText(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ")) & "','"
                sql &= SqlText(GasLists(i).FullScale) & "','"
                sql &= SqlText(GasLists(i).Digit) & "',"
                ' The Boolean is written as the bare literal True or False, not as a quoted
                ' string.
                sql &= IIf(GasLists(i).Enabled, "True", "False") & ","
                sql &= GasLists(i).Points & ",'"
                sql &= SqlText(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ")) & "','"
                '“ttlMax”,”ttlAvr”,”ttlMin”
                sql &= SqlText(GasLists(i).Max) & "','"
                sql &= SqlText(GasLists(i).Avr) & "','"
                sql &= SqlText(GasLists(i).Min) & "',"
                sql &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,"
                sql &= "#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sql &= SqlText(GasLists(i).Warning) & "','"
                sql &= SqlText(GasLists(i).Alarm) & "','"
                sql &= SqlText(GasLists(i).Stel) & "','"
                sql &= SqlText(GasLists(i).Twa) & "',"
                sql &= GasLists(i).Ratio & ","

                sql &= GasLists(i).IR_Hi_FullScale & ","
                sql &= GasLists(i).IR_Hi_Chg & ","
                sql &= GasLists(i).IR_Hi_Point & ",'"
                sql &= SqlText(GasLists(i).IR_Hi_Unit) & "'"

                sql &= IIf(i = SensorCount - 1, ");", ",")
            Next i
            ' The whole header, including every sensor block, goes to the database in one
            ' statement.
            logOleDB.ExecuteSql(sql)

        End If

        'Dcount()がデータ数(MAX=90)
        '記録履歴の書き込み(mCountには取り込んだデータ数格納されてる)
        If GasBase.Sampling = MeasModeEnums.calibration Then
            ' mCount is the number of records read in, and mDates holds one timestamp per record.
            ' A record is inserted only if cHistory has no row with the same parent sequence and
            ' date. Running this again for the same data therefore adds nothing new.
            For idx = 0 To mCount - 1
                '重複チェック用シーケンス番号取得
                sql = "SELECT count(*)"
                sql &= " FROM cHistory"
                sql &= " Where RelNo=" & parSeq
                sql &= " And Dates=#" & Format(mDates(idx), LocaleDateFormat) & "#"
                obj = logOleDB.SelectSqlScalar(sql)
                If obj = 0 Then
                    'シーケンス番号取得
                    sql = "SELECT MAX(SEQNO)+1"
                    sql &= " FROM cHistory"
                    obj = logOleDB.SelectSqlScalar(sql)
                    If obj Is DBNull.Value Then
                        insCount = 1
                    Else
                        insCount = CLng(obj)
                    End If
                    sql = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                    sql &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                    sql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
                    sql &= ") Values ("
                    sql &= insCount & ","
                    sql &= parSeq & ",'"
                    sql &= g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    sql &= g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    sql &= g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    '2010.01.22 cal_date_pcの追加
                    If Not (calDatePc = New Date(1899, 12, 31)) Then
                        If Not (mDates(idx) < calDatePc) Then
                            sql &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(idx), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & SqlText(cradle) & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                        Else
                            sql &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(idx), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        sql &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(idx), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                    ' Unlike the header, names and units are written as they are, with no space
                    ' substitution. Enabled is converted by string concatenation, which gives True
                    ' or False.
                    For i = 0 To SensorCount - 1
                        sql &= "'" & SqlText(GasLists(i).Names) & "','"
                        sql &= SqlText(GasLists(i).FullScale) & "','"
                        sql &= SqlText(GasLists(i).Digit) & "',"
                        sql &= GasLists(i).Points & ",'"
                        sql &= SqlText(GasLists(i).Units) & "',"
                        sql &= GasLists(i).Ratio & ","
                        sql &= GasLists(i).Enabled & ",'"
                        ' GasDataHist is indexed by sensor first and record second. Before and
                        ' After come from record idx, while the other fields come from the current
                        ' sensor list.
                        sql &= SqlText(GasDataHist(i, idx).Before) & "','"
                        sql &= SqlText(GasDataHist(i, idx).After) & "',"

                        sql &= GasLists(i).IR_Hi_FullScale & ","
                        sql &= GasLists(i).IR_Hi_Chg & ","
                        sql &= GasLists(i).IR_Hi_Point & ",'"
                        sql &= SqlText(GasLists(i).IR_Hi_Unit) & "'"

                        sql &= IIf(i = SensorCount - 1, ");", ",")
                    Next i
                    logOleDB.ExecuteSql(sql)
                End If
            Next idx
        Else
            ' The bump branch follows the calibration branch with three differences: the table is
            ' bump, the PC date column is Date_Pc, and each sensor adds a Gas1Judge value.
            For k = 0 To mCount - 1
                '重複チェック用シーケンス番号取得
                sql = "SELECT count(*)"
                sql &= " FROM bump"
                sql &= " Where RelNo=" & parSeq
                sql &= " And Dates=#" & Format(mDates(k), LocaleDateFormat) & "#"
                obj1 = logOleDB.SelectSqlScalar(sql)
                ' As in the calibration branch, a record whose parent sequence and date already
                ' exist in bump is skipped.
                If obj1 = 0 Then
                    'シーケンス番号取得
                    sql = "SELECT MAX(SEQNO)+1"
                    sql &= " FROM bump"
                    obj1 = logOleDB.SelectSqlScalar(sql)
                    If obj1 Is DBNull.Value Then
                        insCount = 1
                    Else
                        insCount = CLng(obj1)
                    End If
                    sql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                    sql &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                    sql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
                    sql &= ") Values ("
                    sql &= insCount & ","
                    sql &= parSeq & ",'"
                    sql &= g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                    sql &= g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                    sql &= g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
                    '2010.01.22 cal_date_pcの追加
                    If Not (calDatePc = New Date(1899, 12, 31)) Then
                        If Not (mDates(k) < calDatePc) Then
                            sql &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'" & SqlText(cradle) & "',#" & Format(calDatePc, LocaleDateFormat) & "#," & err & ","
                        Else
                            sql &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                        End If
                    Else
                        sql &= "#" & Format(Now, LocaleDateFormat) & "#,#" & Format(mDates(k), LocaleDateFormat) & "#," & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If

                    For i = 0 To SensorCount - 1
                        sql &= "'" & SqlText(GasLists(i).Names) & "','"
                        sql &= SqlText(GasLists(i).FullScale) & "','"
                        sql &= SqlText(GasLists(i).Digit) & "',"
                        sql &= GasLists(i).Points & ",'"
                        sql &= SqlText(GasLists(i).Units) & "',"
                        sql &= GasLists(i).Ratio & ","
                        sql &= GasLists(i).Enabled & ",'"
                        sql &= SqlText(GasDataHist(i, k).Before) & "','"
                        sql &= SqlText(GasDataHist(i, k).After) & "',"
                        ' BumpJudge is appended without quotes, right after the After reading, to
                        ' fill the Gas1Judge column.
                        sql &= GasDataHist(i, k).BumpJudge & ","

                        sql &= GasLists(i).IR_Hi_FullScale & ","
                        sql &= GasLists(i).IR_Hi_Chg & ","
                        sql &= GasLists(i).IR_Hi_Point & ",'"
                        sql &= SqlText(GasLists(i).IR_Hi_Unit) & "'"

                        sql &= IIf(i = SensorCount - 1, ");", ",")
                    Next i
                    logOleDB.ExecuteSql(sql)
                End If
            Next k
        End If
    End Sub


    ''' <summary>
    ''' 最新ヒストリーテーブル書き込み
    ''' </summary>
    ''' <param name="logOleDB"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDbCon)
        Dim i As Integer, insCount As Long
        Dim mstr As String
        Dim obj As Object

        ' First the existing row for this serial number, user and station is deleted. This leaves
        ' at most one latest snapshot per combination from this method's inserts. These keys come
        ' from the SerialNo, User and Station members, not from GasBase.
        mstr = "Delete From cLatestHist Where "
        mstr &= " SerialNo=" & logOleDB.Val2SqlStr(SerialNo)
        mstr &= " And UserID=" & logOleDB.Val2SqlStr(User)
        mstr &= " And StationID =" & logOleDB.Val2SqlStr(Station)
        logOleDB.ExecuteSql(mstr)

        'シーケンス番号取得
        mstr = "SELECT MAX(SEQNO)+1"
        mstr &= " FROM cLatestHist"
        ' The new row's sequence number is MAX+1 over what remains after the delete, and an empty
        ' table starts at 1. Deleting the highest row can therefore let its number be handed out
        ' again.
        obj = logOleDB.SelectSqlScalar(mstr)
        If obj Is DBNull.Value Then
            insCount = 1
        Else
            insCount = CLng(obj)
        End If

        mstr = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        mstr &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        mstr &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
        mstr &= ") Values ("
        mstr &= insCount & ","
        mstr &= logOleDB.Val2SqlStr(User) & ","
        mstr &= logOleDB.Val2SqlStr(SerialNo) & ","
        mstr &= logOleDB.Val2SqlStr(Station) & ","
        mstr &= "#" & Format(Now, LocaleDateFormat) & "#,"
        ' The values in this insert come from the device-read members (Read properties) rather
        ' than from GasBase and GasLists, which InsertCalHist uses.
        mstr &= CalibrationPeriodCheckMethod.Read & ","

        ' The loop runs over SensorCmdCount rather than SensorCount. Each sensor appends one block
        ' matching the Gas1 column group, and the last block closes the statement with ");".
        For i = 0 To SensorCmdCount - 1
            mstr &= logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
            mstr &= logOleDB.Val2SqlStr(FullScale.Read.Data(i)) & ","
            mstr &= logOleDB.Val2SqlStr(Digit.Read.Data(i)) & ","
            mstr &= logOleDB.Val2SqlStr(Point.Read.Point(i)) & ","
            mstr &= logOleDB.Val2SqlStr(Unit.Read.Data(i)) & ","
            ' Only sensor 0 stores its ratio reading. Every other sensor gets the fixed value -101
            ' in that column.
            If i = 0 Then
                mstr &= logOleDB.Val2SqlStr(Ratio.Read.Data(i)) & ","
            Else
                mstr &= logOleDB.Val2SqlStr(-101) & ","
            End If
            ' A sensor counts as enabled when ch2port maps it to something other than -1.
            mstr &= IIf(ch2port(i) <> -1, "True", "False") & ","
            mstr &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i)) & ","
            mstr &= "#" & Format(LastCalibration.Read.CalDate(i), LocaleDateFormat) & "#,"
            mstr &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(i)) & ","
            mstr &= logOleDB.Val2SqlStr(LastCalibration.Read.After(i)) & ","

            ' The four IR columns are always filled with the constant -101 here, and the unit
            ' column gets it as quoted text.
            mstr &= -101 & ","
            mstr &= -101 & ","
            mstr &= -101 & ","
            mstr &= "'" & -101 & "'"

            mstr &= IIf(i = SensorCmdCount - 1, ");", ",")
        Next i
        logOleDB.ExecuteSql(mstr)

    End Sub

End Class
