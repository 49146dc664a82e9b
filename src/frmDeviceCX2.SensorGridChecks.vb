' Validates and fills the sensor grid, where each row is a gas channel and columns 1 to 5 hold the
' values that CheckMaxMin labels warning, alarm, full scale and drift, plus the auto-cal value. It
' also reads setting values from the form's controls by row index. When a cell editor opens,
' dgvSensor_EditingControlShowing saves the cell text and attaches dgvSensor_Validating, which
' range-checks, formats or restores the entry; CellEndEdit then runs AlarmCheck to recolor cells.
' Column 0 is chosen through the floating cmbSensor, which is placed by CurrentCellChanged and
' committed in cmbSensor_Leave. Shared state: m_DoNotExec suppresses validation while code writes
' cells, m_IsModify flags unsaved changes, and cells with the row header background are locked.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.ComponentModel

Partial Public Class frmDeviceCX2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Member values are row indices that CheckSetupValue matches: enumLcdBackLight is 0 and
    ''' enumUseUserPassword follows as 1.
    ''' </summary>
    Private Enum SetupEnums                'Wir2
        enumLcdBackLight = 0               'bNCg
        enumUseUserPassword                'ݒ{^pX[hg[
    End Enum

    ''' <summary>
    ''' Implicitly numbered from 0, so enumAlarmPattern is 1 and enumAlarm2ndPattern is 2;
    ''' CheckFactoryValue has no case for enumHcPattern, so that row logs and returns -1.
    ''' </summary>
    Private Enum FactoryEnums              'Wir3
        enumHcPattern 'ddvp^[
        enumAlarmPattern  '^[p^[
        enumAlarm2ndPattern  't@NgŤ^[(AlarmLatching2)
    End Enum

    ''' <summary>
    ''' Numbered 0 to 7 in declaration order; CheckOtherValue handles six of them, while enumSpecNo
    ''' and enumDummySerial fall to its logging default of -1.
    ''' </summary>
    Private Enum OtherEnums              'Wir4
        enumSpecNo   '«Kxe[u
        enumDummySerial      '_~[VAԍ  ¶Ώۂŝp
        enumOXYPattern       '_2nd_alarm_pattern   '2ndAlarm^[p^[
        enumSpecType          'Da̎敪
        enumColdDistricts    '^میSnǗ{(EU/UK/CA@d)L>ExiII/GH2AGD)
        enumDispWarmupTime    'dźN풓ԕ\ Iv
        enumWarmupTime        '#26:WARMING_UP_TIME||TM:Ή^CPz
        enumVibration         '#27:VIBRATION_TYPE^i©Ύw
    End Enum

    'i©Ύw
    Private Sub dgvSensor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Runs as the Validating handler of the grid's editing text box, so sender is that text
        ' box and its text is the uncommitted entry. Setting e.Cancel keeps focus in the editor,
        ' and in either outcome the cell is written at the end, with the formatted text or with
        ' the saved original.
        Dim ColNo As Short
        Dim RowNo As Short
        Dim GasValue As Single      'KX̒v̒l
        Dim str As String           'ʃKXf[^
        Dim ret As Boolean
        Dim newdat As Short

        ' m_DoNotExec is true while code itself writes grid cells, so those writes are not
        ' validated as user input.
        If m_DoNotExec = True Then Exit Sub

        ColNo = Me.dgvSensor.CurrentCellAddress.X
        RowNo = Me.dgvSensor.CurrentCellAddress.Y

        '½̊Gȧ
        If dgvSensor(0, RowNo).Value = "---(---)" Then
            ' An unused channel row, whose column 0 holds the none entry, accepts no values: the
            ' cell is forced to the blank marker and validation ends without cancelling.
            m_DoNotExec = True
            dgvSensor(ColNo, RowNo).Value = "*****"
            m_DoNotExec = False
            Exit Sub
        End If

        ' Held until the end of the method so the cell writes below do not re-enter this handler.
        m_DoNotExec = True   'Ă΂N΍

        str = sender.text

        If Len(Trim(str)) > 0 Then
            ' Only numeric text is range checked; other text is accepted only as the blank marker.
            If IsNumeric(str) Then
                '͒l
                Select Case ColNo
                    'x ob
                    Case 1
                        ' Two-step test: the raw entry must lie between 0 and the row's
                        ' FULL_SCALE, then the value CreateDenstSend returns for the row's DIGIT
                        ' must pass CheckMaxMin, after which the text is reformatted with the
                        ' row's POINT decimals. Example: on a CO row with FULL_SCALE 500, an entry
                        ' of 600 fails the first test and cancels.
                        ret = CSng(str) >= 0 And CSng(str) <= dgvSensor("FULL_SCALE", RowNo).Value
                        If ret = True Then
                            GasValue = g_ClsOther.CreateDenstSend(CSng(str), dgvSensor("DIGIT", RowNo).Value)
                            If CheckMaxMin(RowNo, GasValue, ColNo) = False Then    'l̃`FbNimvjۃ`FbN
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat(GasValue, dgvSensor("POINT", RowNo).Value)
                            End If
                        Else
                            e.Cancel = True
                        End If
                        '[j ob
                    Case 2   'Red
                        ' The alarm column uses the same two-step test as the warning column.
                        ret = CSng(str) >= 0 And CSng(str) <= dgvSensor("FULL_SCALE", RowNo).Value
                        If ret = True Then
                            GasValue = g_ClsOther.CreateDenstSend(CSng(str), dgvSensor("DIGIT", RowNo).Value)
                            If CheckMaxMin(RowNo, GasValue, ColNo) = False Then    'l̃`FbNimvjۃ`FbN
                                e.Cancel = True
                            Else
                                sender.text = g_ClsOther.GasValueAtFormat(GasValue, dgvSensor("POINT", RowNo).Value)
                            End If
                        Else
                            e.Cancel = True
                        End If
                        'fBXvC^̒l(Full Scale)  'D
                    Case 3
                        ' There is no FULL_SCALE bound here; only CheckMaxMin limits the value,
                        ' and for row 1 it accepts nothing in this column, so any number there
                        ' cancels.
                        GasValue = g_ClsOther.CreateDenstSend(CSng(str), dgvSensor("DIGIT", RowNo).Value)
                        If CheckMaxMin(RowNo, GasValue, ColNo) = False Then    'l̃`FbNimvjۃ`FbN
                            e.Cancel = True
                        Else
                            sender.text = g_ClsOther.GasValueAtFormat(GasValue, dgvSensor("POINT", RowNo).Value)
                        End If
                        '[k ob
                    Case 4
                        ' Checked the same way as the previous column; CheckMaxMin also rejects
                        ' every value here for row 1.
                        GasValue = g_ClsOther.CreateDenstSend(CSng(str), dgvSensor("DIGIT", RowNo).Value)
                        If CheckMaxMin(RowNo, GasValue, ColNo) = False Then    'l̃`FbNimvjۃ`FbN
                            e.Cancel = True
                        Else
                            sender.text = g_ClsOther.GasValueAtFormat(GasValue, dgvSensor("POINT", RowNo).Value)
                        End If

                        't̃`FbN(ꍇ͕ύX)
                    Case 5
                        '͂ꂽʓ͈̓`FbN
                        ret = CSng(str) >= 0 And CSng(str) <= dgvSensor("FULL_SCALE", RowNo).Value
                        ' After the 0 to FULL_SCALE test, CheckAutoCalRange compares the raw
                        ' entry, not the converted value, against the row's warning level or its
                        ' fallback; CheckMaxMin is not used for this column.
                        If ret = True Then
                            '͈͓`FbN
                            ret = CheckAutoCalRange(RowNo, CSng(str))
                            If ret = True Then
                                GasValue = g_ClsOther.CreateDenstSend(CSng(str), dgvSensor("DIGIT", RowNo).Value)
                                sender.text = g_ClsOther.GasValueAtFormat(GasValue, dgvSensor("POINT", RowNo).Value)
                            Else
                                e.Cancel = True
                            End If
                        Else
                            e.Cancel = True
                        End If

                End Select
            Else
                '" "
                If InStr(str, "*****") <> 0 Then
                    ' Any text containing the blank marker is normalised to exactly that marker;
                    ' other non-numeric text cancels.
                    sender.text = "*****"
                Else
                    e.Cancel = True
                End If
            End If
        Else
            ' Empty or all-space input clears the value to the blank marker instead of being
            ' rejected.
            sender.text = "*****"
        End If

        ' Commits the text to the cell explicitly; on cancel the value saved when the editor
        ' opened is put back, so a rejected entry never stays in the cell.
        If e.Cancel = False Then
            '̓Ȃdf[^\ǉ
            dgvSensor(ColNo, RowNo).Value = sender.text
            m_IsModify = True
        Else
            dgvSensor(ColNo, RowNo).Value = m_dgvSensorOrgStr
        End If

        m_DoNotExec = False

    End Sub

    ''' <summary>
    ''' Cells painted with the row header background color are treated as locked throughout this
    ''' form: editing is refused here, the sensor combo stays hidden over them, and AlarmCheck
    ''' leaves their warning and alarm colors alone.
    ''' </summary>
    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit

        'ςŐꍇ͕vGfBbgɂȂ
        If dgvSensor(e.ColumnIndex, e.RowIndex).Style.BackColor = Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
        End If


    End Sub

    ''' <summary>
    ''' Runs after every edit ends, so colors are refreshed for the whole grid and the form is
    ''' flagged modified even if the value did not change.
    ''' </summary>
    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit

        AlarmCheck()
        m_IsModify = True

    End Sub
    ''' <summary>
    ''' Column 0 is edited through cmbSensor instead of the grid's own editor. When a column 0 cell
    ''' becomes current, the combo is placed over it, filled with that row's choices, and its cell
    ''' is remembered in mCol and mRow for cmbSensor_Leave; moving to another column hides it.
    ''' </summary>
    Private Sub dgvSensor_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSensor.CurrentCellChanged

        If sender.CurrentCell IsNot Nothing AndAlso sender.CurrentCell.ColumnIndex = 0 Then
            mCol = dgvSensor.CurrentCell.ColumnIndex
            mRow = dgvSensor.CurrentCell.RowIndex

            Dim rect As Rectangle
            rect = dgvSensor.GetCellDisplayRectangle(mCol, mRow, True)

            With cmbSensor
                .Visible = False
                .Width = rect.Width
                .Height = rect.Height
                ' The offsets add the grid's own position, so the combo lines up only if it shares
                ' the grid's parent container.
                .Left = sender.left + rect.Left
                .Top = sender.top + rect.Top
                .Items.Clear()
                ' Only rows 0 and 1 get choices; other rows leave the list empty.
                Select Case mRow
                    Case 0 'g
                        .Items.Add("---(---)")
                        .Items.Add("CO(500ppm)")
                        .Items.Add("CO(1500ppm)")
                    Case 1 'OXY
                        .Items.Add("---(---)")
                        .Items.Add("OXY(40.0vol%)")
                End Select
                .ResetText()
                .Text = sender.CurrentCell.Value
                .BringToFront()
                ' A locked row keeps the combo hidden, although it has still been moved and
                ' refilled.
                If dgvSensor.Rows(mRow).Cells(0).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                    .Visible = True
                End If
            End With
        Else
            If cmbSensor.Visible = True Then
                cmbSensor.Visible = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' The grid reuses its editing control between cells, so the handler is removed before it is
    ''' added to keep exactly one subscription. The cell's current value is saved first so
    ''' dgvSensor_Validating can restore it on cancel.
    ''' </summary>
    Private Sub dgvSensor_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing

        If Not e.Control Is Nothing Then
            Dim w_RowNo As Short
            Dim w_ColNo As Short

            w_ColNo = Me.dgvSensor.CurrentCellAddress.X
            w_RowNo = Me.dgvSensor.CurrentCellAddress.Y

            m_dgvSensorOrgStr = dgvSensor(w_ColNo, w_RowNo).Value

            ' DirectCast requires the editor to be a TextBox; any other editing control type
            ' raises an exception here.
            Dim tb As TextBox = DirectCast(e.Control, TextBox)

            RemoveHandler tb.Validating, AddressOf dgvSensor_Validating
            AddHandler tb.Validating, AddressOf dgvSensor_Validating
        End If

    End Sub

    ''' <summary>
    ''' Returns the value a setup row should hold, read from its control: the password check box as
    ''' 1 or 0, or the backlight spinner value. Any other row is logged and gives -1.
    ''' </summary>
    Private Function CheckSetupValue(ByVal Row As Integer) As Integer
        Select Case Row
            Case SetupEnums.enumUseUserPassword
                Return IIf(chkEnablePasswd.Checked, 1, 0)
            Case SetupEnums.enumLcdBackLight
                Return nudBacklight.Value

            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckSetupValue not found " & Row)
                Return -1
        End Select

    End Function

    ''' <summary>
    ''' Reads the latching check boxes as 1 or 0 for the two alarm pattern rows; any other row,
    ''' enumHcPattern included, is logged and gives -1.
    ''' </summary>
    Private Function CheckFactoryValue(ByVal Row As Integer) As Integer

        Select Case Row
            Case FactoryEnums.enumAlarmPattern
                Return IIf(chkAlarmLatching.Checked, 1, 0)
            Case FactoryEnums.enumAlarm2ndPattern
                Return IIf(chkAlarmLatching2nd.Checked, 1, 0)

            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckFactoryValue not found " & Row)
                Return -1
        End Select

    End Function

    ''' <summary>
    ''' Maps each handled row to its control: H mode gives 1 and LowLow gives 0 for the OXY pattern,
    ''' combo rows give their SelectedIndex (-1 with no selection), and the warm-up spinner gives
    ''' its value.
    ''' </summary>
    Private Function CheckOtherValue(ByVal Row As Integer) As Integer

        Select Case Row
            Case OtherEnums.enumOXYPattern
                ' With neither radio checked this case returns nothing, so the function yields the
                ' Integer default 0.
                If rdoL_H.Checked = True Then
                    Return 1
                ElseIf rdoL_LL.Checked = True Then
                    Return 0
                End If
            Case OtherEnums.enumSpecType
                Return cmbDestination.SelectedIndex
            Case OtherEnums.enumWarmupTime
                Return nudWarmTime.Value
            Case OtherEnums.enumVibration
                Return cmbVibration.SelectedIndex
            Case OtherEnums.enumColdDistricts
                ' The polarity is the reverse of the display option below: checked gives 0,
                ' unchecked gives 1.
                If chkColdDistricts.Checked = True Then
                    Return 0    ' chkON
                Else
                    Return 1
                End If

            Case OtherEnums.enumDispWarmupTime
                If chkDispWarmingupTime.Checked = True Then
                    Return 1    '\ON
                Else
                    Return 0
                End If
            Case Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "CheckOtherValue not found " & Row)
                Return -1
        End Select

    End Function
    ''' <summary>
    ''' Validates an auto-cal value for row GasNo against that row's warning level. An OXY row needs
    ''' the value at most the warning, other sensors at least the warning, and without a numeric
    ''' warning the fallback wLval is used. Negative values skip every check and return True.
    ''' Example: a CO row with warning 25 accepts 50 and rejects 20, and an OXY row with warning
    ''' 19.5 accepts 12.
    ''' </summary>
    Private Function CheckAutoCalRange(ByVal GasNo As Integer, ByVal Values As Single) As Boolean

        Dim wLval As Single
        Dim Ret As Boolean = True

        If Values >= 0 Then
            ' Row 1 matches the first case and gets 19.5, so the 0 To 1 range only gives 25 to row
            ' 0; rows above 1 keep wLval at 0.
            Select Case GasNo
                Case 1
                    wLval = 19.5
                Case 0 To 1
                    wLval = 25
            End Select

            Try
                If dgvSensor("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then 'OXY
                    'x̒lݒ蕟Ă΂̒l
                    If IsNumeric(dgvSensor("Warning", GasNo).Value) Then
                        'l
                        If Values <= dgvSensor("Warning", GasNo).Value Then
                            Ret = True
                        Else        '͈͊O
                            Ret = False
                        End If
                    Else    '̒l͂Ȃꍇ
                        '͒l`FbNi´l19.5%j
                        If Values <= wLval Then
                            Ret = True
                        Else        '͈͊O
                            Ret = False
                        End If
                    End If
                Else    'ăKX̏
                    'x̒lݒ蕟Ă΂̒l
                    If IsNumeric(dgvSensor("Warning", GasNo).Value) Then
                        'l
                        If Values >= dgvSensor("Warning", GasNo).Value Then
                            Ret = True
                        Else        '͈͊O
                            Ret = False
                        End If
                    Else    '̒l͂Ȃꍇ
                        '͒l`FbNi´l25ppmj
                        If Values >= wLval Then
                            Ret = True
                        Else        '͈͊O
                            Ret = False
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The error only goes to debug output, and Ret keeps its initial True.
                Debug.Print("CheckAutoCalRange err")
            End Try
        End If

        Return Ret

    End Function


    ''' <summary>
    ''' Recolors rows 0 to 8, skipping unused rows. Warning and alarm cells turn red when
    ''' CheckWarnAlarm fails and white otherwise, unless either of them is locked. Rows 0 to 6 also
    ''' have their auto-cal cell recolored by CheckAutoCalRange when it holds a number. One
    ''' exception, such as a row index past the grid's row count, ends the pass for all remaining
    ''' rows.
    ''' </summary>
    Private Sub AlarmCheck()
        Dim r As Integer
        Dim mOverFlg As Boolean = False

        Try
            For r = 0 To 8   'IXW()
                If dgvSensor.Rows(r).Cells(0).Value <> "---(---)" Then
                    If dgvSensor.Rows(r).Cells(1).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor And dgvSensor.Rows(r).Cells(2).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        If CheckWarnAlarm(r) = False Then
                            dgvSensor.Rows(r).Cells(1).Style.BackColor = Color.Red
                            dgvSensor.Rows(r).Cells(2).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(r).Cells(1).Style.BackColor = Color.White
                            dgvSensor.Rows(r).Cells(2).Style.BackColor = Color.White
                        End If
                    End If
                    If r <= 6 AndAlso IsNumeric(dgvSensor("AUTO_CAL", r).Value) Then   't`FbN
                        ' A blank auto-cal cell ("*****") is skipped, since CSng of it would throw.
                        If CheckAutoCalRange(r, CSng(dgvSensor("AUTO_CAL", r).Value)) = False Then
                            dgvSensor.Rows(r).Cells(5).Style.BackColor = Color.Red
                        Else
                            dgvSensor.Rows(r).Cells(5).Style.BackColor = Color.White
                        End If
                    End If
                End If
            Next r
        Catch ex As Exception
            Debug.Print(" AlarmCheck err ")
        End Try

    End Sub
    ''' <summary>
    ''' True when the warning and alarm values are ordered correctly for the row's mode: non-OXY
    ''' rows, and OXY in H mode, need warning at most alarm, while OXY in LowLow mode needs warning
    ''' at least alarm. Example: OXY with 19.5 and 18 passes in LowLow and fails in H. If either
    ''' value is not numeric the pair passes; an exception returns False.
    ''' </summary>
    Private Function CheckWarnAlarm(ByVal GasNo As Integer) As Boolean

        Dim ret As Boolean

        Try
            If IsNumeric(dgvSensor("Warning", GasNo).Value) And IsNumeric(dgvSensor("Alarm", GasNo).Value) Then
                ' The LowLow radio applies to any row whose SENSOR_TYPE is OXY, not only to row 1.
                If dgvSensor("SENSOR_TYPE", GasNo).Value <> SensorTypeEnum.enumSensorOXY Or rdoL_LL.Checked = False Then   'AlarmOverOK
                    If CSng(dgvSensor("Warning", GasNo).Value) > CSng(dgvSensor("Alarm", GasNo).Value) Then
                        ret = False '수`FbN
                    Else
                        ret = True
                    End If
                Else    'AlarmUnderOK
                    If CSng(dgvSensor("Warning", GasNo).Value) >= CSng(dgvSensor("Alarm", GasNo).Value) Then
                        ret = True '수`FbN
                    Else
                        ret = False
                    End If
                End If
            Else    '͂Ă΁´l͉̏ʓ`FbNɔC
                ret = True  'l͂ĂȂ͔̂CɃ`FbN
            End If
        Catch ex As Exception
            Debug.Print(" CheckWarnAlarm err ")
        End Try


        Return ret
    End Function

    ''' <summary>
    ''' Snaps values to neighbours: 35 to 30, 40 and 50 to 45, 55 and 80 to 60, and 70 to 90. The
    ''' snapped values match no case, so if the assignment raises this handler again, they stay as
    ''' set. Every change marks the form modified.
    ''' </summary>
    Private Sub nudBumpTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Select Case CInt(sender.Value)
            Case 40, 50
                sender.Value = 45
            Case 55, 80
                sender.Value = 60
            Case 70
                sender.Value = 90
            Case 35
                sender.Value = 30
        End Select

        m_IsModify = True

    End Sub

    '****************************************************************
    'ݒ͈̓`FbN
    ' ֐ : check_MAX_MIN
    ' Œl  : ^Ftrue 
    ' p^[: GasNo %   Å
    ' PIC1C
    '****************************************************************
    Private Function CheckMaxMin(ByVal Gas As Integer, ByVal dat As Single, ByVal Typ As Integer) As Boolean

        ' Range check for the converted value entered in column Typ of channel row Gas. The result
        ' starts False, so any row other than 0 and 1, and any column without a case, is rejected.
        Dim ret As Boolean

        'Typ..ʐݒ
        '1:      Warning
        '2:      Alarm
        '3:      Fullscale
        '4:Drift1
        '5:Drift2

        ret = False

        ' Row 0 accepts 0 to 200 in columns 1 to 4; its column 5 has no case and is rejected.
        Select Case Gas
            Case 0
                Select Case Typ
                    Case 1  'Warning
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                    Case 2  'Alarm
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                    Case 3  'Fullscale
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                    Case 4  'Drift1
                        If dat >= 0 And dat <= 200 Then
                            ret = True
                        End If
                End Select
            Case 1
                ' Row 1 accepts only warning and alarm: 18 to 25 in H mode and 18 to 20.9 in
                ' LowLow mode. For example, an alarm of 23.5 passes in H but fails in LowLow.
                If rdoL_H.Checked = True Then        'H(Alarm)
                    Select Case Typ
                        Case 1  'Warning
                            If dat >= 18 And dat <= 25 Then
                                ret = True
                            End If
                        Case 2  'Alarm
                            If dat >= 18 And dat <= 25 Then
                                ret = True
                            End If
                    End Select
                Else                                'L(LowLow)
                    Select Case Typ
                        Case 1  'Warning
                            If dat >= 18 And dat <= 20.9 Then
                                ret = True
                            End If
                        Case 2  'Alarm
                            If dat >= 18 And dat <= 20.9 Then
                                ret = True
                            End If
                    End Select
                End If
        End Select
        Return ret

    End Function

    ''' <summary>
    ''' Commits the combo text to the cell it was placed over when the combo loses focus, but only
    ''' if the text differs. The none entry blanks columns 1 to 5; a gas choice rewrites the row's
    ''' attribute columns and default values, overwriting the user's entries. The combo is hidden in
    ''' every case.
    ''' </summary>
    Private Sub cmbSensor_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSensor.Leave
        Dim col As Integer

        If dgvSensor.Item(mCol, mRow).Value <> cmbSensor.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbSensor.Text
            If cmbSensor.Text = "---(---)" Then '0
                m_DoNotExec = True  'Ă΂N΍Ăяo^C^CO
                ' The guard keeps these writes from being validated as user edits.
                For col = 1 To 5
                    dgvSensor.Item(col, mRow).Value = "*****"
                Next col
                m_DoNotExec = False 'Ă΂N΍Ăяo^C^CO
            Else
                Select Case mRow
                    Case 0  'g
                        ' CO defaults are warning 25, alarm 50, column 3 200, drift 25 and
                        ' auto-cal 50, all with 0 decimals; only FULL_SCALE differs between the
                        ' two ranges, 500 or 1500.
                        dgvSensor.Item("GASNAME", mRow).Value = "CO "
                        If cmbSensor.Text = "CO(500ppm)" Then
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 500
                        Else
                            dgvSensor.Item("FULL_SCALE", mRow).Value = 1500
                        End If
                        dgvSensor.Item("UNIT", mRow).Value = 2      'ppm
                        dgvSensor.Item("DIGIT", mRow).Value = 1     '0.1
                        dgvSensor.Item("POINT", mRow).Value = 0
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorTOX
                        dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                        dgvSensor(3, mRow).Value = g_ClsOther.GasValueAtFormat(200, 0)
                        dgvSensor(4, mRow).Value = g_ClsOther.GasValueAtFormat(25, 0)
                        dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(50, 0)
                    Case 1  'OXY
                        dgvSensor.Item("GASNAME", mRow).Value = "OXY"
                        dgvSensor.Item("UNIT", mRow).Value = 0      '%
                        ' The OXY defaults follow the alarm mode: 19.5 and 23.5 in H mode, 19.5
                        ' and 18.0 in LowLow mode. The full scale and drift columns are blanked.
                        dgvSensor.Item("FULL_SCALE", mRow).Value = 40.0
                        dgvSensor.Item("DIGIT", mRow).Value = 0.1   '0.1
                        dgvSensor.Item("POINT", mRow).Value = 1
                        dgvSensor.Item("SENSOR_TYPE", mRow).Value = SensorTypeEnum.enumSensorOXY
                        dgvSensor(1, mRow).Value = g_ClsOther.GasValueAtFormat(19.5, 1)
                        dgvSensor(2, mRow).Value = g_ClsOther.GasValueAtFormat(IIf(rdoL_LL.Checked, 18, 23.5), 1)
                        dgvSensor(3, mRow).Value = "*****"
                        dgvSensor(4, mRow).Value = "*****"
                        ' The auto-cal default of 12 is at most the 19.5 warning, so
                        ' CheckAutoCalRange accepts it for an OXY row.
                        dgvSensor(5, mRow).Value = g_ClsOther.GasValueAtFormat(12, 1)
                End Select

            End If
        End If

        ' Cell colors are not recalculated here; that happens at the next AlarmCheck after a cell
        ' edit.
        cmbSensor.Visible = False

    End Sub

    '****************************************************************
    'OXYʂH/L؂ւ
    ' p^[: 
    ' PIC1C
    '****************************************************************
    Private Sub rdoOXYCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoL_H.CheckedChanged, rdoL_LL.CheckedChanged
        ' Raised by both radios, so one switch fires it twice, once for the unchecked radio and
        ' once for the checked one, and both passes write the same values. The warning stays at
        ' 19.5 and only the alarm changes, to 23.5 in H mode or 18 in LowLow. Values are formatted
        ' with the row's POINT decimals, and cell colors are not recomputed here.
        Dim wRow As Integer

        wRow = 1        'OXY
        ' Ignored until form loading is done, so setting the radios during loading does not
        ' overwrite the grid's values.
        If m_DoneFormLoad = False Then
            Exit Sub    'ʕʐݒ`FbkN͔Ascɂ/HύXł镪Ȃ
        End If
        ' An unused OXY row keeps its blank markers.
        If dgvSensor("SensorFullName", wRow).Value = "---(---)" Then
            '̒l͎gpĂȂ̂ύXɏ
            '͕^[v(H܂LoLo)łl͕ςȂ̂ŏIƏ
            Exit Sub
        End If

        ' The guard keeps the warning and alarm writes below from being validated as user edits.
        m_DoNotExec = True  'Ă΂N΍Ăяo^C^CO
        '^pOXY͕K¨ƌʂH܂LoLoőΉłȂ
        If rdoL_H.Checked = True Then        'H(Alarm)
            '̒l
            dgvSensor("Warning", wRow).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor("POINT", wRow).Value)  'OXY
            'Alarml#39之Ă 
            dgvSensor("Alarm", wRow).Value = g_ClsOther.GasValueAtFormat(23.5, dgvSensor("POINT", wRow).Value)  'OXY
        ElseIf rdoL_LL.Checked = True Then    'L(LowLow)
            '̒l
            dgvSensor("Warning", wRow).Value = g_ClsOther.GasValueAtFormat(19.5, dgvSensor("POINT", wRow).Value)  'OXY
            'Alarml#39 18.0 Ă 
            dgvSensor("Alarm", wRow).Value = g_ClsOther.GasValueAtFormat(18, dgvSensor("POINT", wRow).Value)  'OXY
        End If
        m_DoNotExec = False

    End Sub

    '****************************************************************
    'ʂ̕ύX Lʊm
    ' p^[: 
    ' PIC1C
    '****************************************************************
    Private Sub nud_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudWarmTime.ValueChanged, nudBacklight.ValueChanged

        ' Any change to the warm-up or backlight spinner marks the form modified, including
        ' changes made in code.
        m_IsModify = True

    End Sub

End Class
