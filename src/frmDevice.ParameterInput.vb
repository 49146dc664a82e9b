' Handles the input events of the device settings dialog. Edits raise the m_IsModify flag, or
' m_IsModifyComment for operator and memo text. Numeric fields are clamped or snapped when
' validated, and keystrokes in the serial and password boxes are filtered. The sensor grid can be
' filled from saved alarm defaults, and the station grid can be exported to CSV. Every close goes
' through frmDevice_Closed, which detaches the form from its owner, restarts main-form polling
' only when OK is enabled, and disposes the form. CloseByDeviceEject reaches that path after a
' ten-second modal countdown, clearing both modified flags first.
Imports System.IO
Imports DockingE2.General

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

#Region " Private Method "

    '------------------------------------------------------------------------------------------------------------------------------
    ' Item     : LoadUserDefaults_Click
    ' 処理名   : ユーザデフォルト値を読み込む処理 
    ' 機能説明 : ユーザデフォルト値を読み込む処理を行う。
    ' 返り値   :
    ' 機能     : 
    ' 備考     :
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btnLoadUserDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoadUserDefaults.Click
        Dim sMsg As String
        Try
            ' The DataView wraps g_Setting.DefaultAlarmSetting and is re-filtered for each sensor
            ' row, so each row is looked up independently and only the first match is used.
            Dim DefaultAlarmSettingFilter As New DataView()

            ' フィルターを設定してユーザー設定を取得する
            DefaultAlarmSettingFilter.Table = g_Setting.DefaultAlarmSetting

            ' ユーザー設定に基づいてユーザーデフォルト値を読み込む
            For Each row As DataRow In dgvSensor.Rows
                ' Rows whose SensorFullName is "---" keep their current values. For other rows,
                ' the Sensor ID is placed inside single quotes in the filter, so an ID of 12 gives
                ' ID = '12'.
                If row("SensorFullName") <> "---" Then
                    DefaultAlarmSettingFilter.RowFilter = "ID = '" & row("Sensor ID") & "'"

                    ' When no default exists for the ID, the row is left as it is; otherwise five
                    ' columns are copied from the first matching default.
                    If DefaultAlarmSettingFilter.Count > 0 Then
                        row("1st Alarm") = DefaultAlarmSettingFilter(0).Item("1stAlarm")
                        row("2nd Alarm") = DefaultAlarmSettingFilter(0).Item("2ndAlarm")
                        row("TWA Alarm") = DefaultAlarmSettingFilter(0).Item("TWAAlarm")
                        row("STEL Alarm") = DefaultAlarmSettingFilter(0).Item("STELAlarm")
                        row("Concentration") = DefaultAlarmSettingFilter(0).Item("Concentration")
                    End If
                End If
            Next

            ' フィルター初期化
            DefaultAlarmSettingFilter = Nothing

        Catch exp As Exception
            ' Any exception is logged with its stack trace and then reported with the generic
            ' Message000. Rows updated before the failure keep their new values.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, exp.Message & vbCrLf _
                             & exp.StackTrace)
            sMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Closing here raises frmDevice_Closed, which decides whether polling resumes and disposes the
    ''' form.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' 閉じる
        Me.Close()

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------
    ' Item     : frmDevice_Closed
    ' 処理名   : Station設定画面が閉じる時の処理
    ' 機能説明 : [OK]ボタンが押された場合の処理を行う。
    ' 返り値   :
    ' 機能     : 
    ' 備考     :
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        ' オーナーフォームに非表示の時をコールする
        Owner.RemoveOwnedForm(Me)

        ' ポーリングの再開
        If btnOK.Enabled = True Then
            ' Polling on the main form is restarted only when btnOK is enabled at the moment of
            ' closing; with it disabled, the form closes without calling PollingEnable.
            g_MainForm.PollingEnable(True)
        End If

        ' アンロード
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Brings the form back into view, restoring it if minimized and otherwise activating it. It
    ''' then blocks on a ten-second timing dialog, clears both modified flags and closes, so closing
    ''' runs with the form marked unmodified.
    ''' </summary>
    Public Sub CloseByDeviceEject()
        Me.Visible = True
        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        Else
            ' 画面表示
            Activate()
        End If

        ' Disabled while the dialog counts down; enabled again before Close, which Mono ignores on a
        ' disabled form.
        Me.Enabled = False
        Dim TimingDialog As frmTimingDialog
        ' The same 10 is given to CloseSecond below, so the two must be kept in step for the
        ' message to match the countdown.
        Dim strMsg1 As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")

        TimingDialog = New frmTimingDialog()
        TimingDialog.Message1 = g_ClsAppMessage.GetMessage("Message041")
        TimingDialog.Message2 = strMsg1
        TimingDialog.CloseSecond = 10

        ' ShowDialog blocks until the timing dialog closes, so the flag reset and Close run only
        ' afterwards.
        TimingDialog.ShowDialog(Me)

        ' Both flags are cleared before Close so that any code reading them while the form closes
        ' sees no pending edits.
        m_IsModify = False
        m_IsModifyComment = False
        Me.Enabled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the Warning and Alarm cells of grid row 1 from the chosen oxygen mode: L_H gives 19.5
    ''' and 23.5, L_LL gives 19.5 and 18.5, H_HH gives 23.5 and 25.0. Each value is formatted by
    ''' GasValueAtFormat using that row's POINT column.
    ''' </summary>
    Private Sub rdoOXYCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoH_HH.CheckedChanged, rdoL_LL.CheckedChanged, rdoL_H.CheckedChanged
        Dim rowIndex As Integer = 1

        ' The handler does nothing until form load has finished, so radio buttons set during
        ' loading do not overwrite the grid values.
        If Not m_DoneFormLoad Then
            Return
        End If

        ' A row 1 showing "---(---)" has no sensor, so its thresholds are left untouched.
        If dgvSensor.Item("SensorFullName", rowIndex).Value = "---(---)" Then
            Return
        End If

        ' m_DoNotExec is True only while these cells are written, letting other handlers tell
        ' these programmatic writes from user edits.
        m_DoNotExec = True

        If rdoL_H.Checked Then
            ' warningの値 : 19.5
            dgvSensor.Item("Warning", rowIndex).Value = g_ClsOther.GasValueAtFormat(19.5F, CInt(dgvSensor.Item("POINT", rowIndex).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

            ' alarm値 : 23.5
            dgvSensor.Item("Alarm", rowIndex).Value = g_ClsOther.GasValueAtFormat(23.5F, CInt(dgvSensor.Item("POINT", rowIndex).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

        ElseIf rdoL_LL.Checked Then
            ' warningの値 : 19.5
            dgvSensor.Item("Warning", rowIndex).Value = g_ClsOther.GasValueAtFormat(19.5F, CInt(dgvSensor.Item("POINT", rowIndex).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

            ' alarm値 : 18.5
            dgvSensor.Item("Alarm", rowIndex).Value = g_ClsOther.GasValueAtFormat(18.5F, CInt(dgvSensor.Item("POINT", rowIndex).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

        ElseIf rdoH_HH.Checked Then
            ' warningの値 : 23.5
            dgvSensor.Item("Warning", rowIndex).Value = g_ClsOther.GasValueAtFormat(23.5F, CInt(dgvSensor.Item("POINT", rowIndex).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)

            ' alarm値 : 25.0
            dgvSensor.Item("Alarm", rowIndex).Value = g_ClsOther.GasValueAtFormat(25.0F, CInt(dgvSensor.Item("POINT", rowIndex).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
        End If

        m_DoNotExec = False
    End Sub

    ''' <summary>
    ''' Hooked to Click rather than CheckedChanged, so only clicks mark the form modified; setting
    ''' Checked from code does not.
    ''' </summary>
    Private Sub rdoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCalLimitTypeNone.Click, rdoCalLimitTypeDisable.Click, rdoCalLimitTypeEnable.Click, rdoL_H.Click, _
                                                                                            rdoH_HH.Click, rdoL_LL.Click
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' CheckedChanged also fires when Checked is set from code, so any such change of these boxes
    ''' sets m_IsModify.
    ''' </summary>
    Private Sub CheckBoxModify_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkME.CheckedChanged, chkLeakBuzzer.CheckedChanged, chkSpanFactorDisp.CheckedChanged, chkLogaClear.CheckedChanged, chkRelativeResponse.CheckedChanged, chkLogOverwirte.CheckedChanged, chkCalLimitDisp.CheckedChanged, chkAlarmLatching.CheckedChanged, chkAutoZero.CheckedChanged, chkEnablePasswd.CheckedChanged, chkAlarmSilence.CheckedChanged, chkIDDisp.CheckedChanged, chkLunchBreak.CheckedChanged
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Snaps stepped values onto the allowed sampling intervals: 15 becomes 10, 50 becomes 30, 40
    ''' or 170 become 60, 70 or 290 become 180, 190 or 590 become 300, and 310 becomes 600. Setting
    ''' Value raises this event again with the new value, which matches no snapping case, so the
    ''' change stops there. Every path ends by setting m_IsModify.
    ''' </summary>
    Private Sub nudSamInterval_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSamInterval.ValueChanged
        ' sender is typed as Object, so Value is resolved late at run time on the NumericUpDown.
        Select Case CInt(sender.Value)
            Case 10
            Case 15
                sender.Value = 10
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

    ''' <summary>
    ''' Text that fails IsAlphaNumeric with 4 shows Message073, resets to Minimum and cancels, which
    ''' keeps focus in the control. Numbers outside the range are clamped silently and focus is
    ''' allowed to leave.
    ''' </summary>
    Private Sub nudBacklight_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBacklight.Validating
        Dim sMsg As String

        If g_ClsOther.IsAlphaNumeric(nudBacklight.Text, 4) = False Then
            ' 半角数字(0～9)でない場合
            sMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The Decimal Minimum is converted implicitly to a string for Text.
            nudBacklight.Text = nudBacklight.Minimum
            e.Cancel = True
            Exit Sub
        Else
            If CInt(nudBacklight.Text) < nudBacklight.Minimum Then
                nudBacklight.Text = nudBacklight.Minimum
                Exit Sub
            ElseIf CInt(nudBacklight.Text) > nudBacklight.Maximum Then
                nudBacklight.Text = nudBacklight.Maximum
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same digit check and clamping as the backlight field, then rounds to 30, 45 or
    ''' 60: values up to 37 give 30, 38 to 52 give 45, and higher values give 60. For example, 40
    ''' becomes 45 and 53 becomes 60.
    ''' </summary>
    Private Sub nudBhTime_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBhTime.Validating
        Dim sMsg As String

        If g_ClsOther.IsAlphaNumeric(nudBhTime.Text, 4) = False Then
            ' 半角数字(0～9)でない場合
            sMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBhTime.Text = nudBhTime.Minimum
            e.Cancel = True
            Exit Sub
        Else
            ' The Exit Sub after clamping skips the rounding below, so a clamped value stays at
            ' Minimum or Maximum even if that is not 30, 45 or 60.
            If CInt(nudBhTime.Text) < nudBhTime.Minimum Then
                nudBhTime.Text = nudBhTime.Minimum
                Exit Sub
            ElseIf CInt(nudBhTime.Text) > nudBhTime.Maximum Then
                nudBhTime.Text = nudBhTime.Maximum
                Exit Sub
            End If

            Dim i As Integer = CInt(nudBhTime.Text)
            If i <= 37 Then
                i = 30
            ElseIf i <= 52 Then
                i = 45
            Else
                i = 60
            End If
            nudBhTime.Text = CStr(i)
        End If
    End Sub

    ''' <summary>
    ''' Same digit check and clamping as the backlight field, with no rounding afterwards.
    ''' </summary>
    Private Sub nudContrast_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudContrast.Validating
        Dim sMsg As String

        If g_ClsOther.IsAlphaNumeric(nudContrast.Text, 4) = False Then
            ' 半角数字(0～9)でない場合
            sMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudContrast.Text = nudContrast.Minimum
            e.Cancel = True
            Exit Sub
        Else
            If CInt(nudContrast.Text) < nudContrast.Minimum Then
                nudContrast.Text = nudContrast.Minimum
                Exit Sub
            ElseIf CInt(nudContrast.Text) > nudContrast.Maximum Then
                nudContrast.Text = nudContrast.Maximum
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any change in these four values sets m_IsModify, whether it comes from the user or from
    ''' code.
    ''' </summary>
    Private Sub NumericUDModify_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudCalInterval.ValueChanged, nudContrast.ValueChanged, nudBacklight.ValueChanged, nudBhTime.ValueChanged

        m_IsModify = True

    End Sub

    ''' <summary>
    ''' The character count label is shown while the serial box has focus and is cleared on leaving
    ''' it.
    ''' </summary>
    Private Sub txtSerialNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.GotFocus
        lblSpaceCountUpdate(sender, e)
    End Sub

    ''' <summary>
    ''' CheckE2Chr decides which characters may be typed. Accepted characters stop being let through
    ''' once the text holds 20 characters (Len &gt; 19), except backspace (code 8). A rejected key
    ''' is replaced with character 0, marked handled, and signalled with a beep.
    ''' </summary>
    Private Sub txtSerialNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSerialNo.KeyPress

        Dim iKeyChar As Integer = Asc(e.KeyChar)

        '允許された文字かを判断する
        If g_ClsOther.CheckE2Chr(iKeyChar, False, False) Then     '選択された文字
            e.KeyChar = Chr(iKeyChar)

            ' The length test uses the whole current text and ignores any selection, so typing
            ' over selected text in a full box is also blocked.
            If Len(sender.text) > 19 And Asc(e.KeyChar) <> 8 Then
                'ここではバックスペースは押せるようにする
                e.KeyChar = System.Convert.ToChar(0)
                e.Handled = True
                Beep()
            End If
        Else
            '選択された文字が正しくなかったときは空文字にする
            e.KeyChar = System.Convert.ToChar(0)
            e.Handled = True
            Beep()
        End If

    End Sub

    Private Sub txtSerialNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.LostFocus
        lblSpaceCountClear(sender, e)
    End Sub

    ''' <summary>
    ''' Only digits and backspace get through. Backspace fails the digit test but is not suppressed,
    ''' and the Return means it never reaches the length check, so it always works.
    ''' </summary>
    Private Sub txtUserPasswd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUserPasswd.KeyPress
        '入力可能な文字は０～９
        If (e.KeyChar < "0") Or (e.KeyChar > "9") Then
            If Asc(e.KeyChar) <> 8 Then
                e.KeyChar = System.Convert.ToChar(0)
                e.Handled = True
                Beep()
            End If
            Return
        End If

        ' Len > 3 means four digits are already present, so a fifth digit is refused.
        If Len(sender.text) > 3 Then
            e.KeyChar = System.Convert.ToChar(0)
            e.Handled = True
            Beep()
        End If

    End Sub

    ''' <summary>
    ''' The count label is refreshed only for the serial box; both boxes mark the form modified.
    ''' </summary>
    Private Sub TextBoxModify1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSerialNo.TextChanged, txtUserPasswd.TextChanged

        'シリアル番号の欄に書き込む文字数を表示
        If sender Is Me.txtSerialNo Then
            lblSpaceCountUpdate(sender, e)
        End If

        m_IsModify = True

    End Sub

    ''' <summary>
    ''' Operator and memo text use their own flag, m_IsModifyComment, which CloseByDeviceEject
    ''' clears along with m_IsModify.
    ''' </summary>
    Private Sub TextBoxModify2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOperator.TextChanged, txtMemo.TextChanged

        m_IsModifyComment = True

    End Sub

    ''' <summary>
    ''' Same digit check and silent clamping to Minimum and Maximum as the backlight field.
    ''' </summary>
    Private Sub nudCalInterval_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalInterval.Validating
        Dim sMsg As String

        If g_ClsOther.IsAlphaNumeric(nudCalInterval.Text, 4) = False Then
            ' 半角数字(0～9)でない場合
            sMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalInterval.Text = nudCalInterval.Minimum
            e.Cancel = True
            Exit Sub
        Else
            If CInt(nudCalInterval.Text) < nudCalInterval.Minimum Then
                nudCalInterval.Text = nudCalInterval.Minimum
                Exit Sub
            ElseIf CInt(nudCalInterval.Text) > nudCalInterval.Maximum Then
                nudCalInterval.Text = nudCalInterval.Maximum
                Exit Sub
            End If

        End If
    End Sub

    ''' <summary>
    ''' Non-digit text shows Message073, resets the field to 5 rather than to Minimum, and cancels.
    ''' Otherwise the value is rounded to 5, 10, 20, 30, 60, 180, 300 or 600, with no separate range
    ''' clamp.
    ''' </summary>
    Private Sub nudSamInterval_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudSamInterval.Validating
        Dim sMsg As String

        If g_ClsOther.IsAlphaNumeric(nudSamInterval.Text, 4) = False Then
            ' 半角数字(0～9)でない場合
            sMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudSamInterval.Text = 5
            e.Cancel = True
            Exit Sub
        Else
            Dim i As Integer = CInt(nudSamInterval.Text)

            ' Each bound lies between two allowed intervals, so 7 gives 5, 15 gives 10, 100 gives
            ' 60, 121 gives 180 and 451 gives 600.
            If i <= 7 Then
                i = 5
            ElseIf i <= 15 Then
                i = 10
            ElseIf i <= 25 Then
                i = 20
            ElseIf i <= 45 Then
                i = 30
            ElseIf i <= 120 Then
                i = 60
            ElseIf i <= 240 Then
                i = 180
            ElseIf i <= 450 Then
                i = 300
            Else
                i = 600
            End If
            nudSamInterval.Text = CStr(i)
        End If
    End Sub


    ''' <summary>
    ''' キーを押した時に発生
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The target device is looked up by the serial number shown in the header. If none is
        ' found, every shortcut below is ignored.
        Dim DevBase As BaseDevice
        DevBase = g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text)
        If DevBase Is Nothing Then
            Return
        End If
        Dim ret As Integer
        Dim ii As Integer
        'DeviceのDatetimeを単独で読む（Ctrl+Shift+Tキー）
        If e.Shift And e.Control And e.KeyCode = Keys.T Then
            ' The return code of the read is not checked; the log receives whatever
            ' DevBase.DateTime.Read holds after the call.
            ret = DevBase.DateTimeRead()
            g_MainForm.WriteLogList(CmdDateTime, DevBase.DateTime.Read)
            Return
        End If
        'SENSOR濃度を単独で読む（Ctrl+Shift+Nキー）
        If e.Shift And e.Control And e.KeyCode = Keys.N Then
            ret = DevBase.NowDensityValueRead()
            ' Logs one entry per analog channel, reading SensorValue indices 0 to
            ' CS_MAX_ANALOG_CHANNEL_COUNT - 1.
            For ii = 1 To CS_MAX_ANALOG_CHANNEL_COUNT
                g_MainForm.WriteLogList(CmdDensity, DevBase.NowDensityValue.Read.SensorValue(ii - 1))
            Next

            Return
        End If

        ' Ctrl+Shift+P switches the cradle pump on and Ctrl+Shift+O switches it off. A result
        ' other than cFRS_NORMAL logs Message061 under CmdDensity.
        If e.Shift And e.Control And e.KeyCode = Keys.P Then
            ret = DevBase.Cradle.BalvePompCradleWrite(E2_CRADLE_POMP_ON)
            If ret <> cFRS_NORMAL Then
                g_MainForm.WriteLogList(CmdDensity, g_ClsAppMessage.GetMessage("Message061"))
            End If
            Return
        End If
        If e.Shift And e.Control And e.KeyCode = Keys.O Then
            ret = DevBase.Cradle.BalvePompCradleWrite(E2_CRADLE_POMP_OFF)
            If ret <> cFRS_NORMAL Then
                g_MainForm.WriteLogList(CmdDensity, g_ClsAppMessage.GetMessage("Message061"))
            End If
            Return
        End If
    End Sub

    ''' <summary>
    ''' Non-digit text gives Message073, and digit text whose length is not 4 gives Message600;
    ''' either case cancels validation.
    ''' </summary>
    Private Sub txtUserPasswd_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim sMsg As String

        If g_ClsOther.IsAlphaNumeric(sender.Text, 4) = False Then
            ' 半角数字(0～9)でない場合
            sMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        ElseIf Len(sender.text) <> 4 Then
            ' 4文字でない場合
            sMsg = g_ClsAppMessage.GetMessage("Message600")
            MessageBox.Show(sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If

        ' The trim runs in every case and comes after the checks, so the checks see the untrimmed
        ' text.
        sender.text = Trim(sender.text)

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------
    ' Item     : cmb_SelectedIndexChanged
    ' 処理名   : コンボボックスのセレクトインデックスが変更する時の処理
    ' 機能説明 : コンボボックスのセレクトインデックスが変更する時の処理を行う。
    ' 返り値   :
    ' 機能     : 
    ' 備考     :
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub cmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLBmode.SelectedIndexChanged, _
                                                                                                            cmbUserID.SelectedIndexChanged, _
                                                                                                            cmbStationID.SelectedIndexChanged, _
                                                                                                            cmbBeep.SelectedIndexChanged, _
                                                                                                            cmbLang.SelectedIndexChanged, _
                                                                                                            cmbDateTime.SelectedIndexChanged, _
                                                                                                            cmbBattery.SelectedIndexChanged, _
                                                                                                            cmbCatDispUnit.SelectedIndexChanged, _
                                                                                                            cmbCatUnit.SelectedIndexChanged

        ' Any selection change in these combo boxes, including changes made from code, sets
        ' m_IsModify.
        m_IsModify = True

    End Sub


    'Rangeの値による、MaxとMinを設定する
    Private Sub getFcMaxMin(ByVal PidRange As Integer, ByVal FullScale As Single, ByRef mn As Single, ByRef mx As Single)
        ' PidRange 1 selects the low table for full scales 10 to 500; any other value selects the
        ' high table for 500 to 50000. FullScale is rounded to a whole number by CLng, so 99.6
        ' matches 100 and gives 2.0 and 2.99. When nothing matches, mn and mx are not assigned and
        ' keep the caller's values.
        If PidRange = 1 Then
            Select Case CLng(FullScale)
                Case 10
                    mn = 0.2
                    mx = 0.29
                Case 15
                    mn = 0.3
                    mx = 0.39
                Case 20
                    mn = 0.4
                    mx = 0.49
                Case 25
                    mn = 0.5
                    mx = 0.59
                Case 30
                    mn = 0.6
                    mx = 0.79
                Case 40
                    mn = 0.8
                    mx = 0.99
                Case 50
                    mn = 1.0
                    mx = 1.99
                Case 100
                    mn = 2.0
                    mx = 2.99
                Case 150
                    mn = 3.0
                    mx = 3.99
                Case 200
                    mn = 4.0
                    mx = 5.99
                Case 300
                    mn = 6.0
                    mx = 7.99
                Case 400
                    mn = 8.0
                    mx = 9.99
                ' The top entry of each table gives mn equal to mx: 10.0 here and 25.0 in the
                ' other table. A full scale of 500 therefore gives 10.0 in this table but 0.25 to
                ' 0.49 in the other.
                Case 500
                    mn = 10.0
                    mx = 10.0
            End Select
        Else
            Select Case CLng(FullScale)
                Case 500
                    mn = 0.25
                    mx = 0.49
                Case 1000
                    mn = 0.5
                    mx = 0.74
                Case 1500
                    mn = 0.75
                    mx = 0.99
                Case 2000
                    mn = 1.0
                    mx = 1.24
                Case 2500
                    mn = 1.25
                    mx = 1.49
                Case 3000
                    mn = 1.5
                    mx = 1.99
                Case 4000
                    mn = 2.0
                    mx = 2.49
                Case 5000
                    mn = 2.5
                    mx = 4.99
                Case 10000
                    mn = 5.0
                    mx = 7.49
                Case 15000
                    mn = 7.5
                    mx = 9.99
                Case 20000
                    mn = 10.0
                    mx = 14.99
                Case 30000
                    mn = 15.0
                    mx = 24.99
                Case 50000
                    mn = 25.0
                    mx = 25.0
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writes the first two cells of every dgvStation row as "a,b" lines ending in CRLF. The file
    ''' goes to a user-chosen path that defaults to Station.csv in the startup folder, and nothing
    ''' is written if the dialog is cancelled.
    ''' </summary>
    Private Sub btnStationExport_Click(sender As Object, e As EventArgs) Handles btnStationExport.Click
        Dim sfd As New SaveFileDialog
        sfd.InitialDirectory = Application.StartupPath
        sfd.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        sfd.FilterIndex = 2
        sfd.RestoreDirectory = True
        sfd.FileName = "Station.csv"
        If sfd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            'ファイルに書き込むためのFileStreamオブジェクトを作成
            Dim file As New System.IO.FileStream(sfd.FileName, System.IO.FileMode.Create)
            'StreamWriterオブジェクトを作成
            Dim writer As New System.IO.StreamWriter(file, System.Text.Encoding.Default)
            Dim str As String
            Dim i As Integer

            'DataGridViewの全レコードを
            For i = 0 To dgvStation.Rows.Count - 1
                '一つの文字列にまとめる
                str = dgvStation.Rows(i).Cells(0).Value & "," & dgvStation.Rows(i).Cells(1).Value & vbCrLf

                '書き込み
                writer.Write(str)
            Next
            'すべてフラッシュする
            writer.Close()
            ' Closing the writer also closes the FileStream it wraps, so the file is complete
            ' before this message appears.
            MsgBox("Export Complete")

        End If
    End Sub
#End Region

End Class
