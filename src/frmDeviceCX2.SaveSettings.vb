' Saves the changes made on this device settings form in two stages. The OK click handler checks
' the form, asks the user to confirm, stores the memo and operator through InsertCommentLog, turns
' off polling on the device's cradle, shows a waiting form and starts tmrSave. The timer tick then
' writes every setting to the device through SettingDeviceAndInsertDeviceLog, reports the result,
' turns polling back on and closes the form. m_SaveCradle, m_fmWaiting and the two modify flags
' are shared between these steps, so the tick must only run after btnOK_Click has set them.
Imports DockingE2.General

Partial Public Class frmDeviceCX2
    Inherits System.Windows.Forms.Form

    ' Cradle whose polling was switched off in btnOK_Click for the pending save.
    Private m_SaveCradle As BaseCradle

    ''' <summary>
    ''' Keeps the form open on Cancel, on any failed check and when the comment cannot be saved. A
    ''' No answer throws away all edits and closes the form. A Yes answer either saves only the
    ''' comment, or saves the comment and hands the device write to tmrSave.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim objBaseDevice As BaseDevice

        Dim enableSetting As Boolean

        Dim clsConvertUnit As New ConvertUnit

        ' Looks up the device by the serial number shown in the header. Nothing here means the
        ' device is no longer in any cradle. This lookup runs before the Try block.
        objBaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        Try

            ' A memo that was edited and then changed back to its original text no longer counts
            ' as a comment change.
            If m_IsModifyComment Then
                If txtMemo.Text = m_OrgMemo Then
                    m_IsModifyComment = False
                End If

            End If

            ' With no settings change and no real comment change, the form simply closes.
            If Not m_IsModify Then
                If Not m_IsModifyComment Then
                    Me.Close()
                    Return
                End If

            End If

            ' When only the comment changed, only the database row is updated and the device is
            ' not touched. If that update fails, the flags stay set and the form stays open so the
            ' user can try again.
            If Not m_IsModify Then
                If m_IsModifyComment Then
                    Dim srCMsg As String = g_ClsAppMessage.GetMessage("Message005")

                    Dim dRslt As DialogResult = MessageBox.Show(srCMsg, _
                                                Application.ProductName, _
                                                MessageBoxButtons.YesNoCancel, _
                                                MessageBoxIcon.Question)

                    If dRslt = DialogResult.Cancel Then Exit Sub

                    If dRslt = DialogResult.No Then
                        m_IsModify = False
                        m_IsModifyComment = False
                        Me.Close()
                        Return
                    End If

                    Dim iRslt As Integer = InsertCommentLog()

                    If iRslt <> 0 Then
                        Dim srDMsg As String = g_ClsAppMessage.GetMessage("Message567")

                        MessageBox.Show(srDMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        m_IsModify = False
                        m_IsModifyComment = False
                        Me.Close()
                    End If

                    Exit Sub
                End If

            End If


            ' The device was removed after the form opened, so the form closes through the eject
            ' path instead of saving.
            If objBaseDevice Is Nothing Then
                CloseByDeviceEject()
                Return
            End If

            ' The serial number, station ID and user ID are required, and each one is checked in
            ' turn. The first empty field shows its own message and stops the save.
            If txtSerialNo.Text = "" Then
                Dim srMsg As String = g_ClsAppMessage.GetMessage("Message026")

                MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If

            If txtStationID.Text = "" Then
                Dim srMsg As String = g_ClsAppMessage.GetMessage("Message027")

                MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If

            If txtUserID.Text = "" Then
                Dim srMsg As String = g_ClsAppMessage.GetMessage("Message028")

                MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If

            ' "---(---)" in SensorFullName marks a sensor slot with no sensor fitted. At least one
            ' row must hold a real sensor, otherwise the save is refused.
            Dim nGasCount As Integer = 0
            For iIndex As Integer = 0 To dgvSensor.Rows.Count - 1
                If dgvSensor.Item("SensorFullName", iIndex).Value <> "---(---)" Then
                    nGasCount += 1
                End If
            Next

            If nGasCount = 0 Then
                Dim srMsg As String = g_ClsAppMessage.GetMessage("Message098")

                MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '------------------------------------------------------------------------------
            'check Alarm and Waring setting for Setting apply to sensor
            For Each dgvCells As DataGridViewRow In dgvSensor.Rows
                Dim Gasname As String
                Dim UnitStr As String

                ' "*****" marks a value the sensor does not have. The warning/alarm order is
                ' checked only when both values are present.
                If dgvCells.Cells("SensorFullName").Value <> "---(---)" Then

                    Gasname = dgvCells.Cells("GASNAME").Value
                    UnitStr = g_ClsOther.CodeUnitStr(dgvCells.Cells("UNIT").Value)
                    If CStr(dgvCells.Cells("Warning").Value) <> "*****" And _
                        CStr(dgvCells.Cells("Alarm").Value) <> "*****" Then

                        ' For oxygen sensors, rdoL_LL chooses the direction of the check. In L-LL
                        ' mode the warning must not be below the alarm: Warning 18 with Alarm 19.5
                        ' fails with Message596. Otherwise the warning must not be above the
                        ' alarm.
                        If dgvCells.Cells("SENSOR_TYPE").Value = mdlCalibrationStation.SensorTypeEnum.enumSensorOXY Then
                            'O2 gtp
                            enableSetting = rdoL_LL.Checked

                            If enableSetting Then
                                'O2 L-LL
                                If CSng(dgvCells.Cells("Warning").Value) < CSng(dgvCells.Cells("Alarm").Value) Then
                                    Dim srMsg As String = g_ClsAppMessage.GetMessage("Message596")
                                    srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                                             dgvCells.Cells("SensorFullName").Value, _
                                                                             String.Empty, _
                                                                             String.Empty)

                                    MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If

                            Else
                                'O2 H-HH
                                If CSng(dgvCells.Cells("Warning").Value) > CSng(dgvCells.Cells("Alarm").Value) Then
                                    Dim srMsg As String = g_ClsAppMessage.GetMessage("Message621")
                                    srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                                             dgvCells.Cells("SensorFullName").Value, _
                                                                             String.Empty, _
                                                                             String.Empty)

                                    MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If

                            End If
                        Else
                            ' For every other sensor type the warning must not exceed the alarm.
                            ' For example, Warning 50 with Alarm 25 fails with Message621.
                            If CSng(dgvCells.Cells("Warning").Value) > CSng(dgvCells.Cells("Alarm").Value) Then
                                Dim srMsg As String = g_ClsAppMessage.GetMessage("Message621")
                                srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                                         dgvCells.Cells("SensorFullName").Value, _
                                                                         String.Empty, _
                                                                         String.Empty)

                                MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub

                            End If
                        End If
                    End If

                    ' The auto-calibration value is compared with the warning whenever both are
                    ' present, even when Alarm is "*****". For oxygen the auto-cal value must not
                    ' be above the warning. TC sensors are skipped. For all other sensors it must
                    ' not be below the warning: with Warning 25, AUTO_CAL 10 fails with Message081
                    ' while AUTO_CAL 50 passes.
                    If dgvCells.Cells("SENSOR_TYPE").Value = mdlCalibrationStation.SensorTypeEnum.enumSensorOXY Then

                        'oh no(oxy)
                        If CStr(dgvCells.Cells("Warning").Value) <> "*****" Then
                            If CStr(dgvCells.Cells("AUTO_CAL").Value) <> "*****" Then
                                If CSng(dgvCells.Cells("AUTO_CAL").Value) > CSng(dgvCells.Cells("Warning").Value) Then
                                    Dim srMsg As String = g_ClsAppMessage.GetMessage("Message075")
                                    srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                                             dgvCells.Cells("GASNAME").Value, _
                                                                             g_ClsAppMessage.GetMessage("String042"), _
                                                                             String.Empty)

                                    MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If
                        End If
                    ElseIf dgvCells.Cells("SENSOR_TYPE").Value = mdlCalibrationStation.SensorTypeEnum.enumSensorTC Then
                        'lag due to TC no S/R setting, user set FULL_SCALE setting only
                    Else
                        'oh no
                        If CStr(dgvCells.Cells("Warning").Value) <> "*****" Then
                            If CStr(dgvCells.Cells("AUTO_CAL").Value) <> "*****" Then
                                If CSng(dgvCells.Cells("AUTO_CAL").Value) < CSng(dgvCells.Cells("Warning").Value) Then
                                    Dim srMsg As String = g_ClsAppMessage.GetMessage("Message081")
                                    srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                                             dgvCells.Cells("GASNAME").Value, _
                                                                             g_ClsAppMessage.GetMessage("String042"), _
                                                                             String.Empty)

                                    MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If

                End If
            Next
            '------------------------------------------------------------------------------

            Dim srSMsg As String = g_ClsAppMessage.GetMessage("Message005")

            ' This is the final confirmation and works like the comment-only prompt: Cancel stays
            ' on the form and No discards the edits and closes.
            Dim dgRslt As DialogResult = MessageBox.Show(srSMsg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If dgRslt = DialogResult.Cancel Then Exit Sub

            If dgRslt = DialogResult.No Then
                m_IsModify = False
                m_IsModifyComment = False
                Me.Close()
                Return
            End If

            Cursor.Current = Cursors.WaitCursor

            ' Polling is stopped so the cradle is not queried while settings are written. The
            ' cradle is kept in m_SaveCradle so that tmrSave_Tick can turn polling back on even if
            ' the device lookup later returns Nothing.
            objBaseDevice.Cradle.EnablePolling = False
            m_SaveCradle = objBaseDevice.Cradle

            ' The comment is saved before any device write. If it fails, polling is restored and
            ' nothing is sent to the device.
            If InsertCommentLog() <> 0 Then
                objBaseDevice.Cradle.EnablePolling = True
                Dim srDMsg As String = g_ClsAppMessage.GetMessage("Message567")

                MessageBox.Show(srDMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The waiting form is owned by this form and shown before the timer starts. Because
            ' this handler then returns, the waiting form can appear before the tick handler
            ' starts the long device write.
            m_fmWaiting = New frmWaiting
            Me.AddOwnedForm(m_fmWaiting)

            m_fmWaiting.Show()

            tmrSave.Enabled = True

        Catch ex As Exception
            ' Any unexpected error is logged with its stack trace and reported with the generic
            ' message. The form stays open.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim srMsg As String = g_ClsAppMessage.GetMessage("Message000")

            MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try


    End Sub


    ''' <summary>
    ''' Does the device write that btnOK_Click set up. It expects m_fmWaiting and m_SaveCradle to
    ''' have been assigned there. On every path it disposes the waiting form and turns polling back
    ''' on.
    ''' </summary>
    Private Sub tmrSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSave.Tick

        Dim objBaseDevice As BaseDevice
        Dim iRslt As Integer
        Dim srMsg As String

        Try
            ' The timer is switched off first so the save runs only once per OK click.
            tmrSave.Enabled = False

            ' The device is looked up again because it may have been ejected while the waiting
            ' form was shown.
            objBaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

            ' On eject, the remembered cradle is used to restore polling, because the device
            ' object can no longer give its cradle.
            If objBaseDevice Is Nothing Then
                m_fmWaiting.Dispose()
                m_SaveCradle.EnablePolling = True
                CloseByDeviceEject()
                Return
            End If

            srMsg = g_ClsAppMessage.GetMessage("Message082")
            srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                     Trim(txtHeaderSerialNo.Text), _
                                                     String.Empty, _
                                                     String.Empty)
            g_MainForm.WriteLogList(1, srMsg)

            ' The return code is 0 on success, -1 when a read or write fails, and -2 when the
            ' serial number read from the device does not match the object.
            iRslt = SettingDeviceAndInsertDeviceLog(objBaseDevice)
            m_fmWaiting.Dispose()

            If iRslt <> 0 Then
                ' Maps each error code to its message. The message is shown, and the form still
                ' closes afterwards.
                Select Case iRslt
                    Case -1
                        srMsg = g_ClsAppMessage.GetMessage("Message061")

                    Case -2
                        srMsg = g_ClsAppMessage.GetMessage("Message059")

                    Case -3
                        srMsg = g_ClsAppMessage.GetMessage("Message025")

                End Select

                MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else

                If objBaseDevice Is Nothing Then
                    srMsg = g_ClsAppMessage.GetMessage("Message072")
                    srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                             Trim(txtHeaderSerialNo.Text), _
                                                             Trim(txtSerialNo.Text), _
                                                             String.Empty)
                    g_MainForm.WriteLogList(1, srMsg)

                Else
                    srMsg = g_ClsAppMessage.GetMessage("Message083")
                    srMsg = g_ClsStringHandler.FormatMessage(srMsg, _
                                                             Trim(txtHeaderSerialNo.Text), _
                                                             String.Empty, _
                                                             String.Empty)
                    g_MainForm.WriteLogList(1, srMsg)

                    ' After a successful save, the automatic power-off is moved to the configured
                    ' number of seconds from now. For example, with WaitingTimeForAutoPowerOff set
                    ' to 30, the device may power off 30 seconds after the save.
                    objBaseDevice.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                End If
            End If

            g_MainForm.RefreshDeviceList()

            ' Both flags are cleared so the form is no longer marked as edited when it closes.
            m_IsModify = False
            m_IsModifyComment = False

            ' Polling is restored whether the write succeeded or failed, and the form then closes.
            objBaseDevice.Cradle.EnablePolling = True

            Me.Close()

        Catch ex As Exception
            ' On an exception the waiting form is disposed and polling is restored through
            ' m_SaveCradle. The form is left open.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            m_fmWaiting.Dispose()
            m_SaveCradle.EnablePolling = True
            srMsg = g_ClsAppMessage.GetMessage("Message000")

            MessageBox.Show(srMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Writes all form values to the device in a fixed order and stops at the first write that
    ''' fails. It then adds a device log row to the database. It returns 0 on success, -1 on any
    ''' failure or exception, and -2 when the serial numbers do not match. The grid must have at
    ''' least SensorCmdCount rows, because rows are indexed by the device's sensor count.
    ''' </summary>
    Private Function SettingDeviceAndInsertDeviceLog(ByRef dev As CX2) As Integer

        Dim iRslt As Integer
        Dim clsDB As OleDbCon = Nothing

        Dim SerialNumberChanged As Boolean

        Dim Density() As Single
        Dim Status() As Integer

        Dim srMsg As String = ""

        ' Density has one slot per sensor and is reused for each of the five alarm-value writes
        ' below.
        ReDim Density(0 To dev.SensorCmdCount - 1)
        ReDim Status(0 To dev.SensorCmdCount - 1)

        ' The serial number is read fresh from the device before anything is written.
        iRslt = dev.SerialNumberRead

        If iRslt <> 0 Then
            Return -1
        End If

        ' If the serial number just read differs from the one this object holds, the method
        ' returns -2 before any write is made.
        If dev.SerialNo <> dev.SerialNumber.Read Then
            Return -2
        End If

        SerialNumberChanged = False

        If txtSerialNo.Text <> dev.SerialNo Then
            SerialNumberChanged = True
        End If

        Try

            g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " start")

            ' These single-value writes run in sequence, and any non-zero result returns -1 right
            ' away. Settings written before the failure stay on the device.
            iRslt = dev.LanguageWrite(CheckOtherValue(OtherEnums.enumSpecType))
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.UserIDWrite(txtUserID.Text)
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.StationIDWrite(txtStationID.Text)
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.LCDBacklightTimeWrite(nudBacklight.Value)
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.AlarmPatternWrite(CheckFactoryValue(FactoryEnums.enumAlarmPattern))
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.AlarmPattern2ndWrite(CheckFactoryValue(FactoryEnums.enumAlarm2ndPattern))
            If iRslt <> 0 Then
                Return -1
            End If

            '----------------------------------------------------------------------------------------------------
            'all gas setting Write

            Dim Gasname() As String = New String(0 To dev.SensorCmdCount - 1) {}
            Dim UnitStr() As String = New String(0 To dev.SensorCmdCount - 1) {}
            Dim FullScaleStr() As String = New String(0 To dev.SensorCmdCount - 1) {}
            Dim DigitStr() As String = New String(0 To dev.SensorCmdCount - 1) {}

            ' Every slot starts filled with asterisks: 4 for the gas name and unit, 5 for the full
            ' scale and digit. For example, with four slots and sensors only in rows 0 and 2, rows
            ' 1 and 3 are sent as asterisks.
            For index As Integer = 0 To Gasname.GetUpperBound(0)
                Gasname(index) = "".PadRight(4, "*")
                UnitStr(index) = "".PadRight(4, "*")
                FullScaleStr(index) = "".PadRight(5, "*")
                DigitStr(index) = "".PadRight(5, "*")
            Next

            For index As Integer = 0 To dev.SensorCmdCount - 1
                If dgvSensor.Item("SensorFullName", index).Value <> "---(---)" Then
                    Gasname(index) = dgvSensor.Item("GASNAME", index).Value
                    UnitStr(index) = g_ClsOther.CodeUnitStr(dgvSensor.Item("UNIT", index).Value)
                    ' The full scale and the digit value are both formatted with the row's DIGIT
                    ' setting.
                    FullScaleStr(index) = g_ClsOther.DigitToFormat(dgvSensor.Item("FULL_SCALE", index).Value, dgvSensor.Item("DIGIT", index).Value, True)
                    DigitStr(index) = g_ClsOther.DigitToFormat(dgvSensor.Item("DIGIT", index).Value, dgvSensor.Item("DIGIT", index).Value, True)
                End If
            Next

            iRslt = dev.AllGasDataWrite(Gasname, UnitStr, FullScaleStr, DigitStr)
            If iRslt <> 0 Then
                Return -1
            End If

            ' The alarm type for the enumOXYPattern setting is written only when the second grid
            ' row holds a sensor.
            If dgvSensor.Item("SensorFullName", 1).Value <> "---(---)" Then
                iRslt = dev.OxyAlarmTypeWrite(CheckOtherValue(OtherEnums.enumOXYPattern))
                If iRslt <> 0 Then
                    Return -1
                End If
            End If

            Dim boolFirstAlarm As Boolean = False
            Dim boolSecondAlarm As Boolean = False
            Dim boolStelAlarm As Boolean = False
            Dim boolTWAAlarm As Boolean = False
            Dim boolAutoDensity As Boolean = False

            ' Each of the five alarm-value writes is tried up to three times. A Boolean flag
            ' records each success, so later passes repeat only the writes that failed. Passes
            ' still run after everything has succeeded, but then they do nothing.
            For retry As Integer = 1 To 3

                '------------------------------------------------------
                'Alarm Density setting Write

                If Not boolFirstAlarm Then
                    For indexdensity As Integer = 0 To dev.SensorCmdCount - 1
                        ' A cell that is not numeric, such as "*****", is sent as -9999.
                        If IsNumeric(dgvSensor.Item("Warning", indexdensity).Value) Then
                            Density(indexdensity) = CSng(dgvSensor.Item("Warning", indexdensity).Value)
                        Else
                            Density(indexdensity) = -9999
                        End If
                    Next

                    iRslt = dev.FirstAlarmWrite(Density)
                    If iRslt = 0 Then
                        boolFirstAlarm = True
                    End If
                End If

                '------------------------------------------------------
                'Second Alarm Density setting Write

                If Not boolSecondAlarm Then

                    For indexdensity As Integer = 0 To dev.SensorCmdCount - 1
                        If IsNumeric(dgvSensor.Item("Alarm", indexdensity).Value) Then
                            Density(indexdensity) = CSng(dgvSensor.Item("Alarm", indexdensity).Value)
                        Else
                            Density(indexdensity) = -9999
                        End If
                    Next

                    iRslt = dev.SecondAlarmWrite(Density)
                    If iRslt = 0 Then
                        boolSecondAlarm = True
                    End If
                End If

                '------------------------------------------------------
                'STEL Density setting Write

                If Not boolStelAlarm Then

                    For indexdensity As Integer = 0 To dev.SensorCmdCount - 1
                        If IsNumeric(dgvSensor.Item("STEL", indexdensity).Value) Then
                            Density(indexdensity) = CSng(dgvSensor.Item("STEL", indexdensity).Value)

                        Else
                            Density(indexdensity) = -9999

                        End If
                    Next

                    iRslt = dev.STELAlarmWrite(Density)
                    If iRslt = 0 Then
                        boolStelAlarm = True
                    End If
                End If

                '------------------------------------------------------
                'TWA Density setting Write

                If Not boolTWAAlarm Then

                    For indexdensity As Integer = 0 To dev.SensorCmdCount - 1
                        If IsNumeric(dgvSensor.Item("TWA", indexdensity).Value) Then
                            Density(indexdensity) = CSng(dgvSensor.Item("TWA", indexdensity).Value)

                        Else
                            Density(indexdensity) = -9999
                        End If

                    Next

                    iRslt = dev.TWAAlarmWrite(Density)
                    If iRslt = 0 Then
                        boolTWAAlarm = True
                    End If
                End If

                '------------------------------------------------------
                'Auto Cal Density setting Write

                If Not boolAutoDensity Then

                    For indexdensity As Integer = 0 To dev.SensorCmdCount - 1

                        If IsNumeric(dgvSensor.Item("AUTO_CAL", indexdensity).Value) Then
                            Density(indexdensity) = CSng(dgvSensor.Item("AUTO_CAL", indexdensity).Value)

                        Else
                            Density(indexdensity) = -9999
                        End If

                    Next

                    iRslt = dev.AutoCALDensityWrite(Density)
                    If iRslt = 0 Then
                        boolAutoDensity = True
                    End If
                End If

            Next

            ' If any of the five writes still has not succeeded after three passes, the save fails
            ' with -1.
            If Not boolFirstAlarm Or Not boolSecondAlarm Or Not boolStelAlarm Or Not boolTWAAlarm Or Not boolAutoDensity Then
                Return -1
            End If

            Dim CradleCX As CradleCX2 = CType(dev.Cradle, CradleCX2)

            ' The return value of the display refresh is overwritten by the next write, so it does
            ' not affect the result.
            iRslt = CradleCX.RefreshDisplay("01")

            iRslt = dev.PasswordOnOffWrite(CheckSetupValue(SetupEnums.enumUseUserPassword))
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.ColdTypeWrite(CheckOtherValue(OtherEnums.enumColdDistricts))
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.DispWarmUpTimeWrite(CheckOtherValue(OtherEnums.enumDispWarmupTime))
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.WarmUpTimeWrite(CheckOtherValue(OtherEnums.enumWarmupTime))
            If iRslt <> 0 Then
                Return -1
            End If

            iRslt = dev.VibrationWrite(CheckOtherValue(OtherEnums.enumVibration))
            If iRslt <> 0 Then
                Return -1
            End If

            ' The new serial number is written only after every other setting has been written.
            iRslt = dev.SerialNumberWrite(txtSerialNo.Text)
            If iRslt <> 0 Then
                Return -1
            End If

            ' The database connection is closed in the Finally block on every path, including
            ' early returns and exceptions.
            clsDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            ' The device log ID is taken from the shared counter, and the counter is then advanced
            ' so the next log row gets a new ID.
            Dim DID As Long = g_deviceID
            g_deviceID += 1

            dev.InsertDeviceLog(1, DID, clsDB, Now)

            ' After a successful write, a cradle left in the failure state is set back to normal
            ' and the device list is redrawn.
            If dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then
                dev.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
                g_MainForm.RefreshDeviceList()
            End If

            g_MainForm.WriteLogList(2, "Write to " & Trim(txtSerialNo.Text) & " end")

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -1
        Finally
            If clsDB IsNot Nothing Then
                clsDB.Disconnect()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Writes the memo and operator to the IDS row for m_ID inside one transaction, with the values
    ''' passed through Val2SqlStr. It returns 0 after commit, or -1 after a rollback if the SQL
    ''' fails. An error while opening the connection is not caught here and passes up to the
    ''' caller's Catch block.
    ''' </summary>
    Private Function InsertCommentLog() As Integer
        Dim srSql As String
        Dim clsDB As OleDbCon = Nothing

        Try
            clsDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            clsDB.BeginTrans()

            Try
                srSql = "UPDATE IDS "
                srSql &= " SET "
                srSql &= " [NOTE] = " & clsDB.Val2SqlStr(txtMemo.Text) & " , OPERATOR = " & clsDB.Val2SqlStr(txtOperator.Text)
                srSql &= " WHERE ID = " & clsDB.Val2SqlStr(m_ID)

                ' Commit happens only after the update succeeds. Any exception in this inner block
                ' rolls the update back.
                clsDB.ExecuteSql(srSql)
                clsDB.CommitTrans()

                Dim objBaseDevice As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

                Return 0

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                clsDB.RollbackTrans()
                Return -1

            End Try

        Finally
            ' The connection is closed whether the update committed, rolled back or was never
            ' started.
            If clsDB IsNot Nothing Then
                clsDB.Disconnect()
            End If
        End Try

    End Function


End Class
