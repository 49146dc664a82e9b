Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class CX2
    Inherits BaseDevice

#Region " Station ID "
    ''' <summary>
    ''' Reads the station ID in use (XS) into m_Station, a 16-character field kept with its
    ''' padding. Returns 0, the send error code, or -9 on any exception, which is logged.
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer
        Return IDInUse("XS", "R", "", m_Station)
    End Function

    ''' <summary>
    ''' Writes each entry of lst with its own indexed XS command ("000A," plus the ID padded to 16
    ''' characters) and keeps the echoed ID in StationID.Read.List. A mismatching echo is resent,
    ''' at most MaxRetry + 1 times, then -5 is returned. A list longer than the detector's 128
    ''' slots is refused with -9 before anything is sent.
    ''' </summary>
    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer
        Return IDListWrite("XS", lst, m_StationID.Read.List)
    End Function

    ''' <summary>
    ''' Writes the station ID in use, once, without an echo check. The 16 characters the detector
    ''' returns become m_Station.
    ''' </summary>
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer
        Return IDInUse("XS", "W", Station.PadRight(16, " "c), m_Station)
    End Function
#End Region

#Region " User ID "
    ''' <summary>
    ''' Reads the user ID in use (XZ) into m_User, with the same layout as the station ID.
    ''' </summary>
    Public Overrides Function UserIDRead() As Integer
        Return IDInUse("XZ", "R", "", m_User)
    End Function

    ''' <summary>
    ''' As the list form of StationIDWrite, with the XZ command and UserID.Read.List.
    ''' </summary>
    Public Overrides Function UserIDWrite(ByVal uid() As String) As Integer
        Return IDListWrite("XZ", uid, m_UserID.Read.List)
    End Function

    ''' <summary>
    ''' Writes the user ID in use, once, without an echo check. The 16 characters the detector
    ''' returns become m_User.
    ''' </summary>
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        Return IDInUse("XZ", "W", user.PadRight(16, " "c), m_User)
    End Function

    ''' <summary>
    ''' Shared by the reads and single writes of XS and XZ: sends the command once and keeps the
    ''' 16 characters the detector returns in value. Returns 0, the send error code, or -9 on any
    ''' exception, which is logged.
    ''' </summary>
    Private Function IDInUse(ByVal cmd As String, ByVal subcmd As String, ByVal parameter As String, ByRef value As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retStr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, parameter, vbEot, retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            value = retStr.Substring(10, 16)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Shared by the list writes of XS and XZ: one verified write per entry, numbered from 0 as
    ''' four hex digits. Returns 0, the send error code, -5 when the echo never matches, or -9.
    ''' </summary>
    Private Function IDListWrite(ByVal cmd As String, ByVal lst() As String, ByVal stored() As String) As Integer
        Try
            ' The detector holds stored.Length slots; a longer list is refused before anything
            ' is sent.
            If lst.Length > stored.Length Then
                Return -9
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            Dim parameter As String
            Dim retStr As String = ""
            Dim ret As Integer

            For i As Integer = 0 To lst.Length - 1
                parameter = Hex(i).PadLeft(4, "0"c) & "," & lst(i).PadRight(16)
                ret = WriteVerified(cmd, parameter, retStr)
                If ret <> 0 Then
                    Return ret
                End If

                ' The 5-character index prefix is skipped.
                stored(i) = retStr.Substring(10 + 5, 16)
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes parameter with cmd until the detector echoes it, at most MaxRetry + 1 times.
    ''' Returns 0 with the answer in retStr, the send error code, or -5 when the echo never
    ''' matches.
    ''' </summary>
    Private Function WriteVerified(ByVal cmd As String, ByVal parameter As String, ByRef retStr As String) As Integer
        Dim reSendCounter As Integer = 1
        Do
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, "W", parameter, vbEot, retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            If parameter = retStr.Substring(10, parameter.Length) Then
                Return 0
            End If
            If reSendCounter > g_Setting.MaxRetry Then
                Return cERR_INVALID_DATA
            End If
            reSendCounter += 1
        Loop
    End Function
#End Region

#Region " Clock "
    ''' <summary>
    ''' Reads the detector clock (HC, yyMMddHHmmss) into DateTime.Read. Read is preset to
    ''' 2000-04-01, so a failed call leaves that value.
    ''' </summary>
    Public Overrides Function DateTimeRead() As Integer
        Try
            m_DateTime.Read = #4/1/2000#
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retStr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr("HC", "R", "", vbEot, retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            m_DateTime.Read = yyMMddHHmmss2DateTime(retStr.Substring(10, 12))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sets the detector clock, once, as yyMMddHHmmss. The clock the detector reports back is
    ''' stored in DateTime.Read.
    ''' </summary>
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As DateTime) As Integer
        Try
            m_DateTime.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retStr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr("HC", "W", Format(dateTimeData, "yyMMddHHmmss"), vbEot, retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            m_DateTime.Read = yyMMddHHmmss2DateTime(retStr.Substring(10, 12))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Last Calibration "
    ''' <summary>
    ''' Reads the last calibration of each sensor (SO): per sensor 23 characters, a 12-character
    ''' yyMMddHHmmss date, a 5-character value before and a 5-character value after. The values
    ''' are scaled with Point.Read, so AllGasDataRead must have run first.
    ''' </summary>
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retStr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr("SO", "R", "", vbEot, retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            Dim tmp As String
            For i As Integer = 1 To SensorCmdCount
                tmp = retStr.Substring(10 + (i - 1) * 23, 12)
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(tmp)
                tmp = retStr.Substring(10 + (i - 1) * 23 + 12, 5)
                m_LastCalibration.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
                tmp = retStr.Substring(10 + (i - 1) * 23 + 12 + 5, 5)
                m_LastCalibration.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Warm Up Time "
    ''' <summary>
    ''' Display of the warm-up time on the detector (0 off, 1 on), stored in OTHER2012.
    ''' </summary>
    Public ReadOnly Property DispWarmUpTime() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_DispWarmUpTime
        End Get
    End Property

    ''' <summary>
    ''' Warm-up time in seconds, read and written by WarmUpTimeRead/WarmUpTimeWrite (WT).
    ''' </summary>
    Public ReadOnly Property WarmUpTime() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_WarmUpTime
        End Get
    End Property

    ''' <summary>
    ''' Reads the warm-up display switch (WD, two hex characters) into DispWarmUpTime.Read.
    ''' </summary>
    Public Function DispWarmUpTimeRead() As Integer
        Try
            m_DispWarmUpTime.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retStr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr("WD", "R", "", vbEot, retStr, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            m_DispWarmUpTime.Read = CInt("&H" & retStr.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the warm-up display switch (0 or 1, sent as two hex characters) and keeps the
    ''' echoed value. A mismatching echo is resent at most MaxRetry + 1 times, then -5.
    ''' </summary>
    Public Function DispWarmUpTimeWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retStr As String = ""
            Dim ret As Integer = WriteVerified("WD", Hex(isOn).PadLeft(2, "0"c), retStr)
            If ret <> 0 Then
                Return ret
            End If

            m_DispWarmUpTime.Read = CInt("&H" & retStr.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Log download "
    ''' <summary>
    ''' Downloads the alarm trends (DA) in one sub-transaction of logOleDB. Each alarm opens with
    ''' an AD record (alarm time, interval) followed by its A0 samples; each alarm gets a
    ''' Log_Head row of Types 2 and a trend file through InsertAlarmTrend. Returns 0, the send
    ''' error code, or -9; both failures roll back.
    ''' </summary>
    Function AlarmTrendDataRead(ByVal id As Integer, ByVal logOleDB As OleDbCon) As Integer
        m_CommTimeOut = g_Setting.TimeOutA
        Dim records As New List(Of String)
        Dim samples As New List(Of Single())
        Dim ret As Integer

        Try
            logOleDB.Begin()
            ret = DataBlockRead("DA", records)
            If ret <> 0 Then
                logOleDB.RollbackSubTrans()
                Return ret
            End If

            ClearHeaderBuffer()
            Dim isOpen As Boolean = False
            For Each df As String In records
                Select Case df.Substring(2, 2)
                    Case "AA", "AB", "AC"
                        SetLogHeaderRecord(df)
                    Case "AD"
                        If isOpen Then
                            SaveAlarmTrend(logOleDB, samples)
                        End If
                        Dim d As Date = yyMMddHHmmss2DateTime(df.Substring(4, 12))
                        GasBase.Dates = d
                        GasBase.Last = d
                        GasBase.Interval = CInt(df.Substring(16, 4).Trim)
                        GasBase.Names = "AL" & Format(d, "yyyyMMddHHmmss")
                        GasBase.FolderID = Format(d, "MM/yy")
                        samples.Clear()
                        isOpen = True
                    Case "A0"
                        samples.Add(New Single() {TrendValue(df.Substring(4, 5)), TrendValue(df.Substring(9, 5))})
                End Select
            Next
            If isOpen Then
                SaveAlarmTrend(logOleDB, samples)
            End If

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Downloads the calibration history (DC): one AD record per calibration, holding the
    ''' yyMMddHHmmss date and, per sensor, a 5-character value before and after. The entries are
    ''' filed by InsertCalHist with this detector's cradle and calDatePc. Returns 0, the send
    ''' error code, or -9; both failures roll back the sub-transaction.
    ''' </summary>
    Function CalibrationHistoryRead(ByVal id As Integer, ByVal calDatePc As Date, ByVal logOleDB As OleDbCon) As Integer
        m_CommTimeOut = g_Setting.TimeOutA
        Dim records As New List(Of String)
        Dim ret As Integer

        Try
            logOleDB.Begin()
            ret = DataBlockRead("DC", records)
            If ret <> 0 Then
                logOleDB.RollbackSubTrans()
                Return ret
            End If

            ClearHeaderBuffer()
            ClearHistBuffer()
            ' Sampling 0 makes InsertCalHist write calibration rows, not bump rows.
            GasBase.Sampling = 0
            For Each df As String In records
                Select Case df.Substring(2, 2)
                    Case "AA", "AB", "AC"
                        SetLogHeaderRecord(df)
                    Case "AD"
                        If mCount > UBound(mDates) Then Exit For
                        mDates(mCount) = yyMMddHHmmss2DateTime(df.Substring(4, 12))
                        For ch As Integer = 0 To 1
                            GasDataHist(ch, mCount).Before = TrendValue(df.Substring(16 + ch * 10, 5))
                            GasDataHist(ch, mCount).After = TrendValue(df.Substring(21 + ch * 10, 5))
                        Next
                        mCount = CShort(mCount + 1)
                End Select
            Next

            If mCount > 0 Then
                InsertCalHist(logOleDB, Cradle.SerialNumber.Read, calDatePc)
            End If

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Downloads the power on/off events (DP): one AP record per event, a yyMMddHHmmss date and
    ''' a 1 (on) or 0 (off). They are filed under the detector's "Power Events" header by
    ''' InsertPowerEvent. Returns 0, the send error code, or -9; both failures roll back.
    ''' </summary>
    Function PowerOnOffEventRead(ByVal id As Integer, ByVal logOleDB As OleDbCon) As Integer
        m_CommTimeOut = g_Setting.TimeOutA
        Dim records As New List(Of String)
        Dim ret As Integer

        Try
            logOleDB.Begin()
            ret = DataBlockRead("DP", records)
            If ret <> 0 Then
                logOleDB.RollbackSubTrans()
                Return ret
            End If

            ClearHeaderBuffer()
            ClearEventBuffer()
            ' Power events carry no header, so the detector's own IDs are used.
            GasBase.UserID = User
            GasBase.StationID = Station
            GasBase.SerialNo = SerialNumber.Read

            For Each df As String In records
                If df.Substring(2, 2) = "AP" AndAlso mDataCount <= UBound(GasDatas) Then
                    GasDatas(mDataCount).GasNo = CInt(mDataCount + 1)
                    GasDatas(mDataCount).Dates = yyMMddHHmmss2DateTime(df.Substring(4, 12))
                    GasDatas(mDataCount).Events = IIf(df.Substring(16, 1) = "1", True, False)
                    mDataCount += 1
                End If
            Next

            If mDataCount > 0 Then
                InsertPowerEvent(logOleDB)
            End If

            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads every record of one log in the block transfer of IntervalTrendDataRead: the first
    ''' request has no data and ends with EOT, later ones send ACK and end with ETB, until a reply
    ''' ends with EOT. ACK at position 10 is a block without records. Records are the
    ''' comma-separated fields from position 25 up to the ETX, checksum and terminator.
    ''' </summary>
    Private Function DataBlockRead(ByVal commandName As String, ByVal records As List(Of String)) As Integer
        Dim v As String = ""
        Dim endStr As String = vbEot
        Dim receiveData As String = ""
        Dim ret As Integer

        Do
            ret = MakeCmdStrAndSendCmdStr(commandName, "R", v, endStr, receiveData, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            If receiveData.Substring(10, 1) <> vbAck Then
                For Each df As String In receiveData.Substring(25, receiveData.Length - 25 - 4).Split(","c)
                    If df.Length >= 4 Then records.Add(df)
                Next
            End If

            If Right(receiveData, 1) = vbEot Then
                Exit Do
            End If
            v = vbAck
            endStr = ChrW(23)
        Loop

        Return 0
    End Function

    ''' <summary>
    ''' Applies one AA (user and station ID), AB (serial number, data count) or AC (gas list)
    ''' record to GasBase and GasLists, with the layouts of IntervalTrendDataRead.
    ''' </summary>
    Private Sub SetLogHeaderRecord(ByVal df As String)
        Select Case df.Substring(2, 2)
            Case "AA"
                GasBase.UserID = df.Substring(4, 10)
                GasBase.StationID = df.Substring(14, 10)
            Case "AB"
                GasBase.SerialNo = df.Substring(4, 12)
                GasBase.LunchBreak = 0
                GasBase.Dcount = CInt(df.Substring(17, 4).Trim)
            Case "AC"
                ' Two 13-character sensor slots: name 3, full scale 5, digit 5. Sensor 1 is in
                ' ppm, sensor 2 in %; only sensor 1 has STEL and TWA.
                For ch As Integer = 0 To 1
                    Dim gasName As String = df.Substring(4 + ch * 13, 3).Trim
                    With GasLists(ch)
                        .Names = gasName
                        If gasName <> "***" And gasName <> "" Then
                            .FullScale = CSngComma(df.Substring(7 + ch * 13, 5).Trim)
                            .Digit = CSngComma(df.Substring(12 + ch * 13, 5).Trim)
                            .Enabled = True
                        Else
                            .FullScale = SENSOR_IDLE
                            .Digit = SENSOR_IDLE
                            .Enabled = False
                        End If
                        .Units = IIf(ch = 0, "ppm", "%")
                        .Points = g_ClsOther.CheckPointPos(.Digit)
                        .Warning = FirstAlarm.Read.SensorValue(ch)
                        .Alarm = SecondAlarm.Read.SensorValue(ch)
                        If ch = 0 Then
                            .Stel = STELAlarm.Read.SensorValue(ch)
                            .Twa = TWAAlarm.Read.SensorValue(ch)
                        Else
                            .Stel = -101
                            .Twa = -101
                        End If
                    End With
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Converts one 5-character value field: OVER, FAIL and blank or asterisks become the
    ''' SENSOR_ markers, anything else the number.
    ''' </summary>
    Private Function TrendValue(ByVal field As String) As Single
        Select Case field.Trim
            Case "OVER"
                Return SENSOR_OVERRANGE
            Case "FAIL"
                Return SENSOR_FAIL
            Case "*****", ""
                Return SENSOR_IDLE
            Case Else
                Return CSngComma(field.Trim)
        End Select
    End Function

    ''' <summary>
    ''' Files one alarm: InsertAlarmTrend writes its header and an empty trend file of
    ''' LG_ALARM_RECORD records centred on the alarm time, then the samples are written into it
    ''' from the first record on.
    ''' </summary>
    Private Sub SaveAlarmTrend(ByVal logOleDB As OleDbCon, ByVal samples As List(Of Single()))
        GasBase.Dcount = samples.Count
        ' A non-negative result is an alarm already stored, whose file is left as it is.
        If InsertAlarmTrend(logOleDB) >= 0 Then Exit Sub

        If GasBase.Names = "" OrElse samples.Count = 0 Then Exit Sub

        Dim fileName As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Dat"
        Dim fileNo As Integer = FreeFile()
        Dim firstOffset As Integer = CInt(-1 * (LG_ALARM_RECORD / 2))
        FileOpen(fileNo, fileName, OpenMode.Binary, OpenAccess.Write)
        Try
            For n As Integer = 1 To Math.Min(samples.Count, LG_ALARM_RECORD)
                Dim s As Date = DateAdd("s", (firstOffset + n - 1) * GasBase.Interval, GasBase.Dates)
                For ch As Integer = 1 To 2
                    PutData(n, fileNo, ch, samples(n - 1)(ch - 1), s)
                Next
                GasBase.Last = s
            Next
        Finally
            FileClose(fileNo)
        End Try
    End Sub
#End Region

End Class
