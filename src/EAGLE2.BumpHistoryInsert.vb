Option Strict Off
Option Explicit On

Partial Public Class EAGLE2

#Region "Database"
    ''' <summary>
    ''' Writes one 'Bump Test' Log_Head row (Types 10) for this detector if none is found, then
    ''' one bump row per buffered test linked to it by RelNo. The buffers are filled by
    ''' setHistBuffer and setBumpBuffer; a date already stored for the header is skipped.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As DateTime)
        Dim sSql As String
        Dim i As Integer
        ' Holds the header's SeqNo, whether found or newly assigned, and every bump row written
        ' below stores it as its RelNo.
        Dim nRelNo As Long
        Dim nChildRelNo As Long
        Dim values As List(Of Object)

        ' A negative result means no matching header was found, so a new one is created. Otherwise
        ' the returned value is used as the RelNo of the existing header.
        nRelNo = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadBumpTest)

        If nRelNo < 0 Then
            Dim vntValue As Object
            ' The next SeqNo is one past the current maximum, so a table whose highest SeqNo is 41
            ' gives 42. An empty table makes MAX return NULL, which is handled just below.
            sSql = "SELECT MAX(SEQNO)+1"
            sSql = sSql & " FROM Log_Head"
            vntValue = logOleDB.SelectSqlScalar(sSql)
            If vntValue Is System.DBNull.Value Then
                nRelNo = 1 'the first record
            Else
                nRelNo = CLng(vntValue)
            End If
            ' Twenty-one fixed columns followed by twenty columns for each of six gases, 141 in
            ' total. The value list must follow exactly this order.
            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            For i = 1 To 6
                sSql = sSql & "Gas" & i & "Name,Gas" & i & "Full,Gas" & i & "Desit,Gas" & i & "Enable,Gas" & i & "Point,Gas" & i & "Unit,"
                sSql = sSql & "Gas" & i & "Max,Gas" & i & "Avr,Gas" & i & "Min,Gas" & i & "MaxDate,Gas" & i & "MinDate,Gas" & i & "Warning,Gas" & i & "Alarm,Gas" & i & "Stel,Gas" & i & "Twa,Gas" & i & "Ratio,"
                sSql = sSql & "Gas" & i & "_IRHiFs, Gas" & i & "_IRHiChg, Gas" & i & "_IRHiPnt, Gas" & i & "_IRHiUnit"
                ' The comma is left off after the sixth gas group so that the list ends cleanly
                ' before ") Values (".
                sSql = sSql & IIf(i = 6, "", ",")
            Next i
            sSql = sSql & ") Values ("
            values = New List(Of Object)
            ' OleDb "?" placeholders are positional, so each values.Add must match its "?" in
            ' order. Literal values such as 'Bump Test', the Types number and '-----' have no
            ' entry, which leaves 138 parameters.
            sSql = sSql & "?," : values.Add(nRelNo)
            sSql = sSql & "'Bump Test',"
            sSql = sSql & "?," : values.Add(GasBase.Dates)
            sSql = sSql & "?," : values.Add(GasBase.Last)
            ' The same lengths, 16, 16 and 20, are passed again for the bump rows below, so both
            ' tables receive these fields alike.
            sSql = sSql & "?," : values.Add(g_ClsOther.ChkNulls(GasBase.UserID, 16))
            sSql = sSql & "?," : values.Add(g_ClsOther.ChkNulls(GasBase.StationID, 16))
            sSql = sSql & "?," : values.Add(g_ClsOther.ChkNulls(GasBase.SerialNo, 20))
            ' Types is written inline as the same enum value that was passed to CheckDuplicate
            ' above.
            sSql = sSql & mdlCalibrationStation.HeaderTypeEnums.enumHeadBumpTest & ","
            sSql = sSql & "?," : values.Add(If(Model, ""))
            sSql = sSql & "?," : values.Add(CLng(RomNumber.Read))
            sSql = sSql & "?," : values.Add(GasBase.Interval)
            sSql = sSql & "?," : values.Add(GasBase.Sampling)
            sSql = sSql & "'-----',"
            sSql = sSql & "?," : values.Add(GasBase.Dcount)
            sSql = sSql & "?," : values.Add(GasBase.LunchBreak)
            sSql = sSql & "?," : values.Add(GasBase.LEL_lo)
            sSql = sSql & "?," : values.Add(GasBase.LEL_hi)
            sSql = sSql & "?," : values.Add(GasBase.ppm_lo)
            sSql = sSql & "?," : values.Add(GasBase.ppm_hi)
            sSql = sSql & "?," : values.Add(GasBase.vol_lo)
            sSql = sSql & "?," : values.Add(GasBase.vol_hi)

            ' Six gas groups, as in the calibration history header.
            For i = 0 To 5
                ' An empty name or unit is stored here as a single space. The bump rows below
                ' store an empty string instead.
                sSql = sSql & "?," : values.Add(IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " "))
                sSql = sSql & "?," : values.Add(GasLists(i).FullScale)
                sSql = sSql & "?," : values.Add(GasLists(i).Digit)
                sSql = sSql & "?," : values.Add(GasLists(i).Enabled)
                sSql = sSql & "?," : values.Add(GasLists(i).Points)
                sSql = sSql & "?," : values.Add(IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " "))
                sSql = sSql & "?," : values.Add(GasLists(i).Max)
                sSql = sSql & "?," : values.Add(GasLists(i).Avr)
                sSql = sSql & "?," : values.Add(GasLists(i).Min)
                sSql = sSql & "?," : values.Add(GasLists(i).MaxDate)
                sSql = sSql & "?," : values.Add(GasLists(i).MinDate)
                sSql = sSql & "?," : values.Add(GasLists(i).Warning)
                sSql = sSql & "?," : values.Add(GasLists(i).Alarm)
                sSql = sSql & "?," : values.Add(GasLists(i).Stel)
                sSql = sSql & "?," : values.Add(GasLists(i).Twa)
                sSql = sSql & "?," : values.Add(GasLists(i).Ratio)
                sSql = sSql & "?," : values.Add(GasLists(i).IR_Hi_FullScale)
                sSql = sSql & "?," : values.Add(GasLists(i).IR_Hi_Chg)
                sSql = sSql & "?," : values.Add(GasLists(i).IR_Hi_Point)
                ' The last value of a group has no comma after it; the next line adds either the
                ' comma between groups or the closing ");".
                sSql = sSql & "?" : values.Add(If(GasLists(i).IR_Hi_Unit, ""))
                sSql = sSql & IIf(i = 5, ");", ",")
            Next i
            logOleDB.ExecuteSql(sSql, values.ToArray())
        End If

        Dim vntChildValue As Object
        ' Each buffered test i supplies mDates(i) and the second index of GasDataHist.
        For i = 0 To mCount - 1

            ' A non-zero count means this header already has a row for the test date, and that
            ' test is skipped. Running the insert twice therefore adds no duplicates.
            sSql = "SELECT count(*)"
            sSql = sSql & " FROM bump"
            sSql = sSql & " Where RelNo=?"
            sSql = sSql & " And Dates=?"

            vntChildValue = logOleDB.SelectSqlScalar(sSql, nRelNo, mDates(i))

            ' Option Strict Off allows the Object count to be compared directly with 0.
            If vntChildValue = 0 Then

                ' Same MAX+1 numbering as the header, but over the bump table. An empty table
                ' gives 1.
                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM bump"
                vntChildValue = logOleDB.SelectSqlScalar(sSql)
                If vntChildValue Is System.DBNull.Value Then
                    nChildRelNo = 1 'the first record
                Else
                    nChildRelNo = CLng(vntChildValue)
                End If
                ' Eleven fixed columns followed by fourteen for each gas, 95 in total. Both
                ' branches below must together supply placeholders or literals in this order.
                sSql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                For j As Integer = 1 To 6
                    sSql = sSql & "Gas" & j & "Name,Gas" & j & "Full,Gas" & j & "Desit,Gas" & j & "Point,Gas" & j & "Unit,Gas" & j & "Ratio,Gas" & j & "Enable,Gas" & j & "Before,Gas" & j & "After,Gas" & j & "Judge,"
                    sSql = sSql & "Gas" & j & "_IRHiFs, Gas" & j & "_IRHiChg, Gas" & j & "_IRHiPnt, Gas" & j & "_IRHiUnit"
                    sSql = sSql & IIf(j = 6, "", ",")
                Next j
                sSql = sSql & ") Values ("
                values = New List(Of Object)
                sSql = sSql & "?," : values.Add(nChildRelNo)
                sSql = sSql & "?," : values.Add(nRelNo)
                sSql = sSql & "?," : values.Add(g_ClsOther.ChkNulls(GasBase.UserID, 16))
                sSql = sSql & "?," : values.Add(g_ClsOther.ChkNulls(GasBase.StationID, 16))
                sSql = sSql & "?," : values.Add(g_ClsOther.ChkNulls(GasBase.SerialNo, 20))
                ' WriteDates records the PC time of this insert, while Dates keeps the test's own
                ' time, which is also the key for the duplicate check.
                sSql = sSql & "?," : values.Add(Now)
                sSql = sSql & "?," : values.Add(mDates(i))
                ' Tests from this PC run (dated at or after calDatePc) carry the cradle, the PC
                ' date and the process error; older ones get the empty markers.
                If calDatePc <> #12/31/1899# AndAlso mDates(i) >= calDatePc Then
                    ' In this branch LunchBreak, cradle, Date_Pc and process_err are four
                    ' parameters. In the else branch only LunchBreak is a parameter and the other
                    ' three are literals. For example, if calDatePc is 10:00, a test at 09:59
                    ' takes the else branch.
                    sSql = sSql & "?," : values.Add(GasBase.LunchBreak)
                    sSql = sSql & "?," : values.Add(If(cradle, ""))
                    sSql = sSql & "?," : values.Add(calDatePc)
                    sSql = sSql & "?," : values.Add(err)
                Else
                    ' The literal '' and #12/31/1899# match the empty-date marker that the If
                    ' condition tests for, so rows without PC data carry the same markers.
                    sSql = sSql & "?,'',#12/31/1899#, 0," : values.Add(GasBase.LunchBreak)
                End If
                For j As Integer = 0 To 5
                    sSql = sSql & "?," : values.Add(If(GasLists(j).Names, ""))
                    sSql = sSql & "?," : values.Add(GasLists(j).FullScale)
                    sSql = sSql & "?," : values.Add(GasLists(j).Digit)
                    sSql = sSql & "?," : values.Add(GasLists(j).Points)
                    sSql = sSql & "?," : values.Add(If(GasLists(j).Units, ""))
                    sSql = sSql & "?," : values.Add(GasLists(j).Ratio)
                    sSql = sSql & "?," : values.Add(GasLists(j).Enabled)
                    ' GasDataHist is indexed by gas j, then test i. Before, After and BumpJudge
                    ' vary from test to test, while the gas settings from GasLists are the same
                    ' for every row.
                    sSql = sSql & "?," : values.Add(GasDataHist(j, i).Before)
                    sSql = sSql & "?," : values.Add(GasDataHist(j, i).After)
                    sSql = sSql & "?," : values.Add(GasDataHist(j, i).BumpJudge)
                    sSql = sSql & "?," : values.Add(GasLists(j).IR_Hi_FullScale)
                    sSql = sSql & "?," : values.Add(GasLists(j).IR_Hi_Chg)
                    sSql = sSql & "?," : values.Add(GasLists(j).IR_Hi_Point)
                    sSql = sSql & "?" : values.Add(If(GasLists(j).IR_Hi_Unit, ""))
                    sSql = sSql & IIf(j = 5, ");", ",")
                Next j
                ' Each bump row is executed on its own, inside the loop, after its duplicate
                ' check.
                logOleDB.ExecuteSql(sSql, values.ToArray())
            End If
        Next i

    End Sub
#End Region

End Class
