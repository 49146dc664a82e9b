' Reads a docked CX2 device in full and writes its results to the station database. UpdatePortCal
' and UpdatePortBump turn the per-sensor results held in LastCalibration and LastBump into one
' UPDATE of this device's PORT row. Prepare_read reads the station, user and manufacture IDs, sets
' the cradle LEDs, and stores in intTmp whether a log download is due. getAllParameter depends on
' that field: it reads each device setting in a fixed order and sets the device clock from the PC.
' It then replaces the device's IDS, SETUP2012 and FACTORY2012 rows in one transaction, and
' downloads logs only when intTmp is 1. Both sequences share the Cradle object, whose status they
' set.
Imports System.Threading
Imports DockingE2.General
Imports DockingE2.E2


Partial Public Class CX2
    Inherits BaseDevice

#Region "\\\\\\\\\\\\\\\\\\\ Database Functions //////////////////////"

    ''' <summary>
    ''' Writes the last calibration of every sensor command slot to this device's PORT row in a
    ''' single UPDATE. For slot i, counted from 1, the columns CAL_DATE&lt;i&gt;,
    ''' CAL_BEFORE&lt;i&gt; and CAL_AFTER&lt;i&gt; take element i - 1 of the zero-based arrays in
    ''' LastCalibration.Read, each rendered by Val2SqlStr. With m_SensorCmdCount = 2 the text
    ''' becomes "UPDATE PORT SET   CAL_DATE1 = .., CAL_BEFORE1 = .., CAL_AFTER1 = ..,  CAL_DATE2 =
    ''' .., CAL_BEFORE2 = .., CAL_AFTER2 = .. WHERE ID = ..". Any exception is logged and swallowed,
    ''' so the caller gets no sign of failure.
    ''' </summary>
    Public Overrides Sub UpdatePortCal(ByVal logOleDB As OleDbCon)
        Try
            Dim strSql As String = "UPDATE PORT SET "

            ' The column suffixes run from 1 to m_SensorCmdCount, so the PORT table needs that
            ' many numbered column triples for the statement to run. If the count is zero, no
            ' assignment is added and the statement reaches ExecuteSql with nothing between SET
            ' and WHERE.
            For i As Integer = 1 To m_SensorCmdCount
                strSql &= "  CAL_DATE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1))
                strSql &= ", CAL_BEFORE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1))
                strSql &= ", CAL_AFTER" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1))
                ' A comma follows every triple but the last, so the SET list never ends with a
                ' separator before WHERE.
                strSql &= IIf(i = m_SensorCmdCount, "", ",")
            Next
            ' The row is picked by this device's ID, passed through Val2SqlStr like every value
            ' above.
            strSql &= " WHERE ID = " & logOleDB.Val2SqlStr(Me.ID)
            logOleDB.ExecuteSql(strSql)
        Catch ex As Exception
            ' Errors from building or running the statement end here. They are written to the
            ' release log with their stack trace and are not rethrown.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Has the same shape as UpdatePortCal but takes its values from LastBump.Read. The CalDate
    ''' array fills BUMP_DATE&lt;i&gt;, Before fills BUMP_RESULT&lt;i&gt; and After fills
    ''' BUMP_CONCENTRATION&lt;i&gt;. The bump record uses the same field names as the calibration
    ''' record, so this column mapping gives each value its meaning.
    ''' </summary>
    Public Overrides Sub UpdatePortBump(ByVal logOleDB As OleDbCon)
        Try
            ' Update Port Status
            Dim strSql As String = "UPDATE PORT SET "
            For i As Integer = 1 To m_SensorCmdCount
                strSql &= "  BUMP_DATE" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1))
                strSql &= ", BUMP_RESULT" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1))
                strSql &= ", BUMP_CONCENTRATION" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1))
                ' The comma rule is the same as in UpdatePortCal: with m_SensorCmdCount = 3,
                ' commas follow triples 1 and 2 only.
                strSql &= IIf(i = m_SensorCmdCount, "", ",")
            Next
            strSql &= " WHERE ID = " & logOleDB.Val2SqlStr(Me.ID)
            ' Failures are swallowed as in UpdatePortCal, so nothing tells the caller whether the
            ' PORT row changed.
            logOleDB.ExecuteSql(strSql)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "/////////////////// Device fuctions \\\\\\\\\\\\\\\\\\\\"
    ''' <summary>
    ''' Reads every setting the device exposes, sets the device clock, rewrites the device's rows in
    ''' the station database and downloads logs when Prepare_read marked them as due. It returns -9
    ''' on a database failure or a thread abort and -10 on any other exception or when the cradle
    ''' reports no communication port. Every other path assigns nothing and so returns 0.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer
        ' Set by any read that fails and by a serial number mismatch. It does not change the
        ' return value. Later, inside the database transaction, it marks the cradle STS_FAILURE
        ' and adds Message598 to the main form's log list.
        Dim bolThereWasError As Boolean = False
        ' Holds each read's status. After a failure it is reused for the status of
        ' DeviceConnectionConfirmRead. In both uses, 0 means success.
        Dim intRet As Integer
        Dim intCnt As Integer
        Dim strMsg As String
        Dim strSql As String
        ' Captured after DateTimeRead and passed to InsertDeviceLog, so this PC time dates the log
        ' row.
        Dim dtNow As DateTime
        ' Holds the duration of the log download. It is used only for the trace line at the end.
        Dim dtTmp As TimeSpan

        Try
            Call ClearHeaderBuffer()
            intRet = BatteryRead()
            ' Every read below is handled the same way. A nonzero status sets bolThereWasError and
            ' asks the cradle for its connection confirmation. The method logs, marks the cradle
            ' STS_FAILURE and returns -10 only when all of these hold: the query succeeds, its
            ' value is neither numeric nor "NOTUSED", and Message573 has text. In every other
            ' case, including a failed confirmation query, the sequence moves on to the next read.
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    ' IsNumeric decides the case. A numeric confirmation value lets the sequence
                    ' go on, and so does the literal "NOTUSED". Any other text is treated as the
                    ' missing communication port named in the comment below.
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            ' The early return sits inside this check. If Message573 has no text,
                            ' nothing is logged, the cradle status is left alone and the reads
                            ' continue.
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                ' The number in parentheses names the step: 1 for BatteryRead, 2
                                ' for StationIDRead, and so on up to 25 for DateTimeWrite. The log
                                ' line therefore shows which call triggered the port check.
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(1) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            ' Runs even after a failed battery read, as long as the port check above did not
            ' return. Each step is attempted on its own, so one failure does not skip the later
            ' settings.
            intRet = StationIDRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(2) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If
            intRet = UserIDRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(3) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            'All Gas Data
            intRet = AllGasDataRead()
            ' AllGasDataRead has to come before the loop below, which builds the sensor names from
            ' its buffer.
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(4) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If
            ' Runs whether or not AllGasDataRead succeeded, so after a failure the names come from
            ' whatever AllGasData.Read holds. Each slot becomes "name(unit)": a gas "CO" with unit
            ' "ppm" gives "CO(ppm)". An empty gas name blanks the slot instead of giving "()".
            For intCnt = 0 To SensorCount - 1
                If AllGasData.Read.GasName(intCnt) <> "" Then
                    Sensor(intCnt) = AllGasData.Read.GasName(intCnt) & "(" & AllGasData.Read.Unit(intCnt) & ")"
                Else
                    Sensor(intCnt) = ""
                End If
            Next

            'RomNumber
            intRet = RomNumberRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(5) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = ADValueRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(6) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            Else
                ' Channel 0 of the AD reading is kept as the base flow, only when ADValueRead
                ' succeeded.
                BaseFlow = ADValue.Read.Ch(0)
            End If

            ' The first and second alarm pattern reads are separate steps, 7 and 8. A failure in
            ' one still lets the other run.
            intRet = AlarmPatternRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(7) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = AlarmPattern2ndRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(8) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = VibrationRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(9) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            ' Steps 9 to 14, from vibration through language, each read one setting and share the
            ' failure handling above. None of their results is used elsewhere in this method.
            intRet = LCDBacklightTimeRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(10) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = ColdTypeRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(11) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = OxyAlarmTypeRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(12) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = PasswordOnOffRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(13) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = LanguageRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(14) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            ' DateTimeRead runs before DateTimeWrite overwrites the device clock near the end.
            ' What it reads is therefore the clock the device had on docking.
            intRet = DateTimeRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(15) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            ' Taken right after the device clock is read and before the alarm reads. This value,
            ' not the later Now passed to DateTimeWrite, is the one InsertDeviceLog receives.
            dtNow = Now

            ' The alarm thresholds, AutoCAL density and the two warm-up times, steps 16 to 22,
            ' follow the same pattern. Only the step number in the log tag changes.
            intRet = FirstAlarmRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(16) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = SecondAlarmRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(17) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = STELAlarmRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(18) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = TWAAlarmRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(19) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = AutoCALDensityRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(20) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = DispWarmUpTimeRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(21) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            intRet = WarmUpTimeRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(22) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            ' Fills LastCalibration.Read, the buffer that UpdatePortCal turns into PORT columns.
            ' If this read fails, that buffer keeps whatever it held before.
            intRet = LastCalibrationRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(23) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            ' SerialNumberRead is the last read. Its result is compared with SerialNo just after
            ' this block.
            intRet = SerialNumberRead()
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(24) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            'Same Serial Number
            If SerialNo <> SerialNumber.Read Then bolThereWasError = True

            'Datetime Write
            intRet = DateTimeWrite(Now)
            ' A mismatch between SerialNo and the serial number just read only raises
            ' bolThereWasError; it never stops the sequence. DateTimeWrite above then sets the
            ' device clock to the PC's current time. A failed write goes through the same port
            ' check as the reads, tagged 25.
            If intRet <> 0 Then
                bolThereWasError = True
                intRet = Cradle.DeviceConnectionConfirmRead
                If intRet = 0 Then
                    If IsNumeric(Cradle.DeviceConnectionConfirm.Read) = False Then
                        If Cradle.DeviceConnectionConfirm.Read <> "NOTUSED" Then
                            'No Communication Port
                            strMsg = g_ClsAppMessage.GetMessage("Message573")
                            If Not String.IsNullOrEmpty(strMsg) Then
                                strMsg = g_ClsStringHandler.FormatMessage(strMsg, Cradle.Address)
                                g_AppLog.WriteLine(String.Format("{0} - getAllParameter(25) - NO COMMUNICATION PORT {1}",
                                                                 Date.Now, Cradle.Address))
                                Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                                Return -10
                            End If
                        End If
                    End If
                End If
            End If

            ' Starts as Nothing, so the Finally below disconnects only a connection that was
            ' actually created. If the constructor throws, the exception goes straight to the
            ' outer handler, which returns -10.
            Dim objLogOleDb As OleDbCon = Nothing
            Try
                objLogOleDb = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
                ' BeginTrans sits outside the inner Try. A failure to start the transaction skips
                ' the rollback, still runs the Finally, and reaches the outer handler, which
                ' returns -10.
                objLogOleDb.BeginTrans()
                Try
                    ' The three deletes and the insert share one transaction. The device's old
                    ' IDS, SETUP2012 and FACTORY2012 rows are replaced together. When the inner
                    ' handler rolls back, they are left as they were.
                    strSql = "DELETE"
                    strSql &= " FROM IDS"
                    strSql &= " WHERE ID = " & ID
                    objLogOleDb.ExecuteSql(strSql)

                    strSql = "DELETE"
                    strSql &= " FROM SETUP2012"
                    strSql &= " WHERE ID = " & ID
                    objLogOleDb.ExecuteSql(strSql)

                    strSql = "DELETE"
                    strSql &= " FROM FACTORY2012"
                    strSql &= " WHERE ID = " & ID
                    objLogOleDb.ExecuteSql(strSql)


                    ' InsertDeviceLog runs on the same connection and transaction as the deletes.
                    ' It receives dtNow from before the alarm reads.
                    InsertDeviceLog(0, ID, objLogOleDb, dtNow)
                    ' A failed read or a serial mismatch still commits the data. Its only effects
                    ' are to flag the cradle and to add Message598, with the trimmed serial
                    ' number, to the main form's log list.
                    If bolThereWasError = True Then
                        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE

                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo))
                        g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
                    End If
                    ' Message100 is logged before CommitTrans. It appears even if the commit
                    ' itself then throws and is rolled back.
                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo))
                    g_MainForm.WriteLogList(EnumLogType.INFO, strMsg)
                    ' If the thread is aborted inside this block, the empty handler below catches
                    ' the abort, and the runtime raises it again at the end of that handler. No
                    ' commit or rollback is made in that case. Finally still disconnects, and the
                    ' outer ThreadAbortException handler takes over.
                    objLogOleDb.CommitTrans()
                Catch ex2 As ThreadAbortException
                Catch ex2 As Exception
                    ' Any other failure in the deletes, the insert or the commit is logged, rolled
                    ' back and reported with Message568. Return -9 still runs the Finally below
                    ' first.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex2.Message & ControlChars.NewLine & ex2.StackTrace)
                    objLogOleDb.RollbackTrans()
                    strMsg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
                    Return -9
                End Try
            Finally
                ' Runs on every exit from this block, including the Return -9 above, so Disconnect
                ' is called whenever a connection was created.
                If objLogOleDb IsNot Nothing Then
                    objLogOleDb.Disconnect()
                    objLogOleDb = Nothing
                End If
            End Try
            ' Me.intTmp is the field set by Prepare_read. A value of 1 means a log download is due.
            If Me.intTmp = 1 Then
                ' datetimeTmp, which Prepare_read set after ManufactureNumberRead, is reused here
                ' as the download start time.
                datetimeTmp = Now
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "S " & Now)
                ' DownloadLogs runs only after the transaction above has ended and its connection
                ' has been disconnected.
                intRet = DownloadLogs()
                ' Whole minutes, hours included, and seconds are logged. A download of 1 h 2 min 5 s
                ' appears as "62:05".
                dtTmp = Now.Subtract(datetimeTmp)
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "E " & Now)
                g_AppLog.WriteLine(AppLog.EnumLogMode.TRACE, "Download DM->PC (" & Trim(SerialNo) & ") " & Format(Int(dtTmp.TotalMinutes), "00") &
                                   ":" & Format(dtTmp.Seconds, "00"))

            End If

        Catch ex As ThreadAbortException
            ' A thread abort raised anywhere in the sequence, including one passed on from the
            ' inner handler, is reported here with Message571 filled with String171.
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"))
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
            Return -9
        Catch ex As Exception
            ' Any other exception lands here, such as one from opening the database connection. It
            ' is logged with its stack trace and reported with the generic Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
            Return -10
        End Try
    End Function

    ''' <summary>
    ''' Prepares a newly docked device. It marks it as downloading, sets the cradle LEDs, reads its
    ''' IDs, decides whether logs are due and creates the initial device log row. Read failures here
    ''' only log a message and do not stop the sequence.
    ''' </summary>
    Friend Overrides Sub Prepare_read()
        Dim intRet As Integer
        Dim strMsg As String
        ' 1 when logs are due, 2 when not. It is stored in intTmp for getAllParameter, which tests
        ' only for 1.
        Dim logsDue As Short
        Dim LastLoadDate As Date

        Status = EnumStatus.Download
        Status = EnumStatus.Download
        g_MainForm.RefreshDeviceList()
        g_MainForm.RefreshDeviceList()

        ' The CAL and BUMP LEDs are both set to blink orange. A failed LED write is reported with
        ' Message573 and the cradle address but does not stop the preparation.
        intRet = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If intRet <> 0 Then
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address)
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
        End If
        intRet = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If intRet <> 0 Then
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address)
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
        End If

        ' Each ID read reports a failure the same way and then continues. Later steps may
        ' therefore run with values left from before.
        intRet = StationIDRead()
        If intRet <> 0 Then
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address)
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
        End If
        intRet = UserIDRead()
        If intRet <> 0 Then
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address)
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
        End If
        ' datetimeTmp is set only when ManufactureNumberRead succeeds. getAllParameter overwrites
        ' it if it downloads logs.
        intRet = ManufactureNumberRead()
        If intRet <> 0 Then
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address)
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
        Else
            datetimeTmp = Now
        End If

        ' With MustReadLogs off, logs are never due and intTmp becomes 2.
        If g_Setting.MustReadLogs = True Then
            ' This lookup runs after the ID reads, even when they failed, using whatever SerialNo,
            ' Station and User hold.
            LastLoadDate = getLastLoadDate(SerialNo, Station, User)
            ' Logs are due once the interval has passed since the last load. With DownLoadInterval
            ' = 7 and a last load at 10:00 on the 1st, a Now of 10:01 on the 8th gives 1, while
            ' 09:59 that day gives 2. At exactly 10:00 the comparison is false, so logs are not
            ' yet due.
            If LastLoadDate.AddDays(g_Setting.DownLoadInterval) < Now Then
                logsDue = 1
            Else
                logsDue = 2
            End If
        Else
            logsDue = 2
        End If
        ' Stored before PreInserDeviceLog, so the object passed to it already carries the
        ' decision.
        Me.intTmp = logsDue
        intRet = PreInserDeviceLog(Me)
        ' A nonzero status from PreInserDeviceLog only writes to the debug output, and the
        ' preparation continues.
        If intRet <> 0 Then
            Debug.WriteLine("???")
        End If

        ' Runs after the log decision and reports a failure the same way as the ID reads.
        intRet = FlowValueThresholdRead()
        If intRet <> 0 Then
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address)
            g_MainForm.WriteLogList(EnumLogType.ERR, strMsg)
        End If

        ' The cradle status and error count are reset here, whatever failures were logged above.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0

        g_MainForm.RefreshDeviceList()

        ' Message068 is filled with the trimmed value of SerialNumber.Read and the cradle's
        ' CommPort.
        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), Cradle.CommPort)
        g_MainForm.WriteLogList(EnumLogType.INFO, strMsg)

    End Sub
#End Region

End Class
