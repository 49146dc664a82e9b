Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

#Region "Variable Definitions..."

#End Region

#Region "Insert _Log_Header"

    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
        Dim i As Integer
        Dim j As Integer
        Dim intNos As Long
        Dim SQL As String
        Dim objCount As Object
        Dim SQLCount As String
        Dim intBump As Long


        ' CheckDuplicate is asked about a bump-test header. A negative result means a new Log_Head
        ' row is written below; any other value is kept as intBump and becomes RelNo on every bump
        ' row this call inserts.
        intBump = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)

        If intBump < 0 Then
            ' รหัส Realy No ที่ไม่ซ้ำ ใน Log_Head
            SQL = "SELECT MAX(SEQNO)+1"
            SQL += " FROM Log_Head"
            ' MAX(SEQNO)+1 yields DBNull on an empty Log_Head, so the first header gets 1; with a
            ' largest SeqNo of 41 the new header gets 42.
            objCount = logOleDB.SelectSqlScalar(SQL)
            If objCount Is System.DBNull.Value Then
                intBump = 1
            Else
                intBump = CLng(objCount)
            End If
            '--------------------------
            SQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"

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

            ' The values must follow the column list above in exactly the same order. The loop
            ' below adds one group of values for each sensor in SensorCount, and the list names
            ' five gas groups, so the two counts have to agree for the insert to succeed.
            SQL += ") Values ("
            SQL &= intBump & ","
            SQL &= "'Bump Test',"
            ' Dates go in as #...# literals formatted with LocaleDateFormat, as do every other
            ' date in both inserts.
            SQL &= "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"
            SQL &= "#" & Format$(GasBase.Last, LocaleDateFormat) & "#,"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            SQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' Types is stored with the same header type that CheckDuplicate is asked about, which
            ' ties the two together.
            SQL &= CStr(HeaderTypeEnums.enumHeadBumpTest) & ","

            ' The Model text depends on m_Customize.Read. Only the value 1 gives the alternate
            ' name; any other value gives the default model.
            If m_Customize.Read = 1 Then
                SQL &= "'Gas Tracer',"
            Else
                SQL &= "'GX-2012',"
            End If

            SQL &= RomNumber.Read & ","
            SQL &= GasBase.Interval & ","
            SQL &= GasBase.Sampling & ","
            ' FolderID is always the fixed text '-----' for headers written here.
            SQL &= "'-----',"
            SQL &= GasBase.Dcount & ","
            SQL &= GasBase.LunchBreak & ","
            SQL &= GasBase.LEL_lo & ","
            SQL &= GasBase.LEL_hi & ","
            SQL &= GasBase.ppm_lo & ","
            SQL &= GasBase.ppm_hi & ","
            SQL &= GasBase.vol_lo & ","
            SQL &= GasBase.vol_hi & ","

            ' Each sensor adds its values in the order of one Gas group. An empty name or unit is
            ' stored as a single space rather than as an empty string.
            For i = 0 To SensorCount - 1
                SQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','"
                SQL &= Replace(GasLists(i).FullScale, "'", "''") & "','"
                SQL &= Replace(GasLists(i).Digit, "'", "''") & "',"
                ' Enabled is written as the literal True or False.
                SQL &= IIf(GasLists(i).Enabled, "True", "False") & ","
                SQL &= GasLists(i).Points & ",'"
                SQL &= IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                SQL &= "'" & Replace(GasLists(i).Max, "'", "''") & "','" & Replace(GasLists(i).Avr, "'", "''") & "','" & Replace(GasLists(i).Min, "'", "''") & "',"
                SQL &= "#" & Format$(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format$(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                SQL &= Replace(GasLists(i).Warning, "'", "''") & "','" & Replace(GasLists(i).Alarm, "'", "''") & "','" & Replace(GasLists(i).Stel, "'", "''") & "','" & Replace(GasLists(i).Twa, "'", "''") & "',"
                SQL &= GasLists(i).Ratio & ","
                ' The IR high-range numbers go in unquoted, and the unit is quoted. The next line
                ' closes the statement after the last sensor and adds a comma after every other
                ' sensor.
                SQL &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                'Last Column
                SQL &= IIf(i = SensorCount - 1, ");", ",")
            Next

            ' This runs only on the new-header branch. An existing header is reused without being
            ' updated.
            logOleDB.ExecuteSql(SQL)
        End If

        '------------ Bump ----------------------------------------
        For i = 0 To mCount - 1
            ' The count checks whether this header already has a bump row with the same test time.
            ' A matching row skips that test. For example, if mCount is 3 and two of those times
            ' are already stored, only one row is inserted.
            SQLCount = "SELECT count(*)"
            SQLCount += " FROM bump"
            SQLCount &= " Where RelNo=" & intBump
            SQLCount &= " And Dates=#" & Format$(mDates(i), LocaleDateFormat) & "#"
            objCount = logOleDB.SelectSqlScalar(SQLCount)

            If objCount = 0 Then
                ' รหัส DataNo ที่ไม่ซ้ำ ใน Log Detail
                SQLCount = "SELECT MAX(SEQNO)+1"
                SQLCount += " FROM bump"
                ' This works the same way as the header key, starting at 1 on an empty table. The
                ' query runs again before every insert, so each new row sees the row inserted just
                ' before it.
                objCount = logOleDB.SelectSqlScalar(SQLCount)
                If objCount Is System.DBNull.Value Then
                    intNos = 1
                Else
                    intNos = CLng(objCount)
                End If

                ' There are eleven fixed columns, then fourteen per gas group. Before, After and
                ' Judge come from GasDataHist for this test rather than from GasLists.
                SQL = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                SQL += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                SQL += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"

                SQL += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                SQL += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"

                SQL += "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                SQL += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"

                SQL += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                SQL += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"

                SQL += "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5Before,Gas5After,Gas5Judge,"
                SQL += "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"

                SQL += ") Values ("
                SQL &= intNos & "," & intBump & ",'"
                SQL &= g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
                SQL &= g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
                SQL &= g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"

                ' #12/31/1899# marks the absence of a PC date. cradle, the PC date and err are
                ' recorded only for tests dated at or after calDatePc. With a calDatePc of 10:00,
                ' a test at 10:05 gets them, while a test at 09:55 gets '', the marker date and 0.
                If calDatePc <> #12/31/1899# Then
                    If mDates(i) >= calDatePc Then
                        ' WriteDates is the moment of insertion, and Dates is the test's own time
                        ' that the duplicate check matches on.
                        SQL &= "#" & Format$(Now, LocaleDateFormat) & "#,"
                        SQL &= "#" & Format$(mDates(i), LocaleDateFormat) & "#,"
                        SQL &= GasBase.LunchBreak & ",'"
                        SQL &= Replace(cradle, "'", "''") & "',#"
                        SQL &= Format$(calDatePc, LocaleDateFormat) & "#,"
                        ' err goes into process_err unquoted, so it must render as a number.
                        SQL &= err & ","
                    Else
                        SQL &= "#" & Format$(Now, LocaleDateFormat) & "#,"
                        SQL &= "#" & Format$(mDates(i), LocaleDateFormat) & "#,"
                        SQL &= GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                Else
                    SQL &= "#" & Format$(Now, LocaleDateFormat) & "#,"
                    SQL &= "#" & Format$(mDates(i), LocaleDateFormat) & "#,"
                    SQL &= GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                End If

                ' j selects the sensor and i the bump test, so GasDataHist is indexed sensor
                ' first.
                For j = 0 To SensorCount - 1
                    SQL &= "'" & Replace(GasLists(j).Names, "'", "''") & "','"
                    SQL &= Replace(GasLists(j).FullScale, "'", "''") & "','"
                    SQL &= Replace(GasLists(j).Digit, "'", "''") & "','"
                    SQL &= Replace(GasLists(j).Points, "'", "''") & "','"
                    SQL &= Replace(GasLists(j).Units, "'", "''") & "','"
                    SQL &= Replace(GasLists(j).Ratio, "'", "''") & "',"
                    ' Enabled is concatenated without quotes, so the Boolean's text form goes into
                    ' the statement.
                    SQL &= GasLists(j).Enabled & ",'"
                    SQL &= Replace(GasDataHist(j, i).Before, "'", "''") & "','"
                    SQL &= Replace(GasDataHist(j, i).After, "'", "''") & "',"
                    ' BumpJudge is written unquoted as a number, unlike Before and After, which
                    ' are quoted text.
                    SQL &= GasDataHist(j, i).BumpJudge & ","
                    SQL &= GasLists(j).IR_Hi_FullScale & "," & GasLists(j).IR_Hi_Chg & "," & GasLists(j).IR_Hi_Point & ",'" & Replace(GasLists(j).IR_Hi_Unit, "'", "''") & "'"
                    'Last Column
                    SQL &= IIf(j = SensorCount - 1, ");", ",")
                Next

                ' Each test is inserted as its own statement, so a failure partway through leaves
                ' the earlier tests' rows already written.
                logOleDB.ExecuteSql(SQL)

            Else
            End If
        Next

    End Sub

#End Region

End Class
