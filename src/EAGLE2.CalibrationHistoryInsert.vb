' Writes the device's calibration records into three log tables, using SQL text built by string
' concatenation and run through the OleDbCon wrapper. InsertCalHist finds or creates one Log_Head
' header row of the history type. It then adds a cHistory child row, linked by RelNo, for each
' stored calibration date not yet recorded under that header. InsertLastCalHist replaces the
' cLatestHist row for the current serial number, user and station with a snapshot of the latest
' per-sensor calibration. Every new SeqNo is the table's maximum plus one, or 1 when the table is
' empty.
Option Strict Off
Option Explicit On

Partial Public Class EAGLE2
    Inherits BaseDevice


#Region "Database"
    ''' <summary>
    ''' Stores the calibration history held in GasBase, GasLists, mDates and GasDataHist. cradle and
    ''' calDatePc are written only to child rows dated on or after calDatePc. A calDatePc of
    ''' #12/31/1899# turns that tagging off.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim sSql As String
        Dim i As Integer
        Dim nRelNo As Long 'parent_Relno
        Dim nChildRelNo As Long


        ' A negative result makes the method insert a new header. Any other result is reused as
        ' the parent RelNo, so later runs add their children under the existing header.
        nRelNo = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadHistory)

        If nRelNo < 0 Then
            Dim vntValue As Object
            ' MAX over an empty table is NULL, and NULL+1 stays NULL. If the highest SeqNo is 41,
            ' the query returns 42.
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"
            vntValue = logOleDB.SelectSqlScalar(sSql)
            ' A DBNull result means Log_Head has no rows yet, so numbering starts at 1.
            If vntValue Is System.DBNull.Value Then
                nRelNo = 1 'the first record
            Else
                nRelNo = CLng(vntValue)
            End If
            ' The values below are appended in exactly this column order. Adding, removing or
            ' reordering a column here requires the same change in the value sequence, and in each
            ' of the six per-gas blocks.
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
            sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            sSql = sSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sSql = sSql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sSql = sSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
            sSql = sSql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
            sSql = sSql & "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            sSql = sSql & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
            sSql = sSql & ") Values ("
            sSql = sSql & nRelNo & ","
            sSql = sSql & "'Calibration Histories',"
            ' Dates are wrapped in # delimiters as Jet/Access date literals and formatted with the
            ' shared locale format. The same pattern is used for every date in this file.
            sSql = sSql & "#" & Format(GasBase.Dates, mdlCalibrationStation.LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format(GasBase.Last, mdlCalibrationStation.LocaleDateFormat) & "#,"
            ' Text values have embedded single quotes doubled so they cannot end the SQL string
            ' literal early. The user and station go through ChkNullsQuotes, while the serial
            ' number goes through ChkNulls followed by an explicit Replace.
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSql = sSql & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            ' The Types column gets the numeric value of the same header type passed to
            ' CheckDuplicate above.
            sSql = sSql & CStr(mdlCalibrationStation.HeaderTypeEnums.enumHeadHistory) & ","
            sSql = sSql & "'" & Replace(Model, "'", "''") & "',"
            sSql = sSql & RomNumber.Read & ","
            sSql = sSql & GasBase.Interval & ","
            sSql = sSql & GasBase.Sampling & ","
            ' FolderID is always written as the fixed text '-----' for these history headers.
            sSql = sSql & "'-----',"
            sSql = sSql & GasBase.Dcount & ","
            sSql = sSql & GasBase.LunchBreak & ","
            sSql = sSql & GasBase.LEL_lo & ","
            sSql = sSql & GasBase.LEL_hi & ","
            sSql = sSql & GasBase.ppm_lo & ","
            sSql = sSql & GasBase.ppm_hi & ","
            sSql = sSql & GasBase.vol_lo & ","
            sSql = sSql & GasBase.vol_hi & ","

            ' Indexes 0 to 5 fill the Gas1 to Gas6 column groups in order. Each pass appends 20
            ' values, matching the 20 per-gas columns listed above.
            For i = 0 To 5
                ' An empty name or unit is written as a single space. The child insert below
                ' writes them unchanged.
                sSql = sSql & "'" & Replace(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " "), "'", "''") & "',"
                sSql = sSql & GasLists(i).FullScale & ","
                sSql = sSql & GasLists(i).Digit & ","
                ' Writes the literal True or False for the Enabled flag.
                sSql = sSql & IIf(GasLists(i).Enabled, "True", "False") & ","
                sSql = sSql & GasLists(i).Points & ",'"
                sSql = sSql & Replace(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " "), "'", "''") & "',"
                sSql = sSql & GasLists(i).Max & ","
                sSql = sSql & GasLists(i).Avr & ","
                sSql = sSql & GasLists(i).Min & ","
                sSql = sSql & "#" & Format(GasLists(i).MaxDate, mdlCalibrationStation.LocaleDateFormat) & "#,"
                sSql = sSql & "#" & Format(GasLists(i).MinDate, mdlCalibrationStation.LocaleDateFormat) & "#,"
                sSql = sSql & GasLists(i).Warning & ","
                sSql = sSql & GasLists(i).Alarm & ","
                sSql = sSql & GasLists(i).Stel & ","
                sSql = sSql & GasLists(i).Twa & ","
                sSql = sSql & GasLists(i).Ratio & ","

                sSql = sSql & GasLists(i).IR_Hi_FullScale & ","
                sSql = sSql & GasLists(i).IR_Hi_Chg & ","
                sSql = sSql & GasLists(i).IR_Hi_Point & ",'"
                sSql = sSql & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"


                ' A comma follows gas 1 to 5. After gas 6 the VALUES list and the statement are
                ' closed.
                sSql = sSql & IIf(i = 5, ");", ",")
            Next i
            logOleDB.ExecuteSql(sSql)


        End If

        Dim vntChildValue As Object
        ' Runs once per stored calibration entry, 0 to mCount-1. Index i selects both the date in
        ' mDates and the second index of GasDataHist.
        For i = 0 To mCount - 1

            ' Counts existing children under this header with the same date. If a matching row
            ' exists, the entry is skipped, so running the method again with the same data adds no
            ' duplicates.
            sSql = "SELECT count(*)"
            sSql = sSql & " FROM cHistory"
            sSql = sSql & " Where RelNo=" & nRelNo
            sSql = sSql & " And Dates=#" & Format(mDates(i), mdlCalibrationStation.LocaleDateFormat) & "#"

            vntChildValue = logOleDB.SelectSqlScalar(sSql)

            ' With Option Strict Off, the scalar result is compared late-bound. Only a count of
            ' exactly zero leads to an insert.
            If vntChildValue = 0 Then

                ' Same max-plus-one numbering as the header, but kept separately for cHistory.
                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM cHistory"

                vntChildValue = logOleDB.SelectSqlScalar(sSql)
                If vntChildValue Is System.DBNull.Value Then
                    nChildRelNo = 1 'the first record
                Else
                    nChildRelNo = CLng(vntChildValue)
                End If
                ' The child row repeats the gas setup from GasLists next to the per-entry Before
                ' and After readings. Each row is therefore complete without joining to the header
                ' beyond RelNo.
                sSql = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                sSql = sSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,"
                sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,"
                sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                sSql = sSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,"
                sSql = sSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
                sSql = sSql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6Before,Gas6After,"
                sSql = sSql & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"
                sSql = sSql & ") Values ("
                sSql = sSql & nChildRelNo & ","
                sSql = sSql & nRelNo & ",'"
                sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                sSql = sSql & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
                ' Three outcomes. When calDatePc is set and the entry date is on or after it, the
                ' row gets the cradle, calDatePc and err. In every other case it gets an empty
                ' cradle, the #12/31/1899# marker and a process_err of 0. Example: with calDatePc
                ' at 10:00, an entry at 09:59 takes the empty branch and one at 10:00 takes the
                ' tagged branch.
                If calDatePc <> #12/31/1899# Then
                    If mDates(i) >= calDatePc Then
                        ' WriteDates records when the row was inserted (Now). Dates holds the
                        ' calibration entry's own date, which the duplicate check above matches
                        ' against.
                        sSql = sSql & "#" & Format(Now, mdlCalibrationStation.LocaleDateFormat) & "#,"
                        sSql = sSql & "#" & Format(mDates(i), mdlCalibrationStation.LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ",'"
                        sSql = sSql & Replace(cradle, "'", "''") & "',#"
                        sSql = sSql & Format(calDatePc, mdlCalibrationStation.LocaleDateFormat) & "#,"
                        sSql = sSql & err & ","
                    Else
                        sSql = sSql & "#" & Format(Now, mdlCalibrationStation.LocaleDateFormat) & "#,"
                        sSql = sSql & "#" & Format(mDates(i), mdlCalibrationStation.LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ",'',#"
                        ' #12/31/1899# is written here as the no-value marker and matches the
                        ' value tested above.
                        sSql = sSql & Format(#12/31/1899#, mdlCalibrationStation.LocaleDateFormat) & "#, 0,"
                    End If
                Else
                    ' calDatePc is the marker, so no entry is tagged with cradle data.
                    sSql = sSql & "#" & Format(Now, mdlCalibrationStation.LocaleDateFormat) & "#,"
                    sSql = sSql & "#" & Format(mDates(i), mdlCalibrationStation.LocaleDateFormat) & "#,"
                    sSql = sSql & GasBase.LunchBreak & ",'',#"
                    sSql = sSql & Format(#12/31/1899#, mdlCalibrationStation.LocaleDateFormat) & "#, 0,"
                End If
                ' j chooses the gas slot (Gas1 to Gas6) and i stays on the current history entry.
                ' Each pass appends 13 values, matching the 13 per-gas columns.
                For j As Integer = 0 To 5
                    sSql = sSql & "'" & Replace(GasLists(j).Names, "'", "''") & "',"
                    sSql = sSql & GasLists(j).FullScale & ","
                    sSql = sSql & GasLists(j).Digit & ","
                    sSql = sSql & GasLists(j).Points & ",'"
                    sSql = sSql & Replace(GasLists(j).Units, "'", "''") & "',"
                    sSql = sSql & GasLists(j).Ratio & ","
                    ' The Boolean is concatenated directly, which produces the text True or False
                    ' in the SQL.
                    sSql = sSql & GasLists(j).Enabled & ","
                    ' GasDataHist(j, i) holds the reading for gas j in entry i. For example, (2,
                    ' 0) fills Gas3Before and Gas3After of the first entry.
                    sSql = sSql & GasDataHist(j, i).Before & ","
                    sSql = sSql & GasDataHist(j, i).After & ","

                    sSql = sSql & GasLists(j).IR_Hi_FullScale & ","
                    sSql = sSql & GasLists(j).IR_Hi_Chg & ","
                    sSql = sSql & GasLists(j).IR_Hi_Point & ",'"
                    sSql = sSql & Replace(GasLists(j).IR_Hi_Unit, "'", "''") & "'"

                    sSql = sSql & IIf(j = 5, ");", ",")
                Next j
                logOleDB.ExecuteSql(sSql)


            End If

        Next i

    End Sub

    ''' <summary>
    ''' Keeps one latest-calibration snapshot per serial, user and station. The values are read from
    ''' the Read properties of the device's setting objects rather than from GasLists. Seven sensor
    ''' slots are written here, against six in InsertCalHist.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As General.OleDbCon)
        Dim sSql As String
        Dim lngMaxSeqno As Long
        Dim vntValue As Object
        Dim i As Integer

        ' Removes the earlier snapshot using the same serial, user and station values the insert
        ' writes. After both statements run, the new row is the only one for that key.
        sSql = "Delete From cLatestHist Where "
        sSql = sSql & " SerialNo='" & Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "'"
        sSql = sSql & " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        sSql = sSql & " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"

        logOleDB.ExecuteSql(sSql)

        ' Numbering uses the maximum of the rows left after the delete, plus one. It returns 1
        ' when the table is empty.
        sSql = "SELECT MAX(SEQNO)+1"
        sSql = sSql & " FROM cLatestHist"
        vntValue = logOleDB.SelectSqlScalar(sSql)


        If vntValue Is System.DBNull.Value Then
            lngMaxSeqno = 1 'the first record
        Else
            lngMaxSeqno = CLng(vntValue)
        End If

        ' There are seven per-gas groups, Gas1 to Gas7. Each takes 15 values in this exact column
        ' order.
        sSql = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        sSql = sSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After,"
        sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3AutoCal,Gas3CalDate,Gas3Before,Gas3After,"
        sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4AutoCal,Gas4CalDate,Gas4Before,Gas4After,"
        sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
        sSql = sSql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5AutoCal,Gas5CalDate,Gas5Before,Gas5After,"
        sSql = sSql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"
        sSql = sSql & "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Ratio,Gas6Enable,Gas6AutoCal,Gas6CalDate,Gas6Before,Gas6After,"
        sSql = sSql & "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit,"
        sSql = sSql & "Gas7Name,Gas7Full,Gas7Desit,Gas7Point,Gas7Unit,Gas7Ratio,Gas7Enable,Gas7AutoCal,Gas7CalDate,Gas7Before,Gas7After,"
        sSql = sSql & "Gas7_IRHiFs, Gas7_IRHiChg, Gas7_IRHiPnt, Gas7_IRHiUnit"
        sSql = sSql & ") Values ("
        sSql = sSql & lngMaxSeqno & ",'"
        sSql = sSql & g_ClsOther.ChkNullsQuotes(User, 16) & "','"
        sSql = sSql & Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "','"
        sSql = sSql & g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        sSql = sSql & "#" & Format(Now, mdlCalibrationStation.LocaleDateFormat) & "#,"
        ' CalLimit receives the value of the calibration period check method setting.
        sSql = sSql & CalibrationPeriodCheckMethod.Read & ","
        ' i runs from 0 to 6 and fills Gas1 to Gas7. The per-sensor arrays are all read at the
        ' same index i.
        For i = 0 To 6
            sSql = sSql & "'" & Replace(Name.Read.Data(i), "'", "''") & "',"
            sSql = sSql & FullScale.Read.Data(i) & ","
            sSql = sSql & Digit.Read.Data(i) & ","
            sSql = sSql & Point.Read.Point(i) & ",'"
            sSql = sSql & Replace(Unit.Read.Data(i), "'", "''") & "',"
            ' Only the first sensor writes a real ratio. Sensors 2 to 7 store -101 in their Ratio
            ' columns.
            If i = 0 Then
                sSql = sSql & Ratio.Read.Data(i) & ","
            Else
                sSql = sSql & -101 & ","
            End If
            ' A sensor counts as enabled when its GasCombination entry is greater than zero.
            sSql = sSql & IIf(GasCombination.Read.Sensor(i) > 0, "True", "False") & ","
            sSql = sSql & AutoCALDensity.Read.SensorValue(i) & ","
            sSql = sSql & "#" & Format(LastCalibration.Read.CalDate(i), mdlCalibrationStation.LocaleDateFormat) & "#,"
            sSql = sSql & LastCalibration.Read.Before(i) & ","
            sSql = sSql & LastCalibration.Read.After(i) & ","
            ' Only sensors 5 to 7 (i = 4 to 6) carry IR high-range data. They map to IRAutoRange
            ' indexes 0 to 2: for example, i = 6 reads index 2 into the Gas7_IRHi columns.
            If i >= 4 Then
                sSql = sSql & IRAutoRange.Read.IR_HiFullScale(i - 4) & ","
                sSql = sSql & IRAutoRange.Read.changeDenst(i - 4) & ","
                sSql = sSql & IRAutoRange.Read.IR_HiPoint(i - 4) & ",'"
                sSql = sSql & Replace(IRAutoRange.Read.IR_HiUnit(i - 4), "'", "''") & "'"
            Else
                ' Sensors 1 to 4 get -101 in the three numeric IR columns. The unit column, which
                ' is text, gets the string '-101'.
                sSql = sSql & -101 & ","
                sSql = sSql & -101 & ","
                sSql = sSql & -101 & ",'"
                sSql = sSql & -101 & "'"
            End If

            ' After the seventh sensor the VALUES list and the statement are closed instead of
            ' adding a comma.
            sSql = sSql & IIf(i = 6, ");", ",")
        Next i
        ' The delete and this insert run as two separate ExecuteSql calls.
        logOleDB.ExecuteSql(sSql)
    End Sub
#End Region


End Class
