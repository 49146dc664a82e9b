' Sends the settings edited on this form to a connected Series03 device and records the result,
' and handles the form's buttons, closing and input checks. SettingDeviceAndInsertDeviceLog checks
' the serial number, then writes each setting in a fixed order and stops at the first failure.
' Only after the final EEPROM write does it open the database and log the device. InsertCommentLog
' saves the memo and operator for record m_ID in one transaction. The default buttons fill alarm
' columns from lookup tables, the change handlers set m_IsModify, and the eject path clears the
' modify flags before closing the form.
#Region " Imports "

Imports DockingE2.General

#End Region

Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form

#Region " Setting Device And Insert Device Log "

    ''' <summary>
    ''' Returns 0 when every write and the log insert succeed, -2 when the device reports a serial
    ''' number other than the one this form holds, and -1 on any other failure or exception. Writes
    ''' are not rolled back, so a failure partway leaves the earlier settings on the device while
    ''' the later ones are never sent.
    ''' </summary>
    Private Function SettingDeviceAndInsertDeviceLog(ByRef dev As Series03) As Integer
        ' Passed as the second argument of DemandZeroSpanFCDispWrite, so that option is written as
        ' 0 on every save, whatever the form shows.
        Const SPAN_FC_DISP_OFF As Integer = 0

        Dim intRtn As Integer

        Dim lngDeviceID As Long
        Dim db As OleDbCon

        Dim strDate As String
        Dim strTime As String
        ' Holds one threshold per sensor command slot and is reused for each alarm kind below.
        ' Every loop fills all of its elements, so no value carries over from the previous kind.
        Dim arrAlarm(dev.SensorCmdCount - 1) As Single

        Dim objCradle As Cradle03
        Dim soresp As BaseCommunication.StructureCommandResponse3

        'Firstly, must validating serial number of device
        intRtn = dev.SerialNumberRead
        ' This check runs before the Try, so a device that cannot report its serial number returns
        ' -1 before anything is written or logged.
        If intRtn <> 0 Then
            Return -1
        ElseIf dev.SerialNo <> dev.SerialNumber.Read Then
            Return -2
        End If

        ' The connection is created only after all device writes succeed, so the Finally
        ' disconnects only when it was actually opened.
        db = Nothing

        Try

            'WriteLogList 
            g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " start")

            intRtn = dev.UserIDWrite(txtUserID.Text)
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.StationIDWrite(txtStationID.Text)
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.AlarmPatternWrite(CheckFactoryValue(FactoryEnums.enumAlarmPattern))
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.AlarmPattern2ndWrite(CheckFactoryValue(FactoryEnums.enumAlarmPattern2nd))
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.IntervalTrendCycleWrite(nudSamInterval.Value)
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.CalibrationReminderWrite(CheckSetupValue(SetupEnums.enumCalLimDisp))
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.CalibrationPeriodCheckMethodWrite(CheckSetupValue(SetupEnums.enumCalLimCheck))
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.CalibrationIntervalWrite(nudCalInterval.Value)
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.AutoCalTimeWrite(CheckSetupValue(SetupEnums.enumCaltime))
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.SpanAllowDispWrite(CheckSetupValue(SetupEnums.enumSpanAllowance))
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.ConfirmationBeepWrite(CheckSetupValue(SetupEnums.enumConfirmation))
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.DataLogOverwriteOnOffWrite(CheckSetupValue(SetupEnums.enumLogOverWrite))
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.LCDBacklightTimeWrite(nudBacklight.Value)
            If intRtn <> 0 Then
                Return -1
            End If

            ' The oxygen alarm type is sent only to OX-03 units, and the TWA setting below only to
            ' HS-03 and CO-03, so other models skip these commands.
            If dev.Model = "OX-03" Then
                intRtn = dev.OxyAlarmTypeWrite(CheckOtherValue(OtherEnums.enumOXYPattern))
                If intRtn <> 0 Then
                    Return -1
                End If
            End If

            If dev.Model = "HS-03" Or dev.Model = "CO-03" Then

                intRtn = dev.TWAisAmountWrite(CheckOtherValue(OtherEnums.enumTWAtype))
                If intRtn <> 0 Then
                    Return -1
                End If
            End If

            'Gas information setting
            Dim arrGasNameA(dev.SensorCmdCount - 1) As String
            Dim arrUnitA(dev.SensorCmdCount - 1) As String
            Dim arrFullScaleA(dev.SensorCmdCount - 1) As String
            Dim arrDigitA(dev.SensorCmdCount - 1) As String

            ' Fills every slot with asterisks, four for name and unit and five for full scale and
            ' digit, so slots with no assigned sensor still send fixed-width fields.
            For i As Integer = 0 To arrGasNameA.GetUpperBound(0)
                arrGasNameA(i) = "".PadRight(4, "*")
                arrUnitA(i) = "".PadRight(4, "*")
                arrFullScaleA(i) = "".PadRight(5, "*")
                arrDigitA(i) = "".PadRight(5, "*")
            Next

            ' Reads grid rows by index, so the grid must hold at least SensorCmdCount rows. Rows
            ' showing "---(---)" keep their asterisk placeholders.
            For i As Integer = 0 To dev.SensorCmdCount - 1
                If Me.dgvSensor.Rows(i).Cells("SensorFullName").Value <> "---(---)" Then
                    arrGasNameA(i) = CStr(Me.dgvSensor.Rows(i).Cells("GASNAME").Value)
                    arrUnitA(i) = g_ClsOther.CodeUnitStr( _
                                            CInt(Me.dgvSensor.Rows(i).Cells("UNIT").Value))
                    ' Full scale is formatted using the sensor's DIGIT value, and the digit field
                    ' is formatted against itself. Both strings therefore share the same
                    ' resolution.
                    arrFullScaleA(i) = g_ClsOther.DigitToFormat( _
                                            CSng(Me.dgvSensor.Rows(i).Cells("FULL_SCALE").Value), _
                                            CSng(Me.dgvSensor.Rows(i).Cells("DIGIT").Value), True)
                    arrDigitA(i) = g_ClsOther.DigitToFormat( _
                                            CSng(Me.dgvSensor.Rows(i).Cells("DIGIT").Value), _
                                            CSng(Me.dgvSensor.Rows(i).Cells("DIGIT").Value), True)
                End If
            Next
            ' All four arrays go in one call, indexed by sensor slot, so their order must match
            ' the grid row order.
            intRtn = dev.AllGasDataWrite(arrGasNameA, arrUnitA, arrFullScaleA, arrDigitA)
            If intRtn <> 0 Then
                Return -1
            End If

            For i As Integer = 0 To dev.SensorCmdCount - 1
                ' Any blank or non-numeric grid cell becomes enumGasEventNODATA in place of a
                ' threshold, so the device receives a marker rather than a number.
                If IsNumeric(Me.dgvSensor.Rows(i).Cells("Warning").Value) = True Then
                    arrAlarm(i) = Me.dgvSensor.Rows(i).Cells("Warning").Value
                Else
                    arrAlarm(i) = enumGasEventNODATA
                End If
            Next
            intRtn = dev.FirstAlarmWrite(arrAlarm)
            If intRtn <> 0 Then
                Return -1
            End If
            For i As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Rows(i).Cells("Alarm").Value) = True Then
                    arrAlarm(i) = Me.dgvSensor.Rows(i).Cells("Alarm").Value
                Else
                    arrAlarm(i) = enumGasEventNODATA
                End If
            Next
            intRtn = dev.SecondAlarmWrite(arrAlarm)
            If intRtn <> 0 Then
                Return -1
            End If
            For i As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Rows(i).Cells("STEL").Value) = True Then
                    arrAlarm(i) = Me.dgvSensor.Rows(i).Cells("STEL").Value
                Else
                    arrAlarm(i) = enumGasEventNODATA
                End If
            Next
            intRtn = dev.STELAlarmWrite(arrAlarm)
            If intRtn <> 0 Then
                Return -1
            End If
            For i As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Rows(i).Cells("TWA").Value) = True Then
                    arrAlarm(i) = Me.dgvSensor.Rows(i).Cells("TWA").Value
                Else
                    arrAlarm(i) = enumGasEventNODATA
                End If
            Next
            intRtn = dev.TWAAlarmWrite(arrAlarm)
            If intRtn <> 0 Then
                Return -1
            End If
            For i As Integer = 0 To dev.SensorCmdCount - 1
                If IsNumeric(Me.dgvSensor.Rows(i).Cells("AUTO_CAL").Value) = True Then
                    arrAlarm(i) = Me.dgvSensor.Rows(i).Cells("AUTO_CAL").Value
                Else
                    arrAlarm(i) = enumGasEventNODATA
                End If
            Next
            intRtn = dev.AutoCALDensityWrite(arrAlarm)
            If intRtn <> 0 Then
                Return -1
            End If

            '-----------------------------------------------
            objCradle = CType(dev.Cradle, Cradle03)
            ' Sends "01" to the cradle display between the gas data writes and the remaining
            ' settings.
            intRtn = objCradle.RefreshDisplay("01")

            intRtn = dev.AutoZeroWrite(CheckSetupValue(SetupEnums.enumAutoZero))
            If intRtn <> 0 Then
                Return -1
            End If

            '------------------Password-----------------------------

            intRtn = dev.PasswordProtectionWrite(CheckSetupValue(SetupEnums.enumPasswordProtect), txtUserPasswd.Text)
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.PasswordSetWrite(CheckSetupValue(SetupEnums.enumUseUserPassword), Me.txtUserPasswd.Text)
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.PasswordWrite(txtUserPasswd.Text)
            If intRtn <> 0 Then
                Return -1
            End If
            '--------------------------------------------------------------

            intRtn = dev.DemandZeroSpanFCDispWrite(CheckSetupValue(SetupEnums.enumDemandZero), SPAN_FC_DISP_OFF)
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.LanguageWrite(CheckOtherValue(OtherEnums.enumSpecType))
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.BumpFuncWrite(CheckOtherValue(OtherEnums.enumBumpFunction))
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.BumpReminderWrite(CheckSetupValue(SetupEnums.enumBumpLimDisp))
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.BumpIntervalWrite(nudBumpInterval.Value)
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.BumpPeriodCheckMethodWrite(CheckSetupValue(SetupEnums.enumBumpLimCheck))
            If intRtn <> 0 Then
                Return -1
            End If

            ' The after-bump calibration checkbox is sent as 1 when checked and 0 when not, after
            ' the time, threshold and calibration values, which are converted to integers.
            intRtn = dev.BumpCondWrite(CInt(nudBumpTime.Value), _
                                       CInt(Me.nudBumpThreshold.Value), _
                                       CInt(Me.nudCalAfterBump.Value), _
                                       IIf(Me.chkCalAfterBump.Checked, 1, 0))
            If intRtn <> 0 Then
                Return -1
            End If
            ' Sends the combo box's SelectedIndex, so the order of its items decides the value the
            ' device receives.
            intRtn = dev.AfterFailWrite(cmbFailAct.SelectedIndex)
            If intRtn <> 0 Then
                Return -1
            End If
            intRtn = dev.AutoWakeUPWrite(CheckSetupValue(SetupEnums.enumAutoWakeUP))
            If intRtn <> 0 Then
                Return -1
            End If

            ' Daily wake-up sends the date part as "000000". Otherwise it sends the picked date as
            ' yyMMdd, and the time is then appended as HHmm. A daily wake at 07:30 therefore
            ' becomes "0000000730".
            If rdoDaily.Checked = True Then
                strDate = "000000"
            Else
                strDate = Format(dtpDate.Value, "yyMMdd")
            End If

            strTime = Format(dtpTime.Value, "HHmm")

            intRtn = dev.AutoWakeUpTimeWrite(strDate & strTime)
            If intRtn <> 0 Then
                Return -1
            End If

            ' Writes the auto-calibration time again, this time from nudCalTime, after the earlier
            ' write that used the setup option value.
            intRtn = dev.AutoCalTimeWrite(CInt(nudCalTime.Value))
            If intRtn <> 0 Then
                Return -1
            End If

            intRtn = dev.BuzzerSelectionWrite(CheckSetupValue(SetupEnums.enumBuzzerSelect))
            If intRtn <> 0 Then
                Return -1
            End If

            ' The sensor start date is sent as six characters in yyMMdd form.
            strDate = Format(dtpSensorStart.Value, "yyMMdd")
            intRtn = dev.StartDateWrite(strDate)
            If intRtn <> 0 Then
                Return -1
            End If

            ' The serial number is written from the text box near the end, after all other
            ' settings have been accepted.
            intRtn = dev.SerialNumberWrite(txtSerialNo.Text)
            If intRtn <> 0 Then
                Return -1
            End If

            ' This is the last device command. The database log below is reached only when it
            ' returns 0.
            intRtn = dev.EEPROMWrite()
            If intRtn <> 0 Then
                Return -1
            End If

            'Insert Data to Device Log Table
            db = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            ' Takes the next ID from the shared g_deviceID counter and advances it, so each insert
            ' in this session gets a new value.
            lngDeviceID = g_deviceID
            g_deviceID += 1

            dev.InsertDeviceLog(1, lngDeviceID, db, Now)
            ' A successful write clears a cradle FAILURE status back to NORMAL, and the main
            ' form's device list is refreshed to show the change.
            If dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then
                dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL

                g_MainForm.RefreshDeviceList()
            End If

            g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " end")
            'WriteLogList End
            Return 0

        Catch ex As Exception
            ' Any exception is written to the release log with its stack trace and reported to the
            ' caller as -1, the same as a failed write.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, _
                                        ex.Message & vbCrLf & ex.StackTrace)
            Return -1
        Finally
            If Not db Is Nothing Then
                db.Disconnect()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 after the update commits, or -1 after logging and rolling back a failed update. An
    ''' exception while connecting or starting the transaction is not caught here and reaches the
    ''' caller, though the Finally still disconnects.
    ''' </summary>
    Private Function InsertCommentLog() As Integer

        Dim strSQL As String
        Dim db As OleDbCon = Nothing

        Try
            db = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            db.BeginTrans()

            Try
                strSQL = "UPDATE IDS "
                strSQL &= " SET "
                ' The memo, operator and ID values go through Val2SqlStr rather than being
                ' concatenated raw into the UPDATE text.
                strSQL &= " [NOTE] = " & db.Val2SqlStr(txtMemo.Text)
                strSQL &= " , OPERATOR = " & db.Val2SqlStr(txtOperator.Text)
                strSQL &= " WHERE ID = " & db.Val2SqlStr(m_ID)

                db.ExecuteSql(strSQL)

                db.CommitTrans()

                Return 0
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, _
                                        ex.Message & vbCrLf & ex.StackTrace)

                ' Rollback runs only for failures after BeginTrans, so the NOTE and OPERATOR
                ' columns are either both updated or both left unchanged.
                db.RollbackTrans()
                Return -1
            End Try

        Finally
            If Not db Is Nothing Then
                db.Disconnect()
            End If
        End Try

    End Function

#End Region

#Region " Load Factory Defaults "

    ''' <summary>
    ''' Copies factory alarm values into each assigned sensor row. The values are matched by sensor
    ''' ID against g_Setting.AlarmRefference, and only the first matching row is used.
    ''' </summary>
    Private Sub btnLoadFactoryDefaults_Click(ByVal sender As Object, _
                                              ByVal e As System.EventArgs) Handles btnLoadFactoryDefaults.Click
        Try
            Dim dr As DataRow
            Dim drv As DataView

            drv = New DataView

            drv.Table = g_Setting.AlarmRefference

            For Each dr In dgvSensor.Rows
                ' Rows showing "---(---)" have no sensor assigned and are left untouched.
                If dr.Item("SensorFullName") <> "---(---)" Then
                    ' Filters the view to the current sensor ID, so the view's Count tells whether
                    ' reference data exists for it. Rows with no match keep their present values.
                    drv.RowFilter = "ID = '" & dr.Item("Sensor ID") & "'"

                    If drv.Count > 0 Then
                        dr.Item("1st Alarm") = drv.Item(0).Item("1stAlarm")
                        dr.Item("2nd Alarm") = drv.Item(0).Item("2ndAlarm")
                        dr.Item("TWA Alarm") = drv.Item(0).Item("TWAAlarm")
                        dr.Item("STEL Alarm") = drv.Item(0).Item("STELAlarm")
                        dr.Item("Concentration") = drv.Item(0).Item("Concentration")
                    End If
                End If
            Next

            drv = Nothing

        Catch ex As Exception
            ' Any failure is logged and the user sees the generic Message000 error. Rows already
            ' updated before the failure keep their new values.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, _
                                          ex.Message & vbCrLf & ex.StackTrace)

            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

#End Region

#Region " Load Default "
    ''' <summary>
    ''' Works like the factory default handler, but it reads from g_Setting.DefaultAlarmSetting, so
    ''' the same five alarm and concentration columns are filled with the user's saved defaults.
    ''' </summary>
    Private Sub btnLoadUserDefaults_Click(ByVal sender As Object, _
                                          ByVal e As System.EventArgs) Handles btnLoadUserDefaults.Click
        Try
            Dim dr As DataRow
            Dim drv As DataView

            drv = New DataView

            drv.Table = g_Setting.DefaultAlarmSetting

            For Each dr In Me.dgvSensor.Rows
                If dr.Item("SensorFullName") <> "---(---)" Then
                    drv.RowFilter = "ID = '" & dr.Item("Sensor ID") & "'"


                    If drv.Count > 0 Then
                        dr.Item("1st Alarm") = drv.Item(0).Item("1stAlarm")
                        dr.Item("2nd Alarm") = drv.Item(0).Item("2ndAlarm")
                        dr.Item("TWA Alarm") = drv.Item(0).Item("TWAAlarm")
                        dr.Item("STEL Alarm") = drv.Item(0).Item("STELAlarm")
                        dr.Item("Concentration") = drv.Item(0).Item("Concentration")
                    End If
                End If
            Next

            drv = Nothing

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, _
                                        ex.Message & vbCrLf & ex.StackTrace)

            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
#End Region

#Region " Click Cancel "

    Private Sub btnCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Detaches this form from its owner and disposes it. Main-form polling is turned back on only
    ''' if the OK button is still enabled when the form closes.
    ''' </summary>
    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        Me.Owner.RemoveOwnedForm(Me)

        If btnOK.Enabled = True Then
            g_MainForm.PollingEnable(True)
        End If

        Me.Dispose()
    End Sub

#End Region

#Region " Close By Device Eject "

    ''' <summary>
    ''' Brings the form to the front and disables it so nothing can be edited. It then shows a
    ''' notice that closes itself after 10 seconds, clears the modify flags and closes the form.
    ''' </summary>
    Public Sub CloseByDeviceEject()

        Me.Visible = True

        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        Else
            Activate()
        End If

        Enabled = False

        ' The "10" put into the message matches CloseSecond below, so the countdown text and the
        ' timer agree.
        Dim strMsg As String = g_ClsStringHandler.FormatMessage _
                                    (g_ClsAppMessage.GetMessage("Message042"), "10", "", "")
        With New frmTimingDialog
            .Message1 = g_ClsAppMessage.GetMessage("Message041")
            .Message2 = strMsg
            .CloseSecond = 10
            .ShowDialog(Me)
        End With

        ' Both flags are cleared before Close, so any check of them while closing finds no pending
        ' edits after the device has been removed.
        m_IsModify = False
        m_IsModifyComment = False

        Enabled = True
        Me.Close()

    End Sub

#End Region

#Region " When Click RadioButton "
    ''' <summary>
    ''' Any click on one of these radio buttons marks the settings as modified. The flag is set even
    ''' when the choice does not actually change.
    ''' </summary>
    Private Sub rdoClick(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles rdoL_LL.Click, rdoCalLimitTypeDisable.Click, _
                            rdoCalLimitTypeEnable.Click, rdoCalLimitTypeNone.Click, _
                            rdoL_H.Click, _
                            rdoBumpLimitTypeDisable.Click, rdoBumpLimitTypeEnable.Click, _
                            rdoBumpLimitTypeNone.Click, rdoH_HH.Click

        m_IsModify = True
    End Sub
#End Region

#Region " When Check Box Check Changed "

    ''' <summary>
    ''' Marks the settings as modified whenever one of these checkboxes changes.
    ''' chkTrurnOffProtection is hooked through CheckStateChanged rather than CheckedChanged.
    ''' </summary>
    Private Sub CheckBoxModify_CheckedChanged(ByVal sender As System.Object, _
                                              ByVal e As System.EventArgs) _
            Handles chkAlarmLatching2nd.CheckedChanged, chkAutoZero.CheckedChanged, _
                    chkDemanZero.CheckedChanged, _
                    chkAlarmLatching.CheckedChanged, chkBeep.CheckedChanged, _
                    chkEnablePasswd.CheckedChanged, chkBuzzerSelect.CheckedChanged, _
                    chkDispMaxSpan.CheckedChanged, chkLogOverwirte.CheckedChanged, _
                    chkTrurnOffProtection.CheckStateChanged, chkTWApattern.CheckedChanged, _
                    chkAutoWakeup.CheckedChanged, chkBumpRemainder.CheckedChanged, _
                    chkCalAfterBump.CheckedChanged, chkCalLimitDisp.CheckedChanged

        m_IsModify = True

    End Sub

#End Region

#Region " Modify NumericUpDown Value "
    ''' <summary>
    ''' Moves in-between values onto the next allowed interval: 15 goes to 10, 50 to 30, 40 or 170
    ''' to 60, 70 or 290 to 180, 190 or 590 to 300, and 310 to 600. Setting Value raises this event
    ''' again. The new value matches no moving case, or only case 10, so the chain stops after one
    ''' extra call.
    ''' </summary>
    Private Sub nudSamInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudSamInterval.ValueChanged
        Select Case CInt(sender.Value)
            'Interval
            Case 10
                'ok
            Case 15
                sender.Value = 10
            Case 20
                'ok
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
#End Region

#Region " Validating NumericUpDown Value "
    ''' <summary>
    ''' Shared by the backlight and calibration-time controls. Text that the helper rejects, checked
    ''' with a length of 4, brings up Message073. The control is then reset to its minimum and focus
    ''' is kept there, so the user cannot leave it.
    ''' </summary>
    Private Sub nudBacklight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBacklight.Validating, nudCalTime.Validating
        Dim strMsg As String
        Dim nud As NumericUpDown = CType(sender, NumericUpDown)

        If g_ClsOther.IsAlphaNumeric(nud.Text, 4) = False Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")

            MessageBox.Show(strMsg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

            nud.Text = nud.Minimum

            e.Cancel = True
        ElseIf CInt(nud.Text) < nud.Minimum Then
            nud.Text = nud.Minimum
        ElseIf CInt(nud.Text) > nud.Maximum Then
            nud.Text = nud.Maximum
        End If
    End Sub

    ''' <summary>
    ''' Applies the same checks as the shared handler above, but only to nudBumpInterval, and it
    ''' refers to that control directly rather than through sender.
    ''' </summary>
    Private Sub nudBumpInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpInterval.Validating
        Dim msg As String

        If g_ClsOther.IsAlphaNumeric(nudBumpInterval.Text, 4) = False Then
            msg = g_ClsAppMessage.GetMessage("Message073")

            MessageBox.Show(msg, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

            nudBumpInterval.Text = nudBumpInterval.Minimum

            e.Cancel = True
        ElseIf CInt(nudBumpInterval.Text) < nudBumpInterval.Minimum Then
            nudBumpInterval.Text = nudBumpInterval.Minimum
        ElseIf CInt(nudBumpInterval.Text) > nudBumpInterval.Maximum Then
            nudBumpInterval.Text = nudBumpInterval.Maximum
        End If

    End Sub
#End Region

End Class
