' Handles in-grid editing of gas names on the device form by laying an owner-positioned ComboBox
' over the cell being edited and writing the choice back into several grids when the ComboBox
' loses focus. The CellBeginEdit handlers decide whether a cell may be edited, store its position
' in mCol and mRow, size and fill the ComboBox, and show it. The Leave handlers then read mCol and
' mRow, so each Leave assumes its matching CellBeginEdit has already run for the same cell.
' m_IsModify is raised on every write path, and m_CATOther carries the row 0 "other gas" choice
' from cmbGasName_Leave back into the next dgvGasName_CellBeginEdit. For ordinary text cells, the
' grid's own TextBox editor gets handlers that update a space-count label.
Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Blocks or opens editing of dgvGasNameOther, and shows cmbCATEV only for row 0, column 5.
    ''' </summary>
    Private Sub dgvGasNameOther_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvGasNameOther.CellBeginEdit

        ' A cell painted with the row-header back colour counts as read-only, so its edit is
        ' cancelled.
        If Me.dgvGasNameOther.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvGasNameOther.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        Else
            ' Editing here is allowed only while row 0 of dgvSensor has the gas name "HEX".
            If dgvSensor.Item("GASNAME", 0).Value <> "HEX" Then
                e.Cancel = True
            Else
                ' Saved for cmbCATEV_Leave, which writes back to this row.
                mCol = Me.dgvGasNameOther.CurrentCell.ColumnIndex
                mRow = Me.dgvGasNameOther.CurrentCell.RowIndex

                ' sender is the grid itself and is accessed late-bound, so CurrentCell, left and
                ' top are resolved at run time.
                If sender.CurrentCell.ColumnIndex = 5 Then
                    ' The display rectangle is relative to the grid, so the grid's Left and Top
                    ' are added below to place the combo in the parent's coordinates.
                    Dim rect As Rectangle = Me.dgvGasNameOther.GetCellDisplayRectangle(mCol, mRow, True)

                    If mRow = 0 Then
                        ' The combo is hidden while it is moved and refilled, then brought to the
                        ' front and shown over the cell.
                        With Me.cmbCATEV
                            .Visible = False
                            .Width = rect.Width
                            .Height = rect.Height
                            .Left = sender.left + rect.Left
                            .Top = sender.top + rect.Top

                            ' The list is rebuilt on every edit, so only the two listed choices
                            ' are offered.
                            .Items.Clear()
                            .Items.Add("ME")
                            .Items.Add("Normal")

                            .ResetText()
                            ' Starts the combo on the cell's current value instead of the first
                            ' item.
                            .Text = sender.CurrentCell.Value

                            .BringToFront()
                            .Visible = True
                        End With
                    Else : Me.cmbCATEV.Visible = False
                    End If
                Else : Me.cmbCATEV.Visible = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies a changed CAT EV choice into dgvGasNameOther, the chkME box and dgvOther row 3 column
    ''' 1, then hides the combo even when nothing changed.
    ''' </summary>
    Private Sub cmbCATEV_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCATEV.Leave
        ' Compared with the cell found by mCol and mRow, so m_IsModify is raised only when the
        ' text really differs.
        If Me.dgvGasNameOther.Item(mCol, mRow).Value <> Me.cmbCATEV.Text Then
            Me.m_IsModify = True

            Me.dgvGasNameOther.Item("CAT EV", mRow).Value = Me.cmbCATEV.Text
            ' chkME is ticked only when "ME" was picked; "Normal" or any other text unticks it.
            Me.chkME.Checked = IIf(Me.cmbCATEV.Text = "ME", True, False)
            Me.dgvOther.Item(1, 3).Value = Me.cmbCATEV.Text
        End If
        Me.cmbCATEV.Visible = False
    End Sub

    ''' <summary>
    ''' Decides which dgvGasName cells may be edited and fills cmbGasName with the choices for the
    ''' row's sensor type.
    ''' </summary>
    Private Sub dgvGasName_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvGasName.CellBeginEdit
        ' Same read-only rule as the other grid: a header-coloured cell cannot be edited.
        If Me.dgvGasName.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvGasName.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        ElseIf dgvGasName.Item("SENSOR_TYPE", e.RowIndex).Value = SensorTypeEnum.enumSensorCAT And e.ColumnIndex <> 1 Then
            e.Cancel = True
        ElseIf dgvGasName.Item("SENSOR_TYPE", e.RowIndex).Value = SensorTypeEnum.enumSensorPID And e.ColumnIndex <> 1 Then
            e.Cancel = True
        ElseIf dgvGasName.Item("SENSOR_TYPE", e.RowIndex).Value = SensorTypeEnum.enumSensorTC And e.ColumnIndex <> 1 Then
            e.Cancel = True
        ElseIf dgvGasName.Item("SENSOR_TYPE", e.RowIndex).Value = SensorTypeEnum.enumSensorNONE Then
            e.Cancel = True
        End If

        ' The combo placement below is skipped when e.Cancel has been set above.
        If e.Cancel Then
            Me.cmbGasName.Visible = False
            Exit Sub
        End If
        ' Stored for cmbGasName_Leave, which updates this row and several linked grids.
        mCol = Me.dgvGasName.CurrentCell.ColumnIndex
        mRow = Me.dgvGasName.CurrentCell.RowIndex
        ' Only column 1 uses the combo; any other editable column falls back to the grid's own
        ' TextBox editor and the combo is hidden.
        If sender.CurrentCell.ColumnIndex = 1 Then
            Dim rect As Rectangle = Me.dgvGasName.GetCellDisplayRectangle(mCol, mRow, True)
            ' Row 0 gets a fixed list of gases, the other rows get lists that depend on their
            ' sensor type.
            If mRow = 0 Then
                With Me.cmbGasName
                    .Visible = False
                    .Width = rect.Width
                    .Height = rect.Height
                    .Left = sender.left + rect.Left
                    .Top = sender.top + rect.Top

                    .Items.Clear()
                    .Items.Add("CH4")
                    .Items.Add("HEX")
                    .Items.Add("H2 ")
                    .Items.Add("IBU")
                    .Items.Add("GAS")

                    ' "CAT" is offered only when the number in txtRomNo is 4770 or more, so the
                    ' list has 6 or 7 items.
                    If CInt(Me.txtRomNo.Text) >= 4770 Then
                        .Items.Add("CAT")
                    End If
                    ' The last item is always the gas name held in dgvGasNameOther row 0, column
                    ' 1; cmbGasName_Leave recognises it by its index, Items.Count - 1.
                    .Items.Add(Me.dgvGasNameOther.Item(1, 0).Value)

                    ' When the last Leave picked that "other" item, it is preselected by index,
                    ' because its text can be the same as a fixed entry.
                    If Me.m_CATOther Then
                        .SelectedIndex = Me.cmbGasName.Items.Count - 1

                    Else
                        .ResetText()
                        .Text = sender.CurrentCell.Value
                    End If


                    .BringToFront()
                    .Visible = True
                End With
            Else
                ' Only CAT and PID rows get a list; any other type cancels the edit.
                Select Case CInt(Me.dgvGasName.Item("SENSOR_TYPE", mRow).Value)
                    ' The 17 entries come from column 1 of dgvLowRange rows 0 to 16, so a selected
                    ' index later maps straight back to that dgvLowRange row.
                    Case SensorTypeEnum.enumSensorCAT
                        With Me.cmbGasName
                            .Visible = False
                            .Width = rect.Width
                            .Height = rect.Height
                            .Left = sender.left + rect.Left
                            .Top = sender.top + rect.Top

                            .Items.Clear()

                            Dim i As Integer = 0
                            For i = 0 To 16
                                .Items.Add(Me.dgvLowRange.Item(1, i).Value)
                            Next i

                            .ResetText()
                            .Text = sender.CurrentCell.Value

                            .BringToFront()
                            .Visible = True
                        End With
                    ' PID rows offer three fixed ranges plus the gas in dgvGasNameOther row 1,
                    ' each formatted with one decimal as "name(value vol%)".
                    Case SensorTypeEnum.enumSensorPID

                        With Me.cmbGasName
                            .Visible = False
                            .Width = rect.Width
                            .Height = rect.Height
                            .Left = sender.left + rect.Left
                            .Top = sender.top + rect.Top

                            .Items.Clear()
                            .Items.Add("CH4(100.0vol%)")
                            .Items.Add("H2 (100.0vol%)")
                            .Items.Add("H2 (10.0vol%)")
                            ' This fourth item pairs with Case 3 in cmbGasName_Leave, which reads
                            ' the same dgvGasNameOther row 1.
                            .Items.Add(Me.dgvGasNameOther.Item(1, 1).Value & "(" & g_ClsOther.GasValueAtFormat(Me.dgvGasNameOther.Item("CAT Ratio/TC Full Scale", 1).Value, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & "vol%)")

                            ' Rebuilds the row's current text in the same format as the items so
                            ' the matching entry is selected.
                            .SelectedItem = Me.dgvGasName.Item("Name", mRow).Value & "(" & g_ClsOther.GasValueAtFormat(Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & "vol%)"

                            .BringToFront()
                            .Visible = True
                        End With
                    ' Row types other than CAT and PID, such as TC, get no list, and the edit is
                    ' cancelled.
                    Case Else
                        e.Cancel = True
                        Me.cmbGasName.Visible = False
                End Select


            End If
        Else
            ' Hides a combo that may still be showing from an earlier column 1 edit.
            If Me.cmbGasName.Visible Then
                Me.cmbGasName.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen gas back into dgvGasName, both channel grids and dgvSensor, then hides the
    ''' combo. It always sets m_IsModify, even if the text did not change.
    ''' </summary>
    Private Sub cmbGasName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGasName.Leave
        Me.m_IsModify = True

        ' Only the first three characters are kept: "CH4(100.0vol%)" becomes "CH4", and "H2 "
        ' keeps its trailing space so it is three characters long too.
        Me.dgvGasName.Item("Name", mRow).Value = Mid(Me.cmbGasName.Text, 1, 3)

        Me.dgvChannel.Item(0, mRow).Value = Mid(Me.cmbGasName.Text, 1, 3)
        Me.dgvChannelOther.Item(0, mRow).Value = Mid(Me.cmbGasName.Text, 1, 3)

        ' Row 0 also updates dgvSensor rows 0, 7 and 8. Other rows update only their own row.
        If mRow = 0 Then
            Me.m_CATOther = False

            ' Select Case takes the first case that matches. Without "CAT" there are 6 items, so
            ' index 5 is the "other" item and hits Count - 1 before Case 5. With "CAT" there are 7
            ' items, index 6 is "other" and index 5 is "CAT". An index of -1 matches no case, and
            ' Long Name and full scale stay as they were.
            Select Case Me.cmbGasName.SelectedIndex

                ' Only this branch sets m_CATOther, which the next CellBeginEdit uses to preselect
                ' the last item.
                Case Me.cmbGasName.Items.Count - 1
                    Me.dgvGasName.Item("Long Name", mRow).Value = Me.dgvGasNameOther.Item(2, 0).Value
                    Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = Me.dgvGasNameOther.Item(3, 0).Value
                    Me.m_CATOther = True
                ' Indexes 0 to 5 follow the order in which dgvGasName_CellBeginEdit adds the
                ' items.
                Case 0
                    Me.dgvGasName.Item("Long Name", mRow).Value = "METHANE"
                    Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = 50000
                Case 1
                    Me.dgvGasName.Item("Long Name", mRow).Value = "HEXANE"
                    Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = 11000
                Case 2
                    Me.dgvGasName.Item("Long Name", mRow).Value = "HYDROGEN"
                    Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = 40000
                Case 3
                    Me.dgvGasName.Item("Long Name", mRow).Value = "ISOBUTANE"
                    Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = 18000
                ' Index 4 is the "GAS" item, which is given the same long name and full scale as
                ' "CAT".
                Case 4
                    Me.dgvGasName.Item("Long Name", mRow).Value = "CATALYTIC"
                    Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = 50000
                Case 5
                    Me.dgvGasName.Item("Long Name", mRow).Value = "CATALYTIC"
                    Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = 50000
            End Select

            ' If the previous gas was HEX, the auto-cal value is reset with 50, and chkME is
            ' cleared and locked unless HEX is chosen again.
            If dgvSensor.Item("GASNAME", 0).Value = "HEX" Then
                Me.dgvSensor.Item("AUTO_CAL", 0).Value = g_ClsOther.GasValueAtFormat(50, dgvSensor.Item("POINT", 0).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                If Me.cmbGasName.Text <> "HEX" Then
                    Me.chkME.Checked = False
                    Me.chkME.Enabled = False
                End If
            End If

            ' This runs after the block above, so a change from HEX to HEX ends with auto-cal
            ' formatted from 15 and chkME enabled.
            If Me.cmbGasName.Text = "HEX" Then
                Me.dgvSensor.Item("AUTO_CAL", 0).Value = g_ClsOther.GasValueAtFormat(15, dgvSensor.Item("POINT", 0).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Me.chkME.Enabled = True
            End If

            ' The old GASNAME must be read above before it is replaced here.
            Me.dgvSensor.Item("GASNAME", 0).Value = Me.cmbGasName.Text
            Me.dgvSensor.Item("SensorFullName", 0).Value = Me.cmbGasName.Text & "(" & g_ClsOther.GasValueAtFormat(Me.dgvSensor.Item("FULL_SCALE", 0).Value, dgvSensor.Item("POINT", 0).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & "%LEL)"


            ' Row 7 shows the full scale with no decimals and "ppm". Its limits are derived from
            ' row 0's limits.
            Me.dgvSensor.Item("GASNAME", 7).Value = Me.cmbGasName.Text
            Me.dgvSensor.Item("SensorFullName", 7).Value = Me.cmbGasName.Text & "(" & g_ClsOther.GasValueAtFormat(Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & "ppm)"

            ' A "*****" in the source or the target row skips the scaling, so such a value is
            ' never multiplied.
            If Me.dgvSensor.Item("Warning", 0).Value <> "*****" AndAlso Me.dgvSensor.Item("Warning", 7).Value <> "*****" Then
                ' Row 0's value is treated as a percentage of full scale. For example, 10 with
                ' full scale 50000 gives 10 * 50000 / 100 = 5000. The result is then capped at the
                ' full scale and at 50000.
                Dim warningValue As Integer = Me.dgvSensor.Item("Warning", 0).Value * Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value / 100
                If warningValue > Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value Then warningValue = Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value
                If warningValue > 50000 Then warningValue = 50000
                Me.dgvSensor.Item("Warning", 7).Value = g_ClsOther.GasValueAtFormat(warningValue, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            End If

            If Me.dgvSensor.Item("Alarm", 0).Value <> "*****" AndAlso Me.dgvSensor.Item("Alarm", 7).Value <> "*****" Then
                Dim alarmValue As Integer = Me.dgvSensor.Item("Alarm", 0).Value * Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value / 100
                If alarmValue > Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value Then alarmValue = Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value
                If alarmValue > 50000 Then alarmValue = 50000
                Me.dgvSensor.Item("Alarm", 7).Value = g_ClsOther.GasValueAtFormat(alarmValue, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            End If

            ' Row 8 shows the full scale as a volume percent with two decimals, for example 50000
            ' / 1000000 * 100 = 5.00.
            Me.dgvSensor.Item("GASNAME", 8).Value = Me.cmbGasName.Text
            ' The label is built with "vol%", so row 8 expresses the same gas on that scale.
            Me.dgvSensor.Item("SensorFullName", 8).Value = Me.cmbGasName.Text & "(" & g_ClsOther.GasValueAtFormat((Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value / 1000000) * 100, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & "vol%)"
            If Me.dgvSensor.Item("Warning", 0).Value <> "*****" AndAlso Me.dgvSensor.Item("Warning", 8).Value <> "*****" Then
                ' Row 0's value times full scale / 10000 gives hundredths of the row 8 unit. For
                ' example, 10 with 50000 gives 50, and dividing by 100 shows 0.50.
                Dim warningValue As Single = Me.dgvSensor.Item("Warning", 0).Value * Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value / 10000
                ' Above 25000 the value is rounded to a step of 5 hundredths. At 25000 or below it
                ' is rounded to a whole hundredth, for example 10 with 11000 gives 11, shown as
                ' 0.11. CInt uses banker's rounding.
                If Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value > 25000 Then
                    Me.dgvSensor.Item("Warning", 8).Value = g_ClsOther.GasValueAtFormat((CInt(warningValue / 5) * 5) / 100, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Else
                    Me.dgvSensor.Item("Warning", 8).Value = g_ClsOther.GasValueAtFormat((CInt(warningValue / 1) * 1) / 100, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                End If
            End If

            If Me.dgvSensor.Item("Alarm", 0).Value <> "*****" AndAlso Me.dgvSensor.Item("Alarm", 8).Value <> "*****" Then
                Dim alarmValue As Single = Me.dgvSensor.Item("Alarm", 0).Value * Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value / 10000
                If Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value > 25000 Then
                    Me.dgvSensor.Item("Alarm", 8).Value = g_ClsOther.GasValueAtFormat((CInt(alarmValue / 5) * 5) / 100, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Else
                    Me.dgvSensor.Item("Alarm", 8).Value = g_ClsOther.GasValueAtFormat((CInt(alarmValue / 1) * 1) / 100, 2, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                End If
            End If

        Else
            ' Rows other than 0 are updated by sensor type; types other than CAT and PID only get
            ' the name and channel updates above.
            Select Case CInt(Me.dgvGasName.Item("SENSOR_TYPE", mRow).Value)
                Case SensorTypeEnum.enumSensorCAT
                    ' The selected index is the dgvLowRange row that filled this item in
                    ' CellBeginEdit.
                    Me.dgvGasName.Item("Long Name", mRow).Value = Me.dgvLowRange.Item("Long Name", Me.cmbGasName.SelectedIndex).Value
                Case SensorTypeEnum.enumSensorPID

                    ' All four limits are first set from enumGasEventNODATA. Case 2 below then
                    ' overrides Warning and Alarm with its own values.
                    Me.dgvSensor.Item("Warning", mRow).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    Me.dgvSensor.Item("Alarm", mRow).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    Me.dgvSensor.Item("STEL", mRow).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    Me.dgvSensor.Item("TWA", mRow).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)


                    ' The indexes match the four PID items built in CellBeginEdit, and an index of
                    ' -1 changes nothing here.
                    Select Case Me.cmbGasName.SelectedIndex
                        Case 0
                            Me.dgvGasName.Item("Long Name", mRow).Value = "METHANE"
                            Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = "100.0"
                            Me.dgvGasName.Item("DIGIT", mRow).Value = 0.5
                            Me.dgvSensor.Item("AUTO_CAL", mRow).Value = g_ClsOther.GasValueAtFormat(50.0!, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        Case 1
                            Me.dgvGasName.Item("Long Name", mRow).Value = "HYDROGEN"
                            Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = "100.0"
                            Me.dgvGasName.Item("DIGIT", mRow).Value = 0.1
                            Me.dgvSensor.Item("AUTO_CAL", mRow).Value = g_ClsOther.GasValueAtFormat(100.0!, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        Case 2
                            Me.dgvGasName.Item("Long Name", mRow).Value = "HYDROGEN"
                            Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = "10.0"
                            Me.dgvGasName.Item("DIGIT", mRow).Value = 0.5
                            ' Only the 10.0 range sets its own Warning and Alarm, using 1.0 and
                            ' 5.0.
                            Me.dgvSensor.Item("Warning", mRow).Value = g_ClsOther.GasValueAtFormat(1.0!, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            Me.dgvSensor.Item("Alarm", mRow).Value = g_ClsOther.GasValueAtFormat(5.0!, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                            Me.dgvSensor.Item("AUTO_CAL", mRow).Value = g_ClsOther.GasValueAtFormat(4.0!, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                        Case 3
                            ' Takes the gas and range from dgvGasNameOther row 1, the source of
                            ' the fourth list item.
                            Me.dgvGasName.Item("Long Name", mRow).Value = Me.dgvGasNameOther.Item("Long Name", 1).Value
                            Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value = Me.dgvGasNameOther.Item(3, 1).Value
                            Me.dgvGasName.Item("DIGIT", mRow).Value = 0.5

                            Me.dgvSensor.Item("AUTO_CAL", mRow).Value = g_ClsOther.GasValueAtFormat(Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)


                    End Select
                    ' Copied after the Select, so dgvSensor gets the three-character Name written
                    ' above and whatever full scale the chosen case set.
                    Me.dgvSensor.Item("GASNAME", mRow).Value = Me.dgvGasName.Item("Name", mRow).Value
                    Me.dgvSensor.Item("FULL_SCALE", mRow).Value = Me.dgvGasName.Item("CAT Ratio/TC Full Scale", mRow).Value
                    Me.dgvSensor.Item("SensorFullName", mRow).Value = Me.dgvGasName.Item("Name", mRow).Value & "(" & g_ClsOther.GasValueAtFormat(Me.dgvSensor.Item("FULL_SCALE", mRow).Value, Me.dgvSensor.Item("POINT", mRow).Value, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & "vol%)"
            End Select
        End If
        Me.cmbGasName.Visible = False
    End Sub

    ''' <summary>
    ''' Wires the grid's TextBox editor each time it is shown, and stores the cell's value before
    ''' editing in m_dgvGasNameOrgStr.
    ''' </summary>
    Private Sub dgvGasName_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvGasName.EditingControlShowing
        If Not e.Control Is Nothing Then
            Dim col = CShort(dgvGasName.CurrentCellAddress.X)
            Dim row = CShort(dgvGasName.CurrentCellAddress.Y)

            ' Kept so the value before the edit is still available after the user types.
            Me.m_dgvGasNameOrgStr = dgvGasName.Item(col, row).Value
            Dim t As TextBox = CType(e.Control, TextBox)
            ' The grid reuses the same editing control between edits, so each handler is removed
            ' before it is added. Otherwise every edit would add another subscription and handlers
            ' would fire several times.
            RemoveHandler t.Validating, AddressOf dgvGasName_Validating
            RemoveHandler t.TextChanged, AddressOf txt_TextChanged
            RemoveHandler t.GotFocus, AddressOf txt_TextChanged
            RemoveHandler t.LostFocus, AddressOf txt_LostFocus
            AddHandler t.Validating, AddressOf dgvGasName_Validating


            AddHandler t.TextChanged, AddressOf txt_TextChanged
            AddHandler t.GotFocus, AddressOf txt_TextChanged
            AddHandler t.LostFocus, AddressOf txt_LostFocus
        End If
    End Sub


    ''' <summary>
    ''' Also runs on GotFocus, so the space-count label is refreshed when editing starts. Because of
    ''' this, m_IsModify is raised even if no text is typed.
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        lblSpaceCountUpdate(sender, e)
        Me.m_IsModify = True
    End Sub

End Class
