' Builds the in-memory header, per-gas settings and event buffers for one interval log, then
' writes them to the log database as one Log_Head row and its Interval_Event rows. Channel indexes
' go through ch2port to find a device port, and a result of -1 marks a channel with no sensor,
' which gets EnumControllerValue.Start and empty-string placeholders. setHeaderBuffer must run
' before events are collected, because it resets mEventCount and the other counters that AddEvents
' and InsertInterval rely on. AddEvents fills GasEvents, and InsertInterval reads GasBase,
' GasLists and GasEvents to build its SQL.
Option Strict Off
Option Explicit On

Imports System.Threading.Thread
Imports DockingE2.General
Imports BaseCommunication
Imports System.Math
Partial Public Class GX2012
	Inherits BaseDevice

#Region "File Path Initial"
#End Region
#Region "Declare Vaiables"

    ''' <summary>Intervene header data in buffer</summary>
    Friend Overrides Sub setHeaderBuffer()
        ' Resets the header to a fresh interval log: LogNo -1 and an empty Names and FolderID,
        ' start and last times set to now, and serial number and interval read from the device.
        With GasBase
            .LogNo = -1
            .Names = ""
            .Dates = Now
            .Last = Now
            .SerialNo = SerialNumber.Read
            .StationID = Station
            .UserID = User
            .FolderID = ""
            .Interval = IntervalTrendCycle.Read
            .Sampling = enumStnSampling.GM_Interval
            .BarHole = False
            .Dcount = 0
            .LunchBreak = 0
            .LEL_lo = 0
            .LEL_hi = 0
            .ppm_lo = 0
            .ppm_hi = 0
            .vol_lo = 0
            .vol_hi = 0
            ' Each GasLists entry is matched to a device port, and configured ports copy their
            ' settings from the device readings.
            For i As Integer = 0 To GasLists.Length - 1
                With GasLists(i)
                    Dim port_num As Integer = ch2port(i)
                    ' A port of -1 means the channel has no sensor, so the Else branch stores
                    ' placeholders and marks the channel disabled.
                    If port_num <> -1 Then
                        .Names = Name.Read.Data(port_num)
                        .FullScale = FullScale.Read.Data(port_num)
                        .Digit = Digit.Read.Data(port_num)
                        .Points = Point.Read.Point(port_num)
                        .Units = g_ClsOther.CodeUnitStr(Unit.Read.Data(port_num))
                        .Warning = FirstAlarm.Read.SensorValue(port_num)
                        .Alarm = SecondAlarm.Read.SensorValue(port_num)
                        .Stel = STELAlarm.Read.SensorValue(port_num)
                        .Twa = TWAAlarm.Read.SensorValue(port_num)
                        ' Ratio is read only for port 0, and on other configured ports this branch
                        ' leaves the existing Ratio value unchanged.
                        If port_num = 0 Then .Ratio = Ratio.Read.Data(port_num)
                        .Enabled = True
                    Else
                        ' Unconfigured channels get empty strings and EnumControllerValue.Start,
                        ' and Enabled False, which InsertInterval writes out as False.
                        .Names = ""
                        .FullScale = EnumControllerValue.Start
                        .Digit = EnumControllerValue.Start
                        .Points = EnumControllerValue.Start
                        .Units = ""
                        .Warning = EnumControllerValue.Start
                        .Alarm = EnumControllerValue.Start
                        .Stel = EnumControllerValue.Start
                        .Twa = EnumControllerValue.Start
                        .Ratio = EnumControllerValue.Start
                        .Enabled = False
                    End If
                    ' Statistics and IR-high fields are reset for every channel, configured or
                    ' not, and #1/1/1900# serves as the "no date yet" value.
                    .Avr = EnumControllerValue.Start
                    .Max = EnumControllerValue.Start
                    .Min = EnumControllerValue.Start
                    .MaxDate = #1/1/1900#
                    .MinDate = #1/1/1900#
                    .IR_Hi_Chg = EnumControllerValue.Start
                    .IR_Hi_FullScale = EnumControllerValue.Start
                    .IR_Hi_Point = EnumControllerValue.Start
                    .IR_Hi_Unit = ""

                    ' The per-channel minute counter restarts at zero for the new log.
                    TimeCount(i) = 0 'clear to 'minute

                End With
            Next i
            ' Clearing mEventCount lets the next AddEvents call start filling GasEvents from index
            ' 0, and clearing mUnitEventCount lets InsertInterval recount it.
            cntEvent = 0
            curDate = #1/1/1900#
            mUnitEventCount = 0
            mEventCount = 0
        End With
    End Sub
    ''' <summary>
    ''' Stores bump-test results (after, before and judgement) in row 0 of GasDataHist for the
    ''' sensor's port, and does nothing for a channel without a port.
    ''' </summary>
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)
        Dim port_num As Integer = ch2port(gasNo)
        ' The first GasDataHist index here is the port number, not the channel number passed in.
        If port_num <> -1 Then
            With GasDataHist(port_num, 0)
                .After = after_result
                .Before = defore_concentration
                .BumpJudge = judge
            End With
        End If
    End Sub
    ''' <summary>
    ''' Starts a fresh history buffer holding one timestamp and one row of per-sensor settings read
    ''' from the device.
    ''' </summary>
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)
        Try
            ' The buffer is cleared first so no entries from an earlier history survive, and then
            ' exactly one date slot is used, so mCount becomes 1.
            ClearHistBuffer()
            mDates(0) = dates
            mCount = 1
            ' Unlike setBumpBuffer, this loop indexes GasDataHist by channel number i and uses the
            ' port only to read device values.
            For i As Short = 0 To m_SensorDataCount - 1
                Dim port_num As Integer = ch2port(i)
                If port_num <> -1 Then
                    With GasDataHist(i, 0)
                        .GasName = Name.Read.Data(port_num)
                        .FullScale = FullScale.Read.Data(port_num)
                        ' As in the header, Ratio comes from the device only for port 0.
                        If port_num = 0 Then .Ratio = Ratio.Read.Data(port_num)
                        .Digit = Digit.Read.Data(port_num)
                        .point = Point.Read.Point(port_num)
                        .unit = g_ClsOther.CodeUnitStr(Unit.Read.Data(port_num))
                    End With
                Else
                    ' Channels without a port get blank names and units and
                    ' EnumControllerValue.Start for their numeric settings.
                    GasDataHist(i, 0).GasName = ""
                    GasDataHist(i, 0).FullScale = EnumControllerValue.Start
                    GasDataHist(i, 0).Ratio = EnumControllerValue.Start
                    GasDataHist(i, 0).Digit = EnumControllerValue.Start
                    GasDataHist(i, 0).point = EnumControllerValue.Start
                    GasDataHist(i, 0).unit = ""
                End If
                ' LunchBreak and the IR-high fields are reset for every channel whatever its port
                ' mapping.
                GasDataHist(i, 0).LunchBreak = 0
                GasDataHist(i, 0).IR_Hi_Chg = EnumControllerValue.Start
                GasDataHist(i, 0).IR_Hi_FullScale = EnumControllerValue.Start
                GasDataHist(i, 0).IR_Hi_Point = EnumControllerValue.Start
                GasDataHist(i, 0).IR_Hi_Unit = ""
            Next i
        Catch ex As Exception
            ' Errors are only logged, not rethrown, so a caller can go on with a partly filled
            ' buffer.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub


#End Region
#Region "Create Methods"
	''' <summary>
	''' Add event to mEvent()
    ''' </summary>
    ''' <remarks>Call by Threshold,Record</remarks>
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date, ByVal CommonDat As String) As Integer
        'Declare Variables
        Dim i As Integer
        ' Records an event code for one gas at one timestamp and returns the GasEvents index used.
        ' Events of different gases at the same time share a row: a row matches when its Dates
        ' equals Dates and that gas's slot is still EnumControllerValue.Start. For example, gas 0
        ' at 10:00 creates row 0, then gas 2 at 10:00 reuses row 0, and another gas 0 event at
        ' 10:00 appends row 1.
        Dim IsFind As Integer = -1
        'Add Events
        Select Case GasNo
            ' Each case scans only the rows already in use (0 to mEventCount-1) and stops at the
            ' first free slot for that gas. A GasNo outside 0 to 5 matches no case, so the search
            ' is skipped.
            Case 0 'gas1
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas1Event = EnumControllerValue.Start Then
                            IsFind = i
                            Exit For
                        End If
                    End If
                Next i
            Case 1 'gas2
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas2Event = EnumControllerValue.Start Then
                            IsFind = i
                            Exit For
                        End If
                    End If
                Next i
            Case 2 'gas3
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas3Event = EnumControllerValue.Start Then
                            IsFind = i
                            Exit For
                        End If
                    End If
                Next i
            Case 3 'gas4
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas4Event = EnumControllerValue.Start Then
                            IsFind = i
                            Exit For
                        End If
                    End If
                Next i
            Case 4 'gas5
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas5Event = EnumControllerValue.Start Then
                            IsFind = i
                            Exit For
                        End If
                    End If
                Next i
            Case 5 'gas6
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas6Event = EnumControllerValue.Start Then
                            IsFind = i
                            Exit For
                        End If
                    End If
                Next i
        End Select

        ' When no row matches, a new row is appended at mEventCount with all six gas slots set to
        ' the empty marker, so slots for gases without an event stay recognisable.
        If IsFind < 0 Then
            IsFind = mEventCount
            GasEvents(IsFind).Gas1Event = EnumControllerValue.Start
            GasEvents(IsFind).Gas2Event = EnumControllerValue.Start
            GasEvents(IsFind).Gas3Event = EnumControllerValue.Start
            GasEvents(IsFind).Gas4Event = EnumControllerValue.Start
            GasEvents(IsFind).Gas5Event = EnumControllerValue.Start
            GasEvents(IsFind).Gas6Event = EnumControllerValue.Start
            mEventCount = mEventCount + 1
        End If

        ' Only the slot of the requested gas is overwritten. With a GasNo outside 0 to 5, the new
        ' row keeps all slots empty but still gets the date and data below.
        Select Case GasNo
            Case 0
                GasEvents(IsFind).Gas1Event = EventNo
            Case 1
                GasEvents(IsFind).Gas2Event = EventNo
            Case 2
                GasEvents(IsFind).Gas3Event = EventNo
            Case 3
                GasEvents(IsFind).Gas4Event = EventNo
            Case 4
                GasEvents(IsFind).Gas5Event = EventNo
            Case 5
                GasEvents(IsFind).Gas6Event = EventNo
        End Select
        ' Dates, BaseDate and CommonData are written on every call, so a reused row takes the
        ' BaseDate and CommonData of the latest event added to it.
        GasEvents(IsFind).Dates = Dates
        GasEvents(IsFind).BaseDate = BaseDate
        GasEvents(IsFind).CommonData = CommonDat

        ' Callers get the row index, whether the row was reused or newly appended.
        AddEvents = IsFind
    End Function

    '****************************************************************************************
    ' Filename  : GX2012.InsertInterval()
    ' Create    : 17/10/2008
    '****************************************************************************************
    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
        ' Writes the buffered header and events to the database, but only when the header was not
        ' skipped by the sampling check and CheckDuplicate returns a negative value. X is reused
        ' first for the event count, then for the sensor columns, then for the event inserts.
        Dim X As Integer
        'use to load interval list data from .DAT
        If GasBase.Sampling = 1 And GasBase.BarHole = False Then
        Else
            ' Everything below, including both SEQNO lookups and all inserts, is skipped unless
            ' CheckDuplicate gives a negative result for an interval header.
            If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) < 0 Then
                'write log all event event
                'step first count all event
                mUnitEventCount = 0
                ' Counts event rows that have an alarm code and no other code below -101. Gas 1
                ' accepts -173, -174, -175 or -137 as alarm codes, and gases 2 to 6 accept only
                ' -137.
                For X = 0 To mEventCount - 1
                    Dim isAlarm As Boolean = False
                    Dim isNoneAlarm As Boolean = False
                    ' Gas 1 has no "below -101" branch, so its codes never set isNoneAlarm.
                    Select Case GasEvents(X).Gas1Event
                        Case -173
                            isAlarm = True
                        Case -174, -175
                            isAlarm = True
                        Case -137
                            isAlarm = True
                    End Select
                    ' For gases 2 to 6, -137 is tested first, so it counts as an alarm; any other
                    ' value below -101 marks the row as not counted.
                    Select Case GasEvents(X).Gas2Event
                        Case -137
                            isAlarm = True
                        Case Is < -101
                            isNoneAlarm = True
                    End Select
                    Select Case GasEvents(X).Gas3Event
                        Case -137
                            isAlarm = True
                        Case Is < -101
                            isNoneAlarm = True
                    End Select
                    Select Case GasEvents(X).Gas4Event
                        Case -137
                            isAlarm = True
                        Case Is < -101
                            isNoneAlarm = True
                    End Select
                    Select Case GasEvents(X).Gas5Event
                        Case -137
                            isAlarm = True
                        Case Is < -101
                            isNoneAlarm = True
                    End Select
                    Select Case GasEvents(X).Gas6Event
                        Case -137
                            isAlarm = True
                        Case Is < -101
                            isNoneAlarm = True
                    End Select
                    ' A row counts only if at least one alarm code is present and no gas holds
                    ' another code below -101. For example, Gas1Event -173 with Gas2Event -150 is
                    ' not counted.
                    If isAlarm And (Not isNoneAlarm) Then
                        mUnitEventCount = mUnitEventCount + 1
                    End If
                Next

                Dim fn As String = ""
                ' With a named log, the trend .Dat file under the data location's "_Trend" folder,
                ' then serial number and then folder, supplies extra records for Dcount.
                If GasBase.Names <> "" Then
                    fn = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                    Dim Fnum As Integer = FreeFile()
                    FileOpen(Fnum, fn, OpenMode.Binary, OpenAccess.Read)
                    ' The file length is divided by 32 and the event rows are added, minus the
                    ' counted alarm rows. For example, a 640-byte file with 5 event rows, 2 of
                    ' them counted, gives 20 + 5 - 2 = 23.
                    GasBase.Dcount = LOF(Fnum) / 32 + mEventCount - mUnitEventCount
                    FileClose(Fnum)
                Else
                    ' Without a name, no file is read and Dcount is just the event rows minus the
                    ' counted alarm rows.
                    GasBase.Dcount = mEventCount - mUnitEventCount
                End If

                ' The next header number is the highest existing SEQNO plus one.
                Dim tmpStr As String = "SELECT MAX(SEQNO)+1"
                tmpStr &= " FROM Log_Head"
                Dim objTmp As Object = logOleDB.SelectSqlScalar(tmpStr)
                Dim LogNo As Long
                ' MAX over an empty table returns DBNull, so the first header gets number 1.
                If objTmp Is DBNull.Value Then
                    LogNo = 1
                Else
                    LogNo = CLng(objTmp)
                End If
                ' The column list names Gas1 to Gas5 in groups of 20 fields each. The values loop
                ' below must add them in exactly this order, one group per sensor.
                Dim sqlLogHead As String = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
                sqlLogHead &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
                sqlLogHead &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
                sqlLogHead &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                sqlLogHead &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
                sqlLogHead &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
                sqlLogHead &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                sqlLogHead &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
                sqlLogHead &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
                sqlLogHead &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
                sqlLogHead &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
                sqlLogHead &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
                sqlLogHead &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
                sqlLogHead &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
                sqlLogHead &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
                sqlLogHead &= "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
                sqlLogHead &= ") Values ("
                sqlLogHead &= LogNo & ","
                ' Single quotes are doubled so names stay valid inside SQL string literals, and an
                ' empty name is stored as a single space.
                sqlLogHead &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
                ' Dates are written as #...# literals formatted with LocaleDateFormat.
                sqlLogHead &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
                sqlLogHead &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
                sqlLogHead &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
                sqlLogHead &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
                sqlLogHead &= "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
                ' The Types column stores the interval header type when sampling is GM_Interval,
                ' and the bar-hole header type otherwise.
                If GasBase.Sampling = enumStnSampling.GM_Interval Then
                    sqlLogHead &= CStr(HeaderTypeEnums.enumHeadInterval) & ","
                Else
                    sqlLogHead &= CStr(HeaderTypeEnums.enumHeadBarhole) & ","
                End If
                ' The Model text depends on m_Customize: 1 gives "Gas Tracer", and any other value
                ' gives "GX-2012".
                If m_Customize.Read = 1 Then
                    sqlLogHead &= "'Gas Tracer',"
                Else
                    sqlLogHead &= "'GX-2012',"
                End If
                sqlLogHead &= RomNumber.Read & ","
                sqlLogHead &= GasBase.Interval & ","
                sqlLogHead &= GasBase.Sampling & ","
                sqlLogHead &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
                sqlLogHead &= GasBase.Dcount & ","
                sqlLogHead &= GasBase.LunchBreak & ","
                sqlLogHead &= GasBase.LEL_lo & ","
                sqlLogHead &= GasBase.LEL_hi & ","
                sqlLogHead &= GasBase.ppm_lo & ","
                sqlLogHead &= GasBase.ppm_hi & ","
                sqlLogHead &= GasBase.vol_lo & ","
                sqlLogHead &= GasBase.vol_hi & ","
                ' One group of values is added per sensor in the same order as its column group.
                ' Most numeric settings are quoted as text, while Enabled, Points, Ratio and the
                ' IR-high numbers are left unquoted.
                For X = 0 To SensorCount - 1
                    sqlLogHead &= "'" & IIf(Len(GasLists(X).Names) > 0, Replace(GasLists(X).Names, "'", "''"), " ") & "',"
                    sqlLogHead &= "'" & GasLists(X).FullScale & "',"
                    sqlLogHead &= "'" & GasLists(X).Digit & "',"
                    sqlLogHead &= IIf(GasLists(X).Enabled, "True", "False") & ","
                    sqlLogHead &= GasLists(X).Points & ","
                    sqlLogHead &= "'" & IIf(Len(GasLists(X).Units) > 0, Replace(GasLists(X).Units, "'", "''"), " ") & "',"
                    sqlLogHead &= "'" & GasLists(X).Max & "',"
                    sqlLogHead &= "'" & GasLists(X).Avr & "',"
                    sqlLogHead &= "'" & GasLists(X).Min & "',"
                    sqlLogHead &= "#" & Format(GasLists(X).MaxDate, LocaleDateFormat) & "#,"
                    sqlLogHead &= "#" & Format(GasLists(X).MinDate, LocaleDateFormat) & "#,"
                    sqlLogHead &= "'" & GasLists(X).Warning & "',"
                    sqlLogHead &= "'" & GasLists(X).Alarm & "',"
                    sqlLogHead &= "'" & GasLists(X).Stel & "',"
                    sqlLogHead &= "'" & GasLists(X).Twa & "',"
                    sqlLogHead &= GasLists(X).Ratio & ","
                    'IR High
                    sqlLogHead &= GasLists(X).IR_Hi_FullScale & "," 'IR_Hi_FullScale
                    sqlLogHead &= GasLists(X).IR_Hi_Chg & "," 'IR_Hi_Chg
                    sqlLogHead &= GasLists(X).IR_Hi_Point & "," 'IR_Hi_Point
                    sqlLogHead &= "'" & Replace(GasLists(X).IR_Hi_Unit, "'", "''") & "'" 'IR_Hi_Unit
                    ' The last sensor's group closes the VALUES list with ");", and every earlier
                    ' group ends with a comma.
                    sqlLogHead &= IIf(X = SensorCount - 1, ");", ",") 'Last sensor
                Next X
                logOleDB.ExecuteSql(sqlLogHead)

                ' Event rows get their own sequence numbers, starting one past the highest
                ' existing SEQNO in Interval_Event, or at 1 if that table is empty.
                tmpStr = "SELECT MAX(SEQNO)+1"
                tmpStr &= " FROM INTERVAL_EVENT"
                objTmp = logOleDB.SelectSqlScalar(tmpStr)
                Dim SeqNo As Long
                If objTmp Is DBNull.Value Then
                    SeqNo = 1
                Else
                    SeqNo = CLng(objTmp)
                End If
                'command insert each event
                For X = 0 To mEventCount - 1
                    ' One row is inserted for every GasEvents entry, including rows that were
                    ' counted as alarm rows above.
                    Dim strSQL As String = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,"
                    strSQL &= "Gas1Event,Gas2Event,Gas3Event,Gas4Event,Gas5Event,Gas6Event,COMMONDATA) Values ("
                    strSQL &= SeqNo & ","
                    ' RelNo links each event row to the header just inserted through its LogNo.
                    strSQL &= LogNo & ","
                    strSQL &= "#" & Format(GasEvents(X).Dates, LocaleDateFormat) & "#,"
                    strSQL &= "#" & Format(GasEvents(X).BaseDate, LocaleDateFormat) & "#,"
                    strSQL &= GasEvents(X).Gas1Event & ","
                    strSQL &= GasEvents(X).Gas2Event & ","
                    strSQL &= GasEvents(X).Gas3Event & ","
                    strSQL &= GasEvents(X).Gas4Event & ","
                    strSQL &= GasEvents(X).Gas5Event & ","
                    strSQL &= GasEvents(X).Gas6Event & ","
                    strSQL &= "'" & Replace(GasEvents(X).CommonData, "'", "''") & "');"
                    logOleDB.ExecuteSql(strSQL)
                    ' SeqNo is advanced locally instead of queried again, so the numbers stay
                    ' consecutive within this log.
                    SeqNo += 1
                Next
            End If
        End If
    End Sub
#End Region

#Region "Save and Append Data"

#End Region

End Class
