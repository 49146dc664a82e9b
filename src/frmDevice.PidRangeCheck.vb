' Validates and normalizes the two PID range grids on the device form: dgvHighRange when index is
' 0 and dgvLowRange otherwise. It also fills in dependent cells after an edit. CheckPIDImport
' walks every row and every column from 1 on, and tests each cell against a rule for its column.
' It rewrites numeric cells through g_ClsOther formatting helpers and colors each cell to show
' whether it passed. PIDTableAfterEdit handles one edited cell. Columns 1 and 2 are copied to the
' same row of the other grid. A new full scale in column 3 resets the column-12 lower bound and
' the column 4 and 6 defaults, which CheckPIDImport later checks.
Imports System.ComponentModel
Imports System.Resources
Imports System.Convert


Partial Public Class frmDevice

    Inherits System.Windows.Forms.Form

#Region "變更 PID"
    ''' <summary>
    ''' Revalidates the whole grid chosen by index and recolors every cell from column 1 on; column
    ''' 0 is not checked. bError is reset for each cell. fMin and fMax keep their values from the
    ''' most recent getFcMaxMin call.
    ''' </summary>
    Private Sub CheckPIDImport(ByVal index As Integer)

        Dim bError As Boolean
        Dim iRow As Integer
        Dim iLen As Integer
        Dim iCol As Integer
        Dim bRet As Boolean
        Dim fDenst As Single
        Dim strText As String
        Dim fMin As Single
        Dim fMax As Single

        If index = 0 Then
            For iRow = 0 To dgvHighRange.Rows.Count - 1
                For iCol = 1 To dgvHighRange.ColumnCount - 1
                    ' Each cell starts as valid. A failing rule only sets bError, so the remaining
                    ' steps in the same case still run, and the cell's value may still be
                    ' rewritten.
                    bError = False
                    strText = dgvHighRange(iCol, iRow).Value
                    ' An empty cell, or one holding the "*****" placeholder, skips the column
                    ' rules and goes to the Else branch below.
                    If strText <> "" And InStr(strText, "*****") = 0 Then
                        Select Case iCol
                            Case 1
                                ' Column 1 takes at most three characters. The last grid row is
                                ' checked with False as the first checkE2string flag, and every
                                ' other row with True.
                                If Len(strText) > 3 Then
                                    bError = True
                                Else
                                    If iRow < dgvHighRange.Rows.Count - 1 Then
                                        If g_ClsOther.checkE2string(strText, True, True) = False Then
                                            bError = True
                                        End If
                                    Else
                                        If g_ClsOther.checkE2string(strText, False, True) = False Then
                                            bError = True
                                        End If
                                    End If
                                End If

                            Case 2
                                ' Column 2 allows up to 20 characters and is checked with both
                                ' checkE2string flags set to True, whatever the row.
                                If Len(strText) > 20 Then
                                    bError = True
                                Else
                                    If g_ClsOther.checkE2string(strText, True, True) = False Then
                                        bError = True
                                    End If
                                End If

                            Case 3
                                ' Column 3 must be numeric and, after CLng rounding, lie from 1 to
                                ' 50000. The formatting and list check below still run when this
                                ' test fails.
                                If IsNumeric(strText) = False Then
                                    bError = True
                                Else
                                    If CLng(strText) > 50000 Or CLng(strText) < 1 Then
                                        bError = True
                                    End If
                                End If
                                ' iLen is the number of characters after "1/" in column 4, minus
                                ' one: "1/1" gives 0, "1/10" gives 1, "1/100" gives 2 and "1/1000"
                                ' gives 3. It is passed to GasValueAtFormat as its second
                                ' argument.
                                iLen = (Len(Mid(dgvHighRange.Item(4, iRow).Value, 3))) - 1
                                If IsNumeric(strText) Then
                                    strText = g_ClsOther.GasValueAtFormat(CLng(strText), iLen)
                                    ' The formatted value is written back, so the grid shows it
                                    ' and the list check compares against the same text.
                                    dgvHighRange.Item(iCol, iRow).Value = strText
                                End If
                                If index = 0 Then
                                    ' Wrapping the list and the value in "|" makes InStr match
                                    ' whole entries only. For example, "1000" matches "|1000|",
                                    ' while "100" finds no entry.
                                    If InStr("|500.0|1000|1500|2000|2500|3000|4000|5000|10000|15000|20000|30000|50000|", "|" & strText & "|") = 0 Then
                                        bError = True
                                    End If
                                Else
                                    If InStr("10.00|15.00|20.00|25.00|30.00|40.00|50.00|100.0|150.0|200.0|300.0|400.0|500.0", strText) = 0 Then
                                        bError = True
                                    End If
                                End If

                            Case 4
                                ' Column 4 is limited to the four divisors. A listed divisor must
                                ' also pass FullScaleMatch for this row and column.
                                If strText <> "1/1" And strText <> "1/10" And strText <> "1/100" And strText <> "1/1000" Then
                                    bError = True
                                Else
                                    bRet = FullScaleMatch(index, iRow, iCol)
                                    If bRet = False Then
                                        bError = True
                                    End If
                                End If

                            Case 5
                                ' Column 5 accepts only the exact lower-case text "ppm".
                                If strText <> "ppm" Then
                                    bError = True
                                End If

                            Case 6
                                If IsNumeric(strText) = False Then
                                    bError = True
                                Else
                                    iLen = (Len(Mid(dgvHighRange.Item(4, iRow).Value, 3))) - 1
                                    ' Column 6 must lie between one step of 0.1^iLen and 250
                                    ' steps. Example: column 4 "1/100" gives iLen 2 and a step of
                                    ' 0.01. Then 0.02 passes as 2 steps, 3 fails as 300 steps, and
                                    ' 0.005 fails as less than one step.
                                    If (CSng(strText) / CSng(0.1 ^ iLen) > 250) Or CSng(strText) < CSng(0.1 ^ iLen) Then
                                        bError = True
                                    Else
                                        bRet = FullScaleMatch(index, iRow, iCol)
                                        If bRet = False Then
                                            bError = True
                                        End If
                                    End If
                                End If

                            Case 12
                                ' fMin and fMax are refreshed only when this cell and column 3 are
                                ' both numeric. The next test requires the same, so the comparison
                                ' never runs on bounds from another row.
                                If IsNumeric(strText) AndAlso IsNumeric(dgvHighRange.Item(3, iRow).Value) Then getFcMaxMin(index, dgvHighRange.Item(3, iRow).Value, fMin, fMax)
                                ' getFcMaxMin puts the lower bound in fMin and the upper bound
                                ' in fMax; PIDTableAfterEdit makes the same call with szMin
                                ' and szMax. Values inside the range are rewritten with two
                                ' decimals.
                                If IsNumeric(strText) AndAlso IsNumeric(dgvHighRange.Item(3, iRow).Value) AndAlso (CSng(strText) >= (fMin) And CSng(strText) <= (fMax)) Then
                                    dgvHighRange.Item(iCol, iRow).Value = Format(CSng(strText), "0.00")
                                Else
                                    bError = True
                                End If

                            Case Else
                                ' Every column not handled above must be a number from 0 up to the
                                ' column-3 full scale, and column 6 must be numeric too. The value
                                ' and column 6 go through CreateDenstSend, and the result is
                                ' written back using the iLen from column 4.
                                If IsNumeric(strText) AndAlso IsNumeric(dgvHighRange.Item(3, iRow).Value) AndAlso IsNumeric(dgvHighRange.Item(6, iRow).Value) AndAlso (CSng(strText) >= 0 And CSng(strText) <= dgvHighRange.Item(3, iRow).Value) Then
                                    fDenst = g_ClsOther.CreateDenstSend(CSng(strText), CSng(dgvHighRange.Item(6, iRow).Value))
                                    iLen = (Len(Mid(dgvHighRange.Item(4, iRow).Value, 3))) - 1
                                    dgvHighRange.Item(iCol, iRow).Value = g_ClsOther.GasValueAtFormat(fDenst, iLen)
                                    ' Column 7 may not exceed column 8. They are compared as
                                    ' Single values, and only when both are numeric,
                                    ' so a "*****" in either one skips the check.
                                    If iCol = 7 Or iCol = 8 Then
                                        If (IsNumeric(dgvHighRange.Item(7, iRow).Value) And IsNumeric(dgvHighRange.Item(8, iRow).Value)) Then
                                            If (CSng(dgvHighRange.Item(7, iRow).Value) > CSng(dgvHighRange.Item(8, iRow).Value)) Then
                                                bError = True
                                            End If
                                        End If
                                    End If
                                Else
                                    bError = True
                                End If

                        End Select
                    Else
                        ' Blank or placeholder cells past column 6 are optional and are normalized
                        ' to "*****". In columns 1 to 6 a value is required, so a blank counts as
                        ' an error.
                        If iCol > 6 Then
                            dgvHighRange.Item(iCol, iRow).Value = "*****"
                        Else
                            bError = True
                        End If
                    End If
                    ' Editable cells show the result in their background color and read-only cells
                    ' in their text color, so a failing read-only cell still shows up red.
                    If dgvHighRange.Rows(iRow).Cells(iCol).ReadOnly = False Then
                        If bError = True Then
                            dgvHighRange.Item(iCol, iRow).Style.BackColor = Color.Red
                        Else
                            dgvHighRange.Item(iCol, iRow).Style.BackColor = Color.White
                        End If
                    Else
                        If bError = True Then
                            dgvHighRange.Item(iCol, iRow).Style.ForeColor = Color.Red
                        Else
                            dgvHighRange.Item(iCol, iRow).Style.ForeColor = Color.Black
                        End If
                    End If
                Next
            Next
        Else
            ' dgvLowRange gets the same per-column rules and coloring as the high-range branch
            ' above.
            For iRow = 0 To dgvLowRange.Rows.Count - 1
                For iCol = 1 To dgvLowRange.ColumnCount - 1
                    bError = False
                    strText = dgvLowRange(iCol, iRow).Value
                    If strText <> "" And InStr(strText, "*****") = 0 Then
                        Select Case iCol
                            Case 1
                                If Len(strText) > 3 Then
                                    bError = True
                                Else
                                    If iRow < dgvLowRange.Rows.Count - 1 Then
                                        If g_ClsOther.checkE2string(strText, True, True) = False Then
                                            bError = True
                                        End If
                                    Else
                                        If g_ClsOther.checkE2string(strText, False, True) = False Then
                                            bError = True
                                        End If
                                    End If
                                End If

                            Case 2
                                If Len(strText) > 20 Then
                                    bError = True
                                Else
                                    If g_ClsOther.checkE2string(strText, True, True) = False Then
                                        bError = True
                                    End If
                                End If

                            Case 3
                                If IsNumeric(strText) = False Then
                                    bError = True
                                Else
                                    If CLng(strText) > 50000 Or CLng(strText) < 1 Then
                                        bError = True
                                    End If
                                End If
                                iLen = (Len(Mid(dgvLowRange.Item(4, iRow).Value, 3))) - 1
                                If IsNumeric(strText) Then
                                    strText = g_ClsOther.GasValueAtFormat(CLng(strText), iLen)
                                    dgvLowRange.Item(iCol, iRow).Value = strText
                                End If
                                If index = 0 Then
                                    If InStr("500.0|1000|1500|2000|2500|3000|4000|5000|10000|15000|20000|30000|50000", strText) = 0 Then
                                        bError = True
                                    End If
                                Else
                                    ' The low-range full scale must be a whole entry of the
                                    ' pipe-delimited list, such as "|25.00|", after
                                    ' GasValueAtFormat has rewritten it.
                                    If InStr("|10.00|15.00|20.00|25.00|30.00|40.00|50.00|100.0|150.0|200.0|300.0|400.0|500.0|", "|" & strText & "|") = 0 Then
                                        bError = True
                                    End If
                                End If

                            Case 4
                                If strText <> "1/1" And strText <> "1/10" And strText <> "1/100" And strText <> "1/1000" Then
                                    bError = True
                                Else
                                    bRet = FullScaleMatch(index, iRow, iCol)
                                    If bRet = False Then
                                        bError = True
                                    End If
                                End If

                            Case 5
                                If strText <> "ppm" Then
                                    bError = True
                                End If

                            Case 6
                                If IsNumeric(strText) = False Then
                                    bError = True
                                Else
                                    iLen = (Len(Mid(dgvLowRange.Item(4, iRow).Value, 3))) - 1
                                    If (CSng(strText) / CSng(0.1 ^ iLen) > 250) Or CSng(strText) < CSng(0.1 ^ iLen) Then
                                        bError = True
                                    Else
                                        bRet = FullScaleMatch(index, iRow, iCol)
                                        If bRet = False Then
                                            bError = True
                                        End If
                                    End If
                                End If

                            Case 12
                                If IsNumeric(strText) AndAlso IsNumeric(dgvLowRange.Item(3, iRow).Value) Then getFcMaxMin(index, dgvLowRange.Item(3, iRow).Value, fMin, fMax)
                                If IsNumeric(strText) AndAlso IsNumeric(dgvLowRange.Item(3, iRow).Value) AndAlso (CSng(strText) >= (fMin) And CSng(strText) <= (fMax)) Then
                                    dgvLowRange.Item(iCol, iRow).Value = Format(CSng(strText), "0.00")
                                Else
                                    bError = True
                                End If

                            Case Else
                                If IsNumeric(strText) AndAlso IsNumeric(dgvLowRange.Item(3, iRow).Value) AndAlso IsNumeric(dgvLowRange.Item(6, iRow).Value) AndAlso (CSng(strText) >= 0 And CSng(strText) <= dgvLowRange.Item(3, iRow).Value) Then
                                    fDenst = g_ClsOther.CreateDenstSend(CSng(strText), CSng(dgvLowRange.Item(6, iRow).Value))
                                    iLen = (Len(Mid(dgvLowRange.Item(4, iRow).Value, 3))) - 1
                                    dgvLowRange.Item(iCol, iRow).Value = g_ClsOther.GasValueAtFormat(fDenst, iLen)
                                    If iCol = 7 Or iCol = 8 Then
                                        If (IsNumeric(dgvLowRange.Item(7, iRow).Value) And IsNumeric(dgvLowRange.Item(8, iRow).Value)) Then
                                            If (CSng(dgvLowRange.Item(7, iRow).Value) > CSng(dgvLowRange.Item(8, iRow).Value)) Then
                                                bError = True
                                            End If
                                        End If
                                    End If
                                Else
                                    bError = True
                                End If

                        End Select
                    Else
                        If iCol > 6 Then
                            dgvLowRange.Item(iCol, iRow).Value = "*****"
                        Else
                            bError = True
                        End If
                    End If
                    If dgvLowRange.Rows(iRow).Cells(iCol).ReadOnly = False Then
                        If bError = True Then
                            dgvLowRange.Item(iCol, iRow).Style.BackColor = Color.Red
                        Else
                            dgvLowRange.Item(iCol, iRow).Style.BackColor = Color.White
                        End If
                    Else
                        If bError = True Then
                            dgvLowRange.Item(iCol, iRow).Style.ForeColor = Color.Red
                        Else
                            dgvLowRange.Item(iCol, iRow).Style.ForeColor = Color.Black
                        End If
                    End If
                Next
            Next
        End If
    End Sub

#End Region

#Region "更改量程資料"
    ''' <summary>
    ''' Applies the side effects of one cell edit at Row and Col in the grid chosen by index. Both
    ''' grids are addressed with the same Row, so for columns 1 and 2 that row must exist in both.
    ''' </summary>
    Private Sub PIDTableAfterEdit(ByVal index As Integer, ByVal Row As Integer, ByVal Col As Integer)
        ' InternalFlag is True while the cells below are written by code and is set back to False
        ' at the end.
        InternalFlag = True
        ' Columns 1 and 2 are shared by both grids. The edited value is copied into the same row
        ' of the other grid.
        If Col = 1 Or Col = 2 Then
            If index = 0 Then
                dgvLowRange.Item(Col, Row).Value = dgvHighRange.Item(Col, Row).Value
            Else
                dgvHighRange.Item(Col, Row).Value = dgvLowRange.Item(Col, Row).Value
            End If
        ElseIf Col = 3 Then
            If index = 0 Then
                Dim szMin As Single
                Dim szMax As Single
                ' A new high-range full scale resets column 12 to the lower bound from
                ' getFcMaxMin, formatted with two decimals. That value lies inside the range
                ' CheckPIDImport accepts for column 12.
                getFcMaxMin(index, dgvHighRange.Item(Col, Row).Value, szMin, szMax)
                dgvHighRange.Item(12, Row).Value = Format(szMin, "0.00")
                ' The cell value is converted to Integer, so only the whole numbers listed below
                ' choose defaults. Any other full scale leaves columns 4 and 6 as they were.
                Dim fullScale As Integer = dgvHighRange.Item(Col, Row).Value
                ' Each full scale sets the column-4 divisor and a column-6 default that passes
                ' CheckPIDImport's step check. Example: 3000 sets "1/1" and "2", which gives iLen
                ' 0 and a step of 1, so 2 is two steps, within 1 to 250.
                Select Case fullScale
                    Case 500
                        dgvHighRange.Item(4, Row).Value = "1/10"
                        dgvHighRange.Item(6, Row).Value = "0.2"
                    Case 1000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "1"
                    Case 1500
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "1"
                    Case 2000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "1"
                    Case 2500
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "1"
                    Case 3000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "2"
                    Case 4000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "2"
                    Case 5000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "2"
                    Case 10000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "10"
                    Case 15000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "10"
                    Case 20000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "10"
                    Case 30000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "20"
                    Case 50000
                        dgvHighRange.Item(4, Row).Value = "1/1"
                        dgvHighRange.Item(6, Row).Value = "20"
                End Select
            Else
                Dim szMin As Single
                Dim szMax As Single
                getFcMaxMin(index, dgvLowRange.Item(Col, Row).Value, szMin, szMax)
                dgvLowRange.Item(12, Row).Value = Format(szMin, "0.00")
                ' The same Integer conversion applies here: only the listed low-range full scales
                ' change columns 4 and 6.
                Dim fullScale As Integer = dgvLowRange.Item(Col, Row).Value
                ' Low ranges use finer divisors. Example: 30 sets "1/100" and "0.02", which gives
                ' iLen 2 and a step of 0.01, so column 6 is two steps. Likewise 300 sets "1/10"
                ' and "0.2", two steps of 0.1.
                Select Case fullScale
                    Case 10
                        dgvLowRange.Item(4, Row).Value = "1/100"
                        dgvLowRange.Item(6, Row).Value = "0.01"
                    Case 15
                        dgvLowRange.Item(4, Row).Value = "1/100"
                        dgvLowRange.Item(6, Row).Value = "0.01"
                    Case 20
                        dgvLowRange.Item(4, Row).Value = "1/100"
                        dgvLowRange.Item(6, Row).Value = "0.01"
                    Case 25
                        dgvLowRange.Item(4, Row).Value = "1/100"
                        dgvLowRange.Item(6, Row).Value = "0.01"
                    Case 30
                        dgvLowRange.Item(4, Row).Value = "1/100"
                        dgvLowRange.Item(6, Row).Value = "0.02"
                    Case 40
                        dgvLowRange.Item(4, Row).Value = "1/100"
                        dgvLowRange.Item(6, Row).Value = "0.02"
                    Case 50
                        dgvLowRange.Item(4, Row).Value = "1/100"
                        dgvLowRange.Item(6, Row).Value = "0.02"
                    Case 100
                        dgvLowRange.Item(4, Row).Value = "1/10"
                        dgvLowRange.Item(6, Row).Value = "0.1"
                    Case 150
                        dgvLowRange.Item(4, Row).Value = "1/10"
                        dgvLowRange.Item(6, Row).Value = "0.1"
                    Case 200
                        dgvLowRange.Item(4, Row).Value = "1/10"
                        dgvLowRange.Item(6, Row).Value = "0.1"
                    Case 300
                        dgvLowRange.Item(4, Row).Value = "1/10"
                        dgvLowRange.Item(6, Row).Value = "0.2"
                    Case 400
                        dgvLowRange.Item(4, Row).Value = "1/10"
                        dgvLowRange.Item(6, Row).Value = "0.2"
                    Case 500
                        dgvLowRange.Item(4, Row).Value = "1/10"
                        dgvLowRange.Item(6, Row).Value = "0.2"
                End Select
            End If
        End If
        InternalFlag = False
    End Sub

#End Region

End Class
