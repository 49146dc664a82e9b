' Reads a device's binary flash dump files and records power on/off events, trouble events and
' snapshots in an OleDb log database. Each reader opens the file, begins a sub-transaction and
' walks fixed-size records in one sector. It fills the shared buffers GasBase, GasDatas,
' mDataCount and GasDatasSnap, then calls an insert routine that builds SQL text with escaped
' strings and #date# literals. Log_Head rows are reused when CheckDuplicate finds one, or created
' with MAX(SEQNO)+1, and detail rows point back to them through RelNo. Option Strict Off permits
' the late-bound Object comparisons and IIf concatenations used below.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Diagnostics
Imports DockingE2.General

Partial Public Class Series03
    Inherits BaseDevice

    ''' <summary>
    ''' Writes the trouble events held in GasDatas entries 0 to mDataCount-1 under one trouble-type
    ''' Log_Head row. It relies on GasBase, GasLists and SensorCount already being filled, and it
    ''' writes no new header when one already matches.
    ''' </summary>
    Private Sub InsertTroubleEvent(ByVal logOleDB As OleDbCon)
        Dim sqlStr As String
        Dim I As Integer
        Dim J As Long
        Dim lResult As Long
        Dim seq As Long

        Dim rst As Object

        ' A negative result means no matching header exists. A non-negative value is used as that
        ' header's SeqNo and becomes the RelNo of every detail row.
        lResult = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadTrouble)

        If lResult < 0 Then
            ' The next key is MAX+1, so a table whose highest SeqNo is 41 gives 42. On an empty
            ' table MAX yields Null, and the DBNull branch starts numbering at 1.
            sqlStr = "SELECT MAX(SEQNO)+1"
            sqlStr = sqlStr & " FROM Log_Head"

            rst = logOleDB.SelectSqlScalar(sqlStr)

            If rst Is System.DBNull.Value Then
                lResult = 1
            Else
                lResult = CLng(rst)
            End If

            ' Text values pass through ChkNullsQuotes or EscapeSqlText so that an embedded '
            ' becomes '' and stays inside its literal. Dates are wrapped in # delimiters and
            ' formatted with LocaleDateFormat.
            sqlStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sqlStr = sqlStr & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sqlStr = sqlStr & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sqlStr = sqlStr & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            sqlStr = sqlStr & ") Values ("
            sqlStr = sqlStr & lResult & ","
            sqlStr = sqlStr & "'Trouble Events',"
            sqlStr = sqlStr & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sqlStr = sqlStr & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sqlStr = sqlStr & "'" & EscapeSqlText(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            sqlStr = sqlStr & CStr(mdlCalibrationStation.HeaderTypeEnums.enumHeadTrouble) & ","
            sqlStr = sqlStr & "'" & EscapeSqlText(Model) & "',"
            sqlStr = sqlStr & RomNumber.Read & ","
            sqlStr = sqlStr & GasBase.Interval & ","
            sqlStr = sqlStr & GasBase.Sampling & ","
            ' FolderID is always written as the fixed placeholder '-----'.
            sqlStr = sqlStr & "'-----',"
            sqlStr = sqlStr & GasBase.Dcount & ","
            sqlStr = sqlStr & GasBase.LunchBreak & ","
            sqlStr = sqlStr & GasBase.LEL_lo & ","
            sqlStr = sqlStr & GasBase.LEL_hi & ","
            sqlStr = sqlStr & GasBase.ppm_lo & ","
            sqlStr = sqlStr & GasBase.ppm_hi & ","
            sqlStr = sqlStr & GasBase.vol_lo & ","
            sqlStr = sqlStr & GasBase.vol_hi & ","

            ' Each sensor appends 20 values in the column order above. An empty name or unit is
            ' written as a single space. The last sensor closes the statement with ");" and every
            ' earlier one ends with a comma.
            For I = 0 To SensorCount - 1
                sqlStr = sqlStr & "'" & IIf(Len(GasLists(I).Names) > 0, EscapeSqlText(GasLists(I).Names), " ") & "','" _
                & GasLists(I).FullScale & "','" _
                & GasLists(I).Digit & "'," _
                & IIf(GasLists(I).Enabled = True, "True", "False") & ","
                sqlStr = sqlStr & GasLists(I).Points & ",'" _
                & IIf(Len(GasLists(I).Units) > 0, EscapeSqlText(GasLists(I).Units), " ") & "','" _
                & GasLists(I).Max & "','" _
                & GasLists(I).Avr & "','" _
                & GasLists(I).Min & "'," _
                & "#" & Format(GasLists(I).MaxDate, LocaleDateFormat) & "#,#" _
                & Format(GasLists(I).MinDate, LocaleDateFormat) & "#,'" _
                & GasLists(I).Warning & "','" _
                & GasLists(I).Alarm & "','" _
                & GasLists(I).Stel & "','" _
                & GasLists(I).Twa & "'," _
                & GasLists(I).Ratio & "," _
                & GasLists(I).IR_Hi_FullScale & "," _
                & GasLists(I).IR_Hi_Chg & "," _
                & GasLists(I).IR_Hi_Point & ",'" _
                & EscapeSqlText(GasLists(I).IR_Hi_Unit) & "'"

                sqlStr = sqlStr & IIf(I = SensorCount - 1, ");", ",")
            Next

            logOleDB.ExecuteSql(sqlStr)
        End If

        ' Before each insert, a row with the same header, gas number, date and alarm type is
        ' counted, so re-reading the same dump adds no duplicate events.
        For J = 0 To mDataCount - 1
            sqlStr = "SELECT count(*)"
            sqlStr = sqlStr & " FROM Trouble_Event"
            sqlStr = sqlStr & " Where RelNo=" & lResult
            sqlStr = sqlStr & " And GasNo=" & GasDatas(J).GasNo
            sqlStr = sqlStr & " And Dates=#" & Format(GasDatas(J).Dates, LocaleDateFormat) & "#"
            sqlStr = sqlStr & " And Alarm_Type = " & GasDatas(J).Events & ";"
            rst = logOleDB.SelectSqlScalar(sqlStr)

            ' Comparing the Object result to 0 depends on late binding under Option Strict Off.
            If rst = 0 Then
                sqlStr = "SELECT MAX(SEQNO)+1"
                sqlStr = sqlStr & " FROM Trouble_Event"

                rst = logOleDB.SelectSqlScalar(sqlStr)

                If rst Is System.DBNull.Value Then
                    seq = 1
                Else
                    seq = CLng(rst)
                End If


                sqlStr = "Insert Into Trouble_Event(SeqNo,RelNo,GasNo,GasName,Alarm_Type,Dates) Values ("
                sqlStr = sqlStr & seq & ","
                sqlStr = sqlStr & lResult & ","
                sqlStr = sqlStr & GasDatas(J).GasNo & ","
                ' Gas number 15 is stored with the fixed name 'Body'. Any other number indexes
                ' GasLists directly, so it must lie within that array's bounds.
                If GasDatas(J).GasNo = 15 Then
                    sqlStr = sqlStr & "'Body',"
                Else
                    sqlStr = sqlStr & "'" & EscapeSqlText(g_ClsOther.GasNameAndUnitStr(GasLists(GasDatas(J).GasNo).Names, GasLists(GasDatas(J).GasNo).Units, GasLists(GasDatas(J).GasNo).FullScale, GasLists(GasDatas(J).GasNo).Points)) & "',"
                End If
                sqlStr = sqlStr & GasDatas(J).Events & ","
                sqlStr = sqlStr & "#" & Format(GasDatas(J).Dates, LocaleDateFormat) & "#)"

                logOleDB.ExecuteSql(sqlStr)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns 0 after committing the parsed power records, or -9 after logging the exception and
    ''' rolling back. Every record in the power sector is read from the dump at fpath.
    ''' </summary>
    Private Function PowerOnOffEventFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim filenumb As Integer
        Dim vData() As Byte
        Dim lGasNo As Long
        Dim ac As Long
        Dim readSp As Long

        Try
            logOleDB.Begin()

            filenumb = FreeFile()
            FileOpen(filenumb, fpath, OpenMode.Binary, OpenAccess.Read)


            vData = getFlashDump(filenumb, PowerSectorEp, 2)

            If vData(0) = 255 And vData(1) = 255 Then
                readSp = PowerSectorSp
            Else
                readSp = PowerSectorEp
            End If

            ' The buffers are cleared before any record is parsed, so no data from an earlier file
            ' reaches this one.
            Call ClearHeaderBuffer()
            Call ClearEventBuffer()

            ' The identity fields set here are the values InsertPowerEvent writes into the
            ' Log_Head row.
            GasBase.UserID = User
            GasBase.StationID = Station
            GasBase.SerialNo = SerialNumber.Read

            ' Scans from PowerSectorSp through PowerSectorEp+PowerSectorSz-1 in LG_POWER_SZ steps.
            ' A record whose first two bytes are both 255 is treated as empty and skipped.
            For ac = PowerSectorSp To PowerSectorEp + PowerSectorSz - 1 Step LG_POWER_SZ
                vData = getFlashDump(filenumb, ac, LG_POWER_SZ)

                If Not (vData(0) = 255 And vData(1) = 255) Then
                    lGasNo = vData(0) * 256 + vData(1)
                    SetPowerData(vData)
                End If
            Next
            ' A header and event rows are written only when at least one record was parsed.
            If mDataCount > 0 Then InsertPowerEvent(logOleDB)

            ' Commit and rollback both use the sub-transaction calls that pair with the Begin at
            ' the start of the Try.
            logOleDB.CommitSubTrans()
            PowerOnOffEventFileRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            PowerOnOffEventFileRead = -9
        Finally
            ' The file handle is released in Finally on success and on failure alike.
            FileClose(filenumb)
        End Try
    End Function

    ''' <summary>
    ''' Appends one record at index mDataCount and then advances the count, so GasDatas must have
    ''' room for every record in the sector. Bytes 0 and 1 form a big-endian number: 0x01, 0x2C
    ''' gives 1*256+44 = 300. The date is decoded by logDate from offset 2, and Events is True only
    ''' when byte 8 equals 1.
    ''' </summary>
    Public Function SetPowerData(ByVal vData() As Byte) As Boolean
        With GasDatas(mDataCount)
            .GasNo = vData(0) * 256 + vData(1)
            .Dates = logDate(vData, 2)
            .Events = IIf(vData(8) = 1, True, False)
        End With
        mDataCount = mDataCount + 1
        SetPowerData = True
    End Function

    ''' <summary>
    ''' Works like InsertTroubleEvent, but for the power header, whose dates are set to Now and
    ''' whose numeric settings are written as zero. Both branches only build sqlStr, and the single
    ''' ExecuteSql after the If runs either the INSERT or the UPDATE.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)
        Dim sqlStr As String
        Dim I As Integer
        Dim J As Long
        Dim lResult As Long
        Dim seq As Long

        Dim rst As Object

        lResult = CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadPower)

        If lResult < 0 Then
            sqlStr = "SELECT MAX(SEQNO)+1"
            sqlStr = sqlStr & " FROM Log_Head"

            rst = logOleDB.SelectSqlScalar(sqlStr)

            If rst Is System.DBNull.Value Then
                lResult = 1
            Else
                lResult = CLng(rst)
            End If

            sqlStr = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sqlStr = sqlStr & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sqlStr = sqlStr & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sqlStr = sqlStr & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit"
            sqlStr = sqlStr & ") Values ("
            sqlStr = sqlStr & lResult & ","
            sqlStr = sqlStr & "'Power Events',"
            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
            sqlStr = sqlStr & "#" & Format(Now, LocaleDateFormat) & "#,"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sqlStr = sqlStr & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sqlStr = sqlStr & "'" & EscapeSqlText(g_ClsOther.ChkNulls(GasBase.SerialNo, 20)) & "',"
            sqlStr = sqlStr & CStr(mdlCalibrationStation.HeaderTypeEnums.enumHeadPower) & ","
            sqlStr = sqlStr & "'" & EscapeSqlText(Model) & "',"
            sqlStr = sqlStr & RomNumber.Read & ","
            ' Interval, Sampling, Dcount, LunchBreak and the six range limits are written as 0
            ' rather than taken from GasBase.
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

            For I = 0 To SensorCount - 1
                sqlStr = sqlStr & "'" & IIf(Len(GasLists(I).Names) > 0, EscapeSqlText(GasLists(I).Names), " ") & "','" _
                & GasLists(I).FullScale & "','" _
                & GasLists(I).Digit & "'," _
                & IIf(GasLists(I).Enabled = True, "True", "False") & ","
                sqlStr = sqlStr & GasLists(I).Points & ",'" _
                & IIf(Len(GasLists(I).Units) > 0, EscapeSqlText(GasLists(I).Units), " ") & "','" _
                & GasLists(I).Max & "','" _
                & GasLists(I).Avr & "','" _
                & GasLists(I).Min & "'," _
                & "#" & Format(GasLists(I).MaxDate, LocaleDateFormat) & "#,#" _
                & Format(GasLists(I).MinDate, LocaleDateFormat) & "#,'" _
                & GasLists(I).Warning & "','" _
                & GasLists(I).Alarm & "','" _
                & GasLists(I).Stel & "','" _
                & GasLists(I).Twa & "'," _
                & GasLists(I).Ratio & "," _
                & GasLists(I).IR_Hi_FullScale & "," _
                & GasLists(I).IR_Hi_Chg & "," _
                & GasLists(I).IR_Hi_Point & ",'" _
                & EscapeSqlText(GasLists(I).IR_Hi_Unit) & "'"

                sqlStr = sqlStr & IIf(I = SensorCount - 1, ");", ",")
            Next
        Else
            ' When a matching header exists, only its [Last] timestamp is moved to the current
            ' time.
            sqlStr = "UPDATE LOG_HEAD SET [LAST] = #" & Format(Now, LocaleDateFormat) & "# where SeqNo = " & lResult
        End If

        logOleDB.ExecuteSql(sqlStr)

        ' The duplicate check here uses only the header and the date. When two records share a
        ' timestamp, only the first is inserted.
        For J = 0 To mDataCount - 1
            sqlStr = "SELECT count(*)"
            sqlStr = sqlStr & " FROM Power_Event"
            sqlStr = sqlStr & " Where RelNo=" & lResult
            sqlStr = sqlStr & " And Dates=#" & Format(GasDatas(J).Dates, LocaleDateFormat) & "# ;"
            rst = logOleDB.SelectSqlScalar(sqlStr)

            If rst = 0 Then
                sqlStr = "SELECT MAX(SEQNO)+1"
                sqlStr = sqlStr & " FROM Power_Event"

                rst = logOleDB.SelectSqlScalar(sqlStr)

                If rst Is System.DBNull.Value Then
                    seq = 1
                Else
                    seq = CLng(rst)
                End If

                sqlStr = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values ("
                sqlStr = sqlStr & seq & ","
                sqlStr = sqlStr & lResult & ","
                ' GasNo holds the counter decoded from bytes 0 and 1 by SetPowerData, and it is
                ' stored in LogCnt.
                sqlStr = sqlStr & GasDatas(J).GasNo & ","
                sqlStr = sqlStr & "#" & Format(GasDatas(J).Dates, LocaleDateFormat) & "#,"
                sqlStr = sqlStr & GasDatas(J).Events & ");"

                logOleDB.ExecuteSql(sqlStr)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns 0 after committing, or -9 after logging and rolling back. Snapshot records are read
    ''' from the sector in LG_SNAP_REC_SZ steps. Each valid record clears the header and snapshot
    ''' buffers and is inserted on its own, so every record yields its own insert call.
    ''' </summary>
    Public Function SnapShotFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim filenumb As Integer
        Dim vData() As Byte
        Dim lSnapNo As Long
        Dim ac As Long
        Dim st As Integer

        Try
            logOleDB.Begin()

            filenumb = FreeFile()
            FileOpen(filenumb, fpath, OpenMode.Binary, OpenAccess.Read)

            For ac = SnapSectorSp To SnapSectorSp + SnapSectorSz - 1 Step LG_SNAP_REC_SZ
                vData = getFlashDump(filenumb, ac, LG_SNAP_REC_SZ)

                If vData(0) = 238 And vData(1) = 238 Then   '&HEE
                    lSnapNo = vData(2) * 256 + vData(3)

                    Call ClearHeaderBuffer()
                    Call ClearSnapBuffer()

                    ' st is passed ByRef. SetHeader parses from offset 0, st is advanced by 2, and
                    ' SetSnapData then moves it past the readings it consumes.
                    st = 0
                    SetHeader(vData, st, logOleDB, 3)

                    st = st + 2
                    SetSnapData(vData, st, logOleDB)

                    ' LunchBreak below 2 selects the regular snapshot insert and anything else the
                    ' leak snapshot. The same field picks the byte layout used in SetSnapData.
                    If GasBase.LunchBreak < 2 Then
                        InsertSnapShot(logOleDB)
                    Else
                        Call InsertLeakSnap(logOleDB)
                    End If
                End If
            Next
            logOleDB.CommitSubTrans()

            SnapShotFileRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            SnapShotFileRead = -9
        Finally
            FileClose(filenumb)
        End Try

    End Function

    ''' <summary>
    ''' When LunchBreak is 0 or 1, five 3-byte groups at st, st+3 … st+12 fill GasDatasSnap 0 to 4.
    ''' Otherwise one group fills slot 3, and st advances by 4 instead of 17. Any exception returns
    ''' False, possibly leaving some slots already written.
    ''' </summary>
    Public Function SetSnapData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
        Try
            Dim Value As Single
            Dim signal As Integer
            Dim gasIdx As Integer
            Dim pos As Integer
            If GasBase.LunchBreak = 0 Or GasBase.LunchBreak = 1 Then
                gasIdx = 0
                For pos = st To st + 15 - 1 Step 3
                    ' A nonzero result from isConcentration is stored in place of a scaled
                    ' reading. A zero result means the two bytes are a big-endian raw value
                    ' divided by 10^Points: 0x01, 0xF4 with Points 1 gives 500/10 = 50.0.
                    signal = isConcentration(vData(pos), vData(pos + 1))
                    If signal = 0 Then
                        Value = (vData(pos) * 256 + vData(pos + 1)) / (10 ^ GasLists(gasIdx).Points)
                    Else
                        Value = signal
                    End If
                    GasDatasSnap(gasIdx).Values = Value
                    GasDatasSnap(gasIdx).Events = vData(pos + 2)
                    gasIdx = gasIdx + 1
                Next
                ' The loop read 15 bytes, and st moves 2 further, to 17 past where it started.
                st = st + 17
            Else
                signal = isConcentration(vData(st), vData(st + 1))
                If signal = 0 Then
                    Value = (vData(st) * 256 + vData(st + 1)) / (10 ^ GasLists(3).Points)
                Else
                    Value = signal
                End If
                GasDatasSnap(3).Values = Value
                GasDatasSnap(3).Events = vData(st + 2)
                st = st + 2 + 2
            End If

            SetSnapData = True

        Catch ex As Exception
            SetSnapData = False
        End Try

    End Function

    ''' <summary>
    ''' Doubles every single quote so that the text can sit inside a '...' SQL literal. Null or
    ''' empty text is returned unchanged.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As Object) As String
        Dim text As String = CStr(value)
        If String.IsNullOrEmpty(text) Then Return text
        Return text.Replace("'", "''")
    End Function

End Class
