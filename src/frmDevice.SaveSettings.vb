' Runs the save path of the device settings form. The OK handler checks what changed, then
' validates the grids and sensor thresholds, asks for confirmation, writes the memo and operator
' to the IDS table, and leaves the device write to a timer tick. btnOK_Click turns off polling on
' the device's cradle, keeps that cradle in m_SaveCradle, shows a waiting form and enables
' tmrSave. tmrSave_Tick then writes the settings through SettingDeviceAndInsertDeviceLog, disposes
' the waiting form, turns polling back on and closes the form. The flags m_IsModify and
' m_IsModifyComment are shared by these steps and are reset to False before the form closes after
' a save or a discard. Two other handlers open or reuse a log window for the device and copy
' reference alarm values into the sensor grid.
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports DockingE2.General

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    '內部變數
    ' Cradle whose polling was switched off in btnOK_Click for the pending save.
    Private m_SaveCradle As BaseCradle

    '================================================================
    '描述:檢視設備的操作記錄
    '參數:
    '   
    '回傳:
    '   無
    '================================================================
    Private Sub btnViewLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        ' Only one log window is kept. The main form's owned forms are searched for the first
        ' frmLog, and if one exists it is pointed at this device's serial number instead of
        ' opening a second window.
        Try
            Dim strMsg As String
            Dim FindLog As Boolean
            Dim fmLogs As Form()
            Dim Index As Integer
            Dim _Log As frmLog
            FindLog = False
            fmLogs = g_MainForm.OwnedForms
            ' GetUpperBound(0) is -1 for an empty array, so with no owned forms the loop body
            ' never runs and FindLog stays False.
            For Index = 0 To fmLogs.GetUpperBound(0)
                If TypeOf fmLogs(Index) Is frmLog Then
                    FindLog = True
                    ' Exit For leaves Index on the matching form, and the Else branch below
                    ' depends on that to pick it.
                    Exit For
                End If
            Next Index

            If Not FindLog Then
                ' A new window gets the source and serial number through its constructor and
                ' SelectDevice is passed False. A reused window is reset through its properties
                ' and initialView, and SelectDevice is passed True.
                _Log = New frmLog(frmLog.enumWhereFrom.DEVICE, txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(_Log)
                _Log.Show()
                _Log.SelectDevice(txtHeaderSerialNo.Text, False)
            Else
                _Log = DirectCast(fmLogs(Index), frmLog)
                ' The values the constructor receives for a new window are assigned here before
                ' initialView and SelectDevice run on the reused window.
                _Log.whereFrom = frmLog.enumWhereFrom.DEVICE
                _Log.SerialNo = txtHeaderSerialNo.Text
                _Log.initialView()
                _Log.SelectDevice(txtHeaderSerialNo.Text, True)
                ' A hidden window is made visible first. A minimized one is then restored to
                ' Normal; any other window is only brought to the front with Activate.
                _Log.Visible = True
                If _Log.WindowState = FormWindowState.Minimized Then
                    _Log.WindowState = FormWindowState.Normal
                Else
                    _Log.Activate()
                End If
            End If
        Catch ex As Exception
            ' Failures are written to the application log with their stack trace, and the user
            ' sees the generic Message000 error. Each event handler in this file ends with this
            ' pattern.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''================================================================
    ''描述 : 儲存設定修改
    ''參數 : 
    ''   sender  事件的要求者
    ''   e       一個包含事件資料的物件
    ''回傳 : 無
    ''================================================================
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim objDev As BaseDevice
        Dim ConvertUnit As ConvertUnit = New ConvertUnit

        '取base device
        objDev = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        Try
            Dim lngIndex As Integer
            Dim intIndex As Integer
            Dim strMsg As String
            Dim Result As System.Windows.Forms.DialogResult
            Dim rowData As DataGridViewRow
            Dim strGasID As String
            Dim strGasUnit As String
            '確認備註欄是否異動
            If m_IsModifyComment Then
                ' A memo edited back to its original text counts as unchanged, so retyping the
                ' same comment does not bring up the save prompt.
                If txtMemo.Text = m_OrgMemo Then
                    m_IsModifyComment = False
                End If
            End If
            ' When neither settings nor comment changed, OK just closes the form without asking
            ' anything.
            If Not m_IsModify And Not m_IsModifyComment Then
                Me.Close()
                Exit Sub
            End If

            ' Comment-only path. The device is not written and its cradle's polling is left alone;
            ' only the IDS row is updated. If that update returns non-zero, Message567 is shown
            ' and the form stays open.
            If Not m_IsModify And m_IsModifyComment Then
                'Ask if SAVE or Not
                strMsg = g_ClsAppMessage.GetMessage("Message005")
                Result = MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                ' Cancel keeps the form open with all edits and flags intact. No discards the
                ' edits by clearing both flags and closing.
                If Result = Windows.Forms.DialogResult.Cancel Then Exit Sub
                If Result = Windows.Forms.DialogResult.No Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                Else
                    '寫入資料庫
                    If Me.InsertCommentLog() <> 0 Then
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


            '再次確認設備是否存在
            If objDev Is Nothing Then     '表示設備已經拔除
                ' This check comes after the comment-only path, so a comment can still be saved
                ' for a removed device but settings cannot.
                CloseByDeviceEject()
                Exit Sub
            End If


            '-檢查客戶，機站編號，機站名稱，操作者是否有輸入
            If txtSerialNo.Text = "" Then
                strMsg = g_ClsAppMessage.GetMessage("Message026")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If cmbStationID.Text = "" Then
                strMsg = g_ClsAppMessage.GetMessage("Message027")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If cmbUserID.Text = "" Then
                strMsg = g_ClsAppMessage.GetMessage("Message028")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'for station 
            For lngIndex = 0 To dgvStation.Rows.Count - 1
                If dgvStation.Item(1, lngIndex).Style.BackColor = Color.Red Then
                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message116"), "Station List", "", "")
                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Next
            'for user
            For lngIndex = 0 To dgvUser.Rows.Count - 1
                If dgvUser.Item(1, lngIndex).Style.BackColor = Color.Red Then
                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message116"), "User List", "", "")
                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Next
            '-檢查是否有項目是red
            '-pre-defind tables
            For lngIndex = 0 To dgvPredefine.Rows.Count - 1
                ' In the pre-defined and user-defined tables every cell is scanned, and either a
                ' red background or red text rejects the save.
                For intIndex = 0 To dgvPredefine.Columns.Count - 1
                    If dgvPredefine.Item(intIndex, lngIndex).Style.BackColor = Color.Red Or dgvPredefine.Item(intIndex, lngIndex).Style.ForeColor = Color.Red Then
                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message116"), "Pre-defined Table", "", "")
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Next
            Next
            '-user-defined tables
            For lngIndex = 0 To dgvUserdefine.Rows.Count - 1
                For intIndex = 0 To dgvUserdefine.Columns.Count - 1
                    If dgvUserdefine.Item(intIndex, lngIndex).Style.BackColor = Color.Red Or dgvUserdefine.Item(intIndex, lngIndex).Style.ForeColor = Color.Red Then
                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message116"), "User Defined Table", "", "")
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Next
            Next

            '-檢值超出高低標的輸入
            '-檢查PID header 紅色表示不合理
            '-PID高低標 
            For lngIndex = 0 To dgvHighRange.Rows.Count - 1
                ' The PID high and low range grids follow the same red background or red text
                ' rule, each reported under its own grid name.
                For intIndex = 0 To dgvHighRange.Columns.Count - 1
                    If dgvHighRange.Item(intIndex, lngIndex).Style.BackColor = Color.Red Or dgvHighRange.Item(intIndex, lngIndex).Style.ForeColor = Color.Red Then
                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message116"), "High Range PID", "", "")
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Next

            Next
            For lngIndex = 0 To dgvLowRange.Rows.Count - 1
                For intIndex = 0 To dgvLowRange.Columns.Count - 1
                    If dgvLowRange.Item(intIndex, lngIndex).Style.BackColor = Color.Red Or dgvLowRange.Item(intIndex, lngIndex).Style.ForeColor = Color.Red Then
                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message116"), "Low Range PID", "", "")
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Next
            Next

            ' A row whose SensorFullName is "---" is an empty slot. For example, rows "---", "CO",
            ' "---" give numSensors = 1 and pass. All-empty slots stop the save with Message098.
            Dim numSensors As Integer = 0 ' # of sensors
            For lngIndex = 0 To dgvSensor.Rows.Count - 1
                If dgvSensor.Item("SensorFullName", lngIndex).Value <> "---" Then
                    numSensors = numSensors + 1
                End If
            Next
            If numSensors = 0 Then
                strMsg = g_ClsAppMessage.GetMessage("Message098")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '-檢查各sensor的設定是否有不合理的輸入

            For Each rowData In dgvSensor.Rows
                ' Only occupied slots are checked. Warning and Alarm are compared only when
                ' neither shows "*****". Other values go through CSng, so text that is not numeric
                ' raises an exception and ends in the generic Message000 error.
                If rowData.Cells("SensorFullName").Value <> "---" Then
                    strGasID = CStr(rowData.Cells("GASNAME").Value)
                    strGasUnit = g_ClsOther.CodeUnitStr(rowData.Cells("UNIT").Value)

                    If rowData.Cells("Warning").Value <> "*****" And rowData.Cells("Alarm").Value <> "*****" Then

                        ' For oxygen sensors the required order depends on rdoL_LL. When it is
                        ' checked, Warning must not be below Alarm: Warning 19.5 with Alarm 18
                        ' passes, while Warning 18 with Alarm 19.5 fails with Message596.
                        ' Otherwise Warning must not exceed Alarm (Message621).
                        If rowData.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                            Dim bolIsLowToLow As Boolean
                            bolIsLowToLow = rdoL_LL.Checked
                            If bolIsLowToLow Then 'o2
                                If CSng(rowData.Cells("Warning").Value) < CSng(rowData.Cells("Alarm").Value) Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message596"), CStr(rowData.Cells("SensorFullName").Value), "", "")
                                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                                End If
                            Else
                                If CSng(rowData.Cells("Warning").Value) > CSng(rowData.Cells("Alarm").Value) Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), CStr(rowData.Cells("SensorFullName").Value), "", "")
                                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                                End If
                            End If
                        Else
                            ' Every other sensor type requires Warning not above Alarm. For
                            ' example, Warning 50 with Alarm 35 fails with Message621.
                            If CSng(rowData.Cells("Warning").Value) > CSng(rowData.Cells("Alarm").Value) Then
                                strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message621"), CStr(rowData.Cells("SensorFullName").Value), "", "")
                                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                        End If
                    End If
                    '顯示成"*****"時,系統使用出廠值,功能是"有效的",AUTO CAL設成"*****"是合理的
                    If rowData.Cells("AUTO_CAL").Value <> "*****" Then
                        If rowData.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorOXY Then
                            '02
                            If rowData.Cells("Warning").Value <> "*****" Then
                                If rowData.Cells("AUTO_CAL").Value <> "*****" AndAlso CSng(rowData.Cells("AUTO_CAL").Value) > CSng(rowData.Cells("Warning").Value) Then
                                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message075"), CStr(rowData.Cells("GASNAME").Value), g_ClsAppMessage.GetMessage("String042"), "")
                                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            End If




                        Else
                            If rowData.Cells("SENSOR_TYPE").Value = SensorTypeEnum.enumSensorTC Then
                                '-由於TC類型的sensor的"AUTO CAL"功能是disable,所以不需檢查,直接跳過
                            Else
                                If rowData.Cells("Warning").Value <> "*****" AndAlso rowData.Cells("AUTO_CAL").Value <> "*****" Then
                                    ' For the remaining types other than PID, AUTO_CAL must not be
                                    ' below Warning: Warning 35 with AUTO_CAL 25 fails with
                                    ' Message081. PID rows pass whatever their values. Because And
                                    ' does not short-circuit, both CSng conversions still run for
                                    ' PID rows.
                                    If rowData.Cells("SENSOR_TYPE").Value <> SensorTypeEnum.enumSensorPID And CSng(rowData.Cells("AUTO_CAL").Value) < CSng(rowData.Cells("Warning").Value) Then
                                        strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message081"), CStr(rowData.Cells("GASNAME").Value), g_ClsAppMessage.GetMessage("String042"), "")
                                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            strMsg = g_ClsAppMessage.GetMessage("Message005")


            ' This is the same save prompt as the comment-only path. Cancel keeps the form open,
            ' No discards and closes, and only Yes goes on to the device write.
            Result = MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If Result = Windows.Forms.DialogResult.Cancel Then Exit Sub
            If Result = Windows.Forms.DialogResult.No Then
                m_IsModify = False
                m_IsModifyComment = False
                Me.Close()
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            ' Polling stops before anything is written, so the cradle is not polled during the
            ' save. Every later exit in tmrSave_Tick uses the stored cradle to turn polling back
            ' on.
            objDev.Cradle.EnablePolling = False
            m_SaveCradle = objDev.Cradle

            '寫入資料庫
            ' If the comment is not stored, polling is turned back on and the form stays open.
            If InsertCommentLog() <> 0 Then
                ' The comment is stored before the device is written, so a failure here leaves the
                ' device untouched.
                objDev.Cradle.EnablePolling = True
                MessageBox.Show(g_ClsAppMessage.GetMessage("Message567"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The waiting form is owned by this form. tmrSave_Tick disposes it on each of its
            ' paths, including its exception handler.
            m_fmWaiting = New frmWaiting

            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()

            ' The device write is deferred to tmrSave_Tick, so this handler returns first and the
            ' waiting form is shown before the write begins.
            tmrSave.Enabled = True

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''================================================================
    ''描述 : 等待一段設定的秒數
    ''參數 : 
    ''   sec: 秒數
    ''回傳 : 無 
    ''================================================================
    Private Sub WaitSec(ByVal sec As Integer)
        ' Waits about sec seconds while pumping messages. Each pass handles pending UI events and
        ' then sleeps one second, so the end time is checked only once a second and the wait can
        ' run up to a second past it. When sec is zero or negative the loop does not run.
        Dim dtTimeEnd As DateTime
        dtTimeEnd = Now.AddSeconds(sec)
        Do While Now < dtTimeEnd
            Application.DoEvents()
            System.Threading.Thread.Sleep(1000)
        Loop
    End Sub

    Private Sub tmrSave_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        Try
            Dim objDev As BaseDevice
            Dim lngResult As Integer = 0
            Dim strMsg As String
            ' The timer is stopped first so the tick performs the write only once.
            tmrSave.Enabled = False
            ' The device is looked up again because it may have been removed between the OK click
            ' and this tick. In that case polling is restored on the stored cradle and the form
            ' closes through CloseByDeviceEject.
            objDev = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
            If objDev Is Nothing Then
                m_fmWaiting.Dispose()
                m_SaveCradle.EnablePolling = True
                CloseByDeviceEject()
                Exit Sub
            End If
            strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), Trim(txtHeaderSerialNo.Text), "", "")
            g_MainForm.WriteLogList((frmMain.enumLogList.Information), strMsg)
            ' Zero means success. The codes -1, -2 and -3 select Message061, Message059 and
            ' Message025. Any other non-zero code leaves strMsg holding the Message082 text built
            ' above.
            lngResult = SettingDeviceAndInsertDeviceLog(objDev)

            m_fmWaiting.Dispose()

            If lngResult <> 0 Then
                Select Case lngResult
                    Case -1
                        strMsg = g_ClsAppMessage.GetMessage("Message061")
                    Case -2
                        strMsg = g_ClsAppMessage.GetMessage("Message059")
                    Case -3
                        strMsg = g_ClsAppMessage.GetMessage("Message025")
                End Select
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If objDev Is Nothing Then
                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message072"), Trim(txtHeaderSerialNo.Text), Trim(txtSerialNo.Text), "")
                    g_MainForm.WriteLogList((frmMain.enumLogList.Information), strMsg)
                Else
                    strMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), Trim(txtHeaderSerialNo.Text), "", "")
                    g_MainForm.WriteLogList((frmMain.enumLogList.Information), strMsg)
                    ' On success, the device's automatic power-off time is moved to now plus
                    ' g_Setting.WaitingTimeForAutoPowerOff seconds.
                    objDev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                End If
            End If
            ' Whether the write succeeded or returned an error code, the device list is refreshed,
            ' the flags are cleared, polling is restored and the form closes. A failed write
            ' therefore does not leave the form open for a retry.
            g_MainForm.RefreshDeviceList()

            m_IsModify = False
            m_IsModifyComment = False

            m_SaveCradle.EnablePolling = True

            Me.Close()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' On an exception the waiting form is disposed and polling restored. The form stays
            ' open with its modification flags still set, so the user can try OK again.
            m_fmWaiting.Dispose()
            m_SaveCradle.EnablePolling = True
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Updates NOTE and OPERATOR of the IDS row whose ID is m_ID inside one transaction. It returns
    ''' 0 after commit, or -1 after rollback when the statement or commit fails, and both callers
    ''' treat any non-zero value as failure. Errors while connecting or beginning the transaction
    ''' are not caught here and pass to the caller's handler.
    ''' </summary>
    Private Function InsertCommentLog() As Integer
        Dim oleDbCon As General.OleDbCon = Nothing
        Dim strSQL As String

        Try
            oleDbCon = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10) ' Initial Connection

            oleDbCon.BeginTrans()                                                                  ' Set BEGIN TRANS 

            Try

                strSQL = "UPDATE IDS "
                strSQL = strSQL & " SET "
                strSQL = strSQL & " [NOTE] = " & oleDbCon.Val2SqlStr(txtMemo.Text) & " , OPERATOR = " & oleDbCon.Val2SqlStr(txtOperator.Text)
                strSQL = strSQL & " WHERE ID = " & oleDbCon.Val2SqlStr(m_ID)
                oleDbCon.ExecuteSql(strSQL)


                oleDbCon.CommitTrans()        ' COMMIT TRANS


                Return 0

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

                oleDbCon.RollbackTrans()           ' ROLLBACK
                Return -1
            End Try

        Finally
            ' The Finally block runs even when the inner Try returns, so the connection is closed
            ' after both commit and rollback.
            If Not oleDbCon Is Nothing Then oleDbCon.Disconnect()               ' Disconnect 
        End Try

    End Function

    '參照的態
    Private Sub btnLoadFactoryDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoadFactoryDefaults.Click
        ' Fills each occupied sensor slot with reference alarm values from
        ' g_Setting.AlarmRefference. The shared view is re-filtered per slot to the rows whose ID
        ' matches the slot's Sensor ID.
        Try
            Dim rowData As DataRow
            Dim dvwRefference As DataView

            dvwRefference = New DataView
            dvwRefference.Table = g_Setting.AlarmRefference

            For Each rowData In dgvSensor.Rows
                If rowData("SensorFullName") <> "---" Then
                    ' The Sensor ID is wrapped in single quotes, so the filter compares the ID
                    ' column as text.
                    dvwRefference.RowFilter = "ID = '" & rowData("Sensor ID") & "'"
                    ' When a match exists, only the first matching row supplies the 1st, 2nd, TWA
                    ' and STEL alarms and the concentration. Slots with no reference entry keep
                    ' their current values.
                    If dvwRefference.Count > 0 Then
                        rowData("1st Alarm") = dvwRefference(0).Item("1stAlarm")
                        rowData("2nd Alarm") = dvwRefference(0).Item("2ndAlarm")
                        rowData("TWA Alarm") = dvwRefference(0).Item("TWAAlarm")
                        rowData("STEL Alarm") = dvwRefference(0).Item("STELAlarm")
                        rowData("Concentration") = dvwRefference(0).Item("Concentration")
                    End If
                End If
            Next

            dvwRefference = Nothing

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
