' Handles input validation and change tracking for the device settings form. Keystroke filters
' reject characters that fail CheckE2Chr and cap text lengths. Text edits set m_IsModify, or
' m_IsModifyComment for comment fields, and lblSpaceCount shows how many leading spaces the
' focused box or grid cell holds. For the sensor grid, CellBeginEdit blocks header-coloured cells.
' EditingControlShowing then saves the cell's original text and hooks the editor's Validating to
' dgvSensor_Validating, which range-checks and reformats the value and puts the original back on
' rejection; m_DoNotExec guards the writes it makes. Column 0 is edited through cmbSensor laid
' over the cell.
Option Strict Off
Option Explicit On

Imports System.Math
Imports DockingE2.BaseCradle
Imports DockingE2.BaseDevice
Imports DockingE2.General
Imports DockingE2.BaseCommunication

Partial Public Class frmDevice2009
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both checks block the key by setting KeyChar to ChrW(0) and Handled, then beep. The first
    ''' rejects any character code CheckE2Chr refuses. The second caps the box at 20 characters.
    ''' </summary>
    Private Sub txtSerialNo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSerialNo.KeyPress
        If Not g_ClsOther.CheckE2Chr(Asc(e.KeyChar), False, False) Then
            e.KeyChar = ChrW(0)
            e.Handled = True
            Beep()
            Exit Sub
        End If
        ' Len > 19 means a box already holding 20 characters refuses a 21st. Backspace (code 8) is
        ' exempt so a full box can still be shortened.
        If Len(sender.text) > 19 And Not (Asc(e.KeyChar) = 8) Then
            e.KeyChar = ChrW(0)
            e.Handled = True
            Beep()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the serial number filter, but with both CheckE2Chr flags True and a 16
    ''' character cap (Len &gt; 15), shared by the user and station ID boxes.
    ''' </summary>
    Private Sub txtStationUser_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUserID.KeyPress, txtStationID.KeyPress
        If Not g_ClsOther.CheckE2Chr(Asc(e.KeyChar), True, True) Then
            e.KeyChar = ChrW(0)
            e.Handled = True
            Beep()
            Exit Sub
        End If
        If Len(sender.text) > 15 And Not (Asc(e.KeyChar) = 8) Then
            e.KeyChar = ChrW(0)
            e.Handled = True
            Beep()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Blanks the leading-space label when any of the three ID boxes loses focus. TextChanged fills
    ''' it again on the next edit.
    ''' </summary>
    Private Sub txtSerialNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.LostFocus, txtUserID.LostFocus, txtStationID.LostFocus
        lblSpaceCountClear(sender, e)
    End Sub

    Private Sub TextBoxModify1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerialNo.TextChanged, txtUserPasswd.TextChanged, txtUserID.TextChanged, txtStationID.TextChanged
        ' The password box marks the form modified but is left out of the leading-space display.
        If Not sender Is txtUserPasswd Then lblSpaceCountUpdate(sender, e)
        m_IsModify = True
    End Sub

    Private Sub TextBoxModify2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOperator.TextChanged, txtMemo.TextChanged
        ' Operator and memo edits set their own flag, so comment changes are tracked apart from
        ' the settings flag m_IsModify.
        m_IsModifyComment = True
    End Sub

    Private Sub nudCalInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalInterval.Validating
        Dim msg As String
        ' Text failing IsAlphaNumeric with argument 4 shows the message, resets the value to
        ' Minimum and cancels, so focus stays on the control.
        If Not g_ClsOther.IsAlphaNumeric(nudCalInterval.Text, 4) Then
            msg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            nudCalInterval.Text = nudCalInterval.Minimum
            e.Cancel = True
            Exit Sub

        End If

        ' Out-of-range numbers are clamped without cancelling, so focus may leave. For example,
        ' with Minimum 1 a typed 0 becomes 1.
        If CInt(nudCalInterval.Text) < nudCalInterval.Minimum Then
            nudCalInterval.Text = nudCalInterval.Minimum

            Exit Sub
        End If

        If CInt(nudCalInterval.Text) > nudCalInterval.Maximum Then
            nudCalInterval.Text = nudCalInterval.Maximum

            Exit Sub
        End If

    End Sub

    Private Sub nudSamInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudSamInterval.Validating
        Dim msg As String
        ' Unusable text resets to 10, the lowest step below, and keeps focus.
        If Not g_ClsOther.IsAlphaNumeric(nudSamInterval.Text, 4) Then
            msg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            nudSamInterval.Text = 10
            e.Cancel = True
            Exit Sub

        End If

        Dim dat As Integer
        dat = CInt(nudSamInterval.Text)
        ' Snaps the entry to the nearest allowed step (10, 20, 30, 60, 180, 300, 600). Each bound
        ' is the midpoint between two neighbouring steps, and a tie goes to the lower step. For
        ' example, 16 gives 20, 100 gives 60, 120 gives 60, 121 gives 180, 500 gives 600, and 0 or
        ' a negative gives 10.
        If dat <= 15 Then
            dat = 10
        ElseIf dat <= 25 Then
            dat = 20
        ElseIf dat <= 45 Then
            dat = 30
        ElseIf dat <= 120 Then
            dat = 60
        ElseIf dat <= 240 Then
            dat = 180
        ElseIf dat <= 450 Then
            dat = 300
        Else
            dat = 600
        End If
        nudSamInterval.Text = dat

    End Sub

    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The device is found by the header serial number; when none matches, every shortcut is
        ' ignored.
        Dim workDvc As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)  ' Dockingの場合、セパレータの子カードル＝カードル２以降は判別できないので一般化
        Dim Ret As Integer, workCH As Integer
        If workDvc Is Nothing Then
            Exit Sub
        End If
        ' Shift+Ctrl shortcuts. T reads and logs the device date-time, N reads and logs five
        ' sensor values, and P and O call BalvePompCradleWrite with 1 and 0. Comparison binds
        ' tighter than And, so this reads Shift And Control And (KeyCode = T).
        If e.Shift And e.Control And e.KeyCode = Keys.T Then
            Ret = workDvc.DateTimeRead
            g_MainForm.WriteLogList(LIGHT, workDvc.DateTime.Read)
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.N Then
            Ret = workDvc.NowDensityValueRead
            ' workCH runs 1 to 5, so SensorValue indexes 0 to 4 are logged.
            For workCH = 1 To 5
                g_MainForm.WriteLogList(LIGHT, workDvc.NowDensityValue.Read.SensorValue(workCH - 1))
            Next

        ElseIf e.Shift And e.Control And e.KeyCode = Keys.P Then
            Ret = workDvc.Cradle.BalvePompCradleWrite(1)
            ' Only the cradle writes log Message061, and only when the result is not COMPLETE.
            If Not Ret = COMPLETE Then
                g_MainForm.WriteLogList(LIGHT, g_ClsAppMessage.GetMessage("Message061"))
            End If
        ElseIf e.Shift And e.Control And e.KeyCode = Keys.O Then
            Ret = workDvc.Cradle.BalvePompCradleWrite(0)
            If Not Ret = COMPLETE Then
                g_MainForm.WriteLogList(LIGHT, g_ClsAppMessage.GetMessage("Message061"))
            End If
        End If

    End Sub

    Private Sub txtUserPasswd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim msg As String
        ' The password must pass IsAlphaNumeric and be exactly 4 characters long. Either failure
        ' shows its own message and cancels to keep focus. The Trim below runs whether or not the
        ' entry was accepted.
        If Not g_ClsOther.IsAlphaNumeric(sender.Text, 4) Then
            msg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        ElseIf Not Len(sender.text) = 4 Then
            msg = g_ClsAppMessage.GetMessage("Message600")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
        sender.text = Trim(sender.text)
    End Sub

    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDestination.SelectedIndexChanged
        ' A destination change counts as a settings change.
        m_IsModify = True

    End Sub

    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As System.EventArgs)
        lblSpaceCount.Text = ""

    End Sub

    Private Sub lblSpaceCountUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Finds the position of the trimmed text inside the original with InStr, which is 1-based,
        ' then subtracts 1. For example, "  AB" trims to "AB", InStr returns 3, and the label
        ' shows "(Left space 2)". Text made only of spaces trims to empty, so its whole length is
        ' shown instead.
        If Not sender.text = "" Then
            If Not Trim(sender.text) = "" Then
                lblSpaceCount.Text = "(Left space " & InStr(sender.text, Trim(sender.text)) - 1 & ")"
            Else
                lblSpaceCount.Text = "(Left space " & Len(sender.text) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If

    End Sub

    Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Same leading-space count as lblSpaceCountUpdate, applied to the grid's current cell
        ' value.
        If Not sender.CurrentCell.Value = "" Then
            If Not Trim(sender.CurrentCell.Value) = "" Then
                lblSpaceCount.Text = "(Left space " & InStr(sender.CurrentCell.Value, Trim(sender.CurrentCell.Value)) - 1 & ")"
            Else
                lblSpaceCount.Text = "(Left space " & Len(sender.CurrentCell.Value) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    Private Sub dgv_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' With no current cell there is nothing to measure, so the label is emptied.
        If sender.CurrentCell Is Nothing Then
            Me.lblSpaceCount.Text = ""
        End If

    End Sub

    Private Sub dgvSensor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim workCol As Short
        Dim workRow As Short
        Dim workValue As Single
        Dim workText As String

        ' m_DoNotExec is raised around every cell write below. Any call arriving while it is set
        ' returns at once.
        If m_DoNotExec Then
            Exit Sub
        End If

        workCol = dgvSensor.CurrentCellAddress.X
        workRow = dgvSensor.CurrentCellAddress.Y

        ' When the row's sensor in column 0 is "---(---)", the edited cell is forced to "*****"
        ' and no range checks run.
        If dgvSensor(0, workRow).Value = "---(---)" Then
            m_DoNotExec = True
            dgvSensor(workCol, workRow).Value = "*****"
            m_DoNotExec = False
        Else
            m_DoNotExec = True
            workText = sender.text
            If Len(Trim(workText)) > 0 Then
                If IsNumeric(workText) Then
                    ' Columns 1 and 2 require 0 to FULL_SCALE. The value is then converted by
                    ' CreateDenstSend with the row's DIGIT, accepted by CheckMaxMin, and
                    ' reformatted with the row's POINT. Columns 3 and 4 skip the FULL_SCALE bound
                    ' and rely on CheckMaxMin alone.
                    Select Case workCol
                        Case 1
                            If CSng(workText) >= 0 And CSng(workText) <= dgvSensor("FULL_SCALE", workRow).Value Then
                                workValue = g_ClsOther.CreateDenstSend(CSng(workText), CSng(dgvSensor("DIGIT", workRow).Value))
                                If Not CheckMaxMin(workRow, workValue, workCol) Then
                                    e.Cancel = True
                                Else
                                    sender.text = g_ClsOther.GasValueAtFormat(workValue, CInt(dgvSensor("POINT", workRow).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                                End If
                            Else
                                e.Cancel = True
                            End If

                        Case 2
                            If CSng(workText) >= 0 And CSng(workText) <= dgvSensor("FULL_SCALE", workRow).Value Then
                                workValue = g_ClsOther.CreateDenstSend(CSng(workText), CSng(dgvSensor("DIGIT", workRow).Value))
                                If Not CheckMaxMin(workRow, workValue, workCol) Then
                                    e.Cancel = True
                                Else
                                    sender.text = g_ClsOther.GasValueAtFormat(workValue, CInt(dgvSensor("POINT", workRow).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                                End If
                            Else
                                e.Cancel = True
                            End If

                        Case 3
                            workValue = g_ClsOther.CreateDenstSend(CSng(workText), CSng(dgvSensor("DIGIT", workRow).Value))
                            If CheckMaxMin(workRow, workValue, workCol) Then
                                sender.text = g_ClsOther.GasValueAtFormat(workValue, CInt(dgvSensor("POINT", workRow).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            Else
                                e.Cancel = True
                            End If

                        Case 4
                            workValue = g_ClsOther.CreateDenstSend(CSng(workText), CSng(dgvSensor("DIGIT", workRow).Value))
                            If CheckMaxMin(workRow, workValue, workCol) Then
                                sender.text = g_ClsOther.GasValueAtFormat(workValue, CInt(dgvSensor("POINT", workRow).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            Else
                                e.Cancel = True
                            End If

                        ' Column 5 applies the FULL_SCALE bound, then CheckAutoCalRange on the
                        ' typed number before conversion, and has no CheckMaxMin step.
                        Case 5
                            If CSng(workText) >= 0 And CSng(workText) <= dgvSensor("FULL_SCALE", workRow).Value Then
                                If CheckAutoCalRange(workRow, CSng(workText)) Then
                                    workValue = g_ClsOther.CreateDenstSend(CSng(workText), CSng(dgvSensor("DIGIT", workRow).Value))
                                    sender.text = g_ClsOther.GasValueAtFormat(workValue, CInt(dgvSensor("POINT", workRow).Value), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                                Else
                                    e.Cancel = True
                                End If
                            Else
                                e.Cancel = True
                            End If
                    End Select
                Else
                    ' Non-numeric text is accepted only if it contains "*****", and is then
                    ' reduced to exactly "*****". Any other text is rejected.
                    If Not InStr(workText, "*****") = 0 Then
                        sender.text = "*****"
                    Else
                        e.Cancel = True
                    End If
                End If
            Else
                ' Blank or all-space input also becomes "*****".
                sender.text = "*****"
            End If

            ' On success the formatted text is stored and the form marked modified. On rejection
            ' the cell goes back to m_dgvSensorOrgStr, saved when editing began, and e.Cancel
            ' keeps focus in the editor.
            If Not e.Cancel Then
                dgvSensor(workCol, workRow).Value = sender.text
                m_IsModify = True
            Else
                dgvSensor(workCol, workRow).Value = m_dgvSensorOrgStr
            End If
            m_DoNotExec = False
        End If
    End Sub

    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit
        ' Cells painted with the row-header background colour are treated as read-only. The same
        ' colour test decides whether cmbSensor is shown.
        If dgvSensor(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        End If
    End Sub

    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit
        ' Every finished edit reruns AlarmCheck and marks the form modified.
        AlarmCheck()
        m_IsModify = True
    End Sub

    Private Sub dgvSensor_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSensor.CurrentCellChanged
        ' Column 0 is edited through cmbSensor overlaid on the cell. Its position is the grid's
        ' Left/Top plus the cell's display rectangle, because the cell rectangle is relative to
        ' the grid. Any other column, or no cell, hides the combo.
        If sender.CurrentCell IsNot Nothing AndAlso sender.CurrentCell.ColumnIndex = 0 Then
            Dim workRecT As Rectangle, workCombo As ComboBox
            mCol = dgvSensor.CurrentCell.ColumnIndex
            mRow = dgvSensor.CurrentCell.RowIndex

            workRecT = dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)

            workCombo = Me.cmbSensor
            ' The combo is hidden while it is moved and refilled, and is shown again only after
            ' the colour check below.
            workCombo.Visible = False
            workCombo.Width = workRecT.Width
            workCombo.Height = workRecT.Height
            workCombo.Left = sender.left + workRecT.Left
            workCombo.Top = sender.top + workRecT.Top

            workCombo.Items.Clear()
            ' Each of rows 0 to 3 gets its own sensor choices, always starting with "---(---)".
            ' Choosing that entry makes dgvSensor_Validating force the row's values to "*****".
            ' Rows past 3 get an empty list.
            Select Case mRow
                Case 0
                    workCombo.Items.Add("---(---)")
                    workCombo.Items.Add("CH4(100%LEL)")
                    workCombo.Items.Add("HC(100%LEL)")
                    workCombo.Items.Add("CH4(5.00vol%)")

                Case 1
                    workCombo.Items.Add("---(---)")
                    workCombo.Items.Add("OXY(40.0vol%)")

                Case 2
                    workCombo.Items.Add("---(---)")
                    workCombo.Items.Add("H2S(100.0ppm)")
                    workCombo.Items.Add("TOX(100.0ppm)")

                Case 3
                    workCombo.Items.Add("---(---)")
                    workCombo.Items.Add("CO(500ppm)")
                    workCombo.Items.Add("TOX(500ppm)")
            End Select

            workCombo.ResetText()
            ' The current cell value is shown as the combo's text.
            workCombo.Text = sender.CurrentCell.Value
            workCombo.BringToFront()

            If Not dgvSensor.Rows(mRow).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                workCombo.Visible = True
            End If

            workCombo = Nothing
        Else
            If cmbSensor.Visible Then
                cmbSensor.Visible = False
            End If
        End If
    End Sub

    Private Sub dgvSensor_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing
        If Not e.Control Is Nothing Then
            Dim tbox As System.Windows.Forms.TextBox
            Dim workCol As Short
            Dim workRow As Short

            workCol = dgvSensor.CurrentCellAddress.X
            workRow = dgvSensor.CurrentCellAddress.Y
            ' Saves the cell value before editing, so dgvSensor_Validating can restore it after a
            ' rejected entry.
            Me.m_dgvSensorOrgStr = dgvSensor(workCol, workRow).Value

            tbox = e.Control
            ' Removing before adding keeps exactly one Validating handler attached, even when the
            ' grid hands out the same editing TextBox again. RemoveHandler does nothing if the
            ' handler is not attached.
            RemoveHandler tbox.Validating, AddressOf Me.dgvSensor_Validating
            AddHandler tbox.Validating, AddressOf Me.dgvSensor_Validating

        End If
    End Sub
End Class
