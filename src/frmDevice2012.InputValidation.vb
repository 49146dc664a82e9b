' Validates and normalises what the user enters on the device settings form. The numeric up-down
' Validating handlers first check the text with g_ClsOther.IsAlphaNumeric; on rejection they show
' a keyed error message, reset the text and cancel so focus stays. Otherwise they clamp the value
' to the control's range or snap it to a fixed set of steps. Change handlers raise the m_IsModify
' or m_IsModifyComment flags that the form shares. Serial number and station/user grid text is
' filtered per keystroke through CheckE2Chr with length caps, and grid names over 16 characters or
' refused by checkE2string are coloured red. Buttons move the grid's name column to and from
' comma-separated files, and Ctrl+Shift keys read device values into the main log or drive the
' cradle pump.
#Region "imports"

Imports DockingE2.General.Enums.General

#End Region

Partial Public Class frmDevice2012
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Backlight"
    ''' <summary>
    ''' Rejected text gets the keyed message, the control's Minimum and e.Cancel. Accepted text is
    ''' clamped by writing Text back. For example, if Maximum were 10, typing 25 would leave 10, and
    ''' a value already in range is left as typed.
    ''' </summary>
    Private Sub nudBacklight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBacklight.Validating
        Dim strMsg As String

        If Not g_ClsOther.IsAlphaNumeric(nudBacklight.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The Decimal Minimum is converted to its string form on assignment. The reset happens
            ' before cancelling, so the control shows a usable value while focus is held.
            nudBacklight.Text = nudBacklight.Minimum
            e.Cancel = True
        Else
            If CInt(nudBacklight.Text) < nudBacklight.Minimum Then
                nudBacklight.Text = nudBacklight.Minimum
            ElseIf CInt(nudBacklight.Text) > nudBacklight.Maximum Then
                nudBacklight.Text = nudBacklight.Maximum
            End If
        End If
    End Sub

#End Region

#Region "BhTime"
    ''' <summary>
    ''' Snaps any accepted value to the nearest of 30, 45 and 60 instead of clamping: 37 gives 30,
    ''' 38 and 52 give 45, and 53 or more gives 60. Anything below 30, including 0, gives 30.
    ''' Minimum and Maximum are not consulted in this branch.
    ''' </summary>
    Private Sub nudBhTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBhTime.Validating
        Dim strMsg As String
        Dim iVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(nudBhTime.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBhTime.Text = nudBhTime.Minimum
            e.Cancel = True
        Else
            iVal = CInt(nudBhTime.Text)

            If iVal <= 37 Then
                iVal = 30
            ElseIf iVal <= 52 Then
                iVal = 45
            Else
                iVal = 60
            End If

            ' Writing Text back is what replaces the typed entry with the chosen step.
            nudBhTime.Text = iVal
        End If
    End Sub

#End Region

#Region "BumpInterval"
    ''' <summary>
    ''' Uses the same reject-or-clamp scheme as the backlight handler, against this control's own
    ''' Minimum and Maximum.
    ''' </summary>
    Private Sub nudBumpInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpInterval.Validating
        Dim strMsg As String

        If Not g_ClsOther.IsAlphaNumeric(nudBumpInterval.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpInterval.Text = nudBumpInterval.Minimum
            e.Cancel = True
        Else
            If CInt(nudBumpInterval.Text) < nudBumpInterval.Minimum Then
                nudBumpInterval.Text = nudBumpInterval.Minimum
            ElseIf CInt(nudBumpInterval.Text) > nudBumpInterval.Maximum Then
                nudBumpInterval.Text = nudBumpInterval.Maximum
            End If
        End If
    End Sub

#End Region

#Region "BumpThreshold"
    ''' <summary>
    ''' Snaps to 10, 20, 30, 40 or 50. The tests use strict less-than, so exact midpoints round up:
    ''' 14 gives 10, 15 gives 20, 25 gives 30, and 45 or more gives 50.
    ''' </summary>
    Private Sub nudBumpThreshold_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpThreshold.Validating
        Dim strMsg As String
        Dim iVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(nudBumpThreshold.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpThreshold.Text = nudBumpThreshold.Minimum
            e.Cancel = True
        Else
            iVal = CInt(nudBumpThreshold.Text)

            If iVal < 15 Then
                iVal = 10
            ElseIf iVal < 25 Then
                iVal = 20
            ElseIf iVal < 35 Then
                iVal = 30
            ElseIf iVal < 45 Then
                iVal = 40
            Else
                iVal = 50
            End If

            nudBumpThreshold.Text = iVal
        End If
    End Sub

#End Region

#Region "BumpTime"
    ''' <summary>
    ''' Snaps to 30, 45, 60 or 90. The tests use less-than-or-equal, so midpoints round down: 75
    ''' gives 60 and 76 gives 90, while 37 gives 30 and 38 gives 45.
    ''' </summary>
    Private Sub nudBumpTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpTime.Validating
        Dim strMsg As String
        Dim iVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(nudBumpTime.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudBumpTime.Text = nudBumpTime.Minimum
            e.Cancel = True
        Else
            iVal = CInt(nudBumpTime.Text)
            If iVal <= 37 Then
                iVal = 30
            ElseIf iVal <= 52 Then
                iVal = 45
            ElseIf iVal <= 75 Then
                iVal = 60
            Else
                iVal = 90
            End If

            nudBumpTime.Text = iVal
        End If
    End Sub

#End Region

#Region "CalAfterBump"
    ''' <summary>
    ''' Only two steps exist, split at 105 with the tie going up: 104 gives 90, and 105 or more
    ''' gives 120.
    ''' </summary>
    Private Sub nudCalAfterBump_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalAfterBump.Validating
        Dim strMsg As String
        Dim iVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(nudCalAfterBump.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalAfterBump.Text = nudCalAfterBump.Minimum
            e.Cancel = True
        Else
            iVal = CInt(nudCalAfterBump.Text)
            If iVal < 105 Then
                iVal = 90
            Else
                iVal = 120
            End If

            nudCalAfterBump.Text = iVal
        End If
    End Sub


#End Region

#Region "Sub Route"

    ''' <summary>
    ''' A value change in any of the listed up-downs marks the device settings as edited. The combo
    ''' and text handlers below set the same m_IsModify flag.
    ''' </summary>
    Private Sub NumericUDModify_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudCalInterval.ValueChanged, nudBacklight.ValueChanged, nudBhTime.ValueChanged, nudCalAfterBump.ValueChanged, nudBumpThreshold.ValueChanged, nudBumpTime.ValueChanged, nudBumpInterval.ValueChanged
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' The label is refreshed when the serial box gains focus and cleared again on LostFocus, so it
    ''' only ever describes the field being edited.
    ''' </summary>
    Private Sub txtSerialNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.GotFocus
        Call lblSpaceCountUpdate(sender, e)
    End Sub

    ''' <summary>
    ''' Characters that CheckE2Chr refuses (called here with both flags False) are swallowed with a
    ''' beep. Accepted characters are also swallowed once the box already holds 20 characters,
    ''' except backspace (code 8), so typing stops at 20.
    ''' </summary>
    Private Sub txtSerialNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSerialNo.KeyPress
        If g_ClsOther.CheckE2Chr(Asc(e.KeyChar), False, False) Then
            If Len(sender.text) > 19 And Asc(e.KeyChar) <> 8 Then
                ' Blanking KeyChar and setting Handled together keep the key from reaching the
                ' text box.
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

    Private Sub txtSerialNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.LostFocus
        Call lblSpaceCountClear(sender, e)
    End Sub

    ''' <summary>
    ''' Serial number and password edits both set m_IsModify. Only the serial number refreshes the
    ''' space-count label, which belongs to the serial box and the grid name cells.
    ''' </summary>
    Private Sub TextBoxModify1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.TextChanged, txtUserPasswd.TextChanged
        If sender Is txtSerialNo Then
            Call lblSpaceCountUpdate(sender, e)
        End If
        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Operator and memo edits use their own flag, m_IsModifyComment, so comment changes are
    ''' tracked apart from device settings.
    ''' </summary>
    Private Sub TextBoxModify2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOperator.TextChanged, txtMemo.TextChanged
        m_IsModifyComment = True
    End Sub

#End Region

    ''' <summary>
    ''' Same reject-or-clamp scheme as the backlight handler, using this control's Minimum and
    ''' Maximum.
    ''' </summary>
    Private Sub nudCalInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalInterval.Validating
        Dim strMsg As String

        If Not g_ClsOther.IsAlphaNumeric(nudCalInterval.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudCalInterval.Text = nudCalInterval.Minimum
            e.Cancel = True
        Else
            If CInt(nudCalInterval.Text) < nudCalInterval.Minimum Then
                nudCalInterval.Text = nudCalInterval.Minimum
            ElseIf CInt(nudCalInterval.Text) > nudCalInterval.Maximum Then
                nudCalInterval.Text = nudCalInterval.Maximum
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, a rejected entry resets to the fixed value 10 rather than
    ''' Minimum. Accepted values snap to 10, 20, 30, 60, 180, 300 or 600, with ties going down: 15
    ''' gives 10, 46 gives 60, 120 gives 60, 121 gives 180, 450 gives 300, and 451 or more gives
    ''' 600.
    ''' </summary>
    Private Sub nudSamInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudSamInterval.Validating
        Dim strMsg As String
        Dim iVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(nudSamInterval.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            nudSamInterval.Text = 10
            e.Cancel = True
        Else
            iVal = CInt(nudSamInterval.Text)

            If iVal <= 15 Then
                iVal = 10
            ElseIf iVal <= 25 Then
                iVal = 20
            ElseIf iVal <= 45 Then
                iVal = 30
            ElseIf iVal <= 120 Then
                iVal = 60
            ElseIf iVal <= 240 Then
                iVal = 180
            ElseIf iVal <= 450 Then
                iVal = 300
            Else
                iVal = 600
            End If

            nudSamInterval.Text = iVal
        End If
    End Sub

    ''' <summary>
    ''' Acts on the device whose serial number is shown in txtHeaderSerialNo and does nothing when
    ''' g_Cradles finds no such device. T and N call a device read and then log the values the
    ''' device object holds. P and O call BalvePompCradleWrite on the device's cradle with 1 or 0.
    ''' </summary>
    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim clsDevice As BaseDevice
        Dim iRec As Integer
        Dim iSensor As Integer

        Dim clsCommandResponse8 As BaseCommunication.StructureCommandResponse8
        Dim clsCommandResponse6 As BaseCommunication.StructureCommandResponse6

        clsDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
        If clsDevice Is Nothing Then Exit Sub

        If (e.Shift = True) And (e.Control = True) And (e.KeyCode = Windows.Forms.Keys.T) Then
            ' Write DateTime
            iRec = clsDevice.DateTimeRead()
            ' The logged value is taken from clsDevice.DateTime after DateTimeRead has run.
            g_MainForm.WriteLogList(2, clsDevice.DateTime.Read)

        ElseIf (e.Shift = True) And (e.Control = True) And (e.KeyCode = Windows.Forms.Keys.N) Then
            ' Write Now Density value
            iRec = clsDevice.NowDensityValueRead()

            ' The loop counts sensors 1 to 5, but SensorValue is indexed from 0, so entries 0
            ' through 4 are logged.
            For iSensor = 1 To 5
                g_MainForm.WriteLogList(2, clsDevice.NowDensityValue.Read.SensorValue(iSensor - 1))
            Next iSensor

        ElseIf (e.Shift = True) And (e.Control = True) And (e.KeyCode = Windows.Forms.Keys.P) Then
            ' Balve pomp aanzetten
            iRec = clsDevice.Cradle.BalvePompCradleWrite(1)
            ' A nonzero return from the write is treated as failure and logs the keyed message. A
            ' zero return logs nothing.
            If iRec <> 0 Then
                g_MainForm.WriteLogList(2, g_ClsAppMessage.GetMessage("Message061"))
            End If

        ElseIf (e.Shift = True) And (e.Control = True) And (e.KeyCode = Windows.Forms.Keys.O) Then
            ' Balve pomp afzetten
            iRec = clsDevice.Cradle.BalvePompCradleWrite(0)
            If iRec <> 0 Then
                g_MainForm.WriteLogList(2, g_ClsAppMessage.GetMessage("Message061"))
            End If

        End If

    End Sub

    ''' <summary>
    ''' The password must pass IsAlphaNumeric and be exactly four characters long. Each failure
    ''' shows its own keyed message and cancels so focus stays. Trimming runs in every case but
    ''' after the checks, so the length test sees the untrimmed text.
    ''' </summary>
    Private Sub txtUserPasswd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim strMsg As String
        If Not g_ClsOther.IsAlphaNumeric(sender.Text, 4) Then
            strMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        Else
            If Not Len(sender.text) = 4 Then
                strMsg = g_ClsAppMessage.GetMessage("Message600")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
            End If
        End If
        sender.text = Trim(sender.Text)
    End Sub

    ''' <summary>
    ''' A selection change in any of these combo boxes marks the settings as modified, using the
    ''' same flag as the numeric and text edits.
    ''' </summary>
    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUserID.SelectedIndexChanged, cmbStationID.SelectedIndexChanged, cmbLBmode.SelectedIndexChanged, cmbHcPattern.SelectedIndexChanged, cmbBattery.SelectedIndexChanged, cmbDestination.SelectedIndexChanged, cmbCalChk.SelectedIndexChanged, cmbBmpChk.SelectedIndexChanged
        m_IsModify = True
    End Sub

#Region "Export Button"
    ''' <summary>
    ''' Writes one line per grid row: column 0, a comma, then column 1, with no quoting, ended by
    ''' vbNewLine. FileMode.Create replaces an existing file. FilterIndex counts from 1, so 2
    ''' preselects the CSV filter.
    ''' </summary>
    Private Sub btnStationExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStationExport.Click
        Dim i As Integer
        Dim n As String
        Dim fs As System.IO.FileStream
        Dim dlg As New SaveFileDialog
        dlg.InitialDirectory = Application.StartupPath
        dlg.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        dlg.FilterIndex = 2
        dlg.RestoreDirectory = True
        dlg.FileName = "Station.csv"

        If dlg.ShowDialog() = DialogResult.OK Then
            fs = New System.IO.FileStream(dlg.FileName, System.IO.FileMode.Create)
            Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Default)

            For i = 0 To dgvStation.Rows.Count - 1
                n = dgvStation.Rows(i).Cells(0).Value & "," & dgvStation.Rows(i).Cells(1).Value & vbNewLine
                sw.Write(n)
            Next
            ' Closing the writer flushes its buffered text and also closes fs, so the file stream
            ' needs no separate close.
            sw.Close()
            MsgBox("Export Complete")
        End If
    End Sub

    ''' <summary>
    ''' Reads the file line by line and fills column 1 of rows 0, 1, 2 and so on in order. Column 0
    ''' of the grid is never written. Rows past the last line read keep their current names.
    ''' </summary>
    Private Sub btnStationImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStationImport.Click
        Dim strA As String
        Dim strB As String()
        Dim x, y As Integer
        Dim dlg As New OpenFileDialog
        dlg.InitialDirectory = Application.StartupPath
        dlg.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        dlg.FilterIndex = 2
        dlg.RestoreDirectory = True
        If dlg.ShowDialog = DialogResult.OK Then
            Dim objReader As System.IO.StreamReader
            objReader = System.IO.File.OpenText(dlg.FileName)
            x = 0
            Do
                strA = objReader.ReadLine()
                If strA Is Nothing Then
                    Exit Do
                End If
                strB = strA.Split(",")
                ' Everything after the first comma goes into column 1, and any further fields are
                ' joined back with commas. The first field is ignored, and rows are filled in file
                ' order. Export writes names unquoted, so a name that contains commas comes back
                ' whole. A line without a comma has no name and is skipped.
                If strB.Length < 2 Then Continue Do
                dgvStation(1, x).Value = strB(1)
                For y = 2 To strB.Length - 1
                    dgvStation(1, x).Value = dgvStation(1, x).Value & "," & strB(y)
                Next
                x = x + 1
                ' After row 127 is filled, x becomes 128 and reading stops, so any later lines are
                ' ignored.
                If x > 127 Then Exit Do
            Loop
            objReader.Close()

            ' Recolouring covers every row, including rows this import did not touch, so the
            ' colours match the grid's current contents: red for names over 16 characters or
            ' refused by checkE2string.
            For x = 0 To dgvStation.Rows.Count - 1
                If (Not g_ClsOther.checkE2string(dgvStation(1, x).Value, True, True)) Or Len(dgvStation(1, x).Value) > 16 Then
                    dgvStation(1, x).Style.BackColor = Color.Red
                Else
                    dgvStation(1, x).Style.BackColor = Color.White
                End If
            Next
            ' The flag is raised once a file has been read, even if no line in it carried a name.
            m_IsModify = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the station export for dgvUser, with User.csv as the suggested file name.
    ''' </summary>
    Private Sub btnUserExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserExport.Click
        Dim i As Integer
        Dim n As String
        Dim fs As System.IO.FileStream
        Dim dlg As New SaveFileDialog
        dlg.InitialDirectory = Application.StartupPath
        dlg.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        dlg.FilterIndex = 2
        dlg.RestoreDirectory = True
        dlg.FileName = "User.csv"

        If dlg.ShowDialog() = DialogResult.OK Then
            fs = New System.IO.FileStream(dlg.FileName, System.IO.FileMode.Create)
            Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Default)

            For i = 0 To dgvUser.Rows.Count - 1
                n = dgvUser.Rows(i).Cells(0).Value & "," & dgvUser.Rows(i).Cells(1).Value & vbNewLine
                sw.Write(n)
            Next
            sw.Close()
            MsgBox("Export Complete")
        End If
    End Sub

    ''' <summary>
    ''' Follows the same read, fill and recolour steps as the station import, against dgvUser.
    ''' </summary>
    Private Sub btnUserImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserImport.Click
        Dim strA As String
        Dim strB As String()
        Dim x, y As Integer
        Dim dlg As New OpenFileDialog
        dlg.InitialDirectory = Application.StartupPath
        dlg.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        dlg.FilterIndex = 2
        dlg.RestoreDirectory = True
        If dlg.ShowDialog = DialogResult.OK Then
            Dim objReader As System.IO.StreamReader
            objReader = System.IO.File.OpenText(dlg.FileName)
            x = 0
            Do
                strA = objReader.ReadLine()
                If strA Is Nothing Then
                    Exit Do
                End If
                strB = strA.Split(",")
                If strB.Length < 2 Then Continue Do
                dgvUser(1, x).Value = strB(1)
                For y = 2 To strB.Length - 1
                    dgvUser(1, x).Value = dgvUser(1, x).Value & "," & strB(y)
                Next
                x = x + 1
                ' A user file fills at most 128 rows, 0 to 127, as many as the detector holds.
                If x > 127 Then Exit Do
            Loop
            objReader.Close()

            For x = 0 To dgvUser.Rows.Count - 1
                ' Uses the same 16-character and checkE2string rule as the station import and the
                ' cell-edit handler, so the colours agree across all three paths.
                If (Not g_ClsOther.checkE2string(dgvUser(1, x).Value, True, True)) Or Len(dgvUser(1, x).Value) > 16 Then
                    dgvUser(1, x).Style.BackColor = Color.Red
                Else
                    dgvUser(1, x).Style.BackColor = Color.White
                End If
            Next
            m_IsModify = True
        End If
    End Sub
#End Region

#Region "DataGrid Event"

    ''' <summary>
    ''' Shared by both grids and reached through the late-bound sender. The first 16 characters are
    ''' tested with checkE2string, then the full length is tested against 16. A failing cell is only
    ''' coloured red; the edit itself is kept.
    ''' </summary>
    Private Sub dgvStationUser_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUser.CellEndEdit, dgvStation.CellEndEdit
        Dim strMsg As String

        If Not g_ClsOther.checkE2string(Strings.Left(sender.Item(e.ColumnIndex, e.RowIndex).Value, 16), True, True) Then
            sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Red
        ElseIf Len(sender.Item(e.ColumnIndex, e.RowIndex).Value) > 16 Then
            sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Red
        Else
            sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' The grid reuses its editing TextBox from cell to cell, so each handler is removed before it
    ''' is added. Without the removal, every edit session would stack another subscription, and one
    ''' keystroke would be checked and beeped several times. Only column 1 gets these handlers.
    ''' </summary>
    Private Sub dgvStationUser_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvUser.EditingControlShowing, dgvStation.EditingControlShowing
        If sender.CurrentCell.ColumnIndex = 1 And Not e.Control Is Nothing Then
            Dim txt As System.Windows.Forms.TextBox = CType(e.Control, System.Windows.Forms.TextBox)
            RemoveHandler txt.KeyPress, AddressOf StationUserChrCheck
            RemoveHandler txt.TextChanged, AddressOf lblSpaceCountUpdate
            RemoveHandler txt.LostFocus, AddressOf lblSpaceCountClear
            AddHandler txt.KeyPress, AddressOf StationUserChrCheck
            AddHandler txt.TextChanged, AddressOf lblSpaceCountUpdate
            AddHandler txt.LostFocus, AddressOf lblSpaceCountClear
        End If
    End Sub

    ''' <summary>
    ''' Works like the serial number filter, but calls CheckE2Chr with both flags True and caps
    ''' input at 16 characters. A key is blocked once the text already exceeds 15 characters, unless
    ''' it is backspace. This matches the 16-character limit used when colouring cells.
    ''' </summary>
    Private Sub StationUserChrCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If g_ClsOther.CheckE2Chr(Asc(e.KeyChar), True, True) Then
            If Len(sender.text) > 15 And Asc(e.KeyChar) <> 8 Then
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

#End Region

#Region "Label"

    ''' <summary>
    ''' The signature matches EventHandler, so the same method serves the serial box's LostFocus and
    ''' the grid editing box's LostFocus, which is attached with AddHandler.
    ''' </summary>
    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.lblSpaceCount.Text = ""
    End Sub

#End Region

End Class
