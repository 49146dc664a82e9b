' Implements part of the CX2 device: reading and writing single settings over the device link,
' downloading its logs into a database, and preparing the buffers that hold header, history and
' event data. Each setting method sets the communication timeout and sends a two-letter command in
' R or W mode through MakeCmdStrAndSendCmdStr. A nonzero code from that call is returned
' unchanged; otherwise the method parses the reply from index 10 on into the matching m_ field.
' DownloadLogs and FlashMemoryPartRead run reads inside one database transaction and roll it back
' on error. The clear and set methods reset shared arrays and counters, such as GasEvents,
' GasLists, GasDataHist, mEventCount and mCount, and AddEvents fills GasEvents and counts it with
' mEventCount.
Imports DockingE2.General
Imports System.Data.OleDb

Imports DockingE2.ClsIntervalTrendData

Partial Public Class CX2

    Inherits BaseDevice

#Region " Commands "


#Region "Warm Up Time"
    Public Function WarmUpTimeRead() As Integer
        Try
            ' Cleared first so that a failed exchange or an exception leaves 0 rather than the
            ' previous value.
            m_WarmUpTime.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String
            Dim Rx As String

            Dim lngRet As Integer

            Dim strCmd As String = "R"
            Dim strData As String = ""
            Cmd = "WT"
            Rx = ""
            lngRet = Me.MakeCmdStrAndSendCmdStr(Cmd, strCmd, strData, vbEot, Rx, 10, "02")
            ' Rx is filled by the call, and a nonzero code is passed straight back to the caller
            ' before Rx is parsed.
            If lngRet <> 0 Then Return lngRet


            ' The two characters at index 10 are read as hexadecimal, so a reply with "1E" there
            ' gives 30.
            Me.m_WarmUpTime.Read = CInt("&H" + Rx.Substring(10, 2))

            Return 0

        Catch ex As Exception

            ' Any exception, including a reply too short for Substring, is reported as -9 without
            ' logging.
            Return -9
        End Try
    End Function
    Public Function WarmUpTimeWrite(ByVal time As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String
            Dim Rx As String
            Dim lngRet As Integer

            Dim strCmd As String = "W"
            ' The value is sent as uppercase hex padded to two digits: 5 gives "05" and 30 gives
            ' "1E". Values above 255 give three or more digits and are not cut.
            Dim strData As String = Hex(time).PadLeft(2, "0"c)


            Cmd = "WT"

            Rx = ""
            Dim intCnt As Integer = 1
            ' The write is resent until the device echoes the same hex text at index 10. intCnt
            ' starts at 1 and is checked before it is increased, so the command goes out at most
            ' MaxRetry + 1 times before cERR_INVALID_DATA; with MaxRetry 3 that is four sends.
            Do
                lngRet = Me.MakeCmdStrAndSendCmdStr(Cmd, strCmd, strData, vbEot, Rx, 10, "02")
                If lngRet <> 0 Then Return lngRet

                If strData = Rx.Substring(10, strData.Length) Then
                    Exit Do
                Else
                    If intCnt > g_Setting.MaxRetry Then Return cERR_INVALID_DATA
                    intCnt += 1
                End If
            Loop

            ' The echoed value, not the argument, is stored as the read value.
            Me.m_WarmUpTime.Read = CInt("&H" + Rx.Substring(10, 2).Trim)

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function
#End Region

    Public Overrides Function BalvePompRead() As Integer

        Try

            Me.m_BalvePomp.Read = 0

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String
            Dim Rx As String

            Dim lngRet As Integer

            Dim strCmd As String = "R"
            Dim strData As String = ""
            Cmd = "BP"


            Rx = ""
            lngRet = Me.MakeCmdStrAndSendCmdStr(Cmd, strCmd, strData, vbEot, Rx, 10, "01")
            If lngRet <> 0 Then Return lngRet


            ' Only the single character at index 10 is used, as a decimal digit; a blank there
            ' makes CInt throw, and the method returns -9.
            Me.m_BalvePomp.Read = CInt(Rx.Substring(10, 1).Trim)

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer

        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String
            Dim Rx As String

            Dim lngRet As Integer

            Dim strCmd As String = "W"
            ' Sent as decimal text with no padding, so 7 is sent as "7".
            Dim strData As String = CStr(value)


            Cmd = "BP"


            Rx = ""
            ' Sent once with no echo check, unlike WarmUpTimeWrite, and the stored value is
            ' whatever digit the reply carries at index 10.
            lngRet = Me.MakeCmdStrAndSendCmdStr(Cmd, strCmd, strData, vbEot, Rx, 10, "01")
            If lngRet <> 0 Then Return lngRet


            Me.m_BalvePomp.Read = CInt(Rx.Substring(10, 1).Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function


    Public Overrides Function FlowValueThresholdRead() As Integer

        Try

            Me.m_FlowValueThreshold.Read = 0
            ' OptRead is cleared but never set in this method, so it stays 0 after the call.
            Me.m_FlowValueThreshold.OptRead = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String
            Dim Rx As String

            Dim lngRet As Integer

            Dim strCmd As String = "R"
            Dim strData As String = ""
            Cmd = "CP"


            Rx = ""
            lngRet = Me.MakeCmdStrAndSendCmdStr(Cmd, strCmd, strData, vbEot, Rx, 10, "01")
            If lngRet <> 0 Then Return lngRet

            ' Four characters from index 10, trimmed. For example, "  25" gives 25. A blank field
            ' leaves Read at 0 instead of throwing, while text that is not numeric throws and
            ' gives -9.
            Dim SecSensor As String = Rx.Substring(10, 4).Trim


            If SecSensor <> "" Then
               Me.m_FlowValueThreshold.Read = CInt(SecSensor)
            End If

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Public Overrides Function FlowVolumeRead() As Integer

        Try

            Me.m_FlowVolume.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String
            Dim Rx As String

            Dim lngRet As Integer

            Dim strCmd As String = "R"
            Dim strData As String = ""
            Cmd = "DD"


            Rx = ""
            lngRet = Me.MakeCmdStrAndSendCmdStr(Cmd, strCmd, strData, vbEot, Rx, 10, "01")
            If lngRet <> 0 Then Return lngRet

            ' Uses the same four-character field rule as FlowValueThresholdRead.
            Dim SecSensor As String = Rx.Substring(10, 4).Trim

            If SecSensor <> "" Then
               Me.m_FlowVolume.Read = CInt(SecSensor)
            End If

            Return 0

        Catch ex As Exception
' Unlike the other setting methods, this one logs the exception before returning -9.
g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return -9
        End Try
    End Function


    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim Cmd As String
            Dim Rx As String
            Dim lngRet As Integer

            Dim strCmd As String = "W"
            Dim strData As String = dat

            Cmd = "EX"

            Rx = ""
            Dim intCnt As Integer = 1
            Do
                lngRet = Me.MakeCmdStrAndSendCmdStr(Cmd, strCmd, strData, vbEot, Rx, 10, "02")
                If lngRet <> 0 Then Return lngRet

                ' The reply counts only when the character at index 10 is asciiACK; any other
                ' reply resends dat, with the same MaxRetry + 1 limit as WarmUpTimeWrite.
                If asciiACK = Rx.Substring(10, 1) Then
                    Exit Do
                Else
                    If intCnt > g_Setting.MaxRetry Then Return cERR_INVALID_DATA
                    intCnt += 1
                End If
            Loop
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean

        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdData As String
            ' Here "C" goes in the mode position and the empty cmdData in the data position, so
            ' the caller's cmd is sent in C mode with no data.
            Dim strData As String = "C"

            Dim Rx As String
            Dim lngRet As Integer

            cmdData = ""

            Rx = ""
            lngRet = Me.MakeCmdStrAndSendCmdStr(cmd, strData, cmdData, vbEot, Rx, 10, "02")

            ' The raw code is kept in m_Complete.Ret so a caller can tell which failure occurred.
            ' Complete is True only for code 0, and the reply text itself is not checked.
            Me.m_Complete.Ret = lngRet

            If lngRet = 0 Then
                Me.m_Complete.Complete = True
            Else
                Me.m_Complete.Complete = False

            End If
            Return Me.m_Complete.Complete

        Catch ex As Exception

            ' An exception counts as not complete, the same as a failed exchange.
            Return False
        End Try

    End Function

    Friend Overrides Function DownloadLogs() As Integer

        Dim strRxMsg As String = ""

        Dim odcCx2 As General.OleDbCon = Nothing


        Try

            Dim strMsg As String
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, strMsg)

            ' The success message below checks this flag, so any step that clears it suppresses
            ' that message; the error path sets it back to False.
            Downloaded = True
            ' The connection is created outside the lock and released in the Finally, whether the
            ' transaction commits, rolls back or the thread is aborted.
            odcCx2 = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            SyncLock "DB_PASSWORD_PLACEHOLDER"
                Try

                    ' All four reads share one transaction, so a failure in any of them rolls back
                    ' everything done through odcCx2 since BeginTrans.
                    odcCx2.BeginTrans()
                    IntervalTrendDataRead(ID, odcCx2)
                    AlarmTrendDataRead(ID, odcCx2)
                    ' This date is passed as CalibrationHistoryRead's date argument;
                    ' FlashMemoryPartRead passes the caller's calDatePc instead.
                    CalibrationHistoryRead(ID, New Date(1899, 12, 31), odcCx2)
                    PowerOnOffEventRead(ID, odcCx2)
                    odcCx2.CommitTrans()

                    If Downloaded = True Then
                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, strMsg)
                    End If

                Catch ex As Threading.ThreadAbortException

                Catch ex As Exception
g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

                    ' Rollback runs before the flag and the message, so the failure message
                    ' follows an undone transaction.
                    odcCx2.RollbackTrans()
                    Downloaded = False
                    strMsg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, strMsg)
                    ' The -9 is kept while the Finally and the status, LED and auto power-off
                    ' steps below still run after a database failure.
                    DownloadLogs = -9

                End Try
            End SyncLock

        Finally
            ' On a thread abort, the runtime raises the exception again at the end of its empty
            ' catch, so this Finally still disconnects but the status block below is skipped.
            If odcCx2 Is Nothing = False Then odcCx2.Disconnect() : odcCx2 = Nothing

        End Try

        ' This block runs after the download, also after a database failure. When it ends, the
        ' function returns -9 after a database failure and the default 0 otherwise.
        Try
            ' The device goes back to Standby and the device list is redrawn whether or not the
            ' download succeeded.
            Me.Status = EnumStatus.Standby
            g_MainForm.RefreshDeviceList()

            Dim strMsg As String

            ' Both LED writes are attempted; a failed CAL write is logged with the cradle port and
            ' does not stop the BUMP write.
            Dim lngRet As Integer = Me.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            If lngRet <> 0 Then
                strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, strMsg)
            End If
            lngRet = Me.Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If lngRet <> 0 Then
                strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, strMsg)
            End If


            ' Auto power-off is set WaitingTimeForAutoPowerOff seconds after this point; with 60,
            ' a download that ends at 10:00:00 gives 10:01:00.
            Me.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)

        Catch ex As Exception
' Errors here are only logged and do not change the return value.
g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

        End Try
    End Function
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer

        Dim strRxMsg As String = ""

        Dim odcCx2 As General.OleDbCon = Nothing
        Dim strMsg As String

        Try
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, strMsg)

            Downloaded = True
            odcCx2 = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            SyncLock "DB_PASSWORD_PLACEHOLDER"
                Try

                    odcCx2.BeginTrans()
                    ' Only calibration history is read here, from the caller's date, inside its
                    ' own transaction.
                    CalibrationHistoryRead(ID, calDatePc, odcCx2)
                    odcCx2.CommitTrans()
                    If Downloaded = True Then
                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, strMsg)
                    End If

                Catch ex As Threading.ThreadAbortException
                Catch ex As Exception
g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)


                    odcCx2.RollbackTrans()
                    Downloaded = False
                    strMsg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, strMsg)
                    ' Returning inside the catch still runs the Finally, so the connection is
                    ' closed; on success the function falls through to its default of 0.
                    Return -9

                End Try
            End SyncLock
        Finally
            If odcCx2 Is Nothing = False Then odcCx2.Disconnect() : odcCx2 = Nothing
        End Try

    End Function

#Region "Interval"
    Private Sub ClearIntervalBuffer()
        ' Called first because it also zeroes mEventCount, cntEvent and TimeCount, which go with
        ' the event slots reset below.
        ClearHeaderBuffer()
        For tmpGasNo As Integer = 0 To Me.GasEvents.Length - 1
            Me.GasEvents(tmpGasNo).SeqNo = 0
            ' 1900-01-01 serves as the empty date in every buffer in this file.
            Me.GasEvents(tmpGasNo).BaseDate = New Date(1900, 1, 1)
            Me.GasEvents(tmpGasNo).Dates = New Date(1900, 1, 1)
            Me.GasEvents(tmpGasNo).Gas1Event = 0
            Me.GasEvents(tmpGasNo).Gas2Event = 0
        Next
    End Sub
    Private Sub ClearSnapBuffer()
        For i As Integer = 0 To UBound(GasDatasSnap)
            GasDatasSnap(i).SeqNo = 0
            GasDatasSnap(i).Values = 0
            GasDatasSnap(i).Events = 0
        Next
    End Sub
    Private Sub ClearEventBuffer()
        ' The count is zeroed along with every GasDatas entry, so later data starts from slot 0.
        mDataCount = 0
        For i As Integer = 0 To UBound(GasDatas)
            GasDatas(i).SeqNo = 0
            GasDatas(i).Events = 0
            GasDatas(i).GasNo = 0
            GasDatas(i).Dates = New Date(1900, 1, 1)
        Next
    End Sub
    Private Sub ClearHistBuffer()
        mCount = 0
        ' For each index of the second dimension, only first-dimension rows 0 and 1 are cleared. A
        ' SeqNo of -1 and -101 elsewhere mark unset entries.
        For i As Integer = 0 To UBound(GasDataHist, 2)
            For j As Integer = 0 To 1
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
                ' IR_Hi_Unit is a string, so here it holds the text "-101", while setHistBuffer
                ' and setHeaderBuffer put "" in the same field.
                GasDataHist(j, i).IR_Hi_Unit = CStr(-101)
            Next '(j)

        Next '(i)
    End Sub
    Private Sub ClearHeaderBuffer()
        Me.GasBase.LogNo = 0
        Me.GasBase.Names = ""
        Me.GasBase.Dates = New Date(1900, 1, 1)
        Me.GasBase.Last = New Date(1900, 1, 1)
        ' Serial, station and user IDs go through ChkNulls with widths 20, 16 and 16 rather than
        ' being left empty.
        Me.GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 20)
        Me.GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
        Me.GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)
        Me.GasBase.FolderID = ""
        Me.GasBase.Interval = 0
        Me.GasBase.Sampling = 0
        Me.GasBase.BarHole = False
        Me.GasBase.Dcount = 0
        Me.GasBase.LunchBreak = 0
        Me.GasBase.LEL_lo = 0
        Me.GasBase.LEL_hi = 0
        Me.GasBase.ppm_lo = 0
        Me.GasBase.ppm_hi = 0
        Me.GasBase.vol_lo = 0
        Me.GasBase.vol_hi = 0
        For tmpGasNo As Integer = 0 To Me.GasLists.Length - 1
            With Me.GasLists(tmpGasNo)
                .Names = ""
                .FullScale = -101
                .Digit = -101
                .Points = -101
                .Units = ""
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = New Date(1900, 1, 1)
                .MinDate = New Date(1900, 1, 1)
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
            ' TimeCount is indexed with the same counter as GasLists, so it needs at least as many
            ' entries.
            TimeCount(tmpGasNo) = 0
        Next

        cntEvent = 0
        curDate = New Date(1900, 1, 1)

        mUnitEventCount = 0
        mEventCount = 0
    End Sub
    Friend Overrides Sub setHeaderBuffer()
        ' LogNo becomes -1 here, where ClearHeaderBuffer gives 0.
        Me.GasBase.LogNo = 0 - 1
        Me.GasBase.Names = ""
        ' Both the start and last dates take the current time.
        Me.GasBase.Dates = Now
        Me.GasBase.Last = Now
        Me.GasBase.SerialNo = Me.SerialNumber.Read
        Me.GasBase.StationID = Me.Station
        Me.GasBase.UserID = Me.User
        Me.GasBase.FolderID = ""
        Me.GasBase.Interval = Me.IntervalTrendCycle.Read
        Me.GasBase.Sampling = 0
        Me.GasBase.BarHole = False
        Me.GasBase.Dcount = 0
        Me.GasBase.LunchBreak = 0
        Me.GasBase.LEL_lo = 0
        Me.GasBase.LEL_hi = 0
        Me.GasBase.ppm_lo = 0
        Me.GasBase.ppm_hi = 0
        Me.GasBase.vol_lo = 0
        Me.GasBase.vol_hi = 0
        Dim chIdx As Integer

        With Me
            For tmpGasNo As Integer = 0 To Me.GasLists.Length - 1
                ' ch2port gives the index into the device's read arrays, or -1. An entry with an
                ' index copies the device's read settings for that channel and is enabled;
                ' otherwise -101 and empty text mark it unused.
                chIdx = ch2port(CShort(tmpGasNo))

                If chIdx <> -1 Then
                    Me.GasLists(tmpGasNo).Names = Me.Name.Read.Data(chIdx)
                    Me.GasLists(tmpGasNo).FullScale = Me.FullScale.Read.Data(chIdx)
                    Me.GasLists(tmpGasNo).Digit = Me.Digit.Read.Data(chIdx)
                    Me.GasLists(tmpGasNo).Points = Me.Point.Read.Point(chIdx)
                    Me.GasLists(tmpGasNo).Units = g_ClsOther.CodeUnitStr(CInt(Me.Unit.Read.Data(chIdx)))
                    Me.GasLists(tmpGasNo).Warning = Me.FirstAlarm.Read.SensorValue(chIdx)
                    Me.GasLists(tmpGasNo).Alarm = Me.SecondAlarm.Read.SensorValue(chIdx)
                    Me.GasLists(tmpGasNo).Stel = Me.STELAlarm.Read.SensorValue(chIdx)
                    Me.GasLists(tmpGasNo).Twa = Me.TWAAlarm.Read.SensorValue(chIdx)

                    ' Ratio is copied only for channel index 0; other enabled entries keep
                    ' whatever Ratio they already held, since this method does not reset it for
                    ' them.
                    If chIdx = 0 Then
                        Me.GasLists(tmpGasNo).Ratio = Me.Ratio.Read.Data(chIdx)
                    End If
                    Me.GasLists(tmpGasNo).Enabled = True

                Else
                    Me.GasLists(tmpGasNo).Names = ""
                    Me.GasLists(tmpGasNo).FullScale = -101
                    Me.GasLists(tmpGasNo).Digit = -101
                    Me.GasLists(tmpGasNo).Points = -101
                    Me.GasLists(tmpGasNo).Units = ""
                    Me.GasLists(tmpGasNo).Warning = -101
                    Me.GasLists(tmpGasNo).Alarm = -101
                    Me.GasLists(tmpGasNo).Stel = -101
                    Me.GasLists(tmpGasNo).Twa = -101
                    Me.GasLists(tmpGasNo).Ratio = -101

                    Me.GasLists(tmpGasNo).Enabled = False

                End If
                ' The statistics and IR_Hi fields are reset for every entry, enabled or not.
                Me.GasLists(tmpGasNo).Avr = -101
                Me.GasLists(tmpGasNo).Max = -101
                Me.GasLists(tmpGasNo).Min = -101
                Me.GasLists(tmpGasNo).MaxDate = New Date(1900, 1, 1)
                Me.GasLists(tmpGasNo).MinDate = New Date(1900, 1, 1)
                Me.GasLists(tmpGasNo).IR_Hi_Chg = -101
                Me.GasLists(tmpGasNo).IR_Hi_FullScale = -101
                Me.GasLists(tmpGasNo).IR_Hi_Point = -101
                Me.GasLists(tmpGasNo).IR_Hi_Unit = ""

                Me.TimeCount(tmpGasNo) = 0
            Next
        End With

        cntEvent = 0
        curDate = New Date(1900, 1, 1)

        mUnitEventCount = 0
        mEventCount = 0
    End Sub

#End Region
#Region "Hist"
    Friend Overrides Sub setBumpBuffer(gasNo As Short, after_result As Single, defore_concentration As Single, judge As Single)

        Dim chIdx As Integer = ch2port(gasNo)

        ' Results are written only when the gas number maps to a port. The array row is gasNo
        ' itself, not chIdx, and only column 0 is written.
        If chIdx = -1 Then Exit Sub

        GasDataHist(gasNo, 0).After = after_result
        GasDataHist(gasNo, 0).Before = defore_concentration
        ' CInt rounds half to even, so a judge of 0.5 gives 0 and 1.5 gives 2.
        GasDataHist(gasNo, 0).BumpJudge = CInt(judge)

    End Sub
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)
        Try

            ' Clears all history first, then records one entry: the date in mDates(0), mCount 1,
            ' and column 0 for each sensor.
            ClearHistBuffer()
            mDates(0) = dates
            mCount = 1

            Dim chIdx As Integer

            With Me
                For tmpGasNo As Short = 0 To CShort(m_SensorDataCount - 1)


                    chIdx = ch2port(tmpGasNo)

                    If chIdx <> -1 Then
                        Me.GasDataHist(tmpGasNo, 0).GasName = Me.Name.Read.Data(chIdx)
                        Me.GasDataHist(tmpGasNo, 0).FullScale = Me.FullScale.Read.Data(chIdx)
                        ' Ratio is copied only for channel index 0; for other mapped sensors it
                        ' stays at the -101 set by ClearHistBuffer.
                        If chIdx = 0 Then
                            Me.GasDataHist(tmpGasNo, 0).Ratio = Me.Ratio.Read.Data(chIdx)
                        End If
                        Me.GasDataHist(tmpGasNo, 0).Digit = Me.Digit.Read.Data(chIdx)
                        Me.GasDataHist(tmpGasNo, 0).point = Me.Point.Read.Point(chIdx)
                        Me.GasDataHist(tmpGasNo, 0).unit = g_ClsOther.CodeUnitStr(CInt(Me.Unit.Read.Data(chIdx)))
                    Else
                        Me.GasDataHist(tmpGasNo, 0).GasName = ""
                        Me.GasDataHist(tmpGasNo, 0).FullScale = -101
                        Me.GasDataHist(tmpGasNo, 0).Ratio = -101
                        Me.GasDataHist(tmpGasNo, 0).Digit = -101
                        Me.GasDataHist(tmpGasNo, 0).point = -101
                        Me.GasDataHist(tmpGasNo, 0).unit = ""

                    End If
                    ' LunchBreak becomes 0 here, while ClearHistBuffer leaves -101.
                    Me.GasDataHist(tmpGasNo, 0).LunchBreak = 0
                    Me.GasDataHist(tmpGasNo, 0).IR_Hi_Chg = -101
                    Me.GasDataHist(tmpGasNo, 0).IR_Hi_FullScale = -101
                    Me.GasDataHist(tmpGasNo, 0).IR_Hi_Point = -101
                    Me.GasDataHist(tmpGasNo, 0).IR_Hi_Unit = ""
                Next
            End With


        Catch ex As Exception
g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

        End Try
    End Sub

#End Region
#Region "Events"
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date, ByVal CommonDat As String) As Integer
        Dim returnVal As Integer = -1

        ' Searches the first mEventCount slots for one with the same date whose column for this
        ' gas is still -101, so two gases with one timestamp share a slot. Example: gas 0 at 10:00
        ' creates slot 0 with gas 1 set to -101, and gas 1 at 10:00 then finds slot 0 and fills
        ' it.
        Select Case GasNo
            Case 0
                For tmpCnt As Integer = 0 To CInt(mEventCount - 1)
                    If GasEvents(tmpCnt).Dates = Dates AndAlso GasEvents(tmpCnt).Gas1Event = -101 Then
                        returnVal = tmpCnt
                        Exit For
                    End If
                Next
            Case 1
                For tmpCnt As Integer = 0 To CInt(mEventCount - 1)
                    If GasEvents(tmpCnt).Dates = Dates AndAlso GasEvents(tmpCnt).Gas2Event = -101 Then
                        returnVal = tmpCnt
                        Exit For
                    End If
                Next
        End Select

        ' With no match, including any GasNo other than 0 or 1, a new slot is appended with both
        ' columns at -101 and mEventCount grows by one, so GasEvents must have room for it.
        If returnVal < 0 Then
            returnVal = CInt(mEventCount)
            GasEvents(returnVal).Gas1Event = -101
            GasEvents(returnVal).Gas2Event = -101
            mEventCount += 1
        End If

        Select Case GasNo
            Case 0
                GasEvents(returnVal).Gas1Event = CInt(EventNo)
            Case 1
                GasEvents(returnVal).Gas2Event = CInt(EventNo)
        End Select
        ' The date, base date and common data are overwritten on every call, so a shared slot
        ' keeps the last caller's BaseDate and CommonData.
        GasEvents(returnVal).Dates = Dates
        GasEvents(returnVal).BaseDate = BaseDate
        GasEvents(returnVal).CommonData = CommonDat

        ' Returns the index of the slot used, which is always 0 or more.
        Return returnVal


    End Function
#End Region

#End Region


End Class
