' Reads trouble events and power on/off events out of a binary flash dump file and stores them in
' the log database through OleDbCon. Each reader opens the dump and walks its sector range in
' fixed-size blocks. It fills the shared GasBase, GasDatas and mDataCount buffers, then hands them
' to an insert routine. Work starts with Begin. It ends with CommitSubTrans on success, or with
' RollbackSubTrans and a result of -9 on any exception, so a failed read leaves no partial rows.
' The file handle is closed in Finally on both paths.
Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

    Private Function TroubleEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        Dim fnum As Integer
        Dim idx As Long
        Dim ldat() As Byte
        Dim lp As Long
        Dim lp1 As Long
        Dim cnt As Integer
        Dim Err As Exception
        Dim blocksize As Long
        Dim endsize As Long
        Dim Fobj() As Integer

        Try
            logOleDB.Begin()

            fnum = FreeFile()
            ' Open The data dump as binary
            FileOpen(fnum, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Get the last sector to read the Ep
            ldat = getFlashDump(fnum, EventTroubleSectorEp, 2)
            ' Two bytes of 255 at the end pointer mean erased flash, so the start sector is chosen
            ' instead.
            If ldat(0) = 255 And ldat(1) = 255 Then
                idx = EventTroubleSectorSp
            Else
                idx = EventTroubleSectorEp
            End If
            ' Clear the buffer for operation
            ClearHeaderBuffer()
            ClearEventBuffer()
            blocksize = LG_TROUBLE_EVENT_SZ
            ' endsize is the last byte of the region. The loop below always scans every block from
            ' EventTroubleSectorSp up to and including it, whatever idx holds.
            endsize = EventTroubleSectorEp + EventTroubleSectorSz - 1

            ' Loop to read data from the chip
            For lp1 = EventTroubleSectorSp To endsize Step blocksize ' For sector
                ldat = getFlashDump(fnum, lp1, LG_TROUBLE_EVENT_SZ)
                ' Only blocks that start with two bytes of 238 hold a trouble record. Header and
                ' event buffers are reset per record, so each record is stored on its own.
                If ldat(0) = 238 And ldat(1) = 238 Then
                    ' Bytes 2 and 3 form a big-endian value, for example 1 and 2 give 1*256+2 =
                    ' 258.
                    lp = ldat(2) * 256 + ldat(3)
                    ClearHeaderBuffer()
                    ClearEventBuffer()
                    cnt = 0
                    ' The header is read from offset 0, and the event data starts two bytes later.
                    SetHeader(ldat, cnt, logOleDB, 2)
                    cnt += 2
                    ' The loop stops only at a 255 byte, so SetEventData must advance cnt or it
                    ' never ends.
                    Do Until ldat(cnt) = 255
                        SetEventData(ldat, cnt, logOleDB)
                    Loop
                End If
                ' This runs after every block while the buffer holds data, including blocks
                ' without the 238 marker. The per-event count check in InsertTroubleEvent stops
                ' the same events from being stored twice.
                If mDataCount > 0 Then InsertTroubleEvent(logOleDB)
            Next

            ' One commit covers every block, so the whole dump is stored or none of it.
            logOleDB.CommitSubTrans()

            TroubleEventFileRead = 0

        Catch Err
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Err.Message & ControlChars.CrLf & Err.StackTrace)
            logOleDB.RollbackSubTrans()
            TroubleEventFileRead = -9
        Finally
            ' FileClose takes an array of file numbers, and it runs here even when reading threw.
            ReDim Fobj(0)
            Fobj(0) = fnum
            FileClose(Fobj)
        End Try

    End Function

    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)

        Dim a As Integer
        Dim sql As String
        Dim dbValue As Object
        Dim CheckValue As Long
        Dim LastSeqNo As Long
        Dim lp As Long
        Dim fsql As String

        ' A negative result leads to a new Log_Head row. Any other value is used directly as the
        ' RelNo that links the events below.
        CheckValue = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadTrouble)

        If CheckValue < 0 Then

            'refer by manual download
            sql = "SELECT MAX(SEQNO)+1"
            sql &= " FROM Log_Head"
            dbValue = logOleDB.SelectSqlScalar(sql)
            ' MAX over an empty table returns NULL, so the first header gets SeqNo 1. A table
            ' whose largest SeqNo is 41 gives 42.
            If dbValue Is DBNull.Value = True Then
                CheckValue = 1
            Else
                CheckValue = CLng(dbValue)
            End If

            '新增一筆資料
            'Added Relno,kinds on Sql
            fsql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"

            ' The column list must match the values appended below in order: 21 base columns, then
            ' six groups of 20 per gas.
            fsql &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit," 'column header 1
            fsql &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            fsql &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"

            fsql &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit," 'column header 2
            fsql &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            fsql &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"

            fsql &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit," 'column header 3
            fsql &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            fsql &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"

            fsql &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit," 'column header 4
            fsql &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            fsql &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"

            fsql &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit," 'column header 5
            fsql &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            fsql &= "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit,"

            fsql &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit," 'column header 6
            fsql &= "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
            fsql &= "Gas6_IRHiFs, Gas6_IRHiChg, Gas6_IRHiPnt, Gas6_IRHiUnit"

            fsql &= ") Values ("

            'insert into database
            fsql &= CheckValue & ","
            fsql &= "'" & "Trouble Events" & "',"

            ' dates of Power OFF
            fsql &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"

            ' last of Power OFF
            fsql &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"

            ' Add the User id
            fsql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"

            ' Add the Station id
            fsql &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"

            ' Add the Serial No.
            fsql &= "'" & SqlText(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"

            ' Add the Data Type
            fsql &= CStr(HeaderTypeEnums.enumHeadTrouble) & ","

            ' Add MODEL Type
            fsql &= "'" & Model & "',"

            ' Add the Rom #
            fsql &= RomNumber.Read & ","

            ' Add the Interval
            fsql &= GasBase.Interval & ","

            ' Add the Sampling 
            fsql &= GasBase.Sampling & ","

            'Relno
            fsql &= "'-----',"

            ' Add the Dcount Number
            fsql &= GasBase.Dcount & ","

            ' Add Lunch break Number
            fsql &= GasBase.LunchBreak & ","

            ' Add LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi
            fsql &= GasBase.LEL_lo & ","
            fsql &= GasBase.LEL_hi & ","
            fsql &= GasBase.ppm_lo & ","
            fsql &= GasBase.ppm_hi & ","
            fsql &= GasBase.vol_lo & ","
            fsql &= GasBase.vol_hi & ","

            ' Each pass appends 20 values for one gas slot, matching one column group. Slot 5
            ' closes the statement with ");" and the others end with a comma.
            For a = 0 To 5
                'add gas List
                fsql &= "'" & SqlText(IIf(Len(GasLists(a).Names) > 0, GasLists(a).Names, " ")) & "',"
                fsql &= GasLists(a).FullScale & ","
                fsql &= GasLists(a).Digit & ","
                fsql &= IIf(GasLists(a).Enabled = True, "True", "False") & ","
                fsql &= GasLists(a).Points & ",'"
                fsql &= SqlText(IIf(Len(GasLists(a).Units) > 0, GasLists(a).Units, " ")) & "',"

                fsql &= GasLists(a).Max & ","
                fsql &= GasLists(a).Avr & ","
                fsql &= GasLists(a).Min & ","
                fsql &= "#" & Format(GasLists(a).MaxDate, LocaleDateFormat) & "#,"
                fsql &= "#" & Format(GasLists(a).MinDate, LocaleDateFormat) & "#,"
                fsql &= GasLists(a).Warning & ","
                fsql &= GasLists(a).Alarm & ","
                fsql &= GasLists(a).Stel & ","
                fsql &= GasLists(a).Twa & ","
                fsql &= GasLists(a).Ratio & ","
                'IR High Range Information
                fsql &= GasLists(a).IR_Hi_FullScale & ","
                fsql &= GasLists(a).IR_Hi_Chg & ","
                fsql &= GasLists(a).IR_Hi_Point & "," & "'"
                ' SqlText doubles quotes so the unit text cannot break out of the quoted literal.
                fsql &= SqlText(GasLists(a).IR_Hi_Unit) & "'"
                fsql &= IIf(a = 5, ");", ",")
            Next a

            logOleDB.ExecuteSql(fsql)

        End If

        ' An event is skipped when a row already exists with the same RelNo, GasNo, date and
        ' Alarm_Type. This lets the same buffer be inserted repeatedly.
        For lp = 0 To mDataCount - 1

            sql = "SELECT count(*)"
            sql &= " FROM Trouble_Event"
            sql &= " Where RelNo=" & CheckValue
            sql &= " And GasNo=" & GasDatas(lp).GasNo
            sql &= " And Dates=#" & Format(GasDatas(lp).Dates, LocaleDateFormat) & "#"
            sql &= " And Alarm_Type = " & GasDatas(lp).Events & ";"

            dbValue = logOleDB.SelectSqlScalar(sql)

            If dbValue = 0 Then 'duplicate check for insert
                ' SeqNo is recomputed before each insert, so the next event sees the row just
                ' written and gets the following number.
                sql = "SELECT MAX(SEQNO)+1"
                sql &= " FROM Trouble_Event"
                dbValue = logOleDB.SelectSqlScalar(sql)

                If dbValue Is DBNull.Value = True Then
                    LastSeqNo = 1
                Else
                    LastSeqNo = CLng(dbValue)
                End If

                fsql = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                fsql &= LastSeqNo & ","
                fsql &= CheckValue & "," 'Relno
                fsql &= GasDatas(lp).GasNo & "," 'Gas No
                ' Only GasNo 15 bypasses the GasLists lookup. Every other number indexes GasLists
                ' directly, so it must be a valid slot there.
                If GasDatas(lp).GasNo = 15 Then ' Charger Trouble of EAGLE2
                    fsql &= "'Body',"
                Else
                    fsql &= "'" & SqlText(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(lp).GasNo).Names, GasLists(GasDatas(lp).GasNo).Units, GasLists(GasDatas(lp).GasNo).FullScale, GasLists(GasDatas(lp).GasNo).Points)) & "',"
                End If

                fsql &= GasDatas(lp).Events & ","
                fsql &= "#" & Format(GasDatas(lp).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(fsql)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Power records are collected from every block into one buffer and inserted once after the
    ''' scan. Commit, rollback and the -9 result follow the same pattern as the trouble reader.
    ''' </summary>
    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        Dim fnum As Integer
        Dim idx As Long
        Dim ldat() As Byte
        Dim lp As Long
        Dim lp1 As Long
        Dim Err As Exception
        Dim blocksize As Long
        Dim endsize As Long
        Dim Fobj() As Integer
        Try
            logOleDB.Begin()

            fnum = FreeFile()
            FileOpen(fnum, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Get the last sector to read the Ep
            ldat = getFlashDump(fnum, PowerSectorEp, 2)
            If ldat(0) = 255 And ldat(1) = 255 Then
                idx = PowerSectorSp
            Else
                idx = PowerSectorEp
            End If
            ' Clear the buffer for operation
            ClearHeaderBuffer()
            ClearEventBuffer()

            ' The station and user selections are 1-based, so a User value of 1 reads List(0).
            GasBase.UserID = UserID.Read.List(Station_User.Read.User - 1) 'module change
            GasBase.StationID = StationID.Read.List(Station_User.Read.Station - 1) 'module change
            GasBase.SerialNo = SerialNumber.Read

            ' Loop to read data from the chip
            blocksize = LG_POWER_SZ
            endsize = PowerSectorEp + PowerSectorSz - 1
            For lp1 = PowerSectorSp To endsize Step blocksize ' For sector
                ldat = getFlashDump(fnum, lp1, LG_POWER_SZ)
                ' Any block whose first two bytes are not both 255 counts as a record. Erased
                ' blocks are skipped.
                If Not (ldat(0) = 255 And ldat(1) = 255) Then
                    lp = ldat(0) * 256 + ldat(1)
                    SetPowerData(ldat)
                End If
            Next

            ' Unlike the trouble reader, the insert is called once, after all blocks are buffered.
            If mDataCount > 0 Then InsertPowerEvent(logOleDB)


            logOleDB.CommitSubTrans()
            PowerOnOffEventFileRead = 0
        Catch Err
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Err.Message & ControlChars.CrLf & Err.StackTrace)
            logOleDB.RollbackSubTrans()
            PowerOnOffEventFileRead = -9
        Finally
            ReDim Fobj(0)
            Fobj(0) = fnum
            FileClose(Fobj)
        End Try

    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing and doubles each single quote, so it''s is what goes
    ''' inside a quoted SQL literal.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Dim text As String = CStr(value)
        If text Is Nothing Then Return String.Empty
        Return text.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Appends one power record at index mDataCount and then increments the count. Bytes 0 and 1
    ''' form a big-endian GasNo (0 and 15 give 15), logDate decodes the date from offset 2, and byte
    ''' 8 sets Events. The shown code always returns True.
    ''' </summary>
    Public Function SetPowerData(ByVal vData() As Byte) As Boolean
        With GasDatas(mDataCount)
            .GasNo = vData(0) * 256 + vData(1)
            .Dates = logDate(vData, 2)
            ' Events is True only when byte 8 is exactly 1; any other value gives False.
            .Events = IIf(vData(8) = 1, True, False)
        End With
        mDataCount += 1
        Return True
    End Function

End Class
