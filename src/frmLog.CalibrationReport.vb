' Builds a calibration report from the log database and sends it to a printer. btnReport_Click
' asks the user to confirm, then reads the selected history-tree node to decide which logs to
' gather and for which month. It calls prtCalLog and/or prtTestLog to fill lvwPrint and the
' m_PrintAttr column layout. It then passes the flags to MakeStream, wraps the returned
' MemoryStream in m_SRforPrint, and prints landscape with pdcCalTest_Print attached as the
' PrintPage handler. The lists must be filled before MakeStream runs, and m_SRforPrint and
' m_CountPage must be set before pd.Print is called.
Option Explicit On 

Imports System.IO
Imports System.Drawing.Printing
Imports System.Management
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "  Print Calibration Results   "

    ''' <summary>
    ''' Fills lvwPrint with three rows per calibration record: gas headers, before values and after
    ''' values. It also sets width and alignment for every column in m_PrintAttr. dateGroup is
    ''' either empty, meaning no month filter, or text whose first four characters are the year and
    ''' whose characters at positions 5 and 6 (zero-based) are the month. It has no Catch, so any
    ''' failure reaches the caller's handler after the Finally block has run.
    ''' </summary>
    Private Sub prtCalLog(ByVal dateGroup As String)
        Dim iFlag As Short
        Dim I_O As General.OleDbCon = Nothing
        ' The node's full path has "\"-separated segments. The checked filters below consume them
        ' from the left, in the fixed order serial, station, user.
        Dim strSearchPath As String = tvwHistory.SelectedNode.FullPath
        Dim I_ODR As System.Data.OleDb.OleDbDataReader
        Dim Ch As Short
        Dim lvi As ListViewItem
        Dim i As Short
        Dim cmdString As String
        Dim strCmdCal As String
        Dim strWhere As String = ""
        Dim bUpdating As Boolean = False

        Try

            '   空為全部，NULL為 " "
            I_O = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            cmdString = ""
            strCmdCal = ""
            strWhere = ""

            ' Each checked filter takes the leading segment and strips it from the path. InStr is
            ' 1-based, so InStr - 1 is the length of the text before the "\". For example, "A\B\C"
            ' with serial and station checked gives SERIALNO 'A' and STATIONID 'B', and leaves "C"
            ' unused. An unchecked box consumes nothing, so the next checked filter takes that
            ' segment instead. Single quotes are doubled before the value is embedded in the SQL.
            If chkSerialNo.Checked = True Then
                i = InStr(strSearchPath, "\")
                If i = 0 Then
                    strWhere = strWhere & " AND CH.SERIALNO = '" & strSearchPath.Substring(0).Replace("'", "''") & "'"
                    strSearchPath = ""
                Else
                    strWhere = strWhere & " AND CH.SERIALNO = '" & strSearchPath.Substring(0, InStr(strSearchPath, "\") - 1).Replace("'", "''") & "'"
                    strSearchPath = Mid(strSearchPath, InStr(strSearchPath, "\") + 1)
                End If
            End If
            If chkStationID.Checked = True Then
                i = InStr(strSearchPath, "\")
                If i = 0 Then
                    strWhere = strWhere & " AND CH.STATIONID = '" & strSearchPath.Substring(0).Replace("'", "''") & "'"
                    strSearchPath = ""
                Else
                    strWhere = strWhere & " AND CH.STATIONID = '" & strSearchPath.Substring(0, InStr(strSearchPath, "\") - 1).Replace("'", "''") & "'"
                    strSearchPath = Mid(strSearchPath, InStr(strSearchPath, "\") + 1)
                End If
            End If
            If chkUserID.Checked = True Then
                i = InStr(strSearchPath, "\")
                If i = 0 Then
                    strWhere = strWhere & " AND CH.USERID = '" & strSearchPath.Substring(0).Replace("'", "''") & "'"
                    strSearchPath = ""
                Else
                    strWhere = strWhere & " AND CH.USERID = '" & strSearchPath.Substring(0, InStr(strSearchPath, "\") - 1).Replace("'", "''") & "'"
                    strSearchPath = Mid(strSearchPath, InStr(strSearchPath, "\") + 1)
                End If
            End If

            Dim strCondition As String = ""

            Dim strSelect As String
            ' Every column from this list is read back by ordinal further down, so it must stay in
            ' step with the offset table in the loop comments.
            strSelect = "SELECT"
            strSelect += " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, "
            strSelect += " CH.LUNCHBREAK,"
            strSelect += " CH.GAS1NAME, CH.GAS2NAME, CH.GAS3NAME, CH.GAS4NAME, CH.GAS5NAME, CH.GAS6NAME, "
            strSelect += " CH.GAS1FULL, CH.GAS2FULL, CH.GAS3FULL, CH.GAS4FULL, CH.GAS5FULL, CH.GAS6FULL, "
            strSelect += " CH.GAS1DESIT, CH.GAS2DESIT, CH.GAS3DESIT, CH.GAS4DESIT, CH.GAS5DESIT, CH.GAS6DESIT, "
            strSelect += " CH.GAS1POINT, CH.GAS2POINT, CH.GAS3POINT, CH.GAS4POINT, CH.GAS5POINT, CH.GAS6POINT, "
            strSelect += " CH.GAS1UNIT, CH.GAS2UNIT, CH.GAS3UNIT, CH.GAS4UNIT, CH.GAS5UNIT, CH.GAS6UNIT, "
            strSelect += " CH.GAS1RATIO, CH.GAS2RATIO, CH.GAS3RATIO, CH.GAS4RATIO, CH.GAS5RATIO, CH.GAS6RATIO, "
            strSelect += " CH.GAS1BEFORE, CH.GAS2BEFORE, CH.GAS3BEFORE, CH.GAS4BEFORE, CH.GAS5BEFORE, CH.GAS6BEFORE, "
            strSelect += " CH.GAS1AFTER, CH.GAS2AFTER, CH.GAS3AFTER, CH.GAS4AFTER, CH.GAS5AFTER, CH.GAS6AFTER, "
            strSelect += " CH.GAS1_IRHIFS, CH.GAS2_IRHIFS, CH.GAS3_IRHIFS, CH.GAS4_IRHIFS, CH.GAS5_IRHIFS, CH.GAS6_IRHIFS, "
            strSelect += " CH.GAS1_IRHICHG, CH.GAS2_IRHICHG, CH.GAS3_IRHICHG, CH.GAS4_IRHICHG, CH.GAS5_IRHICHG, CH.GAS6_IRHICHG, "
            strSelect += " CH.GAS1_IRHIPNT, CH.GAS2_IRHIPNT, CH.GAS3_IRHIPNT, CH.GAS4_IRHIPNT, CH.GAS5_IRHIPNT, CH.GAS6_IRHIPNT, "
            strSelect += " CH.GAS1_IRHIUNIT, CH.GAS2_IRHIUNIT, CH.GAS3_IRHIUNIT, CH.GAS4_IRHIUNIT, CH.GAS5_IRHIUNIT, CH.GAS6_IRHIUNIT, "
            strSelect += " CH.GAS1ENABLE, CH.GAS2ENABLE, CH.GAS3ENABLE, CH.GAS4ENABLE, CH.GAS5ENABLE, CH.GAS6ENABLE,"
            strSelect += " CH.SEQNO "
            strSelect += " FROM CHISTORY AS CH, LOG_HEAD AS LH"
            strSelect += " WHERE "
            ' This is a comma join matched on RELNO = SEQNO. Rows with a nonzero PROCESS_ERR are
            ' excluded from both halves of the union.
            strSelect += " CH.RELNO = LH.SEQNO AND PROCESS_ERR = 0 "

            cmdString = strSelect
            ' The first half takes rows whose CAL_DATE_PC equals this literal and filters their
            ' month on DATES. The second half takes every other row and filters on CAL_DATE_PC
            ' itself.
            cmdString = cmdString & " AND CH.CAL_DATE_PC = #12/31/1899#"

            '   空為全部，NULL為 " "
            If dateGroup <> "" Then
                ' Format "s" yields a sortable date-time, and Substring(0, 10) keeps only its date
                ' part. The range is half-open, from the 1st of the month up to but not including
                ' the 1st of the next month, so month 12 rolls over to January of the next year
                ' through AddMonths(1). No space is needed before AND because the previous text
                ' ends in "#".
                cmdString = cmdString & "AND CH.DATES >= #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.DATES < #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If
            If strWhere <> "" Then
                cmdString = cmdString & strWhere
            End If
            ' UNION without ALL also removes identical rows. Both halves receive the same
            ' strWhere, so the tree filters apply to both.
            cmdString = cmdString & " UNION "
            cmdString = cmdString & strSelect
            cmdString = cmdString & " AND CH.CAL_DATE_PC <> #12/31/1899#"

            '   空為全部，NULL為 " "
            If dateGroup <> "" Then
                cmdString = cmdString & "AND CH.CAL_DATE_PC >= #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.CAL_DATE_PC < #" & Format(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If
            If strWhere <> "" Then
                cmdString = cmdString & strWhere
            End If

            ' This ORDER BY sorts the whole union by serial number and then by the LOGDATE alias.
            cmdString = cmdString & " ORDER BY CH.SERIALNO, LOGDATE"

            I_ODR = I_O.SelectSql(cmdString)
            lvi = Nothing
            Dim lvsi As New ListViewItem.ListViewSubItem


            Dim lvw As ListView = lvwPrint
            ' The array is sized to the column count, and Preserve keeps any entries set by
            ' earlier reports.
            ReDim Preserve Me.m_PrintAttr(lvw.Columns.Count - 1)
            lvw.BeginUpdate()
            ' The flag lets the Finally block end the update if the loop throws.
            bUpdating = True
            lvw.Items.Clear()
            While I_ODR.Read
                ' First row: columns 0-4 hold serial, station, user, model and the log date in "G"
                ' format.
                lvi = lvw.Items.Add(I_ODR.GetValue(0))

                lvi.SubItems.Add(I_ODR.GetValue(1))
                lvi.SubItems.Add(I_ODR.GetValue(2))
                lvi.SubItems.Add(I_ODR.GetValue(3))
                lvi.SubItems.Add(Format(I_ODR.GetValue(4), "G"))

                'Pass & Fail
                Dim strJudge As String = ""

                ' The judge is computed from SEQNO (ordinal 84). A result of 0, 1 or 2 becomes
                ' FAIL, PASS or PASS & FAIL, and any other result leaves the cell empty.
                Select Case SimpleJudge(CInt(I_ODR.GetValue(84)), DATATYPE.CALFACTOR)
                    Case 0
                        strJudge = "FAIL"
                    Case 1
                        strJudge = "PASS"
                    Case 2
                        strJudge = "PASS & FAIL"
                End Select
                lvi.SubItems.Add(strJudge)

                ' Column 6 holds the row label. Columns 7-12 are the six channels, which matches
                ' the layout loop giving columns above 6 channel names.
                lvi.SubItems.Add(g_ClsAppMessage.GetMessage("String091"))
                ' Reader ordinals: 0-5 are the key fields and LUNCHBREAK. Then each group of six
                ' runs NAME 6, FULL 12, DESIT 18, POINT 24, UNIT 30, RATIO 36, BEFORE 42, AFTER
                ' 48, IRHIFS 54, IRHICHG 60, IRHIPNT 66, IRHIUNIT 72, ENABLE 78, and SEQNO is 84.
                ' Reordering the SELECT breaks every offset.
                For Ch = 6 To 11
                    '   Liner Channel
                    If Not ((I_ODR.GetValue(78 + Ch - 6) = False Or I_ODR.GetValue(42 + Ch - 6) Is DBNull.Value) OrElse I_ODR.GetValue(42 + Ch - 6) = (g_ClsConst.NO_DATA)) Then
                        ' The header cell reads name(full scale unit). The full scale is formatted
                        ' with the format chosen for that gas's POINT value. A channel only shows
                        ' when ENABLE is true and its BEFORE value is neither DBNull nor NO_DATA.
                        lvi.SubItems.Add(I_ODR.GetValue(Ch) & "(" & Format(I_ODR.GetValue(12 + Ch - 6), g_ClsOther.GasValueFormat(I_ODR.GetValue(24 + Ch - 6))) & I_ODR.GetValue(30 + Ch - 6) & ")")
                    Else
                        lvi.SubItems.Add("")
                    End If
                Next
                ' Second row: the first cell is empty and five blanks fill columns 1-5, so the
                ' label lands in column 6 as in the first row.
                lvi = lvw.Items.Add("")

                For i = 1 To 5
                    lvi.SubItems.Add("")
                Next
                lvi.SubItems.Add(g_ClsAppMessage.GetMessage("String092"))

                ' LUNCHBREAK selects the category flag. If no case matches, iFlag keeps the
                ' previous record's value, or 0 on the first record.
                Select Case I_ODR.GetValue(5)
                    Case g_ClsConst.DAY_TIME
                        iFlag = CAT_MEASURE
                    Case g_ClsConst.LUNCH_TIME
                        iFlag = CAT_MEASURE_LUNCH_BREAK
                    Case g_ClsConst.EVENING_TIME
                        iFlag = CAT_MEASURE_EVENING
                End Select

                ' Ch runs over the BEFORE ordinals 42-47. Ch - 42 gives the gas index 0-5 into
                ' every other group; for example, Ch = 44 reads ENABLE 80, FULL 14, POINT 26 and
                ' RATIO 38.
                For Ch = 42 To 54 - 6 - 1
                    '   Liner channel
                    Dim strTemp As String
                    If Not ((I_ODR.GetValue(78 + Ch - 42) = False Or I_ODR.GetValue(Ch) Is DBNull.Value) OrElse I_ODR.GetValue(Ch) = (g_ClsConst.NO_DATA)) Then


                        ' The value is built from the inside out. GasValueAtFormat takes the raw
                        ' value, its POINT, catFS of FULL and RATIO, and the IRHICHG, IRHIPNT and
                        ' IRHIFS fields. Its result passes through catData with the category flag,
                        ' then through CheckGasFullScale_ with the same catFS. The unit text from
                        ' UnitStr is appended after that.
                        strTemp = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(iFlag, _
                         g_ClsOther.GasValueAtFormat(I_ODR.GetValue(Ch), I_ODR.GetValue(24 + Ch - 42), _
                        g_ClsOther.catFS(I_ODR.GetValue(12 + Ch - 42), I_ODR.GetValue(36 + Ch - 42)), _
                        I_ODR.GetValue(60 + Ch - 42), (I_ODR.GetValue(66 + Ch - 42)), I_ODR.GetValue(54 + Ch - 42), _
                        "", False), I_ODR.GetValue(36 + Ch - 42), True), _
                        g_ClsOther.catFS(I_ODR.GetValue(12 + Ch - 42), I_ODR.GetValue(36 + Ch - 42)))

                        strTemp = strTemp & g_ClsOther.UnitStr(iFlag, _
                                    I_ODR.GetValue(36 + Ch - 42), I_ODR.GetValue(Ch), _
                                    I_ODR.GetValue(12 + Ch - 42), _
                                    I_ODR.GetValue(72 + Ch - 42), _
                                    I_ODR.GetValue(30 + Ch - 42), False)

                    Else
                        strTemp = ""

                    End If
                    lvi.SubItems.Add(strTemp)
                Next

                ' Third row, built like the second, holds the AFTER values under the String093
                ' label.
                lvi = lvw.Items.Add("")

                For i = 1 To 5
                    lvi.SubItems.Add("")
                Next
                lvi.SubItems.Add(g_ClsAppMessage.GetMessage("String093"))

                ' Ch runs over the AFTER ordinals 48-53, and Ch - 48 is the gas index.
                For Ch = 48 To 60 - 6 - 1
                    ' Liner Channel
                    Dim strTemp As String
                    If Not ((I_ODR.GetValue(78 + Ch - 48) = False Or I_ODR.GetValue(Ch) Is DBNull.Value) OrElse I_ODR.GetValue(Ch) = (g_ClsConst.NO_DATA)) Then


                        ' Values at or below NO_DATA print "---*". That check comes first, so the
                        ' code values in the next branch only apply when they are above NO_DATA.
                        If I_ODR.GetValue(Ch) <= g_ClsConst.NO_DATA Then

                            '   Liner Channel
                            strTemp = "---*"

                        ElseIf I_ODR.GetValue(Ch) < -3 Then '   MFC1, MFC2, MFC3

                            ' The codes -4, -5 and -6 print FLOW, COMM and ZERO. Any other value
                            ' below -3 prints ERROR.
                            Select Case CInt(I_ODR.GetValue(Ch))
                                Case (-4)
                                    strTemp = "FLOW"
                                Case (-5)
                                    strTemp = "COMM"
                                Case (-6)
                                    strTemp = "ZERO"
                                Case Else
                                    strTemp = "ERROR"
                            End Select

                        Else

                            strTemp = g_ClsOther.CheckGasFullScale_(g_ClsOther.catData(iFlag, _
                                 g_ClsOther.GasValueAtFormat(I_ODR.GetValue(Ch), I_ODR.GetValue(24 + Ch - 48), _
                                g_ClsOther.catFS(I_ODR.GetValue(12 + Ch - 48), I_ODR.GetValue(36 + Ch - 48)), _
                                I_ODR.GetValue(60 + Ch - 48), (I_ODR.GetValue(66 + Ch - 48)), I_ODR.GetValue(54 + Ch - 48), _
                                "", False), I_ODR.GetValue(36 + Ch - 48), True), _
                                g_ClsOther.catFS(I_ODR.GetValue(12 + Ch - 48), I_ODR.GetValue(36 + Ch - 48)))

                            strTemp = strTemp & g_ClsOther.UnitStr(iFlag, _
                                        I_ODR.GetValue(36 + Ch - 48), I_ODR.GetValue(Ch), _
                                        I_ODR.GetValue(12 + Ch - 48), _
                                        I_ODR.GetValue(72 + Ch - 48), _
                                        I_ODR.GetValue(30 + Ch - 48), False)

                        End If
                    Else
                        strTemp = ""

                    End If
                    lvi.SubItems.Add(strTemp)
                Next
            End While

            ' The reader is closed once all rows are built, and the rest of the method only sets
            ' the print layout.
            I_ODR.Close()

            ' These three StringFormat objects are shared by every column that has the same
            ' alignment.
            Dim StrFmt As New StringFormat
            StrFmt.Alignment = StringAlignment.Near

            Dim StrFmtRight As New StringFormat
            StrFmtRight.Alignment = StringAlignment.Far

            Dim StrFmtCenter As New StringFormat
            StrFmtCenter.Alignment = StringAlignment.Center

            lvwPrint.Font = m_fntCalTest

            ' Columns 7 and up are named "Channel n" and get width 75. Columns 0-6 get fixed
            ' widths matching the first six fields and the label column. Each column's print
            ' alignment copies its ListView TextAlign.
            For Ch = 0 To lvwPrint.Columns.Count - 1
                If Ch > 6 Then
                    Me.m_PrintAttr(Ch).ColumnName = "Channel " & Ch
                    Me.m_PrintAttr(Ch).Width = 75
                ElseIf Ch = 0 Then
                    Me.m_PrintAttr(Ch).Width = 110
                ElseIf Ch = 1 Then
                    Me.m_PrintAttr(Ch).Width = 95
                ElseIf Ch = 2 Then
                    Me.m_PrintAttr(Ch).Width = 95
                ElseIf Ch = 3 Then
                    Me.m_PrintAttr(Ch).Width = 55
                ElseIf Ch = 4 Then
                    Me.m_PrintAttr(Ch).Width = 110
                ElseIf Ch = 5 Then
                    Me.m_PrintAttr(Ch).Width = 65
                ElseIf Ch = 6 Then
                    Me.m_PrintAttr(Ch).Width = 68
                End If
                Select Case lvwPrint.Columns(Ch).TextAlign
                    Case HorizontalAlignment.Center
                        Me.m_PrintAttr(Ch).StrFormat = StrFmtCenter
                    Case HorizontalAlignment.Left
                        Me.m_PrintAttr(Ch).StrFormat = StrFmt
                    Case HorizontalAlignment.Right
                        Me.m_PrintAttr(Ch).StrFormat = StrFmtRight
                End Select
            Next Ch

            ' Clearing the flag here stops the Finally block from calling EndUpdate a second time.
            lvw.EndUpdate()
            bUpdating = False

            lvw = Nothing
        Finally
            ' The Finally block always ends the list update and disconnects, even when the query
            ' or the loop throws.
            If bUpdating Then
                lvwPrint.EndUpdate()
            End If
            If Not (I_O Is Nothing) Then
                I_O.Disconnect()
            End If

        End Try

    End Sub

#End Region

#Region "  Print Test Results   "

    ''' <summary>
    ''' Confirms with the user, chooses the logs and month from the selected node, fills the print
    ''' lists, then prints. Any failure other than the print call's Win32Exception is logged and
    ''' reported with a generic message.
    ''' </summary>
    Private Sub btnReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReport.Click
        Dim ErrMsg As String
        Dim ReturnMessage As String
        Dim GspPrinterName As String

        Try
            '// Print enquery message here.
            ErrMsg = g_ClsAppMessage.GetMessage("Message037")
            If MessageBox.Show(ErrMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            ' An empty printer name leaves PrintDocument on its default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                GspPrinterName = g_Setting.Printer
            Else
                GspPrinterName = ""
            End If

            Dim strCheckCmd As String = ""

            Dim isCalLog As Boolean = False
            Dim isTestLog As Boolean = False

            Dim strType As String = ""
            ' ORG_INITIAL, INITIAL, CHECKED and EXECUTE print both logs with no month filter. DAY is a
            ' month node: its text becomes the dateGroup, and its parent decides which log is
            ' printed. Any other node leaves both flags False.
            Select Case tvwHistory.SelectedNode.ImageIndex

                Case Bitmaps.LOG.ORG_INITIAL, Bitmaps.LOG.INITIAL, Bitmaps.LOG.CHECKED, Bitmaps.LOG.EXECUTE
                    isCalLog = True
                    isTestLog = True
                    strCheckCmd = ""
                    strType = g_ClsAppMessage.GetMessage("String510")

                Case Bitmaps.LOG.DAY

                    ' A DAY node with no parent prints both logs, and its own text still becomes
                    ' the month filter below.
                    If tvwHistory.SelectedNode.Parent Is Nothing Then
                        isCalLog = True
                        isTestLog = True
                        strType = g_ClsAppMessage.GetMessage("String510")
                    Else
                        Select Case tvwHistory.SelectedNode.Parent.ImageIndex
                            Case Bitmaps.LOG.ORGANIZATION
                                isCalLog = True
                                isTestLog = False
                            Case Bitmaps.LOG.STATION
                                isCalLog = False
                                isTestLog = True
                            Case Else
                                isCalLog = False
                                isTestLog = False
                        End Select
                    End If

                    ' The node text is handed to prtCalLog as dateGroup, so it must have the year
                    ' and month at the positions prtCalLog reads.
                    strCheckCmd = tvwHistory.SelectedNode.Text
            End Select


            ' Any node other than those listed leaves both flags False, so neither list is
            ' refilled before the stream is built.
            If isCalLog = True Then
                prtCalLog(strCheckCmd)
            End If
            If isTestLog = True Then
                prtTestLog(strCheckCmd)
            End If


            ''// Change dsf log to memory stream
            Dim streamTest As MemoryStream = MakeStream(Chr(9), strType, isCalLog, isTestLog)

            ' The stream is kept in a form field rather than a local, so members outside this
            ' method can reach it.
            Me.m_SRforPrint = New StreamReader(streamTest)
            Dim pd As New PrintDocument

            If Not GspPrinterName = "" Then
                pd.PrinterSettings.PrinterName = GspPrinterName
            End If

            ' PrintDocument margins are in hundredths of an inch, and the page is printed
            ' landscape.
            pd.DefaultPageSettings.Margins.Left = 10
            pd.DefaultPageSettings.Margins.Right = 40
            pd.DefaultPageSettings.Margins.Top = 40
            pd.DefaultPageSettings.Margins.Bottom = 80
            pd.DefaultPageSettings.Landscape = True

            ' The page counter is reset to 1 before each print job.
            Me.m_CountPage = 1
            pd.DocumentName = Application.ProductName
            ''// Added print contents event handler
            AddHandler pd.PrintPage, AddressOf pdcCalTest_Print
            ''// Send for printing
            Try
                ' Print raises PrintPage once per page. A Win32Exception from it is only written
                ' to debug output, and the user gets no message.
                pd.Print()

            Catch ex As Win32Exception
                Debug.WriteLine(ex.ErrorCode)
            End Try

        Catch ex As Exception
            ' The message and stack trace are logged at RELEASE level before the generic error
            ' message is shown.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            ReturnMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(ReturnMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
