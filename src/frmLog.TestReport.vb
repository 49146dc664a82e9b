' Builds a printable test report by querying joined BUMP and LOG_HEAD records and filling the
' lvwPrintTest list view with three rows per record. The record filter comes from the selected
' history-tree path, the serial, station and user check boxes, and an optional year-month group.
' The column settings in m_PrintAttr (width, header text, alignment) are refreshed after the rows
' are filled. The list update and the database connection are both released in a Finally block,
' even on failure.
Imports DockingE2.General
Imports System.Data.OleDb

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "General Property for print operation"

#End Region


#Region "Private function for print test report"
    ''' <summary>
    ''' Fills lvwPrintTest from the database. dateGroup is either empty, which means no date filter,
    ''' or a string whose characters 0-3 hold the year and characters 5-6 hold the month.
    ''' </summary>
    Private Sub prtTestLog(ByVal dateGroup As String)

        Dim strSQL As String
        Dim strSQL2 As String
        Dim strSQLp As String
        Dim m_DBcn As OleDbCon = Nothing
        Dim m_DataReader As OleDb.OleDbDataReader
        ' The selected tree node's full path drives the filter, so a node must be selected before
        ' this runs; a Nothing SelectedNode throws here, outside the Try.
        Dim strPath As String = tvwHistory.SelectedNode.FullPath
        Dim nRec As Short
        Dim li As ListViewItem
        Dim nCh As Short
        Dim nSlash As Short
        Dim strParamFull As String
        Dim strParam As String
        Dim strWhere As String
        Dim strSubItem As String
        Dim strFlow As String

        Dim NearStringFormat As StringFormat
        Dim FarStringFormat As StringFormat
        Dim CenterStringFormat As StringFormat
        Dim strJudge As String
        Dim strfullp1 As String
        Dim strfullp2 As String
        Dim datep1 As Date
        Dim datep2 As Date
        Dim dateUsing As Date
        Dim arrStrField() As String
        Dim objLst As ListView
        Dim nrow As Integer
        Dim ncol As Integer
        Dim nFlag As Short
        Dim AlignFlag As HorizontalAlignment
        Dim bUpdating As Boolean = False

        ' The connection object is created inside the Try so that the Finally block can disconnect
        ' it whenever construction succeeded.
        Try
            '////////////////////////////////////////
            m_DBcn = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            '////////////////////////////////////////
            strSQL = ""
            strSQLp = ""
            strWhere = ""
            ' Path segments are consumed left to right in the fixed order serial, station, user,
            ' one segment per checked box. For example, "A\B\C" with all three checked gives
            ' SERIALNO 'A', then STATIONID 'B', then USERID 'C'. The tree's levels must therefore
            ' match the checked boxes in that order.
            If chkSerialNo.Checked = True Then
                nSlash = InStr(strPath, "\")
                If nSlash = 0 Then
                    ' With no backslash left, the whole remaining path is the value. Single quotes
                    ' are doubled so the value stays inside the SQL string literal.
                    strWhere = strWhere & " AND CH.SERIALNO = '" & strPath.Substring(0).Replace("'", "''") & "'"
                    strPath = ""
                Else
                    strWhere = strWhere & " AND CH.SERIALNO = '" & strPath.Substring(0, InStr(strPath, "\") - 1).Replace("'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If
            End If

            If chkStationID.Checked = True Then
                nSlash = InStr(strPath, "\")
                If nSlash = 0 Then
                    strWhere = strWhere & " AND CH.STATIONID = '" & strPath.Substring(0).Replace("'", "''") & "'"
                    strPath = ""
                Else
                    strWhere = strWhere & " AND CH.STATIONID = '" & strPath.Substring(0, InStr(strPath, "\") - 1).Replace("'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If
            End If


            If chkUserID.Checked = True Then
                nSlash = InStr(strPath, "\")
                If nSlash = 0 Then
                    strWhere = strWhere & " AND CH.USERID = '" & strPath.Substring(0).Replace("'", "''") & "'"
                    strPath = ""
                Else
                    strWhere = strWhere & " AND CH.USERID = '" & strPath.Substring(0, InStr(strPath, "\") - 1).Replace("'", "''") & "'"
                    strPath = Mid(strPath, InStr(strPath, "\") + 1)
                End If
            End If

            strParam = ""

            '///////////////////////////////////////////////////////////////
            strSQL2 = "SELECT"
            strSQL2 = strSQL2 + " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, "
            strSQL2 = strSQL2 + " CH.LUNCHBREAK,"
            strSQL2 = strSQL2 + " CH.GAS1NAME, CH.GAS2NAME, CH.GAS3NAME, CH.GAS4NAME, CH.GAS5NAME, CH.GAS6NAME, "
            strSQL2 = strSQL2 + " CH.GAS1FULL, CH.GAS2FULL, CH.GAS3FULL, CH.GAS4FULL, CH.GAS5FULL, CH.GAS6FULL, "
            strSQL2 = strSQL2 + " CH.GAS1DESIT, CH.GAS2DESIT, CH.GAS3DESIT, CH.GAS4DESIT, CH.GAS5DESIT, CH.GAS6DESIT, "
            strSQL2 = strSQL2 + " CH.GAS1POINT, CH.GAS2POINT, CH.GAS3POINT, CH.GAS4POINT, CH.GAS5POINT, CH.GAS6POINT, "
            strSQL2 = strSQL2 + " CH.GAS1UNIT, CH.GAS2UNIT, CH.GAS3UNIT, CH.GAS4UNIT, CH.GAS5UNIT, CH.GAS6UNIT, "
            strSQL2 = strSQL2 + " CH.GAS1RATIO, CH.GAS2RATIO, CH.GAS3RATIO, CH.GAS4RATIO, CH.GAS5RATIO, CH.GAS6RATIO, "
            strSQL2 = strSQL2 + " CH.GAS1BEFORE, CH.GAS2BEFORE, CH.GAS3BEFORE, CH.GAS4BEFORE, CH.GAS5BEFORE, CH.GAS6BEFORE, "
            strSQL2 = strSQL2 + " CH.GAS1AFTER, CH.GAS2AFTER, CH.GAS3AFTER, CH.GAS4AFTER, CH.GAS5AFTER, CH.GAS6AFTER, "
            strSQL2 = strSQL2 + " CH.GAS1JUDGE, CH.GAS2JUDGE, CH.GAS3JUDGE, CH.GAS4JUDGE, CH.GAS5JUDGE, CH.GAS6JUDGE, "

            strSQL2 = strSQL2 + " CH.GAS1_IRHIFS, CH.GAS2_IRHIFS, CH.GAS3_IRHIFS, CH.GAS4_IRHIFS, CH.GAS5_IRHIFS, CH.GAS6_IRHIFS, "
            strSQL2 = strSQL2 + " CH.GAS1_IRHICHG, CH.GAS2_IRHICHG, CH.GAS3_IRHICHG, CH.GAS4_IRHICHG, CH.GAS5_IRHICHG, CH.GAS6_IRHICHG, "
            strSQL2 = strSQL2 + " CH.GAS1_IRHIPNT, CH.GAS2_IRHIPNT, CH.GAS3_IRHIPNT, CH.GAS4_IRHIPNT, CH.GAS5_IRHIPNT, CH.GAS6_IRHIPNT, "
            strSQL2 = strSQL2 + " CH.GAS1_IRHIUNIT, CH.GAS2_IRHIUNIT, CH.GAS3_IRHIUNIT, CH.GAS4_IRHIUNIT, CH.GAS5_IRHIUNIT, CH.GAS6_IRHIUNIT, "


            strSQL2 = strSQL2 + " CH.GAS1ENABLE, CH.GAS2ENABLE, CH.GAS3ENABLE, CH.GAS4ENABLE, CH.GAS5ENABLE, CH.GAS6ENABLE,"
            strSQL2 = strSQL2 + " CH.SEQNO "
            strSQL2 = strSQL2 + " FROM BUMP AS CH, LOG_HEAD AS LH"
            strSQL2 = strSQL2 + " WHERE "
            strSQL2 = strSQL2 + " CH.RELNO = LH.SEQNO AND PROCESS_ERR = 0 "
            '///////////////////////////////////////////////////////////////
            strSQL = strSQL2


            ' The first half of the union takes rows whose DATE_PC equals this literal and filters
            ' them by DATES.
            strSQL = strSQL & " AND CH.DATE_PC = #12/31/1899#"
            If dateGroup <> "" Then
                ' The month range is [first of month, first of next month). Format "s" gives a
                ' sortable timestamp and its first 10 characters are yyyy-MM-dd. For month 12,
                ' AddMonths(1) rolls the upper bound into January of the next year.
                strSQL = strSQL & "AND CH.DATES >= #" & Format$(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.DATES < #" & Format$(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If

            If strWhere <> "" Then strSQL = strSQL & strWhere

            ' Both halves share strSQL2's column list, so UNION can combine them. UNION also drops
            ' rows that appear in both.
            strSQL = strSQL & " UNION "
            strSQL = strSQL & strSQL2

            ' The second half takes the remaining rows and filters them by DATE_PC instead of
            ' DATES.
            strSQL = strSQL & " AND CH.DATE_PC <> #12/31/1899#"
            If dateGroup <> "" Then
                strSQL = strSQL & "AND CH.DATE_PC >= #" & Format$(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.DATE_PC < #" & Format$(New Date(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If

            If strWhere <> "" Then strSQL = strSQL & strWhere
            ' The ORDER BY applies to the whole union and uses the LOGDATE alias, because the two
            ' halves filter on different date columns.
            strSQL = strSQL & " ORDER BY CH.SERIALNO, LOGDATE"
            m_DataReader = m_DBcn.SelectSql(strSQL)

            li = Nothing

            Dim dataInfo As New ListViewItem.ListViewSubItem
            objLst = lvwPrintTest
            ' Preserve keeps any existing print attributes while sizing the array to one entry per
            ' list column.
            ReDim Preserve m_PrintAttr(objLst.Columns.Count - 1)
            objLst.BeginUpdate()
            ' This flag lets the Finally block call EndUpdate only when BeginUpdate ran and the
            ' normal EndUpdate was not reached.
            bUpdating = True
            objLst.Items.Clear()
            While m_DataReader.Read = True
                ' Each record's first row starts with the serial number; station, user, model and
                ' the general-format log date follow.
                li = objLst.Items.Add(m_DataReader.GetValue(0))
                li.SubItems.Add(m_DataReader.GetValue(1))
                li.SubItems.Add(m_DataReader.GetValue(2))
                li.SubItems.Add(m_DataReader.GetValue(3))
                '2007. 02. 22
                li.SubItems.Add(Format(m_DataReader.GetValue(4), "G"))
                strJudge = ""
                '///////////////////////////////////////////////////////
                Select Case SimpleJudge(CInt(m_DataReader.GetValue(90)), DATATYPE.SAMPLE)
                    Case 0
                        strJudge = "FAIL"
                    Case 1
                        strJudge = "PASS"
                    Case 2
                        strJudge = "PASS & FAIL"
                End Select
                '///////////////////////////////////////////////////////

                li.SubItems.Add(strJudge)
                li.SubItems.Add(g_ClsAppMessage.GetMessage("String101"))

                ' For each of the six gases (name columns 6-11), the cell is blank when the gas's
                ' ENABLE is False or its BEFORE value is null or NO_DATA. Otherwise it shows the
                ' name followed by the FULL value, formatted by POINT, and the UNIT in
                ' parentheses.
                For nCh = 6 To 11
                    If (m_DataReader.GetValue(84 + nCh - 6) = False Or m_DataReader.GetValue(42 + nCh - 6) Is DBNull.Value) _
                    OrElse m_DataReader.GetValue(42 + nCh - 6) = g_ClsConst.NO_DATA Then
                        li.SubItems.Add("")
                    Else
                        li.SubItems.Add(m_DataReader.GetValue(nCh) & "(" & Format(m_DataReader.GetValue(12 + nCh - 6), g_ClsOther.GasValueFormat(CInt(m_DataReader.GetValue(24 + nCh - 6)))) & m_DataReader.GetValue(30 + nCh - 6) & ")")
                    End If
                Next nCh

                ' The second row leaves the first six columns blank so its label and values line
                ' up under the gas columns of the first row.
                li = objLst.Items.Add("")
                For nCh = 1 To 5
                    li.SubItems.Add("")
                Next nCh
                li.SubItems.Add(g_ClsAppMessage.GetMessage("String104"))
                Dim strCal As String
                ' Each cell shows the gas's BEFORE value, formatted with its DESIT column. If the
                ' matching AFTER value is below -3, the cell shows "---" instead.
                For nCh = 42 To 47

                    If (m_DataReader.GetValue(84 + nCh - 42) = False Or m_DataReader.GetValue(nCh) Is DBNull.Value) _
                    OrElse m_DataReader.GetValue(nCh) = g_ClsConst.NO_DATA Then
                        strCal = ""
                    Else
                        If m_DataReader.GetValue(48 + nCh - 42) < -3 Then
                            strCal = "---"
                        Else
                            strCal = g_ClsOther.DigitToFormat2(CSng(m_DataReader.GetValue(nCh)), CSng(m_DataReader.GetValue(18 + nCh - 42)))
                        End If
                    End If
                    ' Only numeric results get a unit suffix, so blanks and "---" are left as they
                    ' are.
                    If IsNumeric(strCal) Then
                        strCal = strCal & g_ClsOther.UnitStr(CAT_MEASURE, CSng(m_DataReader.GetValue(36 + nCh - 42)), _
                                                                     CSng(m_DataReader.GetValue(nCh)), CSng(m_DataReader.GetValue(12 + nCh - 42)), _
                                                                     g_ClsStringHandler.DBNull2NullStr(m_DataReader.GetValue(78 + nCh - 42)), CStr(m_DataReader.GetValue(30 + nCh - 42)), False)
                    End If

                    li.SubItems.Add(strCal)
                Next nCh

                ' The third row holds the AFTER values, aligned the same way as the second row.
                li = objLst.Items.Add("")
                For nCh = 1 To 5
                    li.SubItems.Add("")
                Next nCh
                li.SubItems.Add(g_ClsAppMessage.GetMessage("String103"))
                Dim strCorr As String
                For nCh = 48 To 53

                    If (m_DataReader.GetValue(84 + nCh - 48) = False Or m_DataReader.GetValue(nCh) Is DBNull.Value) _
                    OrElse m_DataReader.GetValue(nCh) = g_ClsConst.NO_DATA Then
                        strCorr = ""
                    Else
                        ' AFTER values below -3 are codes rather than readings. Adding 6 maps -4
                        ' to FLOW, -5 to COMM and -6 to ZERO, and anything lower (for example -7
                        ' gives -1) to ERROR.
                        If m_DataReader.GetValue(nCh) < -3 Then
                            Select Case CInt(m_DataReader.GetValue(nCh)) - (-6)
                                Case 2
                                    strCorr = "FLOW"
                                Case 1
                                    strCorr = "COMM"
                                Case 0
                                    strCorr = "ZERO"
                                Case Else
                                    strCorr = "ERROR"
                            End Select

                        Else
                            strCorr = g_ClsOther.DigitToFormat2(CSng(m_DataReader.GetValue(nCh)), CSng(m_DataReader.GetValue(18 + nCh - 48)))
                            If IsNumeric(strCorr) Then
                                strCorr = strCorr & g_ClsOther.UnitStr(CAT_MEASURE, CSng(m_DataReader.GetValue(36 + nCh - 48)), _
                                                                           CSng(m_DataReader.GetValue(nCh)), CSng(m_DataReader.GetValue(12 + nCh - 48)), _
                                                                           g_ClsStringHandler.DBNull2NullStr(m_DataReader.GetValue(78 + nCh - 48)), CStr(m_DataReader.GetValue(30 + nCh - 48)), False)
                            End If

                        End If
                    End If

                    ' A JUDGE value of 1 adds an asterisk to the AFTER cell. A null JUDGE leaves
                    ' the cell unmarked; the IsNot check runs first so that the comparison never
                    ' sees DBNull.
                    If m_DataReader.GetValue(54 + nCh - 48) IsNot DBNull.Value AndAlso m_DataReader.GetValue(54 + nCh - 48) = 1 Then
                        li.SubItems.Add(strCorr & "*")
                    Else
                        li.SubItems.Add(strCorr)
                    End If
                Next nCh
            End While

            ' The reader is closed before the layout work. The connection itself is released only
            ' in Finally.
            m_DataReader.Close()

            NearStringFormat = New StringFormat
            NearStringFormat.Alignment = StringAlignment.Near
            FarStringFormat = New StringFormat
            FarStringFormat.Alignment = StringAlignment.Far
            CenterStringFormat = New StringFormat
            CenterStringFormat.Alignment = StringAlignment.Center

            ' The list takes the report font, so the print layout matches what the list shows.
            lvwPrintTest.Font = m_fntCalTest

            For ncol = 0 To objLst.Columns.Count - 1
                ' Every column after index 6 is treated as a gas channel, gets width 75, and is
                ' named after its own index; for example, column 7 becomes "Channel 7". Columns
                ' 0-6 keep their names and get fixed widths.
                If ncol > 6 Then
                    m_PrintAttr(ncol).ColumnName = "Channel " & CStr(ncol)
                    m_PrintAttr(ncol).Width = 75
                ElseIf ncol = 0 Then
                    m_PrintAttr(ncol).Width = 110
                ElseIf ncol = 1 Then
                    m_PrintAttr(ncol).Width = 95
                ElseIf ncol = 2 Then
                    m_PrintAttr(ncol).Width = 95
                ElseIf ncol = 3 Then
                    m_PrintAttr(ncol).Width = 55
                ElseIf ncol = 4 Then
                    m_PrintAttr(ncol).Width = 110
                ElseIf ncol = 5 Then
                    m_PrintAttr(ncol).Width = 65
                ElseIf ncol = 6 Then
                    m_PrintAttr(ncol).Width = 68
                End If

                ' Each column's print alignment mirrors the list column's TextAlign. Any other
                ' alignment value leaves the previous StrFormat in place.
                Select Case objLst.Columns(ncol).TextAlign
                    Case HorizontalAlignment.Center
                        m_PrintAttr(ncol).StrFormat = CenterStringFormat
                    Case HorizontalAlignment.Left
                        m_PrintAttr(ncol).StrFormat = NearStringFormat
                    Case HorizontalAlignment.Right
                        m_PrintAttr(ncol).StrFormat = FarStringFormat
                End Select
            Next
            ' Clearing the flag after EndUpdate prevents Finally from calling EndUpdate a second
            ' time.
            objLst.EndUpdate()
            bUpdating = False
            objLst = Nothing

        Finally
            ' On an exception during filling, this ends the pending list update so the control is
            ' not left suspended.
            If bUpdating Then
                lvwPrintTest.EndUpdate()
            End If
            ' The connection is disconnected on both normal and failing exits, whenever it was
            ' created.
            If m_DBcn IsNot Nothing Then
                m_DBcn.Disconnect()
            End If
        End Try

    End Sub
#End Region

#Region " Windows Form Designer generated code "


#End Region

End Class
