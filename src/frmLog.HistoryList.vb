' Fills the history ListView for the node selected in the history tree. The node's path gives a
' month and a list name, and the list name picks one of nine list types. Each type builds its own
' SQL over the log tables for that calendar month, narrowed by the serial, station and user path
' segments that the checkboxes say are present. Rows are read once through an OleDb reader and
' become numbered items: a type-specific icon, five common subitems, five type-specific subitems,
' then the record ID and LOGNO. The ListView stays frozen during the fill, and the Finally block
' unfreezes it and disconnects even when a step throws. Option Strict Off is relied on because
' reader values are compared and assigned to typed variables without explicit casts.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------------------
    '   Log‚Ìˆê——ÁĪ‚ð XŽVE
    '---------------------------------------------------------------------------
    Private Sub RefreshHistoryList()
        ' Log‚Ìˆê——ÁĪ‚ðXV
        ' 2008/5/13 ID”‚Ì’ljÁ
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim lvSubItem As System.Windows.Forms.ListViewItem.ListViewSubItem
        ' This needs a selected node; with none, SelectedNode is Nothing and reading FullPath
        ' throws before the Try. The parsing below splits on backslashes, so the tree's path
        ' separator must be a backslash.
        Dim FullPath As String = tvwHistory.SelectedNode.FullPath
        Dim DateStr As String
        Dim ListName As String
        Dim ListType As Integer
        Dim sqlStr As String
        Dim i As Integer
        Dim NewData As Boolean
        Dim MyDBCon As OleDbCon
        Dim SN As String
        Dim model_name As String
        Dim prc_dt As DateTime
        Dim prd_dt As DateTime
        Dim MyReader As OleDb.OleDbDataReader
        Dim I_FIELD As Integer
        Dim P_FIELD As Integer
        Dim T_FIELD As Integer
        Dim D_FIELD As Integer
        Dim J_FIELD As Integer
        Dim M_FIELD As Integer
        Dim C_FIELD As Integer
        Dim Judge As Integer
        Dim JudgeField As Integer
        Dim GasPos As Integer
        Dim stp_cnt As Integer
        Dim ItemCount As Integer
        Dim SType As String
        Dim JudgeStr As String
        Dim sqlStr_w As String
        Dim AlarmTypeField As Integer
        Dim NoteField As Integer
        Dim GasNameField As Integer
        Dim LogNoField As Integer
        Dim ColNO_Count As Short
        Dim tmp_prc_dt As DateTime
        Dim tmp_prd_dt As DateTime
        ' This is True only between BeginUpdate and the normal EndUpdate, which tells the Finally
        ' block whether the list is still frozen.
        Dim bUpdating As Boolean = False
        ' ‚e‚h‚e‚k‚c–³‚µ

        '¡‘î‚Ь³‚µ‚Ü‚¹‚ñ
        ' –â‘è‚Ь³Ï‚Ý
        '-------------------------------------------------------------------
        ' CoŽZơ—š–ó
        '-------------------------------------------------------------------
        If rdbType.Checked = True Then
            ' —š–ó“ü—Í”’l‚ðŽæ“¾
            DateStr = Mid(FullPath, InStrRev(FullPath, "\") + 1)
            ' With the option checked, the month is the last segment and the list name the one
            ' before it. For "S\L\yyyy/MM", DateStr is "yyyy/MM", this keeps "S\L" and the next
            ' statement keeps "L". InStrRev is 1-based, so Substring(0, pos - 1) stops just before
            ' the last backslash. A path with no backslash would give a length of -1 and throw.
            ListName = FullPath.Substring(0, InStrRev(FullPath, "\") - 1)
            ListName = Mid(ListName, InStrRev(ListName, "\") + 1)
        Else
            ' —š–ó“ü—Í”’l‚ðŽæ“¾
            DateStr = Mid(FullPath, 1, InStrRev(FullPath, "\") - 1)
            ' The other ordering puts the month before the list name: for "S\yyyy/MM\L" this
            ' yields "yyyy/MM" and the next statement takes "L".
            DateStr = Mid(DateStr, InStrRev(DateStr, "\") + 1)
            ' InStrRev returns a 1-based position, so passing it to the 0-based Substring starts
            ' exactly one character after the last backslash.
            ListName = FullPath.Substring(InStrRev(FullPath, "\"))
        End If
        ' Every list type gets the taller detail panel except type 3, whose case below shrinks it.
        pnlDetail.Height = 242

        ' ƒŠƒXƒg‚Ìí—Ş‚ð‹‚ß‚é
        Select Case ListName
            ' The list name is compared with localized message text, so the tree labels must come
            ' from the same messages. The numbers don't follow message order (String061 gives 4,
            ' String062 gives 1), and they are what every later branch tests. A name matching none
            ' leaves ListType at 0.
            Case g_ClsAppMessage.GetMessage("String061")
                ListType = 4 ' IDS—š–ó
            Case g_ClsAppMessage.GetMessage("String062")
                ListType = 1 ' ‰ïˆõƒOƒ‹[ƒv—š–ó
            Case g_ClsAppMessage.GetMessage("String063")
                ListType = 2 ' ƒAƒ‰[ƒ€—š–ó
            Case g_ClsAppMessage.GetMessage("String064")
                ListType = 6 ' ƒoƒ“ƒv‚ƒeƒXƒg—š–ó
            Case g_ClsAppMessage.GetMessage("String065")
                ListType = 3 ' ‹@ŠíƒGƒ‰[—š–ó
                pnlDetail.Height = 25
            Case g_ClsAppMessage.GetMessage("String066")
                ListType = 5 ' ƒƒbƒZ[ƒW—š–ó
            Case g_ClsAppMessage.GetMessage("String069")
                ListType = 7 ' “d‰Î/ƒpƒ[ƒIƒ“—š–ó
            Case g_ClsAppMessage.GetMessage("String070")
                ListType = 8 ' “d‰Î/ƒpƒ[ƒIƒtƒ‚‚è—š–ó
            Case g_ClsAppMessage.GetMessage("String080")
                '-------------------------------------------------------------------
                ' ƒCƒxƒ“ƒg—š–ó
                '-------------------------------------------------------------------
                ListType = 9
        End Select

        ' À•W‚ð‹‚ß‚é

        MyDBCon = Nothing

        Try
            ' MyDBCon is set to Nothing just before the Try. If this constructor throws, the
            ' Finally block therefore sees Nothing and skips Disconnect.
            MyDBCon = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            sqlStr = ""
            Select Case ListType
                Case 4  ' ‹@ŠíƒGƒ‰[—š–ó
                    ' Types 1, 4, 7, 8 and 9 all read LOG_HEAD and differ only in the TYPES value
                    ' they filter on. Every query aliases its columns to the shared names
                    ' SERIALNO, STATIONID, USERID, MODEL, LOGDATE, ID and LOGNO, so the reader
                    ' ordinals below can be looked up by name for any type.
                    sqlStr = "SELECT DISTINCT"
                    sqlStr = sqlStr + " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sqlStr = sqlStr + " FROM LOG_HEAD"
                    ' DateStr must hold a four-digit year at positions 0 to 3 and a two-digit
                    ' month at 5 to 6; Option Strict Off converts both substrings to integers. The
                    ' range is half-open: from the first of that month up to, but not including,
                    ' the first of the next. Format "s" gives "yyyy-MM-ddTHH:mm:ss" and
                    ' Substring(0, 10) keeps the date part. AddMonths carries month 12 into
                    ' January of the following year.
                    sqlStr = sqlStr + " WHERE DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadInterval)
                Case 7 ' ƒoƒ“ƒv‚ƒeƒXƒg—š–ó
                    sqlStr = "SELECT DISTINCT"
                    sqlStr = sqlStr + " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sqlStr = sqlStr + " FROM LOG_HEAD"
                    sqlStr = sqlStr + " WHERE DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadBarhole)
                Case 8 ' “d‰Î/ƒpƒ[ƒIƒ“—š–ó
                    sqlStr = "SELECT DISTINCT"
                    sqlStr = sqlStr + " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sqlStr = sqlStr + " FROM LOG_HEAD"
                    sqlStr = sqlStr + " WHERE DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadSnapShot)
                Case 9 ' “d‰Î/ƒpƒ[ƒIƒtƒ‚‚è—š–ó
                    sqlStr = "SELECT DISTINCT"
                    sqlStr = sqlStr + " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sqlStr = sqlStr + " FROM LOG_HEAD"
                    sqlStr = sqlStr + " WHERE DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadLeakSnapShot)
                Case 1  ' IDSŽŽ—{—š–ó
                    sqlStr = "SELECT DISTINCT"
                    sqlStr = sqlStr + " SERIALNO, STATIONID, USERID, MODEL, DATES AS LOGDATE, DCOUNT, '' AS OPT2, SEQNO AS ID, [NAMES] AS LOGNO"
                    sqlStr = sqlStr + " FROM LOG_HEAD"
                    sqlStr = sqlStr + " WHERE DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadAlarm)
                Case 2  ' Š‰ïƒOƒ‹[ƒv—š–ó
                    sqlStr = "SELECT DISTINCT"
                    ' This first half takes CHISTORY rows dated within the month whose CAL_DATE_PC
                    ' equals the fixed literal date, and tags them PC 0. JUDGE and LOGNO are
                    ' constant 0 columns that keep the column list aligned with the second half of
                    ' the UNION.
                    sqlStr = sqlStr + " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, 0 AS JUDGE, 0 AS PC, CH.SEQNO AS ID, 0 AS LOGNO"
                    sqlStr = sqlStr + " FROM CHISTORY AS CH, LOG_HEAD AS LH"
                    sqlStr = sqlStr + " WHERE CH.DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CH.DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND CH.CAL_DATE_PC = #12/31/1899#"
                    ' RELNO = SEQNO joins each history row to its log header, which is where MODEL
                    ' comes from.
                    sqlStr = sqlStr + " AND CH.RELNO = LH.SEQNO "

                Case 6  ' ƒƒbƒZ[ƒW—š–ó
                    sqlStr = "SELECT DISTINCT"
                    ' Same two-part scheme as type 2, over BUMP, with DATE_PC as the column that
                    ' splits the halves.
                    sqlStr = sqlStr + " B.SERIALNO, B.STATIONID, B.USERID, LH.MODEL, B.DATES AS LOGDATE, 0 AS JUDGE, 0 AS PC, B.SEQNO AS ID, 0 AS LOGNO"
                    sqlStr = sqlStr + " FROM BUMP AS B, LOG_HEAD AS LH"
                    sqlStr = sqlStr + " WHERE B.DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND B.DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND B.DATE_PC = #12/31/1899#"
                    sqlStr = sqlStr + " AND B.RELNO = LH.SEQNO "

                Case 3  ' ƒAƒ‰[ƒ€—š–ó
                    sqlStr = "SELECT"
                    ' Alarm events are the first of up to three UNION ALL arms. UNION ALL lines up
                    ' columns by position, so each arm lists the same ten columns in the same
                    ' order, with GASNO last.
                    sqlStr = sqlStr + " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, AE.DATES AS LOGDATE, AE.GASNAME, AE.ALARM_TYPE, AE.SEQNO AS ID, 0 AS LOGNO, AE.GASNO"
                    sqlStr = sqlStr + " FROM ALARM_EVENT AS AE, LOG_HEAD AS LH"
                    sqlStr = sqlStr + " WHERE AE.DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND AE.DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND LH.TYPES =" & CStr(HeaderTypeEnums.enumHeadAlarmEvent)
                    sqlStr = sqlStr + " AND AE.RELNO = LH.SEQNO "

                Case 5  ' IDS—š–ó
                    sqlStr = "SELECT "
                    ' The IDS table uses different column names, so STATION, USER and DATE_TIME
                    ' are aliased onto the shared names. Rows with an empty NOTE are excluded.
                    sqlStr = sqlStr + " SERIALNO, STATION AS STATIONID, USER AS USERID, MODEL, DATE_TIME AS LOGDATE, NOTE, ID, 0 AS LOGNO"
                    sqlStr = sqlStr + " FROM IDS"
                    sqlStr = sqlStr + " WHERE DATE_TIME >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATE_TIME < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND NOTE <> '' "

            End Select

            ' The optional filters are built once so they can be appended to the first SELECT and
            ' to every UNION ALL arm added later. Without that, the extra arms would return rows
            ' for all instruments.
            sqlStr_w = ""
            If ListType = 2 Then
                If chkSerialNo.Checked Then
                    ' The checkboxes say which leading path segments exist, always in the order
                    ' serial, station, user, and each used segment is cut off FullPath. Example:
                    ' serial and user checked, FullPath "SN1\U7\L\yyyy/MM". This adds SERIALNO =
                    ' 'SN1' and leaves "U7\L\yyyy/MM", so the user test then picks "U7". Single
                    ' quotes are doubled, so a value like A'B stays one SQL literal.
                    sqlStr_w = sqlStr_w & " AND CH.SERIALNO = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
                If chkStationID.Checked Then
                    sqlStr_w = sqlStr_w & " AND CH.STATIONID = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
                If chkUserID.Checked Then
                    sqlStr_w = sqlStr_w & " AND CH.USERID = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
            ElseIf ListType = 6 Then
                If chkSerialNo.Checked Then
                    ' Same handling of path segments as the type 2 branch, qualified with the BUMP
                    ' alias.
                    sqlStr_w = sqlStr_w & " AND B.SERIALNO = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
                If chkStationID.Checked Then
                    sqlStr_w = sqlStr_w & " AND B.STATIONID = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
                If chkUserID.Checked Then
                    sqlStr_w = sqlStr_w & " AND B.USERID = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
            Else
                If chkSerialNo.Checked Then
                    ' For the remaining types the columns are unqualified; the segment handling is
                    ' identical.
                    sqlStr_w = sqlStr_w & " AND SERIALNO = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
                If chkStationID.Checked Then
                    sqlStr_w = sqlStr_w & " AND STATIONID = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If
                If chkUserID.Checked Then
                    sqlStr_w = sqlStr_w & " AND USERID = '" & Replace(FullPath.Substring(0, InStr(FullPath, "\") - 1), "'", "''") & "'"
                    FullPath = Mid(FullPath, InStr(FullPath, "\") + 1)
                End If

            End If
            sqlStr = sqlStr & sqlStr_w


            ' The second half of type 2 takes rows whose CAL_DATE_PC falls within the month and
            ' differs from the fixed literal, tagged PC 1. One half requires equality with that
            ' literal and the other inequality, so a row appears in at most one half. Its LOGDATE
            ' is still taken from CH.DATES.
            If ListType = 2 Then
                sqlStr = sqlStr + " UNION ALL"
                sqlStr = sqlStr + " SELECT DISTINCT"
                sqlStr = sqlStr + " CH.SERIALNO, CH.STATIONID, CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, 0 AS JUDGE, 1 AS PC, CH.SEQNO AS ID, 0 AS LOGNO"
                sqlStr = sqlStr + " FROM CHISTORY AS CH, LOG_HEAD AS LH"
                sqlStr = sqlStr + " WHERE CH.CAL_DATE_PC >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CH.CAL_DATE_PC < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sqlStr = sqlStr + " AND CH.CAL_DATE_PC <> #12/31/1899#"
                sqlStr = sqlStr + " AND CH.RELNO = LH.SEQNO "
                sqlStr = sqlStr & sqlStr_w
            ElseIf ListType = 6 Then
                ' Same split for BUMP: this half selects rows by DATE_PC within the month, tags
                ' them PC 1 and still reports B.DATES as LOGDATE.
                sqlStr = sqlStr + " UNION ALL"
                sqlStr = sqlStr + " SELECT DISTINCT"
                sqlStr = sqlStr + " B.SERIALNO, B.STATIONID, B.USERID, LH.MODEL, B.DATES AS LOGDATE, 0 AS JUDGE, 1 AS PC, B.SEQNO AS ID, 0 AS LOGNO"
                sqlStr = sqlStr + " FROM BUMP AS B, LOG_HEAD AS LH"
                sqlStr = sqlStr + " WHERE B.DATE_PC >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND B.DATE_PC < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sqlStr = sqlStr + " AND B.DATE_PC <> #12/31/1899#"
                sqlStr = sqlStr + " AND B.RELNO = LH.SEQNO "
                sqlStr = sqlStr & sqlStr_w

            ElseIf ListType = 3 Then
                ' Trouble events are added to the alarm list, filtered by the trouble header type
                ' and by the same path filters.
                sqlStr = sqlStr + " UNION ALL"
                sqlStr = sqlStr + " SELECT"
                sqlStr = sqlStr + " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, TE.DATES AS LOGDATE, TE.GASNAME, TE.ALARM_TYPE, TE.SEQNO AS ID, 0 AS LOGNO, TE.GASNO"
                sqlStr = sqlStr + " FROM TROUBLE_EVENT AS TE, LOG_HEAD AS LH"
                sqlStr = sqlStr + " WHERE TE.DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TE.DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sqlStr = sqlStr + " AND LH.TYPES =" & CStr(HeaderTypeEnums.enumHeadTrouble)
                sqlStr = sqlStr + " AND TE.RELNO = LH.SEQNO "
                sqlStr = sqlStr & sqlStr_w

                ' Power events are added only when the setting is on. They carry no gas, so this
                ' arm supplies the constants 'Body' for GASNAME, 15 for GASNO and -1 for LOGNO.
                ' The row loop uses LOGNO and GASNO to recognise these rows.
                If g_Setting.VisiblePowerEvent = True Then
                    sqlStr = sqlStr + " UNION ALL"
                    sqlStr = sqlStr + " SELECT"
                    sqlStr = sqlStr + " LH.SERIALNO, LH.STATIONID, LH.USERID, LH.MODEL, PE.DATES AS LOGDATE , 'Body' AS GASNAME, POWER_TYPE AS ALARM_TYPE, PE.SEQNO AS ID, -1 AS LOGNO, 15 AS GASNO"
                    sqlStr = sqlStr + " FROM POWER_EVENT AS PE, LOG_HEAD AS LH"
                    sqlStr = sqlStr + " WHERE PE.DATES >= #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND PE.DATES < #" & Format(New Date(DateStr.Substring(0, 4), DateStr.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlStr = sqlStr + " AND LH.TYPES =" & CStr(HeaderTypeEnums.enumHeadPower)
                    sqlStr = sqlStr + " AND PE.RELNO = LH.SEQNO "
                    sqlStr = sqlStr & sqlStr_w
                End If
            End If

            ' Each type is sorted by serial number, then time, so one instrument's records sit
            ' together in order. The UNION types sort on the LOGDATE alias.
            Select Case ListType
                Case 1, 4, 7, 8, 9
                    sqlStr = sqlStr + " ORDER BY SERIALNO, DATES"

                Case 2
                    sqlStr = sqlStr + " ORDER BY CH.SERIALNO, LOGDATE"
                Case 6
                    sqlStr = sqlStr + " ORDER BY B.SERIALNO, LOGDATE"
                Case 3
                    sqlStr = sqlStr + " ORDER BY SERIALNO, LOGDATE"
                Case 5
                    sqlStr = sqlStr + " ORDER BY SERIALNO, DATE_TIME"

            End Select
            ' SelectSql returns a reader on MyDBCon. The reader is closed after its loop, and the
            ' connection in the Finally block.
            MyReader = MyDBCon.SelectSql(sqlStr)

            ' ListView‚ðXV
            lvwHistory.BeginUpdate()
            ' The flag is set only after BeginUpdate, so the Finally block calls EndUpdate only if
            ' BeginUpdate has run.
            bUpdating = True
            ' Clear removes columns as well as items, which is why every refresh rebuilds all
            ' column headers below.
            lvwHistory.Clear()
            ' ElÎñ‚ÊqÊ‚ÛÙ‚ðÝ’u
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String072"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String073"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String074"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String075"), 100, HorizontalAlignment.Left)
            lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String076"), 200, HorizontalAlignment.Left)
            ' Each row gets five type-specific subitems, but the extra headers vary by type and
            ' type 7 adds none. The ListView keeps subitems beyond the header count without
            ' showing them.
            Select Case ListType
                Case 1, 4         ' ‹@ŠíƒGƒ‰[—š–ó,Š‰ï‚
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String180"), 200, HorizontalAlignment.Right)

                Case 2, 6         ' ƒoƒ“ƒv‚ƒeƒXƒg—š–ó
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String105"), 200, HorizontalAlignment.Center)

                Case 3      ' ƒAƒ‰[ƒ€—š–ó
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String079"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String077"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String078"), 200, HorizontalAlignment.Left)

                Case 5      ' IDS—š–ó
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String067"), 200, HorizontalAlignment.Left)

                Case 8, 9

                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String118"), 80, HorizontalAlignment.Left)
                    lvwHistory.Columns.Add(g_ClsAppMessage.GetMessage("String119"), 200, HorizontalAlignment.Left)

            End Select

            lvItem = Nothing

            lvSubItem = New ListViewItem.ListViewSubItem
            lvSubItem.Text = "PASS & FAIL"

            i = 0

            ' Ordinals are looked up once by alias, not per row. A name missing from the type's
            ' query makes GetOrdinal throw, so these names and the SELECT lists must change
            ' together.
            C_FIELD = MyReader.GetOrdinal("SERIALNO")
            D_FIELD = MyReader.GetOrdinal("STATIONID")
            J_FIELD = MyReader.GetOrdinal("USERID")
            M_FIELD = MyReader.GetOrdinal("MODEL")
            T_FIELD = MyReader.GetOrdinal("LOGDATE")
            ' These hold the current row's serial, time and model. prd_dt is not reset and starts
            ' at the DateTime default, the minimum value.
            SN = Nothing
            prc_dt = Nothing
            NewData = False
            model_name = Nothing
            ' Only the columns each type reads are resolved here; type 9 needs none beyond the
            ' shared ones.
            Select Case ListType
                Case 1, 4, 7, 8
                    stp_cnt = MyReader.GetOrdinal("DCOUNT")
                Case 2
                    P_FIELD = MyReader.GetOrdinal("PC")
                    JudgeField = MyReader.GetOrdinal("JUDGE")
                Case 6
                    P_FIELD = MyReader.GetOrdinal("PC")
                    JudgeField = MyReader.GetOrdinal("JUDGE")
                Case 3
                    GasPos = MyReader.GetOrdinal("GASNO")
                    GasNameField = MyReader.GetOrdinal("GASNAME")
                    AlarmTypeField = MyReader.GetOrdinal("ALARM_TYPE")
                Case 5
                    NoteField = MyReader.GetOrdinal("NOTE")
            End Select

            I_FIELD = MyReader.GetOrdinal("ID")
            LogNoField = MyReader.GetOrdinal("LOGNO")

            ' The item text is this counter formatted to four digits, so the first row reads
            ' "0001" and the 10000th widens to five digits.
            ItemCount = 1

            ' Types 2 and 6 have their own loop because each row is judged and coloured, and its
            ' icon depends on which PC half it came from.
            If ListType = 2 Or ListType = 6 Then
                ' ƒƒCƒ“ƒ‹[ƒv    
                Do While MyReader.Read()
                    ' XV•K—v‚©ŠmF
                    If MyReader.GetValue(P_FIELD) = 1 Then
                        ' Š‰ïƒ[ƒƒƒOƒAƒ‰[ƒ€—š–ó‚Ìê‡@Í±²Ìß¸‚ÌF‚ðŒÈÀ°‚ÅŠ‰ïƒOƒ‹[ƒv—š–ó‚X
                        ' Ñº°Ù‚ð”½“]‚³‚¹‚é
                        Select Case Trim(CStr(MyReader.GetValue(M_FIELD)))
                            ' Rows with PC 1 get the CL variant of the model's icon. The model
                            ' text is trimmed and matched exactly, and an unknown model gets an
                            ' item with no image.
                            Case "EAGLE2"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICEEAGLE2CL)

                            Case "GX-2012"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE2012CL)

                            Case "Gas Tracer"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE2012GTCL)

                            Case "GX-2009"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE2009CL)

                            Case "CX-2"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICECX2CL)
                            Case "GP-03", "OX-03", "HS-03", "CO-03"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE03CL)
                            Case Else
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"))
                        End Select
                    Else
                        ' Rows with PC 0 get the plain icon for the same models.
                        Select Case Trim(CStr(MyReader.GetValue(M_FIELD)))
                            Case "EAGLE2"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICEEAGLE2)

                            Case "GX-2012"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE2012)

                            Case "Gas Tracer"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE2012GT)

                            Case "GX-2009"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE2009)

                            Case "CX-2"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICECX2)
                            Case "GP-03", "OX-03", "HS-03", "CO-03"
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.DEVICE03)
                            Case Else
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"))
                        End Select

                    End If
                    ' These are the five common subitems; the date uses the "G" general date-time
                    ' format of the current culture.
                    lvItem.SubItems.Add(MyReader.GetValue(C_FIELD))
                    lvItem.SubItems.Add(MyReader.GetValue(D_FIELD))
                    lvItem.SubItems.Add(MyReader.GetValue(J_FIELD))
                    lvItem.SubItems.Add(MyReader.GetValue(M_FIELD))
                    lvItem.SubItems.Add(Format(MyReader.GetValue(T_FIELD), "G"))

                    SN = MyReader.GetValue(C_FIELD)
                    prc_dt = MyReader.GetValue(T_FIELD)
                    model_name = MyReader.GetValue(M_FIELD)

                    ' SimpleJudge takes the record ID and list type and returns a code. Codes not
                    ' listed below leave the judgement text empty.
                    Judge = SimpleJudge(MyReader.GetValue(I_FIELD), ListType)
                    JudgeStr = ""
                    Select Case Judge
                        Case -4
                            JudgeStr = "INSUFFICIENT FLOW"
                        Case -5
                            JudgeStr = "COMMUNICATION ERROR"
                        Case -6
                            JudgeStr = "ZERO CALIBRATION FAIL"
                        Case -9
                            JudgeStr = "SYSTEM ERROR"
                        Case 0
                            JudgeStr = "FAIL"
                        Case 1
                            JudgeStr = "PASS"
                        Case 2
                            JudgeStr = "PASS & FAIL"
                    End Select
                    lvItem.SubItems.Add(JudgeStr)

                    ' Any code of 0 or below, including the error codes, colours the row red. A
                    ' code of 1 keeps the default colour, and anything higher, such as 2, turns it
                    ' orange.
                    If Judge <= 0 Then
                        lvItem.BackColor = Color.Red
                    ElseIf Judge = 1 Then
                        lvItem.BackColor = Color.Empty
                    Else
                        lvItem.BackColor = Color.Orange
                    End If
                    ' Four blanks after the judgement make five type-specific subitems. That puts
                    ' ID at SubItems(11) and LOGNO at SubItems(12), as in the other loop.
                    lvItem.SubItems.Add("")
                    lvItem.SubItems.Add("")
                    lvItem.SubItems.Add("")
                    lvItem.SubItems.Add("")

                    lvItem.SubItems.Add(MyReader.GetValue(I_FIELD))
                    lvItem.SubItems.Add(MyReader.GetValue(LogNoField))
                    ItemCount += 1

                Loop
                MyReader.Close()
            Else
                ' ‹¤’Ê ƒ‹[ƒv
                Do While MyReader.Read()

                    ' These row values are what PonPoff receives for types 8 and 9.
                    SN = MyReader.GetValue(C_FIELD)
                    prc_dt = MyReader.GetValue(T_FIELD)
                    model_name = MyReader.GetValue(M_FIELD)

                    Select Case ListType
                        ' Every branch except 8 and 9 adds one item per row and advances the
                        ' counter.
                        Case 4 ' IDS—š–ó
                            ' Š‰ïƒOƒ‹[ƒv—š–ó
                            lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.INTERVAL_GRAPH)
                            ItemCount += 1
                        Case 7 ' “d‰Î/ƒpƒ[ƒIƒtƒ‚‚è—š–ó
                            ' Š‰ïƒGƒ‰[
                            lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.BARHOLE_G)
                            ItemCount += 1
                        Case 8 ' “d‰Î/ƒpƒ[ƒIƒtƒ‚‚è—š–ó
                            ' PonPoff receives the model, serial and row time. The values it
                            ' leaves in tmp_prc_dt and tmp_prd_dt become the two extra columns.
                            PonPoff(model_name, SN, prc_dt, tmp_prc_dt, tmp_prd_dt)
                            ' prd_dt keeps the last tmp_prc_dt, so a new numbered item is created
                            ' only when that value changes. For example, three consecutive rows
                            ' yielding the same tmp_prc_dt create one item and advance the counter
                            ' once.
                            If prd_dt <> tmp_prc_dt Then
                                prd_dt = tmp_prc_dt
                                ' Š‰ïƒGƒ‰[
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.SNAPSHOT_G)
                                ItemCount += 1
                            End If
                        Case 9
                            PonPoff(model_name, SN, prc_dt, tmp_prc_dt, tmp_prd_dt)
                            If prd_dt <> tmp_prc_dt Then
                                prd_dt = tmp_prc_dt
                                lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.LEAKSNAP_G)
                                ItemCount += 1
                            End If
                        Case 1      ' ‹@ŠíƒGƒ‰[—š–ó
                            ' Š‰ïƒOƒ‹[ƒv—š–ó
                            lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.ALARM_GRAPH)
                            ItemCount += 1
                        Case 3      ' ƒAƒ‰[ƒ€—š–ó
                            ' t•¶Žš—ñƒOƒ‹[ƒW§–ï
                            lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.EVENTDATA)
                            ItemCount += 1
                        Case 5      ' Š‰ïƒOƒ‹[ƒv—š–ó
                            lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.NOTE)
                            ItemCount += 1
                        Case Else
                            lvItem = lvwHistory.Items.Add(Format(ItemCount, "0000"), EnumDataImage.LIST)
                            ItemCount += 1
                    End Select

                    lvItem.SubItems.Add(MyReader.GetValue(C_FIELD))
                    lvItem.SubItems.Add(MyReader.GetValue(D_FIELD))
                    lvItem.SubItems.Add(MyReader.GetValue(J_FIELD))
                    lvItem.SubItems.Add(MyReader.GetValue(M_FIELD))
                    lvItem.SubItems.Add(Format(MyReader.GetValue(T_FIELD), "G"))


                    ' Every type below adds exactly five subitems, so ID and LOGNO land at
                    ' SubItems(11) and SubItems(12) whatever the type. Types 1 and 4 show the
                    ' DCOUNT value first.
                    If ListType = 4 Or ListType = 1 Then
                        ' IDS—š–ó
                        ' Š‰ïƒOƒ‹[ƒv—š–ó
                        lvItem.SubItems.Add(MyReader.GetValue(stp_cnt))
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")

                    ElseIf ListType = 7 Then
                        ' Š‰ïƒOƒ‹[ƒv—š–ó
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")

                    ElseIf ListType = 8 Or ListType = 9 Then
                        ' Types 8 and 9 show the two PonPoff times in the "G" format.
                        lvItem.SubItems.Add(Format(tmp_prc_dt, "G"))
                        lvItem.SubItems.Add(Format(tmp_prd_dt, "G"))
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")

                    ElseIf ListType = 3 Then
                        ' Š‰ïƒGƒ‰[
                        ' 2016/01/20 Şìª¤×°
                        SType = g_ClsStringHandler.DBNull2NullStr(MyReader.GetValue(GasPos))
                        If SType = "15" Then
                            ' 2015/12/18 E2->GT Union “o˜^‚ðŽÀŽ{
                            lvItem.SubItems.Add("-")
                        Else
                            lvItem.SubItems.Add(CStr(CInt(SType) + 1))
                        End If


                        SType = g_ClsStringHandler.DBNull2NullStr(MyReader.GetValue(GasNameField))
                        lvItem.SubItems.Add(SType)
                        ' A LOGNO of -1 comes only from the power-event arm, where ALARM_TYPE
                        ' holds POWER_TYPE. There, 0 is shown as POWER OFF and any other value as
                        ' POWER ON; alarm and trouble rows go through GasValueAtFormat instead.
                        If MyReader.GetValue(LogNoField) = -1 Then
                            If MyReader.GetValue(AlarmTypeField) = 0 Then
                                SType = "POWER OFF"
                            Else
                                SType = "POWER ON"
                            End If
                            lvItem.SubItems.Add(SType)
                        Else
                            ' Ý’è’l‚ð•\Ž¦‚·‚é
                            lvItem.SubItems.Add(g_ClsOther.GasValueAtFormat(MyReader.GetValue(AlarmTypeField), 0, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False))
                        End If


                        ' Two blanks bring type 3 to five type-specific subitems.
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")

                    ElseIf ListType = 5 Then
                        ' Notes longer than 30 characters are cut and marked, so a 45-character
                        ' note shows its first 30 characters followed by "*".
                        SType = g_ClsStringHandler.DBNull2NullStr(MyReader.GetValue(NoteField))
                        If Len(SType) > 30 Then
                            SType = Mid(SType, 1, 30) & "*"
                        End If
                        lvItem.SubItems.Add(SType)
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                        lvItem.SubItems.Add("")
                    End If

                    ' ID and LOGNO always go last. LOGNO is -1 for power rows, 0 for the other
                    ' event, history and IDS rows, and the [NAMES] value for the LOG_HEAD types.
                    lvItem.SubItems.Add(MyReader.GetValue(I_FIELD))

                    lvItem.SubItems.Add(MyReader.GetValue(LogNoField))

                Loop
                MyReader.Close()
            End If

            '-------------------------------------------------------------------
            ' ƒŠƒXƒg‚ÌŒã‚Ë
            '-------------------------------------------------------------------
            ' ‘¾¬Û³ø¼Ó°± ºÞ¼Û¸Þ
            For ColNO_Count = 0 To lvwHistory.Columns.Count - 1
                ' A width of -2 sizes each column to the wider of its header and its contents.
                lvwHistory.Columns(ColNO_Count).Width = -2 'aColumnHeader.AutoSize
            Next

            ' For types 8 and 9, the third, fourth and sixth columns (the station, user and
            ' log-date subitems) are hidden by setting their width to 0. This must come after the
            ' autosizing loop, which would otherwise widen them again.
            If ListType = 8 Or ListType = 9 Then
                lvwHistory.Columns(2).Width = 0
                lvwHistory.Columns(3).Width = 0
                lvwHistory.Columns(5).Width = 0
            End If

            ' On the normal path the freeze is released and the flag cleared, so the Finally block
            ' does not call EndUpdate a second time.
            lvwHistory.EndUpdate()
            bUpdating = False

            ' The item count is one past the last valid index, so m_lastSelectedIndex refers to no
            ' existing row.
            m_lastSelectedIndex = lvwHistory.Items.Count

            ' lhdHeader is hidden for the type 3 event list and shown for every other type.
            If ListType = 3 Then
                lhdHeader.Visible = False
            Else
                lhdHeader.Visible = True
            End If
        Finally
            ' A list left frozen by a failed fill would no longer repaint.
            If bUpdating Then
                lvwHistory.EndUpdate()
            End If
            ' MyDBCon is still Nothing if its constructor failed, so Disconnect runs only on a
            ' connection that was created, after both success and failure.
            If MyDBCon IsNot Nothing Then
                MyDBCon.Disconnect()
            End If
        End Try

    End Sub


End Class
