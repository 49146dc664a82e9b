' Downloads interval trend records from the CX2 with repeated "DR" requests and stores them as
' trend files, events and database rows. Each reply carries comma-separated records whose
' characters 2-3 select the parser; the parsers fill the shared GasBase header and GasLists sensor
' entries. Samples go to one binary .Dat file per interval, and events go through AddEvents.
' InsertInterval saves the current interval when the interval number changes and once more after
' the final EOT-terminated reply. All database work runs in one sub-transaction, which is rolled
' back on any failure.
Option Explicit On
Option Strict Off
Imports DockingE2.General.cTools
Imports DockingE2.General
Imports DockingE2.Calibration.cCalibration
Imports DockingE2.General.MultiTaskLog

Partial Public Class CX2
    Inherits BaseDevice


    ''' <summary>
    ''' Returns 0 after the final reply is stored and the sub-transaction committed, the nonzero
    ''' code from MakeCmdStrAndSendCmdStr if a send fails, or -9 if any exception is thrown; both
    ''' failure paths roll back the sub-transaction.
    ''' </summary>
    Function IntervalTrendDataRead(ByVal id As Integer, ByVal logOleDB As OleDbCon) As Integer
        m_CommTimeOut = g_Setting.TimeOutA
        Dim CommandName As String = "DR"

        Dim ret As Integer
        Dim i1 As Integer
        Dim df As String 'for information category
        Dim d As Date
        Dim di As Integer
        Dim intervalSec As Integer
        ' The first request goes out with l = "R", an empty v and endStr = vbEot; every later
        ' request sends vbAck with ChrW(23) as terminator, set at the bottom of the outer loop.
        Dim l As String = "R"
        Dim v As String = ""
        Dim receiveData As String = ""
        Dim dataValue As String
        ' Compared after each reply with di, which holds the interval number of the last record
        ' parsed in that reply; starting at 0 means a first reply whose last record has a nonzero
        ' number already triggers an InsertInterval.
        Dim lastIntervalNo As Integer = 0
        Dim SerialNo As String = ""
        Dim UserID As String = "" 'mlog
        Dim StationID As String = "" 'mlog
        Dim NewEquip As Boolean
        Dim result(SensorCmdCount - 1) As String
        Dim FullScaleList(SensorCmdCount - 1) As Single
        Dim DigitList(SensorCmdCount - 1) As Single
        Dim Dcount As Integer = 0
        Dim curID As String = "0"
        Dim pos As Integer
        Dim TrendList(SensorCmdCount - 1) As Single  'get the average data based on 5sec log file
        Dim CurTrendList As Single 'get the current average data based on 5sec log file
        Dim TrendMin(SensorCmdCount - 1) As Single  'get the average data based on 5sec log file
        Dim TrendMax(SensorCmdCount - 1) As Single  'get the average data based on 5sec log file
        Dim TrendMinDate(SensorCmdCount - 1) As Date  'get the average data based on 5sec log file
        Dim TrendMaxDate(SensorCmdCount - 1) As Date  'get the average data based on 5sec log file
        Dim logMsg As String = ""
        Dim GasValueUnits(m_SensorDataCount - 1) As Single ' get the average gas value based on 5sec log file
        ' n numbers the samples inside the current interval, starting at 1 after each "AA" record;
        ' sample and event times are derived from it.
        Dim n As Integer = 1 'event number for every interval
        Dim findex As Integer = 0 'file index
        Dim startT As DateTime = Now
        Dim calibrationStartT As DateTime = Now  'calibration start
        Dim endStr As Char = vbEot

        Try
            'first get interval data total
            logOleDB.Begin()
            ' One pass per device reply; the loop only ends through the EOT check, a failed send
            ' or an exception.
            Do While True
                ret = MakeCmdStrAndSendCmdStr(CommandName, l, v, endStr, receiveData, 10, "02")
                If ret <> 0 Then
                    logOleDB.RollbackSubTrans()
                    Return ret
                End If

                ' A reply whose character at index 10 is ACK carries no records, so the parse loop
                ' is skipped and only the interval and EOT checks run.
                If receiveData.Substring(10, 1) = vbAck Then
                    dataValue = ""
                Else
                    ' The payload starts after a 25-character header; e.g. a 40-character reply
                    ' yields the 11 characters at indexes 25 to 35.
                    dataValue = receiveData.Substring(25, receiveData.Length - 25 - 4) 'delete the last CR LF ETX BCC
                End If
                'split the string to a string aray

                Do While dataValue <> ""
                    ' InStr is 1-based, so i1 - 1 is the number of characters before the comma;
                    ' for "x1,y2" i1 is 3, df becomes "x1" and dataValue "y2".
                    i1 = InStr(dataValue, ",")
                    If i1 > 0 Then
                        df = dataValue.Substring(0, i1 - 1) 'CMD + DATA
                        dataValue = Mid(dataValue, i1 + 1)
                    Else
                        df = dataValue
                        dataValue = ""
                    End If

                    ' With Option Strict Off the two-character text is converted implicitly, e.g.
                    ' "03" gives 3; non-numeric text throws and the call returns -9.
                    di = df.Substring(0, 2) 'Interval number

                    'if command is event head
                    Dim commandHead As String = df.Substring(2, 2)
                    ' Every record is fixed-width: characters 0-1 interval number, 2-3 record
                    ' type, then type-specific fields at fixed offsets.
                    Select Case commandHead
                        ' "AA" opens a new interval: the sample counter restarts at 1, and the
                        ' 10-character user and station fields at offsets 4 and 14 are copied to
                        ' GasBase.
                        Case "AA" 'if command is Events
                            n = 1
                            findex = 0
                            startT = Now
                            UserID = df.Substring(4, 10)
                            StationID = df.Substring(14, 10)
                            GasBase.UserID = UserID
                            GasBase.StationID = StationID
                        Case "AB"
                            ' "AB" holds a 12-character serial at offset 4, a one-character flag
                            ' at 16 converted implicitly to Boolean, and a 4-character count at
                            ' 17; the serial later names the trend folder.
                            SerialNo = df.Substring(4, 12)
                            NewEquip = df.Substring(16, 1)
                            Dcount = df.Substring(17, 4).Trim
                            GasBase.SerialNo = SerialNo
                            GasBase.LunchBreak = 0
                            GasBase.Dcount = Dcount
                        Case "AC" 'if command is GasCommand
                            ' "AC" describes two sensors in 13-character blocks (3-character name,
                            ' 5-character full scale, 5-character digit), the first at offset 4
                            ' and the second at 17; a name of "***" or blank marks the sensor
                            ' disabled with SENSOR_IDLE scale and digit.
                            result(0) = df.Substring(4, 3).Trim
                            If result(0) <> "***" And result(0) <> "" Then
                                FullScaleList(0) = CSngComma(df.Substring(7, 5).Trim)
                                DigitList(0) = CSngComma(df.Substring(12, 5).Trim)
                                GasLists(0).Enabled = True
                            Else
                                FullScaleList(0) = SENSOR_IDLE
                                DigitList(0) = SENSOR_IDLE
                                GasLists(0).Enabled = False
                            End If
                            GasLists(0).Names = result(0)
                            GasLists(0).FullScale = FullScaleList(0)
                            GasLists(0).Digit = DigitList(0)
                            GasLists(0).Units = "ppm"
                            GasLists(0).Points = g_ClsOther.CheckPointPos(GasLists(0).Digit)
                            GasLists(0).Warning = FirstAlarm.Read.SensorValue(0)
                            GasLists(0).Alarm = SecondAlarm.Read.SensorValue(0)
                            GasLists(0).Stel = STELAlarm.Read.SensorValue(0)
                            GasLists(0).Twa = TWAAlarm.Read.SensorValue(0)

                            result(1) = df.Substring(17, 3).Trim
                            If result(1) <> "***" And result(1) <> "" Then
                                FullScaleList(1) = CSngComma(df.Substring(20, 5).Trim)
                                DigitList(1) = CSngComma(df.Substring(25, 5).Trim)
                                GasLists(1).Enabled = True
                            Else
                                FullScaleList(1) = SENSOR_IDLE
                                DigitList(1) = SENSOR_IDLE
                                GasLists(1).Enabled = False
                            End If
                            GasLists(1).Names = result(1)
                            GasLists(1).FullScale = FullScaleList(1)
                            GasLists(1).Digit = DigitList(1)
                            ' The second sensor is reported in % and, unlike the first, takes its
                            ' STEL and TWA from fixed values instead of the alarm reads.
                            GasLists(1).Units = "%"
                            GasLists(1).Points = g_ClsOther.CheckPointPos(GasLists(1).Digit)
                            GasLists(1).Warning = FirstAlarm.Read.SensorValue(1)
                            GasLists(1).Alarm = SecondAlarm.Read.SensorValue(1)
                            GasLists(1).Stel = -101
                            GasLists(1).Twa = -101
                        Case "AD" 'if command is GasValueCommand
                            ' "AD" holds the interval start as 12 characters of yyMMddHHmmss at
                            ' offset 4 and the interval length in seconds at 16; d and intervalSec
                            ' stay in use for event times.
                            d = yyMMddHHmmss2DateTime(df.Substring(4, 12))
                            intervalSec = df.Substring(16, 4).Trim
                            ' Format "s" yields yyyy-MM-ddTHH:mm:ss, so stripping "T", "-" and ":"
                            ' makes a name of "IV" plus 14 digits, which becomes the .Dat file
                            ' name.
                            logMsg = "IV" & Format(d, "s").Replace("T", "").Replace("-", "").Replace(":", "")
                            GasBase.Dates = d
                            GasBase.Interval = intervalSec
                            GasBase.Names = logMsg
                            GasBase.FolderID = Format(GasBase.Dates, "MM/yy")

                        ' Each of these records carries an average at offset 4, a second value at
                        ' 9 and a 12-character timestamp at 14; "AE" applies to sensor index 0,
                        ' "AF" and "AG" to index 1.
                        Case "AE", "AF", "AG"
                            'IntervalValueCommand
                            'IntervalMinMaxValueCommand command is AF 
                            Select Case commandHead
                                Case "AE"
                                    pos = 1
                                Case "AF"
                                    pos = 2
                                Case "AG"
                                    pos = 2
                            End Select
                            '***********************************************************************************************************************************
                            Select Case df.Substring(4, 5).Trim
                                Case "OVER"
                                    TrendList(pos - 1) = SENSOR_OVERRANGE
                                Case "FAIL"
                                    TrendList(pos - 1) = SENSOR_FAIL
                                Case "*****", ""
                                    TrendList(pos - 1) = SENSOR_IDLE
                                Case Else
                                    TrendList(pos - 1) = CSngComma(df.Substring(4, 5).Trim)      'TrendList only have one input
                            End Select

                            Select Case df.Substring(9, 5).Trim
                                Case "OVER"
                                    CurTrendList = SENSOR_OVERRANGE
                                Case "FAIL"
                                    CurTrendList = SENSOR_FAIL
                                Case "*****", ""
                                    CurTrendList = SENSOR_IDLE
                                Case Else
                                    CurTrendList = CSngComma(df.Substring(9, 5).Trim)
                            End Select
                            ' "AE" supplies a maximum and clears the minimum, "AF" a minimum, "AG"
                            ' a maximum; a timestamp of twelve asterisks or blanks leaves the date
                            ' as Nothing.
                            Select Case commandHead
                                Case "AE"
                                    TrendMin(pos - 1) = SENSOR_IDLE
                                    TrendMax(pos - 1) = CurTrendList
                                    TrendMinDate(pos - 1) = Nothing
                                    If df.Substring(14, 12) <> "************" And df.Substring(14, 12).Trim <> "" Then
                                        TrendMaxDate(pos - 1) = yyMMddHHmmss2DateTime(df.Substring(14, 12))
                                    Else
                                        TrendMaxDate(pos - 1) = Nothing
                                    End If
                                Case "AF"
                                    TrendMin(pos - 1) = CurTrendList
                                    If df.Substring(14, 12) <> "************" And df.Substring(14, 12).Trim <> "" Then
                                        TrendMinDate(pos - 1) = yyMMddHHmmss2DateTime(df.Substring(14, 12))
                                    Else
                                        TrendMinDate(pos - 1) = Nothing
                                    End If
                                Case "AG"
                                    TrendMax(pos - 1) = CurTrendList
                                    If df.Substring(14, 12) <> "************" And df.Substring(14, 12).Trim <> "" Then
                                        TrendMaxDate(pos - 1) = yyMMddHHmmss2DateTime(df.Substring(14, 12))
                                    Else
                                        TrendMaxDate(pos - 1) = Nothing
                                    End If
                            End Select
                            ' Only "AE" and "AG" write to GasLists, and only for a sensor whose
                            ' full scale was set by an earlier "AC"; "AF" just stages the minimum,
                            ' so it must arrive before "AG" for the minimum to reach GasLists(1).
                            Select Case commandHead
                                Case "AE", "AG"
                                    If FullScaleList(pos - 1) <> SENSOR_IDLE Then
                                        GasLists(pos - 1).Avr = TrendList(pos - 1)
                                        GasLists(pos - 1).Max = TrendMax(pos - 1)
                                        GasLists(pos - 1).MaxDate = TrendMaxDate(pos - 1)
                                        If commandHead = "AG" Then
                                            GasLists(pos - 1).Min = TrendMin(pos - 1)
                                            GasLists(pos - 1).MinDate = TrendMinDate(pos - 1)
                                        End If
                                    End If
                            End Select

                            '***********************************************************************************************************************************
                        Case "A0", "A1", "A2", "A5"
                            'Interval % and ppm values for sensor 1,2,and summary
                            If df.Length = 20 Then
                                '--- 1 -------------------------------------------------------------------------
                                Dim PPMvalue As String = df.Substring(4, 5).Trim
                                ' A 20-character record is one sample, with the first sensor's
                                ' value at offset 4 and the second's at 9; records of any other
                                ' length take the event branch below.
                                Select Case PPMvalue
                                    Case "*****", ""
                                        GasValueUnits(0) = SENSOR_IDLE
                                    Case "OVER"
                                        GasValueUnits(0) = SENSOR_OVERRANGE
                                    Case "FAIL"
                                        GasValueUnits(0) = SENSOR_FAIL
                                    Case Else
                                        GasValueUnits(0) = CSngComma(df.Substring(4, 5).Trim)
                                End Select
                                '--- 2 -------------------------------------------------------------------------
                                Dim PERVvalue As String = df.Substring(9, 5).Trim
                                Select Case PERVvalue
                                    Case "*****", ""
                                        GasValueUnits(1) = SENSOR_IDLE
                                    Case "OVER"
                                        GasValueUnits(1) = SENSOR_OVERRANGE
                                    Case "FAIL"
                                        GasValueUnits(1) = SENSOR_FAIL
                                    Case Else
                                        GasValueUnits(1) = CSngComma(df.Substring(9, 5).Trim)
                                End Select

                                Dim FileNameT As String
                                ' The file path is built from the main name of DataLocation plus
                                ' "_Trend", the trimmed serial, the folder derived from FolderID
                                ' and the interval name, so "AB" and "AD" must precede samples;
                                ' the directory is created when missing.
                                FileNameT = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
                                If Not System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                                    'If the directory is not exist, then create it
                                    System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                                End If
                                Dim dd As Single
                                Dim s As Date
                                Dim fileNo As Integer
                                Dim ch As Integer
                                ' The file is opened for binary write for each sample and closed
                                ' again after it, so no handle stays open across records or
                                ' replies.
                                fileNo = FreeFile()
                                FileOpen(fileNo, FileNameT, OpenMode.Binary, OpenAccess.Write)
                                For ch = 1 To 2 Step 1
                                    Dim tempStr As String
                                    ' For ch = 1 the field starts at offset 4, for ch = 2 at
                                    ' offset 9, the same fields parsed into GasValueUnits above.
                                    tempStr = df.Substring((ch - 1) * 5 + 4, 5).Trim
                                    Select Case tempStr
                                        Case "OVER"
                                            dd = SENSOR_OVERRANGE
                                        Case "FAIL"
                                            dd = SENSOR_FAIL
                                        Case "*****", ""
                                            dd = SENSOR_IDLE
                                        Case Else
                                            dd = CSngComma(df.Substring((ch - 1) * 5 + 4, 5).Trim) ' trendvalue
                                    End Select
                                    ' A sample is timed n intervals after the interval start; with
                                    ' a 60-second interval the third sample (n = 3) is stamped 180
                                    ' seconds after GasBase.Dates.
                                    s = DateAdd("s", n * GasBase.Interval, GasBase.Dates) ' date and time
                                    PutData(n, fileNo, ch, dd, s)
                                Next ch
                                '格式化5-10位,无任何数据
                                PutData(n, fileNo, 6, 0, s)
                                ' Incremented only after both channels and the extra record are
                                ' written, so the next sample and any later event use the
                                ' following slot.
                                n = n + 1
                                FileClose(fileNo)
                                ' Last holds the latest sample time, and Dcount below counts
                                ' samples written so far plus mEventCount.
                                GasBase.Last = s

                                'Save Events
                                GasBase.Dcount = n - 1 + mEventCount

                            Else                   'events
                                ' "A1" routes the event to sensor index 0 and "A2" to index 1;
                                ' "A5" is added for both sensors.
                                Select Case commandHead
                                    Case "A0", "A5"
                                        pos = -1
                                    Case "A1"
                                        pos = 1
                                    Case "A2"
                                        pos = 2
                                End Select
                                ' The 4-character seconds field at offset 17 is reduced modulo the
                                ' interval and added to the start of the current slot; e.g.
                                ' interval 60, n = 3, field 125 gives offset 5 and a time 125
                                ' seconds after d; an interval of 0 throws and the call returns
                                ' -9.
                                Dim offsetSeconds As Integer = CInt(df.Substring(17, 4).Trim) Mod GasBase.Interval
                                Dim et As Date = d.AddSeconds(intervalSec * (n - 1) + offsetSeconds)
                                ' The 2-character code at offset 4 is mapped through
                                ' CheckToEventValue before it is stored.
                                Dim ee As Integer = g_ClsOther.CheckToEventValue(CInt(df.Substring(4, 2).Trim))

                                If commandHead = "A5" Then
                                    AddEvents(0, et, ee, GasBase.Dates, "")
                                    AddEvents(1, et, ee, GasBase.Dates, "")
                                Else
                                    AddEvents(pos - 1, et, ee, GasBase.Dates, "")
                                End If
                                GasBase.Dcount = n - 1 + mEventCount
                                GasBase.Last = et
                            End If
                            '-------------------------------------------------------------------------------
                    End Select

                Loop

                'save file
                If lastIntervalNo <> di Then
                    ' A change of interval number saves the interval parsed so far and clears the
                    ' event count before the next interval's records.
                    InsertInterval(logOleDB)
                    mEventCount = 0
                    lastIntervalNo = di
                End If

                'check whether the last character ends the transfer
                If Right(receiveData, 1) = vbEot Then
                    ' An EOT as the last character marks the final reply: the last interval is
                    ' saved and the whole download committed at once.
                    InsertInterval(logOleDB)
                    logOleDB.CommitSubTrans()
                    Exit Do
                End If
                ' Later requests acknowledge the previous reply, and their terminator changes from
                ' EOT to ChrW(23).
                v = vbAck
                endStr = ChrW(23)
            Loop
            Return 0
        Catch ex As Exception
            ' Any parse, file or database exception is logged with its stack trace, and every row
            ' inserted in this call is rolled back.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function
End Class
