' Fills the port and I/O tab grids of the device form from the database row keyed by m_ID.
' initChannelGas and initGasName each open a connection, select a fixed column list, call their
' setup routine to build the grid columns, then add rows and read values by ordinal position. The
' setup routines must run before any rows are added, because the fill code sizes its row buffer
' from the column count and finds cells by the column names the setup assigns. Cells that do not
' apply to a row are made read-only and painted with the row header background so they look
' disabled. initGasName also sets m_CATOther from the same query.
Imports System.Drawing
Imports System.ComponentModel
Imports DockingE2.General

Partial Public Class frmDevice
    Inherits System.Windows.Forms.Form

#Region "Initialize Valuie - Port tab"
    ''' <summary>
    ''' Loads the seven gas channels of port m_ID into dgvChannel (one checkbox per Ch1–Ch6 taken
    ''' from a bit map) and dgvChannelOther (range, zero and sensor options). On any exception it
    ''' logs, shows the generic Message000 text and leaves the grids as far as they were filled.
    ''' </summary>
    Private Sub initChannelGas()
        Dim msg As String
        Dim rd As OleDb.OleDbDataReader
        Dim con As OleDbCon = Nothing
        Dim strSql As String
        Dim cnt As Integer
        Dim strData() As String
        Dim i, j As Integer
        Dim bolStart, bolEnd, bolOther As Boolean

        Try
            con = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            ' The reader is read by ordinal, so the column order built here is a contract with
            ' every GetValue below. Channel group cnt starts at ordinal (cnt - 1) * 5; for example
            ' cnt = 3 puts GASNAME3 at 10 and CHANNEL_MAP3 at 11.
            strSql = "SELECT "
            cnt = 1
            Do Until cnt > 7
                strSql &= "GASNAME" & cnt & ","                 '0, 5,  10,  15, 20, 25, 30
                strSql &= "CHANNEL_MAP" & cnt & ","             '1, 6,  11,  16, 21, 26, 31
                strSql &= "SENSOR_TYPE" & cnt & ","             '2, 7,  12,  17, 22, 27, 32
                strSql &= "ZERO_FOLLOWER" & cnt & ","           '3, 8,  13,  18, 23, 28, 33
                strSql &= "ZERO_SUPPRESS" & cnt & ","           '4, 9,  14,  19, 24, 29, 34
                cnt = cnt + 1
            Loop

            ' The three OPT groups follow the 35 channel fields, so group k starts at 35 + (k - 1)
            ' * 3.
            cnt = 1
            Do Until cnt > 3
                strSql &= "OPT.TYPE_FLAG" & cnt & ","           '35, 38, 41
                strSql &= "OPT.CHG_CONCENTRATION" & cnt & ","   '36, 39, 42
                strSql &= "OPT.POINT" & cnt & ","               '37, 40, 43
                cnt = cnt + 1
            Loop

            strSql &= "FACTORY.ALTERNATE_RANGE,"                '44
            strSql &= "FACTORY.IR_AUTO_RANGE"                   '45

            ' The three tables are joined on ID and filtered to one device; only the first row is
            ' read.
            strSql &= " FROM PORT, FACTORY, OPT"
            strSql &= "  WHERE PORT.ID = " & m_ID
            strSql &= " AND PORT.ID=FACTORY.ID"
            strSql &= " AND FACTORY.ID=OPT.ID"

            rd = con.SelectSql(strSql)
            ' The return value of Read is not checked; if no row matches, the first GetValue
            ' throws because there is no current row, and control goes to the Catch block.
            rd.Read()

            ' Columns must exist before rows are added: the ReDim below takes its size from the
            ' column count, and dgvChannelOther cells are later found by the SENSOR_TYPE column
            ' name.
            ChannelGasSetup()

            '各行データを生成
            ReDim strData(Me.dgvChannel.Columns.Count - 1)

            ' Each of the seven rows reads its own channel group at ordinal i * 5 (name), i * 5 +
            ' 1 (channel map) and so on.
            For i = 0 To 6
                strData(0) = rd.GetValue(i * 5)

                ' Bit j of CHANNEL_MAP gives the check state of column Ch(j+1). For example a map
                ' of 5 (binary 101) checks Ch1 and Ch3 and clears the other four.
                For j = 0 To 5
                    bolStart = (rd.GetValue(i * 5 + 1) And (2 ^ j)) = 2 ^ j

                    If bolStart Then
                        strData(j + 1) = True
                    Else
                        strData(j + 1) = False
                    End If
                Next

                ' The same strData buffer is reused for each row; every element is overwritten
                ' before the next Add.
                Me.dgvChannel.Rows.Add(strData)
                ' Row headers are hidden, so the name cell is given the header colour to act as
                ' one.
                Me.dgvChannel.Item(0, i).Style.BackColor = dgvChannel.RowHeadersDefaultCellStyle.BackColor
            Next

            ' Seven empty rows are created first, and each cell is then set by column index or
            ' name.
            Me.dgvChannelOther.Rows.Add(7)
            For i = 0 To 6
                Me.dgvChannelOther.Item(0, i).Value = rd.GetValue(i * 5)
                Me.dgvChannelOther.Item("SENSOR_TYPE", i).Value = rd.GetValue(i * 5 + 2)
                ' Only rows 1 to 3 take an Alternate Ranges value, from bit i of
                ' FACTORY.ALTERNATE_RANGE; for example a value of 6 (binary 110) checks rows 1 and
                ' 2 and clears row 3. The other rows get a locked, greyed cell.
                bolStart = i > 0 And i < 4
                If bolStart Then
                    bolEnd = (rd.GetValue(44) And 2 ^ i) = 2 ^ i
                    If bolEnd Then
                        Me.dgvChannelOther.Item(1, i).Value = True
                    Else
                        Me.dgvChannelOther.Item(1, i).Value = False
                    End If
                Else
                    Me.dgvChannelOther.Item(1, i).ReadOnly = True
                    Me.dgvChannelOther.Item(1, i).Style.BackColor = Me.dgvChannelOther.RowHeadersDefaultCellStyle.BackColor
                End If

                ' Row 1 has no zero follower or zero suppress settings, so both cells are locked
                ' and greyed; its Zero Suppress cell is filled with "---" after the loop.
                bolStart = i = 1
                If bolStart Then
                    Me.dgvChannelOther.Item(2, i).ReadOnly = True
                    Me.dgvChannelOther.Item(2, i).Style.BackColor = Me.dgvChannelOther.RowHeadersDefaultCellStyle.BackColor
                    Me.dgvChannelOther.Item(3, i).ReadOnly = True
                    Me.dgvChannelOther.Item(3, i).Style.BackColor = Me.dgvChannelOther.RowHeadersDefaultCellStyle.BackColor
                Else
                    Me.dgvChannelOther.Item(2, i).Value = rd.GetValue(i * 5 + 3)
                    Me.dgvChannelOther.Item(3, i).Value = rd.GetValue(i * 5 + 4)
                End If

                'PID Flag
                bolEnd = rd.GetValue(i * 5 + 2) = SensorTypeEnum.enumSensorPID
                ' For a PID sensor the PID High Range box is checked when the OPT type flag is 0.
                ' Row 4 reads ordinal 35 (TYPE_FLAG1), row 5 reads 38 and row 6 reads 41.
                If bolEnd Then
                    bolOther = rd.GetValue(35 + (i - 4) * 3) = 0
                    If bolOther Then
                        Me.dgvChannelOther.Item(4, i).Value = True
                    End If
                End If

                'IR Auto Range
                bolEnd = rd.GetValue(i * 5 + 2) = SensorTypeEnum.enumSensorIR
                ' For an IR sensor the same OPT type flag, when it is 1, checks IR Auto Range.
                If bolEnd Then
                    bolOther = rd.GetValue(35 + (i - 4) * 3) = 1
                    If bolOther Then
                        Me.dgvChannelOther.Item(5, i).Value = True
                    End If
                    ' IR Change is formatted from the CHG_CONCENTRATION and POINT fields of the
                    ' row's OPT group, at offsets +1 and +2 from its type flag.
                    Me.dgvChannelOther.Item(6, i).Value = g_ClsOther.GasValueAtFormat(rd.GetValue(35 + (i - 4) * 3 + 1), rd.GetValue(35 + (i - 4) * 3 + 2), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
                End If

                Me.dgvChannelOther.Item(0, i).Style.BackColor = Me.dgvChannelOther.RowHeadersDefaultCellStyle.BackColor

                ' The check uses the hidden SENSOR_TYPE cell set above, so only PID rows keep the
                ' normal background in the PID High Range column.
                bolEnd = Me.dgvChannelOther.Item("SENSOR_TYPE", i).Value <> SensorTypeEnum.enumSensorPID
                If bolEnd Then
                    Me.dgvChannelOther.Item(4, i).Style.BackColor = Me.dgvChannelOther.RowHeadersDefaultCellStyle.BackColor
                End If

                ' IR Auto Range and IR Change are greyed on every row, whatever the sensor type.
                Me.dgvChannelOther.Item(5, i).Style.BackColor = Me.dgvChannelOther.RowHeadersDefaultCellStyle.BackColor
                Me.dgvChannelOther.Item(6, i).Style.BackColor = Me.dgvChannelOther.RowHeadersDefaultCellStyle.BackColor

            Next

            Me.dgvChannelOther.Item(3, 1).Value = "---"

            rd.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is disconnected whether or not the load succeeded.
            If con IsNot Nothing Then
                con.Disconnect()
                con = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the columns of both port tab grids: dgvChannel gets the name column plus six checkbox
    ''' columns, and dgvChannelOther gets eight columns whose positions 0 to 7 and names are relied
    ''' on by initChannelGas.
    ''' </summary>
    Private Sub ChannelGasSetup()
        Dim colChannel As DataGridViewCheckBoxColumn
        Dim i As Integer
        Dim colAlternate, colZeroFollower, colPidHigh, colIrAuto As DataGridViewCheckBoxColumn
        Dim j As Integer
        '**************************************
        '*  dgvChannel
        '**************************************
        With Me.dgvChannel

            '-- Property --
            '全体
            .AllowUserToResizeRows = False                                  '行のサイズ変更をさせない
            .AllowUserToResizeColumns = False                               '列のサイズ変更をさせない
            .AllowUserToAddRows = False                                     'ユーザーの行追加を許さない
            .AllowUserToDeleteRows = False                                  'ユーザーの行削除を許さない

            '列ヘッダー
            .ColumnHeadersVisible = True                                    '列ヘッダーの表示をする
            '行ヘッダー
            .RowHeadersVisible = False                                      '行ヘッダーの表示をしない
            '列設定（Column）
            .ReadOnly = True                                                'ユーザーの編集を許さない
            '行設定（Row）
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells '列幅自動調整を行う
            ' Centres all cells; the name column overrides this below with left alignment.
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            '-- Column --
            '作成
            .ColumnCount = 1
            '設定
            .Columns(0).Name = "Item"
            .Columns(0).HeaderText = ""
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(0).ReadOnly = True
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

            '-- Column --
            For i = 1 To 6
                'Colmn
                colChannel = New DataGridViewCheckBoxColumn

                'ﾍｯﾀﾞｰ
                colChannel.HeaderText = Space(7) & "Ch" & i & Space(7)                '文字サイズによってｾﾙｻｲｽﾞが決まるよう、先頭にスペースを入れる

                '追加
                .Columns.Add(colChannel)
                ' Column i is the checkbox just added, because the name column occupies index 0.
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        End With

        '**************************************
        '*  dgvChannelOther
        '**************************************
        With Me.dgvChannelOther

            '-- Property --
            '全体
            .AllowUserToResizeRows = False                                  '行のサイズ変更をさせない
            .AllowUserToResizeColumns = False                               '列のサイズ変更をさせない
            .AllowUserToAddRows = False                                     'ユーザーの行追加を許さない
            .AllowUserToDeleteRows = False                                  'ユーザーの行削除を許さない

            '列ヘッダー
            .ColumnHeadersVisible = True                                    '列ヘッダーの表示をする
            '行ヘッダー
            .RowHeadersVisible = False                                      '行ヘッダーの表示をしない
            '列設定（Column）
            .ReadOnly = True                                                'ユーザーの編集を許さない
            '行設定（Row）
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells '列幅自動調整を行う

            '-- Column --
            '作成
            .ColumnCount = 1
            '設定
            .Columns(0).Name = "Item"
            .Columns(0).HeaderText = ""
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(0).ReadOnly = True
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

            colAlternate = New DataGridViewCheckBoxColumn
            colAlternate.HeaderText = "Alternate Ranges"
            .Columns.Add(colAlternate)
            ' Column names are set after Add because Add places each column at the next index;
            ' index 1 to 6 here must match the cell indexes used in initChannelGas.
            .Columns(1).Name = "Alternate Ranges"

            colZeroFollower = New DataGridViewCheckBoxColumn
            colZeroFollower.HeaderText = "Zero Follower"
            .Columns.Add(colZeroFollower)
            .Columns(2).Name = "Zero Follower"

            ' Zero Suppress is a plain text column, right-aligned to suit numbers, unlike the
            ' checkbox columns around it.
            .Columns.Add("Zero Suppress", "Zero Suppress")
            .Columns(3).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleRight

            colPidHigh = New DataGridViewCheckBoxColumn
            colPidHigh.HeaderText = "PID High Range"
            .Columns.Add(colPidHigh)
            .Columns(4).Name = "PID High Range"
            ' PID High Range and IR Auto Range are display-only even in rows where they hold a
            ' value.
            .Columns(4).ReadOnly = True

            colIrAuto = New DataGridViewCheckBoxColumn
            colIrAuto.HeaderText = "IR Auto Range"
            .Columns.Add(colIrAuto)
            .Columns(5).Name = "IR Auto Range"
            .Columns(5).ReadOnly = True

            .Columns.Add("IR Change", "IR Change")
            .Columns(6).ReadOnly = True
            ' IR Change is greyed for the whole column through its default style.
            .Columns(6).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor

            ' The hidden SENSOR_TYPE column keeps the raw sensor type for each row so later code
            ' can test it by name.
            .Columns.Add("SENSOR_TYPE", "SENSOR_TYPE")
            .Columns(7).Visible = False

            ' Starts at 1 because column 0 was already made not sortable.
            For j = 1 To .ColumnCount - 1
                .Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        End With

    End Sub

#End Region

#Region "Initialize Value - Io tab"

    ''' <summary>
    ''' Loads gas names for port m_ID into dgvGasName (STD1–STD4 and OPT1–OPT3) and dgvGasNameOther
    ''' (CAT and TC), and sets m_CATOther from CAT_OTHER_SELECT. Errors are logged and reported the
    ''' same way as in initChannelGas.
    ''' </summary>
    Private Sub initGasName()
        Dim msg As String
        Dim rd As OleDb.OleDbDataReader
        Dim con As OleDbCon = Nothing
        Dim strSql As String
        Dim strData() As String
        Dim i, j As Integer
        Dim bolTC As Boolean

        Try
            con = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            ' As in initChannelGas, the ordinals in the trailing comments are what GetValue relies
            ' on below.
            strSql = "SELECT "
            strSql &= "CAT_NAME,"               '0
            strSql &= "CAT_LNAME,"              '1
            strSql &= "CAT_RATIO,"              '2
            strSql &= "OXY_NAME,"               '3
            strSql &= "H2S_NAME,"               '4
            strSql &= "CO_NAME,"                '5
            strSql &= "OPT1_NAME,"              '6
            strSql &= "OP1_LNAME,"              '7
            strSql &= "SENSOR_TYPE5,"           '8
            strSql &= "FULL_SCALE5,"            '9
            strSql &= "POINT5,"                 '10
            strSql &= "OPT2_NAME,"              '11
            strSql &= "OP2_LNAME,"              '12
            strSql &= "SENSOR_TYPE6,"           '13
            strSql &= "FULL_SCALE6,"            '14
            strSql &= "POINT6,"                 '15
            strSql &= "OPT3_NAME,"              '16
            strSql &= "OP3_LNAME,"              '17
            strSql &= "SENSOR_TYPE7,"           '18
            strSql &= "FULL_SCALE7,"            '19
            strSql &= "POINT7,"                 '20
            strSql &= "CAT_OTHER_NAME,"         '21
            strSql &= "CAT_OTHER_LNAME,"        '22
            strSql &= "CAT_OTHER_RATIO,"        '23
            strSql &= "CAT_FACTOR_RATIO,"       '24
            strSql &= "OTHER.OTHER_EV,"         '25
            strSql &= "TC_OTHER_NAME,"          '26
            strSql &= "TC_OTHER_LNAME,"         '27
            strSql &= "TC_OTHER_RATIO,"         '28
            strSql &= "DIGIT5,"                 '29
            strSql &= "DIGIT6,"                 '30
            strSql &= "DIGIT7,"                 '31
            strSql &= "CAT_OTHER_SELECT"        '32

            strSql &= " FROM GASNAME, PORT, OTHER"
            strSql &= "  WHERE GASNAME.ID = " & m_ID
            strSql &= "  AND GASNAME.ID = PORT.ID"
            strSql &= "  AND GASNAME.ID = OTHER.ID"

            rd = con.SelectSql(strSql)
            rd.Read()

            ' Must run before the ReDim and before any lookup of cells by column name.
            GasNameSetup()

            ' A null CAT_OTHER_SELECT counts as not selected; otherwise only the value 1 sets
            ' m_CATOther to True.
            If Not rd.GetValue(32) Is DBNull.Value Then
                m_CATOther = IIf(rd.GetValue(32) = 1, True, False)
            Else
                m_CATOther = False
            End If

            ReDim strData(Me.dgvGasName.Columns.Count - 1)

            ' STD1 is the only STD row with a long name and CAT ratio; STD2 to STD4 show "---" and
            ' are locked as whole rows.
            strData(0) = "STD1"
            strData(1) = rd.GetValue(0)
            strData(2) = rd.GetValue(1)
            strData(3) = rd.GetValue(2)
            Me.dgvGasName.Rows.Add(strData)

            strData(0) = "STD2"
            strData(1) = rd.GetValue(3)
            strData(2) = "---"
            strData(3) = "---"
            Me.dgvGasName.Rows.Add(strData)
            Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).ReadOnly = True
            Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).DefaultCellStyle.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor

            strData(0) = "STD3"
            strData(1) = rd.GetValue(4)
            strData(2) = "---"
            strData(3) = "---"
            Me.dgvGasName.Rows.Add(strData)
            Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).ReadOnly = True
            Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).DefaultCellStyle.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor

            strData(0) = "STD4"
            strData(1) = rd.GetValue(5)
            strData(2) = "---"
            strData(3) = "---"
            Me.dgvGasName.Rows.Add(strData)
            Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).ReadOnly = True
            Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).DefaultCellStyle.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor

            strData(0) = "OPT1"
            strData(1) = rd.GetValue(6)
            strData(2) = rd.GetValue(7)
            ' Only a TC sensor has a full scale, formatted from FULL_SCALE and POINT; other sensor
            ' types show "---".
            bolTC = rd.GetValue(8) = SensorTypeEnum.enumSensorTC
            If bolTC Then
                strData(3) = g_ClsOther.GasValueAtFormat(rd.GetValue(9), rd.GetValue(10), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            Else
                strData(3) = "---"
            End If
            ' The raw sensor type and digit value go into the hidden SENSOR_TYPE and DIGIT
            ' columns, indexes 4 and 5.
            strData(4) = rd.GetValue(8)
            strData(5) = rd.GetValue(29)
            Me.dgvGasName.Rows.Add(strData)


            ' The check compares the stored cell text, so a "---" written above locks and greys
            ' the full scale cell for a non-TC sensor.
            If Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").Value = "---" Then
                Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").ReadOnly = True
                Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").Style.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor
            End If

            strData(0) = "OPT2"
            strData(1) = rd.GetValue(11)
            strData(2) = rd.GetValue(12)
            bolTC = rd.GetValue(13) = SensorTypeEnum.enumSensorTC
            If bolTC Then
                strData(3) = g_ClsOther.GasValueAtFormat(rd.GetValue(14), rd.GetValue(15), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            Else
                strData(3) = "---"
            End If
            strData(4) = rd.GetValue(13)
            strData(5) = rd.GetValue(30)
            Me.dgvGasName.Rows.Add(strData)

            If Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").Value = "---" Then
                Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").ReadOnly = True
                Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").Style.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor
            End If

            strData(0) = "OPT3"
            strData(1) = rd.GetValue(16)
            strData(2) = rd.GetValue(17)
            bolTC = rd.GetValue(18) = SensorTypeEnum.enumSensorTC
            If bolTC Then
                strData(3) = g_ClsOther.GasValueAtFormat(rd.GetValue(19), rd.GetValue(20), enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            Else
                strData(3) = "---"
            End If
            strData(4) = rd.GetValue(18)
            strData(5) = rd.GetValue(31)
            Me.dgvGasName.Rows.Add(strData)

            If Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").Value = "---" Then
                Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").ReadOnly = True
                Me.dgvGasName.Rows(Me.dgvGasName.Rows.Count - 1).Cells("CAT Ratio/TC Full Scale").Style.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor
            End If


            ' Covers the seven rows added above: the name cell of each row is locked and greyed,
            ' and rows 1 to 3 (STD2 to STD4) also get each data cell locked and greyed.
            For i = 0 To 6
                Me.dgvGasName.Rows(i).Cells(0).ReadOnly = True
                Me.dgvGasName.Rows(i).Cells(0).Style.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor

                If i > 0 And i < 4 Then
                    For j = 1 To 5
                        Me.dgvGasName.Rows(i).Cells(j).ReadOnly = True
                        Me.dgvGasName.Rows(i).Cells(j).Style.BackColor = Me.dgvGasName.RowHeadersDefaultCellStyle.BackColor
                    Next
                End If
            Next

            ' dgvGasNameOther has its own six columns, so the buffer is resized to match.
            ReDim strData(Me.dgvGasNameOther.Columns.Count - 1)

            strData(0) = "CAT"
            strData(1) = rd.GetValue(21)
            strData(2) = rd.GetValue(22)
            strData(3) = rd.GetValue(23)
            ' CAT_FACTOR_RATIO is held in hundredths: a stored 125 is shown as "1.25".
            strData(4) = Format(rd.GetValue(24) / 100, "0.00")
            ' An OTHER_EV of 1 is shown as "ME" and any other number as "Normal"; a null value
            ' makes CInt throw, which goes to the Catch block.
            strData(5) = IIf(CInt(rd.GetValue(25)) = 1, "ME", "Normal")
            Me.dgvGasNameOther.Rows.Add(strData)

            strData(0) = "TC"
            strData(1) = rd.GetValue(26)
            strData(2) = rd.GetValue(27)
            ' TC_OTHER_RATIO is held in tenths: a stored 205 becomes 20.5 before formatting.
            strData(3) = g_ClsOther.GasValueAtFormat(rd.GetValue(28) * 0.1, 1, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False)
            strData(4) = ""
            strData(5) = ""
            Me.dgvGasNameOther.Rows.Add(strData)

            ' The TC row has no factor or EV, so these cells stay empty, locked and greyed.
            Me.dgvGasNameOther.Rows(Me.dgvGasNameOther.Rows.Count - 1).Cells("CAT Factor").ReadOnly = True
            Me.dgvGasNameOther.Rows(Me.dgvGasNameOther.Rows.Count - 1).Cells("CAT Factor").Style.BackColor = Me.dgvGasNameOther.RowHeadersDefaultCellStyle.BackColor
            Me.dgvGasNameOther.Rows(Me.dgvGasNameOther.Rows.Count - 1).Cells("CAT EV").ReadOnly = True
            Me.dgvGasNameOther.Rows(Me.dgvGasNameOther.Rows.Count - 1).Cells("CAT EV").Style.BackColor = Me.dgvGasNameOther.RowHeadersDefaultCellStyle.BackColor


            For i = 0 To 1
                Me.dgvGasNameOther.Rows(i).Cells(0).ReadOnly = True
                Me.dgvGasNameOther.Rows(i).Cells(0).Style.BackColor = Me.dgvGasNameOther.RowHeadersDefaultCellStyle.BackColor
            Next

            rd.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If con IsNot Nothing Then
                con.Disconnect()
                con = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Defines the columns of both I/O tab grids. Names are assigned here because initGasName finds
    ''' cells by them, and dgvGasName is built first because dgvGasNameOther copies its column
    ''' widths.
    ''' </summary>
    Private Sub GasNameSetup()
        Dim i, j As Integer

        '**************************************
        '*  dgvGasName
        '**************************************
        With Me.dgvGasName

            '-- Property --
            '全体
            .AllowUserToResizeRows = False                                  '行のサイズ変更をさせない
            .AllowUserToResizeColumns = False                               '列のサイズ変更をさせない
            .AllowUserToAddRows = False                                     'ユーザーの行追加を許さない
            .AllowUserToDeleteRows = False                                  'ユーザーの行削除を許さない

            '列ヘッダー
            .ColumnHeadersVisible = True                                    '列ヘッダーの表示をする
            '行ヘッダー
            .RowHeadersVisible = False                                      '行ヘッダーの表示をしない
            '列設定（Column）
            .ReadOnly = True                                                'ユーザーの編集を許さない
            '行設定（Row）
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None     '列幅自動調整を行わない
            ' Setting ColumnCount creates six text columns that are then named and sized by index.
            .ColumnCount = 6
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            For i = 0 To .ColumnCount - 1
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            '-- Column --
            '設定
            .Columns(0).Name = "Item"
            .Columns(0).HeaderText = ""
            .Columns(0).Width = 50

            .Columns(1).Name = "Name"
            ' The Name width follows column 1 of dgvSensor, so that grid's columns must already
            ' exist when this runs.
            .Columns(1).Width = Me.dgvSensor.Columns(1).Width

            .Columns(2).Name = "Long Name"
            .Columns(2).Width = 180

            .Columns(3).Name = "CAT Ratio/TC Full Scale"
            .Columns(3).Width = 180
            .Columns(3).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleRight

            ' SENSOR_TYPE and DIGIT are hidden, holding raw values for each OPT row.
            .Columns(4).Name = "SENSOR_TYPE"
            .Columns(4).Visible = False

            .Columns(5).Name = "DIGIT"
            .Columns(5).Visible = False

        End With

        '**************************************
        '*  dgvGasNameOther
        '**************************************
        With Me.dgvGasNameOther

            '-- Property --
            '全体
            .AllowUserToResizeRows = False                                  '行のサイズ変更をさせない
            .AllowUserToResizeColumns = False                               '列のサイズ変更をさせない
            .AllowUserToAddRows = False                                     'ユーザーの行追加を許さない
            .AllowUserToDeleteRows = False                                  'ユーザーの行削除を許さない

            '列ヘッダー
            .ColumnHeadersVisible = True                                    '列ヘッダーの表示をする
            '行ヘッダー
            .RowHeadersVisible = False                                      '行ヘッダーの表示をしない
            '列設定（Column）
            .ReadOnly = True                                                'ユーザーの編集を許さない
            '行設定（Row）
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None     '列幅自動調整を行わない
            .ColumnCount = 6
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            For j = 0 To .ColumnCount - 1
                .Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            '-- Column --
            '設定
            .Columns(0).Name = "Item"
            .Columns(0).HeaderText = ""
            ' The first four widths are copied from dgvGasName so the two grids line up one above
            ' the other.
            .Columns(0).Width = dgvGasName.Columns(0).Width

            .Columns(1).Name = "Name"
            .Columns(1).Width = dgvGasName.Columns(1).Width

            .Columns(2).Name = "Long Name"
            .Columns(2).Width = dgvGasName.Columns(2).Width

            .Columns(3).Name = "CAT Ratio/TC Full Scale"
            .Columns(3).Width = dgvGasName.Columns(3).Width
            .Columns(3).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleRight

            .Columns(4).Name = "CAT Factor"
            .Columns(4).Width = 100
            .Columns(4).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleRight

            .Columns(5).Name = "CAT EV"
            .Columns(5).Width = 100

        End With

    End Sub


#End Region
End Class
