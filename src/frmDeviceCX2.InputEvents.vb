' Handles the input events of the device settings form, turning user edits into two pending-change
' flags: m_IsModify for settings and m_IsModifyComment for the operator and memo text. Two buttons
' refill the sensor grid's alarm columns from one of two settings tables, matched by sensor ID.
' Key filters limit what can be typed into the serial, station and user ID boxes, and
' lblSpaceCount shows how many leading spaces the focused text holds. Closing the form, whether by
' the user or by CloseByDeviceEject, detaches it from its owner and disposes it. Hidden Ctrl+Shift
' shortcuts read from or write to the device whose serial number is in the header.
Imports DockingE2.General

Partial Public Class frmDeviceCX2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the factory alarm values onto every sensor row.
    ''' </summary>
    Private Sub btnLoadFactoryDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFactoryDefaults.Click

        Try

            '##### Check Out All Sensor Data #####
            Dim alarmView As New DataView()
            ' The DataView is reused for every row; only its RowFilter changes, so each pass sees
            ' just the reference rows whose ID matches that sensor.
            alarmView.Table = g_Setting.AlarmRefference
            For Each sensorRow As DataRow In dgvSensor.Rows
                ' Rows showing the placeholder name "---(---)" are skipped and keep their values.
                If sensorRow.Item("SensorFullName") <> "---(---)" Then
                    'Set Alarm Refference
                    alarmView.RowFilter = "ID = '" & sensorRow.Item("Sensor ID") & "'"
                    ' A sensor ID with no reference row leaves that grid row unchanged. If an ID
                    ' matches several rows, only the first is used.
                    If alarmView.Count > 0 Then
                        sensorRow.Item("1st Alarm") = alarmView(0).Item("1stAlarm")
                        sensorRow.Item("2nd Alarm") = alarmView(0).Item("2ndAlarm")
                        sensorRow.Item("TWA Alarm") = alarmView(0).Item("TWAAlarm")
                        sensorRow.Item("STEL Alarm") = alarmView(0).Item("STELAlarm")
                        sensorRow.Item("Concentration") = alarmView(0).Item("Concentration")
                    End If
                End If
            Next
            alarmView = Nothing
        Catch ex As Exception
            ' Rows filled before the exception keep their new values, because nothing is rolled
            ' back.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim message As String
            message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the factory button, but its source table is g_Setting.DefaultAlarmSetting.
    ''' </summary>
    Private Sub btnLoadUserDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadUserDefaults.Click

        Try

            '##### Check Out All Sensor Data #####
            Dim alarmView As New DataView()
            alarmView.Table = g_Setting.DefaultAlarmSetting
            For Each sensorRow As DataRow In dgvSensor.Rows
                If sensorRow.Item("SensorFullName") <> "---(---)" Then
                    'Set Alarm Refference
                    alarmView.RowFilter = "ID = '" & sensorRow.Item("Sensor ID") & "'"
                    If alarmView.Count > 0 Then
                        sensorRow.Item("1st Alarm") = alarmView(0).Item("1stAlarm")
                        sensorRow.Item("2nd Alarm") = alarmView(0).Item("2ndAlarm")
                        sensorRow.Item("TWA Alarm") = alarmView(0).Item("TWAAlarm")
                        sensorRow.Item("STEL Alarm") = alarmView(0).Item("STELAlarm")
                        sensorRow.Item("Concentration") = alarmView(0).Item("Concentration")
                    End If
                End If
            Next
            alarmView = Nothing

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim message As String
            message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(message, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Polling is turned back on only while btnOK is enabled. Dispose runs last, after the
        ' owner no longer holds the form.
        MyBase.Owner.RemoveOwnedForm(Me)
        If btnOK.Enabled Then g_MainForm.PollingEnable(True)
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Brings the form forward and locks it, shows a dialog that closes itself after 10 seconds,
    ''' then closes the form without keeping pending edits.
    ''' </summary>
    Public Sub CloseByDeviceEject()
        Me.Visible = True
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.Activate()
        End If
        ' Disabling the form blocks input while the timed dialog is up. It is enabled again just
        ' before Close.
        Me.Enabled = False

        Dim message2 As String
        message2 = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")
        Dim dialog As New frmTimingDialog
        dialog.Message1 = g_ClsAppMessage.GetMessage("Message041")
        dialog.Message2 = message2
        dialog.CloseSecond = 10
        dialog.ShowDialog(Me)

        ' Both change flags are cleared so that the form closes as if nothing had been edited.
        m_IsModify = False
        m_IsModifyComment = False
        Me.Enabled = True
        Me.Close()

    End Sub

    Private Sub rdoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoL_LL.Click, rdoL_H.Click

        m_IsModify = True

    End Sub

    ''' <summary>
    ''' Any of these check boxes counts as a settings change, never as a comment change.
    ''' </summary>
    Private Sub CheckBoxModify_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                chkEnablePasswd.CheckedChanged, chkAlarmLatching.CheckedChanged, chkDispWarmingupTime.CheckedChanged, _
                chkColdDistricts.CheckedChanged, chkAlarmLatching2nd.CheckedChanged

        m_IsModify = True

    End Sub

    ''' <summary>
    ''' Moves some values to another value and marks settings as changed. For example, 70 or 290
    ''' becomes 180, and 40 or 170 becomes 60.
    ''' </summary>
    Private Sub nudSamInterval_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case CInt(sender.Value)
            Case 10 'don't exchange
            ' Writing Value back may raise this event again. The values written (10, 30, 60, 180,
            ' 300, 600) match no case that rewrites, so a second pass only sets the flag again.
            Case 15 : sender.Value = 10
            Case 20 'don't exchange
            Case 50 : sender.Value = 30
            Case 40, 170 : sender.Value = 60
            Case 70, 290 : sender.Value = 180
            Case 190, 590 : sender.Value = 300
            Case 310 : sender.Value = 600
        End Select
        m_IsModify = True

    End Sub

    Private Sub txtSerialNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.GotFocus, txtStationID.GotFocus, txtUserID.GotFocus
        lblSpaceCountUpdate(sender, e)
    End Sub

    Private Sub txtSerialNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSerialNo.KeyPress
        ' A key is accepted only if CheckE2Chr allows its code.
        If g_ClsOther.CheckE2Chr(Asc(e.KeyChar), False, False) Then
            ' Once the box holds 20 characters, any further key except Backspace (code 8) is
            ' refused. Clearing KeyChar and setting Handled stops the character from being
            ' inserted.
            If (Len(sender.text) > 19) And Not (Asc(e.KeyChar) = 8) Then
                e.KeyChar = ChrW(0)
                e.Handled = True
                Beep()
            End If
        Else
            e.KeyChar = ChrW(0)
            e.Handled = True
            Beep()
        End If

    End Sub

    Private Sub txtStationUser_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUserID.KeyPress, txtStationID.KeyPress

        ' This check passes True, True to CheckE2Chr, where the serial box passes False, False.
        If g_ClsOther.CheckE2Chr(Asc(e.KeyChar), True, True) Then
            ' The limit here is 16 characters, against 20 for the serial number.
            If (Len(sender.text) > 15) And Not (Asc(e.KeyChar) = 8) Then
                e.KeyChar = ChrW(0)
                e.Handled = True
                Beep()
            End If
        Else
            e.KeyChar = ChrW(0)
            e.Handled = True
            Beep()
        End If

    End Sub

    Private Sub txtSerialNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.LostFocus, txtStationID.LostFocus, txtUserID.LostFocus
        lblSpaceCountClear(sender, e)
    End Sub

    ''' <summary>
    ''' Refreshes the leading-space count on every edit, as well as marking the change.
    ''' </summary>
    Private Sub TextBoxModify1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.TextChanged, txtStationID.TextChanged, txtUserID.TextChanged
        lblSpaceCountUpdate(sender, e)
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Operator and memo edits set only the comment flag, so they stay separate from settings
    ''' changes.
    ''' </summary>
    Private Sub TextBoxModify2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOperator.TextChanged, txtMemo.TextChanged
        m_IsModifyComment = True
    End Sub

    ''' <summary>
    ''' The shortcuts work only when the header serial number matches a device in g_Cradles.
    ''' Otherwise the method returns before any key is checked.
    ''' </summary>
    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim device As BaseDevice
        Dim ret As Integer
        device = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        If device Is Nothing Then Exit Sub

        If e.Shift And e.Control And e.KeyCode = System.Windows.Forms.Keys.T Then

            ret = device.DateTimeRead()
            g_MainForm.WriteLogList(2, CStr(device.DateTime.Read))

        ElseIf e.Shift And e.Control And e.KeyCode = System.Windows.Forms.Keys.N Then

            ret = device.NowDensityValueRead()
            ' Logs five sensor readings, taken from indexes 0 to 4.
            For i As Integer = 1 To 5
                g_MainForm.WriteLogList(2, CStr(device.NowDensityValue.Read.SensorValue(i - 1)))
            Next
        ElseIf e.Shift And e.Control And e.KeyCode = System.Windows.Forms.Keys.P Then

            ' T and N read values into the log list. P writes 1 and O writes 0, and a nonzero
            ' return logs Message061.
            ret = device.Cradle.BalvePompCradleWrite(1)
            If ret <> 0 Then g_MainForm.WriteLogList(2, g_ClsAppMessage.GetMessage("Message061"))

        ElseIf e.Shift And e.Control And e.KeyCode = System.Windows.Forms.Keys.O Then

            ret = device.Cradle.BalvePompCradleWrite(0)
            If ret <> 0 Then g_MainForm.WriteLogList(2, g_ClsAppMessage.GetMessage("Message061"))

        End If

    End Sub

    ''' <summary>
    ''' Cancelling the event keeps focus in the box until the text passes both checks.
    ''' </summary>
    Private Sub txtUserPasswd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        If Not g_ClsOther.IsAlphaNumeric(CStr(sender.Text), 4) Then
            Dim message As String
            message = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(message, Application.ProductName, _
                         MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        ElseIf Not Len(sender.text) = 4 Then
            Dim message As String
            message = g_ClsAppMessage.GetMessage("Message600")
            MessageBox.Show(message, Application.ProductName, _
                         MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
        ' Trimming happens after both checks and runs even when validation fails.
        sender.text = Trim(sender.text)

    End Sub

    ''' <summary>
    ''' Changing either combo box counts as a settings change.
    ''' </summary>
    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDestination.SelectedIndexChanged, cmbVibration.SelectedIndexChanged
        m_IsModify = True
    End Sub

    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.lblSpaceCount.Text = ""
    End Sub

    ''' <summary>
    ''' Counts leading spaces. For "  AB " the trimmed text "AB" is found at position 3, so the
    ''' label shows 2. For "   " it shows the full length, 3, and for empty text it shows 0.
    ''' </summary>
    Private Sub lblSpaceCountUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender.text <> "" Then
            If Not Trim(sender.text) = "" Then
                Me.lblSpaceCount.Text = "(Left space " & CStr(InStr(sender.text, Trim(sender.text)) - 1) & ")"
            Else
                Me.lblSpaceCount.Text = "(Left space " & Len(sender.text) & ")"
            End If
        Else
            Me.lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Uses the same leading-space count as lblSpaceCountUpdate, but reads the grid's current
        ' cell.
        If sender.CurrentCell.Value <> "" Then
            If Not Trim(sender.CurrentCell.Value) = "" Then
                Me.lblSpaceCount.Text = "(Left space " & CStr(InStr(sender.CurrentCell.Value, Trim(sender.CurrentCell.Value)) - 1) & ")"
            Else
                Me.lblSpaceCount.Text = "(Left space " & Len(sender.CurrentCell.Value) & ")"
            End If
        Else
            Me.lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    Private Sub dgv_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clears the label when the grid has no current cell, since there is then no value to
        ' count.
        If sender.CurrentCell Is Nothing Then Me.lblSpaceCount.Text = ""
    End Sub
End Class
