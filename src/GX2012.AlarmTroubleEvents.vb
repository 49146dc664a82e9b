' Moves alarm and trouble events from the device's shared decode buffers (GasBase, GasLists,
' GasDatas, mDataCount) into the OleDb log database. TroubleEventFileRead scans the trouble-event
' sector of a binary flash dump block by block. It fills those buffers through SetHeader and
' SetEventData, then hands them to InsertTroubleEvent. InsertAlarmEvent and InsertTroubleEvent
' each reuse or create a Log_Head row, then attach the buffered events to it as child rows keyed
' by RelNo, skipping events already stored. All writes from one file read share a single
' sub-transaction, committed at the end or rolled back on any exception.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' Stores the mDataCount alarm events in GasDatas under a Log_Head row of the alarm-event type,
    ''' so the buffers must already hold a decoded header and events.
    ''' </summary>
    Private Sub InsertAlarmEvent(ByVal logOleDB As OleDbCon)
        Dim i As Integer
        Dim SeqNo As Long
        Dim key As Long
        ' A negative key means no matching head exists and one is built below; any other value is
        ' used directly as RelNo for the events.
        key = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)
        If key < 0 Then
            Dim strSQL As String
            Dim objVal As Object
            ' The new key is one past the largest SeqNo; with 41 as the highest, the head gets 42.
            ' On an empty table MAX returns NULL, which the DBNull test turns into 1.
            strSQL = "SELECT MAX(SEQNO)+1"
            strSQL = strSQL & " FROM Log_Head"
            objVal = logOleDB.SelectSqlScalar(strSQL)
            If objVal Is System.DBNull.Value Then
                key = 1
            Else
                key = objVal
            End If

            ' Each gas slot has 20 columns, matched by the 20 values the sensor loop appends per
            ' sensor. Values fill the slots in order, so the statement lists all five slots only
            ' when SensorCount is 5.
            strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSQL = strSQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSQL = strSQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSQL = strSQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            strSQL = strSQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            strSQL = strSQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            strSQL = strSQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            strSQL = strSQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            strSQL = strSQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            strSQL = strSQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            strSQL = strSQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            strSQL = strSQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            strSQL = strSQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            strSQL = strSQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            strSQL = strSQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            strSQL = strSQL & ") Values ("
            strSQL = strSQL & key & ","
            ' Names holds fixed text for the head kind, while Types below carries the numeric
            ' header enum.
            strSQL = strSQL & "'" & "Alarm Events" & "',"
            ' The # delimiters make Jet/Access date literals, and the text inside follows
            ' LocaleDateFormat.
            strSQL = strSQL & "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"
            strSQL = strSQL & "#" & Format$(GasBase.Last, LocaleDateFormat) & "#,"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            ' Single quotes in the serial number are doubled so they cannot end the SQL string
            ' literal early.
            strSQL = strSQL & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            strSQL = strSQL & CStr(HeaderTypeEnums.enumHeadAlarmEvent) & ","

            ' A Customize value of 1 selects the first model string; any other value selects the
            ' second.
            If m_Customize.Read = 1 Then
                strSQL = strSQL & "'Gas Tracer',"
            Else
                strSQL = strSQL & "'GX-2012',"
            End If
            strSQL = strSQL & RomNumber.Read & ","
            strSQL = strSQL & GasBase.Interval & ","
            strSQL = strSQL & GasBase.Sampling & ","

            ' FolderID always receives the fixed text '-----'.
            strSQL = strSQL & "'-----'" & ","
            strSQL = strSQL & GasBase.Dcount & ","
            strSQL = strSQL & GasBase.LunchBreak & ","
            strSQL = strSQL & GasBase.LEL_lo & ","
            strSQL = strSQL & GasBase.LEL_hi & ","
            strSQL = strSQL & GasBase.ppm_lo & ","
            strSQL = strSQL & GasBase.ppm_hi & ","
            strSQL = strSQL & GasBase.vol_lo & ","
            strSQL = strSQL & GasBase.vol_hi & ","
            For i = 0 To SensorCount - 1
                ' An empty name or unit is written as a single space, and Enabled is written as a
                ' True or False literal.
                strSQL = strSQL & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                strSQL = strSQL & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                strSQL = strSQL & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                strSQL = strSQL & "#" & Format$(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format$(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                ' Warning through Twa are quoted as text, while Ratio and the IR values are
                ' appended unquoted as numbers.
                strSQL = strSQL & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ","
                'append ir
                strSQL = strSQL & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"

                ' A comma separates sensor groups, and ");" follows only the last sensor, so the
                ' statement closes after sensor SensorCount-1.
                strSQL = strSQL & IIf(i = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(strSQL)
        End If

        Dim j As Long
        ' Runs whether the head was found or just created, and does nothing when mDataCount is 0.
        ' Each event is checked by RelNo, GasNo, Dates and Alarm_Type, so rereading the same data
        ' adds no duplicate rows.
        For j = 0 To mDataCount - 1
            Dim strSQL As String
            Dim objVal As Object
            strSQL = "SELECT count(*)"
            strSQL = strSQL & " FROM Alarm_Event"
            strSQL = strSQL & " Where RelNo=" & key
            strSQL = strSQL & " And GasNo=" & GasDatas(j).GasNo
            strSQL = strSQL & " And Dates=#" & Format$(GasDatas(j).Dates, LocaleDateFormat) & "#"
            strSQL = strSQL & " And Alarm_Type = " & GasDatas(j).Events & ";"

            objVal = logOleDB.SelectSqlScalar(strSQL)
            If objVal = 0 Then
                ' SeqNo is recomputed from Alarm_Event before each insert, so every new row sees
                ' the one inserted before it. An empty table again yields 1.
                strSQL = "SELECT MAX(SEQNO)+1"
                strSQL = strSQL & " FROM Alarm_Event"

                objVal = logOleDB.SelectSqlScalar(strSQL)
                If objVal Is System.DBNull.Value Then
                    SeqNo = 1
                Else
                    SeqNo = objVal
                End If
                strSQL = "Insert Into Alarm_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                strSQL = strSQL & SeqNo & "," & key & ","
                strSQL = strSQL & GasDatas(j).GasNo & ","
                ' GasDatas(j).GasNo is used directly as the GasLists index, and the stored name
                ' combines that sensor's name, units, full scale and points.
                strSQL = strSQL & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(j).GasNo).Names, GasLists(GasDatas(j).GasNo).Units, GasLists(GasDatas(j).GasNo).FullScale, GasLists(GasDatas(j).GasNo).Points), "'", "''") & "',"
                strSQL = strSQL & GasDatas(j).Events & ","
                strSQL = strSQL & "#" & Format$(GasDatas(j).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(strSQL)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 after the whole dump has been processed and -9 after any exception.
    ''' </summary>
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fileNum As Integer
        Try
            Dim packet() As Byte
            Dim startAddr As Long
            Dim topAddr As Long
            Dim curAddr As Integer
            ' The transaction opens before the file does, so a failure in FileOpen still ends in
            ' RollbackSubTrans.
            logOleDB.Begin()

            Dim headId As Long
            ' The file number from FreeFile is released in Finally on both paths.
            fileNum = FreeFile()

            FileOpen(fileNum, fpath, OpenMode.Binary, OpenAccess.Read)
            ' Reads two bytes at EventTroubleSectorEp. topAddr becomes the sector start when both
            ' bytes are 0xFF and the end address otherwise.
            packet = Me.getFlashDump(fileNum, EventTroubleSectorEp, 2)

            If packet(0) = &HFFS And packet(1) = &HFFS Then 'no data
                topAddr = EventTroubleSectorSp
            Else
                topAddr = EventTroubleSectorEp
            End If

            ' Walks fixed-size blocks of LG_TROUBLE_EVENT_SZ bytes, from EventTroubleSectorSp to
            ' the last byte of EventTroubleSectorEp plus EventTroubleSectorSz.
            For startAddr = EventTroubleSectorSp To EventTroubleSectorEp + EventTroubleSectorSz - 1 Step LG_TROUBLE_EVENT_SZ
                packet = Me.getFlashDump(fileNum, startAddr, LG_TROUBLE_EVENT_SZ)

                ' Only a block that starts with two 0xEE bytes is decoded; other blocks leave the
                ' buffers untouched.
                If packet(0) = &HEES And packet(1) = &HEES Then
                    ' Bytes 2 and 3 form a big-endian number; 0x01 then 0x02 gives 1*256+2 = 258.
                    headId = (packet(2) * 256 + packet(3))

                    ' The buffers are emptied so one block's header and events never merge with
                    ' the previous block's.
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    curAddr = 0
                    ' SetHeader is given the block from offset 0, and event parsing then begins
                    ' two bytes further on.
                    SetHeader(packet, curAddr, logOleDB, 2)
                    curAddr = curAddr + 2

                    ' Events are parsed until a 0xFF byte appears at curAddr. Nothing else in this
                    ' loop changes curAddr, so the loop ends only if SetEventData advances it.
                    While packet(curAddr) <> &HFFS
                        SetEventData(packet, curAddr, logOleDB)
                    End While
                End If

                ' This check runs for every block, marked or not, and inserts whatever the buffers
                ' currently hold.
                If mDataCount > 0 Then
                    InsertTroubleEvent(logOleDB)
                End If
            Next

            ' Commits once, after every block, so a partly read dump is never left committed.
            logOleDB.CommitSubTrans()

            Return 0
        Catch ex As Exception
            ' Logs the message and stack trace, then undoes every block inserted during this read.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fileNum)
        End Try
    End Function

    ''' <summary>
    ''' Works like InsertAlarmEvent, but with the trouble header type, the Trouble_Event table and a
    ''' fixed name for GasNo 15.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)
        Dim i As Integer
        Dim SeqNo As Long
        Dim key As Long
        ' The trouble header type is passed to CheckDuplicate, so trouble events get their own
        ' Log_Head row, separate from alarm events.
        key = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)
        If key < 0 Then
            Dim strSQL As String
            Dim objVal As Object
            strSQL = "SELECT MAX(SEQNO)+1"
            strSQL = strSQL & " FROM Log_Head"
            objVal = logOleDB.SelectSqlScalar(strSQL)
            If objVal Is System.DBNull.Value Then
                key = 1
            Else
                key = objVal
            End If

            ' The column order and the 20 values per sensor mirror the alarm header insert; any
            ' change must be made in both.
            strSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            strSQL = strSQL & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            strSQL = strSQL & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            strSQL = strSQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            strSQL = strSQL & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            strSQL = strSQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            strSQL = strSQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            strSQL = strSQL & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            strSQL = strSQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            strSQL = strSQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            strSQL = strSQL & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            strSQL = strSQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            strSQL = strSQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            strSQL = strSQL & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            strSQL = strSQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            strSQL = strSQL & ") Values ("
            strSQL = strSQL & key & ","
            strSQL = strSQL & "'" & "Trouble Events" & "',"
            strSQL = strSQL & "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"
            strSQL = strSQL & "#" & Format$(GasBase.Last, LocaleDateFormat) & "#,"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            strSQL = strSQL & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            strSQL = strSQL & "'" & Replace(g_ClsOther.ChkNulls(GasBase.SerialNo, 20), "'", "''") & "',"
            strSQL = strSQL & CStr(HeaderTypeEnums.enumHeadTrouble) & ","

            If m_Customize.Read = 1 Then
                strSQL = strSQL & "'Gas Tracer',"
            Else
                strSQL = strSQL & "'GX-2012',"
            End If
            strSQL = strSQL & RomNumber.Read & ","
            strSQL = strSQL & GasBase.Interval & ","
            strSQL = strSQL & GasBase.Sampling & ","

            strSQL = strSQL & "'-----'" & ","
            strSQL = strSQL & GasBase.Dcount & ","
            strSQL = strSQL & GasBase.LunchBreak & ","
            strSQL = strSQL & GasBase.LEL_lo & ","
            strSQL = strSQL & GasBase.LEL_hi & ","
            strSQL = strSQL & GasBase.ppm_lo & ","
            strSQL = strSQL & GasBase.ppm_hi & ","
            strSQL = strSQL & GasBase.vol_lo & ","
            strSQL = strSQL & GasBase.vol_hi & ","
            For i = 0 To SensorCount - 1
                strSQL = strSQL & "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                strSQL = strSQL & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                strSQL = strSQL & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                strSQL = strSQL & "#" & Format$(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format$(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                strSQL = strSQL & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ","
                'append ir
                strSQL = strSQL & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                ' As in the alarm insert, ");" closes the value list only after the last sensor.
                strSQL = strSQL & IIf(i = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(strSQL)
        End If

        Dim j As Long
        ' Each event is inserted only when no Trouble_Event row already has the same RelNo, GasNo,
        ' Dates and Alarm_Type.
        For j = 0 To mDataCount - 1
            Dim strSQL As String
            Dim objVal As Object
            strSQL = "SELECT count(*)"
            strSQL = strSQL & " FROM Trouble_Event"
            strSQL = strSQL & " Where RelNo=" & key
            strSQL = strSQL & " And GasNo=" & GasDatas(j).GasNo
            strSQL = strSQL & " And Dates=#" & Format$(GasDatas(j).Dates, LocaleDateFormat) & "#"
            strSQL = strSQL & " And Alarm_Type = " & GasDatas(j).Events & ";"

            objVal = logOleDB.SelectSqlScalar(strSQL)
            If objVal = 0 Then
                ' Each insert takes one past the current maximum SeqNo in Trouble_Event, or 1 when
                ' the table is empty.
                strSQL = "SELECT MAX(SEQNO)+1"
                strSQL = strSQL & " FROM Trouble_Event"

                objVal = logOleDB.SelectSqlScalar(strSQL)
                If objVal Is System.DBNull.Value Then
                    SeqNo = 1
                Else
                    SeqNo = objVal
                End If
                strSQL = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                strSQL = strSQL & SeqNo & "," & key & ","
                strSQL = strSQL & GasDatas(j).GasNo & ","
                ' GasNo 15 is stored with the name "Body", so that number is never used as an
                ' index into GasLists here.
                If GasDatas(j).GasNo = 15 Then
                    strSQL = strSQL & "'" & "Body" & "',"
                Else
                    strSQL = strSQL & "'" & Replace(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(j).GasNo).Names, GasLists(GasDatas(j).GasNo).Units, GasLists(GasDatas(j).GasNo).FullScale, GasLists(GasDatas(j).GasNo).Points), "'", "''") & "',"
                End If
                strSQL = strSQL & GasDatas(j).Events & ","
                strSQL = strSQL & "#" & Format$(GasDatas(j).Dates, LocaleDateFormat) & "#)"
                logOleDB.ExecuteSql(strSQL)
            End If
        Next
    End Sub

End Class
