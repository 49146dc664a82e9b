Imports System.Data.OleDb
Imports DockingE2.General


Partial Public Class GX2009
  Inherits BaseDevice

#Region " PRIVATE TYPE * MEMBERS "

  ' Members variables supporting properties.

#End Region

#Region " SYSTEM * ROUTINES "

  ''' <summary>
  ''' Resets GasBase and every GasLists slot before a new log is built. Slots that ch2port maps to a
  ''' port take their settings from the device reads. Slots mapped to -1 are filled with -101 and
  ''' marked disabled. The event counters are also zeroed so that AddEvents and InsertInterval start
  ''' from an empty event list.
  ''' </summary>
  Friend Overrides Sub setHeaderBuffer()
    Dim q As Integer
    Dim channel As Integer

    ' Gas-Base-Info
    GasBase.LogNo = -1                            ' Log-No
    GasBase.Names = ""                            ' Name
    GasBase.Dates = Now                           ' Date
    GasBase.Last = Now                            ' Last
    GasBase.SerialNo = SerialNumber.Read          ' SerialNo
    GasBase.StationID = Station                   ' StationID
    GasBase.UserID = User                         ' UserID
    GasBase.FolderID = ""                         ' FolderID
    GasBase.Interval = IntervalTrendCycle.Read    ' Interval, in seconds
    GasBase.Sampling = 0                          ' Sampling, 1=Pump on
    GasBase.BarHole = False                       ' True=BarHole
    GasBase.Dcount = 0                            ' number of samples
    GasBase.LunchBreak = 0
    GasBase.LEL_lo = 0
    GasBase.LEL_hi = 0
    GasBase.ppm_lo = 0
    GasBase.ppm_hi = 0
    GasBase.vol_lo = 0
    GasBase.vol_hi = 0

    ' GasBase.Gas1-6
    For q = 0 To GasLists.Length - 1
      ' Gas-List-Config
      With GasLists(q)
        ' ch2port returns -1 when the slot has no port, and that case picks the disabled branch
        ' below.
        channel = ch2port(CShort(q))
        If channel <> -1 Then
          '
          .Names = Name.Read.Data(channel)
          .FullScale = FullScale.Read.Data(channel)
          .Digit = Digit.Read.Data(channel)
          .Points = Point.Read.Point(channel)
          .Units = g_ClsOther.CodeUnitStr(Unit.Read.Data(channel))
          .Warning = FirstAlarm.Read.SensorValue(channel)
          .Alarm = SecondAlarm.Read.SensorValue(channel)
          .Stel = STELAlarm.Read.SensorValue(channel)
          .Twa = TWAAlarm.Read.SensorValue(channel)

          ' Only port 0 reads a Ratio here. Other enabled slots keep whatever Ratio they already
          ' held.
          If channel = 0 Then
            .Ratio = Ratio.Read.Data(channel)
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
        ' Gas-List-Result
        .Avr = -101                                   ' Average
        ' Max, Avr and Min start at -101, and both dates start at 1900. These values reach
        ' Log_Head unchanged if nothing fills them before InsertInterval.
        .Max = -101                                   ' Maximum
        .Min = -101                                   ' Minimum
        .MaxDate = #1/1/1900#                         ' Date-Max
        .MinDate = #1/1/1900#                         ' Date-Min
        ' GX5000 Extra
        .IR_Hi_Chg = -101                             ' IR-Hi-Charge
        .IR_Hi_FullScale = -101                       ' IR-Hi-Full Scale
        .IR_Hi_Point = -101                           ' IR-Hi-Point
        .IR_Hi_Unit = ""                              ' IR-Hi-Unit
      End With
      ' Clears the per-slot time counter for every slot, enabled or not.
      TimeCount(q) = Nothing
    Next q

    ' Gas-Event
    cntEvent = 0

    ' Support-System-Date
    curDate = #1/1/1900#
    ' Support-Unit-Event
    mUnitEventCount = 0
    ' Zeroing mEventCount hides the older GasEvents rows, because AddEvents and InsertInterval
    ' only loop up to mEventCount. The array entries themselves are not cleared.
    mEventCount = 0

  End Sub

  ''' <summary>
  ''' Stores a bump-test result in row 0 of GasDataHist. The row is indexed by the port that ch2port
  ''' returns, not by gasNo. Nothing is stored when the gas has no port.
  ''' </summary>
  Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal before_concentration As Single, ByVal judge As Single)

      Dim channel As Integer = ch2port(gasNo)

      If channel <> -1 Then
          GasDataHist(channel, 0).After = after_result
          GasDataHist(channel, 0).Before = before_concentration
          ' CInt rounds the Single judge to the nearest integer, and halves go to even, so 2.5
          ' gives 2 and 3.5 gives 4.
          GasDataHist(channel, 0).BumpJudge = CInt(judge)
      End If
  End Sub

  ''' <summary>
  ''' Rebuilds the history buffer as a single entry at index 0 stamped with dates. Each sensor slot
  ''' gets the device settings of its port, or -101 and empty strings when it has no port. Any
  ''' exception is logged and swallowed, so the caller gets no sign of failure.
  ''' </summary>
  Friend Overrides Sub setHistBuffer(ByVal dates As Date)
      Try
          Dim i As Short
          Dim channel As Integer

          Call ClearHistBuffer()
          ' Tambah ke-index-0,
          ' bawaan instrumen
          mDates(0) = dates
          ' mCount is 1 because only index 0 is filled.
          mCount = 1
          '
          ' Setiap SensorPort
          For i = 0 To m_SensorDataCount - 1

              channel = ch2port(i)

              If channel <> -1 Then

                  ' Read
                  With GasDataHist(i, 0)
                      .GasName = Name.Read.Data(channel)
                      .FullScale = FullScale.Read.Data(channel)
                      ' As in setHeaderBuffer, Ratio is read only for port 0. For other ports it
                      ' keeps the value it already had.
                      If channel = 0 Then
                          .Ratio = Ratio.Read.Data(channel)
                      End If
                      .Digit = Digit.Read.Data(channel)
                      .point = Point.Read.Point(channel)
                      .unit = g_ClsOther.CodeUnitStr(Unit.Read.Data(channel))

                  End With
              Else
                  ' Reset
                  GasDataHist(i, 0).GasName = ""
                  GasDataHist(i, 0).FullScale = -101
                  GasDataHist(i, 0).Ratio = -101
                  GasDataHist(i, 0).Digit = -101
                  GasDataHist(i, 0).point = -101
                  GasDataHist(i, 0).unit = ""
              End If
              ' Sekarang reset kembali datanya
              GasDataHist(i, 0).LunchBreak = 0    ' Lunchbreak
              ' GX5000 Extra
              GasDataHist(i, 0).IR_Hi_Chg = -101          ' IR-Hi-Charge
              GasDataHist(i, 0).IR_Hi_FullScale = -101    ' IR-Hi-Full Scale
              GasDataHist(i, 0).IR_Hi_Point = -101        ' IR-Hi-Point
              GasDataHist(i, 0).IR_Hi_Unit = ""           ' IR-Hi-Unit
          Next
      Catch ex As Exception
          ' The message and stack trace go to the release log, and execution continues after End
          ' Try.
          g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      End Try
  End Sub

  ''' <summary>
  ''' Merges events that share a timestamp into one row that has a column for each of the six gases.
  ''' It searches for the first row with the same Dates whose column for this gas still holds -101,
  ''' the empty marker. If there is none, it appends a new row with all six columns set to -101. For
  ''' example, gas 0 and gas 1 events at 10:00 share row 0, but a second gas 0 event at 10:00 opens
  ''' row 1. A GasNo outside 0 to 5 searches nothing and appends a row with no gas column set.
  ''' </summary>
  Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As DateTime, ByVal EventNo As Long, ByVal BaseDate As DateTime, ByVal CommonDat As String) As Integer
    Dim indexEvent As Integer = -1
    Dim i As Integer

    ' Cari terlebih dahulu, apakah ini cocok dengan
    ' Tanggal dan Tipe Gas-nya...

    Select Case GasNo
      Case 0
        For i = 0 To mEventCount - 1
          If GasEvents(i).Dates = Dates Then ' Tanggal Sama?
            If GasEvents(i).Gas1Event = -101 Then
              indexEvent = i
              Exit For
            End If
          End If
        Next

      Case 1
        For i = 0 To mEventCount - 1
          If GasEvents(i).Dates = Dates Then ' Tanggal Sama?
            If GasEvents(i).Gas2Event = -101 Then
              indexEvent = i
              Exit For
            End If
          End If
        Next

      Case 2
        For i = 0 To mEventCount - 1
          If GasEvents(i).Dates = Dates Then ' Tanggal Sama?
            If GasEvents(i).Gas3Event = -101 Then
              indexEvent = i
              Exit For
            End If
          End If
        Next

      Case 3
        For i = 0 To mEventCount - 1
          If GasEvents(i).Dates = Dates Then ' Tanggal Sama?
            If GasEvents(i).Gas4Event = -101 Then
              indexEvent = i
              Exit For
            End If
          End If
        Next

      Case 4
        For i = 0 To mEventCount - 1
          If GasEvents(i).Dates = Dates Then ' Tanggal Sama?
            If GasEvents(i).Gas5Event = -101 Then
              indexEvent = i
              Exit For
            End If
          End If
        Next

      Case 5
        For i = 0 To mEventCount - 1
          If GasEvents(i).Dates = Dates Then ' Tanggal Sama?
            If GasEvents(i).Gas6Event = -101 Then
              indexEvent = i
              Exit For
            End If
          End If
        Next

    End Select

    ' Jika tidak ditemukan, berarti harus ditambah Event-nya
    If indexEvent < 0 Then
      ' The new row goes at the current end of the list, and mEventCount then grows by one.
      indexEvent = mEventCount
      GasEvents(indexEvent).Gas1Event = -101
      GasEvents(indexEvent).Gas2Event = -101
      GasEvents(indexEvent).Gas3Event = -101
      GasEvents(indexEvent).Gas4Event = -101
      GasEvents(indexEvent).Gas5Event = -101
      GasEvents(indexEvent).Gas6Event = -101
      mEventCount += 1
    End If

    ' Masing-masing Gas-Event, indexEvent-nya...
    Select Case GasNo
      ' CInt throws an OverflowException if EventNo lies outside the Integer range.
      Case 0 : GasEvents(indexEvent).Gas1Event = CInt(EventNo)
      Case 1 : GasEvents(indexEvent).Gas2Event = CInt(EventNo)
      Case 2 : GasEvents(indexEvent).Gas3Event = CInt(EventNo)
      Case 3 : GasEvents(indexEvent).Gas4Event = CInt(EventNo)
      Case 4 : GasEvents(indexEvent).Gas5Event = CInt(EventNo)
      Case 5 : GasEvents(indexEvent).Gas6Event = CInt(EventNo)
    End Select

    ' Masing-masing HeadEvent, dengan Tanggal, CommonData
    With GasEvents(indexEvent)
      ' These fields are overwritten on every merge, so the row keeps the BaseDate and CommonData
      ' of the latest call.
      .Dates = Dates
      .BaseDate = BaseDate
      .CommonData = CommonDat
    End With
    Return indexEvent

  End Function
  ''' <summary>
  ''' Writes one Log_Head row and one Interval_Event row for each collected event. Nothing is
  ''' written when Sampling is 1 and BarHole is False, or when CheckDuplicate does not return a
  ''' negative value. The header's Dcount combines the size of the data file with the event counts.
  ''' Each event row links back to the header through RelNo.
  ''' </summary>
  Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
    Dim fnm As String
    Dim ff As Integer
    Dim LogNo, LogEve As Long

    Dim sQuery As String
    Dim BarHole, DupHole As Boolean

    Dim oID As Object
    Dim sqlStr As String

    Dim q1 As Integer

    ' Barhole?
    If GasBase.Sampling = 1 And Not GasBase.BarHole Then ' 1=Pump-on
    Else

      ' Cek Duplikasi...
      If CheckDuplicate(logOleDB, mdlCalibrationStation.HeaderTypeEnums.enumHeadInterval) < 0 Then

        ' Hitung dulu event unitnya saja
        mUnitEventCount = 0
        ' Counts the rows that count as unit events, which Dcount leaves out. A row qualifies when
        ' Gas1 holds -173, -174, -175 or -137, or when any of Gas2 to Gas6 holds -137, and no
        ' column from Gas2 to Gas6 holds any other value below -101. For example, Gas1=-173 with
        ' all others at -101 counts, but Gas1=-173 with Gas3=-150 does not.
        For q1 = 0 To mEventCount - 1

          BarHole = False
          DupHole = False

          ' Support-System-Log-Interval
          Select Case GasEvents(q1).Gas1Event
            Case -173 : BarHole = True  ' Sensor-Span-High
            Case -174 : BarHole = True  ' Sensor-Span-Low
            Case -175 : BarHole = True  ' Sensor-Zero-High
            Case -137 : BarHole = True  ' Sensor-Zero-Low
          End Select
          Select Case GasEvents(q1).Gas2Event
            Case -137 : BarHole = True  ' Sensor-Zero-Low
            ' -137 is matched by the earlier case, so this case catches every other code below
            ' -101.
            Case < -101 : DupHole = True
          End Select
          Select Case GasEvents(q1).Gas3Event
            Case -137 : BarHole = True  ' Sensor-Zero-Low
            Case < -101 : DupHole = True
          End Select
          Select Case GasEvents(q1).Gas4Event
            Case -137 : BarHole = True  ' Sensor-Zero-Low
            Case < -101 : DupHole = True
          End Select
          Select Case GasEvents(q1).Gas5Event
            Case -137 : BarHole = True  ' Sensor-Zero-Low
            Case < -101 : DupHole = True
          End Select
          Select Case GasEvents(q1).Gas6Event
            Case -137 : BarHole = True  ' Sensor-Zero-Low
            Case < -101 : DupHole = True
          End Select

          ' Support-System-Log-Interval
          If BarHole = True And DupHole = False Then
            ' Support-System-Unit-Event
            mUnitEventCount += 1
          End If

        Next

        ' Sekarang mengolah Log_Head
        If GasBase.Names <> "" Then
          ' This path must match the folder that GetHeader creates from the serial number and
          ' month/year. FileOpen throws if the .Dat file does not exist.
          fnm = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
          ff = FreeFile()
          FileOpen(ff, fnm, OpenMode.Binary, OpenAccess.Read)
          ' Each sample in the file takes 32 bytes. For example, a 3200-byte file with 5 events
          ' and 1 unit event gives 100 + 5 - 1 = 104.
          GasBase.Dcount = (LOF(ff) / 32) + mEventCount - mUnitEventCount
          FileClose(ff)
        Else
          GasBase.Dcount = mEventCount - mUnitEventCount
        End If

        '
        ' Masukan ke Log_Head
        '
        sQuery = "SELECT MAX(SEQNO)+1"
        sQuery = sQuery & " FROM Log_Head"
        ' MAX(SEQNO)+1 gives the next header number. DBNull is returned when the table is empty,
        ' and numbering then starts at 1.
        oID = logOleDB.SelectSqlScalar(sQuery)
        If oID Is DBNull.Value Then ' For empty-table
          LogNo = 1
        Else
          LogNo = CLng(oID)
        End If

        ' The column list names four gas groups of 21 columns each. The loop below must therefore
        ' emit exactly four groups, which means SensorCount must be 4.
        sqlStr = _
        "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi," & _
        "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit," & _
        "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio," & _
        "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit," & _
        "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit," & _
        "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio," & _
        "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit," & _
        "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit," & _
        "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio," & _
        "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit," & _
        "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit," & _
        "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio," & _
        "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit" & _
        ") Values ("


        sqlStr += LogNo & ","
        ' Single quotes are doubled for the SQL literal, and an empty name is stored as a single
        ' space.
        sqlStr += "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
        ' Dates are written as #...# literals in LocaleDateFormat.
        sqlStr += "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
        sqlStr += "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
        sqlStr += "'" & g_ClsOther.ChkNullsQuotes((GasBase.UserID), SQLNull.chkString16) & "',"
        sqlStr += "'" & g_ClsOther.ChkNullsQuotes((GasBase.StationID), SQLNull.chkString16) & "',"
        sqlStr += "'" & (g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, SQLNull.chkString20)) & "',"
        'logHead.Types
        If GasBase.Sampling = 0 Then ' 0=Diffusion
          ' Because of the early exit, Sampling 1 reaches this point only when BarHole is True,
          ' and it is stored as the barhole type.
          sqlStr += CStr(HeaderTypeEnums.enumHeadInterval) & ","
        Else
          sqlStr += CStr(HeaderTypeEnums.enumHeadBarhole) & ","                     ' gx-2009
        End If

        sqlStr += "'" & Model & "',"             'logHead.Model

        sqlStr += RomNumber.Read & ","           'logHead.RomNum
        sqlStr += GasBase.Interval & ","
        sqlStr += GasBase.Sampling & ","
        sqlStr += "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
        sqlStr += GasBase.Dcount & ","
        sqlStr += GasBase.LunchBreak & ","         'logHead.LunchBreak
        sqlStr += GasBase.LEL_lo & ","
        sqlStr += GasBase.LEL_hi & ","
        sqlStr += GasBase.ppm_lo & ","
        sqlStr += GasBase.ppm_hi & ","
        sqlStr += GasBase.vol_lo & ","
        sqlStr += GasBase.vol_hi & ","

        For q1 = 0 To SensorCount - 1
          ' FullScale, Digit, Max, Avr, Min and the four alarm levels are written inside quotes,
          ' while Points, Ratio and the IR-Hi numbers are not.
          sqlStr += "'" & IIf(Len(GasLists(q1).Names) > 0, Replace(GasLists(q1).Names, "'", "''"), " ") & "','"
          sqlStr += GasLists(q1).FullScale & "','"
          sqlStr += GasLists(q1).Digit & "',"
          ' Enabled is written as the literal text True or False.
          sqlStr += IIf(GasLists(q1).Enabled, CStr(True), CStr(False)) & ","
          sqlStr += GasLists(q1).Points & ",'"
          sqlStr += IIf(Len(GasLists(q1).Units) > 0, Replace(GasLists(q1).Units, "'", "''"), " ") & "','"
          sqlStr += GasLists(q1).Max & "','"
          sqlStr += GasLists(q1).Avr & "','"
          sqlStr += GasLists(q1).Min & "',"
          sqlStr += "#" & Format(GasLists(q1).MaxDate, LocaleDateFormat) & "#,"
          sqlStr += "#" & Format(GasLists(q1).MinDate, LocaleDateFormat) & "#,'"
          sqlStr += GasLists(q1).Warning & "','"
          sqlStr += GasLists(q1).Alarm & "','"
          sqlStr += GasLists(q1).Stel & "','"
          sqlStr += GasLists(q1).Twa & "',"
          sqlStr += GasLists(q1).Ratio & "," 'lists.Ratio

          sqlStr += GasLists(q1).IR_Hi_FullScale & "," ' logList.IR_Hi_FullScale
          sqlStr += GasLists(q1).IR_Hi_Chg & "," ' logList.IR_Hi_Charge
          sqlStr += GasLists(q1).IR_Hi_Point & ",'" ' logList.IR_Hi_Point
          sqlStr += Replace(GasLists(q1).IR_Hi_Unit, "'", "''") & "'" ' logList.IR_Hi_Unit

          ' The last gas group closes the value list with ");". Every other group ends with a
          ' comma.
          sqlStr &= IIf(q1 = SensorCount - 1, ");", ",")
        Next q1
        logOleDB.ExecuteSql(sqlStr)

        '
        ' End-insert:Log_Head
        '

        '
        ' Sekarang memasukkan Event-nya...
        '
        sQuery = "SELECT MAX(SEQNO)+1"
        ' Event sequence numbers are counted separately from Log_Head, again starting at 1 when
        ' the table is empty.
        sQuery = sQuery & " FROM INTERVAL_EVENT"
        oID = logOleDB.SelectSqlScalar(sQuery)
        If oID Is DBNull.Value Then ' For empty-table
          LogEve = 1
        Else
          LogEve = CLng(oID)
        End If

        ' Each event row is inserted on its own, and LogEve grows by one per row. RelNo carries
        ' the LogNo of the header inserted above.
        For q1 = 0 To mEventCount - 1

          sqlStr = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
          sqlStr += "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
          sqlStr += LogEve & ","
          sqlStr += LogNo & ","
          sqlStr += "#" & Format(GasEvents(q1).Dates, LocaleDateFormat) & "#,"
          sqlStr += "#" & Format(GasEvents(q1).BaseDate, LocaleDateFormat) & "#,"
          sqlStr += GasEvents(q1).Gas1Event & ","
          sqlStr += GasEvents(q1).Gas2Event & ","
          sqlStr += GasEvents(q1).Gas3Event & ","
          sqlStr += GasEvents(q1).Gas4Event & ","
          sqlStr += GasEvents(q1).Gas5Event & ","
          sqlStr += GasEvents(q1).Gas6Event & ","
          ' CommonData has its single quotes doubled. Unlike the name fields, an empty value stays
          ' empty.
          sqlStr += "'" & Replace(GasEvents(q1).CommonData, "'", "''") & "');"
          logOleDB.ExecuteSql(sqlStr)
          LogEve += 1
        Next q1
      End If
    End If
  End Sub

#End Region

End Class
