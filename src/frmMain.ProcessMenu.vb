' Runs the device-list commands of the main form: download, clear logs, power off, edit, column
' sorting, menu enabling and manual calibration. Most commands follow one path. Each list row's
' serial number is looked up in g_Cradles, and each device's IsSelected flag is set or cleared.
' The user confirms, then the cradles are walked: polling is switched off and a new Status is set
' on each flagged device. mnuMain_Popup decides which menu items are enabled from the selected
' rows' model, COMM text and device status. ManualCalibration checks the selection, puts accepted
' devices into CalibrationStandby, runs the gas dialogs, fills m_selectedDeviceIDAry and then
' starts a background thread that does the actual work.
Imports System.Threading
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " UI "

#End Region

#Region " Process Menu "

    '#1. Ctrl + D
    Private Sub mniDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDownload.Click

        Try

            Dim i As ListViewItem

            Dim strMessage As String
            Dim Cradle As BaseCradle
            Dim aDevice As BaseDevice
            Dim hasCheckedItem As Boolean

            hasCheckedItem = False

            ' Every row is visited, not only the selected ones, so that devices of unselected rows
            ' get IsSelected cleared. Without that reset, a flag left over from an earlier command
            ' would make the cradle loop below act on those devices too.
            For Each i In lvwDevice.Items

                ' The lookup happens before the Selected test so that unselected rows can be reset
                ' as well. A selected row whose serial has no device is simply deselected.
                aDevice = g_Cradles.DeviceBySerialNo(i.SubItems(chdSerialNo.Index).Text)

                If i.Selected Then
                    If aDevice IsNot Nothing Then
                        ' A selected device that is already in BumpStandby, CalibrationStandby or
                        ' Download is dropped: its row is deselected and its flag cleared, so it
                        ' is not given a second Download on top of a pending one.
                        If aDevice.Status <> BaseDevice.EnumStatus.BumpStandby And aDevice.Status <> BaseDevice.EnumStatus.CalibrationStandby And aDevice.Status <> BaseDevice.EnumStatus.Download Then
                            hasCheckedItem = True
                            aDevice.IsSelected = True
                        Else
                            i.Selected = False
                            aDevice.IsSelected = False
                        End If
                    Else
                        i.Selected = False
                    End If
                    ' Selected rows skip the reset below, which exists only for unselected rows.
                    Continue For
                End If

                If aDevice IsNot Nothing Then aDevice.IsSelected = False

            Next

            ' If no device qualified, the command returns silently, without a prompt.
            If hasCheckedItem = False Then Exit Sub

            strMessage = g_ClsAppMessage.GetMessage("Message586")
            ' On Cancel the flags stay set but no status changes; the next command of this kind
            ' rewrites every flag anyway.
            If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            ' The action is applied by walking cradles and reading IsSelected, not by walking list
            ' rows. Polling is switched off before Status becomes Download. That status also keeps
            ' the device out of a repeat of this command, and it disables the menu items in
            ' mnuMain_Popup.
            For Each Cradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.IsSelected Then
                        Cradle.EnablePolling = False
                        Cradle.Device.Status = BaseDevice.EnumStatus.Download
                    End If
                End If
            Next

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    '#2. Ctrl + L
    Private Sub mniClearLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniClearLogs.Click

        Try

            Dim i As ListViewItem

            Dim strMessage As String
            Dim Cradle As BaseCradle
            Dim aDevice As BaseDevice
            Dim hasCheckedItem As Boolean

            hasCheckedItem = False

            For Each i In lvwDevice.Items

                aDevice = g_Cradles.DeviceBySerialNo(i.SubItems(chdSerialNo.Index).Text)

                If i.Selected Then
                    If aDevice IsNot Nothing Then
                        ' Only BumpStandby, CalibrationStandby and Download are excluded here, so
                        ' a device whose status is already ClearLogs passes this check.
                        If aDevice.Status <> BaseDevice.EnumStatus.BumpStandby And aDevice.Status <> BaseDevice.EnumStatus.CalibrationStandby And aDevice.Status <> BaseDevice.EnumStatus.Download Then
                            hasCheckedItem = True
                            aDevice.IsSelected = True
                        Else
                            i.Selected = False
                            aDevice.IsSelected = False
                        End If
                    Else
                        i.Selected = False
                    End If
                    Continue For
                End If

                If aDevice IsNot Nothing Then aDevice.IsSelected = False

            Next

            If hasCheckedItem = False Then Exit Sub

            strMessage = g_ClsAppMessage.GetMessage("Message590")
            If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            ' This works like the download loop, but the new Status is ClearLogs, which
            ' mnuMain_Popup also treats as busy.
            For Each Cradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.IsSelected Then
                        Cradle.EnablePolling = False
                        Cradle.Device.Status = BaseDevice.EnumStatus.ClearLogs
                    End If
                End If
            Next

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub


    '#3. open popup Device Form
    Private Sub mniEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniEdit.Click

        Try

            Dim SerialNo As String
            Dim strMessage As String
            Dim tDevice As BaseDevice

            ' Only the first selected row is used. With nothing selected this indexing throws, and
            ' the Catch below shows the generic error message.
            SerialNo = lvwDevice.SelectedItems(0).SubItems(chdSerialNo.Index).Text

            tDevice = g_Cradles.DeviceBySerialNo(SerialNo)
            ' The device is looked up only to confirm that the serial still belongs to a connected
            ' device; Message070 ends the command otherwise.
            If tDevice Is Nothing Then
                strMessage = g_ClsAppMessage.GetMessage("Message070")
                MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The waiting form is owned by the main form and stays visible while polling is being
            ' stopped.
            Dim frmWaiting1 As New frmWaiting
            Me.AddOwnedForm(frmWaiting1)
            frmWaiting1.Show()

            ' PollingEnable(False) is called again until it returns 0. Sleep and DoEvents keep the
            ' UI thread pumping messages, so the waiting form keeps painting during the loop.
            While PollingEnable(False) <> 0
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
            End While

            ' The waiting form is disposed before the device form opens, so the two are never
            ' shown together.
            frmWaiting1.Dispose()

            Call ShowDeviceForm(False)

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub


    '#4. Shift + P
    Private Sub mniPowerOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniPowerOff.Click

        Try

            Dim i As ListViewItem
            Dim strMessage As String
            Dim Cradle As BaseCradle
            Dim aDevice As BaseDevice
            Dim hasCheckedItem As Boolean

            hasCheckedItem = False

            For Each i In lvwDevice.Items

                aDevice = g_Cradles.DeviceBySerialNo(i.SubItems(chdSerialNo.Index).Text)

                ' Unlike download and clear logs, power off has no status exclusion: any selected
                ' row with a known device is flagged, whatever its current status.
                If i.Selected Then
                    If aDevice IsNot Nothing Then
                        hasCheckedItem = True
                        aDevice.IsSelected = True
                    End If
                    Continue For
                End If

                If aDevice IsNot Nothing Then aDevice.IsSelected = False

            Next

            If hasCheckedItem = False Then Exit Sub

            strMessage = g_ClsAppMessage.GetMessage("Message588")
            If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            For Each Cradle In g_Cradles
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.IsSelected Then
                        Cradle.EnablePolling = False
                        ' GoOff is set only after the user confirms Message588.
                        Cradle.Device.Status = BaseDevice.EnumStatus.GoOff
                    End If
                End If
            Next

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Handling both Popup and SelectedIndexChanged keeps the enabled state of the items current
    ''' for shortcut keys too, not only when the menu opens. Items start disabled and are only
    ''' switched on by the first loop below.
    ''' </summary>
    Private Sub mnuMain_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMain.Popup, lvwDevice.SelectedIndexChanged

        Dim COMM As String
        Dim SerialNo As String
        Dim lDevice As BaseDevice

        Dim hasError As Boolean = False
        Dim hasDownloadOrBumpOrCal As Boolean = False
        Dim iIndex As Integer
        Dim isDetectorRow As Boolean = False

        Try

            mniOpen.Enabled = False
            mniEdit.Enabled = False
            mniPowerOff.Enabled = False
            mniDownload.Enabled = False
            mniClearLogs.Enabled = False

            ' An empty selection leaves all five items disabled.
            If lvwDevice.SelectedItems.Count = 0 Then Exit Sub

            ' For expert access menu, Model need to check both 
            For iIndex = lvwDevice.SelectedItems.Count - 1 To 0 Step -1

                COMM = lvwDevice.SelectedItems(iIndex).SubItems(chdCOMM.Index).Text

                ' A model text in this list marks the row as not a detector row, and any other
                ' model text counts as a detector row. For example, with rows "SDM-2012" and
                ' "GX-2009", only the second row enables items.
                If lvwDevice.SelectedItems(iIndex).SubItems(chdModel.Index).Text = "SDM-E2" OrElse _
                    lvwDevice.SelectedItems(iIndex).SubItems(chdModel.Index).Text = "SDM-2012" OrElse _
                    lvwDevice.SelectedItems(iIndex).SubItems(chdModel.Index).Text = "SDM-2009" OrElse _
                    lvwDevice.SelectedItems(iIndex).SubItems(chdModel.Index).Text = "SDM-CX2" OrElse _
                    lvwDevice.SelectedItems(iIndex).SubItems(chdModel.Index).Text = "SDM-03" Then

                    isDetectorRow = False
                Else
                    isDetectorRow = True
                End If

                If isDetectorRow Then

                    mniOpen.Enabled = True
                    ' A detector row whose COMM column reads "----" enables only mniOpen. Any
                    ' other COMM text enables the four device commands as well.
                    If COMM <> "----" Then
                        mniEdit.Enabled = True
                        mniDownload.Enabled = True
                        mniClearLogs.Enabled = True
                        mniPowerOff.Enabled = True
                    End If

                End If
            Next

            ' This second pass overrides the first. One selected device in any of the listed busy
            ' statuses (Download, ClearLogs, Bump, Calibration, Charge and so on) disables all
            ' five items for the whole selection.
            For iIndex = lvwDevice.SelectedItems.Count - 1 To 0 Step -1

                COMM = lvwDevice.SelectedItems(iIndex).SubItems(chdCOMM.Index).Text
                SerialNo = lvwDevice.SelectedItems(iIndex).SubItems(chdSerialNo.Index).Text
                lDevice = g_Cradles.DeviceBySerialNo(SerialNo)

                If lDevice IsNot Nothing Then

                    If lDevice.Status = BaseDevice.EnumStatus.Download Or _
                       lDevice.Status = BaseDevice.EnumStatus.Busy Or _
                       lDevice.Status = BaseDevice.EnumStatus.ClearLogs Or _
                       lDevice.Status = BaseDevice.EnumStatus.Charge Or _
                       lDevice.Status = BaseDevice.EnumStatus.BatteryFail Or _
                       lDevice.Status = BaseDevice.EnumStatus.Discharge Or _
                       lDevice.Status = BaseDevice.EnumStatus.Bump Or _
                       lDevice.Status = BaseDevice.EnumStatus.Calibration Then
                        mniOpen.Enabled = False
                        mniEdit.Enabled = False
                        mniPowerOff.Enabled = False
                        mniDownload.Enabled = False
                        mniClearLogs.Enabled = False

                        If lDevice.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then hasError = True

                    End If
                End If
            Next

            ' This setting is checked last, so it turns Edit off whatever both loops decided.
            If g_Setting.CanDeviceParameterSetting = False Then
                mniEdit.Enabled = False
            End If

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    'hander ctrl + A
    Private Sub mniAutoScroll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniAutoScroll.Click

        ' This only toggles the check mark; other code reads Checked to decide on scrolling.
        If mniAutoScroll.Checked Then
            mniAutoScroll.Checked = False

        Else
            mniAutoScroll.Checked = True

        End If

    End Sub

    Private Sub lvwDevice_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwDevice.ColumnClick

        Dim strMessage As String

        Try
            ' Because sender is typed Object, these calls are late-bound. The current sorter is
            ' cast to General.Comparer and indexed by the clicked column to get that column's
            ' direction flag. The flag is negated and passed to m_Comp.Sorter, so clicking the
            ' same column twice flips the order and then flips it back. BeginUpdate and EndUpdate
            ' hold back redrawing while the sort runs.
            sender.BeginUpdate()
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, Not CType(sender.ListViewItemSorter, General.Comparer)(e.Column))
            sender.Sort()
            sender.EndUpdate()

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

#End Region

    Private Sub btnCalibration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalibration.Click

        Try

            ' ManualCalibration has no outer Try of its own, so its unexpected exceptions reach
            ' the Catch here.
            Call ManualCalibration()

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub ManualCalibration()

        Dim IsChecked As Boolean
        Dim aItem As Object
        Dim CDevice As BaseDevice
        Dim iIndex As Integer
        Dim strMessage As String
        Dim intNoOfC2 As Integer
        Dim result As System.Windows.Forms.DialogResult

        Dim intCXOnSelect As Integer = 0
        Dim intGXOnSelect As Integer = 0
        Dim intComOnSelect As Integer = 0
        Dim EAGLE2Exists As Boolean = False

        Dim Cradle As BaseCradle

        ' With no selection, Message044 is shown and nothing changes.
        If lvwDevice.SelectedItems.Count = 0 Then

            strMessage = g_ClsAppMessage.GetMessage("Message044")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        Else

            ' Selected devices are counted by model. GX-2009 and GX-2012 share one counter, and
            ' rows whose serial has no device are ignored.
            For Each aItem In lvwDevice.SelectedItems
                CDevice = g_Cradles.DeviceBySerialNo(aItem.SubItems(chdSerialNo.Index).Text)
                If CDevice IsNot Nothing Then
                    If CDevice.Model = "CX-2" Then
                        intCXOnSelect += 1
                    ElseIf CDevice.Model = "GX-2009" Then
                        intGXOnSelect += 1
                    ElseIf CDevice.Model = "GX-2012" Then
                        intGXOnSelect += 1
                    ElseIf CDevice.Model = "GP-03" Or CDevice.Model = "HS-03" Or CDevice.Model = "CO-03" Or CDevice.Model = "OX-03" Then
                        intComOnSelect += 1
                    End If
                End If
            Next

            ' A selection mixing CX-2 with GX devices is refused. For example, one CX-2 and one
            ' GX-2012 give counts of 1 and 1, so Message644 is shown, formatted with "CX-2".
            If intCXOnSelect > 0 And intGXOnSelect > 0 Then
                strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message644"), "CX-2", "", "")
                MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'Condition Checking
            For Each Cradle In g_Cradles

                CDevice = Cradle.Device

                If CDevice IsNot Nothing Then
                    If Not Me.canNewAction(CDevice) Then
                        strMessage = g_ClsAppMessage.GetMessage("Message052")
                        MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If

            Next

            'Reset new status
            '-------------------------------------------
            EAGLE2Exists = False
            For Each Cradle In g_Cradles

                CDevice = Cradle.Device

                If CDevice IsNot Nothing Then
                    If CDevice.Model = "EAGLE2" Then
                        EAGLE2Exists = True
                    End If
                End If
            Next

            intNoOfC2 = 0

            IsChecked = False
            ' Each selected device that passes canAction has its current status saved in intTmp
            ' before it is switched to CalibrationStandby. m_EnableAutoProcess is cleared as soon
            ' as one device is accepted. Devices that fail are deselected, which removes them from
            ' the ID list built later.
            For Each aItem In lvwDevice.SelectedItems
                CDevice = g_Cradles.DeviceBySerialNo(aItem.SubItems(chdSerialNo.Index).Text)
                If CDevice IsNot Nothing Then
                    If Me.canAction(CDevice) Then
                        m_EnableAutoProcess = False
                        CDevice.intTmp = CDevice.Status
                        CDevice.Status = BaseDevice.EnumStatus.CalibrationStandby
                        IsChecked = True
                    Else
                        aItem.Selected = False
                    End If
                End If
            Next

            ' If no device was accepted, no status has changed, so Message076 is shown and the
            ' method just returns.
            If IsChecked = False Then

                strMessage = g_ClsAppMessage.GetMessage("Message076")
                MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If

            ' Err.Raise turns a Cancel in either gas dialog into an exception, so both cancels
            ' share one Catch. That Catch also catches any other exception from the dialogs. It
            ' restores the CalibrationStandby devices and leaves without showing the message text.
            Try

                result = frmGas1Select.ShowDialog()

                If result = Windows.Forms.DialogResult.Cancel Then

                    strMessage = g_ClsAppMessage.GetMessage("Message571")

                    Err.Raise(vbObjectError + 513, , strMessage)

                End If

                result = frmGasGroup.ShowDialog()

                If result = Windows.Forms.DialogResult.Cancel Then

                    strMessage = g_ClsAppMessage.GetMessage("Message571")

                    Err.Raise(vbObjectError + 513, , strMessage)

                End If

            Catch ex As Exception

                Call RestoreSelectedStandby(BaseDevice.EnumStatus.CalibrationStandby)

                Exit Sub

            End Try

            ' Polling is stopped only after both dialogs are confirmed. Unlike the edit command,
            ' the return value is not waited on here.
            Call PollingEnable(False)

            ' The purge dialog appears only when g_SHisDryGasZero is not -1 and LastGas contains
            ' both "CH4" and "vol%". Abort undoes the standby state and turns polling back on; any
            ' other result goes on to calibration.
            If g_SHisDryGasZero <> -1 AndAlso InStr(g_Setting.LastGas, "CH4") > 0 AndAlso InStr(g_Setting.LastGas, "vol%") > 0 Then
                result = frmGas2Purge.ShowDialog()
                If result = Windows.Forms.DialogResult.Abort Then
                    Call RestoreSelectedStandby(BaseDevice.EnumStatus.CalibrationStandby)
                    Call PollingEnable(True)
                    Exit Sub
                End If
            End If

            'enter manual calibration process
            m_selectedDeviceIDAry.Clear()
            ' SelectedIndices and SelectedItems have the same count, so this bound covers every
            ' selected item.
            For iIndex = 0 To lvwDevice.SelectedIndices.Count - 1
                m_selectedDeviceIDAry.Add(lvwDevice.SelectedItems(iIndex).SubItems(chdSerialNo.Index).Text)
            Next iIndex
            ' With a positive g_LoadTestInterval and g_LoadTestAlternately set, ExecuteAlternately
            ' runs; otherwise ExecuteManualCalibration does. Either thread is a background thread,
            ' so it does not keep the process alive at exit. This method returns at once, and the
            ' thread takes over using m_selectedDeviceIDAry.
            If g_LoadTestInterval > 0 And g_LoadTestAlternately = True Then 'Thread Creation
                'Alternately Run Zero + Load Test
                m_CommandThread = New Thread(AddressOf ExecuteAlternately)
                m_CommandThread.Name = "ExecuteAlternatelyFromCal"
                m_CommandThread.IsBackground = True
                m_CommandThread.Start()
            Else
                'Calibration
                m_CommandThread = New Thread(AddressOf ExecuteManualCalibration)
                m_CommandThread.Name = "ExecuteManualCalibration"
                m_CommandThread.IsBackground = True
                m_CommandThread.Start()
            End If

        End If

    End Sub

End Class
