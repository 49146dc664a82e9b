' Fills the log detail header control `lhdHeader` for the entry selected in `lvwHistory`, choosing
' the layout from the text of a node in `tvwHistory`. `RefreshHistoryDetail` turns that node text
' into a numeric log kind and opens an `OleDbCon`. It reads one header row for the selected record
' and sets the header fields and the panels shown for that kind. For every kind except 5 it then
' runs a second query that returns one row per gas slot, rebuilds the columns of
' `lhdHeader.lvwSensor` and adds one formatted list row per result; for kind 1 each row also reads
' a value from a binary trend file. A selected tree node and at least one selected list item must
' exist when it runs, and once the connection is opened it is disconnected in a `Finally` block.
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "RefreshHistoryDetail"

    ''' <summary>
    ''' Works from the selected node's `FullPath` and from `SelectedItems(0)` of `lvwHistory`. If no
    ''' item is selected, `SelectedItems(0)` raises an exception before any database work starts.
    ''' The kinds handled below are 1, 2, 4, 5, 6, 7, 8 and 9. Each `Select Case` further down
    ''' branches on the same `iType`, so adding a kind means adding a branch to every one of them:
    ''' the header query, the panel setup, the sensor query, the column setup and the row loop.
    ''' </summary>
    Private Sub RefreshHistoryDetail()

        '-------------------------------------------------------------------------------
        ' 機能 : logヘッダーファイル内容を表示
        '-------------------------------------------------------------------------------
        Dim strHeaderHistory As String
        ' Numeric log kind set from the node text. Every later branch reads it, and it stays 0
        ' when the text matches none of the message strings.
        Dim iType As Integer
        Dim dtLogDate As Date
        Dim i As Integer
        ' Record key of the selected entry. Depending on the kind it is compared with `SEQNO`,
        ' `ID` or `RELNO` in every `WHERE` clause below, and kind 2 also stores it on the header
        ' control.
        Dim lRecSeqno As Integer
        ' Starts as the text of list column 1. For kind 1 it is replaced by the trend file path
        ' rebuilt from the header row, and the sensor loop opens that path for every row.
        Dim strFileName As String
        ' Model text from list column 4. It decides whether the `RATIO` column becomes `CalcFlag`,
        ' which record length the trend file read uses, and whether the last list row is
        ' rearranged after the loop.
        Dim strModel As String
        Dim lRS As OleDb.OleDbDataReader
        Dim strSql As String
        Dim strLogNo As String
        Dim strNote As String
        ' Row being built for the current sensor record. After the loop it is reused to hold a
        ' clone of the last row.
        Dim _itemHead As ListViewItem
        Dim sUnionSeparator As String
        Dim _flgNew As Boolean = False
        ' Full path of the selected tree node. Depending on `rdbType`, either its last segment or
        ' the one before it names the log type.
        Dim strHist As String = tvwHistory.SelectedNode.FullPath

        ' Failure count for a kind 2 calibration: one for each process error row and one for each
        ' sensor whose after-calibration value has no data. The certificate button is enabled only
        ' when it ends at 0.
        Dim ii1 As Integer
        Dim strResult As String
        Dim sSensorStatus As Integer
        ' Measurement category for kind 2 rows, chosen from the row's `LUNCHBREAK` value and
        ' passed to `catData` and `UnitStr` for the before and after values only.
        Dim iDayStatus As Short
        Dim intFn As Integer
        ' Record length given to `modTrendFile.GetData`: 181 for the five model strings tested in
        ' the kind 1 row code, 361 for any other model.
        Dim iRecLen As Integer
        ' Receives the kind 1 value for the current gas slot from the trend file, then goes
        ' through the same formatting chain as a database value.
        Dim sngStelRawdata As Single
        Dim i16 As Short

        ' Column ordinals from `GetOrdinal`, looked up once per query so the row loop reads values
        ' by index. Each kind sets only the ordinals of columns its query returns; the rest stay 0
        ' and must not be read for that kind.
        Dim iPosSensor As Integer
        Dim iPosUnit As Integer
        Dim iPosDigit As Integer
        Dim iPosPoint As Integer
        Dim iPosFullscale As Integer
        Dim iPosRatio As Integer
        Dim iPosAvr As Integer
        Dim iPosMin As Integer
        Dim iPosMax As Integer
        Dim iPosMinDate As Integer
        Dim iPosMaxDate As Integer
        Dim iPosWarning As Integer
        Dim iPosAlarm As Integer
        Dim iPosSTEL As Integer
        Dim iPosTWA As Integer
        Dim iPosInstRangeFlgS As Integer
        Dim iPosInstRangeCh As Integer
        Dim iPosInstRangeDgt As Integer
        Dim iPosInstRangeUnit As Integer
        Dim iPosGasNo As Integer
        Dim iPosBefore As Integer
        Dim iPosAfter As Integer
        Dim iPosLunchBreak As Integer
        Dim iPosTestResult As Integer
        Dim iPosConcentration As Integer
        Dim iPosJudge As Integer
        Dim iPosSnapData As Integer
        Dim iPosSnapSts As Integer

        ' Suffix appended to the sensor name when the instantaneous range columns carry data, and
        ' empty otherwise. It is rebuilt for each row.
        Dim RatioTempStr As String
        ' Passed to `catFS`, `catData` and `UnitStr` for every value of the current row. The row
        ' loop sets it before each row's formatting.
        Dim CalcFlag As Integer
        Dim iDCount As Integer
        Dim iDInterval As Integer

        ' ヘッダー初期化
        For i = 0 To 6
            ' Clears the seven `Text` and `Alarm` entries, indexes 0 to 6, so nothing from the
            ' previously shown log remains. This runs even when the method returns early below.
            lhdHeader.Text(i) = ""
            lhdHeader.Alarm(i) = ""
        Next

        ''サンプルログかキャリブレーションログ？
        If rdbType.Checked = True Then
            '種類
            strHeaderHistory = strHist.Substring(0, InStrRev(strHist, "\", -1, CompareMethod.Binary) - 1)
            ' `InStrRev` gives the 1-based position of the last backslash. For the path "A\B\C"
            ' that is 4, so `Substring(0, 3)` keeps "A\B", and this line keeps the text after its
            ' last backslash, "B", which is the parent node's text. The `Else` branch reuses the
            ' same position as a 0-based start index, so `Substring(4)` returns "C", the selected
            ' node's own text.
            strHeaderHistory = Mid$(strHeaderHistory, InStrRev(strHeaderHistory, "\", -1, CompareMethod.Binary) + 1)
        Else
            '日付
            strHeaderHistory = strHist.Substring(InStrRev(strHist, "\", -1, CompareMethod.Binary))
        End If

        'キャリブレーションの種類をＩＤに直す
        Select Case strHeaderHistory

            ' The case labels are compared in order and the first equal message text wins, so the
            ' node text must equal a message string exactly. Text that equals none of them leaves
            ' `iType` at 0.
            Case g_ClsAppMessage.GetMessage("String061")
                iType = 4

            Case g_ClsAppMessage.GetMessage("String062")
                iType = 1

            Case g_ClsAppMessage.GetMessage("String063")
                iType = 2

            Case g_ClsAppMessage.GetMessage("String064")
                iType = 6

            Case g_ClsAppMessage.GetMessage("String065")
                ' Returns before the connection is opened. The header keeps the cleared entries
                ' above, and the sensor list keeps whatever it showed before.
                Exit Sub

            Case g_ClsAppMessage.GetMessage("String066")
                iType = 5

            Case g_ClsAppMessage.GetMessage("String069")
                iType = 7

            Case g_ClsAppMessage.GetMessage("String070")
                iType = 8

            Case g_ClsAppMessage.GetMessage("String080")
                iType = 9
        End Select

        '選択ログのＩＤ
        lRecSeqno = lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text

        ' Column 1 text is only a starting value for the file name; the kind 1 branch below
        ' overwrites it with the path rebuilt from the database row.
        strFileName = lvwHistory.SelectedItems(0).SubItems(1).Text
        strLogNo = lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_LOGNO_COL).Text

        '選択ログの日時
        dtLogDate = lvwHistory.SelectedItems(0).SubItems(5).Text
        ' The model text is later compared with fixed strings by equality, so it has to match them
        ' exactly to select the 181-byte records, the ratio handling or the row rearrangement.
        strModel = lvwHistory.SelectedItems(0).SubItems(4).Text

        Dim oleCon As DockingE2.General.OleDbCon = Nothing
        Try
            ' One connection serves both the header query and the sensor query. The `Finally`
            ' block at the end disconnects it whether the `Try` body completes or throws.
            oleCon = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)

            '**************************************************
            ' ヘッダー情報を取得
            '**************************************************

            strSql = ""
            ' Each kind reads its header from a different table. Kind 5 aliases `STATION`, `USER`
            ' and `LOAD_DATE` so that the shared code below can read `STATIONID`, `USERID` and
            ' `LOG_DATE` by the same names for every kind.
            Select Case iType
                ' Kinds 1, 4, 7, 8 and 9 share one `LOG_HEAD` query. It selects `DCOUNT`,
                ' `INTERVAL`, `FOLDERID`, `NAMES` and `LAST` for all of them, although each column
                ' is read only by the kinds that use it below.
                Case 1, 4, 7, 8, 9
                    strSql = "SELECT"
                    strSql = strSql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE,"
                    strSql = strSql & " DCOUNT, [INTERVAL], FOLDERID, [NAMES], [LAST]"
                    strSql = strSql & " FROM LOG_HEAD"
                    strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno)

                ' Kind 2 also returns `RELNO`, which is stored on the header control and links the
                ' calibration record to its `LOG_HEAD` row in the sensor query.
                Case 2
                    strSql = "SELECT"
                    strSql = strSql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE, RELNO"
                    strSql = strSql & " FROM CHISTORY"
                    strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno)

                Case 6
                    strSql = "SELECT"
                    strSql = strSql & " SERIALNO, STATIONID, USERID, DATES AS LOG_DATE"
                    strSql = strSql & " FROM BUMP"
                    strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno)

                ' Kind 5 is keyed by `ID` instead of `SEQNO` and adds `NOTE` and `OPERATOR`, which
                ' fill the memo box and the operator field.
                Case 5
                    strSql = "SELECT"
                    strSql = strSql & " SERIALNO, STATION AS STATIONID, USER AS USERID, LOAD_DATE AS LOG_DATE, [NOTE], OPERATOR"
                    strSql = strSql & " FROM IDS "
                    strSql = strSql & " WHERE ID = " & CStr(lRecSeqno)

            End Select

            ' ヘッダー
            If iType = 1 Then
                ' The date label caption depends on the kind. Kind 1 gets `String106`; kinds 4 and
                ' 7, which show a start and an end, get `String107`; kinds 2, 6, 8 and 9 get
                ' `String108`; kind 5 falls to the `Else` branch.
                lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String106")
            ElseIf iType = 4 Or iType = 7 Then
                lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String107")
            ElseIf iType = 2 Or iType = 6 Or iType = 8 Or iType = 9 Then
                lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String108")
            Else
                lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String068")
            End If

            ' Runs the header query and moves to its first row. Only that row is read; all the
            ' header fields below come from it.
            lRS = oleCon.SelectSql(strSql)
            lRS.Read()

            ' モデルが変わった時にも初期化すべき項目はこの前で設定
            strNote = ""

            ' For kind 1 the trend file path is rebuilt from the row, joined with backslashes: the
            ' main file name of the data location followed by "_Trend", then the trimmed serial
            ' passed through `ValideName`, then the folder ID passed through `SwitchRL`, then the
            ' unit name passed through `ValideName` with ".Dat" appended.
            If iType = 1 Then
                Dim iPosFolderId As Integer
                Dim iPosUnitName As Integer
                Dim strFolderId As String
                Dim strUnitName As String
                Dim strSerial As String
                iPosFolderId = lRS.GetOrdinal("FOLDERID")
                iPosUnitName = lRS.GetOrdinal("NAMES")
                ' `CStr` is applied directly, so for kind 1 `FOLDERID` and `NAMES` must not be
                ' null.
                strFolderId = CStr(lRS.GetValue(iPosFolderId))
                strUnitName = CStr(lRS.GetValue(iPosUnitName))
                strSerial = CStr(lRS.GetValue(lRS.GetOrdinal("SERIALNO")))
                strFileName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(strSerial)) & "\" & g_ClsOther.SwitchRL(strFolderId) & "\" & modTrendFile.ValideName(strUnitName) & ".Dat"
            End If

            ' このヘッダー情報はどの操作でも表示する
            lhdHeader.txtSerialNo.Text = CStr(lRS.GetValue(lRS.GetOrdinal("SERIALNO")))
            ' The two optional columns go through `DBNull2NullStr`, while `SERIALNO` on the line
            ' above goes straight to `CStr`, so the serial number must not be null for any kind.
            lhdHeader.txtStationID.Text = g_ClsStringHandler.DBNull2NullStr(lRS.GetValue(lRS.GetOrdinal("STATIONID")))
            lhdHeader.txtUserID.Text = g_ClsStringHandler.DBNull2NullStr(lRS.GetValue(lRS.GetOrdinal("USERID")))
            ' Kinds 4 and 7 show a time range. A `LAST` of 1900-01-01 marks an unset end and gives
            ' the start followed by " to " with nothing after it; any other `LAST` gives "start to
            ' end". Both dates use the general "G" format.
            If iType = 4 Or iType = 7 Then
                If lRS.GetValue(lRS.GetOrdinal("LAST")) <> New Date(1900, 1, 1) Then
                    lhdHeader.txtDateTime.Text = Format(lRS.GetValue(lRS.GetOrdinal("LOG_DATE")), "G") & " to " & _
                                         Format(lRS.GetValue(lRS.GetOrdinal("LAST")), "G")
                Else
                    lhdHeader.txtDateTime.Text = Format(lRS.GetValue(lRS.GetOrdinal("LOG_DATE")), "G") & " to "
                End If
            Else
                lhdHeader.txtDateTime.Text = Format(lRS.GetValue(lRS.GetOrdinal("LOG_DATE")), "G")
            End If
            ' Sets which header parts are shown for each kind. Only kinds 1, 4 and 7 show the
            ' trend panel. Kinds 7, 8, 9, 2 and 6 show the print panel and set `LogType` to 2, 3,
            ' 4, 0 and 1. Only kind 5 shows the operator panel and the memo box in place of the
            ' sensor list.
            Select Case iType
                ' Kinds 1 and 4 show the sample count and interval from `DCOUNT` and `INTERVAL`.
                ' Kind 1 later reads both text boxes back with `CInt`, so these must be numeric
                ' for it.
                Case 1, 4
                    lhdHeader.pnlOperator.Visible = False
                    lhdHeader.pnlPrint.Visible = False
                    lhdHeader.pnlHistoryDetailTrend.Visible = True
                    lhdHeader.lblSampleInterval.Text = g_ClsAppMessage.GetMessage("String113")
                    lhdHeader.txtSampleCount.Text = lRS.GetValue(lRS.GetOrdinal("DCOUNT"))
                    lhdHeader.lblSampleCount.Visible = True
                    lhdHeader.txtSampleCount.Visible = True
                    lhdHeader.txtSampleInterval.Text = lRS.GetValue(lRS.GetOrdinal("INTERVAL"))
                    lhdHeader.txtMemo.Visible = False
                    lhdHeader.lvwSensor.Visible = True
                ' Kind 7 shows only the interval, hides the sample count controls and uses a
                ' different interval caption.
                Case 7
                    lhdHeader.pnlOperator.Visible = False
                    lhdHeader.pnlPrint.Visible = True
                    lhdHeader.btnPrint.Enabled = True
                    lhdHeader.LogType = 2
                    lhdHeader.pnlHistoryDetailTrend.Visible = True
                    lhdHeader.lblSampleCount.Visible = False
                    lhdHeader.txtSampleCount.Visible = False
                    lhdHeader.lblSampleInterval.Text = g_ClsAppMessage.GetMessage("String110")  '"Interval"
                    lhdHeader.txtSampleInterval.Text = lRS.GetValue(lRS.GetOrdinal("INTERVAL"))
                    lhdHeader.txtMemo.Visible = False
                    lhdHeader.lvwSensor.Visible = True
                Case 8
                    lhdHeader.pnlOperator.Visible = False
                    lhdHeader.pnlPrint.Visible = True
                    lhdHeader.btnPrint.Enabled = True
                    lhdHeader.LogType = 3
                    lhdHeader.pnlHistoryDetailTrend.Visible = False
                    lhdHeader.txtMemo.Visible = False
                    lhdHeader.lvwSensor.Visible = True
                Case 9
                    lhdHeader.pnlOperator.Visible = False
                    lhdHeader.pnlPrint.Visible = True
                    lhdHeader.btnPrint.Enabled = True
                    lhdHeader.LogType = 4
                    lhdHeader.pnlHistoryDetailTrend.Visible = False

                    lhdHeader.txtMemo.Visible = False
                    lhdHeader.lvwSensor.Visible = True
                ' Kind 2 disables the certificate button here; after the sensor loop it is enabled
                ' again only when no failure was counted. `CInt` on `RELNO` requires a non-null
                ' value.
                Case 2
                    lhdHeader.pnlOperator.Visible = False
                    lhdHeader.pnlHistoryDetailTrend.Visible = False
                    lhdHeader.pnlPrint.Visible = True
                    lhdHeader.btnPrint.Enabled = True
                    lhdHeader.LogType = 0
                    lhdHeader.txtMemo.Visible = False
                    lhdHeader.lvwSensor.Visible = True
                    lhdHeader.btnCertificate.Enabled = False
                    lhdHeader.RELNO = CInt(lRS.GetValue(lRS.GetOrdinal("RELNO")))
                    lhdHeader.SEQNO = lRecSeqno
                Case 6
                    lhdHeader.pnlOperator.Visible = False
                    lhdHeader.pnlHistoryDetailTrend.Visible = False
                    lhdHeader.pnlPrint.Visible = True
                    lhdHeader.btnPrint.Enabled = True
                    lhdHeader.LogType = 1
                    lhdHeader.txtMemo.Visible = False
                    lhdHeader.lvwSensor.Visible = True
                ' Kind 5 has no sensor rows. Its reader is closed here, the list is cleared and
                ' gets one 500-pixel column before being hidden, and the note text goes into the
                ' memo box that replaces it.
                Case 5
                    lhdHeader.pnlPrint.Visible = False
                    lhdHeader.pnlHistoryDetailTrend.Visible = False
                    lhdHeader.pnlOperator.Visible = True
                    lhdHeader.txtOperator.Text = g_ClsStringHandler.DBNull2NullStr(lRS.GetValue(lRS.GetOrdinal("OPERATOR")))
                    strNote = g_ClsStringHandler.DBNull2NullStr(lRS.GetValue(lRS.GetOrdinal("NOTE")))
                    lRS.Close()
                    lhdHeader.lvwSensor.Clear()
                    lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String067"), 500, HorizontalAlignment.Center)
                    lhdHeader.txtMemo.Visible = True
                    lhdHeader.lvwSensor.Visible = False
                    lhdHeader.txtMemo.Text = strNote
            End Select

            ' Closes the header reader before the sensor query runs on the same connection.
            lRS.Close()

            ' Kind 5 skips everything up to the column sizing and the `mnuHeaderSetup` call.
            If iType <> 5 Then
                ' センサ情報 
                Select Case iType
                    ' One SELECT per gas slot, joined by UNION ALL, so each enabled slot becomes
                    ' one row. sUnionSeparator is empty on the first pass and " UNION ALL " afterwards,
                    ' which puts the separator only between parts. With slots 1 and 3 enabled the
                    ' result has two rows, GASNO 1 and 3, and disabled slots return nothing.
                    Case 4, 7
                        sUnionSeparator = ""
                        strSql = ""
                        ' Kinds 4 and 7 query six slots. Each part reads the `GASn` columns for
                        ' loop index n and aliases them to shared names, so every part of the
                        ' union has the same column list.
                        For i = 1 To 6
                            strSql = strSql & sUnionSeparator
                            strSql = strSql & "SELECT"
                            strSql = strSql & " GAS" & CStr(i) & "NAME AS SENSOR ,"
                            strSql = strSql & " GAS" & CStr(i) & "FULL AS FULLSCALE ,"
                            strSql = strSql & " GAS" & CStr(i) & "DESIT AS DIGIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "POINT AS POINT ,"
                            strSql = strSql & " GAS" & CStr(i) & "UNIT AS UNIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "AVR AS AVR ,"
                            strSql = strSql & " GAS" & CStr(i) & "MAX AS MAXVAL ,"
                            strSql = strSql & " GAS" & CStr(i) & "MIN AS MINVAL ,"
                            strSql = strSql & " GAS" & CStr(i) & "WARNING AS WARNING ,"
                            strSql = strSql & " GAS" & CStr(i) & "ALARM AS ALARM ,"
                            strSql = strSql & " GAS" & CStr(i) & "TWA AS TWA ,"
                            strSql = strSql & " GAS" & CStr(i) & "STEL AS STEL ,"
                            strSql = strSql & " GAS" & CStr(i) & "MAXDATE AS MAXDATE ,"
                            strSql = strSql & " GAS" & CStr(i) & "MINDATE AS MINDATE ,"
                            strSql = strSql & " GAS" & CStr(i) & "RATIO AS RATIO ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIFS AS IRHIFS ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHICHG AS IRHICHG ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIPNT AS IRHIPNT ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIUNIT AS IRHIUNIT ,"
                            ' The literal slot number becomes `GASNO`. It is the only way a row
                            ' shows which slot it came from, and the `ORDER BY` sorts on it.
                            strSql = strSql & CStr(i) & " AS GASNO"
                            strSql = strSql & " FROM LOG_HEAD"
                            strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno)
                            strSql = strSql & " AND GAS" & CStr(i) & "ENABLE <> 0 "
                            sUnionSeparator = " UNION ALL "
                        Next
                        ' The `ORDER BY` applies to the whole `UNION ALL` result, not only the
                        ' last part. It relies on the trailing space left at the end of each
                        ' part's `WHERE` clause.
                        strSql = strSql & "ORDER BY GASNO"

                    ' Kind 8 reads slots 1 to 5 from `SNAPSHOT`, matched by `RELNO` instead of
                    ' `SEQNO`. It selects a value and a status per slot in place of the
                    ' statistics.
                    Case 8
                        sUnionSeparator = ""
                        strSql = ""
                        For i = 1 To 5
                            strSql = strSql & sUnionSeparator
                            strSql = strSql & "SELECT"
                            strSql = strSql & " GAS" & CStr(i) & "NAME AS SENSOR ,"
                            strSql = strSql & " GAS" & CStr(i) & "FULL AS FULLSCALE ,"
                            strSql = strSql & " GAS" & CStr(i) & "DESIT AS DIGIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "POINT AS POINT ,"
                            strSql = strSql & " GAS" & CStr(i) & "UNIT AS UNIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "ENABLE AS ENABLE ,"
                            strSql = strSql & " GAS" & CStr(i) & "VAL AS VALD ,"
                            strSql = strSql & " GAS" & CStr(i) & "STS AS STS ,"
                            strSql = strSql & CStr(i) & " AS GASNO"
                            strSql = strSql & " FROM SNAPSHOT"
                            strSql = strSql & " WHERE RELNO = " & CStr(lRecSeqno)
                            strSql = strSql & " AND GAS" & CStr(i) & "ENABLE <> 0 "
                            sUnionSeparator = " UNION ALL "
                        Next
                        strSql = strSql & "ORDER BY GASNO"

                    ' Kind 9 reads only slot 4 from `LEAK`, with no enable filter and no `ORDER
                    ' BY`. It adds `MODE`, which the row loop shows as the third column.
                    Case 9
                        strSql = ""
                        strSql = strSql & "SELECT"
                        strSql = strSql & " GAS4NAME AS SENSOR ,"
                        strSql = strSql & " GAS4FULL AS FULLSCALE ,"
                        strSql = strSql & " GAS4DESIT AS DIGIT ,"
                        strSql = strSql & " GAS4POINT AS POINT ,"
                        strSql = strSql & " GAS4UNIT AS UNIT ,"
                        strSql = strSql & " GAS4ENABLE AS ENABLE ,"
                        strSql = strSql & " GAS4VAL AS VALD ,"
                        strSql = strSql & " GAS4STS AS STS ,"
                        strSql = strSql & " MODE ,"
                        strSql = strSql & " 4 AS GASNO"
                        strSql = strSql & " FROM LEAK"
                        strSql = strSql & " WHERE RELNO = " & CStr(lRecSeqno)
                    Case 1

                        ' Both values are read back from the header text boxes filled from
                        ' `DCOUNT` and `INTERVAL`. `CInt` raises an exception if either text is
                        ' empty or not numeric.
                        iDCount = CInt(lhdHeader.txtSampleCount.Text)
                        iDInterval = CInt(lhdHeader.txtSampleInterval.Text)

                        sUnionSeparator = ""
                        strSql = ""
                        ' Kind 1 selects the same slot columns as kinds 4 and 7, minus the
                        ' average, minimum, maximum and their dates. This kind's value column
                        ' comes from the trend file instead.
                        For i = 1 To 6
                            strSql = strSql & sUnionSeparator
                            strSql = strSql & "SELECT"
                            strSql = strSql & " GAS" & CStr(i) & "NAME AS SENSOR ,"
                            strSql = strSql & " GAS" & CStr(i) & "FULL AS FULLSCALE ,"
                            strSql = strSql & " GAS" & CStr(i) & "DESIT AS DIGIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "POINT AS POINT ,"
                            strSql = strSql & " GAS" & CStr(i) & "UNIT AS UNIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "WARNING AS WARNING ,"
                            strSql = strSql & " GAS" & CStr(i) & "ALARM AS ALARM ,"
                            strSql = strSql & " GAS" & CStr(i) & "TWA AS TWA ,"
                            strSql = strSql & " GAS" & CStr(i) & "STEL AS STEL ,"
                            strSql = strSql & " GAS" & CStr(i) & "RATIO AS RATIO ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIFS AS IRHIFS ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHICHG AS IRHICHG ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIPNT AS IRHIPNT ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIUNIT AS IRHIUNIT ,"
                            strSql = strSql & CStr(i) & " AS GASNO"
                            strSql = strSql & " FROM LOG_HEAD"
                            strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno)
                            strSql = strSql & " AND GAS" & CStr(i) & "ENABLE <> 0 "
                            sUnionSeparator = " UNION ALL "
                        Next
                        strSql = strSql & "ORDER BY GASNO"
                    ' Kind 2 joins each calibration history row `c` to its log header `h` through
                    ' `c.RELNO = h.SEQNO`. The calibration values come from `c` and the warning
                    ' and alarm levels from `h`. A slot is included only when it is enabled, its
                    ' before value is not `NO_DATA` and the record has no process error.
                    Case 2
                        sUnionSeparator = ""
                        strSql = ""
                        For i = 1 To 6
                            strSql = strSql & sUnionSeparator
                            strSql = strSql & "SELECT"
                            strSql = strSql & " c.GAS" & CStr(i) & "NAME AS SENSOR ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "FULL AS FULLSCALE ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "DESIT AS DIGIT ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "POINT AS POINT ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "UNIT AS UNIT ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "RATIO AS RATIO ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "BEFORE AS BEFORE_CAL ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "AFTER AS AFTER_CAL ,"
                            strSql = strSql & CStr(i) & " AS GASNO ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "_IRHIFS AS IRHIFS ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "_IRHICHG AS IRHICHG ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "_IRHIPNT AS IRHIPNT ,"
                            strSql = strSql & " c.GAS" & CStr(i) & "_IRHIUNIT AS IRHIUNIT ,"
                            strSql = strSql & " c.LUNCHBREAK,"     'IMPORTANT!  THIS IS FOR SORTING
                            strSql = strSql & " h.GAS" & CStr(i) & "WARNING AS WARNING ,"
                            strSql = strSql & " h.GAS" & CStr(i) & "ALARM AS ALARM "
                            strSql = strSql & " FROM CHISTORY c, LOG_HEAD h"
                            strSql = strSql & " WHERE c.RELNO = h.SEQNO AND c.SEQNO = " & CStr(lRecSeqno)
                            strSql = strSql & " AND c.GAS" & CStr(i) & "ENABLE <> 0"
                            strSql = strSql & " AND GAS" & CStr(i) & "BEFORE <>" & CStr(g_ClsConst.NO_DATA)
                            strSql = strSql & " AND PROCESS_ERR = 0 "
                            sUnionSeparator = " UNION ALL "
                        Next

                        ' The last part adds a row only for a record whose `PROCESS_ERR` is
                        ' negative. It carries the error code in `FULLSCALE` and uses `GASNO` 0.
                        ' The slot parts need `PROCESS_ERR = 0` and this part needs it below 0, so
                        ' a `CHISTORY` row yields either sensor rows or this error row, never
                        ' both. For example, a `PROCESS_ERR` of -5 returns only the error row,
                        ' shown as COMMUNICATION ERROR.
                        strSql = strSql & sUnionSeparator
                        strSql = strSql & "SELECT"
                        strSql = strSql & " '' AS SENSOR,"
                        strSql = strSql & " PROCESS_ERR AS FULLSCALE,"
                        strSql = strSql & " '' AS DIGIT ,"
                        strSql = strSql & " '' AS POINT ,"
                        strSql = strSql & " '' AS UNIT ,"
                        strSql = strSql & " '' AS RATIO ,"
                        strSql = strSql & " '' AS BEFORE_CAL ,"
                        strSql = strSql & " '' AS AFTER_CAL ,"
                        strSql = strSql & " 0 AS GASNO,"
                        strSql = strSql & " 0 AS IRHIFS ,"
                        strSql = strSql & " 0 AS IRHICHG ,"
                        strSql = strSql & " 0 AS IRHIPNT ,"
                        strSql = strSql & " 0 AS IRHIUNIT ,"
                        strSql = strSql & " LUNCHBREAK,"
                        strSql = strSql & " 0 AS WARNING ,"
                        strSql = strSql & " 0 AS ALARM "
                        strSql = strSql & " FROM CHISTORY"
                        strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno) & " AND PROCESS_ERR < 0 "
                        strSql = strSql & "ORDER BY GASNO"

                    ' Kind 6 reads `BUMP` with the same shape as kind 2. It aliases `BEFORE` to
                    ' `CONCENTRATION` and `AFTER` to `TEST_RESULT`, adds `JUDGE`, and ends with
                    ' the same kind of error row part.
                    Case 6

                        sUnionSeparator = ""
                        strSql = ""
                        For i = 1 To 6
                            strSql = strSql & sUnionSeparator
                            strSql = strSql & "SELECT"
                            strSql = strSql & " GAS" & CStr(i) & "NAME AS SENSOR ,"
                            strSql = strSql & " GAS" & CStr(i) & "FULL AS FULLSCALE ,"
                            strSql = strSql & " GAS" & CStr(i) & "DESIT AS DIGIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "POINT AS POINT ,"
                            strSql = strSql & " GAS" & CStr(i) & "UNIT AS UNIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "RATIO AS RATIO ,"
                            strSql = strSql & " GAS" & CStr(i) & "BEFORE AS CONCENTRATION ,"
                            strSql = strSql & " GAS" & CStr(i) & "AFTER AS TEST_RESULT ,"
                            strSql = strSql & CStr(i) & " AS GASNO ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIFS AS IRHIFS ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHICHG AS IRHICHG ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIPNT AS IRHIPNT ,"
                            strSql = strSql & " GAS" & CStr(i) & "_IRHIUNIT AS IRHIUNIT ,"
                            strSql = strSql & " GAS" & CStr(i) & "JUDGE AS JUDGE "
                            strSql = strSql & " FROM BUMP"
                            strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno)
                            strSql = strSql & " AND GAS" & CStr(i) & "ENABLE <> 0 AND GAS" & CStr(i) & "BEFORE <>" & CStr(g_ClsConst.NO_DATA)
                            strSql = strSql & " AND PROCESS_ERR = 0 "
                            sUnionSeparator = " UNION ALL "
                        Next

                        ' Error row part for `BUMP`, following the same negative `PROCESS_ERR`
                        ' rule as for kind 2.
                        strSql = strSql & sUnionSeparator
                        strSql = strSql & "SELECT"
                        strSql = strSql & " '' AS SENSOR,"
                        strSql = strSql & " PROCESS_ERR AS FULLSCALE,"
                        strSql = strSql & " '' AS DIGIT ,"
                        strSql = strSql & " '' AS POINT ,"
                        strSql = strSql & " '' AS UNIT ,"
                        strSql = strSql & " '' AS RATIO ,"
                        strSql = strSql & " '' AS CONCENTRATION ,"
                        strSql = strSql & " '' AS TEST_RESULT ,"
                        strSql = strSql & " 0 AS GASNO,"
                        strSql = strSql & " 0 AS IRHIFS ,"
                        strSql = strSql & " 0 AS IRHICHG ,"
                        strSql = strSql & " 0 AS IRHIPNT ,"
                        strSql = strSql & " 0 AS IRHIUNIT ,"
                        strSql = strSql & " '' AS JUDGE "
                        strSql = strSql & " FROM BUMP"
                        strSql = strSql & " WHERE SEQNO = " & CStr(lRecSeqno) & " AND PROCESS_ERR < 0 "
                        strSql = strSql & "ORDER BY GASNO"

                End Select
                ' Runs the kind's sensor query. Rows come back ordered by `GASNO`, except for kind
                ' 9, whose single part has no `ORDER BY`.
                lRS = oleCon.SelectSql(strSql)

                ' `Clear` removes both the items and the columns of the `ListView`, so each kind
                ' adds its own column headers below before any row is added.
                lhdHeader.lvwSensor.Clear()

                ' `SENSOR`, `UNIT`, `DIGIT` and `POINT` exist in every kind's sensor query, so
                ' these four are looked up for all kinds.
                iPosSensor = lRS.GetOrdinal("SENSOR")
                iPosUnit = lRS.GetOrdinal("UNIT")
                iPosDigit = lRS.GetOrdinal("DIGIT")
                iPosPoint = lRS.GetOrdinal("POINT")

                Select Case iType
                    ' Ten columns, each about one sixth of the header width; a 605-pixel header
                    ' gives `CInt(605 / 6.05)` = 100. These widths are later replaced by the
                    ' autosize step after the loop.
                    Case 4, 7
                        ' センサー情報
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String081"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String082"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String083"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String084"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String085"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String086"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String183"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String184"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String045"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String044"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)

                        ' センサー情報の取得
                        iPosAvr = lRS.GetOrdinal("AVR")       'Column index for AVR measurement data
                        iPosMin = lRS.GetOrdinal("MINVAL")    'Column index for Minimum measurement data
                        iPosMax = lRS.GetOrdinal("MAXVAL")

                        ' The min and max dates are read as raw values so the loop can tell
                        ' `DBNull` and the 1900-01-01 marker apart from a real date.
                        iPosMinDate = lRS.GetOrdinal("MINDATE")
                        iPosMaxDate = lRS.GetOrdinal("MAXDATE")

                        iPosWarning = lRS.GetOrdinal("WARNING")
                        iPosAlarm = lRS.GetOrdinal("ALARM")
                        iPosSTEL = lRS.GetOrdinal("STEL")
                        iPosTWA = lRS.GetOrdinal("TWA")

                        iPosFullscale = lRS.GetOrdinal("FULLSCALE")

                        iPosRatio = lRS.GetOrdinal("RATIO")

                        iPosInstRangeFlgS = lRS.GetOrdinal("IRHIFS")      'Instantaneous range adjustment
                        iPosInstRangeCh = lRS.GetOrdinal("IRHICHG")
                        iPosInstRangeDgt = lRS.GetOrdinal("IRHIPNT")
                        iPosInstRangeUnit = lRS.GetOrdinal("IRHIUNIT")

                        iPosGasNo = lRS.GetOrdinal("GASNO")

                    ' Six headers for the name and the five values the loop adds per row: the
                    ' trend file value, warning, alarm, STEL and TWA.
                    Case 1
                        ' センサー情報
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String181"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String185"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String183"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String184"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String045"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center) ' Warning
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String044"), CInt(lhdHeader.Width / 6.05), HorizontalAlignment.Center)  'Alarm

                        ' センサー情報の取得
                        iPosFullscale = lRS.GetOrdinal("FULLSCALE")
                        iPosWarning = lRS.GetOrdinal("WARNING")
                        iPosAlarm = lRS.GetOrdinal("ALARM")
                        iPosSTEL = lRS.GetOrdinal("STEL")
                        iPosTWA = lRS.GetOrdinal("TWA")
                        iPosRatio = lRS.GetOrdinal("RATIO")
                        iPosInstRangeFlgS = lRS.GetOrdinal("IRHIFS")      'Instantaneous range adjustment
                        iPosInstRangeCh = lRS.GetOrdinal("IRHICHG")
                        iPosInstRangeDgt = lRS.GetOrdinal("IRHIPNT")
                        iPosInstRangeUnit = lRS.GetOrdinal("IRHIUNIT")

                        ' `GASNO` tells `modTrendFile.GetData` which slot to read from the trend
                        ' file for each row.
                        iPosGasNo = lRS.GetOrdinal("GASNO")

                    ' Kind 2 columns are each about a quarter of the header width; a 405-pixel
                    ' header gives `CInt(405 / 4.05)` = 100.
                    Case 2
                        ' センサー情報
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String091"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String092"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String093"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String098"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Center)

                        ' センサー情報の取得
                        iPosFullscale = lRS.GetOrdinal("FULLSCALE")
                        iPosBefore = lRS.GetOrdinal("BEFORE_CAL") '校正前
                        iPosAfter = lRS.GetOrdinal("AFTER_CAL")   '校正後
                        ' `LUNCHBREAK` chooses the measurement category applied to each row's
                        ' before and after values.
                        iPosLunchBreak = lRS.GetOrdinal("LUNCHBREAK")
                        iPosGasNo = lRS.GetOrdinal("GASNO")

                        iPosRatio = lRS.GetOrdinal("RATIO")
                        iPosInstRangeFlgS = lRS.GetOrdinal("IRHIFS")      'Instantaneous range adjustment
                        iPosInstRangeCh = lRS.GetOrdinal("IRHICHG")
                        iPosInstRangeDgt = lRS.GetOrdinal("IRHIPNT")
                        iPosInstRangeUnit = lRS.GetOrdinal("IRHIUNIT")
                        iPosWarning = lRS.GetOrdinal("WARNING")
                        iPosAlarm = lRS.GetOrdinal("ALARM")

                    ' Kind 6 does not look up `GASNO` or the instantaneous range columns, because
                    ' its rows are formatted by `DigitToFormat2` using the `DIGIT` column.
                    Case 6
                        ' センサー情報
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String103"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String104"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String105"), CInt(lhdHeader.Width / 4.05), HorizontalAlignment.Center)

                        ' センサー情報の取得
                        iPosFullscale = lRS.GetOrdinal("FULLSCALE")
                        iPosRatio = lRS.GetOrdinal("RATIO")
                        iPosTestResult = lRS.GetOrdinal("TEST_RESULT")  '反応結果
                        iPosConcentration = lRS.GetOrdinal("CONCENTRATION") '設定濃度
                        iPosJudge = lRS.GetOrdinal("JUDGE")


                    ' Kind 8 shows three columns of a third of the width each: name with full
                    ' scale, snapshot value, and sensor status.
                    Case 8

                        ' センサー情報
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), CInt(lhdHeader.Width / 3.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String116"), CInt(lhdHeader.Width / 3.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String117"), CInt(lhdHeader.Width / 3.05), HorizontalAlignment.Center)

                        ' センサー情報の取得
                        iPosFullscale = lRS.GetOrdinal("FULLSCALE")
                        iPosSnapData = lRS.GetOrdinal("VALD")    'スナップショット値
                        iPosSnapSts = lRS.GetOrdinal("STS")      'センサーステータス

                    ' Kind 9 uses the same layout with an empty third header. Its status ordinal
                    ' points at `MODE`, so the `MODE` text fills that column.
                    Case 9
                        ' センサー情報
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String101"), CInt(lhdHeader.Width / 3.05), HorizontalAlignment.Left)
                        lhdHeader.lvwSensor.Columns.Add(g_ClsAppMessage.GetMessage("String116"), CInt(lhdHeader.Width / 3.05), HorizontalAlignment.Center)
                        lhdHeader.lvwSensor.Columns.Add("", CInt(lhdHeader.Width / 3.05), HorizontalAlignment.Center)

                        ' センサー情報の取得
                        iPosFullscale = lRS.GetOrdinal("FULLSCALE")
                        iPosSnapData = lRS.GetOrdinal("VALD")    'スナップショット値
                        iPosSnapSts = lRS.GetOrdinal("MODE")

                End Select

                ' Reset before the loop; only kind 2 rows increase it.
                ii1 = 0
                ' Each result row adds one `ListViewItem` whose subitems are appended in column
                ' order, so the order of the `Add` calls below must match the headers added above.
                Do While lRS.Read()
                    ' The type 8 and 9 queries have no RATIO column, so they never set CalcFlag.
                    ' CalcFlag is the RATIO value only for EAGLE2 sensors with a positive full scale, and 0
                    ' otherwise. The full-scale test also keeps error rows, whose RATIO is '' and
                    ' FULLSCALE negative, away from CInt.
                    If iType <> 8 And iType <> 9 Then
                        If strModel = "EAGLE2" Then
                            If lRS.GetValue(iPosFullscale) > 0 Then
                                CalcFlag = CInt(lRS.GetValue(iPosRatio))
                            Else
                                CalcFlag = 0
                            End If
                        Else
                            CalcFlag = 0
                        End If
                    End If

                    Select Case iType
                        Case 4, 7
                            ' The instantaneous range suffix is built only when `IRHIFS` holds
                            ' data. It is "/", the `IRHICHG` value and unit, then the `IRHIFS`
                            ' value and unit in parentheses, both formatted through
                            ' `GasValueFormat` with the digit count from `IRHIPNT`.
                            If lRS.GetValue(iPosInstRangeFlgS) <> g_ClsConst.NO_DATA Then
                                RatioTempStr = "/" & Format(lRS.GetValue(iPosInstRangeCh), g_ClsOther.GasValueFormat(lRS.GetValue(iPosInstRangeDgt))) _
                                                & lRS.GetValue(iPosInstRangeUnit) & "(" & Format(lRS.GetValue(iPosInstRangeFlgS), _
                                                g_ClsOther.GasValueFormat(lRS.GetValue(iPosInstRangeDgt))) & lRS.GetValue(iPosInstRangeUnit) & ")"
                            Else
                                RatioTempStr = ""
                            End If
                            ' The item text is the sensor name, then in parentheses the full scale
                            ' formatted with the `POINT` digit count and the unit, followed by any
                            ' range suffix. For example, name S, full scale F and unit U give
                            ' "S(FU)".
                            _itemHead = lhdHeader.lvwSensor.Items.Add(lRS.GetValue(iPosSensor) & "(" & Format(lRS.GetValue(iPosFullscale), _
                                            g_ClsOther.GasValueFormat(lRS.GetValue(iPosPoint))) & lRS.GetValue(iPosUnit) & ")" & RatioTempStr)

                            '平均値
                            strResult = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(CAT_MEASURE, g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosAvr), CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False), CalcFlag, True), g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag))

                            ' Measurement values go through three steps. `GasValueAtFormat`
                            ' formats the raw value with the point and range columns, `catData`
                            ' applies the `CalcFlag` handling, and `CheckGasFullScale_` compares
                            ' the result with the full scale from `catFS`. The unit from `UnitStr`
                            ' is appended only when the result is still numeric, so any
                            ' non-numeric text from these helpers is shown as it is.
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosAvr), lRS.GetValue(iPosFullscale), _
                                                lRS.GetValue(iPosInstRangeUnit), lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            '最小値
                            strResult = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(CAT_MEASURE, g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosMin), CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False), CalcFlag, True), g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag))

                            ' The minimum uses the same chain as the average and fills the next
                            ' subitem.
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosMin), lRS.GetValue(iPosFullscale), _
                                                lRS.GetValue(iPosInstRangeUnit), lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            '最大値
                            strResult = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(CAT_MEASURE, g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosMax), CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False), CalcFlag, True), g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag))

                            ' The maximum uses the same chain. It fills `SubItems(3)`, which the
                            ' row rearrangement after the loop reads.
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosMax), lRS.GetValue(iPosFullscale), _
                                                lRS.GetValue(iPosInstRangeUnit), lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            ' `DBNull` shows "---", the 1900-01-01 marker shows "*****", and a
                            ' real date shows in general format. The `DBNull` test must come
                            ' first, because comparing `DBNull` with a `Date` raises an exception.
                            If lRS.GetValue(iPosMinDate) Is DBNull.Value Then
                                ' DBNULL
                                _itemHead.SubItems.Add("---")      'No date recorded
                            ElseIf lRS.GetValue(iPosMinDate) = New Date(1900, 1, 1) Then
                                _itemHead.SubItems.Add("*****")  'Default Trend data
                            Else
                                _itemHead.SubItems.Add(Format(lRS.GetValue(iPosMinDate), "G"))
                            End If

                            ' The max date fills `SubItems(5)`, which the row rearrangement after
                            ' the loop also copies.
                            If lRS.GetValue(iPosMaxDate) Is DBNull.Value Then
                                ' DBNULL
                                _itemHead.SubItems.Add("---")      'No date recorded
                            ElseIf lRS.GetValue(iPosMaxDate) = New Date(1900, 1, 1) Then
                                _itemHead.SubItems.Add("*****")  'Default Trend data
                            Else
                                _itemHead.SubItems.Add(Format(lRS.GetValue(iPosMaxDate), "G"))
                            End If

                            '警報
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosWarning), CInt(lRS.GetValue(iPosPoint)) _
                            , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                            lRS.GetValue(iPosInstRangeFlgS), "", False)
                            ' The warning, alarm, STEL and TWA levels skip `catData` and the
                            ' full-scale check. They are only formatted and get a unit when the
                            ' text is numeric.
                            If IsNumeric(strResult) Then strResult = strResult & _
                                g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosWarning), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                        lRS.GetValue(iPosUnit), False)
                            _itemHead.SubItems.Add(strResult)
                            '動作:
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosAlarm), CInt(lRS.GetValue(iPosPoint)) _
                            , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                            lRS.GetValue(iPosInstRangeFlgS), "", False)
                            If IsNumeric(strResult) Then strResult = strResult & _
                                g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosAlarm), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                        lRS.GetValue(iPosUnit), False)
                            _itemHead.SubItems.Add(strResult)
                            ' STEL and then TWA follow the same rule as the warning and alarm
                            ' levels and fill the last two columns.
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosSTEL), CInt(lRS.GetValue(iPosPoint)) _
                            , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                            lRS.GetValue(iPosInstRangeFlgS), "", False)
                            If IsNumeric(strResult) Then strResult = strResult & _
                                g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosSTEL), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                        lRS.GetValue(iPosUnit), False)
                            _itemHead.SubItems.Add(strResult)
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosTWA), CInt(lRS.GetValue(iPosPoint)) _
                            , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                            lRS.GetValue(iPosInstRangeFlgS), "", False)
                            If IsNumeric(strResult) Then strResult = strResult & _
                                g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosTWA), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                        lRS.GetValue(iPosUnit), False)
                            _itemHead.SubItems.Add(strResult)
                        ' Kind 8 row: a sensor label without the range suffix, then the snapshot
                        ' value and the status.
                        Case 8
                            ' センサー情報の取得
                            ' 規定Lineで表示
                            _itemHead = lhdHeader.lvwSensor.Items.Add(lRS.GetValue(iPosSensor) _
                                & "(" & Format(lRS.GetValue(iPosFullscale), g_ClsOther.GasValueFormat(lRS.GetValue(iPosPoint))) & lRS.GetValue(iPosUnit) & ")")
                            ' Turning this off lets the status subitem keep its own `BackColor`;
                            ' while it is `True`, the item's style is used for all of its
                            ' subitems.
                            _itemHead.UseItemStyleForSubItems = False

                            ' The snapshot value is checked against the full scale first. Only a
                            ' numeric result is reformatted with the `POINT` digit count, with
                            ' `NO_DATA` passed for every range argument, and the raw `UNIT` text
                            ' is appended instead of `UnitStr`.
                            strResult = g_ClsOther.CheckGasFullScale_(lRS.GetValue(iPosSnapData), lRS.GetValue(iPosFullscale))
                            If IsNumeric(strResult) Then
                                strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosSnapData), CInt(lRS.GetValue(iPosPoint)), _
                                g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                strResult = strResult & lRS.GetValue(iPosUnit)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            ' `SnapDataSts` turns the `STS` value into a status code. The code is
                            ' shown as formatted text and also sets the subitem's background
                            ' colour through `EventColor`.
                            sSensorStatus = g_ClsOther.SnapDataSts(lRS.GetValue(iPosSnapSts))
                            _itemHead.SubItems.Add(g_ClsOther.GasValueAtFormat(sSensorStatus, CInt(lRS.GetValue(iPosPoint)), g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)).BackColor = g_ClsOther.EventColor(sSensorStatus)
                        Case 9
                            ' センサー情報の取得
                            ' 規定Lineで表示
                            _itemHead = lhdHeader.lvwSensor.Items.Add(lRS.GetValue(iPosSensor) _
                                & "(" & Format(lRS.GetValue(iPosFullscale), g_ClsOther.GasValueFormat(lRS.GetValue(iPosPoint))) & lRS.GetValue(iPosUnit) & ")")
                            _itemHead.UseItemStyleForSubItems = False

                            strResult = g_ClsOther.CheckGasFullScale_(lRS.GetValue(iPosSnapData), lRS.GetValue(iPosFullscale))
                            If IsNumeric(strResult) Then
                                strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosSnapData), CInt(lRS.GetValue(iPosPoint)), _
                                g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                strResult = strResult & lRS.GetValue(iPosUnit)
                            End If
                            _itemHead.SubItems.Add(strResult)
                            ' `MODE` is added as it is, with no formatting.
                            _itemHead.SubItems.Add(lRS.GetValue(iPosSnapSts))
                        Case 1
                            ' `DBNull2Zero` lets a null `IRHIFS` be compared as 0 here, whereas
                            ' kinds 4 and 7 compare the raw value.
                            If g_ClsStringHandler.DBNull2Zero(lRS.GetValue(iPosInstRangeFlgS)) <> g_ClsConst.NO_DATA Then
                                RatioTempStr = "/" & Format(lRS.GetValue(iPosInstRangeCh), g_ClsOther.GasValueFormat(lRS.GetValue(iPosInstRangeDgt))) _
                                                & lRS.GetValue(iPosInstRangeUnit) & "(" & Format(lRS.GetValue(iPosInstRangeFlgS), _
                                                g_ClsOther.GasValueFormat(lRS.GetValue(iPosInstRangeDgt))) & lRS.GetValue(iPosInstRangeUnit) & ")"
                            Else
                                RatioTempStr = ""
                            End If
                            ' センサー名、フルスケールを表示
                            _itemHead = lhdHeader.lvwSensor.Items.Add(lRS.GetValue(iPosSensor) _
                                & "(" & Format(lRS.GetValue(iPosFullscale), g_ClsOther.GasValueFormat(lRS.GetValue(iPosPoint))) & lRS.GetValue(iPosUnit) & ")" & RatioTempStr)

                            ' Stelデータ取得
                            intFn = FreeFile()
                            ' The trend file is opened read-only in binary mode once per sensor
                            ' row, with a file number from `FreeFile`. A failure to open it raises
                            ' an exception that leaves the method through the outer `Finally`.
                            FileOpen(intFn, strFileName, OpenMode.Binary, OpenAccess.Read)
                            ' The record length is 181 for the five model strings listed and 361
                            ' for any other model. It is passed to `GetData` together with the
                            ' row's slot number, and the value then formatted for this row is
                            ' taken from `sngStelRawdata`.
                            If strModel = "CX-2" Or strModel = "GP-03" Or strModel = "HS-03" Or strModel = "CO-03" Or strModel = "OX-03" Then
                                iRecLen = 181
                            Else
                                iRecLen = 361
                            End If
                            ' The `Finally` closes the file number even if `GetData` throws, so
                            ' the file is not left open when the next row reopens it.
                            Try
                                modTrendFile.GetData(iRecLen, intFn, CInt(lRS.GetValue(iPosGasNo)), sngStelRawdata)
                            Finally
                                FileClose(intFn)
                            End Try

                            ' The trend value goes through the same format, category and
                            ' full-scale chain as the kind 4 and 7 measurements, and gets a unit
                            ' only when the result is numeric.
                            strResult = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(CAT_MEASURE, g_ClsOther.GasValueAtFormat(sngStelRawdata, CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False), CalcFlag, True), g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag))
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, sngStelRawdata, lRS.GetValue(iPosFullscale), _
                                                                lRS.GetValue(iPosInstRangeUnit), lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            '警報 行　すべての行
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosWarning), CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False)
                            ' The warning, alarm, STEL and TWA levels are only formatted, with the
                            ' unit appended when the text is numeric, as for kinds 4 and 7.
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosWarning), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                                lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            '動作  すべての行
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosAlarm), CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False)
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosAlarm), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                                lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            'STELが設定してあれば
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosSTEL), CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False)
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosSTEL), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                                lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)

                            'TWAが設定してあれば
                            strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosTWA), CInt(lRS.GetValue(iPosPoint)) _
                                , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                lRS.GetValue(iPosInstRangeFlgS), "", False)
                            If IsNumeric(strResult) Then
                                strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosTWA), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                                lRS.GetValue(iPosUnit), False)
                            End If
                            _itemHead.SubItems.Add(strResult)
                        ' Kind 2 row. A negative `FULLSCALE` marks the error row produced by the
                        ' last part of the union.
                        Case 2
                            If lRS.GetValue(iPosFullscale) < 0 Then   'ex.) -8 is process error
                                ' Each process error row counts as one failure, which keeps the
                                ' certificate button disabled.
                                ii1 = ii1 + 1
                                _itemHead = lhdHeader.lvwSensor.Items.Add("---")      ' sensor
                                _itemHead.SubItems.Add("---")                         'fullscale
                                _itemHead.SubItems.Add("---")                         'Calibration Before

                                ' For example, a `FULLSCALE` of -6 shows ZERO CALIBRATION FAIL.
                                ' Any code other than -4 to -7 shows SYSTEM ERROR.
                                Select Case CInt(lRS.GetValue(iPosFullscale))
                                    Case -4
                                        _itemHead.SubItems.Add("INSUFFICIENT FLOW")
                                    Case -5
                                        _itemHead.SubItems.Add("COMMUNICATION ERROR")
                                    Case -6
                                        _itemHead.SubItems.Add("ZERO CALIBRATION FAIL")
                                    Case -7
                                        _itemHead.SubItems.Add("TIMEOUT")
                                    Case Else
                                        _itemHead.SubItems.Add("SYSTEM ERROR")
                                End Select

                            Else
                                ' The three time constants map to three measurement categories,
                                ' which `catData` and `UnitStr` then apply to the before and after
                                ' values.
                                Select Case lRS.GetValue(iPosLunchBreak)
                                    Case g_ClsConst.DAY_TIME
                                        iDayStatus = CAT_MEASURE

                                    Case Is = g_ClsConst.LUNCH_TIME
                                        iDayStatus = CAT_MEASURE_LUNCH_BREAK

                                    Case Is = g_ClsConst.EVENING_TIME
                                        iDayStatus = CAT_MEASURE_EVENING

                                End Select

                                ' センサー名、フルスケールを表示
                                _itemHead = lhdHeader.lvwSensor.Items.Add(lRS.GetValue(iPosSensor) & "(" _
                                & Format(lRS.GetValue(iPosFullscale), g_ClsOther.GasValueFormat(lRS.GetValue(iPosPoint))) _
                                & lRS.GetValue(iPosUnit) & ")")
                                ' A before value at or below `NO_DATA` shows "---". Otherwise it
                                ' goes through the format, category and full-scale chain with
                                ' `iDayStatus` as the category.
                                If lRS.GetValue(iPosBefore) <= g_ClsConst.NO_DATA Then
                                    _itemHead.SubItems.Add("---")
                                Else
                                    strResult = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(iDayStatus, g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosBefore), CInt(lRS.GetValue(iPosPoint)) _
                                        , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                        lRS.GetValue(iPosInstRangeFlgS), "", False), CalcFlag, True), g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag))
                                    If IsNumeric(strResult) Then
                                        strResult = strResult & g_ClsOther.UnitStr(iDayStatus, CalcFlag, lRS.GetValue(iPosBefore), lRS.GetValue(iPosFullscale), _
                                                lRS.GetValue(iPosInstRangeUnit), lRS.GetValue(iPosUnit), False)
                                    End If
                                    _itemHead.SubItems.Add(strResult)
                                End If

                                ' 校正後
                                If lRS.GetValue(iPosAfter) <= g_ClsConst.NO_DATA Then
                                    _itemHead.SubItems.Add("---")
                                    _itemHead.SubItems.Add("FAIL")
                                    ii1 = ii1 + 1
                                Else
                                    strResult = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(iDayStatus, g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosAfter), CInt(lRS.GetValue(iPosPoint)) _
                                        , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                        lRS.GetValue(iPosInstRangeFlgS), "", False), CalcFlag, True), g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag))

                                    If IsNumeric(strResult) Then
                                        strResult = strResult & g_ClsOther.UnitStr(iDayStatus, CalcFlag, lRS.GetValue(iPosAfter), _
                                                        lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), lRS.GetValue(iPosUnit), False)
                                    End If
                                    _itemHead.SubItems.Add(strResult)
                                    _itemHead.SubItems.Add("PASS")
                                End If


                                '警報　すべての行
                                strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosWarning), CInt(lRS.GetValue(iPosPoint)) _
                                                    , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                                    lRS.GetValue(iPosInstRangeFlgS), "", False)

                                ' The warning and alarm levels always use `CAT_MEASURE`, not the
                                ' row's `iDayStatus`, and are only formatted, not checked against
                                ' the full scale.
                                If IsNumeric(strResult) Then
                                    strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosWarning), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                                    lRS.GetValue(iPosUnit), False)
                                End If
                                _itemHead.SubItems.Add(strResult)

                                '動作　すべての行
                                strResult = g_ClsOther.GasValueAtFormat(lRS.GetValue(iPosAlarm), CInt(lRS.GetValue(iPosPoint)) _
                                                    , g_ClsOther.catFS(lRS.GetValue(iPosFullscale), CalcFlag), lRS.GetValue(iPosInstRangeCh), CInt(lRS.GetValue(iPosInstRangeDgt)), _
                                                    lRS.GetValue(iPosInstRangeFlgS), "", False)

                                If IsNumeric(strResult) Then
                                    strResult = strResult & g_ClsOther.UnitStr(CAT_MEASURE, CalcFlag, lRS.GetValue(iPosAlarm), lRS.GetValue(iPosFullscale), lRS.GetValue(iPosInstRangeUnit), _
                                                    lRS.GetValue(iPosUnit), False)
                                End If
                                _itemHead.SubItems.Add(strResult)
                                ' The model text is stored on the header control for each kind 2
                                ' sensor row that is not an error row.
                                lhdHeader.Model = strModel


                            End If

                        ' Kind 6 row. Error rows show the same messages as kind 2 but do not count
                        ' failures, and kind 6 never touches the certificate button.
                        Case 6
                            If lRS.GetValue(iPosFullscale) < 0 Then
                                _itemHead = lhdHeader.lvwSensor.Items.Add("---")
                                _itemHead.SubItems.Add("---")
                                _itemHead.SubItems.Add("---")

                                Select Case CInt(lRS.GetValue(iPosFullscale))
                                    Case -4
                                        _itemHead.SubItems.Add("INSUFFICIENT FLOW")
                                    Case -5
                                        _itemHead.SubItems.Add("COMMUNICATION ERROR")
                                    Case -6
                                        _itemHead.SubItems.Add("ZERO CALIBRATION FAIL")
                                    Case -7
                                        _itemHead.SubItems.Add("TIMEOUT")
                                    Case Else
                                        _itemHead.SubItems.Add("SYSTEM ERROR")
                                End Select

                            Else
                                ' センサー名、フルスケールを表示
                                _itemHead = lhdHeader.lvwSensor.Items.Add(lRS.GetValue(iPosSensor) & "(" _
                                    & Format(lRS.GetValue(iPosFullscale), g_ClsOther.GasValueFormat(lRS.GetValue(iPosPoint))) & lRS.GetValue(iPosUnit) & ")")

                                ' `TEST_RESULT`, which comes from the `AFTER` column, is formatted
                                ' by `DigitToFormat2` with the `DIGIT` column. A space and the
                                ' unit follow only when the result is numeric.
                                If lRS.GetValue(iPosTestResult) <= g_ClsConst.NO_DATA Then
                                    _itemHead.SubItems.Add("---")
                                Else
                                    strResult = g_ClsOther.DigitToFormat2(lRS.GetValue(iPosTestResult), lRS.GetValue(iPosDigit))
                                    If IsNumeric(strResult) Then strResult = strResult & " " & lRS.GetValue(iPosUnit)
                                    _itemHead.SubItems.Add(strResult)
                                End If

                                ' `CONCENTRATION` comes from the `BEFORE` column. The PASS or FAIL
                                ' column is added only when it has data, so a row without a
                                ' concentration ends one subitem short.
                                If lRS.GetValue(iPosConcentration) <= g_ClsConst.NO_DATA Then
                                    _itemHead.SubItems.Add("---")
                                Else
                                    strResult = g_ClsOther.DigitToFormat2(lRS.GetValue(iPosConcentration), lRS.GetValue(iPosDigit))
                                    If IsNumeric(strResult) Then
                                        strResult = strResult & " " & lRS.GetValue(iPosUnit)
                                    End If
                                    _itemHead.SubItems.Add(strResult)
                                    ' A `JUDGE` of 2 shows PASS, and any other value shows FAIL.
                                    If lRS.GetValue(iPosJudge) = 2 Then
                                        _itemHead.SubItems.Add("PASS")
                                    Else
                                        _itemHead.SubItems.Add("FAIL")
                                    End If
                                End If
                            End If
                    End Select
                Loop

                ' Closes the sensor reader once every row has been read, before the list is
                ' rearranged.
                lRS.Close()

                ' The certificate button, disabled during the header setup, is enabled only when
                ' no kind 2 row counted a failure.
                If iType = 2 Then
                    If ii1 = 0 Then
                        lhdHeader.btnCertificate.Enabled = True
                    End If
                End If

                ' For the two model strings tested here, the last list row may be moved to the top
                ' or merged into the first row, depending on its label and on the first row's
                ' label.
                If (strModel = "GX-2012" Or strModel = "Gas Tracer") AndAlso lhdHeader.lvwSensor.Items.Count > 0 Then
                    ' Skipped when there is no sensor row, because Items(Count - 1) raises an
                    ' exception on an empty list. Clone is needed because a ListViewItem that
                    ' already belongs to the list cannot be inserted a second time.
                    _itemHead = lhdHeader.lvwSensor.Items(lhdHeader.lvwSensor.Items.Count - 1).Clone
                    ' Example for the insert branch: rows [A, B, L], where L is one of the two
                    ' labels tested here and A is none of the three first-row texts, become [L, A,
                    ' B, L] after `Insert(0)` and [L, A, B] after `RemoveAt`, so L moves to the
                    ' top.
                    If _itemHead.Text = "CH4(100vol%)" Or _itemHead.Text = "i-C4H10(100vol%)" Then
                        Dim _tblStr As String
                        _tblStr = lhdHeader.lvwSensor.Items(0).Text ' CH4(100vol%)
                        If _tblStr <> "CH4(5.00vol%)" And _tblStr <> "CH4(100%LEL)" And _tblStr <> "i-C4H10(100%LEL)" Then
                            lhdHeader.lvwSensor.Items.Insert(0, _itemHead)  'inserts a temp value into pos 0, moving the rest of the items
                        Else
                            ' When the first row is one of the three texts, kinds 4 and 7 copy the
                            ' last row's maximum (`SubItems(3)`) and its date (`SubItems(5)`) into
                            ' row 0 if the maximum is non-zero. `Val` reads the leading number, so
                            ' "12.5ppm" gives 12.5 and is copied, while "---" or "*****" gives 0
                            ' and nothing is copied.
                            If iType = 4 Or iType = 7 Then
                                Dim _tempData As String
                                _tempData = lhdHeader.lvwSensor.Items(0).SubItems(3).Text
                                Dim _new_tempData As String
                                _new_tempData = lhdHeader.lvwSensor.Items(lhdHeader.lvwSensor.Items.Count - 1).SubItems(3).Text
                                Dim _new_tempVal As Single
                                _new_tempVal = CType(Val(_new_tempData), Single)
                                If _new_tempVal <> 0 Then
                                    lhdHeader.lvwSensor.Items(0).SubItems(3).Text = _new_tempData
                                    lhdHeader.lvwSensor.Items(0).SubItems(5).Text = lhdHeader.lvwSensor.Items(lhdHeader.lvwSensor.Items.Count - 1).SubItems(5).Text
                                End If
                            End If

                        End If
                        ' The last row is removed in both branches. It is either moved to the top,
                        ' merged into row 0 for kinds 4 and 7, or dropped.
                        lhdHeader.lvwSensor.Items.RemoveAt(lhdHeader.lvwSensor.Items.Count - 1)
                    End If
                End If
            End If

            ' A width of -2 makes the `ListView` size each column to fit its header, replacing the
            ' widths given in `Columns.Add`. This also runs for kind 5.
            For i16 = 0 To lhdHeader.lvwSensor.Columns.Count - 1
                lhdHeader.lvwSensor.Columns(i16).Width = -2
            Next i16

            ' Runs after the header and the sensor list are filled, and inside the `Try`, before
            ' the connection is disconnected.
            mnuHeaderSetup()

        Finally
            ' `oleCon` is still `Nothing` if the constructor failed, so only a connection that was
            ' created is disconnected.
            If Not oleCon Is Nothing Then
                oleCon.Disconnect()
            End If
        End Try

    End Sub

#End Region

End Class
