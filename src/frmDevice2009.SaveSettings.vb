' Handles the OK, log-viewing and deferred-save actions of the device settings form. btnOK_Click
' checks the memo, the required header fields and each sensor's warning, alarm and
' auto-calibration values, then asks the user to confirm. It then either saves only the comment
' log, or stops the cradle's polling, logs the comment, shows a waiting form and starts tmrSave.
' tmrSave_Tick writes the settings to the device, reports the result and turns polling back on
' through m_SaveCradle, which btnOK_Click must set before the timer fires. btnViewLogs_Click opens
' or reuses a single log window owned by the main form.
Imports DockingE2.General

Partial Public Class frmDevice2009
    Inherits System.Windows.Forms.Form

    ' Cradle whose polling was switched off in btnOK_Click for the pending save.
    Private m_SaveCradle As BaseCradle

    ''' <summary>
    ''' Shows the log window for this device, reusing a frmLog already owned by the main form rather
    ''' than opening a second one.
    ''' </summary>
    Private Sub btnViewLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        Try
            Dim frmLogExist As Boolean = False

            Dim ownedForms As Form() = g_MainForm.OwnedForms
            ' i is declared outside the loop so that, after Exit For, it still holds the index of
            ' the found frmLog, which the Else branch reads.
            Dim i As Integer
            For i = 0 To ownedForms.GetUpperBound(0)
                If TypeOf ownedForms(i) Is frmLog Then
                    frmLogExist = True
                    Exit For
                End If
            Next

            If Not frmLogExist Then
                ' A new log window gets its origin and serial through the constructor, and is
                ' added to the main form's owned forms so the search above finds it next time.
                Dim fmLog As New frmLog(frmLog.enumWhereFrom.DEVICE, txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(fmLog)
                fmLog.Show()
                fmLog.SelectDevice(txtHeaderSerialNo.Text, False)
            Else
                ' The reused window has its origin and serial overwritten and its view
                ' reinitialised before the device is selected. It is then made visible, and either
                ' restored if minimized or otherwise brought to the front.
                Dim fmLog As frmLog = ownedForms(i)
                fmLog.whereFrom = frmLog.enumWhereFrom.DEVICE
                fmLog.SerialNo = txtHeaderSerialNo.Text
                fmLog.initialView()
                fmLog.SelectDevice(txtHeaderSerialNo.Text, True)
                fmLog.Visible = True
                If fmLog.WindowState = FormWindowState.Minimized Then
                    fmLog.WindowState = FormWindowState.Normal
                Else
                    fmLog.Activate()
                End If
            End If

        Catch ex As Exception
            ' Any failure is written to the application log with its stack trace and reported with
            ' the generic Message000 text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim clsConvertUnit As New ConvertUnit()

        ' The device is looked up first, but its absence only matters for a full settings save;
        ' the comment-only path below proceeds without it.
        Dim myDevice As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        Try

            ' A memo that was edited and then restored to m_OrgMemo no longer counts as a comment
            ' change.
            If m_IsModifyComment = True Then
                If txtMemo.Text = m_OrgMemo Then m_IsModifyComment = False
            End If

            If m_IsModify = False And m_IsModifyComment = False Then
                Close()
                Exit Sub
            End If

            ' Only the memo changed. Yes writes the comment log and closes when InsertCommentLog
            ' returns 0, No discards the edits and closes, and Cancel keeps the form open. A
            ' failed insert also keeps the form open, with both flags still set.
            If m_IsModify = False And m_IsModifyComment = True Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message005")
                Dim ret As DialogResult = MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                If ret = DialogResult.Cancel Then
                    Exit Sub
                ElseIf ret = DialogResult.No Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                Else
                    If InsertCommentLog() <> 0 Then
                        strMsg = g_ClsAppMessage.GetMessage("Message567")
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        m_IsModify = False
                        m_IsModifyComment = False
                        Me.Close()
                    End If
                End If
                Exit Sub

            End If

            If myDevice Is Nothing Then
                CloseByDeviceEject()
                Exit Sub
            End If


            ' Serial, station and user IDs must all be non-empty; the first missing one stops the
            ' save with its own message.
            If txtSerialNo.Text = "" Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message026")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If txtStationID.Text = "" Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message027")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If txtUserID.Text = "" Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message028")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Rows whose SensorFullName is "---(---)" are treated as empty slots, and at least one
            ' other row is required.
            Dim numSensor As Integer = 0

            For i As Integer = 0 To dgvSensor.Rows.Count - 1
                If dgvSensor("SensorFullName", i).Value <> "---(---)" Then
                    numSensor += 1
                End If
            Next

            If numSensor = 0 Then
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message098")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Each real sensor row is validated in turn; the first failing check shows its message
            ' and aborts the save.
            For Each dr As DataGridViewRow In dgvSensor.Rows

                If dr.Cells("SensorFullName").Value <> "---(---)" Then
                    Dim gasName As String = CStr(dr.Cells("GASNAME").Value)
                    Dim strUnit As String = g_ClsOther.CodeUnitStr(CInt(dr.Cells("UNIT").Value))
                    ' Warning and alarm are compared only when neither holds "*****". Oxygen
                    ' sensors in rdoL_LL mode need the warning at or above the alarm: warning 19.5
                    ' with alarm 18.0 passes, while 18.0 and 19.5 fails with Message596. Every
                    ' other case needs the warning at or below the alarm, so warning 50 with alarm
                    ' 25 fails with Message621.
                    If CStr(dr.Cells("Warning").Value) <> "*****" And CStr(dr.Cells("Alarm").Value) <> "*****" Then
                        If dr.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                            Dim bLower As Boolean = rdoL_LL.Checked
                            If bLower Then
                                If CSng(dr.Cells("Warning").Value) < CSng(dr.Cells("Alarm").Value) Then
                                    Dim strMsg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message596") _
                                                                                         , CStr(dr.Cells("SensorFullName").Value), "", "")
                                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Else
                                If CSng(dr.Cells("Warning").Value) > CSng(dr.Cells("Alarm").Value) Then
                                    Dim strMsg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621") _
                                                                                       , CStr(dr.Cells("SensorFullName").Value), "", "")
                                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If

                        Else
                            If CSng(dr.Cells("Warning").Value) > CSng(dr.Cells("Alarm").Value) Then
                                Dim strMsg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621") _
                                                                                   , CStr(dr.Cells("SensorFullName").Value), "", "")
                                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        End If
                    End If

                    ' For oxygen sensors with a warning set, AUTO_CAL must be "*****" or no higher
                    ' than the warning, otherwise Message075 is shown. The empty Then branch means
                    ' a passing condition does nothing. Oxygen and TC rows then skip the check
                    ' below.
                    If dr.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                        If CStr(dr.Cells("Warning").Value) <> "*****" Then
                            If CStr(dr.Cells("AUTO_CAL").Value) = "*****" _
                                OrElse CSng(dr.Cells("AUTO_CAL").Value) <= CSng(dr.Cells("Warning").Value) Then
                            Else
                                Dim strMsg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075") _
                                                                                       , CStr(dr.Cells("GASNAME").Value), _
                                                                                        g_ClsAppMessage.GetMessage("String042"), "")
                                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        End If
                        Continue For
                    ElseIf dr.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorTC Then
                        Continue For
                    End If
                    ' For the remaining sensor types, AUTO_CAL must be "*****" or at least the
                    ' warning value; warning 25 with AUTO_CAL 20 fails with Message081.
                    If CStr(dr.Cells("Warning").Value) <> "*****" Then
                        If CStr(dr.Cells("AUTO_CAL").Value) = "*****" _
                            OrElse CSng(dr.Cells("AUTO_CAL").Value) >= CSng(dr.Cells("Warning").Value) Then
                        Else
                            Dim strMsg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message081") _
                                                                                   , CStr(dr.Cells("GASNAME").Value), _
                                                                                    g_ClsAppMessage.GetMessage("String042"), "")
                            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    End If

                End If
            Next

            ' Same confirmation as the comment-only path: Cancel stays, No discards the edits and
            ' closes, and Yes continues to the device save.
            Dim msg As String = g_ClsAppMessage.GetMessage("Message005")
            Dim ret2 As DialogResult = MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

            'キャンセル
            If ret2 = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            Else
                If ret2 = Windows.Forms.DialogResult.No Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                    Exit Sub
                End If
            End If

            Cursor.Current = Cursors.WaitCursor

            'ポーリングを停止
            myDevice.Cradle.EnablePolling = False
            ' Kept separately because tmrSave_Tick must re-enable polling even when the device
            ' itself can no longer be found.
            m_SaveCradle = myDevice.Cradle

            ' The comment is logged before the device save starts. If it fails, polling is turned
            ' back on and the form stays open.
            If InsertCommentLog() <> 0 Then
                myDevice.Cradle.EnablePolling = True
                MessageBox.Show(g_ClsAppMessage.GetMessage("Message567"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The device write is not done here. Enabling tmrSave lets this handler return, so the
            ' waiting form can appear before tmrSave_Tick performs the save.
            m_fmWaiting = New frmWaiting()
            AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()
            tmrSave.Enabled = True

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Performs the deferred device save started by btnOK_Click, and closes the form whether the
    ''' save succeeded or returned an error code.
    ''' </summary>
    Private Sub tmrSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        Try

            Dim msg As String
            ' The timer is stopped first so the save runs once per click.
            tmrSave.Enabled = False

            ' The device is looked up again because it can be removed between the click and the
            ' tick. If it is gone, the waiting form is closed, polling is restored through
            ' m_SaveCradle and the form closes as ejected.
            Dim myDevice As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
            If myDevice Is Nothing Then
                m_fmWaiting.Dispose()
                m_SaveCradle.EnablePolling = True
                CloseByDeviceEject()
                Exit Sub
            End If

            '送信開始
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082") _
                                                   , Trim(txtHeaderSerialNo.Text), "", "")
            g_MainForm.WriteLogList(1, msg)

            ' Returns 0 on success; -1, -2 and -3 are mapped to specific messages below.
            Dim retNo As Integer = SettingDeviceAndInsertDeviceLog(myDevice)

            m_fmWaiting.Dispose()

            If retNo <> 0 Then

                Select Case retNo
                    Case -1
                        msg = g_ClsAppMessage.GetMessage("Message061")
                    Case -2
                        msg = g_ClsAppMessage.GetMessage("Message059")
                    Case -3
                        msg = g_ClsAppMessage.GetMessage("Message025")
                End Select

                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If myDevice Is Nothing Then
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message072") _
                                                     , Trim(txtHeaderSerialNo.Text), Trim(txtSerialNo.Text), "")
                    g_MainForm.WriteLogList(1, msg)
                Else
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083") _
                                                          , Trim(txtHeaderSerialNo.Text), "", "")
                    g_MainForm.WriteLogList(1, msg)
                    ' A successful save moves the device's auto power-off deadline to now plus
                    ' g_Setting.WaitingTimeForAutoPowerOff seconds; with a setting of 300, a save
                    ' finishing at 10:00:00 sets it to 10:05:00.
                    myDevice.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                End If
            End If

            ' Reached after both success and an error code: the device list is refreshed, the
            ' change flags are cleared and polling is restored before the form closes.
            g_MainForm.RefreshDeviceList()

            m_IsModify = False
            m_IsModifyComment = False

            m_SaveCradle.EnablePolling = True

            Me.Close()

        Catch ex As Exception
            ' On an exception the waiting form is disposed and polling is restored, but the form
            ' stays open.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            m_fmWaiting.Dispose()
            m_SaveCradle.EnablePolling = True
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
