' Writes snapshot records from the device's in-memory readings into a log database through the
' supplied OleDbCon. Each insert routine first calls CheckDuplicate and does nothing unless it
' returns a negative number. Otherwise it takes the next SeqNo as MAX(SEQNO)+1, inserts one
' Log_Head row built from GasBase and GasLists, and then inserts a detail row in SnapShot or LEAK
' whose RelNo holds that header SeqNo. The SQL is assembled as literal text, so every string value
' has its apostrophes doubled before it is embedded. MakeCalErrHeader instead refills GasBase and
' the date bookkeeping for a calibration-error header.
Option Strict Off
Option Explicit On

Imports DockingE2.General.ClsOther
Imports DockingE2.General.OleDbCon
Imports BaseCommunication

Partial Public Class Series03
    Inherits BaseDevice

    ''' <summary>
    ''' Writes a Log_Head row of type enumHeadSnapShot followed by one SnapShot row carrying the
    ''' current value and event of every sensor, both keyed off the same new header number.
    ''' </summary>
    Private Sub InsertSnapShot(ByVal logOleDB As General.OleDbCon)
        Dim i As Integer
        Dim SnapSeqNo, TempSeqNo As Long, SQL As String
        Dim TempExecuteSql As Object
        ' A negative result means no matching header exists yet; any other value skips both
        ' inserts, so calling this twice for the same reading adds nothing.
        SnapSeqNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadSnapShot)
        If SnapSeqNo < 0 Then
            SQL = "SELECT MAX(SEQNO)+1"
            SQL &= " FROM Log_Head"
            TempExecuteSql = logOleDB.SelectSqlScalar(SQL)
            ' MAX over an empty table is NULL, and NULL+1 stays NULL, so the scalar comes back as
            ' DBNull and numbering starts at 1; with existing SeqNos up to 41 the query returns
            ' 42.
            If TempExecuteSql Is System.DBNull.Value Then
                SnapSeqNo = 1
            Else
                SnapSeqNo = CLng(TempExecuteSql)
            End If
            ' The column list names only the Gas1 fields, while the loop below appends a block of
            ' values for every sensor.
            SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            SQL &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SQL &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SQL &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            SQL &= ") Values ("
            SQL &= SnapSeqNo & ","
            ' An empty name is stored as a single space, and apostrophes are doubled so a name
            ' such as O'Neil stays inside its quoted literal.
            SQL &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            ' Dates are written as hash-delimited literals in LocaleDateFormat rather than as
            ' parameters.
            SQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            SQL &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SQL &= "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' The header type recorded here is what tells a snapshot header apart from a leak
            ' snapshot header.
            SQL &= CStr(HeaderTypeEnums.enumHeadSnapShot) & "," 'Type
            SQL &= "'" & Replace(Model, "'", "''") & "',"
            SQL = SQL & RomNumber.Read & ","
            SQL &= CStr(GasBase.Interval) & "," 'Interval
            SQL &= CStr(GasBase.Sampling) & "," 'Sampling
            SQL &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            SQL &= CStr(GasBase.Dcount) & "," 'Dcount
            SQL &= CStr(GasBase.LunchBreak) & "," 'LunchBreak
            SQL &= CStr(GasBase.LEL_lo) & "," 'LEL_lo
            SQL &= CStr(GasBase.LEL_hi) & "," 'LEL_hi
            SQL &= CStr(GasBase.ppm_lo) & "," 'ppm_lo
            SQL &= CStr(GasBase.ppm_hi) & "," 'ppm_hi
            SQL &= CStr(GasBase.vol_lo) & "," 'vol_lo
            SQL &= CStr(GasBase.vol_hi) & "," 'vol_hi
            ' Each pass appends one sensor's header values in the column order above; the closing
            ' parenthesis is added only on the final pass, so the statement is finished only when
            ' SensorCount is at least 1.
            For i = 0 To SensorCount - 1
                'cn gn gf gp gu es gc gm gd ga gn gx gv gs gt g_ratio
                SQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
                ' FullScale and Digit are embedded as quoted literals in the header, while the
                ' SnapShot row below writes the same values unquoted.
                SQL &= GasLists(i).FullScale & "','"
                SQL &= GasLists(i).Digit & "',"
                ' Booleans are written as the words True and False rather than as numbers.
                SQL &= IIf(GasLists(i).Enabled, "True", "False") & ","
                SQL &= GasLists(i).Points & ",'"
                SQL &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                SQL &= GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                SQL &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                SQL &= GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "',"
                SQL &= GasLists(i).Ratio & ","
                SQL &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                SQL &= IIf(i = SensorCount - 1, ");", ",")
            Next i
            ' The header is inserted before the detail row so that SnapSeqNo already names an
            ' existing Log_Head row when it is used as RelNo.
            logOleDB.ExecuteSql(SQL)

            'Insert Records in SnapShot
            SQL = "SELECT MAX(SEQNO)+1"
            ' SnapShot keeps its own SeqNo sequence, numbered the same way as Log_Head, starting
            ' at 1 when the table is empty.
            SQL &= " FROM SnapShot"
            TempExecuteSql = logOleDB.SelectSqlScalar(SQL)
            If TempExecuteSql Is System.DBNull.Value Then
                TempSeqNo = 1
            Else
                TempSeqNo = CLng(TempExecuteSql)
            End If
            ' The column list is fixed at five sensors, and the loop supplies eight values per
            ' sensor in the same order: name, full scale, digit, point, unit, enable, value and
            ' status.
            SQL = "Insert Into SnapShot (SeqNo,"
            SQL &= "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates ,"
            SQL &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1val,Gas1sts,"
            SQL &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2val,Gas2sts,"
            SQL &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3val,Gas3sts,"
            SQL &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts,"
            SQL &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Enable,Gas5val,Gas5sts" & ") values ("
            SQL &= CStr(TempSeqNo) & "," 'SeqNo
            ' RelNo ties this snapshot row to the Log_Head row inserted just above.
            SQL &= SnapSeqNo & "," 'RelNo
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'," 'UserID
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'," 'StationID
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "'," 'SerialNo
            SQL &= "#" & Format(Now, LocaleDateFormat) & "#," 'date Writting
            SQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#," 'data collected date
            For i = 0 To SensorCount - 1
                'gn gf gp gu es gc gv gs 
                SQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
                SQL &= CStr(GasLists(i).FullScale) & ","
                SQL &= CStr(GasLists(i).Digit) & ","
                SQL &= CStr(GasLists(i).Points) & ",'"
                SQL &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                SQL &= IIf(GasLists(i).Enabled, "True", "False") & ","
                ' Value and status come from GasDatasSnap, the captured readings, while the
                ' descriptive fields come from GasLists.
                SQL &= CStr(GasDatasSnap(i).Values) & ","
                ' The last sensor closes the VALUES list; every earlier sensor is followed by a
                ' comma.
                SQL &= CStr(GasDatasSnap(i).Events) & IIf(i = SensorCount - 1, ");", ",")
            Next i
            logOleDB.ExecuteSql(SQL)
        End If
    End Sub

    ''' <summary>
    ''' Writes a Log_Head row of type enumHeadLeakSnapShot, then one LEAK row holding a single
    ''' channel's reading plus a PEAK or BASE mode flag.
    ''' </summary>
    Private Sub InsertLeakSnap(ByVal logOleDB As General.OleDbCon)
        Dim i As Integer
        Dim SnapSeqNo, TempSeqNo As Long, SQL As String
        Dim TempExecuteSql As Object
        ' The duplicate check uses the leak header type, so an existing ordinary snapshot header
        ' does not block this insert.
        SnapSeqNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadLeakSnapShot)
        If SnapSeqNo < 0 Then
            SQL = "SELECT MAX(SEQNO)+1"
            SQL &= " FROM Log_Head"
            TempExecuteSql = logOleDB.SelectSqlScalar(SQL)
            If TempExecuteSql Is System.DBNull.Value Then
                SnapSeqNo = 1
            Else
                SnapSeqNo = CLng(TempExecuteSql)
            End If
            SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            SQL &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SQL &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SQL &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            SQL &= ") Values ("
            SQL &= SnapSeqNo & ","
            SQL &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
            SQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            SQL &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SQL &= "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            SQL &= CStr(HeaderTypeEnums.enumHeadLeakSnapShot) & "," 'Type
            SQL &= "'" & Replace(Model, "'", "''") & "',"
            SQL = SQL & RomNumber.Read & ","
            SQL &= CStr(GasBase.Interval) & "," 'Interval
            SQL &= CStr(GasBase.Sampling) & "," 'Sampling
            SQL &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            SQL &= CStr(GasBase.Dcount) & "," 'Dcount
            SQL &= CStr(GasBase.LunchBreak) & "," 'LunchBreak
            SQL &= CStr(GasBase.LEL_lo) & "," 'LEL_lo
            SQL &= CStr(GasBase.LEL_hi) & "," 'LEL_hi
            SQL &= CStr(GasBase.ppm_lo) & "," 'ppm_lo
            SQL &= CStr(GasBase.ppm_hi) & "," 'ppm_hi
            SQL &= CStr(GasBase.vol_lo) & "," 'vol_lo
            SQL &= CStr(GasBase.vol_hi) & "," 'vol_hi
            ' The header body is built exactly as in InsertSnapShot, including one value block for
            ' each sensor.
            For i = 0 To SensorCount - 1
                'cn gn gf gp gu es gc gm gd ga gn gx gv gs gt g_ratio
                SQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
                SQL &= GasLists(i).FullScale & "','"
                SQL &= GasLists(i).Digit & "',"
                SQL &= IIf(GasLists(i).Enabled, "True", "False") & ","
                SQL &= GasLists(i).Points & ",'"
                SQL &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "','"
                SQL &= GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                SQL &= "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                SQL &= GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "',"
                SQL &= GasLists(i).Ratio & ","
                SQL &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                SQL &= IIf(i = SensorCount - 1, ");", ",")
            Next i
            logOleDB.ExecuteSql(SQL)

            'Insert Records in LEAK
            SQL = "SELECT MAX(SEQNO)+1"
            ' LEAK numbers its rows independently of Log_Head, in the same MAX+1 way.
            SQL &= " FROM LEAK"
            TempExecuteSql = logOleDB.SelectSqlScalar(SQL)
            If TempExecuteSql Is System.DBNull.Value Then
                TempSeqNo = 1
            Else
                TempSeqNo = CLng(TempExecuteSql)
            End If
            ' Only the Gas4 columns are listed, matching the single channel written below.
            SQL = "Insert Into LEAK (SeqNo,"
            SQL &= "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates, FolderID, Mode ,"
            SQL &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts) values ("
            SQL &= CStr(TempSeqNo) & "," 'SeqNo
            SQL &= SnapSeqNo & "," 'RelNo
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "'," 'UserID
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "'," 'StationID
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "'," 'SerialNo
            SQL &= "#" & Format(Now, LocaleDateFormat) & "#," 'date Writting
            SQL &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#," 'data collected date
            SQL &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            ' The mode is taken from LunchBreak: a value of 2 stores 'PEAK', and any other value,
            ' such as 0 or 1, stores 'BASE'.
            SQL &= IIf(GasBase.LunchBreak = 2, "'PEAK'", "'BASE'") & ","
            ' Index 3 is the fourth entry in GasLists and GasDatasSnap, which is why its values go
            ' into the Gas4 columns.
            i = 3 'O2, LEL, CO, H2S  only, for leakSnap need , so use only Number 3 CH
            'gn gf gp gu es gc gv gs 
            SQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "',"
            SQL &= CStr(GasLists(i).FullScale) & ","
            SQL &= CStr(GasLists(i).Digit) & ","
            SQL &= CStr(GasLists(i).Points) & ",'"
            SQL &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
            SQL &= IIf(GasLists(i).Enabled, "True", "False") & ","
            SQL &= CStr(GasDatasSnap(i).Values) & ","
            ' No loop is used here, so the statement is closed directly after the one channel.
            SQL &= CStr(GasDatasSnap(i).Events) & ");"
            logOleDB.ExecuteSql(SQL)
        End If
    End Sub

    ''' <summary>
    ''' Prepares GasBase as a header for a calibration error dated at the given time, copying the
    ''' user, station, serial number and trend interval from the device.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        Me.GasBase.LogNo = 0
        Me.GasBase.UserID = Me.User
        Me.GasBase.StationID = Me.Station
        Me.GasBase.SerialNo = Me.SerialNo
        Me.GasBase.Interval = Me.IntervalTrendCycle.Read
        Me.GasBase.Dates = dates
        ' LunchBreak is cleared to 0, which InsertLeakSnap would record as 'BASE'.
        Me.GasBase.LunchBreak = 0
        ' The date list is reset to hold just this one entry, and mCount is set to match.
        Me.mDates(0) = dates
        Me.mCount = 1
    End Sub

End Class 'end of Series03 class  
