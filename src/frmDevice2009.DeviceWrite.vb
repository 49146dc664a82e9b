' Pushes the settings entered on this device form into a GX2009 instrument and records the write
' in the database. It also keeps the form's edit state and input values in line.
' SettingDeviceAndInsertDeviceLog checks the serial number, then sends each setting group to the
' device in a fixed order, retrying the per-sensor alarm groups. It then commits to EEPROM and
' only after that opens an OleDb connection to insert a device log row. InsertCommentLog
' separately saves the memo and operator text in one transaction. The remaining handlers load
' alarm defaults into the sensor grid, set the shared m_IsModify flag on edits, snap numeric
' inputs to allowed steps, and manage closing.
Option Explicit On
Imports System.Data.OleDb
Imports System.ComponentModel
Imports DevCommonLibrary = DockingE2
Imports DevGX2009
Imports DockingE2.General

Partial Public Class frmDevice2009
    Inherits System.Windows.Forms.Form

    '===================================================================================================
    '= NAME: SettingDeviceAndInsertDeviceLog()
    '= 
    '= 機能	: デバイスの設定を行う関数
    '= 作成	: 2008/09/06
    '= 変更	: 2009/03/09 Bumpカスタマイズ対応                               
    '===================================================================================================
    Private Function SettingDeviceAndInsertDeviceLog(ByRef dev As GX2009) As Integer

        ' Holds the status of the most recent device call; every write below treats zero as
        ' success and anything else as failure.
        Dim rc As Integer
        Dim oleCon As General.OleDbCon = Nothing
        ' One buffer shared by all five per-sensor value groups, so it must be refilled before
        ' each group's write.
        Dim tmpAlarmValue() As Single
        Dim bAll1stAlarmOK As Boolean
        Dim bAll2ndAlarmOK As Boolean
        Dim bAllSTELAlarmOK As Boolean
        Dim bAllTWAAlarmOK As Boolean
        Dim bAllCALOK As Boolean
        Dim tmpCradle As CradleGX2009

        ' Sized to the device's sensor slot count, so a count of 4 gives indices 0 to 3, the same
        ' range every sensor loop below walks.
        ReDim tmpAlarmValue(dev.SensorCmdCount - 1)

        oleCon = Nothing
        ' The serial number is read before any write and outside the Try, so a read failure
        ' returns -1 with no start line in the log list and no database connection opened.
        rc = dev.SerialNumberRead()
        If rc <> 0 Then
            Return -1
        End If
        ' The write only goes ahead when the device still reports the serial number this object
        ' expects; a mismatch returns -2, which keeps it apart from the -1 used for communication
        ' or write failures.
        If dev.SerialNo <> dev.SerialNumber.Read Then
            Return -2
        End If

        ' From here each failed write returns -1 at once, and the Finally block still runs.
        ' Settings already sent to the device before the failing step are not undone.
        Try

            ' Start and end lines are both written to the main form's log list, so a missing end
            ' line marks a write that stopped partway.
            g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " start")

            '----------------------------------------------------------------------------------------------
            ' UserID
            '----------------------------------------------------------------------------------------------
            rc = dev.UserIDWrite(txtUserID.Text)
            ' Every write follows the same pattern: the first nonzero result ends the sequence, so
            ' later settings, the EEPROM commit and the database log are all skipped.
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' StationID
            '----------------------------------------------------------------------------------------------
            rc = dev.StationIDWrite(txtStationID.Text)
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Alarm type
            '----------------------------------------------------------------------------------------------
            rc = dev.AlarmPatternWrite(CheckFactoryValue(FactoryEnums.enumAlarmPattern))
            ' Alarm pattern comes from the factory option group, while the calibration and log
            ' options below come from the setup option group.
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Measuring cycle
            '----------------------------------------------------------------------------------------------
            rc = dev.IntervalTrendCycleWrite(nudSamInterval.Value)
            ' The sample interval is taken after nudSamInterval_ValueChanged has snapped it to one
            ' of its allowed steps.
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Calibration reminder
            '----------------------------------------------------------------------------------------------
            rc = dev.CalibrationReminderWrite(CheckSetupValue(SetupEnums.enumCalLimDisp))
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Periodic calibration
            '----------------------------------------------------------------------------------------------
            rc = dev.CalibrationPeriodCheckMethodWrite(CheckSetupValue(SetupEnums.enumCalLimCheck))
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Calibration interval
            '----------------------------------------------------------------------------------------------
            rc = dev.CalibrationIntervalWrite(nudCalInterval.Value)
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Data log overwrite
            '----------------------------------------------------------------------------------------------
            rc = dev.DataLogOverwriteOnOffWrite(CheckSetupValue(SetupEnums.enumLogOverWrite))
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Banded Alarm type
            '----------------------------------------------------------------------------------------------
            rc = dev.OxyAlarmTypeWrite(CheckOtherValue(OtherEnums.enumOXYPattern))
            ' The banded alarm type is read from the same "other" option group that later supplies
            ' the language and bump function values.
            If rc <> 0 Then
                Return -1
            End If

            '----------------------------------------------------------------------------------------------
            ' All Gas Data @with Update phase 2
            '----------------------------------------------------------------------------------------------
            Dim tmpGasName() As String
            Dim tmpUnit() As String
            Dim tmpFullScale() As String
            Dim tmpDigit() As String

            ' Four parallel text arrays, one slot per sensor, sent together in a single
            ' AllGasDataWrite call.
            ReDim tmpGasName(dev.SensorCmdCount - 1)
            ReDim tmpUnit(dev.SensorCmdCount - 1)
            ReDim tmpFullScale(dev.SensorCmdCount - 1)
            ReDim tmpDigit(dev.SensorCmdCount - 1)

            Dim i As Integer
            ' Every slot starts as a star placeholder, four stars for name and unit and five for
            ' full scale and digit. Slots for unused sensors are still sent, with this filler.
            For i = 0 To tmpGasName.GetUpperBound(0)
                tmpGasName(i) = "".PadRight(4, "*")
                tmpUnit(i) = "".PadRight(4, "*")
                tmpFullScale(i) = "".PadRight(5, "*")
                tmpDigit(i) = "".PadRight(5, "*")
            Next

            Dim j As Integer
            For j = 0 To dev.SensorCmdCount - 1
                ' Grid row j is matched to sensor slot j, so the grid needs at least
                ' SensorCmdCount rows. Rows whose full name is "---(---)" keep their star
                ' placeholders.
                If dgvSensor.Item("SensorFullName", j).Value <> "---(---)" Then
                    tmpGasName(j) = dgvSensor.Item("GASNAME", j).Value()
                    tmpUnit(j) = g_ClsOther.CodeUnitStr(dgvSensor.Item("UNIT", j).Value())
                    ' The full scale value is formatted with that row's DIGIT value, so its
                    ' decimal places follow the sensor's resolution.
                    tmpFullScale(j) = g_ClsOther.DigitToFormat(dgvSensor.Item("FULL_SCALE", j).Value(), dgvSensor.Item("DIGIT", j).Value(), True)
                    ' The digit itself is run through the same formatter with itself as the
                    ' precision, giving it the same text layout as the full scale field.
                    tmpDigit(j) = g_ClsOther.DigitToFormat(dgvSensor.Item("DIGIT", j).Value(), dgvSensor.Item("DIGIT", j).Value(), True)
                End If
            Next

            ' Name, unit, full scale and digit data for all sensors go out in one call, and a
            ' failure stops the write before any alarm values are sent.
            rc = dev.AllGasDataWrite(tmpGasName, tmpUnit, tmpFullScale, tmpDigit)
            If rc <> 0 Then
                Return -1
            End If
            'End with Update phase 2

            '----------------------------------------------------------------------------------------------
            ' 1st alarm
            '----------------------------------------------------------------------------------------------
            bAll1stAlarmOK = False
            bAll2ndAlarmOK = False
            bAllSTELAlarmOK = False
            bAllTWAAlarmOK = False
            bAllCALOK = False

            ' Up to three passes, and each pass resends only the groups still marked failed. For
            ' example, if only STEL fails on pass 1 and succeeds on pass 2, pass 2 sends STEL
            ' alone and pass 3 sends nothing.
            For retry3 As Integer = 1 To 3

                If bAll1stAlarmOK = False Then
                    ' The shared buffer is rebuilt from the grid every time, because the previous
                    ' group's write left its own values in it.
                    For idx As Integer = 0 To (dev.SensorCmdCount - 1)
                        ' A blank or non-numeric cell is sent as enumGasEventNODATA rather than a
                        ' zero threshold.
                        If IsNumeric(dgvSensor.Item("Warning", idx).Value()) Then
                            ' The cell value converts implicitly to Single; IsNumeric has already
                            ' screened out text that would fail this conversion.
                            tmpAlarmValue(idx) = dgvSensor.Item("Warning", idx).Value()
                        Else
                            tmpAlarmValue(idx) = enumGasEventNODATA
                        End If
                    Next

                    rc = dev.FirstAlarmWrite(tmpAlarmValue)
                    If rc = 0 Then
                        bAll1stAlarmOK = True
                    End If

                End If

                If bAll2ndAlarmOK = False Then
                    For idx As Integer = 0 To (dev.SensorCmdCount - 1)
                        If IsNumeric(dgvSensor.Item("Alarm", idx).Value()) Then
                            tmpAlarmValue(idx) = dgvSensor.Item("Alarm", idx).Value()
                        Else
                            tmpAlarmValue(idx) = enumGasEventNODATA
                        End If
                    Next
                    rc = dev.SecondAlarmWrite(tmpAlarmValue)
                    If rc = 0 Then
                        bAll2ndAlarmOK = True
                    End If
                End If

                If bAllSTELAlarmOK = False Then
                    For idx As Integer = 0 To (dev.SensorCmdCount - 1)
                        If IsNumeric(dgvSensor.Item("STEL", idx).Value()) Then
                            tmpAlarmValue(idx) = dgvSensor.Item("STEL", idx).Value()
                        Else
                            tmpAlarmValue(idx) = enumGasEventNODATA
                        End If
                    Next
                    rc = dev.STELAlarmWrite(tmpAlarmValue)
                    If rc = 0 Then
                        bAllSTELAlarmOK = True
                    End If
                End If

                If bAllTWAAlarmOK = False Then
                    For idx As Integer = 0 To (dev.SensorCmdCount - 1)
                        If IsNumeric(dgvSensor.Item("TWA", idx).Value()) Then
                            tmpAlarmValue(idx) = dgvSensor.Item("TWA", idx).Value()
                        Else
                            tmpAlarmValue(idx) = enumGasEventNODATA
                        End If
                    Next
                    rc = dev.TWAAlarmWrite(tmpAlarmValue)
                    If rc = 0 Then
                        bAllTWAAlarmOK = True
                    End If
                End If

                If bAllCALOK = False Then
                    For idx As Integer = 0 To (dev.SensorCmdCount - 1)
                        If IsNumeric(dgvSensor.Item("AUTO_CAL", idx).Value()) Then
                            tmpAlarmValue(idx) = dgvSensor.Item("AUTO_CAL", idx).Value()
                        Else
                            tmpAlarmValue(idx) = enumGasEventNODATA
                        End If
                    Next
                    rc = dev.AutoCALDensityWrite(tmpAlarmValue)
                    If rc = 0 Then
                        bAllCALOK = True
                    End If
                End If
            Next

            ' A group still failing after all three passes aborts the whole write with -1, before
            ' the cradle display refresh and the remaining settings.
            If bAll1stAlarmOK = False Or bAll2ndAlarmOK = False Or bAllSTELAlarmOK = False Or bAllTWAAlarmOK = False Or bAllCALOK = False Then
                Return -1
            End If

            ' The display refresh goes through the cradle cast to CradleGX2009, and happens only
            ' once every per-sensor value group has been accepted.
            tmpCradle = CType(dev.Cradle, CradleGX2009)
            rc = tmpCradle.RefreshDisplay("01")

            '----------------------------------------------------------------------------------------------
            ' Auto Zero
            '----------------------------------------------------------------------------------------------
            rc = dev.AutoZeroWrite(CheckSetupValue(SetupEnums.enumAutoZero))
            ' Auto zero, the password settings, demand zero and language follow the alarm values,
            ' each again ending the write on failure.
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' User passwd
            '----------------------------------------------------------------------------------------------
            rc = dev.PasswordSetWrite(CheckSetupValue(SetupEnums.enumUseUserPassword), txtUserPasswd.Text)
            ' PasswordSetWrite receives both the enable option and the password text; the separate
            ' PasswordWrite below sends the text again on its own.
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' Password
            '----------------------------------------------------------------------------------------------

            rc = dev.PasswordWrite(txtUserPasswd.Text)
            If rc <> 0 Then
                Return -1
            End If

            '----------------------------------------------------------------------------------------------
            ' Demand Zero
            '----------------------------------------------------------------------------------------------

            rc = dev.DemandZeroSpanFCDispWrite(CheckSetupValue(SetupEnums.enumDemandZero), 0)

            ' Demand zero is sent with a fixed second argument of 0 along with the setup option
            ' value.
            If rc <> 0 Then
                Return -1
            End If

            ' The language sent to the device comes from the spec type value in the "other" option
            ' group.
            rc = dev.LanguageWrite(CheckOtherValue(OtherEnums.enumSpecType))
            If rc <> 0 Then
                Return -1
            End If

            ' Bump settings are written only when m_IsBumpVer is True; otherwise the device's bump
            ' settings are left as they are.
            If m_IsBumpVer = True Then
                '----------------------------------------------------------------------------------------------
                ' Bump function
                '----------------------------------------------------------------------------------------------
                rc = dev.BumpFuncWrite(CheckOtherValue(OtherEnums.enumBumpFunction))
                If rc <> 0 Then
                    Return -1
                End If
                '----------------------------------------------------------------------------------------------
                ' Bump reminder
                '----------------------------------------------------------------------------------------------
                rc = dev.BumpReminderWrite(CheckSetupValue(SetupEnums.enumBumpLimDisp))
                If rc <> 0 Then
                    Return -1
                End If
                '----------------------------------------------------------------------------------------------
                ' Bump interval　条件入力されてから
                '----------------------------------------------------------------------------------------------
                rc = dev.BumpIntervalWrite(nudBumpInterval.Value)
                If rc <> 0 Then
                    Return -1
                End If
                '----------------------------------------------------------------------------------------------
                ' Periodic Bump
                '----------------------------------------------------------------------------------------------
                rc = dev.BumpPeriodCheckMethodWrite(CheckSetupValue(SetupEnums.enumBumpLimCheck))
                If rc <> 0 Then
                    Return -1
                End If
                '----------------------------------------------------------------------------------------------
                ' Bump conditions
                '----------------------------------------------------------------------------------------------
                rc = dev.BumpCondWrite(CInt(nudBumpTime.Value), CInt(nudBumpThreshold.Value), CInt(nudCalAfterBump.Value), IIf(chkCalAfterBump.Checked, 1, 0))
                ' The bump time, threshold and post-bump calibration spinners are truncated to
                ' Integer with CInt, and the checkbox becomes 1 or 0. These values were already
                ' snapped to their steps by the Validating handlers further down.
                If rc <> 0 Then
                    Return -1
                End If
            End If

            '----------------------------------------------------------------------------------------------
            ' Serial No
            '----------------------------------------------------------------------------------------------
            rc = dev.SerialNumberWrite(txtSerialNo.Text)
            ' The serial number from the text box is written back after every other setting has
            ' succeeded.
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' EEPROM
            '----------------------------------------------------------------------------------------------
            rc = dev.EEPROMWrite()
            ' EEPROMWrite is reached only when every earlier write returned zero, so the database
            ' log below is written only for a sequence that completed on the device.
            If rc <> 0 Then
                Return -1
            End If
            '----------------------------------------------------------------------------------------------
            ' 設定値の変更をログに反映する
            '----------------------------------------------------------------------------------------------
            oleCon = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            '----------------------------------------------------------------------------------------------
            ' インスタンスログ挿入
            '----------------------------------------------------------------------------------------------
            Dim insertNo As Int64 = g_deviceID
            ' The current g_deviceID becomes this log row's number and the counter is then
            ' advanced, so the next insert in this process gets the next number.
            g_deviceID += 1
            ' The log row is stamped with the local time of the insert, not the start of the
            ' write.
            dev.InsertDeviceLog(1, insertNo, oleCon, Now)

            '------------------------------------------------------
            ' 20080201 作業MODEを設定にするためにメソッドを呼び出す 
            '------------------------------------------------------
            If dev.Cradle.CradleStatus = DevCommonLibrary.BaseCradle.EnumStatus.STS_FAILURE Then
                ' A cradle that was in the failure state is set back to normal after a complete
                ' write, and the main form's device list is refreshed to show it.
                dev.Cradle.CradleStatus = DevCommonLibrary.BaseCradle.EnumStatus.STS_NORMAL
                g_MainForm.RefreshDeviceList()
            End If
            '------------------------------------------------------------------------
            g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " end")

            ' Zero is returned only on this path, after the device writes, the EEPROM commit and
            ' the log insert have all finished.
            Return 0

        Catch ex As Exception
            ' Any exception, including a database error during the log insert, is logged with its
            ' stack trace and reported as -1, the same code as a failed device write.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -1
        Finally
            ' The connection exists only if execution reached the logging stage, so earlier
            ' returns skip Disconnect.
            If Not (oleCon Is Nothing) Then
                oleCon.Disconnect()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Saves the memo and operator text to the IDS row whose ID is m_ID, inside one transaction,
    ''' and returns 0 on success or -1 on an exception.
    ''' </summary>
    Private Function InsertCommentLog() As Integer

        Dim oleCon As OleDbCon = Nothing
        Dim sqlStr As String
        Try

            oleCon = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            ' The inner Try owns the transaction and rolls it back on error, while the outer
            ' Finally disconnects in every case once the connection object exists.
            oleCon.BeginTrans()
            Try
                '---------------------------------------------------------------------------------------            
                ' Update the memo and DeviceLog
                '---------------------------------------------------------------------------------------            
                sqlStr = "UPDATE IDS "
                sqlStr &= " SET "
                ' Val2SqlStr turns each text value into its SQL form, so user text is not pasted
                ' into the statement directly.
                sqlStr &= " [NOTE] = " & oleCon.Val2SqlStr(txtMemo.Text)
                sqlStr &= " , OPERATOR = " & oleCon.Val2SqlStr(txtOperator.Text)
                sqlStr &= " WHERE ID = " & oleCon.Val2SqlStr(m_ID)
                oleCon.ExecuteSql(sqlStr)

                ' The commit is inside the inner Try, so an exception while committing also leads
                ' to a rollback attempt and -1.
                oleCon.CommitTrans()

                Dim tmpDevice As BaseDevice
                tmpDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

                Return 0

            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                ' The rollback runs before -1 is returned, and the outer Finally then closes the
                ' connection.
                oleCon.RollbackTrans()
                Return -1
            End Try
        Finally
            If Not (oleCon Is Nothing) Then
                oleCon.Disconnect()
            End If
        End Try

    End Function

    ''' <summary>
    ''' btnLoadFactoryDefaults_Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <Multilingual>
    ''' <comUpdate date="2008/11/01"></comUpdate>
    ''' </Multilingual>
    Private Sub btnLoadFactoryDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                            Handles btnLoadFactoryDefaults.Click
        ' Copies the reference alarm values from g_Setting.AlarmRefference into each configured
        ' sensor row; any exception is logged and shown as Message000.
        Try
            Dim dataView As New DataView()
            ' A fresh DataView over the reference table, whose RowFilter is replaced for each row.
            dataView.Table() = g_Setting.AlarmRefference

            Dim dr As DataRow
            For Each dr In dgvSensor.Rows
                ' Rows marked "---(---)" have no sensor and are left as they are.
                If dr.Item("SensorFullName") <> "---(---)" Then
                    ' The filter quotes the row's Sensor ID as text, so an ID of 12 gives "ID =
                    ' '12'".
                    dataView.RowFilter = "ID = '" & dr.Item("Sensor ID") & "'"
                    ' With no matching reference row the grid row keeps its current values; with
                    ' several matches only the first is used.
                    If dataView.Count > 0 Then
                        dr.Item("1st Alarm") = dataView(0).Item("1stAlarm")
                        dr.Item("2nd Alarm") = dataView(0).Item("2ndAlarm")
                        dr.Item("TWA Alarm") = dataView(0).Item("TWAAlarm")
                        dr.Item("STEL Alarm") = dataView(0).Item("STELAlarm")
                        dr.Item("Concentration") = dataView(0).Item("Concentration")
                    End If
                End If
            Next
            dataView = Nothing
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim str As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(str, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' btnLoadUserDefaults_Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <Multilingual>
    ''' <comUpdate date="2008/11/01"></comUpdate>
    ''' </Multilingual>
    Private Sub btnLoadUserDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                            Handles btnLoadUserDefaults.Click
        ' Same copy as the factory defaults handler, but the values come from
        ' g_Setting.DefaultAlarmSetting.
        Try
            Dim dataView As New DataView()
            dataView.Table() = g_Setting.DefaultAlarmSetting
            Dim dr As DataRow
            For Each dr In dgvSensor.Rows
                If dr.Item("SensorFullName") <> "---(---)" Then
                    dataView.RowFilter = "ID = '" & dr.Item("Sensor ID") & "'"
                    If dataView.Count > 0 Then
                        dr.Item("1st Alarm") = dataView(0).Item("1stAlarm")
                        dr.Item("2nd Alarm") = dataView(0).Item("2ndAlarm")
                        dr.Item("TWA Alarm") = dataView(0).Item("TWAAlarm")
                        dr.Item("STEL Alarm") = dataView(0).Item("STELAlarm")
                        dr.Item("Concentration") = dataView(0).Item("Concentration")
                    End If
                End If
            Next
            dataView = Nothing
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim str As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(str, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' btnCancel_Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <Multilingual>
    ''' <comCreate date="2008/11/27"></comCreate>
    ''' </Multilingual>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles btnCancel.Click
        ' Closing the form raises frmDevice_Closed, which handles owner cleanup and polling.
        Me.Close()
    End Sub

    ''' <summary>
    ''' frmDevice_Closed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <Multilingual>
    ''' <comCreate date="2008/11/27"></comCreate>
    ''' </Multilingual>
    Private Sub frmDevice_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' The form is detached from its owner first, and main form polling is turned back on only
        ' when btnOK is enabled.
        Me.Owner.RemoveOwnedForm(Me)
        If btnOK.Enabled Then
            g_MainForm.PollingEnable(True)
        End If
        ' The form disposes itself after closing, so the same instance cannot be shown again.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Called when the device is removed. It brings the form to the front, shows a dialog that
    ''' closes itself after 10 seconds, then closes the form.
    ''' </summary>
    Public Sub CloseByDeviceEject()
        Me.Visible = True

        ' A minimized form is restored so the notice is seen; otherwise the form is only
        ' activated.
        If (Me.WindowState = FormWindowState.Minimized) Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.Activate()
        End If

        ' The form is disabled while the timed dialog is up, so nothing can be edited during the
        ' countdown.
        Me.Enabled = False

        Dim msg As String
        Dim frm As frmTimingDialog

        ' The "10" placed in Message042 matches CloseSecond below, so the text shows the same
        ' countdown the dialog uses.
        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message042"), "10", "", "")

        frm = New frmTimingDialog()
        frm.Message1 = g_ClsAppMessage.GetMessage("Message041")
        frm.Message2 = msg
        frm.CloseSecond = 10
        frm.ShowDialog(Me)
        ' Both modify flags are cleared before Close, so the form closes with no pending changes
        ' recorded.
        m_IsModify = False
        m_IsModifyComment = False
        Me.Enabled = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub rdoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles rdoL_LL.Click, rdoL_H.Click, _
                     rdoCalLimitTypeNone.Click, _
                     rdoCalLimitTypeEnable.Click, _
                     rdoCalLimitTypeDisable.Click, _
                     rdoBumpLimitTypeNone.Click, _
                     rdoBumpLimitTypeEnable.Click, _
                     rdoBumpLimitTypeDisable.Click
        ' Any click on these limit-type radio buttons marks the settings as changed, even if the
        ' same option is clicked again.
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' 設定変更がされているかチェック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CheckBoxModify_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            chkEnablePasswd.CheckedChanged, _
            chkCalLimitDisp.CheckedChanged, _
            chkAutoZero.CheckedChanged, _
            chkDemanZero.CheckedChanged, _
            chkBumpRemainder.CheckedChanged, _
            chkCalAfterBump.CheckedChanged, _
            chkAlarmLatching.CheckedChanged, _
            chkLogOverwirte.CheckedChanged
        ' A change to any of these option checkboxes sets the shared m_IsModify flag.
        m_IsModify = True
    End Sub

    '-------------------------------------------------------------------------------
    ' Data Measure interval Data Log Intervalの値を丸める(10 15 20 30 40 60 180 300 600と
    '-------------------------------------------------------------------------------
    Private Sub nudSamInterval_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSamInterval.ValueChanged
        ' Snaps the sample interval to an allowed step when a spinner step lands between steps.
        ' For example, up from 30 reaches 40 and jumps to 60; down from 60 reaches 50 and drops to
        ' 30. Values 10, 20, 30, 60, 180, 300 and 600 pass unchanged.
        Dim value As Integer = sender.Value
        If value = 10 Then
        ElseIf value = 15 Then
            ' Setting sender.Value here raises ValueChanged again; the new value falls in an
            ' unchanged branch, so the second pass only sets the flag.
            sender.Value = 10
        ElseIf value = 20 Then
        ElseIf value = 50 Then
            sender.Value = 30
        ElseIf value = 40 OrElse value = 170 Then
            sender.Value = 60
        ElseIf value = 70 OrElse value = 290 Then
            sender.Value = 180
        ElseIf value = 190 OrElse value = 590 Then
            sender.Value = 300
        ElseIf value = 310 Then
            sender.Value = 600
        End If
        ' The flag is set on every value change, including the changes this handler makes itself.
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Validateイベントで1回だけチェックを行う。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub nudBumpInterval_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpInterval.Validating
        ' Runs once when the bump interval loses focus; it resets text that fails the character
        ' check and clamps other values to the spinner's limits.
        Dim strMessage As String

        '-------------------------------------------------------------------------------
        ' 最初にスペースだけなのかを確認し、スペースの場合はエラー表示し、最小値をセット 
        '-------------------------------------------------------------------------------
        If Not g_ClsOther.IsAlphaNumeric(nudBumpInterval.Text, 4) Then
            strMessage = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpInterval.Text = CStr(nudBumpInterval.Minimum)
            e.Cancel = True
        Else
            '-------------------------------------------------------------------------------
            ' 　スペースでない場合、最小値と最大値をチェック
            '-------------------------------------------------------------------------------
            If CInt(nudBumpInterval.Text) < nudBumpInterval.Minimum Then
                nudBumpInterval.Text = CStr(nudBumpInterval.Minimum)
            ElseIf CInt(nudBumpInterval.Text) > nudBumpInterval.Maximum Then
                nudBumpInterval.Text = CStr(nudBumpInterval.Maximum)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ValidateイベントでBump Timeに入力された値を,丸める
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub nudBumpTime_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpTime.Validating
        ' Snaps bump time to 30, 45, 60 or 90 after the same character check used for the bump
        ' interval.
        Dim strMessage As String
        Dim setValue As Integer

        '-------------------------------------------------------------------------------
        ' 最初にスペースだけなのかを確認し、スペースの場合はエラー表示し、最小値をセット 
        '-------------------------------------------------------------------------------
        If Not g_ClsOther.IsAlphaNumeric(nudBumpTime.Text, 4) Then
            strMessage = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpTime.Text = CStr(nudBumpTime.Minimum)
            e.Cancel = True
        Else
            setValue = CInt(nudBumpTime.Text)
            '-------------------------------------------------------------------------------
            ' 30～90sの間で入力された値を丸める
            '-------------------------------------------------------------------------------
            If setValue <= 37 Then
                setValue = 30
            ElseIf setValue <= 52 Then
                setValue = 45
            ElseIf setValue <= 75 Then
                setValue = 60
            Else
                setValue = 90
            End If
            nudBumpTime.Text = CStr(setValue)
        End If

    End Sub

    ''' <summary>
    ''' ValidateイベントでBump thresholdに入力された値を,丸める
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub nudBumpThreshold_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpThreshold.Validating
        ' Snaps the bump threshold to a multiple of 10 between 10 and 50 after the character
        ' check.
        Dim strMessage As String
        Dim setValue As Integer

        '-------------------------------------------------------------------------------
        ' 最初にスペースだけなのかを確認し、スペースの場合はエラー表示し、最小値をセット 
        '-------------------------------------------------------------------------------
        If Not g_ClsOther.IsAlphaNumeric(nudBumpThreshold.Text, 4) Then
            strMessage = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpThreshold.Text = CStr(nudBumpThreshold.Minimum)
            e.Cancel = True
        Else
            setValue = CInt(nudBumpThreshold.Text)
            '-------------------------------------------------------------------------------
            ' 10～50の間で入力された値を丸める
            '-------------------------------------------------------------------------------
            If setValue < 15 Then
                setValue = 10
            ElseIf setValue < 25 Then
                setValue = 20
            ElseIf setValue < 35 Then
                setValue = 30
            ElseIf setValue < 45 Then
                setValue = 40
            Else
                setValue = 50
            End If
            nudBumpThreshold.Text = CStr(setValue)
        End If
    End Sub

    ''' <summary>
    ''' ValidateイベントでBump Calbration afterに入力された値を,丸める
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub nudCalAfterBump_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalAfterBump.Validating
        ' Forces the calibration-after-bump value to either 90 or 120 after the character check.
        Dim strMessage As String
        Dim setValue As Integer

        '-------------------------------------------------------------------------------
        ' 最初にスペースだけなのかを確認し、スペースの場合はエラー表示し、最小値をセット 
        '-------------------------------------------------------------------------------
        If Not g_ClsOther.IsAlphaNumeric(nudCalAfterBump.Text, 4) Then
            strMessage = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalAfterBump.Text = CStr(nudCalAfterBump.Minimum)
            e.Cancel = True
        Else
            setValue = CInt(nudCalAfterBump.Text)
            '-------------------------------------------------------------------------------
            ' 90～120の間で入力された値を丸める
            '-------------------------------------------------------------------------------
            If setValue < 105 Then
                setValue = 90
            Else
                setValue = 120
            End If
            nudCalAfterBump.Text = CStr(setValue)
        End If
    End Sub

    ''' <summary>
    ''' nudBumpInterval値の変更で設定の変更を
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NumericUDModify_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles nudBumpInterval.ValueChanged, nudCalInterval.ValueChanged
        ' A change to either interval spinner marks the settings as changed, like the checkbox and
        ' radio handlers.
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' 最大文字カウントの更新
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtSerialNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.GotFocus, txtUserID.GotFocus, txtStationID.GotFocus
        ' Serial number, user ID and station ID boxes share this handler, which passes the focused
        ' box on to lblSpaceCountUpdate.
        lblSpaceCountUpdate(sender, e)
    End Sub

End Class
