' Adds editing behaviour to several grids on this form. FullScaleMatch checks a range-grid row's
' column 4 or 6 text against the value listed for the full-scale value in column 3. In the user
' and station grids, column-1 text edits are filtered key by key, the label shows the count of
' leading spaces while typing, and the finished cell is coloured red or white. Handlers are
' removed and re-added each time an editor appears, because DataGridView reuses its editing
' TextBox across cells. Leaving any of the six grids clears its current cell, except in a few
' columns.
Option Explicit On

#Const DEBUG = 1

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form


#Region "Declare"

#End Region

#Region "Function/Sub ..."

    ''' <summary>
    ''' Index 0 reads dgvHighRange and any other Index reads dgvLowRange. Only Col 4 or 6 can match,
    ''' and a column-3 value not listed below leaves the result False. For example, a high row
    ''' holding 3000 with "2" in column 6 returns True, but "1" returns False.
    ''' </summary>
    Private Function FullScaleMatch(ByVal Index As Integer, ByVal Row As Integer, ByVal Col As Integer) As Boolean
        Dim blnMatch As Boolean = False
        If Index = 0 Then
            Select Case CInt(dgvHighRange(3, Row).Value)
                Case 500
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/10" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "0.2" Then blnMatch = True
                Case 1000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "1" Then blnMatch = True
                Case 1500
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "1" Then blnMatch = True
                Case 2000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "1" Then blnMatch = True
                Case 2500
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "1" Then blnMatch = True
                Case 3000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "2" Then blnMatch = True
                Case 4000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "2" Then blnMatch = True
                Case 5000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "2" Then blnMatch = True
                Case 10000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "10" Then blnMatch = True
                Case 15000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "10" Then blnMatch = True
                Case 20000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "10" Then blnMatch = True
                Case 30000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "20" Then blnMatch = True
                Case 50000
                    If Col = 4 And dgvHighRange(4, Row).Value = "1/1" Then blnMatch = True
                    If Col = 6 And dgvHighRange(6, Row).Value = "20" Then blnMatch = True
            End Select

        Else
            ' The low-range table maps 10–25 to 1/100 and 0.01, 30–50 to 1/100 and 0.02, 100–200
            ' to 1/10 and 0.1, and 300–500 to 1/10 and 0.2.
            Select Case CInt(dgvLowRange(3, Row).Value)
                Case 10
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/100" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.01" Then blnMatch = True
                Case 15
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/100" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.01" Then blnMatch = True
                Case 20
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/100" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.01" Then blnMatch = True
                Case 25
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/100" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.01" Then blnMatch = True
                Case 30
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/100" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.02" Then blnMatch = True
                Case 40
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/100" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.02" Then blnMatch = True
                Case 50
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/100" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.02" Then blnMatch = True
                Case 100
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/10" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.1" Then blnMatch = True
                Case 150
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/10" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.1" Then blnMatch = True
                Case 200
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/10" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.1" Then blnMatch = True
                Case 300
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/10" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.2" Then blnMatch = True
                Case 400
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/10" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.2" Then blnMatch = True
                Case 500
                    If Col = 4 And dgvLowRange(4, Row).Value = "1/10" Then blnMatch = True
                    If Col = 6 And dgvLowRange(6, Row).Value = "0.2" Then blnMatch = True
            End Select

        End If
        Return blnMatch
    End Function

    ''' <summary>
    ''' Only the first 16 characters go to checkE2string, so overlong text is caught by the separate
    ''' length test. For example, 17 characters whose first 16 pass the check still turn the cell
    ''' red.
    ''' </summary>
    Private Sub dgvStationUser_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUser.CellEndEdit, dgvStation.CellEndEdit
        'We only process the stuff here
        Dim sTemp As String = Strings.Left(sender.Item(e.ColumnIndex, e.RowIndex).Value, 16)

        If g_ClsOther.checkE2string(sTemp, True, True) = False Then
                sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Red
            Else
                If Len(sender.Item(e.ColumnIndex, e.RowIndex).Value) > 16 Then
                    sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Red
                Else
                    ' White is restored explicitly, so a cell that was red from an earlier edit is
                    ' reset once its value passes.
                    sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                End If
            End If
    End Sub

    Private Sub dgvStationUser_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvUser.EditingControlShowing, dgvStation.EditingControlShowing
        Dim objTextBox As TextBox

        ' Handlers are stripped from every editor first. Otherwise a TextBox reused for another
        ' column would keep filtering keys, or collect a duplicate handler each time it is shown.
        objTextBox = TryCast(e.Control, TextBox)
        If Not objTextBox Is Nothing Then
            RemoveHandler objTextBox.KeyPress, AddressOf StationUserChrCheck
            RemoveHandler objTextBox.TextChanged, AddressOf lblSpaceCountUpdate
            RemoveHandler objTextBox.LostFocus, AddressOf lblSpaceCountClear
        End If

        ' Only column 1 gets the key filter and the leading-space label.
        If (sender.CurrentCell.ColumnIndex = 1) And (Not e.Control Is Nothing) Then
            objTextBox = e.Control
            AddHandler objTextBox.KeyPress, AddressOf StationUserChrCheck
            AddHandler objTextBox.TextChanged, AddressOf lblSpaceCountUpdate
            AddHandler objTextBox.LostFocus, AddressOf lblSpaceCountClear
        End If
    End Sub

    Private Sub StationUserChrCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'check again just in case
        With g_ClsOther
            If .CheckE2Chr(Asc(e.KeyChar), True, True) = True Then
                ' Once the text already has more than 15 characters, any further accepted key
                ' except backspace (code 8) is refused, which caps typing at 16 to match the
                ' CellEndEdit limit. The test uses the current text length, so typing over a
                ' selection is blocked at that length too.
                If Len(sender.text) > 15 And Not Asc(e.KeyChar) = 8 Then
                    e.KeyChar = ""
                    e.Handled = True
                    Beep()
                End If
            Else
                ' Characters rejected by CheckE2Chr are swallowed and a beep is played.
                e.KeyChar = ""
                e.Handled = True
                Beep()
            End If

        End With
    End Sub

    ''' <summary>
    ''' Runs when the editor loses focus, so the leading-space count is only visible while a
    ''' column-1 cell is being edited.
    ''' </summary>
    Private Sub lblSpaceCountClear(ByVal sender As Object, ByVal e As System.EventArgs)
        lblSpaceCount.Text = ""
    End Sub

    Private Sub lblSpaceCountUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not sender.text = "" Then
            If Not Trim(sender.text) = "" Then
                ' The trimmed text starts at the first non-space character, so its first InStr
                ' position minus one equals the number of leading spaces. For example, with "  AB
                ' ", Trim gives "AB", InStr returns 3, and the label shows 2.
                lblSpaceCount.Text = "(Left space " & (InStr(sender.text, Trim(sender.text)) - 1) & ")"
            Else
                ' Text made only of spaces trims to empty, so the count is the whole length.
                lblSpaceCount.Text = "(Left space " & Len(sender.text) & ")"
            End If
        Else
            lblSpaceCount.Text = "(Left space 0)"
        End If
    End Sub

    Private Sub dgv_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvHighRange.Leave, dgvLowRange.Leave, dgvPredefine.Leave, dgvUserdefine.Leave, dgvUser.Leave, dgvStation.Leave
        Try
            ' In these three cases the method returns early and the current cell is kept: column 7
            ' of dgvUserdefine and column 3 of both range grids.
            If sender.Equals(dgvUserdefine) Then
                If dgvUserdefine.CurrentCell.ColumnIndex = 7 Then
                    Exit Sub
                End If
            ElseIf sender.Equals(dgvLowRange) Then
                If dgvLowRange.CurrentCell.ColumnIndex = 3 Then
                    Exit Sub
                End If
            ElseIf sender.Equals(dgvHighRange) Then
                If dgvHighRange.CurrentCell.ColumnIndex = 3 Then
                    Exit Sub
                End If

            End If

            ' Clearing CurrentCell removes the grid's selection highlight when focus moves
            ' elsewhere.
            sender.CurrentCell = Nothing

        Catch ex As Exception
            Debug.WriteLine("why ?")
            ' If the grid has no current cell, reading ColumnIndex throws. That error and any
            ' other error here is only logged, with its message and stack trace, and the form
            ' carries on.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

#End Region

End Class
