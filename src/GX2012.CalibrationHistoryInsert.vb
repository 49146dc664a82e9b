Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

#Region "Insert _Log_Header"

    ''' <summary>
    ''' Writes one 'Calibration Histories' Log_Head row (Types 3) for this detector if none is
    ''' found, then one cHistory row per buffered calibration, skipping dates already stored
    ''' for the header. The counterpart of InsertBumpHist.
    ''' </summary>
    Friend Overrides Sub InsertCalHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim i As Integer
        Dim j As Integer
        Dim intNos As Long
        Dim SQL As String
        Dim objCount As Object
        Dim SQLCount As String
        ' Header SeqNo, found by CheckDuplicate or newly allocated, then written as RelNo on every
        ' cHistory row so all history rows point back to one header.
        Dim intHist As Long
        Dim values As List(Of Object)

        ' A negative result means no matching header was found, so a new one is inserted;
        ' otherwise its SeqNo is reused and only new calibration rows follow.
        intHist = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadHistory)

        If intHist < 0 Then
            ' MAX(SEQNO)+1 is NULL on an empty table and comes back as DBNull, so numbering starts
            ' at 1; with a largest SeqNo of 41 the new header gets 42.
            SQL = "SELECT MAX(SEQNO)+1"
            SQL += " FROM Log_Head"
            objCount = logOleDB.SelectSqlScalar(SQL)
            If objCount Is System.DBNull.Value Then
                intHist = 1
            Else
                intHist = CLng(objCount)
            End If
            '--------------------------
            SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"

            ' Each gas group lists 20 columns after the 21 fixed ones, and the Values part must
            ' supply them in this same order for all five groups.
            SQL += "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            SQL += "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            SQL += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"

            SQL += "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            SQL += "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            SQL += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"

            SQL += "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            SQL += "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            SQL += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"

            SQL += "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            SQL += "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            SQL += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"

            SQL += "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            SQL += "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            SQL += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"

            SQL += ") Values ("
            values = New List(Of Object)
            ' Placeholders are bound by position, so each '?' appended here must be paired with
            ' exactly one values.Add in column order; literals such as the next line fill a column
            ' without adding a parameter.
            SQL &= "?," : values.Add(intHist)
            SQL &= "'Calibration Histories',"
            SQL &= "?," : values.Add(GasBase.Dates)
            SQL &= "?," : values.Add(GasBase.Last)
            ' UserID, StationID and SerialNo go through ChkNulls with lengths 16, 16 and 20, the
            ' same as in the cHistory insert below.
            SQL &= "?," : values.Add(g_ClsOther.ChkNulls(GasBase.UserID, 16))
            SQL &= "?," : values.Add(g_ClsOther.ChkNulls(GasBase.StationID, 16))
            SQL &= "?," : values.Add(g_ClsOther.ChkNulls(GasBase.SerialNo, 20))
            ' Types is written as the header type's numeric value, not as a parameter.
            SQL &= HeaderTypeEnums.enumHeadHistory & ","

            ' Model is 'Gas Tracer' when the customization setting reads 1, otherwise 'GX-2012'.
            If m_Customize.Read = 1 Then
                SQL &= "'Gas Tracer',"
            Else
                SQL &= "'GX-2012',"
            End If

            SQL &= "?," : values.Add(CLng(RomNumber.Read))
            SQL &= "?," : values.Add(GasBase.Interval)
            SQL &= "?," : values.Add(GasBase.Sampling)
            SQL &= "'-----',"
            SQL &= "?," : values.Add(GasBase.Dcount)
            SQL &= "?," : values.Add(GasBase.LunchBreak)
            SQL &= "?," : values.Add(GasBase.LEL_lo)
            SQL &= "?," : values.Add(GasBase.LEL_hi)
            SQL &= "?," : values.Add(GasBase.ppm_lo)
            SQL &= "?," : values.Add(GasBase.ppm_hi)
            SQL &= "?," : values.Add(GasBase.vol_lo)
            SQL &= "?," : values.Add(GasBase.vol_hi)

            ' Adds 20 values per sensor; the statement names five gas groups, so placeholders
            ' match columns only when SensorCount is 5.
            For i = 0 To SensorCount - 1
                ' An empty name or unit is stored as a single space instead of an empty string.
                SQL &= "?," : values.Add(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " "))
                SQL &= "?," : values.Add(GasLists(i).FullScale)
                SQL &= "?," : values.Add(GasLists(i).Digit)
                SQL &= "?," : values.Add(GasLists(i).Enabled)
                SQL &= "?," : values.Add(GasLists(i).Points)
                SQL &= "?," : values.Add(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " "))
                SQL &= "?," : values.Add(GasLists(i).Max)
                SQL &= "?," : values.Add(GasLists(i).Avr)
                SQL &= "?," : values.Add(GasLists(i).Min)
                SQL &= "?," : values.Add(GasLists(i).MaxDate)
                SQL &= "?," : values.Add(GasLists(i).MinDate)
                SQL &= "?," : values.Add(GasLists(i).Warning)
                SQL &= "?," : values.Add(GasLists(i).Alarm)
                SQL &= "?," : values.Add(GasLists(i).Stel)
                SQL &= "?," : values.Add(GasLists(i).Twa)
                SQL &= "?," : values.Add(GasLists(i).Ratio)
                SQL &= "?," : values.Add(GasLists(i).IR_Hi_FullScale)
                SQL &= "?," : values.Add(GasLists(i).IR_Hi_Chg)
                SQL &= "?," : values.Add(GasLists(i).IR_Hi_Point)
                ' The last placeholder of a group carries no comma; the next line closes the
                ' statement after the final sensor or adds the separator otherwise. A null
                ' IR_Hi_Unit becomes an empty string.
                SQL &= "?" : values.Add(If(GasLists(i).IR_Hi_Unit, ""))
                'Last Column
                SQL &= IIf(i = SensorCount - 1, ");", ",")
            Next

            ' Runs before the history loop, so the cHistory rows below can refer to intHist.
            logOleDB.ExecuteSql(SQL, values.ToArray())
        End If

        '------------ Calibration history -------------------------
        For i = 0 To mCount - 1
            ' For each buffered calibration i, a stored row with the same RelNo and date means it
            ' was written by an earlier call, so it is skipped and reading the same dump again
            ' adds no duplicates.
            SQLCount = "SELECT count(*)"
            SQLCount += " FROM cHistory"
            SQLCount &= " Where RelNo=?"
            SQLCount &= " And Dates=?"
            objCount = logOleDB.SelectSqlScalar(SQLCount, intHist, mDates(i))

            If objCount = 0 Then
                ' The next SeqNo is queried again for every row, so consecutive inserts in this
                ' loop take increasing numbers, for example 8 after a row numbered 7.
                SQLCount = "SELECT MAX(SEQNO)+1"
                SQLCount += " FROM cHistory"
                objCount = logOleDB.SelectSqlScalar(SQLCount)
                If objCount Is System.DBNull.Value Then
                    intNos = 1
                Else
                    intNos = CLng(objCount)
                End If

                ' Eleven fixed columns are followed by 13 per gas group, 76 columns in all for
                ' five groups.
                SQL = "Insert Into cHistory (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, cal_Date_Pc, process_err,"
                SQL += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,"
                SQL += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"

                SQL += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,"
                SQL += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"

                SQL += "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,"
                SQL += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"

                SQL += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,"
                SQL += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"

                SQL += "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,"
                SQL += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"

                SQL += ") Values ("
                values = New List(Of Object)
                ' intNos is this row's own key; intHist ties it to the header.
                SQL &= "?," : values.Add(intNos)
                SQL &= "?," : values.Add(intHist)
                SQL &= "?," : values.Add(g_ClsOther.ChkNulls(GasBase.UserID, 16))
                SQL &= "?," : values.Add(g_ClsOther.ChkNulls(GasBase.StationID, 16))
                SQL &= "?," : values.Add(g_ClsOther.ChkNulls(GasBase.SerialNo, 20))

                ' cradle, calDatePc and the error value are stored only when calDatePc differs
                ' from #12/31/1899# and the calibration date is on or after it; an older
                ' calibration, or that date itself, gets an empty cradle, #12/31/1899# and 0.
                If calDatePc <> #12/31/1899# Then
                    If mDates(i) >= calDatePc Then
                        ' WriteDates records when the row is written, Dates when the calibration
                        ' took place.
                        SQL &= "?," : values.Add(Now)
                        SQL &= "?," : values.Add(mDates(i))
                        SQL &= "?," : values.Add(GasBase.LunchBreak)
                        SQL &= "?," : values.Add(If(cradle, ""))
                        SQL &= "?," : values.Add(calDatePc)
                        SQL &= "?," : values.Add(err)
                    Else
                        SQL &= "?," : values.Add(Now)
                        SQL &= "?," : values.Add(mDates(i))
                        ' One placeholder plus three literals fill LunchBreak, cradle, cal_Date_Pc
                        ' and process_err, keeping the column count equal to the branch above.
                        SQL &= "?,'',#12/31/1899#, 0," : values.Add(GasBase.LunchBreak)
                    End If
                Else
                    SQL &= "?," : values.Add(Now)
                    SQL &= "?," : values.Add(mDates(i))
                    SQL &= "?,'',#12/31/1899#, 0," : values.Add(GasBase.LunchBreak)
                End If

                ' Sensor settings come from GasLists and are the same on every row; only Before
                ' and After differ, read from GasDataHist(j, i), which SetCalData filled for
                ' sensor j in calibration slot i.
                For j = 0 To SensorCount - 1
                    SQL &= "?," : values.Add(If(GasLists(j).Names, ""))
                    SQL &= "?," : values.Add(GasLists(j).FullScale)
                    SQL &= "?," : values.Add(GasLists(j).Digit)
                    SQL &= "?," : values.Add(GasLists(j).Points)
                    SQL &= "?," : values.Add(If(GasLists(j).Units, ""))
                    SQL &= "?," : values.Add(GasLists(j).Ratio)
                    SQL &= "?," : values.Add(GasLists(j).Enabled)
                    SQL &= "?," : values.Add(GasDataHist(j, i).Before)
                    SQL &= "?," : values.Add(GasDataHist(j, i).After)
                    SQL &= "?," : values.Add(GasLists(j).IR_Hi_FullScale)
                    SQL &= "?," : values.Add(GasLists(j).IR_Hi_Chg)
                    SQL &= "?," : values.Add(GasLists(j).IR_Hi_Point)
                    ' As in the header, the group ends without a comma and the following line
                    ' either closes the statement or separates groups.
                    SQL &= "?" : values.Add(If(GasLists(j).IR_Hi_Unit, ""))
                    'Last Column
                    SQL &= IIf(j = SensorCount - 1, ");", ",")
                Next

                ' Runs once per new calibration, inside the transaction or sub-transaction that
                ' CalibrationHistoryFileRead opened around this call.
                logOleDB.ExecuteSql(SQL, values.ToArray())

            End If
        Next

    End Sub

#End Region

End Class
