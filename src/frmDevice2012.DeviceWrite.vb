' Pushes the settings edited on this form into a GX2012 device, then records the write in the
' database. SettingDeviceAndInsertDeviceLog reads the form's controls and grids and sends them to
' the device one command at a time. It waits for the device to confirm, then inserts a device log
' row through an OleDb connection. InsertCommentLog saves the memo and operator fields to the same
' database, and two buttons copy stored alarm defaults into the sensor grid. The remaining
' handlers set the shared m_IsModify flag, snap the sampling interval to allowed values, and
' handle closing the form, including closing it when the device is ejected.
Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form

    '*********
    Private Function SettingDeviceAndInsertDeviceLog(ByRef dev As GX2012) As Integer

        ' Returns 0 on success, -2 when the device's serial number differs from dev.SerialNo, and
        ' -1 on a failed read, any failed write, a timeout or an exception. Writes run in a fixed
        ' order and stop at the first nonzero result, so settings before the failing command may
        ' already be on the device.
        Dim mAlarmValue() As Single
        Dim mConnection As General.OleDbCon
        Dim mMessage As String
        Dim mResult As Integer
        Dim mTimeOver As Date

        Dim mIdList() As String
        Dim mDataLogID As Long

        Dim mNamePtr() As String
        Dim mUnitPtr() As String
        Dim mFullScalePtr() As String
        Dim mDigitPtr() As String


        ' Sized once to the device's sensor count and reused for the warning, alarm, STEL, TWA and
        ' auto-cal writes. Each loop fills every slot, so no value carries over from the previous
        ' write.
        ReDim mAlarmValue(dev.SensorCmdCount - 1)

        mConnection = Nothing
        ' The serial number is read and compared before anything is written, so a device that is
        ' not the one this form was opened for is never changed.
        mResult = dev.SerialNumberRead
        If mResult <> 0 Then
            Return -1
        Else
            If dev.SerialNo <> dev.SerialNumber.Read Then
                Return -2
            End If
        End If


        Dim mSerialNumberChange As Boolean
        mSerialNumberChange = False
        If Me.txtSerialNo.Text <> dev.SerialNo Then
            mSerialNumberChange = True
        End If

        ' Every Return inside this Try still runs the Finally block, but mConnection stays Nothing
        ' until the device has confirmed the write, so the early returns have nothing to
        ' disconnect.
        Try
            '----Write To Device Start

            g_MainForm.WriteLogList(2, "Write to " & Trim(Me.txtSerialNo.Text) & " start")

            ' The single-ID overload sends the combo box's current user, and the array overload
            ' below sends the whole list.
            mResult = dev.UserIDWrite(Me.cmbUserID.Text)
            If (mResult <> 0) Then
                Return -1
            End If

            ' Column 1 of each grid row holds the ID. An empty grid gives ReDim(-1), a zero-length
            ' array, so an empty list is still sent.
            ReDim mIdList(Me.dgvUser.Rows.Count - 1)

            For mloop As Integer = 0 To Me.dgvUser.Rows.Count - 1
                mIdList(mloop) = CStr(Me.dgvUser.Item(1, mloop).Value)
            Next

            mResult = dev.UserIDWrite(mIdList)
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.StationIDWrite(Me.cmbStationID.Text)
            If (mResult <> 0) Then
                Return -1
            End If

            ' The station list is built the same way as the user list, from column 1 of
            ' dgvStation.
            ReDim mIdList(Me.dgvStation.Rows.Count - 1)

            For mloop As Integer = 0 To Me.dgvStation.Rows.Count - 1
                mIdList(mloop) = CStr(Me.dgvStation.Item(1, mloop).Value)
            Next

            mResult = dev.StationIDWrite(mIdList)
            If (mResult <> 0) Then
                Return -1
            End If


            mResult = dev.AlarmPatternWrite(Me.CheckFactoryValue(FactoryEnums.enumAlarmPattern))
            If (mResult <> 0) Then
                Return -1
            End If

            'Sampling Interval
            mResult = dev.IntervalTrendCycleWrite(nudSamInterval.Value)
            If (mResult <> 0) Then
                Return -1
            End If

            'UserLevelID ID Visible On/Off
            mResult = dev.IDVisibleOnOffWrite(Me.CheckSetupValue(SetupEnums.enumIdDisplay))
            If (mResult <> 0) Then
                Return -1
            End If

            'CalReminder
            mResult = dev.CalibrationReminderWrite(Me.CheckSetupValue(SetupEnums.enumCalLimDisp))
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.CalibrationPeriodCheckMethodWrite(Me.CheckSetupValue(SetupEnums.enumCalLimCheck))
            If (mResult <> 0) Then
                Return -1
            End If


            ' When this property holds -1 the command is skipped, and the same guard is used for
            ' the bump-limit and pump-off settings below.
            If (dev.CalLimitChekALL <> -1) Then
                mResult = dev.CalLimitChekALLWrite(Me.CheckSetupValue(SetupEnums.enumCalLimCheckGas))
                If (mResult <> 0) Then
                    Return -1
                End If
            End If

            mResult = dev.CalibrationIntervalWrite(nudCalInterval.Value)
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.LaunchBreakOnOffWrite(Me.CheckFactoryValue(FactoryEnums.enumLunchBreak))
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.AlarmSilenceOnOffWrite(Me.CheckFactoryValue(FactoryEnums.enumAlarmSilence))
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.ConfirmationBeepWrite(Me.CheckSetupValue(SetupEnums.enumConfirmation))
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.DataLogOverwriteOnOffWrite(Me.CheckSetupValue(SetupEnums.enumLogOverWrite))
            If (mResult <> 0) Then
                Return -1
            End If

            'BucklightTimer
            mResult = dev.LCDBacklightTimeWrite(nudBacklight.Value)
            If (mResult <> 0) Then
                Return -1
            End If

            'Oxy
            mResult = dev.OxyAlarmTypeWrite(Me.CheckOtherValue(OtherEnums.enumOXYPattern))
            If (mResult <> 0) Then
                Return -1
            End If


            ' Every slot starts as a run of asterisks: 10 for the name, 4 for the unit, and 5 each
            ' for full scale and digit. Rows left unfilled are still sent with the expected width.
            ReDim mNamePtr(dev.SensorCmdCount - 1)
            ReDim mUnitPtr(dev.SensorCmdCount - 1)
            ReDim mFullScalePtr(dev.SensorCmdCount - 1)
            ReDim mDigitPtr(dev.SensorCmdCount - 1)

            For mLoop As Integer = 0 To mNamePtr.GetUpperBound(0)
                mNamePtr(mLoop) = "".PadRight(10, "*")
                mUnitPtr(mLoop) = "".PadRight(4, "*")
                mFullScalePtr(mLoop) = "".PadRight(5, "*")
                mDigitPtr(mLoop) = "".PadRight(5, "*")
            Next

            ' Rows whose SensorFullName is "---(---)" keep their asterisk placeholders. For
            ' example, on a four-sensor device with slot 2 empty, slot 2 is sent as "**********" /
            ' "****" / "*****" / "*****".
            For mLoop As Integer = 0 To dev.SensorCmdCount - 1
                If Me.dgvSensor.Item("SensorFullName", mLoop).Value <> "---(---)" Then
                    mNamePtr(mLoop) = CStr(Me.dgvSensor.Item("GASNAME", mLoop).Value)
                    mUnitPtr(mLoop) = g_ClsOther.CodeUnitStr(CInt(Me.dgvSensor.Item("UNIT", mLoop).Value))
                    ' Full scale is formatted using the row's DIGIT value, and the next line
                    ' passes DIGIT as both arguments, so it is formatted at its own resolution.
                    mFullScalePtr(mLoop) = g_ClsOther.DigitToFormat(CSng(Me.dgvSensor.Item("FULL_SCALE", mLoop).Value), CSng(Me.dgvSensor.Item("DIGIT", mLoop).Value), True)
                    mDigitPtr(mLoop) = g_ClsOther.DigitToFormat(CSng(Me.dgvSensor.Item("DIGIT", mLoop).Value), CSng(Me.dgvSensor.Item("DIGIT", mLoop).Value), True)
                End If
            Next

            ' All four arrays go out in one command, with index i describing sensor i in each
            ' array.
            mResult = dev.AllGasDataWrite(mNamePtr, mUnitPtr, mFullScalePtr, mDigitPtr)
            If (mResult <> 0) Then
                Return -1
            End If

            ' The table number is written only when slot 0 or slot 4 holds a real gas name. If
            ' both still hold the 10-asterisk placeholder, the write is skipped.
            If mNamePtr(0) = "".PadRight(10, "*") AndAlso mNamePtr(4) = "".PadRight(10, "*") Then
            Else

                '***********start
                'Write FJU
                mResult = dev.HcTableNoWrite(mHcTableNo)
                If (mResult <> 0) Then
                    Return -1
                End If

            End If

            ' A cell passes IsNumeric only when it holds a number, so blank or text cells fall
            ' into the Else branch.
            For mLoop As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Item("Warning", mLoop).Value) Then
                    mAlarmValue(mLoop) = Me.dgvSensor.Item("Warning", mLoop).Value
                Else
                    ' Non-numeric cells are sent as -121, so every slot gets a value and the
                    ' array keeps SensorCmdCount entries.
                    mAlarmValue(mLoop) = enumGasEventNODATA
                End If
            Next

            mResult = dev.FirstAlarmWrite(mAlarmValue)
            If (mResult <> 0) Then
                Return -1
            End If

            For mLoop As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Item("Alarm", mLoop).Value) Then
                    mAlarmValue(mLoop) = Me.dgvSensor.Item("Alarm", mLoop).Value
                Else
                    mAlarmValue(mLoop) = enumGasEventNODATA
                End If
            Next

            mResult = dev.SecondAlarmWrite(mAlarmValue)
            If (mResult <> 0) Then
                Return -1
            End If

            For mLoop As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Item("STEL", mLoop).Value) Then
                    mAlarmValue(mLoop) = Me.dgvSensor.Item("STEL", mLoop).Value
                Else
                    mAlarmValue(mLoop) = enumGasEventNODATA
                End If
            Next

            mResult = dev.STELAlarmWrite(mAlarmValue)
            If (mResult <> 0) Then
                Return -1
            End If

            For mLoop As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Item("TWA", mLoop).Value) Then
                    mAlarmValue(mLoop) = Me.dgvSensor.Item("TWA", mLoop).Value
                Else
                    mAlarmValue(mLoop) = enumGasEventNODATA
                End If
            Next

            mResult = dev.TWAAlarmWrite(mAlarmValue)
            If (mResult <> 0) Then
                Return -1
            End If

            'FlammabeLow
            mResult = dev.LBModeWrite(Me.CheckFactoryValue(FactoryEnums.enumLcBhMode), CheckFactoryValue(FactoryEnums.enumBhTime), CheckFactoryValue(FactoryEnums.enumLcBuzzer))
            If (mResult <> 0) Then
                Return -1
            End If

            ' Auto-cal concentrations use the same fill rule as the four alarm levels above.
            For mLoop As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Item("AUTO_CAL", mLoop).Value) Then
                    mAlarmValue(mLoop) = Me.dgvSensor.Item("AUTO_CAL", mLoop).Value
                Else
                    mAlarmValue(mLoop) = enumGasEventNODATA
                End If
            Next

            mResult = dev.AutoCALDensityWrite(mAlarmValue)
            If (mResult <> 0) Then
                Return -1
            End If


            mResult = dev.FlammablePatternWrite(Me.CheckFactoryValue(FactoryEnums.enumHcPattern), 0)
            If (mResult <> 0) Then
                Return -1
            End If

            'Backlight
            Dim pCradle As CradleGX2012
            ' The cradle display is refreshed here, but mResult is overwritten by the next write
            ' without being checked.
            pCradle = dev.Cradle
            mResult = pCradle.RefreshDisplay("01")

            'DataLog Clear
            mResult = dev.DataLogClearWrite(Me.CheckFactoryValue(FactoryEnums.enumLogaClearDisplay))
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.AutoZeroWrite(Me.CheckSetupValue(SetupEnums.enumAutoZero))
            If (mResult <> 0) Then
                Return -1
            End If

            ' The enable flag and password go out together. The following PasswordWrite sends the
            ' same text again on its own.
            mResult = dev.PasswordSetWrite(Me.CheckSetupValue(SetupEnums.enumUseUserPassword), Me.txtUserPasswd.Text)
            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.PasswordWrite(txtUserPasswd.Text)


            If (mResult <> 0) Then
                Return -1
            End If


            mResult = dev.DemandZeroSpanFCDispWrite(CheckSetupValue(SetupEnums.enumDemandZero), 0)


            If (mResult <> 0) Then
                Return -1
            End If

            mResult = dev.LanguageWrite(CheckOtherValue(OtherEnums.enumSpecType))
            If (mResult <> 0) Then
                Return -1
            End If


            mResult = dev.DispPeakBarWrite(CheckOtherValue(OtherEnums.enumPeakBarDisplay))
            If (mResult <> 0) Then
                Return -1
            End If


            mResult = dev.ppmAutoWrite(CheckFactoryValue(FactoryEnums.enumLC_PpmAuto))
            If (mResult <> 0) Then
                Return -1
            End If

            'AlarmFunction
            mResult = dev.AlarmFunctionWrite(CheckOtherValue(OtherEnums.enumAlarmOnOff))
            If (mResult <> 0) Then
                Return -1
            End If

            'STEL_TWAFunction
            mResult = dev.STEL_TWAFunctionWrite(CheckOtherValue(OtherEnums.enumStelTwaOnOff))
            If (mResult <> 0) Then
                Return -1
            End If

            'Bump Test
            mResult = dev.BumpFuncWrite(Me.CheckOtherValue(OtherEnums.enumBumpFunction))
            If (mResult <> 0) Then
                Return -1
            End If

            'Need Bump Reminder
            mResult = dev.BumpReminderWrite(CheckSetupValue(SetupEnums.enumBumpLimDisp))
            If (mResult <> 0) Then
                Return -1
            End If

            'Bump Test Interval Check
            If (dev.BumpLimitChekALL <> -1) Then
                ' The bump-limit write is only sent when BumpLimitChekALL is not -1.
                mResult = dev.BumpLimitChekALLWrite(CheckSetupValue(SetupEnums.enumBumpLimCheckGas))
                If (mResult <> 0) Then
                    Return -1
                End If
            End If

            mResult = dev.BumpIntervalWrite(nudBumpInterval.Value)
            If (mResult <> 0) Then
                Return -1
            End If

            'Bump Test Interval Check Method
            mResult = dev.BumpPeriodCheckMethodWrite(Me.CheckSetupValue(SetupEnums.enumBumpLimCheck))
            If (mResult <> 0) Then
                Return -1
            End If


            ' The arguments are the bump time, the threshold truncated to Integer, the
            ' cal-after-bump value, and 1 or 0 from the checkbox.
            mResult = dev.BumpCondWrite(nudBumpTime.Value, CInt(Me.nudBumpThreshold.Value), Me.nudCalAfterBump.Value, CInt(IIf(chkCalAfterBump.Checked, 1, 0)))
            If (mResult <> 0) Then
                Return -1
            End If


            If (dev.PumpOffDisplay <> -1) Then

                mResult = dev.PumpOffDisplayWrite(CheckSetupValue(SetupEnums.enumPumpOffDisplay))
                If (mResult <> 0) Then
                    Return -1
                End If

            End If

            ' The serial number goes out last, just before EEPROMWrite. Any earlier failure
            ' returns before the serial number is changed.
            mResult = dev.SerialNumberWrite(Me.txtSerialNo.Text)
            If (mResult <> 0) Then
                Return -1
            End If

            '设置完毕


            mResult = dev.EEPROMWrite()
            If (mResult <> 0) Then
                Return -1
            End If

            ' The device is polled for "DW" completion once a second for up to one minute.
            mTimeOver = Now.AddMinutes(1)

            Do While Now < mTimeOver
                If dev.CheckComplete("DW") Then
                    Exit Do
                End If
                System.Threading.Thread.Sleep(1000)
                ' DoEvents keeps the form painting and responsive while this thread sleeps between
                ' polls.
                System.Windows.Forms.Application.DoEvents()
            Loop

            '----Write To Device End

            If (Now > mTimeOver) Then
                ' This branch is reached only when the loop ran out of time rather than exiting on
                ' completion. The header serial number is logged at level 1 in message Message627.
                mMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message627"), Trim(Me.txtHeaderSerialNo.Text), "", "")
                g_MainForm.WriteLogList(1, mMessage)
                Return -1
            End If

            ' The database connection is opened only after the device has confirmed the write, so
            ' a device failure never opens one.
            mConnection = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            '----Insert Device Log Start
            mDataLogID = g_deviceID
            ' The log row takes the current counter value, and the counter moves on by one so the
            ' next log gets a new ID.
            g_deviceID = g_deviceID + 1
            dev.InsertDeviceLog(1, mDataLogID, mConnection, Now)
            '----Insert Device Log End

            If dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then
                ' A successful write clears a cradle marked as failed and refreshes the main list,
                ' so the failure mark disappears there.
                dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                g_MainForm.RefreshDeviceList()
            End If

            g_MainForm.WriteLogList(2, "Write to " & Trim(Me.txtSerialNo.Text) & " end")


            Return 0


        Catch ex As Exception
            ' The exception is only logged, and control falls through the Finally block to the
            ' Return -1 below.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Exit Try
        Finally

            If mConnection IsNot Nothing Then
                mConnection.Disconnect()
            End If

        End Try

        ' This line is reached only after an exception, because every other path returns inside
        ' the Try.
        Return -1

    End Function

    ''' <summary>
    ''' Returns 0 when the memo and operator are saved to the IDS row for m_ID, and -1 when the
    ''' update fails and is rolled back. Errors from opening the connection or starting the
    ''' transaction have no Catch here and reach the caller, with the Finally block still
    ''' disconnecting.
    ''' </summary>
    Private Function InsertCommentLog() As Integer

        Dim mConnection As General.OleDbCon
        Dim mSql As String

        mConnection = Nothing

        Try
            mConnection = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            mConnection.BeginTrans()

            Try

                ' Each value is turned into a SQL literal by Val2SqlStr. The statement updates
                ' only the row whose ID equals m_ID.
                mSql = "UPDATE IDS "
                mSql = mSql & " SET "
                mSql = mSql & " [NOTE] = " & mConnection.Val2SqlStr(Me.txtMemo.Text) & " , " _
                & "OPERATOR = " & mConnection.Val2SqlStr(Me.txtOperator.Text)
                mSql = mSql & " WHERE ID = " & mConnection.Val2SqlStr(Me.m_ID)
                mConnection.ExecuteSql(mSql)

                ' The commit comes before the device lookup below, so a failure after it cannot
                ' roll the update back.
                mConnection.CommitTrans()

                Dim mDevice As BaseDevice
                mDevice = g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text)

                Exit Try

            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                ' Rollback happens inside the inner Catch, while the transaction is still open,
                ' before the Finally block disconnects.
                mConnection.RollbackTrans()
                Return -1
            End Try

        Finally
            If mConnection IsNot Nothing Then
                mConnection.Disconnect()
            End If
        End Try

        ' This line is reached after a commit, because the inner Catch returns -1 itself.
        Return 0

    End Function

    '*********
    Private Sub btnLoadFactoryDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFactoryDefaults.Click

        ' Copies reference alarm values from g_Setting.AlarmRefference into each sensor row that
        ' has a sensor fitted. Any exception is logged and reported with message Message000.
        Dim mDataRow As DataRow
        Dim mDataView As DataView
        Dim mMsg As String

        Try
            mDataView = New DataView
            mDataView.Table = g_Setting.AlarmRefference

            ' Placeholder rows ("---(---)") are skipped. A row whose Sensor ID has no match in the
            ' table keeps its current values, and a row with several matches takes the first one.
            For Each mDataRow In Me.dgvSensor.Rows
                If mDataRow("SensorFullName") <> "---(---)" Then
                    ' The filter compares ID as a quoted string, so for Sensor ID 12 it becomes ID
                    ' = '12'.
                    mDataView.RowFilter = "ID = '" & mDataRow("Sensor ID") & "'"
                    If mDataView.Count > 0 Then
                        mDataRow("1st Alarm") = mDataView(0)("1stAlarm")
                        mDataRow("2nd Alarm") = mDataView(0)("2ndAlarm")
                        mDataRow("TWA Alarm") = mDataView(0)("TWAAlarm")
                        mDataRow("STEL Alarm") = mDataView(0)("STELAlarm")
                        mDataRow("Concentration") = mDataView(0)("Concentration")
                    End If
                End If
            Next

            mDataView = Nothing

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            mMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(mMsg, _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Does the same as the factory-defaults button, but reads from g_Setting.DefaultAlarmSetting.
    ''' </summary>
    Private Sub btnLoadUserDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadUserDefaults.Click

        Dim mDataRow As DataRow
        Dim mDataView As DataView
        Dim mMsg As String

        Try

            mDataView = New DataView
            mDataView.Table = g_Setting.DefaultAlarmSetting

            For Each mDataRow In Me.dgvSensor.Rows
                If mDataRow("SensorFullName") <> "---(---)" Then
                    mDataView.RowFilter = "ID = '" & mDataRow("Sensor ID") & "'"
                    If mDataView.Count > 0 Then
                        mDataRow("1st Alarm") = mDataView(0)("1stAlarm")
                        mDataRow("2nd Alarm") = mDataView(0)("2ndAlarm")
                        mDataRow("TWA Alarm") = mDataView(0)("TWAAlarm")
                        mDataRow("STEL Alarm") = mDataView(0)("STELAlarm")
                        mDataRow("Concentration") = mDataView(0)("Concentration")
                    End If
                End If
            Next

            mDataView = Nothing

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            mMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(mMsg, _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Detaches the form from its owner and disposes it once it is closed. Main-form polling is
    ''' switched back on only while btnOK is enabled.
    ''' </summary>
    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        Me.Owner.RemoveOwnedForm(Me)

        If btnOK.Enabled = True Then
            g_MainForm.PollingEnable(True)
        End If
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Shows a timing dialog over this form for 10 seconds, then closes the form. Message042 is
    ''' formatted with "10" to match CloseSecond.
    ''' </summary>
    Public Sub CloseByDeviceEject()
        Dim mMessage As String
        Dim mTimeDialog As frmTimingDialog

        ' The form is made visible and restored or activated first so the dialog appears over it.
        ' It is disabled while the dialog runs so no further edits can be made.
        Me.Visible = True

        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.Activate()
        End If

        Me.Enabled = False


        mMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")
        mTimeDialog = New frmTimingDialog
        mTimeDialog.Message1 = g_ClsAppMessage.GetMessage("Message041")
        mTimeDialog.Message2 = mMessage
        mTimeDialog.CloseSecond = 10
        mTimeDialog.ShowDialog(Me)

        ' Both modification flags are cleared before Close, so the form closes with no
        ' pending-edit state.
        m_IsModify = False
        m_IsModifyComment = False

        Me.Enabled = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Any of these radio buttons being clicked marks the form as modified. The handler does not
    ''' check whether the selection actually changed.
    ''' </summary>
    Private Sub rdoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoL_H.Click, rdoL_LL.Click, rdoH_HH.Click, rdoCalLimitTypeDisable.Click, rdoCalLimitTypeEnable.Click, rdoCalLimitTypeNone.Click, rdoBumpLimitTypeDisable.Click, rdoBumpLimitTypeEnable.Click, rdoBumpLimitTypeNone.Click
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Any listed checkbox changing marks the form as modified, including changes made from code.
    ''' </summary>
    Private Sub CheckBoxModify_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIDDisp.CheckedChanged, chkAlarmSilence.CheckedChanged, chkEnablePasswd.CheckedChanged, chkAutoZero.CheckedChanged, chkAlarmLatching.CheckedChanged, chkCalLimitDisp.CheckedChanged, chkLogOverwirte.CheckedChanged, chkLogaClear.CheckedChanged, chkCalAfterBump.CheckedChanged, chkBumpRemainder.CheckedChanged, chkDemanZero.CheckedChanged, chkBeep.CheckedChanged, chkPeakBar.CheckedChanged, chkLeakBuzzer.CheckedChanged, chkAutoPpm.CheckedChanged, chkStelTwa.CheckedChanged, chkAlarm.CheckedChanged, chkLunchBreak.CheckedChanged, chkPumpDisp.CheckedChanged
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Snaps the sampling interval to allowed values. For example, 15 becomes 10, 50 becomes 30, 40
    ''' or 170 becomes 60, 70 or 290 becomes 180, 190 or 590 becomes 300, and 310 becomes 600.
    ''' </summary>
    Private Sub nudSamInterval_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSamInterval.ValueChanged

        ' Setting sender.Value raises this event again with the new value. None of the target
        ' values 10, 30, 60, 180, 300 or 600 has a reassigning case, so the second pass only sets
        ' m_IsModify.
        Select Case CInt(sender.Value)
            Case 10

            Case 15
                sender.Value = 10
            ' A value of 20 matches this empty case and stays unchanged.
            Case 20
            Case 50
                sender.Value = 30
            Case 40, 170
                sender.Value = 60
            Case 70, 290
                sender.Value = 180
            Case 190, 590
                sender.Value = 300
            Case 310
                sender.Value = 600
        End Select

        m_IsModify = True

    End Sub

End Class
