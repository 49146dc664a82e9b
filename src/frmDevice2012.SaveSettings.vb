' Saves the device settings form when OK is pressed: it decides whether only the memo changed,
' checks the header fields and the sensor grid, asks for confirmation, then passes the device
' write to a timer. btnOK_Click stops cradle polling, records that cradle in m_SaveCradle, writes
' the comment log, shows a waiting form and starts tmrSave. tmrSave_Tick finds the device again by
' its header serial number, runs SettingDeviceAndInsertDeviceLog, reports the result, turns
' polling back on and closes the form. The two handlers share m_IsModify, m_IsModifyComment,
' m_fmWaiting and m_SaveCradle, so the tick relies on the click having set them first.
Imports DockingE2.General

Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ' Cradle whose polling was switched off in btnOK_Click for the pending save.
    Private m_SaveCradle As BaseCradle

    ''' <summary>
    ''' Checks run in a fixed order, and the first one that fails shows its message and returns. The
    ''' form then stays open with its edits so the user can correct them and press OK again.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        '--------------------------------
        'Initialize
        '--------------------------------
        Dim cls As New ConvertUnit
        ' The device is looked up here but only required after the memo-only path, so a memo can
        ' still be saved when the device is no longer found.
        Dim device As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        Try

            'ıB@ͭƐB΂݂ݒnX
            If m_IsModifyComment = True Then
                ' A memo that was edited and then set back to its original text counts as
                ' unchanged, so no save prompt appears for it.
                If Me.txtMemo.Text = Me.m_OrgMemo Then
                    m_IsModifyComment = False
                End If
            End If


            ' With neither flag set there is nothing to save, and the form closes without asking.
            If m_IsModify = False And m_IsModifyComment = False Then
                Me.Close()
                Exit Sub
            End If

            '=================================================================================
            'u {݂̃̃R[ĝGRXLwG׸ں°bZ[Wo͂OKNŉBvs΍
            '=================================================================================
            If m_IsModify = False And m_IsModifyComment = True Then

                ' Cancel returns and keeps the form open. No clears both flags and closes,
                ' discarding the memo edit. Yes falls through and writes the comment log.
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message005")
                Dim result As DialogResult = MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                If result = DialogResult.Cancel Then
                    Exit Sub
                ElseIf result = DialogResult.No Then
                    Me.m_IsModify = False
                    Me.m_IsModifyComment = False
                    Me.Close()
                    Exit Sub
                End If

                'o^T@ͭƐ
                If Me.InsertCommentLog() <> 0 Then
                    ' A nonzero return from InsertCommentLog is treated as failure. Both flags
                    ' stay set, so pressing OK again retries the write.
                    strMsg = g_ClsAppMessage.GetMessage("Message567")
                    MessageBox.Show(strMsg, Application.ProductName, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    ' The flags are cleared only after a successful write and before Close.
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                End If
                ' Returning here keeps a memo-only save away from the device and sensor checks
                ' below.
                Exit Sub
            End If

            '--------------------------------
            'GX2012̐ؒf͂̂Ɉڍs
            '--------------------------------
            If device Is Nothing Then
                ' Once settings have changed, a device that can no longer be found by the header
                ' serial number ends the dialog through CloseByDeviceEject instead of going on to
                ' validation.
                Me.CloseByDeviceEject()
                Exit Sub
            End If

            'սID`FbN
            If txtSerialNo.Text = "" Then
                ' Serial number, station ID and user ID are each required, and each has its own
                ' message.
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message026")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'ԏID`FbN
            If cmbStationID.Text = "" Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message027")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            'U[ID`FbN
            If cmbUserID.Text = "" Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message028")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '-------------------------------------------------
            'TN_Cu݁@@@@
            '-------------------------------------------------
            Dim sensorValidCount As Integer = 0
            ' A SensorFullName of "---(---)" marks an empty sensor slot, so this counts the
            ' configured rows; at least one is needed.
            For rowIndex As Integer = 0 To dgvSensor.Rows.Count - 1
                If dgvSensor.Item("SensorFullName", rowIndex).Value <> "---(---)" Then
                    sensorValidCount = sensorValidCount + 1
                End If
            Next
            If sensorValidCount = 0 Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message098")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'xbgW܂͎xbgWŋ󔒂erꍇ
            Dim isSameUnitGas As Boolean = False
            ' Rows 0 and 4 are checked against cmbHcPattern, and the order of the ElseIf branches
            ' matters. If both rows are empty, the check passes. If row 0 is empty with pattern
            ' index 0 or 1, or row 4 is empty with index 0 or 2, the check fails. For example, row
            ' 0 empty with index 2 passes. The grid needs at least five rows here, or the indexing
            ' throws into the generic error handler.
            If dgvSensor.Rows(0).Cells("SensorFullName").Value = "---(---)" And dgvSensor.Rows(4).Cells("SensorFullName").Value = "---(---)" Then


            ElseIf dgvSensor.Rows(0).Cells("SensorFullName").Value = "---(---)" And cmbHcPattern.SelectedIndex = 0 Then '˸M^o^pTCNւ̐ؑւ͏ꍇ
                isSameUnitGas = True

            ElseIf dgvSensor.Rows(0).Cells("SensorFullName").Value = "---(---)" And cmbHcPattern.SelectedIndex = 1 Then '˸M^o^pTCNւ̐ؑւ͏ꍇ
                isSameUnitGas = True

            ElseIf dgvSensor.Rows(4).Cells("SensorFullName").Value = "---(---)" And cmbHcPattern.SelectedIndex = 0 Then '˸M^o^pTCNւ̐ؑւ͏ꍇ
                isSameUnitGas = True

            ElseIf dgvSensor.Rows(4).Cells("SensorFullName").Value = "---(---)" And cmbHcPattern.SelectedIndex = 2 Then '˸M^o^pTCNւ̐ؑւ͏ꍇ
                isSameUnitGas = True

            ElseIf dgvSensor.Rows(0).Cells("GASNAME").Value <> dgvSensor.Rows(4).Cells("GASNAME").Value And cmbHcPattern.SelectedIndex = 0 Then '˸M^o^pTCNւ̐ؑւ͏ꍇ
                ' If both rows are configured, index 0 also requires the same GASNAME in rows 0
                ' and 4.
                isSameUnitGas = True
            End If

            If isSameUnitGas = True Then

                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message117")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            'vZTTXrETXTCvɕQƂāA
            For Each row As DataGridViewRow In dgvSensor.Rows
                ' Only configured rows are checked, in grid order, and the first row that breaks a
                ' rule stops the save.
                If row.Cells("SensorFullName").Value <> "---(---)" Then
                    Dim GASNAME As String = CType(row.Cells("GASNAME").Value, String)
                    Dim unitName As String = g_ClsOther.CodeUnitStr(row.Cells("UNIT").Value)

                    'O.Alarm l`FbN邪A͏㉺bɂȂĂȂƂ
                    If row.Cells("Warning").Value <> "*****" And row.Cells("Alarm").Value <> "*****" Then
                        If row.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                            If Me.rdoL_LL.Checked = True Then
                                ' For an oxygen sensor with rdoL_LL checked, the levels fall. For
                                ' example, Warning 19.5 with Alarm 18.0 passes, and Warning 18.0
                                ' with Alarm 19.5 is rejected.
                                If CType(row.Cells("Warning").Value, Single) < CType(row.Cells("Alarm").Value, Single) Then
                                    Dim strMsg As String = ""
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message596"), row.Cells("SensorFullName").Value, "", "")
                                    MessageBox.Show(strMsg, Application.ProductName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Else
                                ' For an oxygen sensor without rdoL_LL, Warning must not exceed
                                ' Alarm.
                                If CType(row.Cells("Warning").Value, Single) > CType(row.Cells("Alarm").Value, Single) Then
                                    Dim strMsg As String = ""
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), row.Cells("SensorFullName").Value, "", "")
                                    MessageBox.Show(strMsg, Application.ProductName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        Else
                            ' Every other sensor type needs Warning at or below Alarm. For
                            ' example, Warning 50 with Alarm 25 is rejected.
                            If CType(row.Cells("Warning").Value, Single) > CType(row.Cells("Alarm").Value, Single) Then
                                Dim strMsg As String = ""
                                strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), row.Cells("SensorFullName").Value, "", "")
                                MessageBox.Show(strMsg, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        End If
                    End If

                    'P.L < *m <= *m l`FbN
                    If row.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                        ' The AUTO_CAL checks for an oxygen sensor run only when both Warning and
                        ' AUTO_CAL are set.
                        If row.Cells("Warning").Value <> "*****" Then
                            If row.Cells("AUTO_CAL").Value <> "*****" Then
                                If Me.rdoH_HH.Checked = True Then
                                    ' With rdoH_HH checked, AUTO_CAL is compared with the fixed
                                    ' limit 19.5 instead of Warning. The test is strict, so 19.5
                                    ' passes and 20.0 fails.
                                    If CType(row.Cells("AUTO_CAL").Value, Single) > 19.5 Then
                                        Dim msg As String = g_ClsStringHandler.FormatMessage _
                                             (g_ClsAppMessage.GetMessage("Message075"), row.Cells("GASNAME").Value, 19.5, "")
                                        MessageBox.Show(msg, Application.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                Else

                                    ' Otherwise AUTO_CAL must not be above Warning. For example,
                                    ' Warning 18.0 with AUTO_CAL 19.0 is rejected.
                                    If CType(row.Cells("AUTO_CAL").Value, Single) > CType(row.Cells("Warning").Value, Single) Then

                                        Dim msg As String = g_ClsStringHandler.FormatMessage _
                                             (g_ClsAppMessage.GetMessage("Message075"), row.Cells("GASNAME").Value, g_ClsAppMessage.GetMessage("String042"), "")
                                        MessageBox.Show(msg, Application.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    ElseIf row.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorTC Then
                        'ʂȂ
                    Else
                        If row.Cells("Warning").Value <> "*****" Then
                            If row.Cells("AUTO_CAL").Value <> "*****" Then
                                ' Sensor types other than oxygen and TC need AUTO_CAL at or above
                                ' Warning. For example, Warning 50 with AUTO_CAL 40 is rejected.
                                ' TC rows skip this check.
                                If CType(row.Cells("AUTO_CAL").Value, Single) < CType(row.Cells("Warning").Value, Single) Then
                                    Dim msg As String = g_ClsStringHandler.FormatMessage _
                                         (g_ClsAppMessage.GetMessage("Message081"), row.Cells("GASNAME").Value, g_ClsAppMessage.GetMessage("String042"), "")
                                    MessageBox.Show(msg, Application.ProductName, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            Next


            ' This second confirmation comes only after every check has passed, and its buttons
            ' act as in the memo-only path.
            Dim confirmMsg As String = g_ClsAppMessage.GetMessage("Message005")
            Dim resu As DialogResult = MessageBox.Show(confirmMsg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

            If resu = DialogResult.Cancel Then
                Exit Sub
            ElseIf resu = DialogResult.No Then
                Me.m_IsModify = False
                Me.m_IsModifyComment = False
                Me.Close()
                Exit Sub
            End If

            ' Cradle polling is turned off for the write. tmrSave_Tick turns it back on, on the
            ' cradle kept here when the device has gone.
            Cursor.Current = Cursors.WaitCursor

            '-------------------------------------
            'f[^MOLuÂ
            '-------------------------------------
            device.Cradle.EnablePolling = False
            ' The cradle is kept in a field because the tick may find no device, and then
            ' device.Cradle cannot be reached.
            m_SaveCradle = device.Cradle

            'oR[g̏Ƀo쐬
            If Me.InsertCommentLog() <> 0 Then
                ' The timer is never started on this path, so polling is turned back on here
                ' before returning.
                device.Cradle.EnablePolling = True
                MessageBox.Show(g_ClsAppMessage.GetMessage("Message567"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '-------------------------------------------------
            'ڐGoS֊sҋ@
            '-------------------------------------------------
            m_fmWaiting = New frmWaiting()
            ' The waiting form is owned by this form and is disposed by tmrSave_Tick on each of
            ' its paths.
            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()
            ' The device write runs from the timer tick, so this handler returns first and the
            ' message loop can show the waiting form before the work starts.
            tmrSave.Enabled = True

        Catch ex As Exception

            ' Exceptions are logged with their stack trace, and the user sees only the generic
            ' message.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Does the deferred save: it finds the device again, writes the settings and device log,
    ''' reports the result in the main form's log list or a message box, restores polling and closes
    ''' the form.
    ''' </summary>
    Private Sub tmrSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        Dim msg As String
        Dim device As BaseDevice
        Dim returned As Integer

        Try
            ' The timer is switched off first, so each OK press leads to one tick, even when the
            ' work below is slow or throws.
            Me.tmrSave.Enabled = False

            ' The device may have been removed while the waiting form was showing, so it is looked
            ' up again rather than reused from the click.
            device = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

            If device Is Nothing Then
                Me.m_fmWaiting.Dispose()
                ' The device is gone, so polling is restored on the cradle saved by btnOK_Click.
                m_SaveCradle.EnablePolling = True
                Me.CloseByDeviceEject()
                Exit Sub
            End If

            ' A start entry with the trimmed header serial number goes to the main form's log list
            ' before the write.
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), Trim(txtHeaderSerialNo.Text), "", "")
            g_MainForm.WriteLogList(1, msg)

            ' A return of 0 means success. The values -1, -2 and -3 pick the error messages below.
            returned = SettingDeviceAndInsertDeviceLog(device)

            Me.m_fmWaiting.Dispose()

            'XL
            If returned <> 0 Then

                ' Each failure code maps to its own message. After the message box the code still
                ' refreshes the list and closes the form, so a failed write does not leave the
                ' dialog open.
                Select Case returned
                    Case -1
                        msg = g_ClsAppMessage.GetMessage("Message061")

                    Case -2
                        msg = g_ClsAppMessage.GetMessage("Message059")

                    Case -3
                        msg = g_ClsAppMessage.GetMessage("Message025")

                End Select
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else

                If device Is Nothing Then
                    'f@ՂɂADC e
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message072"), Trim(txtHeaderSerialNo.Text), Trim(txtSerialNo.Text), "")
                    g_MainForm.WriteLogList(1, msg)

                Else

                    '-------------------------------------------------
                    'auw
                    '-------------------------------------------------
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), Trim(txtHeaderSerialNo.Text), "", "")
                    ' After logging success, the device's auto power-off time is set to now plus
                    ' g_Setting.WaitingTimeForAutoPowerOff seconds. For example, 60 gives a moment
                    ' one minute after the write.
                    g_MainForm.WriteLogList(1, msg)

                    '-------------------------------------------------
                    'f@ւ͍̊pbmsg100
                    '-------------------------------------------------
                    device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)

                End If
            End If

            'XgXVGGGGGGGGG
            g_MainForm.RefreshDeviceList()


            ' Both flags are cleared whether the write succeeded or failed, because the form
            ' closes in either case.
            m_IsModify = False
            m_IsModifyComment = False

            'Responseݒs
            If device IsNot Nothing Then
                ' This restores the polling that btnOK_Click turned off before the write.
                device.Cradle.EnablePolling = True
            End If

            'ʂĂ
            Me.Close()


        Catch ex As Exception

            ' On an exception, the waiting form is still disposed and polling is restored when the
            ' device was found, and then the generic error is shown.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Me.m_fmWaiting.Dispose()
            If device IsNot Nothing Then
                device.Cradle.EnablePolling = True
            End If
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
End Class
