' Validates and reformats cell edits in two grids on the device form, the low-range table and the
' sensor table, and maps setup rows to the current state of the form's option controls. The two
' Validating handlers read the typed text from the sender, which is the cell's editing control,
' and then either cancel or write back a normalised string. Form fields keep the handlers from
' re-checking their own writes: InternalFlag for the low-range grid and m_DoNotExec for the sensor
' grid. For the sensor grid, EditingControlShowing saves the cell's value in m_dgvSensorOrgStr,
' and the Validating handler restores it when an edit is rejected.
Imports DockingE2.General

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the text being committed in the current low-range cell, column by column. Any rule
    ''' that fails sets e.Cancel, and any runtime error in a conversion also lands on the error
    ''' label, which cancels. At the end the cell is painted red or white and always receives the
    ''' sender's text, even when the edit was rejected.
    ''' </summary>
    Private Sub dgvLowRange_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim fcMin As Single
        Dim fcMax As Single
        Dim PidRange As Short = 1
        Dim DigitBase As Integer
        Dim densityValue As Single
        Dim CurrentColmun As Integer
        CurrentColmun = dgvLowRange.CurrentCell.ColumnIndex
        Dim CurrentRow As Integer = dgvLowRange.CurrentCell.RowIndex
        ' Read-only cells and writes made by this handler itself (InternalFlag) skip validation.
        If dgvLowRange.Item(CurrentColmun, CurrentRow).ReadOnly Then Exit Sub
        If InternalFlag Then Exit Sub ' the change was triggered internaly, no further check necessary

        Dim insertStr As String = CType(sender.Text, String)

        Dim firstCellFlag As Boolean
        ' firstCellFlag is True for every row except the grid's last row, and it is passed on to
        ' checkE2string for the NAME column.
        If CurrentRow <> (dgvLowRange.Rows.Count - 1) Then
            firstCellFlag = True
        Else
            firstCellFlag = False
        End If

        On Error GoTo LocalexceptionError

        If insertStr <> "" Then
            Select Case CurrentColmun
                Case dgvLowRange.Columns("NAME").Index
                    ' NAME accepts at most 3 characters, and checkE2string must also accept it.
                    If Len(insertStr) > 3 Then
                        e.Cancel = True
                    Else
                        If Not g_ClsOther.checkE2string(insertStr, firstCellFlag, True) Then
                            e.Cancel = True
                        End If
                    End If
                Case dgvLowRange.Columns("NO").Index
                    ' Space1stOK is raised only around the NO check, which allows up to 20
                    ' characters.
                    Space1stOK = True
                    If Len(insertStr) > 20 Then
                        e.Cancel = True
                    Else
                        If Not g_ClsOther.checkE2string(insertStr, True, True) Then e.Cancel = True
                    End If
                    Space1stOK = False
                Case dgvLowRange.Columns("POINT").Index
                    ' POINT must be a whole number from 1 to 50000. The text is rewritten through
                    ' CLng, so non-numeric text raises an error here and the error label cancels
                    ' the edit.
                    If IsNumeric(insertStr) Then
                        If CLng(insertStr) > 50000 Or CLng(insertStr) < 1 Then
                            e.Cancel = True
                        End If
                    Else
                        e.Cancel = True
                    End If
                    sender.Text = CType(CLng(insertStr), String)
                    getFcMaxMin(PidRange, CLng(sender.Text), fcMin, fcMax)
                    InternalFlag = True
                    ' Column 12 gets the minimum that getFcMaxMin returns for the new POINT,
                    ' written with two decimals.
                    dgvLowRange.Item(12, CurrentRow).Value = Format(fcMin, "0.00")
                    InternalFlag = False
                Case dgvLowRange.Columns("UNIT").Index
                    If Not IsNumeric(insertStr) Then
                        e.Cancel = True
                    End If
                Case dgvLowRange.Columns("NO_FORMAT").Index
                Case dgvLowRange.Columns("DIGIT").Index
                    If Not IsNumeric(insertStr) Then
                        e.Cancel = True
                    Else
                        ' DigitBase is the length of column 4's text after its first two
                        ' characters, minus one. For example, "0.01" gives "01", so DigitBase is
                        ' 1.
                        DigitBase = Len(Mid(CStr(dgvLowRange.Item(4, CurrentRow).Value), 3)) - 1
                        ' With DigitBase 1 the step is 0.1, so DIGIT must lie between 0.1 and 25.
                        ' For example, 30 gives 30/0.1 = 300 > 250 and is rejected, and 0.05 falls
                        ' below 0.1 and is rejected.
                        If CSng(insertStr) / (0.1 ^ DigitBase) > 250 Or CSng(insertStr) < 0.1 ^ DigitBase Then
                            e.Cancel = True
                        End If
                    End If
                Case dgvLowRange.Columns("LOW_RANGE").Index
                    'ignor value
                Case dgvLowRange.Columns("HIGH_RANGE").Index
                    ' HIGH_RANGE must lie within the fcMin..fcMax limits that getFcMaxMin returns
                    ' for column 3, and it is rewritten with two decimals.
                    getFcMaxMin(PidRange, CLng(dgvLowRange.Item(3, CurrentRow).Value), fcMin, fcMax)
                    If IsNumeric(insertStr) Then
                        If CSng(insertStr) >= fcMin And CSng(insertStr) <= fcMax Then
                            sender.Text = Format(CSng(insertStr), "0.00")
                        Else
                            e.Cancel = True
                        End If
                    Else
                        e.Cancel = True
                    End If
                Case Else
                    ' Every other column holds a value that must lie from 0 up to column 3's
                    ' value. It is converted by CreateDenstSend using column 6 and then formatted
                    ' with the DigitBase taken from column 4. Non-numeric text becomes "*****" and
                    ' is not rejected.
                    If IsNumeric(insertStr) Then
                        If CSng(insertStr) >= 0 And CSng(insertStr) <= dgvLowRange.Item(3, CurrentRow).Value Then
                            densityValue = g_ClsOther.CreateDenstSend(CSng(insertStr), CSng(dgvLowRange.Item(6, CurrentRow).Value))

                            DigitBase = Len(Mid(CStr(dgvLowRange.Item(4, CurrentRow).Value), 3)) - 1
                            sender.Text = g_ClsOther.GasValueAtFormat(densityValue, DigitBase, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE,, False)
                            ' ALARM_TYPE1 may not exceed column 8 and ALARM_TYPE2 may not fall
                            ' below column 7, which keeps the two alarm levels in order. This
                            ' check is skipped when the other cell holds no number.
                            If CurrentColmun = dgvLowRange.Columns("ALARM_TYPE1").Index Then
                                If IsNumeric(dgvLowRange.Item(8, CurrentRow).Value) Then
                                    If CSng(sender.Text) > CSng(dgvLowRange.Item(8, CurrentRow).Value) Then
                                        e.Cancel = True
                                    End If
                                End If

                            ElseIf CurrentColmun = dgvLowRange.Columns("ALARM_TYPE2").Index Then
                                If IsNumeric(dgvLowRange.Item(7, CurrentRow).Value) Then
                                    If CSng(sender.Text) < CSng(dgvLowRange.Item(7, CurrentRow).Value) Then
                                        e.Cancel = True
                                    End If
                                End If
                            End If
                        Else
                            e.Cancel = True
                        End If
                    Else
                        sender.Text = "*****"
                    End If
            End Select
        Else
            ' An empty cell is left alone in POINT, becomes "*****" in columns after POINT, and is
            ' rejected in columns before it.
            If CurrentColmun <> dgvLowRange.Columns("POINT").Index Then   'Ignor cell #point when they are empty
                If CurrentColmun > dgvLowRange.Columns("POINT").Index Then
                    sender.Text = "*****"
                Else
                    e.Cancel = True
                End If
            End If
        End If

        If e.Cancel Then
            dgvLowRange.Item(CurrentColmun, CurrentRow).Style.BackColor = Color.Red
        Else
            dgvLowRange.Item(CurrentColmun, CurrentRow).Style.BackColor = Color.White
        End If

        dgvLowRange.Item(CurrentColmun, CurrentRow).Value = sender.Text

        Exit Sub
LocalexceptionError:
        e.Cancel = True
    End Sub

    Private Sub dgvLowRange_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLowRange.CellEndEdit

        ' After each edit the shared table logic runs with 1, the same value as PidRange in the
        ' validator.
        PIDTableAfterEdit(1, e.RowIndex, e.ColumnIndex)
    End Sub

    Private Sub dgvLowRange_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvLowRange.CurrentCellChanged
        ' Hide the selection combobox
        Me.cmbLowRange.Visible = False
    End Sub

    Private Sub cmbLowRange_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLowRange.SelectionChangeCommitted
        Try
            ' copy the selected item to the actual value
            m_DoNotExec = True
            ' m_DoNotExec makes dgvSensor_Validating exit at once while the chosen item is copied
            ' into the current cell and the table is updated.
            dgvLowRange.CurrentCell.Value = cmbLowRange.SelectedItem
            PIDTableAfterEdit(1, dgvLowRange.CurrentCell.RowIndex, dgvLowRange.CurrentCell.ColumnIndex)
            m_IsModify = True
            m_DoNotExec = False
        Catch ex As Exception
            ' Failures are logged with their stack trace and the user sees the generic Message000
            ' text; the cell value may be only partly updated.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strMessageError As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessageError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates sensor-grid edits for columns 1 to 5. Each value must lie from 0 to the row's
    ''' FULL_SCALE, is converted by CreateDenstSend with the row's DIGIT, and is redisplayed with
    ''' the row's POINT as its decimals. m_DoNotExec is held for the whole run because the handler
    ''' writes cell values itself.
    ''' </summary>
    Private Sub dgvSensor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If m_DoNotExec Then Exit Sub

        Dim Column As Short = CType(dgvSensor.CurrentCellAddress.X, Short)
        Dim Row As Short = CType(dgvSensor.CurrentCellAddress.Y, Short)
        ' Rows whose first cell reads "---(---)" accept no values; the edited cell is simply set
        ' to "*****".
        If (dgvSensor.Item(0, Row).Value = "---(---)") Then
            m_DoNotExec = True
            dgvSensor.Item(Column, Row).Value = "*****"
            m_DoNotExec = False
            Exit Sub
        End If

        m_DoNotExec = True
        Dim densityValue As Single
        Dim strSrc As String = CType(sender.text, String)
        If Len(Trim$(strSrc)) > 0 Then
            If IsNumeric(strSrc) Then
                Select Case Column
                    Case 1
                        If (CType(strSrc, Single) >= 0 And CType(strSrc, Single) <= dgvSensor.Item("FULL_SCALE", Row).Value) Then
                            densityValue = g_ClsOther.CreateDenstSend(CType(strSrc, Single), CType(dgvSensor.Item("DIGIT", Row).Value, Single))

                            ' When CSA_Limit is set, row 0 rejects a converted value above 60, and
                            ' in that case the text is not reformatted.
                            If g_Setting.CSA_Limit And Row = 0 And densityValue > 60 Then
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat(densityValue, CType(dgvSensor.Item("POINT", Row).Value, Integer), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            End If

                            ' Row 7 rejects values above 50000. Rows 7 and 8 also, when CSA_Limit
                            ' is set, reject values above 60% of FULL_SCALE. For example, with
                            ' FULL_SCALE 100 a value of 70 is rejected and 60 is accepted.
                            If Row = 7 Then
                                If densityValue <= 50000.0F Then
                                    If (Not g_Setting.CSA_Limit Or densityValue <= dgvSensor.Item("FULL_SCALE", Row).Value * 0.6) Then
                                    Else : e.Cancel = True
                                    End If
                                Else
                                    e.Cancel = True
                                End If
                            ElseIf Row = 8 Then
                                If (Not g_Setting.CSA_Limit Or densityValue <= dgvSensor.Item("FULL_SCALE", Row).Value * 0.6) Then
                                Else : e.Cancel = True
                                End If
                            End If

                        Else
                            e.Cancel = True
                        End If
                    ' Column 2 follows exactly the same rules as column 1.
                    Case 2
                        If (CType(strSrc, Single) >= 0 And CType(strSrc, Single) <= dgvSensor.Item("FULL_SCALE", Row).Value) Then
                            densityValue = g_ClsOther.CreateDenstSend(CType(strSrc, Single), CType(dgvSensor.Item("DIGIT", Row).Value, Single))

                            If g_Setting.CSA_Limit And Row = 0 And densityValue > 60 Then
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat(densityValue, CType(dgvSensor.Item("POINT", Row).Value, Integer), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            End If

                            If Row = 7 Then
                                If densityValue <= 50000.0F Then
                                    If (Not g_Setting.CSA_Limit Or densityValue <= dgvSensor.Item("FULL_SCALE", Row).Value * 0.6) Then
                                    Else : e.Cancel = True
                                    End If
                                Else
                                    e.Cancel = True
                                End If
                            ElseIf Row = 8 Then
                                If (Not g_Setting.CSA_Limit Or densityValue <= dgvSensor.Item("FULL_SCALE", Row).Value * 0.6) Then
                                Else : e.Cancel = True
                                End If
                            End If

                        Else
                            e.Cancel = True
                        End If
                    ' Columns 3 and 4 only check the range and then reformat, with no row-specific
                    ' limits.
                    Case 3
                        If (CType(strSrc, Single) >= 0 And CType(strSrc, Single) <= dgvSensor.Item("FULL_SCALE", Row).Value) Then
                            densityValue = g_ClsOther.CreateDenstSend(CType(strSrc, Single), CType(dgvSensor.Item("DIGIT", Row).Value, Single))
                            sender.text = g_ClsOther.GasValueAtFormat(densityValue, CType(dgvSensor.Item("POINT", Row).Value, Integer), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        Else
                            e.Cancel = True
                        End If
                    Case 4
                        If (CType(strSrc, Single) >= 0 And CType(strSrc, Single) <= dgvSensor.Item("FULL_SCALE", Row).Value) Then
                            densityValue = g_ClsOther.CreateDenstSend(CType(strSrc, Single), CType(dgvSensor.Item("DIGIT", Row).Value, Single))
                            sender.text = g_ClsOther.GasValueAtFormat(densityValue, CType(dgvSensor.Item("POINT", Row).Value, Integer), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        Else
                            e.Cancel = True
                        End If
                    Case 5
                        If (CType(strSrc, Single) >= 0 And CType(strSrc, Single) <= dgvSensor.Item("FULL_SCALE", Row).Value) Then
                            ' Column 5 must also pass CheckAutoCalRange for this row before it is
                            ' converted.
                            If CheckAutoCalRange(Row, CType(strSrc, Single)) = True Then
                                densityValue = g_ClsOther.CreateDenstSend(CType(strSrc, Single), CType(dgvSensor.Item("DIGIT", Row).Value, Single))
                                sender.text = g_ClsOther.GasValueAtFormat(densityValue, CType(dgvSensor.Item("POINT", Row).Value, Integer), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            Else
                                e.Cancel = True
                            End If
                        Else
                            e.Cancel = True
                        End If
                End Select
            Else
                ' Non-numeric text is accepted only when it contains "*****", and it is then
                ' reduced to exactly "*****". Blank or whitespace-only text also becomes "*****".
                If InStr(strSrc, "*****") <> 0 Then
                    sender.text = "*****"
                Else
                    e.Cancel = True
                End If
            End If
        Else
            sender.text = "*****"
        End If

        If Not e.Cancel Then
            ' An accepted edit marks the form modified. A rejected edit puts back the value that
            ' EditingControlShowing saved.
            dgvSensor.Item(Column, Row).Value = sender.text
            m_IsModify = True
        Else
            dgvSensor.Item(Column, Row).Value = m_dgvSensorOrgStr
        End If
        m_DoNotExec = False
    End Sub

    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit
        ' Cells coloured like the row headers are locked and cannot be edited.
        If dgvSensor.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor Then e.Cancel = True
    End Sub

    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit
        ' After each sensor edit the alarm settings are rechecked.
        AlarmCheck()
    End Sub

    Private Sub dgvSensor_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing
        If Not (e.Control Is Nothing) Then
            Dim Column As Short = CType(dgvSensor.CurrentCellAddress.X, Short)
            Dim Row As Short = CType(dgvSensor.CurrentCellAddress.Y, Short)
            ' Saves the cell's current value so that a rejected edit can be restored.
            m_dgvSensorOrgStr = dgvSensor.Item(Column, Row).Value
            With CType(e.Control, TextBox)
                ' The grid reuses its editing control, so the handler is removed before it is
                ' added. This keeps it attached once, and Validating runs once per commit.
                RemoveHandler .Validating, AddressOf dgvSensor_Validating
                AddHandler .Validating, AddressOf dgvSensor_Validating
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns the current setting for a setup row as an integer code read from that row's control.
    ''' Unknown rows are logged and return -1. A row whose branches all miss, such as row 17 with 50
    ''' or row 4 with no radio button checked, returns the Integer default of 0.
    ''' </summary>
    Private Function CheckSetupValue(ByVal Row As Integer) As Integer
        Select Case Row
            Case 0
                CheckSetupValue = cmbDateTime.SelectedIndex
            Case 1
                CheckSetupValue = cmbBattery.SelectedIndex
            Case 2
                CheckSetupValue = cmbCatUnit.SelectedIndex
            Case 9
                CheckSetupValue = CInt(IIf(chkAutoZero.Checked, 1, 0))
            Case 19
                CheckSetupValue = CInt(IIf(chkEnablePasswd.Checked, 1, 0))
            Case 3
                CheckSetupValue = CInt(IIf(chkRelativeResponse.Checked, 1, 0))
            Case 16
                CheckSetupValue = cmbLBmode.SelectedIndex
            Case 17
                ' Only 30, 45 and 60 map to 0, 1 and 2; any other value returns 0, the same as 30.
                Select Case CInt(nudBhTime.Value)
                    Case 30
                        CheckSetupValue = 0
                    Case 45
                        CheckSetupValue = 1
                    Case 60
                        CheckSetupValue = 2
                End Select
            Case 4
                If rdoL_H.Checked Then
                    CheckSetupValue = 0
                ElseIf rdoL_LL.Checked Then
                    CheckSetupValue = 1
                ElseIf rdoH_HH.Checked Then
                    CheckSetupValue = 2
                End If
            Case 5
                ' Row 5 is inverted: a checked latching box gives 0 and an unchecked one gives 1.
                CheckSetupValue = CInt(IIf(chkAlarmLatching.Checked, 0, 1))
            Case 18
                CheckSetupValue = cmbBeep.SelectedIndex
            Case 13
                CheckSetupValue = CInt(IIf(chkCalLimitDisp.Checked, 1, 0))
            Case 7
                CheckSetupValue = CInt(IIf(chkIDDisp.Checked, 1, 0))
            Case 10
                CheckSetupValue = CInt(IIf(chkLogOverwirte.Checked, 1, 0))
            Case 11
                CheckSetupValue = CInt(IIf(chkLogaClear.Checked, 1, 0))
            Case 21
                CheckSetupValue = CInt(IIf(chkLunchBreak.Checked, 1, 0))
            Case 6
                CheckSetupValue = CInt(IIf(chkAlarmSilence.Checked, 1, 0))
            Case 14
                ' Row 14 codes Enable as 2, Disable as 1 and None as 0.
                If rdoCalLimitTypeEnable.Checked = True Then
                    CheckSetupValue = 2
                ElseIf rdoCalLimitTypeDisable.Checked = True Then
                    CheckSetupValue = 1
                ElseIf rdoCalLimitTypeNone.Checked = True Then
                    CheckSetupValue = 0
                End If
            Case 22 'Display Span/Correction factory
                CheckSetupValue = CInt(IIf(chkSpanFactorDisp.Checked, 1, 0))
            Case 23 'Language
                CheckSetupValue = cmbLang.SelectedIndex
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckSetupValue not found " & CStr(Row))
                CheckSetupValue = -1
        End Select
    End Function
End Class
