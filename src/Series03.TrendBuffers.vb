' Decodes a gas detector's logged record stream into per-channel trend samples, event rows and
' trailer statistics, and keeps the buffers that hold them. SetData is called once per 4-byte
' record (20 bytes for an event carrying text) and advances the shared cursor st. SetTrailer then
' reads per-channel average, maximum and minimum blocks and writes them to T_LOG_HEAD. Both rely
' on GasBase.Dates, GasBase.Interval and GasLists(ch).Points being filled first, for example by
' setHeaderBuffer, and on TimeCount, which each trend sample increments and which gives both
' sample timestamps and the stored sample count. The Clear and set routines reset or refill these
' buffers, using -101 and 1900-01-01 as "not set" markers.
Partial Public Class Series03
    Inherits BaseDevice

    ''' <summary>
    ''' Returns True when the record was fully decoded, and False after a runtime error or when the
    ''' event buffer fills; in every case st ends at least 4 bytes further on, so the caller can
    ''' keep walking the stream.
    ''' </summary>
    Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal Tfno As Integer) As Boolean
        Dim i As Integer
        Dim ch As Integer
        Dim j As Integer
        Dim GasNo As Integer
        Dim gDates As Date
        Dim EventNo As Integer
        Dim vD As Single
        Dim vI As Integer
        Dim commonData As String

        ' Sums bits 0 to 3 of the flag byte, which is its low nibble, as the channel number; bit 7
        ' of the same byte separates trend records from event records below.
        ch = (vData(st + 2) And 1) + (vData(st + 2) And 2) + (vData(st + 2) And 4) + (vData(st + 2) And 8)  '空2-0-0-0

        SetData = False
        ' Any runtime error from here on, such as an index beyond the arrays, jumps to exit_label,
        ' leaving the result False but still advancing st by 4.
        On Error GoTo exit_label
        If vData(st + 2) < 128 Then     'トレンド
            ' Byte st+3 is a repeat count: one record stands for that many consecutive samples
            ' with the same value, and a count of 0 writes nothing.
            For j = 1 To vData(st + 3)
                TimeCount(ch) = TimeCount(ch) + 1
                ' Each sample time is the log start plus TimeCount intervals in seconds; with
                ' Interval 10, the third sample on this channel is stamped start + 30 s.
                gDates = DateAdd("s", TimeCount(ch) * GasBase.Interval, GasBase.Dates)
                ' A non-zero result means the two value bytes carry an event code instead of a
                ' reading, and that code is stored in place of the value.
                EventNo = isConcentration(vData(st), vData(st + 1))
                If EventNo = 0 Then
                    ' Bytes st and st+1 form a big-endian 16-bit code; the converted integer is
                    ' scaled by the channel's decimal points, so 1234 with Points 2 becomes 12.34.
                    vI = mdlCalibrationStation.g_ClsOther.code2ppm(vData(st) * 256 + vData(st + 1))
                    vD = CSng(vI / 10.0 ^ CDbl(GasLists(ch).Points))
                Else
                    vD = EventNo
                End If
                ' Data columns are one-based here, so channel 0 goes to column 1; column 6 gets a
                ' 0 for every sample time.
                PutData(TimeCount(ch), Tfno, ch + 1, vD, gDates)
                PutData(TimeCount(ch), Tfno, 6, 0, gDates)
            Next
        Else    'イベント
            ' The event code is looked up from the decimal text of byte st+3.
            EventNo = mdlCalibrationStation.g_ClsOther.CheckToEventValue(CStr(vData(st + 3)))
            ' Channel 15 applies the event to every sensor channel from 0 to m_SensorCmdCount-1;
            ' any other value targets only that channel.
            If ch = 15 Then
                GasNo = 0
                i = m_SensorCmdCount - 1
            Else
                GasNo = ch
                i = GasNo
            End If
            For ch = GasNo To i
                ' Channels without a name are skipped and get no event row.
                If GasLists(ch).Names <> "" Then
                    ' For events, bytes st and st+1 hold a seconds offset that is added on top of
                    ' the channel's current trend position, not a reading.
                    vI = CLng(vData(st) * 256 + vData(st + 1))
                    gDates = DateAdd("s", vI + TimeCount(ch) * GasBase.Interval, GasBase.Dates)
                    ' Event -182 carries 16 text bytes directly after the 4-byte record, from st+4
                    ' to st+19, one character per byte.
                    If EventNo = -182 Then
                        commonData = ""
                        j = 1
                        Do
                            commonData = commonData & CStr(Chr(vData(st + 3 + j)))
                            j = j + 1
                        Loop While j <= 16
                    Else
                        commonData = ""
                    End If
                    AddEvents(ch, gDates, EventNo, GasBase.Dates, commonData)
                    ' Once the event count passes the array's upper bound the buffer is full, so
                    ' decoding stops with a False result.
                    If mEventCount > UBound(GasEvents) Then
                        GoTo exit_label
                    End If
                End If
            Next
            ' Steps over the 16 text bytes once, however many channels received the event; with
            ' the 4 bytes added at exit_label the record takes 20 bytes.
            If EventNo = -182 Then
                st += 16
            End If
        End If
        SetData = True
exit_label:
        ' Runs on success, on the buffer-full jump and after a runtime error alike.
        st += 4
    End Function

    ''' <summary>
    ''' Reads the trailer after the records: a 4-byte lead-in, then 19-byte per-channel blocks up to
    ''' a terminator byte, then a 6-byte end date, leaving st just past that date. Errors are not
    ''' caught here and reach the caller.
    ''' </summary>
    Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean
        Dim ch As Integer
        Dim i As Integer
        Dim sqlstr As String

        st += 4
        Do
            ' Block tags 0x20 to 0x25 and 0x60 to 0x65 both name channels 0 to 5; 0x26 or 0x66
            ' ends the block list. Any other tag leaves ch as it was.
            Select Case vData(st)
                Case &H20 To 5 + &H20
                    ch = vData(st) - &H20
                Case 6 + &H20
                    Exit Do
                Case &H60 To 5 + &H60
                    ch = vData(st) - &H60
                Case 6 + &H60
                    Exit Do
            End Select
            ' Paired bytes 0xDD 0xDD mark no data and 0xFE 0xFE mark impossible; otherwise the
            ' big-endian value is scaled by Points, so 0x01 0x2C (300) with Points 1 gives 30.0.
            If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
                GasLists(ch).Avr = enumGasEventNODATA
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(ch).Avr = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(ch).Avr = enumGasEventNONE
            Else
                GasLists(ch).Avr = CLng(vData(st + 1) * 256 + vData(st + 2)) / 10 ^ GasLists(ch).Points
            End If
            If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
                GasLists(ch).Max = enumGasEventNODATA
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(ch).Max = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(ch).Max = enumGasEventNONE
            Else
                GasLists(ch).Max = CLng(vData(st + 3) * 256 + vData(st + 4)) / 10 ^ GasLists(ch).Points
            End If
            ' Block layout: tag, average (2), maximum (2), maximum date (6), minimum (2), minimum
            ' date (6), which is the 19 bytes skipped at the end of each pass.
            If Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD) Then
                GasLists(ch).MaxDate = logDate(vData, st + 5)
            Else
                ' A date starting 0xDD 0xDD is stored as 1900-01-01, the same "unset" date the
                ' clear routines use.
                GasLists(ch).MaxDate = #1/1/1900#
            End If
            If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
                GasLists(ch).Min = enumGasEventNODATA
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(ch).Min = enumGasEventIMPOSSIBLE
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(ch).Min = enumGasEventNONE
            Else
                GasLists(ch).Min = CLng(vData(st + 11) * 256 + vData(st + 12)) / 10 ^ GasLists(ch).Points
            End If
            If Not (vData(st + 13) = &HDD And vData(st + 14) = &HDD) Then
                GasLists(ch).MinDate = logDate(vData, st + 13)
            Else
                GasLists(ch).MinDate = #1/1/1900#
            End If
            st += 19
        Loop
        If GasBase.Sampling = 1 Then
            GasBase.BarHole = True
        End If
        '   Enable, cntCount ch=Sensor_No
        st += 1
        ' st has been stepped past the terminator byte, so the next 6 bytes are the log's end
        ' date.
        If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
            GasBase.Last = logDate(vData, st)
        Else
            GasBase.Last = #1/1/1900#
        End If
        st += 6
        ' Head rows are updated only when the log has a name; each enabled and insertable sensor
        ' gets one UPDATE, matched by ID, serial number, one-based sensor number and log name.
        If GasBase.Names <> "" Then
            For i = 1 To m_SensorDataCount
                If GasLists(i - 1).Enabled And GasLists(i - 1).CanInsert Then
                    sqlstr = "UPDATE T_LOG_HEAD SET "
                    ' The stored sample count is the channel's trend sample count plus cntEvent.
                    sqlstr = sqlstr & " SAM_COUNT = " & (TimeCount(i - 1) + cntEvent)
                    sqlstr = sqlstr & ", AVGVAL = " & logOleDB.Val2SqlStr((GasLists(i - 1).Avr))
                    sqlstr = sqlstr & ", MINVAL = " & logOleDB.Val2SqlStr((GasLists(i - 1).Min))
                    sqlstr = sqlstr & ", MAXVAL = " & logOleDB.Val2SqlStr((GasLists(i - 1).Max))
                    sqlstr = sqlstr & ", MINDATE = " & logOleDB.Val2SqlStr((GasLists(i - 1).MinDate))
                    sqlstr = sqlstr & ", MAXDATE = " & logOleDB.Val2SqlStr((GasLists(i - 1).MaxDate))
                    sqlstr = sqlstr & ", SAM_CLOSE = " & logOleDB.Val2SqlStr((GasBase.Last))
                    sqlstr = sqlstr & " WHERE ID = " & logOleDB.Val2SqlStr((ID))
                    sqlstr = sqlstr & " AND SERIAL_NO = " & logOleDB.Val2SqlStr((GasBase.SerialNo))
                    sqlstr = sqlstr & " AND SENSOR_NO = " & logOleDB.Val2SqlStr((i))
                    sqlstr = sqlstr & " AND SAM_ID = " & logOleDB.Val2SqlStr((GasBase.Names))
                    logOleDB.ExecuteSql((sqlstr))
                End If
            Next
        End If
        SetTrailer = True
    End Function

    ''' <summary>
    ''' Clears the header and then every event row, so mEventCount returns to 0 together with the
    ''' rows it indexes.
    ''' </summary>
    Private Sub ClearIntervalBuffer()
        Dim i As Integer

        ClearHeaderBuffer()
        For i = 0 To UBound(GasEvents)
            GasEvents(i).SeqNo = 0
            GasEvents(i).BaseDate = #1/1/1900#
            GasEvents(i).Dates = #1/1/1900#
            GasEvents(i).Gas1Event = 0
            GasEvents(i).Gas2Event = 0
            GasEvents(i).Gas3Event = 0
            GasEvents(i).Gas4Event = 0
            GasEvents(i).Gas5Event = 0
            GasEvents(i).Gas6Event = 0
        Next
    End Sub

    Private Sub ClearSnapBuffer()
        Dim i As Integer
        For i = 0 To UBound(GasDatasSnap)
            GasDatasSnap(i).SeqNo = 0
            GasDatasSnap(i).Values = 0
            GasDatasSnap(i).Events = 0
        Next
    End Sub

    ''' <summary>
    ''' Resets the data counter and every GasDatas entry to zero values and the 1900 date.
    ''' </summary>
    Private Sub ClearEventBuffer()
        Dim i As Integer

        mDataCount = 0
        For i = 0 To UBound(GasDatas)
            GasDatas(i).SeqNo = 0
            GasDatas(i).Events = 0
            GasDatas(i).GasNo = 0
            GasDatas(i).Dates = #1/1/1900#
        Next
    End Sub

    ''' <summary>
    ''' Returns the history table to its "unset" state, with SeqNo -1 and -101 for numeric settings,
    ''' and sets mCount back to 0.
    ''' </summary>
    Private Sub ClearHistBuffer()
        Dim i As Integer
        Dim j As Integer

        mCount = 0
        For i = 0 To UBound(GasDataHist) - 1
            For j = 0 To m_SensorDataCount - 1
                GasDataHist(j, i).SeqNo = -1
                GasDataHist(j, i).After = -101
                GasDataHist(j, i).Before = -101
                GasDataHist(j, i).BumpJudge = 0
                GasDataHist(j, i).Digit = 0
                GasDataHist(j, i).FullScale = 0
                GasDataHist(j, i).GasName = ""
                GasDataHist(j, i).unit = ""
                GasDataHist(j, i).Ratio = -101
                GasDataHist(j, i).LunchBreak = -101
                GasDataHist(j, i).IR_Hi_Chg = -101
                GasDataHist(j, i).IR_Hi_FullScale = -101
                GasDataHist(j, i).IR_Hi_Point = -101
                GasDataHist(j, i).IR_Hi_Unit = -101
            Next j
        Next
    End Sub

    ''' <summary>
    ''' Empties GasBase and every GasLists entry with the -101 and 1900-01-01 markers, and zeroes
    ''' TimeCount and the event counters so a new log starts from position 0.
    ''' </summary>
    Private Sub ClearHeaderBuffer()
        Dim i As Integer

        GasBase.LogNo = 0
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#
        ' The identifier fields are filled through ChkNulls with widths 20 and 16 rather than left
        ' empty.
        GasBase.SerialNo = mdlCalibrationStation.g_ClsOther.ChkNulls(" ", 20)
        GasBase.StationID = mdlCalibrationStation.g_ClsOther.ChkNulls(" ", 16)
        GasBase.UserID = mdlCalibrationStation.g_ClsOther.ChkNulls(" ", 16)
        GasBase.FolderID = ""
        GasBase.Interval = 0
        GasBase.Sampling = 0
        GasBase.BarHole = False            'IF ONLY 1, with barhole
        GasBase.Dcount = 0            'Record interval of DSTN
        GasBase.LunchBreak = 0            'except for noise
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        For i = 0 To GasLists.Length - 1
            With GasLists(i)
                .Names = ""
                .FullScale = -101
                .Digit = -101
                .Points = -101
                .Units = ""
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .Enabled = False
                .Warning = -101
                .Alarm = -101
                .Stel = -101
                .Twa = -101
                .Ratio = -101
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""
            End With
            TimeCount(i) = 0
        Next
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub
    ''' <summary>
    ''' Fills the header from the device's current settings: start and end times are Now, LogNo is
    ''' -1 and the interval comes from the trend cycle setting. Per-channel fields come from the
    ''' port each channel maps to.
    ''' </summary>
    Friend Overrides Sub setHeaderBuffer()
        Dim i As Integer
        Dim j As Integer

        GasBase.LogNo = -1
        GasBase.Names = ""
        GasBase.Dates = Now
        GasBase.Last = Now
        GasBase.SerialNo = SerialNumber.Read
        GasBase.StationID = Station
        GasBase.UserID = User
        GasBase.FolderID = ""
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Sampling = 0
        GasBase.BarHole = False            'IF ONLY 1, with barhole
        GasBase.Dcount = 0            'Record interval of DSTN
        GasBase.LunchBreak = 0            'except for noise
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        For i = 0 To GasLists.Length - 1
            With GasLists(i)
                ' ch2port gives the device port for this channel, or -1 when none is mapped;
                ' unmapped channels get the -101 markers and stay disabled.
                j = ch2port(CShort(i))
                If j <> -1 Then
                    .Names = Name.Read.Data(j)
                    .FullScale = FullScale.Read.Data(j)
                    .Digit = Digit.Read.Data(j)
                    .Points = Point.Read.point(j)
                    .Units = mdlCalibrationStation.g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(j)))
                    .Warning = FirstAlarm.Read.SensorValue(j)
                    .Alarm = SecondAlarm.Read.SensorValue(j)
                    .Stel = STELAlarm.Read.SensorValue(j)
                    .Twa = TWAAlarm.Read.SensorValue(j)
                    ' Ratio is read only for port 0; other mapped ports keep whatever Ratio they
                    ' already held.
                    If j = 0 Then
                        .Ratio = Ratio.Read.Data(j)
                    End If
                    .Enabled = True
                Else
                    .Names = ""
                    .FullScale = -101
                    .Digit = -101
                    .Points = -101
                    .Units = ""
                    .Warning = -101
                    .Alarm = -101
                    .Stel = -101
                    .Twa = -101
                    .Ratio = -101
                    .Enabled = False
                End If
                ' Statistics and their dates are reset in both branches, since SetTrailer fills
                ' them later.
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""
            End With
            ' Resetting TimeCount restarts the sample timing that SetData derives from
            ' GasBase.Dates.
            TimeCount(i) = 0
        Next
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub
    ''' <summary>
    ''' Stores a bump test result in history row 0 at the channel's port index; a channel with no
    ''' port leaves the table unchanged.
    ''' </summary>
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)
        Dim j As Integer

        j = ch2port(gasNo)
        If j <> -1 Then
            With GasDataHist(j, 0)
                .After = after_result
                .Before = defore_concentration
                .BumpJudge = judge
            End With
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds history row 0 for the given date from the device's sensor settings, with mCount set
    ''' to 1. Any exception is logged and swallowed, so the buffer may be left part-filled.
    ''' </summary>
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)
        Dim i As Short
        Dim j As Integer

        Try
            ClearHistBuffer()
            mDates(0) = dates

            mCount = 1
            For i = 0 To m_SensorDataCount - 1
                With GasDataHist(i, 0)
                    j = ch2port(i)
                    If j <> -1 Then
                        .GasName = Name.Read.Data(j)
                        .FullScale = FullScale.Read.Data(j)
                        If j = 0 Then
                            .Ratio = Ratio.Read.Data(j)
                        End If
                        .Digit = Digit.Read.Data(j)
                        .point = Point.Read.point(j)
                        .unit = mdlCalibrationStation.g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(j)))
                    Else
                        .GasName = ""
                        .FullScale = -101
                        .Ratio = -101
                        .Digit = -101
                        .point = -101
                        .unit = ""
                    End If
                    .LunchBreak = 0
                    .IR_Hi_Chg = -101
                    .IR_Hi_FullScale = -101
                    .IR_Hi_Point = -101
                    .IR_Hi_Unit = ""
                End With
            Next
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Merges events that share a timestamp into one row. A row is reused only when its Dates match
    ''' and this gas's slot is still -101: gas 0 and gas 2 events at the same time share a row,
    ''' while a second gas 0 event at that time opens a new one. Returns the row index.
    ''' </summary>
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date, ByVal CommonDat As String) As Integer
        Dim f_index As Integer
        Dim i As Integer

        f_index = -1
        Select Case GasNo
            Case 0
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas1Event = -101 Then
                            f_index = i
                            Exit For
                        End If
                    End If
                Next
            Case 1
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas2Event = -101 Then
                            f_index = i
                            Exit For
                        End If
                    End If
                Next
            Case 2
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas3Event = -101 Then
                            f_index = i
                            Exit For
                        End If
                    End If
                Next
            Case 3
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas4Event = -101 Then
                            f_index = i
                            Exit For
                        End If
                    End If
                Next
            Case 4
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas5Event = -101 Then
                            f_index = i
                            Exit For
                        End If
                    End If
                Next
            Case 5
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas6Event = -101 Then
                            f_index = i
                            Exit For
                        End If
                    End If
                Next
        End Select
        ' With no free matching row, a new row is appended at mEventCount with all six slots
        ' marked empty. There is no bound check here; SetData checks the count after each call.
        If f_index < 0 Then
            f_index = mEventCount
            GasEvents(f_index).Gas1Event = -101
            GasEvents(f_index).Gas2Event = -101
            GasEvents(f_index).Gas3Event = -101
            GasEvents(f_index).Gas4Event = -101
            GasEvents(f_index).Gas5Event = -101
            GasEvents(f_index).Gas6Event = -101
            mEventCount = mEventCount + 1
        End If
        ' A GasNo outside 0 to 5 still gets a row, but no slot is written.
        Select Case GasNo
            Case 0
                GasEvents(f_index).Gas1Event = EventNo
            Case 1
                GasEvents(f_index).Gas2Event = EventNo
            Case 2
                GasEvents(f_index).Gas3Event = EventNo
            Case 3
                GasEvents(f_index).Gas4Event = EventNo
            Case 4
                GasEvents(f_index).Gas5Event = EventNo
            Case 5
                GasEvents(f_index).Gas6Event = EventNo
        End Select
        ' On a reused row, BaseDate and CommonData are overwritten by the latest event.
        GasEvents(f_index).Dates = Dates
        GasEvents(f_index).BaseDate = BaseDate
        GasEvents(f_index).CommonData = CommonDat
        AddEvents = f_index
    End Function

End Class
