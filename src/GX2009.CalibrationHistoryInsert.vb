Option Explicit On

Imports DockingE2.mdlCalibrationStation
Imports DockingE2.General

Partial Public Class GX2009

    Inherits BaseDevice

#Region " Gas Block Variables "

#End Region

#Region " Inserting Calibration Histories "

    ''' <summary>
    ''' Writes the header and per-date history rows that SetCalData gathered in mCount, mDates and
    ''' GasDataHist. CalibrationHistoryFileRead calls it once for each header date and again after
    ''' the dump scan ends. A new Log_Head row is inserted only when CheckDuplicate returns a
    ''' negative value; otherwise the returned value is reused as RelNo for the child rows.
    ''' GasBase.Sampling picks the child table: 0 writes to cHistory, any other value writes to
    ''' bump.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)

        Dim sqlStr As String
        Dim rsVal As Object
        ' OLE_RelNo ends up holding the header key shared by every child row, while OLE_SeqNo is
        ' recomputed for each child row inserted.
        Dim OLE_RelNo As Long
        Dim OLE_SeqNo As Long

        OLE_RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)                           'Are we dealing with a new calibration or an already existing calibration.

        If OLE_RelNo < 0 Then

            ' A new Log_Head key is one more than the current maximum; MAX over an empty table
            ' returns NULL, which is turned into 1 just below.
            sqlStr = "SELECT MAX(SEQNO)+1"
            sqlStr += " FROM Log_Head"

            Dim logHead_RelNo As Object = logOleDB.SelectSqlScalar(sqlStr)
            ' From here on, OLE_RelNo holds the new header key, and every cHistory or bump row
            ' inserted later in this call links to it.
            If logHead_RelNo Is DBNull.Value Then OLE_RelNo = 1 Else OLE_RelNo = CLng(logHead_RelNo)

            ' The column list names four gases, and the sensor loop below supplies one group of 20
            ' values per sensor in GasLists order, so index 0 fills the Gas1 columns.
            sqlStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sqlStr += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sqlStr += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sqlStr += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sqlStr += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sqlStr += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sqlStr += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sqlStr += "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sqlStr += "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sqlStr += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sqlStr += "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sqlStr += "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sqlStr += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
            sqlStr += ") Values ("
            sqlStr = sqlStr & CStr(OLE_RelNo) & ","

            ' Sampling 0 labels the header as calibration histories and any nonzero value labels
            ' it a bump test; the Types value written a few fields later follows the same test.
            If Me.GasBase.Sampling = 0 Then
                sqlStr += "'Calibration Histories',"
            Else
                sqlStr += "'Bump Test',"
            End If

            ' Dates are written as #-delimited date literals formatted with LocaleDateFormat;
            ' Dates and Last come from the header parsed out of the dump.
            sqlStr = sqlStr & "#" & Format(Me.GasBase.Dates, LocaleDateFormat) & "#,"
            sqlStr = sqlStr & "#" & Format(Me.GasBase.Last, LocaleDateFormat) & "#,"
            ' UserID and StationID pass through ChkNullsQuotes with SQLNull.chkString16, and
            ' SerialNo through ChkNulls with SQLNull.chkString20, before being wrapped in quotes.
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(Me.GasBase.UserID, SQLNull.chkString16) & "',"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(Me.GasBase.StationID, SQLNull.chkString16) & "',"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNulls(Me.GasBase.SerialNo, SQLNull.chkString20) & "',"
            If Me.GasBase.Sampling = 0 Then
                sqlStr = sqlStr & CStr(HeaderTypeEnums.enumHeadHistory) & ","
            Else
                sqlStr = sqlStr & CStr(HeaderTypeEnums.enumHeadBumpTest) & ","
            End If

            ' Model is quoted by hand, doubling any single quote so an apostrophe in the name does
            ' not end the literal early.
            sqlStr = sqlStr & "'" & Replace(Me.Model, "'", "''") & "',"
            ' RomNumber.Read and the numeric GasBase fields that follow are written without
            ' quotes.
            sqlStr = sqlStr & Me.RomNumber.Read & ","

            sqlStr = sqlStr & CStr(Me.GasBase.Interval) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.Sampling) & ","

            ' FolderID always gets the literal '-----' for headers inserted here.
            sqlStr += "'-----',"

            sqlStr = sqlStr & CStr(Me.GasBase.Dcount) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.LunchBreak) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.LEL_lo) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.LEL_hi) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.ppm_lo) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.ppm_hi) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.vol_lo) & ","
            sqlStr = sqlStr & CStr(Me.GasBase.vol_hi) & ","

            ' Text fields are quoted and numeric ones are not; an empty Names or Units value is
            ' written as a single space instead of an empty literal.
            For iter As Integer = 0 To Me.SensorCount - 1

                sqlStr = sqlStr & "'" & IIf(Len(Me.GasLists(iter).Names) > 0, Replace(Me.GasLists(iter).Names, "'", "''"), " ") & "','"
                sqlStr = sqlStr & Me.GasLists(iter).FullScale & "','"
                sqlStr = sqlStr & Me.GasLists(iter).Digit & "',"
                ' Enabled is spelled out as a bare True or False literal rather than a quoted
                ' string.
                sqlStr = sqlStr & IIf(Me.GasLists(iter).Enabled, "True", "False") & ","
                sqlStr = sqlStr & Me.GasLists(iter).Points & ",'"

                sqlStr = sqlStr & IIf(Len(Me.GasLists(iter).Units) > 0, Replace(Me.GasLists(iter).Units, "'", "''"), " ") & "','"

                sqlStr = sqlStr & Me.GasLists(iter).Max & "','"
                sqlStr = sqlStr & Me.GasLists(iter).Avr & "','"
                sqlStr = sqlStr & Me.GasLists(iter).Min & "',"

                ' MaxDate and MinDate use the same date-literal format as the header dates.
                sqlStr = sqlStr & "#" & Format(Me.GasLists(iter).MaxDate, LocaleDateFormat) & "#,"
                sqlStr = sqlStr & "#" & Format(Me.GasLists(iter).MinDate, LocaleDateFormat) & "#,'"

                sqlStr = sqlStr & Me.GasLists(iter).Warning & "','"
                sqlStr = sqlStr & Me.GasLists(iter).Alarm & "','"
                sqlStr = sqlStr & Me.GasLists(iter).Stel & "','"
                sqlStr = sqlStr & Me.GasLists(iter).Twa & "',"
                sqlStr = sqlStr & Me.GasLists(iter).Ratio & ","

                ' IR High
                sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_FullScale & ","
                sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_Chg & ","
                sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_Point & ",'"
                sqlStr = sqlStr & Replace(Me.GasLists(iter).IR_Hi_Unit, "'", "''") & "'"
                ' Only the last sensor closes the statement with ");". With SensorCount 3, the
                ' groups for indexes 0 and 1 end in a comma and index 2 ends the list.
                sqlStr = sqlStr & IIf(iter = Me.SensorCount - 1, ");", ",")
            Next iter

            ' The header insert runs before any child row, so the RelNo written into cHistory or
            ' bump already exists in Log_Head.
            logOleDB.ExecuteSql(sqlStr)

        End If

        'Are we doing bump test or calibration gas history
        If GasBase.Sampling = 0 Then

            ' Gas History
            For jter As Integer = 0 To mCount - 1

                ' Each date slot from 0 to mCount-1 becomes one cHistory row, but only when no row
                ' with the same RelNo and Dates is stored yet, so reading the same dump again adds
                ' nothing.
                sqlStr = "SELECT count(*)"
                sqlStr += " FROM cHistory"
                sqlStr = sqlStr & " Where RelNo=" & CStr(OLE_RelNo)
                sqlStr = sqlStr & " And Dates=#" & Format(mDates(jter), LocaleDateFormat) & "#"

                rsVal = logOleDB.SelectSqlScalar(sqlStr)

                ' A count above zero skips this date entirely; an existing row is never updated.
                If rsVal = 0 Then

                    ' cHistory keys are numbered separately from Log_Head, again starting at 1
                    ' when the table is empty.
                    sqlStr = "SELECT MAX(SEQNO)+1"
                    sqlStr += " FROM cHistory"

                    Dim cHist_SeqNo As Object = logOleDB.SelectSqlScalar(sqlStr)
                    If cHist_SeqNo Is DBNull.Value Then OLE_SeqNo = 1 Else OLE_SeqNo = CLng(cHist_SeqNo)

                    sqlStr = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"

                    sqlStr += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                    sqlStr += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                    sqlStr += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                    sqlStr += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                    sqlStr += "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,"
                    sqlStr += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                    sqlStr += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,"
                    sqlStr += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"

                    sqlStr += ") Values ("
                    ' SeqNo is this row's own key, and RelNo ties it to the header found or
                    ' inserted above.
                    sqlStr = sqlStr & CStr(OLE_SeqNo) & "," & CStr(OLE_RelNo) & ",'"
                    sqlStr = sqlStr & g_ClsOther.ChkNullsQuotes(Me.GasBase.UserID, SQLNull.chkString16) & "','"
                    sqlStr = sqlStr & g_ClsOther.ChkNullsQuotes(Me.GasBase.StationID, SQLNull.chkString16) & "','"
                    sqlStr = sqlStr & g_ClsOther.ChkNulls(Me.GasBase.SerialNo, SQLNull.chkString20) & "',"

                    ' The cradle name, calDatePc and err are written only when calDatePc is not
                    ' #12/31/1899# and the reading date is on or after it. Every other case writes
                    ' an empty cradle, #12/31/1899# and 0. For example, with a calDatePc of 3/1, a
                    ' reading dated 3/5 gets the cradle, while one dated 2/20 does not.
                    If calDatePc <> #12/31/1899# Then
                        If mDates(jter) >= calDatePc Then
                            ' WriteDates records the moment of insertion through Now, while Dates
                            ' keeps the reading date from mDates.
                            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & "#" & Format(mDates(jter), LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & CStr(Me.GasBase.LunchBreak) & ",'"
                            sqlStr = sqlStr & "" & Replace(cradle, "'", "''") & "',"
                            sqlStr = sqlStr & "#" & Format(calDatePc, LocaleDateFormat) & "#,"
                            ' process_err takes err only in this branch; both other branches write
                            ' 0.
                            sqlStr = sqlStr & CStr(err) & ","
                        Else
                            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & "#" & Format(mDates(jter), LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & CStr(Me.GasBase.LunchBreak) & ",'"
                            sqlStr = sqlStr & "" & "',#12/31/1899#,"
                            sqlStr = sqlStr & " 0,"
                        End If
                    Else
                        sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
                        sqlStr = sqlStr & "#" & Format(mDates(jter), LocaleDateFormat) & "#,"
                        sqlStr = sqlStr & CStr(Me.GasBase.LunchBreak) & ",'"
                        sqlStr = sqlStr & "" & "',#12/31/1899#,"
                        sqlStr = sqlStr & " 0,"
                    End If

                    ' Per sensor, the values follow the column order Name, Full, Desit, Point,
                    ' Unit, Ratio, Enable, Before, After, then the four IR High values. Before and
                    ' After come from GasDataHist at this sensor index and date slot.
                    For iter As Integer = 0 To Me.SensorCount - 1

                        sqlStr = sqlStr & "'" & Replace(Me.GasLists(iter).Names, "'", "''") & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).FullScale & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).Digit & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).Points & "','"
                        sqlStr = sqlStr & Replace(Me.GasLists(iter).Units, "'", "''") & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).Ratio & "',"
                        ' Enabled is concatenated as a Boolean, which VB turns into the text True
                        ' or False.
                        sqlStr = sqlStr & Me.GasLists(iter).Enabled & ",'"
                        sqlStr = sqlStr & Me.GasDataHist(iter, jter).Before & "','"
                        sqlStr = sqlStr & Me.GasDataHist(iter, jter).After & "',"

                        ' IR High
                        sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_FullScale & ","
                        sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_Chg & ","
                        sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_Point & ",'"
                        sqlStr = sqlStr & Replace(Me.GasLists(iter).IR_Hi_Unit, "'", "''") & "'"
                        sqlStr = sqlStr & IIf(iter = Me.SensorCount - 1, ");", ",")
                    Next iter

                    ' Each date slot is sent as its own INSERT; nothing is batched.
                    logOleDB.ExecuteSql(sqlStr)

                End If

            Next jter

        Else

            ' The bump branch repeats the calibration steps against the bump table. It writes
            ' calDatePc into Date_Pc and adds a Judge value after each sensor's After.
            For jter As Integer = 0 To mCount - 1

                sqlStr = "SELECT count(*)"
                sqlStr += " FROM bump"
                sqlStr = sqlStr & " Where RelNo=" & CStr(OLE_RelNo)
                sqlStr = sqlStr & " And Dates=#" & Format(mDates(jter), LocaleDateFormat) & "#"

                Dim bumpSqlScalar As Object = logOleDB.SelectSqlScalar(sqlStr)

                ' This is the same duplicate guard as for cHistory: a date already stored under
                ' this RelNo is skipped.
                If bumpSqlScalar = 0 Then

                    sqlStr = "SELECT MAX(SEQNO)+1"
                    sqlStr += " FROM bump"

                    ' The bump table keeps its own SeqNo sequence, starting at 1 when the table is
                    ' empty.
                    Dim bump_SeqNo As Object = logOleDB.SelectSqlScalar(sqlStr)
                    If bump_SeqNo Is DBNull.Value Then OLE_SeqNo = 1 Else OLE_SeqNo = CLng(bump_SeqNo)

                    sqlStr = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"

                    sqlStr += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                    sqlStr += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                    sqlStr += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                    sqlStr += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                    sqlStr += "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                    sqlStr += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                    sqlStr += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                    sqlStr += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"

                    sqlStr += ") Values ("
                    sqlStr = sqlStr & CStr(OLE_SeqNo) & "," & CStr(OLE_RelNo) & ",'"
                    sqlStr = sqlStr & g_ClsOther.ChkNullsQuotes(Me.GasBase.UserID, SQLNull.chkString16) & "','"
                    sqlStr = sqlStr & g_ClsOther.ChkNullsQuotes(Me.GasBase.StationID, SQLNull.chkString16) & "','"
                    sqlStr = sqlStr & g_ClsOther.ChkNulls(Me.GasBase.SerialNo, SQLNull.chkString20) & "',"

                    ' The cradle rule matches the cHistory branch: cradle, calDatePc and err are
                    ' written only for readings on or after a calDatePc other than #12/31/1899#.
                    If calDatePc <> #12/31/1899# Then
                        If mDates(jter) >= calDatePc Then
                            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & "#" & Format(mDates(jter), LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & CStr(Me.GasBase.LunchBreak) & ",'"
                            sqlStr = sqlStr & "" & Replace(cradle, "'", "''") & "',"
                            sqlStr = sqlStr & "#" & Format(calDatePc, LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & CStr(err) & ","
                        Else
                            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & "#" & Format(mDates(jter), LocaleDateFormat) & "#,"
                            sqlStr = sqlStr & CStr(Me.GasBase.LunchBreak) & ",'"
                            sqlStr = sqlStr & "" & "',#12/31/1899#,"
                            sqlStr = sqlStr & " 0,"
                        End If
                    Else
                        sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
                        sqlStr = sqlStr & "#" & Format(mDates(jter), LocaleDateFormat) & "#,"
                        sqlStr = sqlStr & CStr(Me.GasBase.LunchBreak) & ",'"
                        sqlStr = sqlStr & "" & "',#12/31/1899#,"
                        sqlStr = sqlStr & " 0,"
                    End If

                    For iter As Integer = 0 To Me.SensorCount - 1

                        sqlStr = sqlStr & "'" & Replace(Me.GasLists(iter).Names, "'", "''") & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).FullScale & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).Digit & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).Points & "','"
                        sqlStr = sqlStr & Replace(Me.GasLists(iter).Units, "'", "''") & "','"
                        sqlStr = sqlStr & Me.GasLists(iter).Ratio & "',"
                        sqlStr = sqlStr & Me.GasLists(iter).Enabled & ",'"
                        ' For bump rows, Before and After hold whatever SetCalData stored, and
                        ' SetCalData swaps the byte order between the two for bump records.
                        sqlStr = sqlStr & Me.GasDataHist(iter, jter).Before & "','"
                        sqlStr = sqlStr & Me.GasDataHist(iter, jter).After & "',"
                        ' BumpJudge is written unquoted; SetCalData stores the judgment byte plus
                        ' one for bump records, so a raw 0 arrives here as 1.
                        sqlStr = sqlStr & Me.GasDataHist(iter, jter).BumpJudge & ","

                        ' IR High
                        sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_FullScale & ","
                        sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_Chg & ","
                        sqlStr = sqlStr & Me.GasLists(iter).IR_Hi_Point & ",'"
                        sqlStr = sqlStr & Replace(Me.GasLists(iter).IR_Hi_Unit, "'", "''") & "'"
                        ' As in the header, only the last sensor's group ends the value list with
                        ' ");".
                        sqlStr = sqlStr & IIf(iter = Me.SensorCount - 1, ");", ",")
                    Next iter

                    ' This completes one bump row for the current date slot before the loop moves
                    ' to the next.
                    logOleDB.ExecuteSql(sqlStr)

                End If

            Next jter

        End If

    End Sub

#End Region

End Class
