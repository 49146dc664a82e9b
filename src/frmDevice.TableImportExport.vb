' Moves table data between the device form's grids and CSV files picked through file dialogs. Each
' import handler reads the file line by line, splits every line on commas and writes the fields
' into consecutive grid rows. Each one then validates. The station and user handlers colour cells
' inline, the conversion handler calls CheckConvImport, and the PID handlers call
' PIDTableAfterEdit per row and CheckPIDImport at the end. Export handlers write one comma-joined
' line per row with CRLF endings in the platform default encoding. Every completed import sets the
' form's shared m_IsModify flag.
Imports System.IO
Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

#Region "Station and User"
    ''' <summary>
    ''' Field 0 of each line is ignored. Fields 1 onward are rejoined with commas into column 1 of
    ''' the next row, so a name that itself contains commas survives the split. For example,
    ''' "3,North,East" stores "North,East".
    ''' </summary>
    Private Sub btnStationImport_Click(sender As System.Object, e As System.EventArgs) Handles btnStationImport.Click
        Dim aryTmp() As String
        Dim strLine As String
        Dim i, j, k As Integer
        Dim sf As Color
        Dim OpenFileDialog1 As New OpenFileDialog
        OpenFileDialog1.InitialDirectory = Application.StartupPath
        OpenFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The combo is emptied first so that it lists only the names added by this import, in
            ' row order.
            Me.cmbStationID.Items.Clear()
            Using sr As StreamReader = File.OpenText(OpenFileDialog1.FileName)
            i = 0
            Do
                strLine = sr.ReadLine()
                If strLine Is Nothing Then Exit Do
                aryTmp = strLine.Split(",")
                ' A line with fewer than two fields is skipped without advancing i, so it does not
                ' use up a grid row.
                If aryTmp.Length < 2 Then Continue Do
                Me.dgvStation.Item(1, i).Value = aryTmp(1)
                For j = 2 To aryTmp.Length - 1
                    Me.dgvStation.Item(1, i).Value = Me.dgvStation.Item(1, i).Value & "," & aryTmp(j)
                Next
                cmbStationID.Items.Add(Me.dgvStation.Item(1, i).Value)

                i = i + 1
                ' i is the next row to fill. Leaving once it passes 127 caps the import at rows 0
                ' to 127. Further lines are not read, and rows beyond the file's last line keep
                ' their previous values.
                If (i > 127) Then Exit Do
            Loop
            End Using
            If Me.cmbStationID.Items.Count > 0 Then Me.cmbStationID.SelectedIndex = 0
            ' The check runs over every grid row, not only the imported ones. A cell turns red
            ' when checkE2string rejects it or it is longer than 16 characters; otherwise it turns
            ' white.
            For i = 0 To Me.dgvStation.Rows.Count - 1
                If Not g_ClsOther.checkE2string(Me.dgvStation.Item(1, i).Value, True, True) Or Len(Me.dgvStation.Item(1, i).Value) > 16 Then sf = Color.Red Else sf = Color.White
                Me.dgvStation.Item(1, i).Style.BackColor = sf
            Next
            Me.m_IsModify = True
        End If
    End Sub


    ''' <summary>
    ''' Writes columns 0 and 1 of every user row as one line. Commas inside a value are not quoted,
    ''' so they become extra fields, which the import rejoins from field 1 onward.
    ''' </summary>
    Private Sub btnUserExport_Click(sender As System.Object, e As System.EventArgs) Handles btnUserExport.Click
        Dim FS As FileStream
        Dim str As String
        Dim i As Integer
        Dim SaveFileDialog1 As New SaveFileDialog
        SaveFileDialog1.InitialDirectory = Application.StartupPath
        SaveFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.RestoreDirectory = True
        SaveFileDialog1.FileName = "User.csv"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' FileMode.Create replaces any existing file of that name.
            FS = New FileStream(SaveFileDialog1.FileName, FileMode.Create)
            Dim swFileStream As New StreamWriter(FS, System.Text.Encoding.Default)
            For i = 0 To Me.dgvUser.Rows.Count - 1
                str = Me.dgvUser.Rows(i).Cells(0).Value & "," & Me.dgvUser.Rows(i).Cells(1).Value & vbCrLf
                swFileStream.Write(str)
            Next
            ' Closing the StreamWriter flushes the text and also closes the underlying FileStream.
            swFileStream.Close()
            MsgBox("Export Complete")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same layout and rejoining rule as the station import, but fills dgvUser and
    ''' cmbUserID.
    ''' </summary>
    Private Sub btnUserImport_Click(sender As System.Object, e As System.EventArgs) Handles btnUserImport.Click
        Dim aryTmp() As String
        Dim strLine As String
        Dim i, j, k As Integer
        Dim sf As Color
        Dim OpenFileDialog1 As New OpenFileDialog
        OpenFileDialog1.InitialDirectory = Application.StartupPath
        OpenFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.cmbUserID.Items.Clear()
            Using sr As StreamReader = File.OpenText(OpenFileDialog1.FileName)
            i = 0
            Do
                strLine = sr.ReadLine()
                If strLine Is Nothing Then Exit Do
                aryTmp = strLine.Split(",")
                If aryTmp.Length < 2 Then Continue Do
                Me.dgvUser.Item(1, i).Value = aryTmp(1)
                For j = 2 To aryTmp.Length - 1
                    Me.dgvUser.Item(1, i).Value = Me.dgvUser.Item(1, i).Value & "," & aryTmp(j)
                Next
                cmbUserID.Items.Add(Me.dgvUser.Item(1, i).Value)

                i = i + 1
                ' Stops once i passes 31, so at most rows 0 to 31 are filled.
                If (i > 31) Then Exit Do
            Loop
            End Using
            If Me.cmbUserID.Items.Count > 0 Then Me.cmbUserID.SelectedIndex = 0
            For i = 0 To Me.dgvUser.Rows.Count - 1
                ' Applies the same rule as the station grid: red when checkE2string fails or the
                ' value is over 16 characters, white otherwise.
                If Not g_ClsOther.checkE2string(Me.dgvUser.Item(1, i).Value, True, True) Or Len(Me.dgvUser.Item(1, i).Value) > 16 Then sf = Color.Red Else sf = Color.White
                Me.dgvUser.Item(1, i).Style.BackColor = sf
            Next
            Me.m_IsModify = True
        End If
    End Sub
#End Region


#Region "Conversion"
    ''' <summary>
    ''' A line needs at least 8 fields: an ignored index, a description, a formula, and five
    ''' trailing values for columns 3 to 7. Any fields beyond 8 are treated as commas inside the
    ''' formula. For example, a 10-field line gives formula = fields 2, 3 and 4, and columns 3 to 7
    ''' get fields 5 to 9.
    ''' </summary>
    Private Sub btnConvImport_Click(sender As System.Object, e As System.EventArgs) Handles btnConvImport.Click
        Dim aryTmp() As String
        Dim strLine As String
        Dim i, j, k, l As Integer
        Dim OpenFileDialog1 As New OpenFileDialog
        OpenFileDialog1.InitialDirectory = Application.StartupPath
        OpenFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Using sr As StreamReader = File.OpenText(OpenFileDialog1.FileName)
            i = 0
            Do
                strLine = sr.ReadLine()
                If strLine Is Nothing Then Exit Do
                aryTmp = strLine.Split(",")
                ' Short lines are skipped without advancing the row index.
                If aryTmp.Length < 8 Then Continue Do
                ' Accepted lines are numbered by i. Indexes 0 to 4 go to dgvUserdefine rows 0 to
                ' 4; other indexes map to dgvPredefine row i - 5.
                If i < 5 Then    ' USER 5 group
                    Me.dgvUserdefine.Item(1, i).Value = aryTmp(1)
                    Me.dgvUserdefine.Item(2, i).Value = aryTmp(2)
                    If aryTmp.Length > 8 Then
                        ' After this loop j equals n - 5 for an n-field line, which is the first
                        ' of the last five fields. With n = 10 the loop runs j = 3 to 4 and leaves
                        ' j = 5.
                        For j = 3 To 2 + aryTmp.Length - 8
                            Me.dgvUserdefine.Item(2, i).Value = Me.dgvUserdefine.Item(2, i).Value & "," & aryTmp(j)
                        Next
                    Else
                        ' With exactly 8 fields there is nothing to merge, so the trailing values
                        ' start at field 3.
                        j = 3
                    End If
                    For k = 3 To 7
                        Me.dgvUserdefine.Item(k, i).Value = aryTmp(j)
                        j = j + 1
                    Next
                Else
                    Me.dgvPredefine.Item(1, i - 5).Value = aryTmp(1)
                    Me.dgvPredefine.Item(2, i - 5).Value = aryTmp(2)
                    If aryTmp.Length > 8 Then
                        For j = 3 To 2 + aryTmp.Length - 8
                            Me.dgvPredefine.Item(2, i - 5).Value = Me.dgvPredefine.Item(2, i - 5).Value & "," & aryTmp(j)
                        Next
                    Else
                        j = 3
                    End If
                    For k = 3 To 7
                        Me.dgvPredefine.Item(k, i - 5).Value = aryTmp(j)
                        j = j + 1
                    Next
                End If
                i = i + 1
                ' Leaves after five accepted lines, one for each row 0 to 4.
                If (i > 4) Then Exit Do
            Loop
            End Using
            ' Validation runs once, after all rows are filled, because the density check in
            ' columns 4 and 5 reads column 6 of the same row.
            CheckConvImport()
            Me.m_IsModify = True
        End If
    End Sub

    ''' <summary>
    ''' Validates the user conversion grid cell by cell, rewrites accepted values in their display
    ''' form and colours rejected cells red.
    ''' </summary>
    Private Sub CheckConvImport()
        Dim bErr As Boolean
        Dim i As Integer
        Dim sConv As String
        Dim fDensity As Single
        Dim sf As Color

        ' Every cell from column 1 onward is visited, and each visit sets that cell's colour
        ' again.
        For i = 0 To Me.dgvUserdefine.Rows.Count - 1
            For j As Integer = 1 To Me.dgvUserdefine.ColumnCount - 1
                bErr = False
                sConv = Me.dgvUserdefine.Item(j, i).Value
                ' Empty cells, and cells already holding the "*****" placeholder, skip the range
                ' checks and go to the placeholder branch below.
                If sConv <> "" And InStr(sConv, "*****") = 0 Then
                    Select Case j
                        Case 1 'Descrip
                            ' The description may be at most 3 characters. It is passed to
                            ' checkE2string with a second argument of False, whereas the formula
                            ' passes True.
                            If Len(sConv) > 3 Then
                                bErr = True
                            Else
                                If Not g_ClsOther.checkE2string(sConv, False, True) Then bErr = True
                            End If
                        Case 2 'Formula
                            ' The formula may be at most 20 characters, matching the 20-dash
                            ' placeholder written for a blank formula.
                            If Len(sConv) > 20 Then
                                bErr = True
                            Else
                                If Not g_ClsOther.checkE2string(sConv, True, True) Then bErr = True
                            End If
                        Case 3 'unit
                            ' The unit must be numeric and lie between 0.01 and 25 inclusive. An
                            ' accepted value is rewritten with two decimals, so "2.5" becomes
                            ' "2.50".
                            If IsNumeric(sConv) Then
                                If CSng(sConv) > 25 Or CSng(sConv) < 0.01 Then
                                    bErr = True
                                Else
                                    Me.dgvUserdefine.Item(j, i).Value = Format(CSng(sConv), "#0.00")
                                End If
                            Else
                                bErr = True
                            End If
                        Case 4, 5 'density
                            If IsNumeric(sConv) Then
                                ' A density must lie between 0 and the ppm in column 6 of the same
                                ' row. Column 6 is checked later in this loop, so the comparison
                                ' here uses its raw imported text.
                                If IsNumeric(Me.dgvUserdefine.Item(6, i).Value) AndAlso (CSng(sConv) >= 0 And CSng(sConv) <= Me.dgvUserdefine.Item(6, i).Value) Then
                                    ' A ppm of 25000 or more passes 250 to CreateDenstSend, and
                                    ' anything lower passes 100. For example, ppm 30000 uses 250
                                    ' and ppm 10000 uses 100.
                                    If Me.dgvUserdefine.Item(6, i).Value >= 25000 Then
                                        fDensity = g_ClsOther.CreateDenstSend(CSng(sConv), 250)
                                    Else
                                        fDensity = g_ClsOther.CreateDenstSend(CSng(sConv), 100)
                                    End If
                                    ' Values above 50000 are rejected even when they are within
                                    ' the ppm. An accepted value is replaced by GasValueAtFormat's
                                    ' display text, not the typed number.
                                    If CSng(sConv) <= 50000 Then
                                        Me.dgvUserdefine.Item(j, i).Value = g_ClsOther.GasValueAtFormat(fDensity, 0, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                                    Else
                                        bErr = True
                                    End If
                                Else
                                    bErr = True
                                End If

                                ' When both densities are numeric, column 4 larger than column 5
                                ' flags the cell being checked. When j is 4, column 5 still holds
                                ' its unconverted import text.
                                If IsNumeric(Me.dgvUserdefine.Item(4, i).Value) And IsNumeric(Me.dgvUserdefine.Item(5, i).Value) Then
                                    If CLng(Me.dgvUserdefine.Item(4, i).Value) > CLng(Me.dgvUserdefine.Item(5, i).Value) Then bErr = True
                                End If
                            Else
                                ' A non-numeric density becomes the "*****" placeholder and is not
                                ' flagged, so the cell stays white.
                                Me.dgvUserdefine.Item(j, i).Value = "*****"
                            End If
                        Case 6 'ppm
                            ' The ppm must be numeric, no longer than six characters, and between
                            ' 0 and 150000 after CLng rounding.
                            If Not IsNumeric(sConv) Or Len(sConv) > 6 Then
                                bErr = True
                            Else
                                If CLng(sConv) > 150000 Or CLng(sConv) < 0 Then bErr = True
                            End If
                        Case 7 'carrier
                            ' The carrier accepts the words ME or NORMAL in any case, or the
                            ' numbers 1.3 and 2.4. All are normalised so that 1.3 shows as "ME"
                            ' and 2.4 shows as "Normal".
                            If Not IsNumeric(sConv) Then
                                If UCase(sConv) <> "ME" And UCase(sConv) <> "NORMAL" Then
                                    bErr = True
                                Else
                                    Me.dgvUserdefine.Item(j, i).Value = IIf(UCase(sConv) = "NORMAL", "Normal", "ME")
                                End If
                            Else
                                If CSng(sConv) <> 1.3F And CSng(sConv) <> 2.4F Then
                                    bErr = True
                                Else
                                    Me.dgvUserdefine.Item(j, i).Value = IIf(CSng(sConv) = 1.3F, "ME", "Normal")
                                End If
                            End If
                    End Select
                Else
                    ' A blank or placeholder description becomes "---", a formula becomes 20
                    ' dashes, and a density becomes "*****". A blank unit, ppm or carrier is an
                    ' error.
                    Select Case j
                        Case 1 : Me.dgvUserdefine.Item(j, i).Value = "---"
                        Case 2 : Me.dgvUserdefine.Item(j, i).Value = "--------------------"
                        Case 4, 5 : Me.dgvUserdefine.Item(j, i).Value = "*****"
                        Case Else : bErr = True
                    End Select
                End If
                If bErr Then sf = Color.Red Else sf = Color.White
                Me.dgvUserdefine.Item(j, i).Style.BackColor = sf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes every dgvUserdefine row as its 1-based row number followed by columns 1 onward. This
    ''' is the same layout the conversion import reads back, because that import ignores field 0.
    ''' </summary>
    Private Sub btnConvExport_Click(sender As System.Object, e As System.EventArgs) Handles btnConvExport.Click
        Dim FS As FileStream
        Dim str As String
        Dim i, j As Integer
        Dim SaveFileDialog1 As New SaveFileDialog
        SaveFileDialog1.InitialDirectory = Application.StartupPath
        SaveFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.RestoreDirectory = True
        SaveFileDialog1.FileName = "UserConversion.csv"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            FS = New FileStream(SaveFileDialog1.FileName, FileMode.Create)
            Dim swFileStream As New StreamWriter(FS, System.Text.Encoding.Default)

            For i = 0 To Me.dgvUserdefine.Rows.Count - 1
                ' The integer is converted implicitly to text, so row 0 is written as "1".
                str = i + 1
                For j = 1 To Me.dgvUserdefine.ColumnCount - 1
                    str = str & "," & Me.dgvUserdefine.Rows(i).Cells(j).Value
                Next
                swFileStream.Write(str & vbCrLf)
            Next
            swFileStream.Close()
            MsgBox("Export Complete")
        End If
    End Sub
#End Region


#Region "PID Table"
    ''' <summary>
    ''' Writes only the last row of dgvHighRange, prefixed with its 1-based number. A 17-row grid
    ''' therefore produces one line starting "17".
    ''' </summary>
    Private Sub btnPIDHighExport_Click(sender As System.Object, e As System.EventArgs) Handles btnPIDHighExport.Click
        Dim FS As FileStream
        Dim str As String
        Dim i, j As Integer
        Dim SaveFileDialog1 As New SaveFileDialog
        SaveFileDialog1.InitialDirectory = Application.StartupPath
        SaveFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.RestoreDirectory = True
        SaveFileDialog1.FileName = "PID_High17.csv"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            FS = New FileStream(SaveFileDialog1.FileName, FileMode.Create)
            Dim swFileStream As New StreamWriter(FS, System.Text.Encoding.Default)

            ' i is the index of the last row, and str starts as that index plus one.
            i = Me.dgvHighRange.Rows.Count - 1
            str = i + 1
            For j = 1 To Me.dgvHighRange.ColumnCount - 1
                str = str & "," & Me.dgvHighRange.Rows(i).Cells(j).Value
            Next
            swFileStream.Write(str & vbCrLf)

            swFileStream.Close()
            MsgBox("Export Complete")
        End If
    End Sub

    ''' <summary>
    ''' A line needs at least 13 fields. Surplus fields are merged into column 2, as in the
    ''' conversion import, and the last ten fields fill columns 3 to 12. Writing starts at row 16,
    ''' and the loop leaves once i passes 16, so only the first accepted line is imported.
    ''' </summary>
    Private Sub btnPIDHighImport_Click(sender As System.Object, e As System.EventArgs) Handles btnPIDHighImport.Click
        Dim aryTmp() As String
        Dim strLine As String
        Dim i, j, k As Integer
        Dim OpenFileDialog1 As New OpenFileDialog
        OpenFileDialog1.InitialDirectory = Application.StartupPath
        OpenFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Using sr As StreamReader = File.OpenText(OpenFileDialog1.FileName)
            i = 16
            Do
                strLine = sr.ReadLine()
                If strLine Is Nothing Then Exit Do
                aryTmp = strLine.Split(",")
                If aryTmp.Length < 13 Then Continue Do
                Me.dgvHighRange.Item(1, i).Value = aryTmp(1)
                Me.dgvHighRange.Item(2, i).Value = aryTmp(2)
                If aryTmp.Length > 13 Then
                    ' After this loop j equals n - 10 for an n-field line. With 14 fields the loop
                    ' runs j = 3 only and leaves j = 4.
                    For j = 3 To 2 + aryTmp.Length - 13
                        Me.dgvHighRange.Item(2, i).Value = Me.dgvHighRange.Item(2, i).Value & "," & aryTmp(j)
                    Next
                Else
                    j = 3
                End If
                For k = 3 To 12
                    Me.dgvHighRange.Item(k, i).Value = aryTmp(j)
                    j = j + 1
                Next
                ' PIDTableAfterEdit is called for columns 1 and 2 of the row just written. The
                ' first argument is 0 here and 1 in the low-range handler, matching the
                ' CheckPIDImport argument each handler uses.
                PIDTableAfterEdit(0, i, 1)
                PIDTableAfterEdit(0, i, 2)

                i = i + 1
                If (i > 16) Then Exit Do
            Loop
            End Using
            ' The table-wide check runs once, after the row is written.
            CheckPIDImport(0)
            Me.m_IsModify = True
        End If
    End Sub

    ''' <summary>
    ''' Does the same as the high-range export but reads dgvLowRange, so again only its last row is
    ''' written.
    ''' </summary>
    Private Sub btnPIDLowExport_Click(sender As System.Object, e As System.EventArgs) Handles btnPIDLowExport.Click
        Dim FS As FileStream
        Dim str As String
        Dim i, j As Integer
        Dim SaveFileDialog1 As New SaveFileDialog
        SaveFileDialog1.InitialDirectory = Application.StartupPath
        SaveFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.RestoreDirectory = True
        SaveFileDialog1.FileName = "PID_Low17.csv"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            FS = New FileStream(SaveFileDialog1.FileName, FileMode.Create)
            Dim swFileStream As New StreamWriter(FS, System.Text.Encoding.Default)

            i = Me.dgvLowRange.Rows.Count - 1
            str = i + 1
            For j = 1 To Me.dgvLowRange.ColumnCount - 1
                str = str & "," & Me.dgvLowRange.Rows(i).Cells(j).Value
            Next
            swFileStream.Write(str & vbCrLf)

            swFileStream.Close()
            MsgBox("Export Complete")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the high-range import on dgvLowRange and passes 1 to PIDTableAfterEdit and
    ''' CheckPIDImport.
    ''' </summary>
    Private Sub btnPIDLowImport_Click(sender As System.Object, e As System.EventArgs) Handles btnPIDLowImport.Click
        Dim aryTmp() As String
        Dim strLine As String
        Dim i, j, k As Integer
        Dim OpenFileDialog1 As New OpenFileDialog
        OpenFileDialog1.InitialDirectory = Application.StartupPath
        OpenFileDialog1.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Using sr As StreamReader = File.OpenText(OpenFileDialog1.FileName)
            i = 16
            Do
                strLine = sr.ReadLine()
                If strLine Is Nothing Then Exit Do
                aryTmp = strLine.Split(",")
                If aryTmp.Length < 13 Then Continue Do
                Me.dgvLowRange.Item(1, i).Value = aryTmp(1)
                Me.dgvLowRange.Item(2, i).Value = aryTmp(2)
                If aryTmp.Length > 13 Then
                    ' After this loop j equals n - 10, so columns 3 to 12 receive the last ten
                    ' fields.
                    For j = 3 To 2 + aryTmp.Length - 13
                        Me.dgvLowRange.Item(2, i).Value = Me.dgvLowRange.Item(2, i).Value & "," & aryTmp(j)
                    Next
                Else
                    j = 3
                End If
                For k = 3 To 12
                    Me.dgvLowRange.Item(k, i).Value = aryTmp(j)
                    j = j + 1
                Next
                PIDTableAfterEdit(1, i, 1)
                PIDTableAfterEdit(1, i, 2)

                i = i + 1
                ' Row 16 is the only row written, so reading stops after the first accepted line.
                If (i > 16) Then Exit Do
            Loop
            End Using
            CheckPIDImport(1)
            Me.m_IsModify = True
        End If
    End Sub
#End Region

End Class
