' Validates and saves the settings edited on this device form, with a separate path for when only
' the memo comment changed. btnOK_Click checks the header fields and each filled sensor row's
' warning, alarm and auto-calibration values, then asks for confirmation. On Yes it writes the
' comment log, turns off the cradle's polling and shows a waiting form, and then starts tmrSave.
' tmrSave_Tick then writes the device through SettingDeviceAndInsertDeviceLog, logs the outcome,
' turns polling back on through m_PollingDevice and closes the form. The two handlers share the
' m_IsModify and m_IsModifyComment flags and the m_fmWaiting form.
Imports DockingE2.General
Imports DockingE2.Devices

Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Events "

    ''' <summary>
    ''' Handles OK by choosing one of three outcomes from the modify flags: close with nothing to
    ''' save, save only the comment, or validate and start the device save. Each validation failure
    ''' shows a message and leaves the form open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strMessage As String
        Dim result As DialogResult
        Dim intSensorCount As Integer
        Dim oDevice As BaseDevice
        Dim intRow As Integer
        Dim oRowSensor As DataGridViewRow

        Dim oConvertUnit As New ConvertUnit

        Dim strGasName As String
        Dim bIsLowToLow As Boolean
        Dim strGasUnit As String

        ' The lookup runs before the Try block, so an exception here is not caught by this
        ' handler. A Nothing result is only acted on in the settings branch.
        oDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        Try
            ' A memo edited back to its original text does not count as a comment change. With no
            ' other change, the form then simply closes.
            If m_IsModifyComment Then
                If txtMemo.Text = m_OrgMemo Then m_IsModifyComment = False
            End If

            If Not m_IsModify And Not m_IsModifyComment Then
                Me.Close()

            ElseIf Not m_IsModify And m_IsModifyComment Then
                ' Only the comment changed. Yes writes the comment log, No closes and discards,
                ' and Cancel stays on the form. A nonzero return from InsertCommentLog counts as
                ' failure and keeps the form open.
                strMessage = g_ClsAppMessage.GetMessage("Message005")
                result = MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If result = DialogResult.Cancel Then Exit Sub
                If result = DialogResult.No Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                    Exit Sub
                End If

                If InsertCommentLog() = 0 Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                    Exit Sub
                Else
                    strMessage = g_ClsAppMessage.GetMessage("Message567")
                    MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                ' The device is no longer found by its serial number, so the form closes through
                ' CloseByDeviceEject instead of validating.
                If oDevice Is Nothing Then
                    CloseByDeviceEject()
                    Exit Sub
                End If

                If txtSerialNo.Text = "" Then
                    strMessage = g_ClsAppMessage.GetMessage("Message026")
                    MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                If txtStationID.Text = "" Then
                    strMessage = g_ClsAppMessage.GetMessage("Message027")
                    MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                If txtUserID.Text = "" Then
                    strMessage = g_ClsAppMessage.GetMessage("Message028")
                    MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' A sensor row counts as filled when its full name is not the placeholder
                ' "---(---)". At least one filled row is required.
                intSensorCount = 0
                For intRow = 0 To dgvSensor.Rows.Count - 1
                    If dgvSensor.Item("SensorFullName", intRow).Value <> "---(---)" Then
                        intSensorCount += 1
                    End If
                Next
                If intSensorCount = 0 Then
                    strMessage = g_ClsAppMessage.GetMessage("Message098")
                    MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' Checks every filled row in grid order and stops at the first failing row, naming
                ' that sensor in the message. A value of "*****" in a cell means the value is
                ' absent, and that row skips any check involving it.
                For Each oRowSensor In dgvSensor.Rows
                    If oRowSensor.Cells("SensorFullName").Value <> "---(---)" Then

                        strGasName = oRowSensor.Cells("GASNAME").Value
                        strGasUnit = g_ClsOther.CodeUnitStr(oRowSensor.Cells("UNIT").Value)

                        ' The warning and alarm order is checked only when both values are
                        ' present. For example, a non-OXY row with warning 100 and alarm 50 fails
                        ' with Message621 because 100 > 50.
                        If oRowSensor.Cells("Warning").Value <> "*****" And oRowSensor.Cells("Alarm").Value <> "*****" Then
                            ' For OXY rows the required order depends on rdoL_LL. When it is
                            ' checked, the warning must not be below the alarm, so warning 18 with
                            ' alarm 19.5 fails with Message596. Otherwise the warning must not
                            ' exceed the alarm, as for other sensors.
                            If oRowSensor.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                                bIsLowToLow = rdoL_LL.Checked
                                If bIsLowToLow Then
                                    If CSng(oRowSensor.Cells("Warning").Value) < CSng(oRowSensor.Cells("Alarm").Value) Then
                                        strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message596"), oRowSensor.Cells("SensorFullName").Value, "", "")
                                        MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                Else
                                    If CSng(oRowSensor.Cells("Warning").Value) > CSng(oRowSensor.Cells("Alarm").Value) Then
                                        strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), oRowSensor.Cells("SensorFullName").Value, "", "")
                                        MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                End If
                            Else
                                If CSng(oRowSensor.Cells("Warning").Value) > CSng(oRowSensor.Cells("Alarm").Value) Then
                                    strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), oRowSensor.Cells("SensorFullName").Value, "", "")
                                    MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        End If


                        ' Auto-calibration checks run only when the warning and AUTO_CAL values
                        ' are both present. TC sensors have no auto-calibration check.
                        If oRowSensor.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                            If oRowSensor.Cells("Warning").Value <> "*****" Then
                                If oRowSensor.Cells("AUTO_CAL").Value <> "*****" Then
                                    If rdoH_HH.Checked Then
                                        ' With rdoH_HH checked, an OXY auto-calibration value has
                                        ' a fixed ceiling of 19.5, so 20.9 fails. Otherwise it
                                        ' must not exceed the row's warning value.
                                        If CSng(oRowSensor.Cells("AUTO_CAL").Value) > 19.5 Then
                                            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075"), oRowSensor.Cells("GASNAME").Value, 19.5, "")
                                            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            Exit Sub
                                        End If
                                    Else
                                        If CSng(oRowSensor.Cells("AUTO_CAL").Value) > CSng(oRowSensor.Cells("Warning").Value) Then
                                            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075"), oRowSensor.Cells("GASNAME").Value, g_ClsAppMessage.GetMessage("String042"), "")
                                            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf oRowSensor.Cells("SENSOR_TYPE").Value <> SensorTypeEnum.enumSensorTC Then
                            ' For other non-TC sensors, the auto-calibration value must be at
                            ' least the warning value. For example, warning 50 with AUTO_CAL 40
                            ' fails with Message081.
                            If oRowSensor.Cells("Warning").Value <> "*****" Then
                                If oRowSensor.Cells("AUTO_CAL").Value <> "*****" Then
                                    If CSng(oRowSensor.Cells("AUTO_CAL").Value) < CSng(oRowSensor.Cells("Warning").Value) Then
                                        strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message081"), oRowSensor.Cells("GASNAME").Value, g_ClsAppMessage.GetMessage("String042"), "")
                                        MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    End If
                Next

                ' Final confirmation, after every check has passed. No drops all edits and closes
                ' the form, and Cancel keeps the form open.
                strMessage = g_ClsAppMessage.GetMessage("Message005")
                result = MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If result = DialogResult.Cancel Then Exit Sub
                If result = DialogResult.No Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                    Exit Sub
                End If

                ' m_PollingDevice keeps the device whose cradle polling was turned off here.
                ' tmrSave_Tick can then turn polling back on even if the serial lookup fails
                ' later.
                Cursor.Current = Cursors.WaitCursor
                ' Polling stays off for the cradle until tmrSave_Tick turns it back on, whether
                ' or not the device is still found there.
                oDevice.Cradle.EnablePolling = False
                m_PollingDevice = oDevice
                ' The comment is logged before the device write. If it fails, polling is turned
                ' back on and the form stays open.
                If InsertCommentLog() <> 0 Then
                    oDevice.Cradle.EnablePolling = True
                    MessageBox.Show(g_ClsAppMessage.GetMessage("Message567"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' The waiting form is owned by this form and shown without blocking. tmrSave_Tick
                ' disposes it on every path it takes.
                m_fmWaiting = New frmWaiting
                Me.AddOwnedForm(m_fmWaiting)
                m_fmWaiting.Show()

                ' The click handler returns here. The device write happens on a later tick, after
                ' the waiting form has been shown.
                tmrSave.Enabled = True
            End If
        Catch ex As Exception
            ' Any unexpected error is logged with its stack trace and reported with a general
            ' message, and the form stays open.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region " tmrSave "
    ''' <summary>
    ''' Holds the device whose cradle polling was turned off in btnOK_Click. It is used to turn
    ''' polling back on after the save, whatever the outcome.
    ''' </summary>
    Private m_PollingDevice As BaseDevice

    ''' <summary>
    ''' Runs the device save that btnOK_Click scheduled. It then logs the outcome, refreshes the
    ''' main device list, turns cradle polling back on and closes the form, even when the write
    ''' returns an error code.
    ''' </summary>
    Private Sub tmrSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        Dim strMessage As String

        Dim oDevice As BaseDevice
        Dim intResult As Integer

        Try
            ' The timer is stopped first, so the save runs once for each time btnOK_Click enables
            ' the timer.
            tmrSave.Enabled = False

            ' The device is looked up again because it may have been removed while the timer was
            ' waiting.
            oDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
            If oDevice Is Nothing Then
                m_fmWaiting.Dispose()
                ' Polling is turned back on through the saved device, since the fresh lookup
                ' returned Nothing.
                m_PollingDevice.Cradle.EnablePolling = True
                CloseByDeviceEject()
                Exit Sub
            End If

            ' A start entry is logged before the write, using the trimmed header serial number.
            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), Trim(txtHeaderSerialNo.Text), "", "")
            g_MainForm.WriteLogList(1, strMessage)
            ' Zero means success. The codes -1, -2 and -3 each map to their own error message
            ' below.
            intResult = SettingDeviceAndInsertDeviceLog(oDevice)
            m_fmWaiting.Dispose()

            ' On failure the error is shown, but the code continues to refresh the list, clear the
            ' modify flags and close the form.
            If intResult <> 0 Then
                Select Case intResult
                    Case -1
                        strMessage = g_ClsAppMessage.GetMessage("Message061")
                    Case -2
                        strMessage = g_ClsAppMessage.GetMessage("Message059")
                    Case -3
                        strMessage = g_ClsAppMessage.GetMessage("Message025")
                End Select
                MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If oDevice Is Nothing Then
                    strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message072"), Trim(txtHeaderSerialNo.Text), Trim(txtSerialNo.Text), "")
                    g_MainForm.WriteLogList(1, strMessage)
                Else
                    strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), Trim(txtHeaderSerialNo.Text), "", "")
                    g_MainForm.WriteLogList(1, strMessage)

                    ' After a successful write, the automatic power-off deadline is pushed to the
                    ' current time plus the configured waiting period in seconds.
                    oDevice.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                End If
            End If

            ' The modify flags are cleared before closing, so closing the form does not treat the
            ' edits as unsaved.
            g_MainForm.RefreshDeviceList()

            m_IsModify = False
            m_IsModifyComment = False

            ' This is the normal place where polling, turned off in btnOK_Click, is turned back
            ' on.
            If m_PollingDevice IsNot Nothing Then m_PollingDevice.Cradle.EnablePolling = True

            Me.Close()


        Catch ex As Exception
            ' On an exception the waiting form is disposed and polling is turned back on. The form
            ' stays open with its modify flags unchanged.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            m_fmWaiting.Dispose()
            If m_PollingDevice IsNot Nothing Then m_PollingDevice.Cradle.EnablePolling = True
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region


End Class
