Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class GX2009
    Inherits BaseDevice

#Region "Alarm Event"
    ''' <summary>
    ''' Files the buffered alarm events under an "Alarm Events" log header (Types 5), then adds
    ''' each event row not yet stored. The header comes from GasBase and GasLists, the events are
    ''' the first mDataCount entries of GasDatas.
    ''' </summary>
    Private Sub InsertAlarmEvent(ByVal logOleDB As OleDbCon)
        Dim key As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmEvent)

        If key < 0 Then
            key = InsertEventHeader(logOleDB, "Alarm Events", HeaderTypeEnums.enumHeadAlarmEvent)
        End If

        InsertEventRows(logOleDB, "Alarm_Event", key)
    End Sub
#End Region

#Region "Trouble Event"
    ''' <summary>
    ''' Reads the trouble event sectors from the dump file at fpath and files every record with
    ''' events in one sub-transaction. Returns 0 after commit; on any exception it logs, rolls
    ''' back and returns -9. The file is closed either way.
    ''' </summary>
    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim sDatas() As Byte
        Dim pt As Integer
        Dim tFlashOffset As Long

        Try
            logOleDB.Begin()
            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Each record starts with EE EE, then the header; the events run until an FF byte or
            ' the end of the record.
            For tFlashOffset = EventTroubleSectorSp To (EventTroubleSectorEp + EventTroubleSectorSz - 1) Step LG_TROUBLE_EVENT_SZ
                sDatas = getFlashDump(fno, tFlashOffset, LG_TROUBLE_EVENT_SZ)
                If sDatas(0) = &HEE And sDatas(1) = &HEE Then
                    Call ClearHeaderBuffer()
                    Call ClearEventBuffer()

                    pt = 0
                    Call SetHeader(sDatas, pt, logOleDB, 2)
                    pt += 2
                    Do While pt < LG_TROUBLE_EVENT_SZ
                        If sDatas(pt) = &HFF Then Exit Do
                        If Not SetEventData(sDatas, pt, logOleDB) Then Exit Do
                    Loop
                End If
                If mDataCount > 0 Then
                    Call InsertTroubleEvent(logOleDB)
                End If
            Next

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fno)
        End Try
    End Function

    ''' <summary>
    ''' As InsertAlarmEvent, with a "Trouble Events" header (Types 6) and rows in Trouble_Event.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)
        Dim key As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)

        If key < 0 Then
            key = InsertEventHeader(logOleDB, "Trouble Events", HeaderTypeEnums.enumHeadTrouble)
        End If

        InsertEventRows(logOleDB, "Trouble_Event", key)
    End Sub
#End Region

#Region "Power Event"
    ''' <summary>
    ''' Reads every power on/off record of the dump file at fpath and files them under the
    ''' detector's "Power Events" header. Returns 0 after commit, or -9 after logging and rolling
    ''' back. The file is closed either way.
    ''' </summary>
    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim vData() As Byte
        Dim tFlashOffset As Long

        Try
            logOleDB.Begin()
            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)

            Call ClearHeaderBuffer()
            Call ClearEventBuffer()

            ' Power records carry no header, so the detector's own IDs are used.
            GasBase.UserID = User
            GasBase.StationID = Station
            GasBase.SerialNo = SerialNumber.Read

            ' Slots whose first two bytes are both FF are empty.
            For tFlashOffset = PowerSectorSp To PowerSectorEp + PowerSectorSz - 1 Step LG_POWER_SZ
                vData = getFlashDump(fno, tFlashOffset, LG_POWER_SZ)
                If Not (vData(0) = &HFF And vData(1) = &HFF) Then
                    SetPowerData(vData)
                End If
            Next

            If mDataCount > 0 Then Call InsertPowerEvent(logOleDB)

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fno)
        End Try
    End Function
#End Region

#Region "Event headers and rows"
    ''' <summary>
    ''' Inserts the Log_Head row of an event list (alarm or trouble) from GasBase and the four gas
    ''' lists, and returns its SeqNo.
    ''' </summary>
    Private Function InsertEventHeader(ByVal logOleDB As OleDbCon, ByVal names As String, ByVal typ As HeaderTypeEnums) As Long
        Dim key As Long
        Dim sSql As String
        Dim o As Object

        sSql = "SELECT MAX(SEQNO)+1"
        sSql = sSql & " FROM Log_Head"
        o = logOleDB.SelectSqlScalar(sSql)
        If o Is System.DBNull.Value Then
            key = 1
        Else
            key = CLng(o)
        End If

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
        sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
        sSql = sSql & ") Values (?,?,?,?,?,?,?,?,?,?,?,?,'-----',?,?,?,?,?,?,?,?"
        Dim values As New List(Of Object) From {key, names, GasBase.Dates, GasBase.Last,
            g_ClsOther.ChkNulls(GasBase.UserID, SQLNull.chkString16), g_ClsOther.ChkNulls(GasBase.StationID, SQLNull.chkString16), g_ClsOther.ChkNulls(GasBase.SerialNo, SQLNull.chkString20),
            CInt(typ), Model, RomNumber.Read, GasBase.Interval, GasBase.Sampling, GasBase.Dcount, GasBase.LunchBreak,
            GasBase.LEL_lo, GasBase.LEL_hi, GasBase.ppm_lo, GasBase.ppm_hi, GasBase.vol_lo, GasBase.vol_hi}
        For i As Integer = 0 To SensorCount - 1
            sSql = sSql & ",?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?"
            values.AddRange(New Object() {IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " "), GasLists(i).FullScale, GasLists(i).Digit, GasLists(i).Enabled,
                GasLists(i).Points, IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " "),
                GasLists(i).Max, GasLists(i).Avr, GasLists(i).Min, GasLists(i).MaxDate, GasLists(i).MinDate,
                GasLists(i).Warning, GasLists(i).Alarm, GasLists(i).Stel, GasLists(i).Twa, GasLists(i).Ratio,
                GasLists(i).IR_Hi_FullScale, GasLists(i).IR_Hi_Chg, GasLists(i).IR_Hi_Point, If(GasLists(i).IR_Hi_Unit, "")})
        Next
        sSql = sSql & ");"
        logOleDB.ExecuteSql(sSql, values.ToArray())

        Return key
    End Function

    ''' <summary>
    ''' Adds the buffered events to tableName (Alarm_Event or Trouble_Event) under header key,
    ''' skipping rows with the same gas, date and event already stored. GasNo 15 is the body
    ''' of the detector, not a gas.
    ''' </summary>
    Private Sub InsertEventRows(ByVal logOleDB As OleDbCon, ByVal tableName As String, ByVal key As Long)
        Dim sSql As String
        Dim o As Object
        Dim seqNo As Long
        Dim gasName As String
        Dim j As Long

        For j = 0 To mDataCount - 1
            sSql = "SELECT count(*)"
            sSql = sSql & " FROM " & tableName
            sSql = sSql & " Where RelNo=?"
            sSql = sSql & " And GasNo=?"
            sSql = sSql & " And Dates=?"
            sSql = sSql & " And Alarm_Type = ?;"
            o = logOleDB.SelectSqlScalar(sSql, key, GasDatas(j).GasNo, GasDatas(j).Dates, GasDatas(j).Events)
            If o = 0 Then
                sSql = "SELECT MAX(SEQNO)+1"
                sSql = sSql & " FROM " & tableName
                o = logOleDB.SelectSqlScalar(sSql)
                If o Is System.DBNull.Value Then
                    seqNo = 1
                Else
                    seqNo = CLng(o)
                End If
                sSql = "Insert Into " & tableName & "(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values (?,?,?,?,?,?)"
                If GasDatas(j).GasNo = 15 Then
                    gasName = "Body"
                Else
                    gasName = g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(j).GasNo).Names, GasLists(GasDatas(j).GasNo).Units, GasLists(GasDatas(j).GasNo).FullScale, GasLists(GasDatas(j).GasNo).Points)
                End If
                logOleDB.ExecuteSql(sSql, seqNo, key, GasDatas(j).GasNo, gasName, GasDatas(j).Events, GasDatas(j).Dates)
            End If
        Next
    End Sub
#End Region

End Class
