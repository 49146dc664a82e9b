' Reads a long, fixed sequence of settings and records from the connected instrument through the
' cradle, then sets the instrument clock, replaces this device's rows in the local database and,
' when intTmp is 1, downloads its logs. Each read method returns 0 on success. A nonzero result
' flags the session as a retry error and triggers a cradle connection check, and the whole
' sequence stops only if that check fails or reports "NOTUSED". Read results land in members such
' as AllGasData, ADValue and SerialNumber, which later steps in this method use. After the reads,
' the device rows are deleted and re-logged inside one transaction, and the cradle status and the
' log list show whether any step failed.
Imports System.Data.SqlClient
Imports System.IO.Ports

Partial Public Class Series03
    Inherits BaseDevice

    ''' <summary>
    ''' Returns -9 when the database block throws or the thread is aborted, and -10 on any other
    ''' exception. Otherwise it returns the Integer default 0, including when a failed connection
    ''' check ends the sequence early. Order matters in places: AllGasDataRead comes before the
    ''' Sensor labels, DateTimeRead before datetimeConnect is taken, and SerialNumberRead before the
    ''' serial comparison and the clock write.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer

        ' Becomes True on any failed step that did not end the function, and nothing here sets it
        ' back to False. The remaining reads and the database update still run. At the end it puts
        ' the cradle into STS_FAILURE and adds Message598 to the log list.
        Dim blnRetryErr As Boolean = False
        Dim strMessageTmp As String
        ' Local PC time taken right after the instrument clock is read. It is handed to
        ' InsertDeviceLog as the connection time.
        Dim datetimeConnect As DateTime
        Dim intCnt As Integer
        Dim datetimeWrite As DateTime
        Dim intRet As Integer
        Dim strSql As String
        Dim spantmp As TimeSpan
        Dim datetime2 As DateTime

        Try
            ' Every read below follows the same pattern. On a nonzero result the retry flag is
            ' set, and intRet is then overwritten by the connection confirmation, so the read's
            ' own error code is not kept. Only when the confirmation fails or its Read value is
            ' "NOTUSED" does the function leave, skipping all later reads, the clock write and the
            ' database update. Otherwise the next read runs.
            intRet = StationIDRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = UserIDRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            ' Fills AllGasData.Read, whose GasName and Unit arrays supply the Sensor labels built
            ' just below.
            intRet = AllGasDataRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            ' Builds one label per sensor slot as the gas name followed by its unit in
            ' parentheses. For example, GasName "CO" with Unit "ppm" gives "CO(ppm)". A slot with
            ' an empty gas name gets an empty label, and its unit is ignored. The loop also runs
            ' after a failed AllGasDataRead whose connection check passed, and then uses whatever
            ' AllGasData.Read holds at that point.
            For intCnt = 0 To Me.SensorCount - 1
                If AllGasData.Read.GasName(intCnt) <> "" Then
                    Me.Sensor(intCnt) = AllGasData.Read.GasName(intCnt) & "(" & AllGasData.Read.Unit(intCnt) & ")"
                Else
                    Me.Sensor(intCnt) = ""
                End If
            Next
            intRet = RomNumberRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = SUMValueRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = ADValueRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            Else
                ' Channel 0 of the values from ADValueRead becomes BaseFlow, only when that read
                ' succeeded.
                BaseFlow = ADValue.Read.Ch(0)
            End If
            intRet = AlarmPatternRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = AlarmPattern2ndRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = AutoStopTimeRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = AutoResetRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = CalibrationIntervalRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = CalibrationReminderRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = CalibrationPeriodCheckMethodRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = IntervalTrendCycleRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = ConfirmationBeepRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = DataLogOverwriteOnOffRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = LCDBacklightTimeRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            ' The oxygen alarm type is read only for model "OX-03". Other models skip this step,
            ' so it can neither fail nor set the retry flag for them.
            If Model = "OX-03" Then
                intRet = OxyAlarmTypeRead()
                If intRet <> 0 Then
                    blnRetryErr = True
                    intRet = Cradle.DeviceConnectionConfirmRead
                    If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        Exit Function
                    End If
                End If
            End If
            intRet = DemandZeroSpanFCDispRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = AutoZeroRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = PasswordSetRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = PasswordProtectionRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = LanguageRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = SPENoRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = BumpCondRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = BumpReminderRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = BumpIntervalRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = BumpPeriodCheckMethodRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = BumpFuncRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = BuzzerSelectionRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = SpanAllowDispRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = AfterFailRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = StartDateRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            ' TWAisAmountRead runs only for models "HS-03" and "CO-03". Or evaluates both
            ' comparisons, which has no side effect here because both are plain string
            ' comparisons.
            If Model = "HS-03" Or Model = "CO-03" Then
                intRet = TWAisAmountRead()
                If intRet <> 0 Then
                    blnRetryErr = True
                    intRet = Cradle.DeviceConnectionConfirmRead
                    If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        Exit Function
                    End If
                End If
            End If
            intRet = AutoWakeUPRead() 'Add for logger
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = Me.AutoWakeUpTimeRead() 'Add for logger
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = AutoCalTimeRead() 'Add for logger
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            ' Runs before DateTimeWrite further down, so it sees the instrument clock as it was on
            ' arrival rather than the PC time written later.
            intRet = DateTimeRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            datetimeConnect = Now
            intRet = FirstAlarmRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = SecondAlarmRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = STELAlarmRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = TWAAlarmRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            intRet = AutoCALDensityRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = LastCalibrationRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = LastBumpRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            intRet = SerialNumberRead()
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If
            ' SerialNo, held by this object, is compared with the serial just read from the
            ' instrument. A mismatch only flags a retry error; the clock write and the replacement
            ' of the database rows under ID still go ahead.
            If SerialNo <> SerialNumber.Read Then blnRetryErr = True
            datetimeWrite = Now
            ' Writes the PC's current time to the instrument. A failure here is handled exactly
            ' like a failed read.
            intRet = Me.DateTimeWrite(datetimeWrite)
            If intRet <> 0 Then
                blnRetryErr = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Function
                End If
            End If

            ' Declared before the Try so that the Finally can reach it. It stays Nothing if the
            ' constructor throws, and the Finally checks for that before disconnecting.
            Dim clsDB As General.OleDbCon = Nothing
            Try
                clsDB = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                ' The three deletes and the device log insert share one transaction. They are
                ' committed together, or rolled back together when the inner handler catches an
                ' ordinary exception.
                clsDB.BeginTrans()
                Try
                    ' Removes this device's rows from IDS, SETUP2012 and FACTORY2012 by ID before
                    ' InsertDeviceLog runs on the same connection. The ID is placed into each
                    ' statement as text through CStr.
                    strSql = "DELETE"
                    strSql = strSql & " FROM IDS"
                    strSql = strSql & " WHERE ID = " & CStr(ID)
                    clsDB.ExecuteSql(strSql)
                    strSql = "DELETE"
                    strSql = strSql & " FROM SETUP2012"
                    strSql = strSql & " WHERE ID = " & CStr(ID)
                    clsDB.ExecuteSql(strSql)
                    strSql = "DELETE"
                    strSql = strSql & " FROM FACTORY2012"
                    strSql = strSql & " WHERE ID = " & CStr(ID)
                    clsDB.ExecuteSql(strSql)
                    ' The first argument is passed as 0, and datetimeConnect is passed as the
                    ' connection time. Because the call runs inside the open transaction, an
                    ' exception from it also rolls back the deletes.
                    InsertDeviceLog(0, ID, clsDB, datetimeConnect)
                    ' The failure status and Message598 are set before the commit. If the commit
                    ' then throws, the rollback path logs Message568, and the cradle status stays
                    ' at failure.
                    If blnRetryErr Then
                        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                        strMessageTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, strMessageTmp)
                    End If
                    ' Message100 with the trimmed serial is logged for every session that reaches
                    ' this point, including sessions flagged as retry errors.
                    strMessageTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                    g_MainForm.WriteLogList(1, strMessageTmp)
                    ' Commit is the last step of the inner Try. A ThreadAbortException raised
                    ' before it goes to the empty handler below, and the runtime raises it again
                    ' at the end of that handler. It therefore reaches the outer abort handler,
                    ' with neither commit nor rollback called here.
                    clsDB.CommitTrans()
                Catch eAbort As Threading.ThreadAbortException
                Catch ex As Exception
                    ' Any ordinary exception from the deletes, the insert, the logging or the
                    ' commit ends here. Its details go to the application log, the transaction is
                    ' rolled back, Message568 is shown, and -9 is returned. This skips the log
                    ' download, while the Finally still disconnects.
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    clsDB.RollbackTrans()
                    strMessageTmp = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, strMessageTmp)
                    Return -9
                End Try
            Finally
                ' Runs on every exit from the database block, including the Return -9 above. It
                ' disconnects whenever the connection object was created and then drops the
                ' reference.
                If Not (clsDB Is Nothing) Then
                    clsDB.Disconnect()
                    clsDB = Nothing
                End If
            End Try

            ' The log download runs only when intTmp is 1, and only after the database changes are
            ' committed. Its return value in intRet does not change this function's result.
            If intTmp = 1 Then
                ' datetimeTmp and intTmp are not declared in this method. datetimeTmp holds the
                ' start time from which the elapsed span of the download is measured.
                datetimeTmp = Now
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "S " & CStr(Now))
                ' The "S" and "E" debug lines bracket this call with their own Now readings. These
                ' are separate from the span computed from datetimeTmp and datetime2.
                intRet = DownloadLogs()
                datetime2 = Now
                ' Subtracting the start from the end gives the download duration. Its TotalMinutes
                ' and Seconds parts feed the formatted timing line below.
                spantmp = datetime2.Subtract(datetimeTmp)
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "E " & CStr(Now))
                ' Whole minutes, hours included, and seconds are printed. A 75 second download
                ' prints "01:15", and one of 1 h 2 min 5 s prints "62:05".
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "Download DM->PC (" & Trim(SerialNo) & ") " & Format(Int(spantmp.TotalMinutes), "00") & ":" & Format(spantmp.Seconds, "00"))
            End If

        Catch eAbort As Threading.ThreadAbortException
            ' Reached by a thread abort anywhere in the sequence, including one raised again from
            ' the database block. Message571 is filled with the String171 text and logged, and -9
            ' is returned, the same code as a database failure.
            strMessageTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, strMessageTmp)
            Return -9
        Catch ex As Exception
            ' Handles any other exception outside the database block, which can only come from the
            ' read sequence, the clock write or the log download. The message and stack trace go
            ' to the application log, the generic Message000 is shown, and -10 is returned.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMessageTmp = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strMessageTmp)
            Return -10
        End Try

    End Function

End Class
