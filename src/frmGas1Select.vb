' Lets the operator choose which gases make up the standard (GAS1) cylinder for the docked devices
' in bump or calibration standby, and turns that choice into the shared dtbGasGroup table. On
' load, BackGroundSetup picks the mode, calls getGasGroup and checks whether M_STDGAS has any
' rows. initGrid then lists each gas named in the first g_MixCnt rows of dtbGasGroup with a
' checkbox, and checkStdGas applies the stored or default choices. On OK, BackGroundOk counts the
' checked rows into g_MixCnt and setGasGroup rebuilds dtbGasGroup from the grid. When exactly one
' STD= column results, saveStdGas writes each row's choice back to M_STDGAS.
Option Explicit On

Imports System.Windows.Forms
Imports System.Data.OleDb

Imports DockingE2.General

Public Class frmGas1Select
    ''' <summary>
    ''' Execution mode taken from the first cradle whose device is in bump or calibration standby;
    ''' it is read by setGasGroup and isSTDGasName. If no device is in either state, it keeps its
    ''' previous value, which starts at 0.
    ''' </summary>
    Private m_type As Short

    Private Sub frmGas1Select_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BackGroundSetup()
    End Sub
    ''' <summary>
    ''' Order matters: the mode must be set before getGasGroup, and the grid must be built before
    ''' checkStdGas reads it.
    ''' </summary>
    Friend Sub BackGroundSetup()
        Try

            ' GAS1 Find
            For Each Cradle As BaseCradle In g_Cradles
                Dim Device As BaseDevice = Cradle.Device
                If Device IsNot Nothing Then
                    ' Exit For stops at the first device in either standby state, so when devices
                    ' are in mixed states the cradle order in g_Cradles decides the mode.
                    If Device.Status = BaseDevice.EnumStatus.BumpStandby Then
                        m_type = EXEC_TYPE.TEST
                        Exit For

                    ElseIf Device.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                        m_type = EXEC_TYPE.CALIBRATION
                        Exit For
                    End If
                End If
            Next

            Dim GasRecordMin As Short
            Dim GasRecordMax As Short
            ' GasRecordMin and GasRecordMax are filled by getGasGroup but not read again in this
            ' method.
            getGasGroup(m_type, GasRecordMin, GasRecordMax)

            ' Check database connection
            ' ----------------------------------------------
            Dim StdGasTableEmpty As Boolean = False
            Dim ClsSQL As OleDbCon = Nothing
            Dim Sql As String = ""
            Dim Check As Object

            Try

                ' Each database step opens its own OleDbCon, and the Finally below disconnects it
                ' even when the query throws.
                ClsSQL = New OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)

                Sql = "SELECT COUNT(*) FROM M_STDGAS "
                Check = ClsSQL.SelectSqlScalar(Sql)
                ' StdGasTableEmpty is True only when M_STDGAS has no rows. In that case defaults come
                ' from the "STD=" captions. Otherwise checkStdGas applies the stored choices. If
                ' the query throws, the outer handler logs it and the grid is not built.
                If Check Is DBNull.Value OrElse Check = Nothing OrElse Check = 0 Then
                    StdGasTableEmpty = True
                End If

            Finally
                If ClsSQL IsNot Nothing Then
                    ClsSQL.Disconnect()
                End If
            End Try

            initGrid(StdGasTableEmpty)
            If StdGasTableEmpty = False Then
                checkStdGas()
            End If

        Catch ex As Exception
            ' Any failure during setup is only logged; the form still shows, with whatever grid
            ' state was reached.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one grid row per distinct gas text found in dtbGasGroup and sets the first checks and
    ''' locks. STD_Check True means M_STDGAS is empty, so defaults come from the STD= captions and
    ''' from HC(%LEL) gases.
    ''' </summary>
    Private Sub initGrid(ByVal STD_Check As Boolean)

        Try

            With dgvGas1Select
                .AllowUserToResizeRows = False
                .AllowUserToResizeColumns = False

                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ColumnHeadersVisible = True
                .RowHeadersVisible = False

                .ReadOnly = False

                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                '-------------------------------------------------
                .Columns.Clear()
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' Column 0 holds the gas text and is read elsewhere by the name "Gas"; the
                ' checkbox column added below is read by the name "Check", and its state drives
                ' BackGroundOk, setGasGroup and saveStdGas.
                .ColumnCount = 1
                .Columns(0).Name = "Gas"
                .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns(0).ReadOnly = True
                .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

                .EditMode = DataGridViewEditMode.EditOnEnter

                .Rows.Clear()

                Dim TempColumn As New DataGridViewCheckBoxColumn()
                TempColumn.HeaderText = "GAS1"
                .Columns.Add(TempColumn)
                .Columns(1).Name = "Check"
                .Columns(1).ReadOnly = False

                ' -----------------------------------------------------'
                Dim Device As BaseDevice = Nothing
                Dim DataRowSource As DataRow = Nothing
                Dim DataRowDes As DataRow = Nothing
                ' CompactMode turns on if any docked device is a GX-2012, whatever its status, and
                ' then the CH4 vol% limit further down applies to every row.
                Dim CompactMode As Boolean = False
                Dim CalibrationValue_New As String = ""
                Dim CalibrationValue_Separator As String = ""

                For Each Cradle As BaseCradle In g_Cradles
                    Device = Cradle.Device
                    If Device IsNot Nothing Then
                        If Device.Model = "GX-2012" Then
                            CompactMode = True
                        End If

                        ' Only standby devices on an SDM-2009 or SDM-03 cradle with a single
                        ' solenoid contribute. CalibrationValue_New is not reset between devices,
                        ' so it collects text from all such devices and is used only as text to
                        ' search in.
                        If (Device.Status = BaseDevice.EnumStatus.BumpStandby Or _
                            Device.Status = BaseDevice.EnumStatus.CalibrationStandby) AndAlso _
                            (Device.Cradle.Model = "SDM-2009" Or Device.Cradle.Model = "SDM-03") AndAlso Device.Cradle.SolenoidCount = 1 Then

                            If (Device.Cradle.Model = "SDM-2009" Or Device.Cradle.Model = "SDM-03") AndAlso Device.Cradle.SolenoidCount = 1 Then
                                CalibrationValue_Separator = ""

                                ' Sensors with a GasCombination value of 0 or below are skipped.
                                ' Example: two active sensors whose strings are G1 and G2 give
                                ' "G1+G2".
                                For SensorCount As Integer = 0 To Cradle.Device.SensorCmdCount - 1
                                    If Device.GasCombination.Read.Sensor(SensorCount) > 0 Then
                                        CalibrationValue_New = CalibrationValue_New & CalibrationValue_Separator & g_ClsOther.GasNameAndUnitStr(Trim(Device.Name.Read.Data(SensorCount)), g_ClsOther.CodeUnitStr(Device.Unit.Read.Data(SensorCount)), Device.AutoCALDensity.Read.SensorValue(SensorCount), Device.Point.Read.Point(SensorCount))
                                        CalibrationValue_Separator = "+"
                                    End If
                                Next
                            End If

                        End If
                    End If
                Next

                ' The outer loop walks the gas columns and skips column 0; the inner loop reads
                ' only the first g_MixCnt rows, so that count must fit the table before this runs.
                For iIndex2 As Int16 = 1 To CType(dtbGasGroup.Columns.Count - 1, Int16)
                    For iIndex1 As Int16 = 0 To CType(g_MixCnt - 1, Int16)
                        DataRowSource = dtbGasGroup.Rows(iIndex1)

                        If DataRowSource.Item(iIndex2) IsNot DBNull.Value Then
                            ' iGasRow defaults to the last grid row and is only reassigned for
                            ' non-empty text, so the rules below act on the last row when the cell
                            ' is empty.
                            Dim iGasRow As Integer = .Rows.Count - 1
                            If DataRowSource.Item(iIndex2) <> "" Then
                                Dim b_GasExist As Boolean = False
                                ' Linear search by gas text, so a gas that appears in several
                                ' columns or rows gets a single grid row.
                                For i As Integer = 0 To .Rows.Count - 1
                                    If .Rows(i).Cells(0).Value = DataRowSource.Item(iIndex2) Then
                                        b_GasExist = True
                                        iGasRow = i
                                    End If

                                Next
                                If Not b_GasExist Then

                                    .Rows.Add()
                                    iGasRow = .Rows.Count - 1
                                    .Rows(.Rows.Count - 1).Cells(0).Value = DataRowSource.Item(iIndex2)
                                    ' A new row starts checked only when defaults apply and the
                                    ' column it was first found in has a caption containing
                                    ' "STD=".
                                    If STD_Check AndAlso InStr(dtbGasGroup.Columns(iIndex2).Caption, "STD=") <> 0 Then
                                        .Rows(.Rows.Count - 1).Cells(1).Value = True
                                    End If
                                Else
                                    ' pass it is already added
                                End If

                                ' This is a substring match: any gas text contained in the joined
                                ' calibration string is checked and locked, so the user cannot
                                ' clear it.
                                If InStr(CalibrationValue_New, CStr(DataRowSource.Item(iIndex2))) <> 0 Then
                                    .Rows(iGasRow).Cells(1).Value = True
                                    .Rows(iGasRow).Cells(1).ReadOnly = True
                                End If
                            End If


                            ' InStr returns a position, so Or-ing the two results is non-zero when
                            ' either name occurs. Combined with "ppm", this forces the gas
                            ' unchecked and locked, overriding the lock-on above. Example: text
                            ' containing both "CH4" and "ppm" ends unchecked even if it is in
                            ' CalibrationValue_New.
                            If (InStr(CStr(DataRowSource.Item(iIndex2)), "CH4") Or InStr(CStr(DataRowSource.Item(iIndex2)), "i-C4H10")) <> 0 AndAlso _
                                InStr(CStr(DataRowSource.Item(iIndex2)), "ppm") <> 0 Then
                                .Rows(iGasRow).Cells(1).Value = False
                                .Rows(iGasRow).Cells(1).ReadOnly = True
                            Else ' To Check only HC
                                If STD_Check Then
                                    Dim pCalibrationCylinder As String = ""
                                    Dim pCalibrationCylinderVal As Single
                                    ' The HC(%LEL) default applies only when M_STDGAS is empty and
                                    ' the gas is not ppm CH4 or i-C4H10. It compares the
                                    ' name-and-unit part that PickupNumeric returns, not the full
                                    ' text.
                                    g_ClsOther.PickupNumeric(CStr(DataRowSource.Item(iIndex2)), pCalibrationCylinder, pCalibrationCylinderVal)
                                    If pCalibrationCylinder = "HC(%LEL)" Then
                                        .Rows(iGasRow).Cells(1).Value = True
                                    End If
                                End If

                            End If

                            ' Runs last, so in a GX-2012 setup a CH4(vol%) gas with a value above
                            ' 5 ends unchecked and locked whatever earlier steps set; a value of
                            ' exactly 5 stays editable.
                            If CompactMode Then
                                Dim pCalibrationCylinder As String = ""
                                Dim pCalibrationCylinderVal As Single
                                g_ClsOther.PickupNumeric(CStr(DataRowSource.Item(iIndex2)), pCalibrationCylinder, pCalibrationCylinderVal)
                                If pCalibrationCylinder = "CH4(vol%)" AndAlso pCalibrationCylinderVal > 5 Then
                                    .Rows(iGasRow).Cells(1).ReadOnly = True
                                    .Rows(iGasRow).Cells(1).Value = False
                                End If
                            End If
                        End If
                    Next
                Next

            End With
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try

            ' Any exception from closing or disposing is swallowed without logging.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Me.Dispose()

        Catch ex As Exception

        End Try
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' gas1 and gas2 are computed and discarded on this path; only the side effects of
        ' BackGroundOk matter here (g_MixCnt, dtbGasGroup, M_STDGAS and closing the dialog).
        Dim Gas1 As Short
        Dim Gas2 As Short
        BackGroundOk(Gas1, Gas2)

    End Sub

    ''' <summary>
    ''' g_MixCnt must equal the number of checked rows before setGasGroup runs, because setGasGroup
    ''' scans that many header rows of dtbGasGroup. m_type is detected again in the same way as in
    ''' BackGroundSetup.
    ''' </summary>
    Friend Sub BackGroundOk(ByRef gas1 As Short, ByRef gas2 As Short)
        g_MixCnt = 0 ' Non Post STD GAS

        For ItemCnt As Integer = 0 To dgvGas1Select.Rows.Count - 1
            ' A checkbox value that was never set is Nothing; the comparison then treats that row
            ' as unchecked.
            If dgvGas1Select.Rows(ItemCnt).Cells("Check").Value = True Then
                g_MixCnt += 1S
            End If
        Next

        ' GAS1 Find
        For Each Cradle As BaseCradle In g_Cradles
            Dim Device As BaseDevice = Cradle.Device
            If Device IsNot Nothing Then
                If Device.Status = BaseDevice.EnumStatus.BumpStandby Then
                    m_type = EXEC_TYPE.TEST
                    Exit For

                ElseIf Device.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                    m_type = EXEC_TYPE.CALIBRATION
                    Exit For
                End If
            End If
        Next

        setGasGroup(m_type, gas1, gas2)


        ' gas1 is above 0 only when exactly one column has a caption containing STD=, so -1 (none)
        ' and -2 (several) skip the save. An exception in saveStdGas leaves this method before the
        ' dialog result is set.
        If gas1 > 0 Then
            saveStdGas()
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
        Me.Dispose()


    End Sub


    ''' <summary>
    ''' Rebuilds dtbGasGroup. Column 0 holds serial numbers and column 1 lists each checked gas in
    ''' its own header row. Each unchecked gas gets a column with its name in row 0, and each
    ''' standby device of the given mode adds a row counting its sensors that match each header gas.
    ''' gas1 and gas2 return the column index of the STD column and of the single other column, with
    ''' -1 for none and -2 for several.
    ''' </summary>
    Private Sub setGasGroup(ByVal type As Short, ByRef gas1 As Short, ByRef gas2 As Short)

        Dim DataColumn As DataColumn = Nothing
        Dim DataRow As DataRow = Nothing
        Try
            dtbGasGroup.TableName = "GasGroup"
            ' The table is fully replaced from the grid; from here on it no longer holds what
            ' initGrid read.
            dtbGasGroup.Columns.Clear()

            dtbGasGroup.Columns.Add("Unit SerialNo", System.Type.GetType("System.String"))

            dtbGasGroup.Rows.Clear()

            Dim stdGasCaption As String = "STD="
            Dim i As Short
            Dim gasSeparator As String = ""
            Dim stdGasWithUnit As String = ""
            Dim calGas As String
            Dim stdGasValue As Single


            '*****************************************************
            dtbGasGroup.Columns.Add("STD=", System.Type.GetType("System.String"))


            ' Header rows are the checked gases in grid order, each with a single-space serial;
            ' their number matches the g_MixCnt set by BackGroundOk.
            For i = 0 To CType(dgvGas1Select.Rows.Count - 1, Short)
                If dgvGas1Select.Rows(i).Cells("Check").Value = True Then
                    DataRow = dtbGasGroup.NewRow()
                    DataRow.Item("Unit SerialNo") = " "
                    DataRow.Item("STD=") = dgvGas1Select.Rows(i).Cells("Gas").Value

                    dtbGasGroup.Rows.Add(DataRow)

                    If DataRow.Item("STD=") <> "---(---)" Then
                        g_ClsOther.PickupNumeric(CStr(DataRow.Item("STD=")), stdGasWithUnit, stdGasValue)

                        ' Mid keeps the text before the first "(" and adds the numeric value.
                        ' Example: if PickupNumeric yields "CH4(vol%)" and 50, the segment is
                        ' "CH4(50)", so two checked gases give "STD=CH4(50)+O2(18)". Without a "("
                        ' the length passed to Mid is -1, and the exception goes to the handler
                        ' below.
                        stdGasCaption = stdGasCaption & gasSeparator & Mid(stdGasWithUnit, 1, InStr(stdGasWithUnit, "(") - 1) & "(" & CStr(stdGasValue) & ")"
                    Else
                        stdGasCaption = stdGasCaption & gasSeparator & "---(---)"
                    End If
                    gasSeparator = "+"
                End If
            Next
            ' Only the caption carries the gas list; the column name stays "STD=", and later steps
            ' test captions.
            dtbGasGroup.Columns(1).Caption = stdGasCaption

            ' ****************************************************

            For i = 0 To CType(dgvGas1Select.Rows.Count - 1, Short)
                ' Each unchecked gas other than "---(---)" becomes a column named by its text,
                ' with that text stored in row 0. If no gas was checked, an empty row 0 is created
                ' to hold them.
                If dgvGas1Select.Rows(i).Cells("Check").Value <> True AndAlso dgvGas1Select.Rows(i).Cells("Gas").Value <> "---(---)" Then
                    If dtbGasGroup.Rows.Count = 0 Then
                        DataRow = dtbGasGroup.NewRow()
                        dtbGasGroup.Rows.Add(DataRow)
                    Else
                        DataRow = dtbGasGroup.Rows(0)
                    End If


                    dtbGasGroup.Columns.Add(CStr(dgvGas1Select.Rows(i).Cells("Gas").Value), System.Type.GetType("System.String"))
                    DataRow.Item(dgvGas1Select.Rows(i).Cells("Gas").Value) = dgvGas1Select.Rows(i).Cells("Gas").Value
                End If
            Next

            ' ****************************************************


            Dim MixCnt As Short = 0 ' Non Post STD GAS
            Dim GASGROUPCnt As Integer
            Dim DeviceItem As BaseDevice

            For Each Cradle As BaseCradle In g_Cradles
                DeviceItem = Cradle.Device
                If DeviceItem IsNot Nothing Then
                    ' Device rows follow the header rows, so inside this loop the last table row
                    ' is always the device being processed.
                    If (type = EXEC_TYPE.CALIBRATION And DeviceItem.Status = BaseDevice.EnumStatus.CalibrationStandby) Or _
                        (type = EXEC_TYPE.TEST And DeviceItem.Status = BaseDevice.EnumStatus.BumpStandby) _
                    Then


                        DataRow = dtbGasGroup.NewRow()
                        DataRow.Item("Unit SerialNo") = DeviceItem.SerialNo
                        dtbGasGroup.Rows.Add(DataRow)

                        ' Save Cylinder
                        For iGasId As Short = 0S To CType(Cradle.Device.SensorCmdCount - 1, Short)


                            If DeviceItem.GasCombination.Read.Sensor(iGasId) > 0 Then
                                ' On a GX-2012 a sensor counts only if isEnableHC accepts it; on
                                ' other models every sensor with a positive GasCombination value
                                ' counts.
                                If DeviceItem.Model <> "GX-2012" OrElse isEnableHC(iGasId, DeviceItem) Then


                                    calGas = g_ClsOther.GasNameAndUnitStr(Trim(DeviceItem.Name.Read.Data(iGasId)), _
                                                                          g_ClsOther.CodeUnitStr(DeviceItem.Unit.Read.Data(iGasId)), _
                                                                          DeviceItem.AutoCALDensity.Read.SensorValue(iGasId), _
                                                                          DeviceItem.Point.Read.Point(iGasId))

                                    ' add code 
                                    '1. add to info for each sensor on same index to merge all the sensor
                                    GASGROUPCnt = g_MixCnt
                                    ' With no checked gases g_MixCnt is 0, but row 0 still holds
                                    ' the unchecked-gas columns, so at least one header row is
                                    ' scanned.
                                    If GASGROUPCnt = 0 Then
                                        GASGROUPCnt = 1
                                    End If
                                    For iIndex1 As Short = 0S To CType(GASGROUPCnt - 1, Short)
                                        For iIndex2 As Short = 1S To CType(dtbGasGroup.Columns.Count - 1, Short)
                                            If dtbGasGroup.Rows(iIndex1).Item(iIndex2) IsNot DBNull.Value Then
                                                If IsSameGas(calGas, CStr(dtbGasGroup.Rows(iIndex1).Item(iIndex2))) Then
                                                    DataRow = dtbGasGroup.Rows(dtbGasGroup.Rows.Count - 1)
                                                    If DataRow.Item(iIndex2) Is DBNull.Value Then
                                                        DataRow.Item(iIndex2) = 1
                                                    Else
                                                        DataRow.Item(iIndex2) += 1
                                                    End If

                                                    ' Exit For leaves only the column loop. A sensor
                                                    ' therefore adds at most one count per header row,
                                                    ' but can count once in each of several header rows.
                                                    ' Example: two sensors matching the gas in row 0,
                                                    ' column 1 set that device's column 1 to 2.
                                                    Exit For ' By SensorId ADD InfOR Infirst Sencor

                                                End If
                                            End If
                                        Next
                                    Next


                                End If
                            End If
                        Next '->Save Cylinder

                    End If
                End If
            Next
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

        gas2 = -1
        ' Moves each ppm CH4 or i-C4H10 column in front of the STD column. A blank column is
        ' appended, every column from 1 onward shifts one place right, and the ppm column is
        ' swapped into the emptied column 1; its old slot is then removed. Example by caption:
        ' [Serial, STD=, CH4 ppm, O2] becomes [Serial, CH4 ppm, STD=, O2].
        If InStr(dtbGasGroup.Columns(1).Caption, "STD=") > 0 Then

            For iIndex As Integer = 2 To dtbGasGroup.Columns.Count - 1
                If InStr(dtbGasGroup.Columns(iIndex).Caption, "CH4") Or InStr(dtbGasGroup.Columns(iIndex).Caption, "i-C4H10") Then
                    If InStr(dtbGasGroup.Columns(iIndex).Caption, "ppm") Then


                        dtbGasGroup.Columns.Add()
                        For iIndex4 As Integer = dtbGasGroup.Columns.Count - 1 To 2 Step -1
                            For iIndex5 As Short = 0S To CShort(dtbGasGroup.Rows.Count - 1)
                                DataRow = dtbGasGroup.Rows(iIndex5)
                                Dim tempValue As Object = DataRow.Item(iIndex4)
                                DataRow.Item(iIndex4) = DataRow.Item(iIndex4 - 1)
                                DataRow.Item(iIndex4 - 1) = tempValue
                            Next
                            ' Only values and captions move, not the DataColumn objects, so
                            ' afterwards a column's ColumnName no longer matches its caption; the
                            ' content is described by caption and index only.
                            dtbGasGroup.Columns(iIndex4).Caption = dtbGasGroup.Columns(iIndex4 - 1).Caption
                        Next

                        ' After the shift, the ppm column sits one place further right.
                        iIndex += 1

                        For iIndex3 As Short = 0S To CShort(dtbGasGroup.Rows.Count - 1)
                            DataRow = dtbGasGroup.Rows(iIndex3)
                            Dim tempValue As Object = DataRow.Item(1)
                            DataRow.Item(1) = DataRow.Item(iIndex)
                            DataRow.Item(iIndex) = tempValue
                        Next

                        Dim Temp As String = dtbGasGroup.Columns(1).Caption
                        dtbGasGroup.Columns(1).Caption = dtbGasGroup.Columns(iIndex).Caption
                        dtbGasGroup.Columns(iIndex).Caption = Temp

                        ' The removed column is the emptied slot, so the column count ends where
                        ' it started; the For bound was fixed when the loop began.
                        dtbGasGroup.Columns.RemoveAt(iIndex)
                    End If
                End If
            Next
        End If

        gas1 = -1
        ' Example: captions [Serial, CH4 ppm, STD=...] give gas2 = 1 and gas1 = 2; captions
        ' [Serial, STD=..., A, B] give gas1 = 1 and gas2 = -2.
        For iIndex As Short = 1S To CShort(dtbGasGroup.Columns.Count - 1)
            If InStr(dtbGasGroup.Columns(iIndex).Caption, "STD=") > 0 Then
                If gas1 = -1 Then
                    gas1 = iIndex
                Else
                    gas1 = -2
                End If
            Else
                If gas2 = -1 Then
                    gas2 = iIndex
                Else
                    gas2 = -2
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Stores each listed gas's choice in M_STDGAS as SOLENOID 1 for checked and 2 for unchecked,
    ''' skipping "---(---)" rows. It updates the existing row and inserts a new one when ExecuteSql
    ''' reports 0 for the UPDATE. There is no Catch, so errors propagate to the caller after Finally
    ''' disconnects.
    ''' </summary>
    Private Sub saveStdGas()
        Dim ClsSQL As OleDbCon = Nothing
        Dim Sql As String = ""
        Dim Gas As String
        Dim iret As Integer
        Dim Solenoid As Integer


        Try
            ClsSQL = New OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)
            For iIndex As Integer = 0 To dgvGas1Select.Rows.Count - 1
                Gas = CStr(dgvGas1Select.Rows(iIndex).Cells("Gas").Value)
                If Gas <> "---(---)" Then

                    Solenoid = CInt(IIf(dgvGas1Select.Rows(iIndex).Cells("Check").Value = True, 1, 2))

                    Sql = "UPDATE M_STDGAS SET SOLENOID = "
                    Sql += ClsSQL.Val2SqlStr(Solenoid)
                    Sql += " WHERE GAS = " & ClsSQL.Val2SqlStr(Gas)

                    iret = ClsSQL.ExecuteSql(Sql)

                    If iret = 0 Then
                        Sql = "INSERT INTO M_STDGAS (GAS, SOLENOID) "
                        Sql += " VALUES ("
                        Sql += ClsSQL.Val2SqlStr(Gas) & ","
                        Sql += ClsSQL.Val2SqlStr(Solenoid)
                        Sql += " );"

                        ClsSQL.ExecuteSql(Sql)
                    End If

                End If
            Next

        Finally
            If ClsSQL IsNot Nothing Then
                ClsSQL.Disconnect()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reads SOLENOID for each gas: 1 means checked, any other stored value (saveStdGas writes 2)
    ''' means unchecked, and a missing row falls back to isSTDGasName. Errors propagate to
    ''' BackGroundSetup's handler.
    ''' </summary>
    Private Sub checkStdGas()
        Dim ClsSQL As OleDbCon = Nothing
        Dim Sql As String = ""
        Dim Gas As String
        Dim Result As Object


        Try
            ClsSQL = New OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)
            For iIndex As Integer = 0 To dgvGas1Select.Rows.Count - 1

                ' Rows that initGrid already checked or locked are kept. Only the others take the stored
                ' choice or the default.
                If dgvGas1Select.Rows(iIndex).Cells("Check").Value <> True AndAlso Not dgvGas1Select.Rows(iIndex).Cells("Check").ReadOnly Then

                    Gas = CStr(dgvGas1Select.Rows(iIndex).Cells("Gas").Value)
                    If Gas <> "---(---)" Then

                        Sql = "SELECT SOLENOID FROM M_STDGAS WHERE GAS = " & ClsSQL.Val2SqlStr(Gas)
                        Result = ClsSQL.SelectSqlScalar(Sql)

                        If Result Is DBNull.Value OrElse Result = Nothing Then
                            ' No data in the database stdgas
                            ' if gas is stdgas, check as stdgas
                            ' else do not check
                            If isSTDGasName(Gas) Then
                                dgvGas1Select.Rows(iIndex).Cells("Check").Value = True
                            Else
                                dgvGas1Select.Rows(iIndex).Cells("Check").Value = False
                            End If
                        Else
                            If Result = 1 Then
                                dgvGas1Select.Rows(iIndex).Cells("Check").Value = True
                            Else
                                dgvGas1Select.Rows(iIndex).Cells("Check").Value = False
                            End If
                        End If

                    End If

                End If

            Next

        Finally
            If ClsSQL IsNot Nothing Then
                ClsSQL.Disconnect()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a standby device of the current mode has an active sensor for which
    ''' isSTD holds and whose built gas string equals GasName exactly, unlike the substring test in
    ''' initGrid. If an exception occurs, it is logged and the result stays False.
    ''' </summary>
    Private Function isSTDGasName(ByVal GasName As String) As Boolean
        Dim b_Result As Boolean
        Try
            Dim GasTypeNo As Short = 0
            Dim bSameGas As Boolean = False
            Dim CalValue As String
            For Each Cradle As BaseCradle In g_Cradles
                Dim Device As BaseDevice = Cradle.Device
                If Device IsNot Nothing Then
                    If (m_type = EXEC_TYPE.CALIBRATION And Device.Status = BaseDevice.EnumStatus.CalibrationStandby) Or _
                        (m_type = EXEC_TYPE.TEST And Device.Status = BaseDevice.EnumStatus.BumpStandby) Then

                        For GasSensor As Short = 0S To CType(Cradle.Device.SensorCmdCount - 1, Short)
                            If Device.GasCombination.Read.Sensor(GasSensor) > 0 Then
                                If Device.Model <> "GX-2012" OrElse isEnableHC(GasSensor, Device) Then

                                    CalValue = g_ClsOther.GasNameAndUnitStr(Trim(Device.Name.Read.Data(GasSensor)), g_ClsOther.CodeUnitStr(Device.Unit.Read.Data(GasSensor)), Device.AutoCALDensity.Read.SensorValue(GasSensor), Device.Point.Read.Point(GasSensor))

                                    If isSTD(GasSensor, Device) AndAlso _
                                        CalValue = GasName Then
                                        bSameGas = True
                                        Exit For
                                    End If

                                End If
                            End If
                        Next


                        ' The Exit For above leaves only the sensor loop; this line then leaves
                        ' the cradle loop.
                        If bSameGas Then Exit For
                    End If
                End If
            Next

            b_Result = bSameGas

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

        Return b_Result
    End Function

    ''' <summary>
    ''' Hides the checkbox of locked, unchecked rows by painting only the cell background; this
    ''' covers the ppm CH4 or i-C4H10 rows and the GX-2012 CH4 vol% rows set in initGrid. A Nothing
    ''' value compares equal to False, so a locked cell that was never set is hidden too.
    ''' </summary>
    Private Sub dgvGas1Select_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvGas1Select.CellPainting

        ' Row index -1 is the header row, which keeps its default painting.
        If e.ColumnIndex = 1 AndAlso _
           e.RowIndex >= 0 Then

            If dgvGas1Select.Item(1, e.RowIndex).Value = False AndAlso dgvGas1Select.Item(1, e.RowIndex).ReadOnly = True Then
                e.PaintBackground(e.ClipBounds, True)
                e.Handled = True
            End If
        End If
    End Sub

End Class
