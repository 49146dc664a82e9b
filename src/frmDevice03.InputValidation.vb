' Validates, snaps and clamps the values typed into the device form's spinners, text boxes and
' sensor grid, and sets the form's modified flags. Validating handlers rewrite each control's text
' to an allowed step or range. On bad input they show an error and cancel, so focus stays on the
' control. ValueChanged, TextChanged and SelectedIndexChanged handlers only set m_IsModify, or
' m_IsModifyComment for the operator and memo boxes. Several handlers share the lblSpaceCount
' label, which shows how many leading spaces the focused text or cell holds. The sensor grid uses
' the m_DoNotExec flag to skip re-entry while its own handler writes cells, and uses
' m_dgvSensorOrgStr to restore a rejected cell.
Imports System.ComponentModel
Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form

    ' Current cell position 

    Private Sub nudBumpThreshold_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpThreshold.Validating
        Dim mMsg As String
        Dim DataVal As Integer

        ' When the text fails the IsAlphaNumeric check, the box is reset to its Minimum and Cancel
        ' keeps focus here, so the snapping below never sees bad text.
        If Not g_ClsOther.IsAlphaNumeric(Me.nudBumpThreshold.Text, 4) Then
            mMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(mMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudBumpThreshold.Text = Me.nudBumpThreshold.Minimum
            e.Cancel = True
            Return
        End If

        ' Snaps to the nearest step of 10 within 10..50, with each boundary rounding up. For
        ' example 14 becomes 10, 15 becomes 20, 27 becomes 30, and anything from 45 up, such as
        ' 100, becomes 50. Anything below 15, negatives included, becomes 10.
        DataVal = CInt(Me.nudBumpThreshold.Text)
        If DataVal < 15 Then
            DataVal = 10
        ElseIf DataVal < 25 Then
            DataVal = 20
        ElseIf DataVal < 35 Then
            DataVal = 30
        ElseIf DataVal < 45 Then
            DataVal = 40
        Else
            DataVal = 50
        End If
        ' Writing the snapped value back as text lets the spinner parse it when it commits its
        ' value.
        Me.nudBumpThreshold.Text = CStr(DataVal)

    End Sub

    Private Sub nudBumpTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudBumpTime.Validating

        Dim mMsg As String
        Dim DataVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(Me.nudBumpTime.Text, 4) Then
            mMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(mMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudBumpTime.Text = Me.nudBumpTime.Minimum
            e.Cancel = True
            Return
        End If

        ' Snaps to 30, 45, 60 or 90, and here the upper bounds are inclusive. For example 37
        ' becomes 30, 38 and 52 become 45, 53 and 75 become 60, and 76 or more becomes 90.
        DataVal = CInt(Me.nudBumpTime.Text)
        If DataVal <= 37 Then
            DataVal = 30
        ElseIf DataVal <= 52 Then
            DataVal = 45
        ElseIf DataVal <= 75 Then
            DataVal = 60
        Else
            DataVal = 90
        End If
        Me.nudBumpTime.Text = CStr(DataVal)

    End Sub

    Private Sub nudCalAfterBump_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalAfterBump.Validating

        Dim mMsg As String
        Dim DataVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(Me.nudCalAfterBump.Text, 4) Then
            mMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(mMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.nudCalAfterBump.Text = Me.nudCalAfterBump.Minimum
            e.Cancel = True
            Return
        End If

        ' Only two values are allowed: 104 and below become 90, and 105 and above become 120.
        DataVal = CInt(Me.nudCalAfterBump.Text)
        If DataVal < 105 Then
            DataVal = 90
        Else
            DataVal = 120
        End If
        Me.nudCalAfterBump.Text = CStr(DataVal)

    End Sub

    Private Sub NumericUDModify_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
            nudCalInterval.ValueChanged, _
            nudBacklight.ValueChanged, _
            nudCalAfterBump.ValueChanged, _
            nudBumpThreshold.ValueChanged, _
            nudBumpTime.ValueChanged, _
            nudBumpInterval.ValueChanged, _
            nudCalTime.ValueChanged
        ' One handler for the listed spinners, so a change to any of them marks the device
        ' settings as modified.
        m_IsModify = True
    End Sub

    Private Sub txtSerialNo_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtSerialNo.GotFocus
        ' Shows the leading-space count as soon as the serial number box gets focus, before any
        ' typing.
        lblSpaceCountUpdate(sender, e)
    End Sub

    Private Sub txtSerialNo_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtSerialNo.KeyPress
        ' A key must first pass CheckE2Chr. Otherwise it is swallowed with a beep.
        If g_ClsOther.CheckE2Chr(Asc(e.KeyChar), False, False) Then
            ' Once the box already holds 20 or more characters, every accepted key except
            ' Backspace is blocked. The check uses the current length only, so typing over a
            ' selection is blocked too once 20 characters are present.
            If Len(sender.text) > 19 And Asc(e.KeyChar) <> Keys.Back Then
                ' Setting KeyChar to Chr(0) and Handled together stops the character from reaching
                ' the box.
                e.KeyChar = Chr(0)
                e.Handled = True
                Beep()
            End If
        Else
            e.KeyChar = Chr(0)
            e.Handled = True
            Beep()
        End If
    End Sub

    Private Sub txtSerialNo_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtSerialNo.LostFocus
        ' Clears the label on focus loss, so the count never lingers for a box that is no longer
        ' active.
        lblSpaceCountClear(sender, e)
    End Sub

    Private Sub TextBoxModify1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
            txtSerialNo.TextChanged, _
            txtUserID.TextChanged, _
            txtUserPasswd.TextChanged, _
            txtStationID.TextChanged
        ' The password box never feeds the space label, but all four boxes still mark the form
        ' modified.
        If sender IsNot Me.txtUserPasswd Then
            lblSpaceCountUpdate(sender, e)
        End If
        m_IsModify = True
    End Sub

    Private Sub TextBoxModify2_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
            txtOperator.TextChanged, _
            txtMemo.TextChanged
        ' Operator and memo edits set a separate flag from m_IsModify, so comment changes are
        ' tracked apart from device settings.
        m_IsModifyComment = True
    End Sub

    Private Sub nudCalInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCalInterval.Validating

        Dim mMsg As String

        If Not g_ClsOther.IsAlphaNumeric(Me.nudCalInterval.Text, 4) Then
            mMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(mMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' As in the other spinner handlers, a failed check resets the box to its Minimum and
            ' cancels.
            Me.nudCalInterval.Text = Me.nudCalInterval.Minimum
            e.Cancel = True
            Return
        End If

        ' Unlike the other spinners, this one is clamped to its own Minimum and Maximum rather
        ' than snapped to steps, and values inside the range are left as typed.
        If CInt(Me.nudCalInterval.Text) < (Me.nudCalInterval.Minimum) Then
            Me.nudCalInterval.Text = Me.nudCalInterval.Minimum
        ElseIf CInt(Me.nudCalInterval.Text) > (Me.nudCalInterval.Maximum) Then
            Me.nudCalInterval.Text = Me.nudCalInterval.Maximum
        End If

    End Sub

    Private Sub nudSamInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudSamInterval.Validating

        Dim mMsg As String
        Dim DataVal As Integer

        If Not g_ClsOther.IsAlphaNumeric(Me.nudSamInterval.Text, 4) Then
            mMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(mMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Resets to a literal 10 rather than to the control's Minimum.
            Me.nudSamInterval.Text = 10
            e.Cancel = True
            Return
        End If
        ' Snaps to the sampling steps 10, 20, 30, 60, 180, 300 or 600, with inclusive upper bounds
        ' of 15, 25, 45, 120, 240 and 450. For example 100 becomes 60, 200 becomes 180, 450
        ' becomes 300 and 451 becomes 600.
        DataVal = CInt(Me.nudSamInterval.Text)
        If DataVal <= 15 Then
            DataVal = 10
        ElseIf DataVal <= 25 Then
            DataVal = 20
        ElseIf DataVal <= 45 Then
            DataVal = 30
        ElseIf DataVal <= 120 Then
            DataVal = 60
        ElseIf DataVal <= 240 Then
            DataVal = 180
        ElseIf DataVal <= 450 Then
            DataVal = 300
        Else
            DataVal = 600
        End If

        Me.nudSamInterval.Text = DataVal

    End Sub

    Private Sub frm_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim DeviceInfo As BaseDevice
        Dim Result As Integer
        Dim i As Integer
        Dim wkDensity As BaseCommunication.StructureCommandResponse8
        Dim wkDateTime As BaseCommunication.StructureCommandResponse6

        ' The key commands act only when the header serial number matches a device held in
        ' g_Cradles; otherwise every shortcut is ignored.
        DeviceInfo = g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text)
        If DeviceInfo Is Nothing Then
            Exit Sub
        End If

        ' Ctrl+Shift+T reads the device clock and logs the value that was read.
        If e.Shift = True And e.Control = True And e.KeyCode = Keys.T Then
            Result = DeviceInfo.DateTimeRead()
            wkDateTime = DeviceInfo.DateTime
            g_MainForm.WriteLogList(CommTextLogLevel.LogStandard, wkDateTime.Read)
        ElseIf e.Shift = True And e.Control = True And e.KeyCode = Keys.N Then
            ' Ctrl+Shift+N reads the current values once, then logs the first five sensor entries,
            ' indexes 0 to 4. The read result is not checked before logging.
            Result = DeviceInfo.NowDensityValueRead()
            For i = 1 To 5
                wkDensity = DeviceInfo.NowDensityValue
                g_MainForm.WriteLogList(CommTextLogLevel.LogStandard, wkDensity.Read.SensorValue(i - 1))
            Next

        ElseIf e.Shift = True And e.Control = True And e.KeyCode = Keys.P Then

            ' Ctrl+Shift+P opens the cradle valve, and Ctrl+Shift+O below closes it. A nonzero
            ' result logs the Message061 text.
            Result = DeviceInfo.Cradle().BalvePompCradleWrite(BaseCradle.EnumValve.OPEN)
            If Result <> 0 Then
                g_MainForm.WriteLogList(CommTextLogLevel.LogStandard, g_ClsAppMessage.GetMessage("Message061"))
            End If

        ElseIf e.Shift = True And e.Control = True And e.KeyCode = Keys.O Then

            Result = DeviceInfo.Cradle().BalvePompCradleWrite(BaseCradle.EnumValve.CLOSE)
            If Result <> 0 Then
                g_MainForm.WriteLogList(CommTextLogLevel.LogStandard, g_ClsAppMessage.GetMessage("Message061"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' It has no Handles clause, so it runs only if attached at run time. The second check runs
    ''' only after the IsAlphaNumeric check passes, and it requires exactly four characters.
    ''' </summary>
    Private Sub txtUserPasswd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim mMsg As String

        If Not g_ClsOther.IsAlphaNumeric(sender.Text, 4) Then
            mMsg = g_ClsAppMessage.GetMessage("Message073")
            MessageBox.Show(mMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        ElseIf (Len(sender.text)) <> 4 Then
            mMsg = g_ClsAppMessage.GetMessage("Message600")
            MessageBox.Show(mMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
        ' Trimming runs after both checks and even when validation was cancelled, so the length is
        ' measured on the untrimmed text.
        sender.text = Trim(sender.text)

    End Sub

    Private Sub cmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
            cmbFailAct.SelectedIndexChanged, _
            cmbDestination.SelectedIndexChanged
        m_IsModify = True
    End Sub

    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As EventArgs)
        Me.lblSpaceCount.Text = ""
    End Sub
    ''' <summary>
    ''' The leading-space count is the position of the trimmed text within the original, minus one.
    ''' For example "  AB " trims to "AB", found at position 3, which gives 2. An all-space text has
    ''' nothing to find, so its whole length is shown; for "   " that is 3.
    ''' </summary>
    Private Sub lblSpaceCountUpdate(ByVal sender As Object, ByVal e As EventArgs)
        If sender.text <> "" Then
            If Trim(sender.text) <> "" Then
                Me.lblSpaceCount.Text = "(Left space " & InStr(sender.text, Trim(sender.text)) - 1 & ")"
            Else
                Me.lblSpaceCount.Text = "(Left space " & Len(sender.text) & ")"
            End If
        Else
            Me.lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub
    ''' <summary>
    ''' Same leading-space count as lblSpaceCountUpdate, but for the grid's current cell value. It
    ''' has no Handles clause, so it must be attached at run time.
    ''' </summary>
    Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If sender.CurrentCell.Value <> "" Then
            If Trim(sender.CurrentCell.Value) <> "" Then
                Me.lblSpaceCount.Text = "(Left space " & InStr(sender.CurrentCell.Value, Trim(sender.CurrentCell.Value)) - 1 & ")"
            Else
                Me.lblSpaceCount.Text = "(Left space " & Len(sender.CurrentCell.Value) & ")"
            End If
        Else
            Me.lblSpaceCount.Text = "(Left space 0)"
        End If

    End Sub

    Private Sub dgv_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' With no current cell there is nothing to measure, so the label is blanked.
        If sender.CurrentCell Is Nothing Then
            lblSpaceCount.Text = ""
        End If
    End Sub

    Private Sub dgvSensor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim DenstVal As Single
        Dim mColIdx As Int16
        Dim mRowIdx As Int16
        Dim mStr As String

        ' m_DoNotExec is set while this handler writes cell values, so a Validating event raised
        ' by those writes returns at once.
        If m_DoNotExec Then
            Exit Sub
        End If

        mColIdx = Me.dgvSensor.CurrentCellAddress.X
        mRowIdx = Me.dgvSensor.CurrentCellAddress.Y

        ' A row whose first cell shows "---(---)" accepts no input, and the edited cell is forced
        ' to "*****".
        If dgvSensor.Item(0, mRowIdx).Value = "---(---)" Then
            m_DoNotExec = True
            dgvSensor.Item(mColIdx, mRowIdx).Value = "*****"
            m_DoNotExec = False
            Exit Sub
        End If

        m_DoNotExec = True
        ' Works on the sender's text, not on the cell value, and later copies the result into the
        ' cell.
        mStr = sender.text

        ' Empty or blank input is stored as "*****" rather than rejected.
        If Len(Trim(mStr)) > 0 Then

            If IsNumeric(mStr) Then
                ' A numeric value is scaled with CreateDenstSend using the row's DIGIT value and
                ' formatted with its POINT value. Columns 1 and 2 must also lie between 0 and
                ' FULL_SCALE and pass CheckMaxMin. Columns 3 and 4 skip the full-scale check, and
                ' column 5 uses CheckAutoCalRange on the raw input instead of CheckMaxMin. A
                ' numeric entry in any other column matches no case and is committed as typed.
                Select Case mColIdx

                    Case 1
                        If CType(mStr, Single) >= 0 And CType(mStr, Single) <= dgvSensor.Item("FULL_SCALE", mRowIdx).Value Then
                            DenstVal = g_ClsOther.CreateDenstSend(CType(mStr, Single), CType(dgvSensor.Item("DIGIT", mRowIdx).Value, Single))
                            If CheckMaxMin(mRowIdx, DenstVal, mColIdx) = False Then
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat _
                                   ( _
                                       DenstVal, _
                                       CType(dgvSensor.Item("POINT", mRowIdx).Value, Int32), _
                                       enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, _
                                       enumGasEventNONE, "", False _
                                   )
                            End If
                        Else
                            e.Cancel = True
                        End If

                    Case 2
                        If CType(mStr, Single) >= 0 And CType(mStr, Single) <= dgvSensor.Item("FULL_SCALE", mRowIdx).Value Then
                            DenstVal = g_ClsOther.CreateDenstSend(CType(mStr, Single), CType(dgvSensor.Item("DIGIT", mRowIdx).Value, Single))
                            If CheckMaxMin(mRowIdx, DenstVal, mColIdx) = False Then
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat _
                                   ( _
                                       DenstVal, _
                                       CType(dgvSensor.Item("POINT", mRowIdx).Value, Int32), _
                                       enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, _
                                       enumGasEventNONE, "", False _
                                   )
                            End If
                        Else
                            e.Cancel = True
                        End If

                    Case 3
                        DenstVal = g_ClsOther.CreateDenstSend(CType(mStr, Single), CType(dgvSensor.Item("DIGIT", mRowIdx).Value, Single))
                        If CheckMaxMin(mRowIdx, DenstVal, mColIdx) = False Then
                            e.Cancel = True
                        Else
                            sender.text = g_ClsOther.GasValueAtFormat _
                               ( _
                                   DenstVal, _
                                   CType(dgvSensor.Item("POINT", mRowIdx).Value, Int32), _
                                   enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, _
                                   enumGasEventNONE, "", False _
                               )
                        End If

                    Case 4
                        DenstVal = g_ClsOther.CreateDenstSend(CType(mStr, Single), CType(dgvSensor.Item("DIGIT", mRowIdx).Value, Single))
                        If CheckMaxMin(mRowIdx, DenstVal, mColIdx) = False Then
                            e.Cancel = True
                        Else
                            sender.text = g_ClsOther.GasValueAtFormat _
                               ( _
                                   DenstVal, _
                                   CType(dgvSensor.Item("POINT", mRowIdx).Value, Int32), _
                                   enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, _
                                   enumGasEventNONE, "", False _
                               )
                        End If

                    Case 5

                        If (CType(mStr, Single) >= 0 And CType(mStr, Single) <= dgvSensor.Item("FULL_SCALE", mRowIdx).Value) Then
                            ' For column 5 the range check sees the unscaled number, and the
                            ' scaling happens only after it passes.
                            If CheckAutoCalRange(mRowIdx, CType(mStr, Single)) = True Then
                                DenstVal = g_ClsOther.CreateDenstSend(CType(mStr, Single), CType(dgvSensor.Item("DIGIT", mRowIdx).Value, Single))
                                sender.text = g_ClsOther.GasValueAtFormat _
                                   ( _
                                       DenstVal, _
                                       CType(dgvSensor.Item("POINT", mRowIdx).Value, Int32), _
                                       enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, _
                                       enumGasEventNONE, "", False _
                                   )
                            Else
                                e.Cancel = True
                            End If
                        Else
                            e.Cancel = True
                        End If

                End Select

            Else

                ' Non-numeric input is accepted only if it contains "*****", and it is then
                ' normalised to exactly "*****".
                If InStr(mStr, "*****") <> 0 Then
                    sender.text = "*****"
                Else
                    e.Cancel = True
                End If

            End If
        Else
            sender.text = "*****"
        End If
        ' On success the text is committed and the form marked modified. On failure the cell goes
        ' back to m_dgvSensorOrgStr, which must hold the cell's value from before the edit.
        If Not e.Cancel Then
            dgvSensor.Item(mColIdx, mRowIdx).Value = sender.text
            m_IsModify = True
        Else
            dgvSensor.Item(mColIdx, mRowIdx).Value = m_dgvSensorOrgStr
        End If
        m_DoNotExec = False

    End Sub

    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit
        ' Cells painted with the row-header back colour are treated as read-only, and the edit is
        ' cancelled before it starts.
        If Me.dgvSensor.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor Then e.Cancel = True
    End Sub

    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit
        ' AlarmCheck runs after every finished edit, and the form is marked modified even if the
        ' value did not change.
        AlarmCheck()
        m_IsModify = True
    End Sub

    Private Sub dgvSensor_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvSensor.CurrentCellChanged
        Dim ClsBase As Series03
        Dim rct As Rectangle

        ClsBase = g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text)

        ' Only column 0 gets the overlay combo box. Moving to any other column, or to no cell,
        ' hides it.
        If sender.CurrentCell IsNot Nothing AndAlso sender.CurrentCell.ColumnIndex = 0 Then

            ' Stores the covered cell in mCol and mRow.
            mCol = dgvSensor.CurrentCell.ColumnIndex
            mRow = dgvSensor.CurrentCell.RowIndex
            rct = dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)

            With cmbSensor
                .Visible = False
                .Width = rct.Width
                .Height = rct.Height
                ' The cell rectangle is relative to the grid, so the grid's own Left and Top are
                ' added to place the combo box over the cell.
                .Left = sender.left + rct.Left
                .Top = sender.top + rct.Top
                .Items.Clear()
                ' The choices depend on the header model text, and an unlisted model leaves the
                ' list empty.
                Select Case Me.txtHeaderModel.Text
                    Case "GP-03"
                        .Items.Add("CH4(100%LEL)")
                        .Items.Add("HC(100%LEL)")
                        .Items.Add("H2(100%LEL)")
                        .Items.Add("CH4(5.00vol%)")
                    Case "HS-03"
                        .Items.Add("H2S(30.0ppm)")
                        .Items.Add("H2S(100.0ppm)")
                    Case "CO-03"
                        .Items.Add("CO(500ppm)")
                    Case "OX-03"
                        .Items.Add("O2(40.0vol%)")
                End Select
                ' Clears any earlier selection, then shows the cell's current value as the combo
                ' box's text.
                .ResetText()
                .Text = sender.CurrentCell.Value
                .BringToFront()
                ' The combo box stays hidden over read-only cells, which use the row-header back
                ' colour, so those rows cannot change sensor type.
                If Me.dgvSensor.Rows(mRow).Cells(0).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                    .Visible = True
                End If
            End With
        Else
            If cmbSensor.Visible = True Then
                cmbSensor.Visible = False
            End If
        End If
    End Sub

End Class
