' Reads the full parameter set of a GX2012 device through its cradle, then replaces that device's
' rows in the local database and, when enabled, downloads its logs. getAllParameter calls many
' single-parameter read methods in a fixed order. Each returns 0 on success; a nonzero result only
' marks the run as failed, unless Cradle.DeviceConnectionConfirmRead shows the link is gone or
' NOTUSED, in which case control jumps to ReadFail. After the reads it compares the serial number,
' sets the device clock to PC time and, inside one transaction, deletes and re-logs the device's
' records. Cradle.CradleStatus and the main form's log list carry the outcome to the user.
Option Strict Off
Option Explicit On
Imports DockingE2.BaseCommunication
Imports DockingE2.General
Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' The return value is 0 whenever getAllParameter is never assigned. That covers full success,
    ''' reads that failed while the cradle stayed connected, and the ReadFail path. -9 means the
    ''' database step threw or the thread was aborted, and -10 means any other exception escaped.
    ''' The return value therefore cannot tell a partial failure from success; Cradle.CradleStatus
    ''' set to STS_FAILURE is what marks it.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer
        ' Set by any failed read, by a serial mismatch or by a failed clock write. It never stops
        ' the sequence by itself, but later turns the cradle status to failure and adds Message598
        ' to the log list.
        Dim blnHaveErr As Boolean = False
        Dim strMessageShow As String
        Dim dtmNow As Date
        Dim i As Integer
        ' Stays Nothing until the database step; the Finally checks it against Nothing, so a
        ' constructor that throws leaves nothing to disconnect.
        Dim objDeviceDB As General.OleDbCon = Nothing
        Dim dtmDateTime As Date
        ' Holds a read's status and is at once reused for the connection check, so after a failure
        ' it reflects the check, not the read.
        Dim intRet As Integer
        Dim strSQL As String
        Dim intIndex As Integer
        Dim tsElapsed As TimeSpan

        Try
            ' Every step below follows this pattern: a nonzero result sets blnHaveErr and then
            ' asks the cradle whether the device is still there. If that query fails or answers
            ' NOTUSED, the remaining reads are abandoned through ReadFail. Otherwise the failed
            ' value is left as it is and the next parameter is read. Reordering steps changes
            ' which values have been read when the sequence is cut short.
            intRet = StationIDRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                ' The cradle is queried only after a failed read, so a run where every read
                ' succeeds never checks the connection between reads.
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = UserIDRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            ' AllGasDataRead has to come before the Sensor loop below, which builds its labels
            ' from AllGasData.Read.
            intRet = AllGasDataRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            ' Builds one display label per sensor slot, e.g. GasName "CO" with Unit "ppm" gives
            ' "CO(ppm)"; a slot with an empty gas name gets an empty label. The loop also runs
            ' when AllGasDataRead failed with the cradle still connected, and then uses whatever
            ' AllGasData.Read already holds. It indexes GasName, Unit and Sensor from 0 to
            ' SensorCount - 1.
            For i = 0 To SensorCount - 1
                If AllGasData.Read.GasName(i) <> "" Then
                    Sensor(i) = AllGasData.Read.GasName(i) & "(" & AllGasData.Read.Unit(i) & ")"
                Else
                    Sensor(i) = ""
                End If
            Next

            intRet = RomNumberRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = SUMValueRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = FlowValueThresholdRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = PressureOffsetRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = ADValueRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            Else
                ' BaseFlow is copied from channel 0 only when ADValueRead succeeded.
                BaseFlow = ADValue.Read.Ch(0)
            End If

            intRet = FlammablePatternRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = FlammableNewRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = AlarmPatternRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = CalibrationIntervalRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = CalibrationReminderRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = CalibrationPeriodCheckMethodRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = IntervalTrendCycleRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = IDVisibleOnOffRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = LaunchBreakOnOffRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = AlarmSilenceOnOffRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = ConfirmationBeepRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = DataLogOverwriteOnOffRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = LCDBacklightTimeRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = ZeroFollowerRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = OxyAlarmTypeRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = DemandZeroSpanFCDispRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = LBModeRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = PasswordSetRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = AutoZeroRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = LanguageRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = BatteryRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = BumpCondRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = STEL_TWAFunctionRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = AlarmFunctionRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = HcTableNoRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            ' Reads five table entries, indexes 1 through 5, each passed as a Short. A failed
            ' index is flagged and the loop moves on to the next one, while a lost connection
            ' leaves the loop through ReadFail.
            For intIndex = 1 To 5
                intRet = HcTableRead(CShort(intIndex))
                If intRet <> 0 Then
                    blnHaveErr = True
                    intRet = Cradle.DeviceConnectionConfirmRead()
                    If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        GoTo ReadFail
                    End If
                End If
            Next intIndex

            intRet = SPENoRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = DispPeakBarRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = ppmAutoRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = CustomizeRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = BumpReminderRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = BumpIntervalRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = BumpPeriodCheckMethodRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = BumpFuncRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = BumpLimitChekALLRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = CalLimitChekALLRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = PumpOffDisplayRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = DataLogClearRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = ShDryRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            ' The device's own time is read here, before DateTimeWrite further down overwrites it
            ' with the PC clock.
            intRet = DateTimeRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            ' Stamped after the device clock is read and before the alarm and calibration reads,
            ' then passed to InsertDeviceLog as the time of this reading.
            dtmDateTime = Now

            intRet = FirstAlarmRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = SecondAlarmRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = STELAlarmRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = TWAAlarmRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = AutoCALDensityRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = LastCalibrationRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = LastBumpRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            intRet = SerialNumberRead()
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            ' A mismatch between SerialNo and the serial number just read only flags the run as
            ' failed. The database rows are still replaced, matched on ID rather than on either
            ' serial.
            If SerialNo <> SerialNumber.Read Then
                blnHaveErr = True
            End If

            ' Takes a fresh Now, separate from dtmDateTime, so the two times differ by however
            ' long the alarm and calibration reads took. A failed write is handled like any failed
            ' read.
            dtmNow = Now
            intRet = DateTimeWrite(dtmNow)
            If intRet <> 0 Then
                blnHaveErr = True
                intRet = Cradle.DeviceConnectionConfirmRead()
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    GoTo ReadFail
                End If
            End If

            Try
                ' The database is touched only after all device reads and the clock write are
                ' done. The Finally below disconnects it on every exit from this block, including
                ' the Exit Function in the inner Catch.
                objDeviceDB = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
                ' The three deletes and the log insert share this transaction, so they take effect
                ' together at CommitTrans or are undone together by RollbackTrans.
                objDeviceDB.BeginTrans()

                Try
                    ' Clears this device's existing rows from IDS, SETUP2012 and FACTORY2012,
                    ' matched on ID, before InsertDeviceLog is called with the same ID.
                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM IDS"
                    strSQL = strSQL & " WHERE ID = " & ID
                    objDeviceDB.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM SETUP2012"
                    strSQL = strSQL & " WHERE ID = " & ID
                    objDeviceDB.ExecuteSql(strSQL)

                    strSQL = "DELETE"
                    strSQL = strSQL & " FROM FACTORY2012"
                    strSQL = strSQL & " WHERE ID = " & ID
                    objDeviceDB.ExecuteSql(strSQL)

                    ' Gets the open connection, so its writes fall inside the same transaction,
                    ' and dtmDateTime, so the entry carries the time of the reading rather than
                    ' the time of the write.
                    InsertDeviceLog(0, ID, objDeviceDB, dtmDateTime)

                    ' A run with flagged errors is still committed. It is only reported as a
                    ' failure through the cradle status and Message598, and Message100 is logged
                    ' after it in both cases.
                    If blnHaveErr Then
                        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                        strMessageShow = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, strMessageShow)
                    End If

                    strMessageShow = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                    g_MainForm.WriteLogList(1, strMessageShow)
                    objDeviceDB.CommitTrans()
                Catch exThread As System.Threading.ThreadAbortException
                Catch ex As Exception
                    ' Any other database error is logged with its stack trace, the transaction is
                    ' rolled back and -9 is returned. Values already read stay in the object's
                    ' fields, and the log download is skipped.
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & Chr(13) & Chr(10) & ex.StackTrace)
                    objDeviceDB.RollbackTrans()
                    strMessageShow = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, strMessageShow)
                    getAllParameter = -9
                    Exit Function
                End Try
            Finally
                ' Runs on every path out of the database block. This includes a
                ' ThreadAbortException, which .NET raises again at the end of the empty inner
                ' Catch, so the outer handler still reports it and returns -9.
                If Not objDeviceDB Is Nothing Then
                    objDeviceDB.Disconnect()
                    objDeviceDB = Nothing
                End If
            End Try

            ' The log download runs only when intTmp equals 1, and only after the commit
            ' succeeded, because both failure branches above exit first. DownloadLogs' result goes
            ' into intRet but changes neither the return value nor the cradle status here.
            If intTmp = 1 Then
                ' datetimeTmp marks the start. The S and E lines log the raw start and end times,
                ' and the third line logs the elapsed time.
                datetimeTmp = Now
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "S " & Now)
                intRet = DownloadLogs()
                tsElapsed = Now.Subtract(datetimeTmp)
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "E " & Now)
                ' Whole minutes, hours included, and seconds are shown, e.g. 75 seconds prints as
                ' 01:15 and 1 h 2 min 5 s as 62:05.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "Download DM->PC (" & Trim(SerialNo) & ") " & _
                Format(Int(tsElapsed.TotalMinutes), "00") & ":" & Format(tsElapsed.Seconds, "00"))
            End If
        Catch exThread As System.Threading.ThreadAbortException
            ' Reached on a thread abort anywhere in the outer block, including one raised again by
            ' the inner handler. The user sees Message571 filled with String171, and -9 is
            ' returned, the same code as a database failure.
            strMessageShow = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, strMessageShow)
            getAllParameter = -9
            Exit Function
        Catch ex As Exception
            ' Any other exception, from a read method, the clock write or the download, is logged
            ' in release mode with its stack trace and returns -10. The cradle status is not
            ' changed on this path.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & Chr(13) & Chr(10) & ex.StackTrace)
            strMessageShow = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strMessageShow)
            getAllParameter = -10
            Exit Function
        End Try
        ' Normal completion returns 0, because getAllParameter is not assigned on this path even
        ' when blnHaveErr was set.
        Exit Function
' Every jump for a lost or NOTUSED connection lands here. That path skips the serial check, the
' clock write, the database replacement and the log download. The normal path exits before
' this label.
ReadFail:
        ' Nothing is written to the database on this path, so the existing rows for ID stay in
        ' place. The function still returns 0; only the cradle status and Message598 show the
        ' failure.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
        strMessageShow = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
        g_MainForm.WriteLogList(1, strMessageShow)

    End Function

End Class
