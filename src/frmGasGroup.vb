' The form lets the operator choose which gas columns of the shared gas-group table take part in
' the next bump or calibration run, then asks them to confirm. On load it takes the run type from
' the first standby cradle device and copies dtbGasGroup into the grid. Above each data column it
' builds a checkbox, a caption label and an arrow or change label, and Paint keeps these lined up
' with the columns. OK passes the selection on by blanking the captions of unchecked columns and
' setting the wet/dry flags before setSolenoidGas, and puts all of it back if the operator cancels
' the confirmation. FormClosing removes the per-column controls by the names they were created
' with.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Public Class frmGasGroup
    ''' <summary>
    ''' Run type taken from the first standby device on load: 1 for bump, otherwise 0 (calibration
    ''' standby or no standby device found). It only chooses the confirmation message in
    ''' btnOK_Click.
    ''' </summary>
    Dim m_type As Int16

    Private Sub frmGasGroup_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Removes the per-column labels and checkboxes made by initCheckBox. It runs on every
        ' close, including the Close calls in the OK and Cancel handlers.
        Call tmpclr()
    End Sub
    Private Sub frmGasGroup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim dev As BaseDevice = Nothing
        Dim obj As BaseCradle

        Try
            ' Only the first cradle whose device is in bump or calibration standby decides m_type;
            ' cradles without a device or in any other state are skipped.
            For Each obj In mdlCalibrationStation.g_Cradles
                dev = obj.Device
                If Not dev Is Nothing Then
                    If dev.Status = BaseDevice.EnumStatus.BumpStandby Then
                        m_type = 1
                        Exit For
                    ElseIf dev.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                        m_type = 0
                        Exit For
                    End If
                End If
            Next obj

            ' initGrid must run before initCheckBox, which places its controls from the grid's
            ' column widths and may hide the standard-gas column.
            Call initGrid()

            Call initCheckBox()

            Dim i As Int32
            ' Grid column i mirrors table column i, because initGrid added one grid column per
            ' table column after the serial-number column.
            For i = 1 To dgvGasGroup.Columns.Count - 1
                If (InStr(mdlCalibrationStation.dtbGasGroup.Columns(i).Caption, "CH4") Or InStr(mdlCalibrationStation.dtbGasGroup.Columns(i).Caption, "i-C4H10")) AndAlso InStr(mdlCalibrationStation.dtbGasGroup.Columns(i).Caption, "ppm") Then
                    grpSHZero.Text = mdlCalibrationStation.dtbGasGroup.Columns(i).Caption & " Zero"
                    grpSHSpan.Text = mdlCalibrationStation.dtbGasGroup.Columns(i).Caption & " Span"

                    ' A flag of -1 means there is no such column, so a leftover -1 becomes 0 (wet)
                    ' before the wet button is checked. Checking rdoWetZero also runs its handler,
                    ' which writes 0 unless the dry button is checked.
                    If mdlCalibrationStation.g_SHisDryGasZero = -1 Then
                        mdlCalibrationStation.g_SHisDryGasZero = 0
                    End If
                    rdoWetZero.Checked = True

                    If mdlCalibrationStation.g_SHisDryGasSpan = -1 Then
                        mdlCalibrationStation.g_SHisDryGasSpan = 0
                    End If
                    rdoWetSpan.Checked = True

                    Exit For
                End If
            Next
            ' When no caption matches, the For loop leaves i one past its end: 4 columns give i =
            ' 4 > 3. Both flags then become -1 and the wet/dry groups are hidden.
            If i > dgvGasGroup.Columns.Count - 1 Then
                mdlCalibrationStation.g_SHisDryGasZero = -1
                grpSHZero.Visible = False
                mdlCalibrationStation.g_SHisDryGasSpan = -1
                grpSHSpan.Visible = False
            End If

        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the grid from dtbGasGroup, then fills the standard-gas cell of each unit row with
    ''' that unit's sensors that match a mixture row.
    ''' </summary>
    Private Sub initGrid()
        Dim dev As BaseDevice = Nothing
        Try
            With dgvGasGroup
                .AllowUserToResizeRows = False
                .AllowUserToResizeColumns = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ColumnHeadersVisible = True
                .RowHeadersVisible = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                .Columns.Clear()
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' Column 0 holds the unit serial number, read-only and shaded like a header. Each
                ' data column is named after its table caption but has an empty header, since the
                ' labels drawn by initCheckBox act as headers.
                .ColumnCount = 1
                .Columns(0).Name = "Unit SerialNo"
                .Columns(0).HeaderText = "Unit SerialNo"
                .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns(0).ReadOnly = True
                .Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor
                .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
                .Rows.Clear()

                Dim tmpRow As Data.DataRow = Nothing
                Dim col As Int16
                Dim row As Int16
                For col = 1 To mdlCalibrationStation.dtbGasGroup.Columns.Count - 1
                    .Columns.Add(mdlCalibrationStation.dtbGasGroup.Columns(col).Caption, "")
                    .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                For row = 0 To mdlCalibrationStation.dtbGasGroup.Rows.Count - 1
                    tmpRow = mdlCalibrationStation.dtbGasGroup.Rows(row)
                    .Rows.Add()
                    .Item(0, dgvGasGroup.Rows.Count - 1).Value = tmpRow(0)
                    For col = 1 To mdlCalibrationStation.dtbGasGroup.Columns.Count - 1
                        .Columns(dgvGasGroup.ColumnCount - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                        .Item(col, row).Value = tmpRow(col)
                    Next
                    ' The first g_MixCnt rows are the gas mixtures and are shaded; the rows after
                    ' them are units.
                    If row < mdlCalibrationStation.g_MixCnt Then
                        .Rows(dgvGasGroup.Rows.Count - 1).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor
                    End If
                Next
                .Refresh()
            End With

            ' Finds the standard-gas column by the "STD=" marker in its name; if none matches,
            ' index stays 0.
            Dim index As Int32 = 0
            For i As Int32 = 1 To dgvGasGroup.Columns.Count - 1
                If InStr(dgvGasGroup.Columns(i).Name, "STD=") Then
                    index = i
                    Exit For
                End If
            Next

            Dim Cnt As Int32 = mdlCalibrationStation.g_MixCnt
            ' With no mixture rows, row 0 is treated as the only reference row, with a blank
            ' value, and the unit scan starts at row 1.
            If Cnt = 0 Then
                dgvGasGroup.Item(index, 0).Value = " "
                Cnt = 1
            End If

            Dim tmp As String = ""
            ' Each unit row j is matched by serial number to a docked device; rows with no device
            ' are left as copied.
            For j As Int32 = Cnt To dgvGasGroup.Rows.Count - 1
                tmp = "="
                dev = mdlCalibrationStation.g_Cradles.DeviceBySerialNo(dgvGasGroup.Item(0, j).Value)
                If Not dev Is Nothing Then
                    For k As Int32 = 0 To dev.SensorCmdCount - 1
                        ' Only sensors that the device's gas combination marks with a value above
                        ' zero are considered.
                        If dev.GasCombination.Read.Sensor(k) > 0 Then
                            '============================V1.05 10.A.4.g.5.6=================================='
                            '增加GX-2012的可燃气体的利用率选择启用是以后才能进行可燃气标定

                            If dev.Model = "GX-2012" Then
                                If Not mdlCalibrationStation.isEnableHC(k, dev) Then Continue For '未启用可燃氧气传感器进行下一循环比较
                            End If
                            '=================================================================================='

                            For l As Int32 = 0 To Cnt - 1
                                If Not (dgvGasGroup.Item(index, l).Value Is DBNull.Value) Then
                                    If dgvGasGroup.Item(index, l).Value <> "---(---)" Then
                                        If (mdlCalibrationStation.IsSameGas(dgvGasGroup.Item(index, l).Value, mdlCalibrationStation.g_ClsOther.GasNameAndUnitStr(Trim(dev.Name.Read.Data(k)), mdlCalibrationStation.g_ClsOther.CodeUnitStr(CType(dev.Unit.Read.Data(k), Integer)), dev.AutoCALDensity.Read.SensorValue(k), dev.Point.Read.Point(k)))) Then
                                            ' The first matching sensor is appended after "=" and
                                            ' later ones after "+", so a cell "X" with CO and H2S
                                            ' matching becomes "X=CO+H2S". Exit For keeps one
                                            ' sensor from being appended twice.
                                            dgvGasGroup.Item(index, j).Value = dgvGasGroup.Item(index, j).Value & tmp & Trim(dev.Name.Read.Data(k))
                                            tmp = "+"
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next l
                        End If
                    Next k
                End If
            Next

        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Creates a checkbox named "chk" &amp; col and a label named "chkGas" &amp; col for each data
    ''' column. tmpclr, btnOK_Click and Paint find them by these names, so the names must stay in
    ''' step.
    ''' </summary>
    Private Sub initCheckBox()
        Dim Position As Drawing.Point
        Dim size As Drawing.Size

        Dim bln As Boolean = False

        size.Width = 50 : size.Height = 15
        For col As Int16 = 1 To dgvGasGroup.Columns.Count - 1
            Dim chkGas As New CheckBox
            Dim lblGas As New Label

            ' The column's left edge is grid left plus the widths of all earlier columns. Grid
            ' left 10 and column 0 width 100 put column 1 at 110, and its checkbox at 110 +
            ' width/2 - 5.
            Position.X = dgvGasGroup.Left
            For j As Int16 = 0 To col - 1
                Position.X = Position.X + dgvGasGroup.Columns(j).Width
            Next j

            chkGas.AutoSize = True
            chkGas.Text = ""
            chkGas.Checked = True
            Position.X = Position.X + (dgvGasGroup.Columns(col).Width / 2) - 5
            Position.Y = dgvGasGroup.Top - 17
            chkGas.Location = Position
            chkGas.TextAlign = ContentAlignment.MiddleCenter

            chkGas.Name = "chk" & col
            Me.Controls.Add(chkGas)

            size.Width = dgvGasGroup.Columns(col).Width
            lblGas.Size = size

            Position.X = dgvGasGroup.Left
            For j As Int16 = 0 To col - 1
                Position.X = Position.X + dgvGasGroup.Columns(j).Width
            Next
            Position.Y = dgvGasGroup.Top - (lblGas.Height * 2)
            lblGas.Location = Position
            lblGas.AutoSize = False
            lblGas.TextAlign = ContentAlignment.MiddleCenter

            lblGas.Name = "chkGas" & col
            ' Columns without "STD=" are second gases. They start unchecked unless there are
            ' exactly two data columns and ElemNumbers leaves only the span flag set.
            If InStr(mdlCalibrationStation.dtbGasGroup.Columns(col).Caption, "STD=") = 0 Then
                lblGas.Text = "GAS2"

                Dim isMoreZero, isMoreSpan, isMoreCali As Boolean
                isMoreZero = False : isMoreSpan = False : isMoreCali = False
                mdlCalibrationStation.ElemNumbers(isMoreZero, isMoreSpan, isMoreCali)
                If ((dgvGasGroup.Columns.Count = 3) And isMoreSpan = True And isMoreZero = False And isMoreCali = False) Then
                    chkGas.Checked = True
                Else
                    chkGas.Checked = False
                End If
            Else
                lblGas.Text = "GAS1"
                ' With no mixtures the standard-gas column is hidden, and its checkbox is hidden,
                ' disabled and unchecked, so btnOK_Click treats it as not selected.
                If mdlCalibrationStation.g_MixCnt = 0 Then
                    dgvGasGroup.Columns(col).Width = 0
                    dgvGasGroup.Columns(col).Visible = False

                    lblGas.Visible = False

                    chkGas.Checked = False
                    chkGas.Enabled = False
                    chkGas.Visible = False
                End If
            End If

            Me.Controls.Add(lblGas)

            ' bln is set only after the first GAS2 column, so that column gets an arrow and each
            ' later GAS2 column gets the red "Change GAS2" label.
            If lblGas.Text = "GAS2" AndAlso bln = True Then
                Dim lblChg As New Label
                lblChg.Size = size
                ' Position.X is still the column's left edge from the label, so subtracting half
                ' the column width centres this label on the boundary with the previous column.
                Position.X = Position.X - (dgvGasGroup.Columns(col).Width / 2)
                Position.Y = dgvGasGroup.Top - lblChg.Height
                lblChg.Location = Position
                lblChg.AutoSize = False
                lblChg.TextAlign = ContentAlignment.MiddleCenter
                lblChg.Name = "chg" & col
                lblChg.Text = "Change GAS2"
                lblChg.ForeColor = System.Drawing.Color.Red

                Me.Controls.Add(lblChg)
            Else
                If col > 1 Then
                    Dim lblChg As New Label
                    lblChg.Size = size
                    Position.X = Position.X - (dgvGasGroup.Columns(col).Width / 2)
                    Position.Y = dgvGasGroup.Top - lblChg.Height
                    lblChg.Location = Position
                    lblChg.AutoSize = False
                    lblChg.TextAlign = ContentAlignment.MiddleCenter
                    lblChg.Name = "chg" & col
                    lblChg.Text = "->"
                    lblChg.ForeColor = System.Drawing.Color.Red
                    ' The arrow follows the checkbox's visibility, so it disappears with a hidden
                    ' standard-gas column.
                    lblChg.Visible = chkGas.Visible
                    Me.Controls.Add(lblChg)
                End If
            End If

            If lblGas.Text = "GAS2" Then bln = True
        Next col
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Exceptions from closing and disposing are swallowed, and the dialog result stays
            ' Cancel.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            Me.Dispose()

        Catch ex As Exception

        End Try
    End Sub
    Private Sub tmpclr()
        Dim lblGas As Label
        Dim chkGas As CheckBox
        Dim tmp As String = ""
        ' Controls are looked up by name for each column; a missing one gives Nothing and is
        ' skipped.
        For col As Int32 = 1 To dgvGasGroup.Columns.Count - 1
            lblGas = CType(Me.Controls.Item("chkGas" & col), Label)
            If Not lblGas Is Nothing Then
                tmp = lblGas.Text
                Me.Controls.Remove(lblGas)
                lblGas.Dispose()
            End If
            chkGas = CType(Me.Controls.Item("chk" & col), CheckBox)
            If Not chkGas Is Nothing Then
                tmp = chkGas.Text
                Me.Controls.Remove(chkGas)
                chkGas.Dispose()
            End If
        Next col
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim msg As String
        ' Captions are saved per column index, with index 0 unused, so that Cancel on the
        ' confirmation can restore them.
        Dim savedCaps(dgvGasGroup.Columns.Count - 1) As String
        ' The wet/dry flags are captured before any change below, for the same restore.
        Dim savedZero As Object = mdlCalibrationStation.g_SHisDryGasZero
        Dim savedSpan As Object = mdlCalibrationStation.g_SHisDryGasSpan

        Try
            Dim Index1 As Int16 = 0
            Dim Index2 As Int16 = 0
            Dim SolenoidNo1 As Int16 = -1
            Dim SolenoidNo2 As Int16 = -1
            Dim isSelectGas As Boolean = False
            ' At least one column must be checked; otherwise a message is shown and the dialog
            ' stays open with nothing changed.
            For col As Int16 = 1 To dgvGasGroup.Columns.Count - 1
                Dim chkGas As CheckBox = CType(Me.Controls.Item("chk" & col), CheckBox)
                If chkGas.Checked = True Then
                    isSelectGas = True
                End If
            Next
            If isSelectGas = False Then
                MsgBox(mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message119"))
                Return
            End If

            For col As Int16 = 1 To dgvGasGroup.Columns.Count - 1
                ' When the combustible-gas ppm column is not selected, both wet/dry flags become
                ' -1, the same value Load uses when that column is absent.
                If (InStr(mdlCalibrationStation.dtbGasGroup.Columns(col).Caption, "CH4") Or InStr(mdlCalibrationStation.dtbGasGroup.Columns(col).Caption, "i-C4H10")) AndAlso InStr(mdlCalibrationStation.dtbGasGroup.Columns(col).Caption, "ppm") Then
                    Dim chkGas As CheckBox = CType(Me.Controls.Item("chk" & col), CheckBox)
                    If chkGas.Checked = False Then
                        mdlCalibrationStation.g_SHisDryGasZero = -1
                        mdlCalibrationStation.g_SHisDryGasSpan = -1
                    End If
                    Exit For
                End If
            Next

            For col As Int16 = 1 To dgvGasGroup.Columns.Count - 1
                Dim chkGas As CheckBox = CType(Me.Controls.Item("chk" & col), CheckBox)
                savedCaps(col) = mdlCalibrationStation.dtbGasGroup.Columns(col).Caption

                ' An unchecked gas is passed on by blanking its caption in the shared dtbGasGroup
                ' before setSolenoidGas runs. These caption changes and the -1 flags above are
                ' made before the confirmation prompt; answering Cancel there restores them and
                ' leaves the dialog open.
                If chkGas.Checked = False Then
                    '气体未选择

                    mdlCalibrationStation.dtbGasGroup.Columns(col).Caption = ""
                Else
                    mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, mdlCalibrationStation.dtbGasGroup.Columns(col).Caption)
                End If
            Next
            ' Called with both solenoid numbers at -1, once the captions reflect the selection.
            Call mdlCalibrationStation.setSolenoidGas(SolenoidNo1, SolenoidNo2)
        Catch ex As Exception
            ' After an exception the handler returns with the dialog still open and no
            ' confirmation prompt.
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return
        End Try
        ' m_type from Load picks the bump or calibration confirmation text.
        If m_type = 1 Then
            msg = mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message033")
        Else
            msg = mdlCalibrationStation.g_ClsAppMessage.GetMessage("Message032")
        End If
        If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            For col As Int16 = 1 To dgvGasGroup.Columns.Count - 1
                mdlCalibrationStation.dtbGasGroup.Columns(col).Caption = savedCaps(col)
            Next
            mdlCalibrationStation.g_SHisDryGasZero = savedZero
            mdlCalibrationStation.g_SHisDryGasSpan = savedSpan
            Return
        End If

        ' Close runs tmpclr through FormClosing, which is only after the checkboxes above have
        ' been read.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Repeats initCheckBox's placement on every paint, so the labels, change labels and checkboxes
    ''' follow the column widths after fill sizing or resizing. Failures are only logged.
    ''' </summary>
    Private Sub frmGasGroup_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim Position As Drawing.Point
        Dim size As Drawing.Size

        size.Width = 50 : size.Height = 15
        Try
            For col As Int16 = 1 To dgvGasGroup.Columns.Count - 1
                size.Width = dgvGasGroup.Columns(col).Width
                Dim lblGas As Label = CType(Me.Controls.Item("chkGas" & col), Label)
                Position.X = dgvGasGroup.Left
                For j As Int16 = 0 To col - 1
                    Position.X = Position.X + dgvGasGroup.Columns(j).Width
                Next
                Position.Y = dgvGasGroup.Top - (lblGas.Height * 2)
                lblGas.Location = Position
                lblGas.Size = size

                ' The "chg" label is optional, and column 1 never has one.
                lblGas = CType(Me.Controls.Item("chg" & col), Label)
                If Not lblGas Is Nothing Then
                    Position.X = Position.X - (dgvGasGroup.Columns(col).Width / 2)
                    Position.Y = dgvGasGroup.Top - (lblGas.Height)
                    lblGas.Size = size
                    lblGas.Location = Position
                End If
                Dim chkGas As CheckBox = CType(Me.Controls.Item("chk" & col), CheckBox)
                Position.X = dgvGasGroup.Left
                For j As Int16 = 0 To col - 1
                    Position.X = Position.X + dgvGasGroup.Columns(j).Width
                Next
                Position.X = Position.X + (dgvGasGroup.Columns(col).Width / 2) - 5
                Position.Y = dgvGasGroup.Top - 17
                chkGas.Location = Position
            Next
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Wired only to the wet zero button, so it fires whenever that button gains or loses its
    ''' check. It sets the zero flag to 1 when the dry button is checked and 0 otherwise.
    ''' </summary>
    Private Sub rdoWet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoWetZero.CheckedChanged
        If rdoDryZero.Checked = True Then
            mdlCalibrationStation.g_SHisDryGasZero = 1
        Else
            mdlCalibrationStation.g_SHisDryGasZero = 0
        End If
    End Sub

    ''' <summary>
    ''' The same rule for the span flag: 1 when the dry span button is checked, else 0.
    ''' </summary>
    Private Sub rdoWetSpan_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoWetSpan.CheckedChanged
        If rdoDrySpan.Checked = True Then
            mdlCalibrationStation.g_SHisDryGasSpan = 1
        Else
            mdlCalibrationStation.g_SHisDryGasSpan = 0
        End If
    End Sub
End Class
