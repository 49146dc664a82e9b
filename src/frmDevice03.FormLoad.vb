' Loads the device form, fills its sensor grid from the PORT record selected by m_ID, and asks for
' confirmation before a modified form closes. The Load handler sets up the form, then calls
' initSensor. initSensor reads one record, calls SensorSetup to build the 14 grid columns, adds
' one row and locks some cells. RefreshDevice runs after that. m_DoneFormLoad is False while these
' steps run and becomes True only once Load finishes.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO.File

Imports System.Drawing.Drawing2D

Imports DockingE2.DataGridViewDisableComboBoxColumn
Imports DockingE2.General

Imports System.Math

Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns m_ID, which is the key initSensor uses to pick the PORT record.
    ''' </summary>
    Public ReadOnly Property Id() As Integer
        Get
            Return m_ID
        End Get
    End Property

    Private Sub frmInstrumentSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim minimumSize As Size

        ' Stays False while controls and the grid are being filled, and is set True only at the
        ' end of Load.
        m_DoneFormLoad = False

        Cursor.Current = Cursors.WaitCursor

        ' The size at load time becomes the minimum, so the user can enlarge the form but not
        ' shrink it below that size.
        minimumSize.Width = Me.Width
        minimumSize.Height = Me.Height

        Me.MinimumSize = minimumSize

        Me.Font = g_Setting.Font

        btnViewLogs.Image = New Bitmap(IO.File.OpenRead(Application.StartupPath & "\bmp\MainLog.gif"))

        ' Clearing the pages and re-adding them leaves exactly these two tab pages, in this order.
        tabInstrument.TabPages.Clear()
        tabInstrument.TabPages.Add(tpgParameterSetting)
        tabInstrument.TabPages.Add(tpgSensorSetting)

        ' The grid columns are created inside initSensor (through SensorSetup), so the column 13
        ' check and the current-cell selection below depend on this call running first.
        initSensor()
        RefreshDevice()

        ' Column 13 is BUMP_DATE. The count guard covers a grid that has no columns because
        ' initSensor failed before SensorSetup ran.
        If Me.dgvSensor.Columns.Count > 13 Then
            Me.dgvSensor.Columns(13).Visible = Me.chkBumpFunction.Checked
        End If

        ' Puts the current cell on the Warning column of the first row, but only if a row was
        ' actually added.
        If dgvSensor.Rows.Count > 0 Then
            dgvSensor.CurrentCell = dgvSensor.Item(1, 0)
        End If

        Me.Icon = New System.Drawing.Icon(Application.StartupPath & "\bmp\GP-03.ico")
        Me.Text = txtHeaderSerialNo.Text

        Cursor.Current = Cursors.Default

        m_DoneFormLoad = True
    End Sub

    ''' <summary>
    ''' Prompts only when m_IsModify or m_IsModifyComment is set. Cancel keeps the form open. OK
    ''' lets it close and turns polling back on for the cradle of the device whose serial number is
    ''' in the header, if such a device is found.
    ''' </summary>
    Private Sub frmDevice_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim Message As String
        Dim Result As DialogResult
        Dim Device As BaseDevice

        If m_IsModify Or m_IsModifyComment Then
            Message = g_ClsAppMessage.GetMessage("Message056")

            Result = MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If Result = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
            Else
                Device = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
                If Device IsNot Nothing Then
                    Device.Cradle.EnablePolling = True
                End If
            End If
        End If
    End Sub

    Private Sub initSensor()
        Dim DR As OleDbDataReader
        Dim Sql As String
        Dim Message As String
        Dim I As Integer
        Dim ReadCount As Integer

        Dim Row() As String

        Dim OleDbCon As OleDbCon = Nothing
        Try
            ' The connection opened here is released in the Finally block, on both success and
            ' failure.
            OleDbCon = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            Sql = "SELECT "

            ' The loop runs once with I = 1 and selects 14 fields in a fixed order, GASNAME1
            ' through CHANNEL_MAP1. IIf leaves the comma off the last field. The reads below use
            ' column positions, so this order must not change.
            For I = 1 To 1
                Sql &= "GASNAME" & I & ","
                Sql &= "FULL_SCALE" & I & ","
                Sql &= "POINT" & I & ","
                Sql &= "DIGIT" & I & ","
                Sql &= "UNIT" & I & ","
                Sql &= "WARNING" & I & ","
                Sql &= "ALARM" & I & ","

                Sql &= "STEL" & I & ","
                Sql &= "TWA" & I & ","
                Sql &= "AUTO_CAL" & I & ","
                Sql &= "CAL_DATE" & I & ","

                Sql &= "SENSOR_TYPE" & I & ","
                Sql &= "BUMP_DATE" & I & ","

                Sql &= "CHANNEL_MAP" & I & IIf(I = 1, "", ",")
            Next I

            Sql &= " FROM PORT"

            Sql &= "  WHERE ID = " & m_ID

            DR = OleDbCon.SelectSql(Sql)

            DR.Read()

            ' Builds the columns before Row is sized from the column count. Without this call, Row
            ' would have no matching cells.
            SensorSetup()

            ReadCount = 14

            ReDim Row(dgvSensor.Columns.Count - 1)
            For I = 0 To 0 'Had done for G only (Since User only have permission for G)
                ' A gas name of "---" is treated as no sensor. The name cell shows "---(---)", and
                ' the auto-cal, calibration date and bump date cells get the NODATA formatting.
                If DR.GetValue(I * ReadCount) = "---" Then
                    Row(0) = "---(---)"
                Else
                    ' The sensor cell combines the gas name with the full scale, formatted with
                    ' the record's decimal point, and the unit text in parentheses.
                    Row(0) = DR.GetValue(I * ReadCount) & "(" & g_ClsOther.GasValueAtFormat(DR.GetValue(I * ReadCount + 1), DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & g_ClsOther.CodeUnitStr(DR.GetValue(I * ReadCount + 4)) & ")"
                End If
                ' Warning, alarm, STEL and TWA are all formatted with the same POINT field,
                ' ordinal 2.
                Row(1) = g_ClsOther.GasValueAtFormat(DR.GetValue(I * ReadCount + 5), DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Row(2) = g_ClsOther.GasValueAtFormat(DR.GetValue(I * ReadCount + 6), DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Row(3) = g_ClsOther.GasValueAtFormat(DR.GetValue(I * ReadCount + 7), DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Row(4) = g_ClsOther.GasValueAtFormat(DR.GetValue(I * ReadCount + 8), DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                If DR.GetValue(I * ReadCount) = "---" Then
                    Row(5) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    Row(6) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Else
                    Row(5) = g_ClsOther.GasValueAtFormat(DR.GetValue(I * ReadCount + 9), DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                    ' Format "G" shows the calibration date as a general date and time.
                    Row(6) = Format(DR.GetValue(I * ReadCount + 10), "G")
                End If
                ' Columns 7 to 12 keep the raw field values next to the formatted text.
                ' SensorSetup hides these columns.
                Row(7) = DR.GetValue(I * ReadCount + 1)
                Row(8) = DR.GetValue(I * ReadCount + 2)
                Row(9) = DR.GetValue(I * ReadCount + 3)
                Row(10) = DR.GetValue(I * ReadCount + 4)
                Row(11) = DR.GetValue(I * ReadCount + 11)
                Row(12) = DR.GetValue(I * ReadCount + 0)

                If DR.GetValue(I * ReadCount) = "---" Then
                    Row(13) = g_ClsOther.GasValueAtFormat(enumGasEventNODATA, DR.GetValue(I * ReadCount + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                Else
                    Row(13) = Format(DR.GetValue(I * ReadCount + 12), "G")
                End If

                dgvSensor.Rows.Add(Row)
            Next I

            DR.Close()

            cmbSensor.Visible = False

            ' Each row gets header-coloured, read-only cells for the name, the calibration date
            ' and the bump date. STEL and TWA are also locked unless the sensor type is 2.
            For I = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(I).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                dgvSensor.Rows(I).Cells(6).ReadOnly = True
                dgvSensor.Rows(I).Cells(6).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                ' Row(11) holds the type of the last row built, which with a single row is that
                ' row's type. For example, type 1 locks and greys columns 3 and 4, while type 2
                ' leaves them as they are.
                If CDbl(Row(11)) <> 2 Then
                    dgvSensor.Rows(I).Cells(3).ReadOnly = True
                    dgvSensor.Rows(I).Cells(3).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    dgvSensor.Rows(I).Cells(4).ReadOnly = True
                    dgvSensor.Rows(I).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If

                dgvSensor.Rows(I).Cells(13).ReadOnly = True
                dgvSensor.Rows(I).Cells(13).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
            Next
        Catch ex As Exception
            ' Any exception is logged with its stack trace and a general error message is shown.
            ' The grid keeps whatever was added before the failure.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            If OleDbCon IsNot Nothing Then
                OleDbCon.Disconnect()
                OleDbCon = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the grid layout. The column positions set here must match the Row indexes used in
    ''' initSensor.
    ''' </summary>
    Private Sub SensorSetup()
        Dim I As Integer

        With dgvSensor
            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False

            .ColumnHeadersVisible = True
            .RowHeadersVisible = False

            ' The grid starts out read-only as a whole, and users cannot add, delete or resize
            ' rows.
            .ReadOnly = True

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Setting ColumnCount to 14 creates plain text columns at positions 0 to 13.
            .ColumnCount = 14

            .Columns(0).Name = "SensorFullName"
            .Columns(0).HeaderText = "Sensor"
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(0).ReadOnly = True

            .Columns(1).Name = "Warning"
            .Columns(2).Name = "Alarm"
            .Columns(3).Name = "STEL"
            .Columns(4).Name = "TWA"
            .Columns(5).Name = "AUTO_CAL"
            .Columns(5).HeaderText = "Auto Cal."

            .Columns(6).Name = "CAL_DATE"
            .Columns(6).HeaderText = "Last Calibration"

            .Columns(7).Name = "FULL_SCALE"
            .Columns(8).Name = "POINT"
            .Columns(9).Name = "DIGIT"
            .Columns(10).Name = "UNIT"
            .Columns(11).Name = "SENSOR_TYPE"

            .Columns(12).Name = "GASNAME"

            .Columns(13).Name = "BUMP_DATE"
            .Columns(13).HeaderText = "Last Bump test"

            ' Count - 2 is 12, so this hides columns 7 to 12 and leaves column 13 to the checkbox
            ' test below.
            For I = 7 To .Columns.Count - 2 'THIS LINE IS DISPLAY ONLY BUMP_DATE FIELD ONLY

                .Columns(I).Visible = False
            Next I

            ' This only hides the column. The Load handler later sets its visibility from the
            ' checkbox either way.
            If Me.chkBumpFunction.Checked = False Then .Columns(13).Visible = False

            ' Turns off sorting by header click on every column.
            For I = 0 To .ColumnCount - 1
                .Columns(I).SortMode = DataGridViewColumnSortMode.NotSortable
            Next I
        End With
    End Sub
End Class
