' Builds the log form's history tree from one UNION query over the log tables. RefreshHistoryTree
' first resets the window title, the list view, the buttons and the detail area. It then assembles
' SQL whose columns and their order follow the serial, station and user check boxes and the
' type/date radio choice, and it tags each record category with a numeric TYPE. Each returned row
' is walked field by field, and each field becomes one tree level: a node with the same text is
' reused, otherwise a new node is added with a matching icon. Tree redraw is suspended during the
' refill, and the database connection is released in Finally whether or not the refill throws.
Imports System.Data.OleDb

Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#If False Then ' duplicate of frmLog.vb's LVM_HISTORY_ID_COL, left out of the build
    Private Const LVM_HISTORY_ID_COL As Int32 = 11
#End If

    Private Sub RefreshHistoryTree()
        Dim dbcon As OleDbCon = Nothing
        Dim reader As OleDbDataReader
        Dim j As Integer
        Dim intSerialNoOrdinal As Integer
        Dim strFieldName As String
        Dim Node As TreeNode
        Dim strName As String
        Dim intIndex As Integer
        Dim strSQL As String
        Dim strType As String
        Dim strDevice As String
        ' Records whether BeginUpdate is still outstanding, so that Finally calls EndUpdate only
        ' when the normal path did not already call it.
        Dim bUpdating As Boolean = False

        Try
            ' The title is the String109 caption, followed by the serial number in parentheses
            ' when the form is limited to one serial number.
            If m_SerialNo <> "" Then
                Me.Text = g_ClsAppMessage.GetMessage("String109") & "( " & m_SerialNo & " )"
            Else
                Me.Text = g_ClsAppMessage.GetMessage("String109")
            End If

            ' After a refill nothing is selected, so the list, its buttons and the detail area are
            ' emptied rather than left showing the previous selection.
            lvwHistory.Clear()
            pnlButton.Enabled = False
            btnReport.Enabled = False

            ClearHistoryDetail()

            dbcon = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            ' First branch: alarm headers, tagged TYPE 1. Each branch below emits the same
            ' optional columns in the same order, then MODEL, then TYPE and DATE_GROUP in the
            ' order the radio picks. UNION matches columns by position, so adding or reordering a
            ' column means changing every branch and the ORDER BY alike.
            strSQL = "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " USERID,"
            End If
            If rdbType.Checked = True Then
                ' The literal 1 is concatenated into the text as "1 AS TYPE". Putting TYPE before
                ' DATE_GROUP makes the type level sit above the month level in the tree; the Else
                ' order reverses the two levels.
                strSQL += " MODEL, " & 1 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 1 & " AS TYPE"
            End If
            strSQL += " FROM LOG_HEAD"
            strSQL += " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadAlarm)
            If m_SerialNo <> "" Then
                ' Doubling each apostrophe keeps a serial number such as O'x inside the quoted SQL
                ' literal instead of ending it early.
                strSQL += " AND SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If

            ' Interval headers, tagged TYPE 4 and grouped by header month like the alarm branch.
            strSQL += " UNION ALL"
            strSQL += " ("
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 4 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 4 & " AS TYPE"
            End If
            strSQL += " FROM LOG_HEAD"
            strSQL += " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadInterval)
            If m_SerialNo <> "" Then
                strSQL += " AND SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If
            strSQL += ")"

            strSQL += " UNION ALL"
            strSQL += " ("
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 7 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 7 & " AS TYPE"
            End If
            strSQL += " FROM LOG_HEAD"
            ' Headers of this kind are tagged TYPE 7.
            strSQL += " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadBarhole)
            If m_SerialNo <> "" Then
                strSQL += " AND SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If
            strSQL += ")"

            'Channel
            strSQL += " UNION ALL"
            strSQL += " ("
            ' Channel history, tagged TYPE 2, joins each header to its CHISTORY rows through SEQNO
            ' = RELNO. Two selects split the rows on CAL_DATE_PC.
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " LH.SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " LH.STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " LH.USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 2 & " AS TYPE, FORMAT(CH.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(CH.DATES,'yyyy/MM') AS DATE_GROUP, " & 2 & " AS TYPE"
            End If
            strSQL += " FROM LOG_HEAD AS LH, CHISTORY AS CH"
            ' Rows whose CAL_DATE_PC equals this literal date are grouped by CH.DATES; the second
            ' select groups the remaining rows by CAL_DATE_PC itself.
            strSQL += " WHERE LH.SEQNO = CH.RELNO AND CH.CAL_DATE_PC = #12/31/1899#"
            If m_SerialNo <> "" Then
                strSQL += " AND LH.SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If

            ' Plain UNION removes rows the two halves have in common, so a month found by both
            ' halves yields one row.
            strSQL += " UNION"
            strSQL += " SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " LH.SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " LH.STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " LH.USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 2 & " AS TYPE, FORMAT(CH.CAL_DATE_PC,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(CH.CAL_DATE_PC,'yyyy/MM') AS DATE_GROUP, " & 2 & " AS TYPE"
            End If

            strSQL += " FROM LOG_HEAD AS LH, CHISTORY AS CH"
            strSQL += " WHERE LH.SEQNO = CH.RELNO AND CH.CAL_DATE_PC <> #12/31/1899#"
            If m_SerialNo <> "" Then
                strSQL += " AND LH.SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If

            strSQL += ")"

            'Bump
            strSQL += " UNION ALL"
            strSQL += " ("
            ' Bump rows, tagged TYPE 6, use the same split as the channel group. Rows whose
            ' DATE_PC equals the literal date are grouped by B.DATES, and the others are grouped
            ' by B.DATE_PC.
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " LH.SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " LH.STATIONID,"
            End If

            If chkUserID.Checked = True Then
                strSQL += " LH.USERID,"
            End If

            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 6 & " AS TYPE, FORMAT(B.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(B.DATES,'yyyy/MM') AS DATE_GROUP, " & 6 & " AS TYPE"
            End If

            strSQL += " FROM LOG_HEAD AS LH, BUMP AS B"
            strSQL += " WHERE LH.SEQNO = B.RELNO AND B.DATE_PC = #12/31/1899#"
            If m_SerialNo <> "" Then
                strSQL += " AND LH.SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If

            strSQL += " UNION "
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " LH.SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " LH.STATIONID,"
            End If

            If chkUserID.Checked = True Then
                strSQL += " LH.USERID,"
            End If

            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 6 & " AS TYPE, FORMAT(B.DATE_PC,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(B.DATE_PC,'yyyy/MM') AS DATE_GROUP, " & 6 & " AS TYPE"
            End If

            strSQL += " FROM LOG_HEAD AS LH, BUMP AS B"
            strSQL += " WHERE LH.SEQNO = B.RELNO AND B.DATE_PC <> #12/31/1899#"
            If m_SerialNo <> "" Then
                strSQL += " AND LH.SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If
            strSQL += ")"

            strSQL += " UNION ALL"
            strSQL += " ("
            ' Snapshot headers, tagged TYPE 8.
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 8 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 8 & " AS TYPE"
            End If

            strSQL += " FROM LOG_HEAD"
            strSQL += " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadSnapShot)
            If m_SerialNo <> "" Then
                strSQL += " AND SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If
            strSQL += ")"

            strSQL += " UNION ALL"

            strSQL += " ("
            ' Leak snapshot headers, tagged TYPE 9.
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 9 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 9 & " AS TYPE"
            End If

            strSQL += " FROM LOG_HEAD"
            strSQL += " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadLeakSnapShot)

            If m_SerialNo <> "" Then
                strSQL += " AND SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If
            strSQL += ")"

            'Alarm Event
            strSQL += " UNION ALL"

            strSQL += " ("
            ' Alarm, trouble and optional power events all use TYPE 3, so their months merge under
            ' one event node. UNION inside the parentheses drops duplicate rows across the event
            ' tables.
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " LH.SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " LH.STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " LH.USERID,"
            End If

            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 3 & " AS TYPE, FORMAT(AE.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(AE.DATES,'yyyy/MM') AS DATE_GROUP, " & 3 & " AS TYPE"
            End If

            strSQL += " FROM LOG_HEAD AS LH, ALARM_EVENT AS AE"
            strSQL += " WHERE LH.SEQNO = AE.RELNO"
            If m_SerialNo <> "" Then
                strSQL += " AND LH.SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If

            'Trouble Event
            strSQL += " UNION "
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " LH.SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " LH.STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " LH.USERID,"
            End If

            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 3 & " AS TYPE, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP, " & 3 & " AS TYPE"
            End If

            strSQL += " FROM LOG_HEAD AS LH, TROUBLE_EVENT AS TE"
            strSQL += " WHERE LH.SEQNO = TE.RELNO"
            If m_SerialNo <> "" Then
                strSQL += " AND LH.SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If

            ' The power event select is added only when the setting enables it. The closing
            ' parenthesis below sits outside this If, so the parentheses balance in both cases.
            If g_Setting.VisiblePowerEvent = True Then
                'Power Event
                strSQL += " UNION "
                strSQL += "SELECT DISTINCT"
                If chkSerialNo.Checked = True Then
                    strSQL += " LH.SERIALNO,"
                End If
                If chkStationID.Checked = True Then
                    strSQL += " LH.STATIONID,"
                End If
                If chkUserID.Checked = True Then
                    strSQL += " LH.USERID,"
                End If

                If rdbType.Checked = True Then
                    strSQL += " MODEL, " & 3 & " AS TYPE, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP"
                Else
                    strSQL += " MODEL, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP, " & 3 & " AS TYPE"
                End If

                strSQL += " FROM LOG_HEAD AS LH, POWER_EVENT AS TE"
                strSQL += " WHERE LH.SEQNO = TE.RELNO"
                If m_SerialNo <> "" Then
                    strSQL += " AND LH.SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
                End If
            End If


            strSQL += ")"


            'Note
            strSQL += " UNION ALL"
            ' Notes come from IDS rather than LOG_HEAD, are tagged TYPE 5, are grouped by
            ' LOAD_DATE, and include only rows with a non-empty NOTE.
            strSQL += " ("
            strSQL += "SELECT DISTINCT"
            If chkSerialNo.Checked = True Then
                strSQL += " SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " MODEL, " & 5 & " AS TYPE, FORMAT(LOAD_DATE,'yyyy/MM') AS DATE_GROUP"
            Else
                strSQL += " MODEL, FORMAT(LOAD_DATE,'yyyy/MM') AS DATE_GROUP, " & 5 & " AS TYPE"
            End If
            strSQL += " FROM IDS "
            strSQL += " WHERE [NOTE] <> '' "
            If m_SerialNo <> "" Then
                strSQL += " AND SERIALNO = '" & m_SerialNo.Replace("'", "''") & "'"
            End If
            strSQL += ")"

            ' Sorts by the same columns in the same order as the select lists, so rows arrive
            ' grouped level by level. Nodes are therefore added to the tree in sorted order.
            strSQL += " ORDER BY"
            If chkSerialNo.Checked = True Then
                strSQL += " SERIALNO,"
            End If
            If chkStationID.Checked = True Then
                strSQL += " STATIONID,"
            End If
            If chkUserID.Checked = True Then
                strSQL += " USERID,"
            End If
            If rdbType.Checked = True Then
                strSQL += " TYPE, DATE_GROUP"
            Else
                strSQL += " DATE_GROUP, TYPE"
            End If

            reader = dbcon.SelectSql(strSQL)

            ' Suspends drawing while the whole tree is cleared and refilled. EndUpdate below
            ' resumes it, or the one in Finally when the refill throws.
            tvwHistory.BeginUpdate()
            bUpdating = True
            ' Every node is rebuilt from the query, so no expansion or selection survives a
            ' refresh.
            tvwHistory.Nodes.Clear()

            ' MODEL is not itself a tree level, but its value picks the icon for serial-number
            ' nodes. Its ordinal is looked up once, before the loop.
            intSerialNoOrdinal = reader.GetOrdinal("MODEL")
            While (reader.Read())

                ' Each row starts its walk at the root collection. Node then tracks the deepest
                ' node placed so far for this row.
                Node = Nothing
                ' Fields are visited in select order, which makes each column one level deeper in
                ' the tree than the column before it.
                For j = 0 To reader.FieldCount - 1
                    strFieldName = reader.GetName(j)
                    If strFieldName <> "MODEL" Then
                        ' The value is taken as text, so a TYPE value arrives as a digit string
                        ' such as "2".
                        strName = reader.GetValue(j)

                        ' Replaces the type code with its localized caption. A code not listed
                        ' here keeps its digit text as the node name.
                        If strFieldName = "TYPE" Then
                            strType = strName
                            If strType = "4" Then
                                strName = g_ClsAppMessage.GetMessage("String061")
                            ElseIf strType = "1" Then
                                strName = g_ClsAppMessage.GetMessage("String062")
                            ElseIf strType = "2" Then
                                strName = g_ClsAppMessage.GetMessage("String063")
                            ElseIf strType = "6" Then
                                strName = g_ClsAppMessage.GetMessage("String064")
                            ElseIf strType = "3" Then
                                strName = g_ClsAppMessage.GetMessage("String065")
                            ElseIf strType = "5" Then
                                strName = g_ClsAppMessage.GetMessage("String066")
                            ElseIf strType = "7" Then
                                strName = g_ClsAppMessage.GetMessage("String069")
                            ElseIf strType = "8" Then
                                strName = g_ClsAppMessage.GetMessage("String070")
                            ElseIf strType = "9" Then
                                strName = g_ClsAppMessage.GetMessage("String080")
                            End If
                        End If

                        ' Looks for a node with the same text among the roots, or among the
                        ' children of the node placed for the previous field.
                        If Node Is Nothing Then
                            intIndex = g_ClsOther.GetTreeViewNodeIndex(tvwHistory.Nodes, strName)
                        Else
                            intIndex = g_ClsOther.GetTreeViewNodeIndex(Node.Nodes, strName)
                        End If

                        ' A -1 result means no match, so a node is added with its icon. For
                        ' example, with only the serial box checked and type first, the row (A1,
                        ' model, 2, m) adds root A1 with a model icon. The "2" is turned into the
                        ' String063 caption, which is added under A1 with the CALIBRATION icon,
                        ' and month m is added under it. A later row for A1, type 2 and another
                        ' month reuses the first two nodes and adds only the new month.
                        If intIndex = -1 Then
                            If Node Is Nothing Then
                                Node = tvwHistory.Nodes.Add(strName)
                            Else
                                Node = Node.Nodes.Add(strName)
                            End If


                            Select Case strFieldName
                                Case "TYPE"
                                    ' The icon is chosen by comparing the caption again, because
                                    ' strName already holds the localized text and no longer holds
                                    ' the digit.
                                    If strName = g_ClsAppMessage.GetMessage("String061") Then
                                        Node.ImageIndex = EnumDataImage.INTERVAL
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String062") Then
                                        Node.ImageIndex = EnumDataImage.ALARM
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String063") Then
                                        Node.ImageIndex = EnumDataImage.CALIBRATION
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String064") Then
                                        Node.ImageIndex = EnumDataImage.TEST
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String065") Then
                                        Node.ImageIndex = EnumDataImage.EVNT
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String066") Then
                                        Node.ImageIndex = EnumDataImage.MEMO
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String069") Then
                                        Node.ImageIndex = EnumDataImage.BARHOLE
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String070") Then
                                        Node.ImageIndex = EnumDataImage.SNAPSHOT
                                    ElseIf strName = g_ClsAppMessage.GetMessage("String080") Then
                                        Node.ImageIndex = EnumDataImage.LEAKSNAP
                                    End If
                                Case "SERIALNO"
                                    ' Serial-number nodes take their icon from the trimmed MODEL
                                    ' value of the same row. A model not listed leaves ImageIndex
                                    ' at its default.
                                    strDevice = Trim(reader.GetValue(intSerialNoOrdinal))
                                    If strDevice = "EAGLE2" Then
                                        Node.ImageIndex = EnumDataImage.DEVICEEAGLE2
                                    ElseIf strDevice = "GX-2012" Then
                                        Node.ImageIndex = EnumDataImage.DEVICE2012
                                    ElseIf strDevice = "Gas Tracer" Then
                                        Node.ImageIndex = EnumDataImage.DEVICE2012GT
                                    ElseIf strDevice = "GX-2009" Then
                                        Node.ImageIndex = EnumDataImage.DEVICE2009
                                    ElseIf strDevice = "CX-2" Then
                                        Node.ImageIndex = EnumDataImage.DEVICECX2
                                    ElseIf strDevice = "GP-03" _
                                        OrElse strDevice = "OX-03" _
                                        OrElse strDevice = "HS-03" _
                                        OrElse strDevice = "CO-03" _
                                        Then
                                        Node.ImageIndex = EnumDataImage.DEVICE03
                                    End If
                                Case "STATIONID"
                                    Node.ImageIndex = EnumDataImage.STATION
                                Case "USERID"
                                    Node.ImageIndex = EnumDataImage.USER
                                ' Reached for DATE_GROUP, the only other column that is not
                                ' skipped, so month nodes get the year-month icon.
                                Case Else
                                    Node.ImageIndex = EnumDataImage.YEARMONTH
                            End Select

                            ' Matching the selected image keeps the icon unchanged when the node
                            ' is selected.
                            Node.SelectedImageIndex = Node.ImageIndex
                        Else
                            ' The existing node becomes the parent for the next field, so later
                            ' rows merge into branches already built.
                            If Node Is Nothing Then
                                Node = tvwHistory.Nodes(intIndex)
                            Else
                                Node = Node.Nodes(intIndex)
                            End If

                        End If

                    End If

                Next

            End While

            ' The reader is closed before redraw resumes, on the path that finished reading.
            reader.Close()

            tvwHistory.EndUpdate()
            ' Clearing the flag stops Finally from calling EndUpdate a second time.
            bUpdating = False

        Finally
            ' Reached only when an exception was thrown after BeginUpdate, so the tree does not
            ' stay frozen.
            If bUpdating Then
                tvwHistory.EndUpdate()
            End If
            ' dbcon stays Nothing when the connection constructor threw, so the check prevents a
            ' call on Nothing.
            If dbcon IsNot Nothing Then
                dbcon.Disconnect()
            End If
        End Try

    End Sub

End Class
