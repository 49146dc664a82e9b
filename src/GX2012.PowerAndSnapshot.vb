' Reads a binary flash dump file from the GX2012 and loads its power-on/off events and snapshot
' records into the log database. PowerOnOffEventFileRead walks the power sector in fixed-size
' records and skips blank ones. It fills GasDatas through SetPowerData, with mDataCount as the
' shared fill count, and InsertPowerEvent then writes or reuses a Log_Head row and adds new
' Power_Event rows. SnapShotFileRead walks the snapshot sector, parses each marked record with
' SetHeader and SetSnapData, and inserts it by its LunchBreak mode. Each reader calls Begin before
' reading and ends with CommitSubTrans on success or RollbackSubTrans on any exception, so one
' file is stored as a single unit.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.IO

Partial Public Class GX2012
    Inherits BaseDevice

    '************************************************************************************************
    'Description:
    'function PowerOnOffEventFileRead(ByVal id As Integer,ByVal logOleDB As OleDbCon,ByVal fpath as String) As Integer
    'Parameters:
    'Arguments Name     Arguments Types     Description
    'id                 Integer             ();
    'logOleDB           OleDbCon            ();
    'fpath              String              ();
    'Return Values:
    'Integer;
    '************************************************************************************************
    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim f01 As Integer

        Dim rdLastSp As Long
        Dim gasData As Byte()

        Dim ep As Long

        Dim vLastRec As Long

        Try

            logOleDB.Begin()
            'FileOpen and FileGet
            f01 = FreeFile()
            ' Opened in binary mode for reading only; the Finally block closes the handle on both
            ' the success path and the error path.
            FileOpen(f01, fpath, OpenMode.Binary, OpenAccess.Read)

            gasData = getFlashDump(f01, PowerSectorEp, 2)
            If (gasData(0) = &HFF And gasData(1) = &HFF) Then
                'Calculate the file size,There are any power event data ???
                vLastRec = PowerSectorSp 'Last Record Point
            Else
                vLastRec = PowerSectorEp
            End If

            ' Both buffers are emptied before the sector scan refills them.
            ClearHeaderBuffer()
            ClearEventBuffer()

            ' These header fields are what InsertPowerEvent writes into UserID, StationID and
            ' SerialNo of a new Log_Head row.
            GasBase.UserID = User
            GasBase.StationID = Station
            GasBase.SerialNo = SerialNumber.Read

            '-----------------------------------------------------------
            'Power Event
            For rdLastSp = PowerSectorSp To PowerSectorEp + PowerSectorSz - 1 Step LG_POWER_SZ
                ' Each read returns LG_POWER_SZ bytes at offset rdLastSp. A record whose first two
                ' bytes are both 0xFF is erased flash and is skipped; every other record is
                ' parsed.
                gasData = getFlashDump(f01, rdLastSp, LG_POWER_SZ)
                If (gasData(0) = &HFF And gasData(1) = &HFF) Then
                Else
                    ep = CLng(gasData(0)) * 256 + CLng(gasData(1))
                    SetPowerData(gasData)
                End If
            Next

            ' A sector with only blank records leaves mDataCount at 0, so no header or event rows
            ' are written.
            If (mDataCount > 0) Then
                Call InsertPowerEvent(logOleDB)
            End If

            logOleDB.CommitSubTrans()

            ' 0 means the file was read and committed; -9 means an exception was logged and the
            ' transaction rolled back.
            Return 0
        Catch Excpt As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Excpt.Message & vbCrLf & Excpt.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(f01)
        End Try

    End Function

    '************************************************************************************************
    'Description:
    'function SetPowerData(ByVal vData As Byte()) As Boolean
    'Parameters:
    'Arguments Name     Arguments Types     Description
    'vData              Byte()              ();
    'Return Values:
    'Boolean;
    '************************************************************************************************
    Public Function SetPowerData(ByVal vData As Byte()) As Boolean

        'Power Event Type -->  All
        With GasDatas(mDataCount)
            'Power Event
            .GasNo = CLng(vData(0)) * 256 + CLng(vData(1))
            ' Record layout: bytes 0–1 are a big-endian count (0x01,0x02 gives 258), the date is
            ' decoded by logDate starting at offset 2, and byte 8 is the event flag.
            .Dates = logDate(vData, 2)
            ' Only a flag byte of exactly 1 gives True; 0 or any other value gives False.
            .Events = IIf(vData(8) = 1, True, False)

            ' The entry is written at the current count before it grows, so mDataCount is both the
            ' next free slot and the number of parsed entries.
            mDataCount = mDataCount + 1
        End With

        Return True
    End Function

    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)
        Dim headSeqNo As Long
        Dim eventSeqNo As Long
        Dim i As Long
        Dim sqlStr As String
        Dim result As Object


        ' A negative result is treated as having no power header yet, so a new one is created. Any
        ' other value is reused as the header's SeqNo, and that header only gets its Last time
        ' refreshed.
        headSeqNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)

        If headSeqNo < 0 Then

            sqlStr = "SELECT MAX(SEQNO)+1"
            sqlStr = sqlStr + " FROM Log_Head"

            result = logOleDB.SelectSqlScalar(sqlStr)

            ' MAX over an empty Log_Head gives NULL, so numbering starts at 1; if the highest
            ' SeqNo is 41, the new header gets 42.
            If (result Is DBNull.Value) Then
                headSeqNo = 1
            Else
                headSeqNo = CType(result, Long)
            End If

            'Insert Log_Head Sql Create
            sqlStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sqlStr = sqlStr + "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sqlStr = sqlStr + "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sqlStr = sqlStr + "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sqlStr = sqlStr + "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sqlStr = sqlStr + "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sqlStr = sqlStr + "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sqlStr = sqlStr + "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sqlStr = sqlStr + "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sqlStr = sqlStr + "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sqlStr = sqlStr + "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sqlStr = sqlStr + "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sqlStr = sqlStr + "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            sqlStr = sqlStr + "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sqlStr = sqlStr + "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sqlStr = sqlStr + "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            sqlStr = sqlStr + ") Values ("
            sqlStr = sqlStr & headSeqNo & ","
            sqlStr = sqlStr + "'Power Events',"
            ' Dates and Last both take the current time in # date literals formatted with
            ' LocaleDateFormat.
            sqlStr = sqlStr + "#" & Format(Now, LocaleDateFormat) & "#,"
            sqlStr = sqlStr + "#" & Format(Now, LocaleDateFormat) & "#,"
            sqlStr = sqlStr + "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sqlStr = sqlStr + "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sqlStr = sqlStr + "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            sqlStr = sqlStr & CStr(HeaderTypeEnums.enumHeadPower) & ","
            ' The Model column holds one of two fixed names, chosen by the m_Customize setting.
            If (m_Customize.Read = 1) Then
                sqlStr = sqlStr & "'Gas Tracer',"
            Else
                sqlStr = sqlStr & "'" & "GX-2012',"
            End If

            sqlStr = sqlStr & RomNumber.Read & ","
            ' Power headers carry no measurement settings, so Interval through vol_hi (eleven
            ' columns) get fixed values in column order, with FolderID receiving '-----'.
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "'-----',"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"

            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"
            sqlStr = sqlStr & "0,"

            sqlStr = sqlStr & "0,"

            ' Each pass emits the twenty values of one gas group, and the statement is closed
            ' after the last sensor. The column list names five groups, so values and columns line
            ' up only when SensorCount is 5. Empty names and units are written as a single space.
            For i = 0 To SensorCount - 1
                sqlStr = sqlStr & "'" & IIf(Len(GasLists(i).Names) > 0, GasLists(i).Names, " ") & "','" & GasLists(i).FullScale & "','" & GasLists(i).Digit & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                sqlStr = sqlStr & GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, GasLists(i).Units, " ") & "',"
                sqlStr = sqlStr & "'" & GasLists(i).Max & "','" & GasLists(i).Avr & "','" & GasLists(i).Min & "',"
                sqlStr = sqlStr & "#" & Format(GasLists(i).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sqlStr = sqlStr & GasLists(i).Warning & "','" & GasLists(i).Alarm & "','" & GasLists(i).Stel & "','" & GasLists(i).Twa & "'," & GasLists(i).Ratio & ","
                sqlStr = sqlStr & GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & GasLists(i).IR_Hi_Unit & "'"
                sqlStr = sqlStr & IIf(i = (SensorCount - 1), ");", ",")
            Next
        Else

            sqlStr = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & headSeqNo

        End If

        ' Runs either the new-header insert or the Last update, so the header's SeqNo is fixed
        ' before any event rows reference it.
        Call logOleDB.ExecuteSql(sqlStr)


        ' An event is inserted only when no row with the same RelNo and Dates exists, so reading
        ' the same dump again adds no duplicate events.
        For i = 0 To mDataCount - 1

            sqlStr = "SELECT count(*)"
            sqlStr = sqlStr + " FROM Power_Event"
            sqlStr = sqlStr + " Where RelNo=" & headSeqNo
            sqlStr = sqlStr + " And Dates=#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "# ;"


            result = logOleDB.SelectSqlScalar(sqlStr)

            ' result is an Object from a scalar query; this comparison with 0 relies on the late
            ' binding allowed by Option Strict Off.
            If (result = 0) Then

                ' eventSeqNo holds the new row's own SeqNo, while the header's SeqNo goes into the
                ' RelNo column. MAX over an empty table gives NULL, so numbering then starts at 1.
                sqlStr = "SELECT MAX(SEQNO)+1"
                sqlStr = sqlStr + " FROM Power_Event"

                result = logOleDB.SelectSqlScalar(sqlStr)

                If (result Is DBNull.Value) Then
                    eventSeqNo = 1
                Else
                    eventSeqNo = CType(result, Long)
                End If


                sqlStr = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                sqlStr = sqlStr & eventSeqNo & ","
                sqlStr = sqlStr & headSeqNo & ","
                sqlStr = sqlStr & GasDatas(i).GasNo & ","
                sqlStr = sqlStr + "#" & Format(GasDatas(i).Dates, LocaleDateFormat) & "#,"
                ' The Boolean is concatenated as its text form, True or False.
                sqlStr = sqlStr & GasDatas(i).Events & ");"

                Call logOleDB.ExecuteSql(sqlStr)

            End If

        Next i

    End Sub

    ''************************************************************************************************
    ''Description:
    ''function SnapShotFileRead(ByVal id As Integer,ByVal logOleDB As OleDbCon,ByVal fpath as String) As Integer
    ''Parameters:
    ''Arguments Name     Arguments Types     Description
    ''id                 Integer             ();
    ''logOleDB           OleDbCon            ();
    ''fpath              String              ();
    ''Return Values:
    ''Integer;
    ''************************************************************************************************
    Public Function SnapShotFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim f01 As Integer

        Dim rdLastSp As Long
        Dim snapData As Byte()
        Dim lastRecNo As Long
        Dim iPtr As Integer

        Try
            logOleDB.Begin()
            'FileOpen and FileGet
            f01 = FreeFile()
            FileOpen(f01, fpath, OpenMode.Binary, OpenAccess.Read)

            ' Only records whose first two bytes are both 0xEE are parsed; all other records in
            ' the snapshot sector are passed over.
            For rdLastSp = SnapSectorSp To SnapSectorSp + SnapSectorSz - 1 Step LG_SNAP_REC_SZ
                snapData = getFlashDump(f01, rdLastSp, LG_SNAP_REC_SZ)
                If (snapData(0) = &HEE And snapData(1) = &HEE) Then
                    ' Bytes 2–3 form a big-endian record number, the same way as the power event
                    ' counts.
                    lastRecNo = CLng(snapData(2)) * 256 + CLng(snapData(3))
                    'Clear Each Buffer
                    ClearHeaderBuffer()
                    ClearSnapBuffer()

                    ' iPtr starts at the record's first byte and is passed by reference, so it is
                    ' left where SetHeader stops. Two more bytes are skipped before the sensor
                    ' values begin.
                    iPtr = 0

                    'SetHeader(ByVal vData As Byte(),ByRef st as integer,ByVal logOleDB As OleDbCon, ByVal ChecksumType As Integer) As Boolean
                    Call SetHeader(snapData, iPtr, logOleDB, 3)
                    iPtr = iPtr + 2

                    Call SetSnapData(snapData, iPtr, logOleDB)

                    ' LunchBreak values below 2 give a standard snapshot, and SetSnapData parses
                    ' five sensors for them. Larger values are stored through the leak snapshot
                    ' insert.
                    If (GasBase.LunchBreak < 2) Then
                        Call InsertSnapShot(logOleDB)
                    Else
                        Call InsertLeakSnap(logOleDB)
                    End If
                End If
            Next

            logOleDB.CommitSubTrans()

            Return 0
        Catch Excpt As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Excpt.Message & vbCrLf & Excpt.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(f01)
        End Try
    End Function


    ''' <summary>
    ''' Decodes sensor readings into GasDatasSnap starting at st, and moves st past them for the
    ''' caller. Any exception during parsing is caught and reported by returning False.
    ''' </summary>
    Public Function SetSnapData(ByVal vData As Byte(), ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            Dim i, j As Integer
            Dim result As Single
            Dim chkIsConc As Integer

            If (GasBase.LunchBreak = 0 Or GasBase.LunchBreak = 1) Then
                j = 0

                ' Five groups of three bytes: a big-endian raw value, then an event byte. j
                ' indexes GasDatasSnap and GasLists in step with the groups.
                For i = st To st + (5 * 3) - 1 Step 3
                    chkIsConc = isConcentration(vData(i), vData(i + 1))
                    If chkIsConc = 0 Then
                        ' The raw value is scaled by the sensor's decimal Points; for example,
                        ' bytes 0x01,0xF4 give 500, and with Points 1 this becomes 50.0.
                        result = CType((CLng(vData(i)) * 256 + CLng(vData(i + 1))) / 10 ^ (GasLists(j).Points), Single)
                    Else
                        ' A non-zero result from isConcentration replaces the scaled reading with
                        ' that code.
                        result = chkIsConc
                    End If
                    GasDatasSnap(j).Values = result
                    GasDatasSnap(j).Events = vData(i + 2)
                    j = j + 1
                Next

                ' Moves st forward 17 bytes: 15 bytes of sensor groups plus 2 more.
                st = st + (5 * 3 + 2)
            Else
                ' In this mode only the sensor at index 3 is read, as one three-byte group at st.
                j = 3
                i = st
                chkIsConc = isConcentration(vData(i), vData(i + 1))
                If chkIsConc = 0 Then
                    result = CType((CLng(vData(i)) * 256 + CLng(vData(i + 1))) / 10 ^ (GasLists(j).Points), Single)
                Else
                    result = chkIsConc
                End If
                GasDatasSnap(j).Values = result
                GasDatasSnap(j).Events = vData(i + 2)

                ' The expression works out to 4, so st moves forward 4 bytes.
                st = st + 2 + (4 - 3) * (3 - 1)

            End If

            Return True
        Catch Excpt As Exception
            Return False
        End Try
    End Function

End Class
