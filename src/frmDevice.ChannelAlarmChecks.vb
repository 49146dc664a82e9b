' Checks and converts the values the device form shows in its sensor, channel and factory grids.
' Grid text and check states are turned into integer codes. Sensor cells are coloured red when the
' warning and alarm limits, or the auto-cal value, are out of order. Channel check boxes stay one
' per column, and changing an option row reloads preset values into the matching sensor row. The
' begin-edit handlers and AlarmCheck share one rule: a cell whose back colour equals the
' row-header back colour is locked. The end-edit handlers raise m_IsModify.
Option Strict Off
Option Explicit On
Imports DockingE2.General

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns the text in column 1 of dgvFactory at the given row into a code. Rows 0 and 3 to 10
    ''' are on/off: the text is trimmed and upper-cased, so " off " gives 0 and any other text,
    ''' including "On", gives 1. Row 2 has no case, so it logs and returns -1, as any unknown row
    ''' does.
    ''' </summary>
    Private Function CheckFactoryValue(ByVal Row As Integer) As Integer
        Select Case Row
            Case 0 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case 3 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case 4 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case 5 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case 6 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case 7 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case 9 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case 8 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            ' Row 1 is a mode name. If the text matches none of the names and differs from the
            ' text in row 2, no branch assigns a value, so the function returns 0, the same as
            ' "GAS MONITOR".
            Case 1 : Select Case UCase(Trim(dgvFactory.Item(1, Row).Value))
                Case "LOGO DISPLAY" : CheckFactoryValue = 1
                Case "GAS MONITOR" : CheckFactoryValue = 0
                Case "FAULT SNIFFER" : CheckFactoryValue = 2
                Case "CABLE SNIFFER" : CheckFactoryValue = 3
                ' Compares row 1 against the current text of row 2, so whatever name row 2 holds
                ' maps to 4.
                Case UCase(Trim(dgvFactory.Item(1, 2).Value)) : CheckFactoryValue = 4
            End Select
            Case 10 : CheckFactoryValue = IIf(UCase(Trim(dgvFactory.Item(1, Row).Value)) = "OFF", 0, 1)
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckFactoryValue not found " & Row)
                CheckFactoryValue = -1
        End Select

    End Function

    ''' <summary>
    ''' Row is 1-based against the case labels: Row 1 gives the display-unit combo index (-1 when
    ''' nothing is selected), Row 2 gives the leak-buzzer box and Row 3 gives the ME box, each as 1
    ''' or 0.
    ''' </summary>
    Private Function CheckOtherValue(ByVal Row As Integer) As Integer
        Select Case Row - 1
            Case 1 : CheckOtherValue = IIf(chkLeakBuzzer.Checked = True, 1, 0)
            Case 0 : CheckOtherValue = cmbCatDispUnit.SelectedIndex
            Case 2 : CheckOtherValue = IIf(chkME.Checked = True, 1, 0)
            Case Else : g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckOtherValue not found " & Row)
                CheckOtherValue = -1
        End Select
    End Function

    Private Sub txtUserPasswd_Validating1(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserPasswd.Validating
        ' Focus cannot leave the box until it holds exactly four characters; an empty box is also
        ' held.
        If txtUserPasswd.TextLength <> 4 Then e.Cancel = True

    End Sub


    ''' <summary>
    ''' Returns True when the auto-cal value sits on the allowed side of the row's Warning limit. If
    ''' an exception is thrown, the function falls out with its default result, False.
    ''' </summary>
    Private Function CheckAutoCalRange(ByVal GasNo As Integer, ByVal Values As Single) As Boolean
        Try
            ' The three radio branches for oxygen test the same condition. The value must be 0, or
            ' at or below Warning, or Warning must be non-numeric. For example, Warning 19.5 with
            ' auto-cal 12 passes.
            If dgvSensor("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then
                If rdoL_LL.Checked Then
                    If (Values = 0 Or Not IsNumeric(dgvSensor("Warning", GasNo).Value)) OrElse Values <= dgvSensor("Warning", GasNo).Value Then
                        CheckAutoCalRange = True
                    Else
                        CheckAutoCalRange = False
                    End If
                ElseIf rdoH_HH.Checked Then
                    If (Values = 0 Or Not IsNumeric(dgvSensor("Warning", GasNo).Value)) OrElse Values <= dgvSensor("Warning", GasNo).Value Then
                        CheckAutoCalRange = True
                    Else
                        CheckAutoCalRange = False
                    End If
                Else
                    If (Values = 0 Or Not IsNumeric(dgvSensor("Warning", GasNo).Value)) OrElse Values <= dgvSensor("Warning", GasNo).Value Then
                        CheckAutoCalRange = True
                    Else
                        CheckAutoCalRange = False
                    End If
                End If
            Else
                ' For other sensors the auto-cal value must be at or above Warning. PID rows and
                ' non-numeric Warning values always pass. With Warning 25, an auto-cal of 50
                ' passes and 10 fails.
                If dgvSensor("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorPID OrElse Not IsNumeric(dgvSensor("Warning", GasNo).Value) OrElse Values >= dgvSensor("Warning", GasNo).Value Then
                    CheckAutoCalRange = True
                Else
                    CheckAutoCalRange = False
                End If
            End If
        Catch ex As Exception
            Debug.Print("CheckAutoCalRange err")
        End Try

    End Function

    ''' <summary>
    ''' Recolours every sensor row after edits. Rows whose first cell reads "---(---)" are skipped.
    ''' An exception stops the loop, so later rows keep their old colours.
    ''' </summary>
    Private Sub AlarmCheck()
        Dim i, RowCnt As Integer
        Dim IsModify As Boolean = False
        RowCnt = dgvSensor.Rows.Count
        Try
            For i = 0 To RowCnt - 1
                If dgvSensor.Rows(i).Cells(0).Value <> "---(---)" Then
                    ' Cells 1 and 2 painted in the row-header colour are locked, and this branch
                    ' never repaints them.
                    If dgvSensor.Rows(i).Cells(1).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor And dgvSensor.Rows(i).Cells(2).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        If Not CheckWarnAlarm(i) Then
                            dgvSensor.Rows(i).Cells(1).Style.BackColor = Color.Red
                            dgvSensor.Rows(i).Cells(2).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(i).Cells(1).Style.BackColor = Color.White
                            dgvSensor.Rows(i).Cells(2).Style.BackColor = Color.White
                        End If
                    End If
                    ' Only rows 0 to 6 get the auto-cal check. Its result is shown on cell 5.
                    If i <= 6 Then
                        If Not CheckAutoCalRange(i, dgvSensor("AUTO_CAL", i).Value) Then
                            dgvSensor.Rows(i).Cells(5).Style.BackColor = Color.Red

                        Else
                            dgvSensor.Rows(i).Cells(5).Style.BackColor = Color.White
                        End If
                    End If
                End If
            Next i

        Catch ex As Exception
            Debug.Print(" AlarmCheck err ")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the Warning and Alarm limits are ordered correctly, or when either one is
    ''' not numeric. If an exception is thrown, the result is the default, False, and AlarmCheck
    ''' then paints the row red.
    ''' </summary>
    Private Overloads Function CheckWarnAlarm(ByVal GasNo As Integer) As Boolean
        Try
            If IsNumeric(dgvSensor("Warning", GasNo).Value) And IsNumeric(dgvSensor("Alarm", GasNo).Value) Then
                ' The normal rule is Warning <= Alarm, so Warning 25 with Alarm 50 is valid. The
                ' rule flips only for an oxygen row in L_LL mode other than row 9. There Warning
                ' must be >= Alarm, so Warning 19.5 with Alarm 18 is valid.
                If dgvSensor("SENSOR_TYPE", GasNo).Value <> SensorTypeEnum.enumSensorOXY Or Not rdoL_LL.Checked Or GasNo = 9 Then
                    If CSng(dgvSensor("Warning", GasNo).Value) > CSng(dgvSensor("Alarm", GasNo).Value) Then Return False Else Return True
                Else
                    If CSng(dgvSensor("Warning", GasNo).Value) >= CSng(dgvSensor("Alarm", GasNo).Value) Then Return True Else Return False
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Debug.Print(" CheckWarnAlarm err ")
        End Try

    End Function

    Private Sub dgvChannel_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvChannel.CellBeginEdit
        Dim RowNo As Integer
        Dim CheckCounts As Integer = 0
        Dim i As Integer
        Dim ColNo As Integer
        Dim j As Integer

        ' Cells in the row-header colour are locked and cannot be edited.
        If dgvChannel.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvChannel.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        Else

            ' The cell is about to become checked, so the same column is cleared in rows 0 to 6.
            ' This leaves at most one checked row per column.
            If dgvChannel.Item(e.ColumnIndex, e.RowIndex).Value = False Then
                For i = 0 To 6
                    If i <> e.RowIndex Then dgvChannel.Item(e.ColumnIndex, i).Value = False
                Next
            Else
                ' The cell is about to be unchecked. Ticks are counted over rows 0 to 6 and
                ' columns 1 to 6. If this cell is the only tick, the edit is cancelled, so the
                ' last selection cannot be removed.
                For i = 0 To 6
                    For j = 1 To 6
                        If dgvChannel.Item(j, i).Value = True Then
                            RowNo = i
                            ColNo = j
                            CheckCounts = CheckCounts + 1
                        End If
                    Next
                Next
                If CheckCounts = 1 Then ' check Change cell true 
                    If ColNo = e.ColumnIndex And RowNo = e.RowIndex Then
                        e.Cancel = True
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgvChannel_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvChannel.CellEndEdit
        ' Marks the form as changed so that later code knows the settings differ from what was
        ' loaded.
        m_IsModify = True
    End Sub


    Private Sub dgvChannelOther_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvChannelOther.CellBeginEdit
        ' Locked cells follow the same header-colour rule as dgvChannel.
        If dgvChannelOther.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvChannelOther.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Ticking or unticking column 1 in rows 1 to 3 rewrites the whole preset of the matching
    ''' dgvSensor row. The full-scale and auto-cal values are passed with a second argument equal to
    ''' the POINT value written to that row. AlarmCheck is not called here.
    ''' </summary>
    Private Sub dgvChannelOther_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvChannelOther.CellEndEdit
        m_IsModify = True

        If e.ColumnIndex = 1 Then
            Select Case e.RowIndex
                Case 1
                    If dgvChannelOther.Item(e.ColumnIndex, e.RowIndex).Value = True Then
                        ' Ticking row 1 also sets factory row 10 to "Off", so
                        ' CheckFactoryValue(10) then returns 0.
                        dgvFactory.Item(1, 10).Value = "Off"
                        dgvSensor("SensorFullName", 1).Value = dgvSensor("GASNAME", 1).Value & "(" & g_ClsOther.GasValueAtFormat(100, 0) & "vol%)"
                        dgvSensor("Warning", 1).Value = g_ClsOther.GasValueAtFormat(19, 0)
                        dgvSensor("Alarm", 1).Value = g_ClsOther.GasValueAtFormat(23, 0)
                        dgvSensor("AUTO_CAL", 1).Value = g_ClsOther.GasValueAtFormat(12, 0)
                        dgvSensor("FULL_SCALE", 1).Value = 100
                        dgvSensor("POINT", 1).Value = 0
                        dgvSensor("DIGIT", 1).Value = 1
                    Else
                        dgvSensor("SensorFullName", 1).Value = dgvSensor("GASNAME", 1).Value & "(" & g_ClsOther.GasValueAtFormat(40, 1) & "vol%)"
                        dgvSensor("Warning", 1).Value = g_ClsOther.GasValueAtFormat(19.5, 1)
                        dgvSensor("Alarm", 1).Value = g_ClsOther.GasValueAtFormat(23.5, 1)
                        dgvSensor("AUTO_CAL", 1).Value = g_ClsOther.GasValueAtFormat(12, 1)
                        dgvSensor("FULL_SCALE", 1).Value = 40
                        dgvSensor("POINT", 1).Value = 1
                        dgvSensor("DIGIT", 1).Value = 0.1

                    End If
                Case 2
                    If dgvChannelOther.Item(e.ColumnIndex, e.RowIndex).Value = True Then
                        dgvSensor("SensorFullName", 2).Value = dgvSensor("GASNAME", 2).Value & "(" & g_ClsOther.GasValueAtFormat(1000, 0) & "ppm)"
                        ' When row 2 is ticked, the Warning, Alarm, STEL and TWA columns are
                        ' filled from enumGasEventNODATA and not from numbers.
                        dgvSensor("Warning", 2).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1)
                        dgvSensor("Alarm", 2).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1)
                        dgvSensor("STEL", 2).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1)
                        dgvSensor("TWA", 2).Value = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, 1)
                        dgvSensor("AUTO_CAL", 2).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor("FULL_SCALE", 2).Value = 1000
                        dgvSensor("POINT", 2).Value = 0
                        dgvSensor("DIGIT", 2).Value = 5

                    Else
                        dgvSensor("SensorFullName", 2).Value = dgvSensor("GASNAME", 2).Value & "(" & g_ClsOther.GasValueAtFormat(100, 1) & "ppm)"
                        dgvSensor("Warning", 2).Value = g_ClsOther.GasValueAtFormat(5, 1)
                        dgvSensor("Alarm", 2).Value = g_ClsOther.GasValueAtFormat(30, 1)
                        dgvSensor("STEL", 2).Value = g_ClsOther.GasValueAtFormat(5, 1)
                        dgvSensor("TWA", 2).Value = g_ClsOther.GasValueAtFormat(1, 1)
                        dgvSensor("AUTO_CAL", 2).Value = g_ClsOther.GasValueAtFormat(25, 1)
                        dgvSensor("FULL_SCALE", 2).Value = 100
                        dgvSensor("POINT", 2).Value = 1
                        dgvSensor("DIGIT", 2).Value = 0.1
                    End If
                Case 3
                    If dgvChannelOther.Item(e.ColumnIndex, e.RowIndex).Value = True Then
                        dgvSensor("SensorFullName", 3).Value = dgvSensor("GASNAME", 3).Value & "(" & g_ClsOther.GasValueAtFormat(1000, 0) & "ppm)"
                        dgvSensor("Warning", 3).Value = g_ClsOther.GasValueAtFormat(24, 0)
                        dgvSensor("Alarm", 3).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor("STEL", 3).Value = g_ClsOther.GasValueAtFormat(200, 0)
                        dgvSensor("TWA", 3).Value = g_ClsOther.GasValueAtFormat(24, 0)
                        dgvSensor("AUTO_CAL", 3).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor("FULL_SCALE", 3).Value = 1000
                        dgvSensor("POINT", 3).Value = 0
                        dgvSensor("DIGIT", 3).Value = 2

                    Else
                        dgvSensor("SensorFullName", 3).Value = dgvSensor("GASNAME", 3).Value & "(" & g_ClsOther.GasValueAtFormat(500, 0) & "ppm)"
                        dgvSensor("Warning", 3).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor("Alarm", 3).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor("STEL", 3).Value = g_ClsOther.GasValueAtFormat(200, 0)
                        dgvSensor("TWA", 3).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor("AUTO_CAL", 3).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor("FULL_SCALE", 3).Value = 500
                        dgvSensor("POINT", 3).Value = 0
                        dgvSensor("DIGIT", 3).Value = 1
                    End If
            End Select
        End If

    End Sub


    'dgvChannelOther -----  EditingControlShowing

    Private Sub dgvChannelOther_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvChannelOther.EditingControlShowing
        ' Saves the cell's value before editing starts, in m_dgvChannelOtherOrgStr.
        If Not e.Control Is Nothing Then
            Dim c As Short = CShort(dgvChannelOther.CurrentCellAddress.X)
            Dim r As Short = CShort(dgvChannelOther.CurrentCellAddress.Y)
            m_dgvChannelOtherOrgStr = dgvChannelOther.Item(c, r).Value


            ' CType throws if the editing control is not a TextBox, so the editable cells in this
            ' grid must be text cells.
            Dim txt As TextBox = CType(e.Control, TextBox)

            ' DataGridView reuses its editing control. Removing the handler first stops it from
            ' being attached again on every edit, which would make the check run, and show its
            ' message, several times.
            RemoveHandler txt.Validating, AddressOf Me.dgvChannelOther_Validating
            AddHandler txt.Validating, AddressOf Me.dgvChannelOther_Validating
        End If
    End Sub

    ''' <summary>
    ''' Keeps the editor open until the text passes two checks. First, IsAlphaNumeric must accept it
    ''' with argument 4. Second, it must be a number equal to 0, 1, 2 or 3.
    ''' </summary>
    Private Sub dgvChannelOther_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim Message As String

        If Not g_ClsOther.IsAlphaNumeric(sender.Text, 4) Then
            Message = g_ClsAppMessage.GetMessage("Message073")

            MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True

        ElseIf Not IsNumeric(sender.Text) OrElse (CDbl(sender.Text) <> 0 And CDbl(sender.Text) <> 1 And CDbl(sender.Text) <> 2 And CDbl(sender.Text) <> 3) Then
            Message = g_ClsAppMessage.GetMessage("Message631")

            MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
    End Sub

End Class
