' Deletes the history records behind the node selected in tvwHistory inside one database
' transaction, then deletes related files and rebuilds the tree. deleteHistoryTree turns the
' selected node's full path into a WHERE filter driven by the chkSerialNo, chkStationID and
' chkUserID check boxes and collects the matching LOG_HEAD SEQNO values. It then sorts the node
' into a deletion scope using its image index and the image index of its parent. Each scope runs
' DELETE statements against LOG_HEAD and the RELNO-keyed detail tables, some narrowed to one
' calendar month read from the path. After the commit it kills the files gathered by
' getTrendFolder, calls RefreshHistoryTree and walks the old path to select the same node again.
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.IO
Imports System.IO.Ports
Imports DockingE2.General


Partial Public Class frmLog
    Inherits Form


#Region "Declare"

    ''---------------------------------------------------------------
    '' Declare.
    ''---------------------------------------------------------------

#End Region

#Region "Method/Function"


#End Region

#Region "Method/Function - UI"

    ''---------------------------------------------------------------
    '' Method/Function - UI.
    ''---------------------------------------------------------------
#End Region

#Region "Method/Function - Data"
    ''' <summary>
    ''' A node must be selected in tvwHistory, because SelectedNode is read with no check. With no
    ''' selection a NullReferenceException leaves through the Finally block. Nothing is caught here:
    ''' any failure goes to the caller after the connection is disconnected and the cursor reset.
    ''' Since CommitTrans is the last database step, a failure part-way through never reaches the
    ''' commit.
    ''' </summary>
    Private Sub deleteHistoryTree()
        ' Created inside the Try block, so the Finally block tests it for Nothing: an exception
        ' before the constructor leaves nothing to disconnect.
        Dim cnt As OleDbCon = Nothing
        ' Nothing else in this method assigns Folder, so it holds paths only if a getTrendFolder
        ' call fills it. It is read only after CommitTrans, as the list of files to kill.
        Dim Folder() As String = Nothing
        ' Ret is reused. First it holds the image index chosen for scopes 5 and 7, and later the
        ' node index returned by GetTreeViewNodeIndex.
        Dim Ret As Integer
        Dim ErrMsg As String
        Dim SerialSelStr As String = ""

        ' Cursor to hourglass.
        Cursor.Current = Cursors.WaitCursor

        ' The wait cursor is set before Try, and the Finally block resets it, so it is restored on
        ' every exit, including the early Exit Sub and exceptions.
        Try
            Dim SelStr As String, Rs As OleDb.OleDbDataReader, Delim As String


            'Get selected path from tree.
            Dim path As String = tvwHistory.SelectedNode.FullPath
            ' path is consumed segment by segment while the filter is built, so s0 keeps the full
            ' path for selecting the node again after the refresh.
            Dim s0 As String = path
            ' The image index serves as the node kind (EnumDataImage); together with the parent's
            ' image index it decides iFlag below.
            Dim typ As Short = tvwHistory.SelectedNode.ImageIndex
            Dim parent As TreeNode = tvwHistory.SelectedNode.Parent
            Dim s2 As String = ""

            ' s2 must end up holding the year-month text that the month-limited deletes read: a
            ' four-digit year at characters 0-3 and a two-digit month at characters 5-6. With
            ' rdbType checked, s2 is the last path segment, so a path of the form
            ' Dev\Alarm\YYYY-MM gives YYYY-MM. Otherwise it is everything before the last
            ' backslash, so YYYY-MM\Alarm gives YYYY-MM.
            If (rdbType.Checked) Then
                If (InStr(path, "\") > 0) Then
                    ' InStrRev is 1-based, so Mid from position+1 starts just after the last
                    ' backslash. A path with no backslash leaves s2 empty in this mode.
                    s2 = Mid(path, InStrRev(path, "\") + 1)
                End If
            Else
                If (InStr(path, "\") > 0) Then
                    ' Mid from 1 with length position-1 keeps everything before the last
                    ' backslash. For A\B\C that is A\B, which can itself contain backslashes.
                    s2 = Mid(path, 1, InStrRev(path, "\") - 1)
                Else
                    ' A single-segment path, such as a month node at the root, is taken whole, so
                    ' a root YYYY-MM node yields YYYY-MM.
                    s2 = path
                End If
            End If

            ' iFlag stays 0 when no case below matches; then the Select Case iFlag further down
            ' runs no DELETE, but the commit, refresh and success message still happen.
            Dim iFlag As Short


            ' The scopes are: 1 for a device, station or user node; 2 for a category under such a
            ' node; 3 for a month under a category that has a parent; 4 for a category at the
            ' root; 5 for a month under a root category; 6 for a month at the root; 7 for a
            ' category under a month.
            Select Case typ

                ' A device, station or user node selects every record found for it, across all
                ' tables (scope 1).
                Case EnumDataImage.STATION, EnumDataImage.USER, EnumDataImage.DEVICE2009, EnumDataImage.DEVICEEAGLE2, EnumDataImage.DEVICE2012, EnumDataImage.DEVICE2012GT
                    iFlag = 1
                ' For a month node, the scope depends on whether it is at the root and, if not,
                ' whether its category parent is itself nested.
                Case EnumDataImage.YEARMONTH
                    If parent Is Nothing Then
                        iFlag = 6
                    Else
                        ' A month whose parent is not one of the category kinds falls through with
                        ' iFlag left at 0.
                        Select Case parent.ImageIndex
                            Case EnumDataImage.INTERVAL, EnumDataImage.ALARM, EnumDataImage.CALIBRATION, EnumDataImage.TEST, EnumDataImage.EVNT, EnumDataImage.MEMO, EnumDataImage.BARHOLE, EnumDataImage.SNAPSHOT, EnumDataImage.LEAKSNAP
                                ' The grandparent decides between a root-level category (5) and
                                ' one nested under a device or station (3).
                                Dim parentNode As TreeNode = parent.Parent
                                If parentNode Is Nothing Then
                                    iFlag = 5
                                Else
                                    iFlag = 3
                                End If
                        End Select
                    End If
                ' A category node is scoped by its parent. It is 4 at the root, 2 under a device,
                ' station or user, and 7 under a month. Any other parent leaves iFlag at 0.
                Case EnumDataImage.INTERVAL, EnumDataImage.ALARM, EnumDataImage.CALIBRATION, EnumDataImage.TEST, EnumDataImage.EVNT, EnumDataImage.MEMO, EnumDataImage.BARHOLE, EnumDataImage.SNAPSHOT, EnumDataImage.LEAKSNAP
                    If parent Is Nothing Then
                        iFlag = 4
                    Else
                        Select Case parent.ImageIndex
                            Case EnumDataImage.STATION, EnumDataImage.USER, EnumDataImage.DEVICE2009, EnumDataImage.DEVICEEAGLE2, EnumDataImage.DEVICE2012, EnumDataImage.DEVICE2012GT
                                iFlag = 2
                            Case EnumDataImage.YEARMONTH
                                iFlag = 7
                        End Select
                    End If
            End Select


            '
            ' Get SEQNO.
            '
            Dim First As Boolean = True
            ' SelStr is reused three ways: first as the WHERE clause, then as the SEQNO query, and
            ' later as each DELETE statement in turn.
            SelStr = ""
            ' Each checked criterion takes the next path segment, in the fixed order serial,
            ' station, user. For example, with serial and station checked, S1\ST1\Alarm gives
            ' WHERE SERIALNO = 'S1' AND STATIONID = 'ST1' and leaves path as Alarm.
            If (chkSerialNo.Checked) Then
                SelStr = "WHERE"
                If (InStr(path, "\") > 0) Then
                    ' InStr is 1-based, so Substring(0, InStr-1) is the first segment. Single
                    ' quotes are doubled so the value stays inside its quoted SQL literal.
                    SelStr = SelStr & " SERIALNO = '" & Replace(path.Substring(0, InStr(path, "\") - 1), "'", "''") & "'"
                    ' The segment and its backslash are dropped, so the next criterion reads the
                    ' following segment.
                    path = Mid(path, InStr(path, "\") + 1)
                Else
                    SelStr = SelStr & " SERIALNO = '" & Replace(path, "'", "''") & "'"
                    path = ""
                    ' The path has run out, so First becomes False and the station and user
                    ' criteria are skipped. With serial and station checked, a path of just S1
                    ' gives only WHERE SERIALNO = 'S1'.
                    First = False
                End If
            End If
            ' A station condition is joined with AND only when a serial condition came before;
            ' otherwise it opens the WHERE clause itself.
            If (chkStationID.Checked = True And First = True) Then
                If (SelStr = "") Then
                    SelStr = "WHERE"
                Else
                    SelStr = SelStr & " AND"
                End If
                ' This uses the same segment rule as the serial block: take the first segment and
                ' move on, or take the whole remaining path and stop.
                If (InStr(path, "\") > 0) Then
                    SelStr = SelStr & " STATIONID = '" & Replace(path.Substring(0, InStr(path, "\") - 1), "'", "''") & "'"
                    path = Mid(path, InStr(path, "\") + 1)
                Else
                    SelStr = SelStr & " STATIONID = '" & Replace(path, "'", "''") & "'"
                    path = ""
                    First = False
                End If

            End If
            ' The user criterion is the last one, so it does not need to clear First when it uses
            ' up the path.
            If (chkUserID.Checked = True And First = True) Then
                If (SelStr = "") Then
                    SelStr = "WHERE"
                Else
                    SelStr = SelStr & " AND"
                End If
                If (InStr(path, "\") > 0) Then
                    SelStr = SelStr & " USERID = '" & Replace(path.Substring(0, InStr(path, "\") - 1), "'", "''") & "'"
                    path = Mid(path, InStr(path, "\") + 1)
                Else
                    SelStr = SelStr & " USERID = '" & Replace(path, "'", "''") & "'"
                    path = ""
                End If
            End If

            ' Opened only after the filter is built, so the path parsing above never touches the
            ' database.
            cnt = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            ' SeqList becomes a comma-separated list of SEQNO values, for example 3,7,12, used as
            ' the body of IN (...) lists. It stays empty when no check box is checked or no
            ' LOG_HEAD row matches.
            Dim SeqList As String = ""

            If (SelStr <> "") Then
                ' Without any check box SelStr is empty, no query runs and SeqList stays empty.
                ' Scopes 4 to 7 do not use it.
                SerialSelStr = "SELECT DISTINCT SERIALNO FROM LOG_HEAD " & SelStr
                SelStr = "SELECT DISTINCT SEQNO FROM LOG_HEAD " & SelStr
                Rs = cnt.SelectSql(SelStr)
                Delim = ""
                ' Delim is empty for the first value and a comma afterwards, so the list has no
                ' leading or trailing comma.
                While Rs.Read
                    SeqList &= Delim & Rs.GetValue(0)
                    Delim = ","
                End While

                Rs.Close()
            End If

            ' Scopes 1, 2 and 3 put SeqList into IN (...), and IN () with an empty list would not
            ' be valid SQL. So these scopes stop here with the Message594 warning, before
            ' BeginTrans.
            If SeqList = "" And (iFlag = 1 Or iFlag = 2 Or iFlag = 3) Then
                ErrMsg = g_ClsAppMessage.GetMessage("Message594")

                MessageBox.Show(ErrMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Exit Sub still runs the Finally block, so the connection is disconnected and the
                ' cursor restored.
                Exit Sub
            End If

            '
            ' For Update
            '
            cnt.BeginTrans()

            ' Every DELETE below runs inside the transaction begun above and only takes effect at
            ' CommitTrans.
            Select Case iFlag

                ' Removes the header rows and then every detail table for the collected records.
                ' The detail tables are keyed by RELNO and matched against the same SEQNO list.
                Case 1 'Delete Test Tree.
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM LOG_HEAD"
                    SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")"


                    ' getTrendFolder gets the DELETE text before it executes, so the LOG_HEAD rows
                    ' that the statement matches still exist when it is called.
                    Call getTrendFolder(cnt, SelStr, Folder)

                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM INTERVAL_DATA"
                    ' The remaining nine statements differ only in table name. A table added to
                    ' the detail set must be added here and, month-limited, in scope 6.
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM INTERVAL_EVENT"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM ALARM_DATA"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM CHISTORY"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM BUMP"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM ALARM_EVENT"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM TROUBLE_EVENT"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM POWER_EVENT"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"

                    SelStr = SelStr & " FROM SNAPSHOT"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"

                    SelStr = SelStr & " FROM LEAK"
                    SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                    cnt.ExecuteSql(SelStr)

                ' Deletes one category for the records of the selected device or station.
                ' Header-based categories filter LOG_HEAD on TYPES, and detail-only categories
                ' delete from their own table by RELNO.
                Case 2 'Delete folder named Test or AutoCal.
                    '
                    ' Delete Test or AutoCal folder is selected.
                    '
                    Select Case typ
                        ' Alarm records live only in LOG_HEAD rows of the alarm header type.
                        Case EnumDataImage.ALARM
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadAlarm)
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                        ' Interval removes the interval headers and their INTERVAL_EVENT rows.
                        ' INTERVAL_DATA is removed only by scope 1.
                        Case EnumDataImage.INTERVAL
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadInterval)
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM INTERVAL_EVENT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.BARHOLE
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadBarhole)
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                        ' Calibration history has no header row here, so only CHISTORY is touched
                        ' and getTrendFolder is not called.
                        Case EnumDataImage.CALIBRATION
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM CHISTORY"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                        ' Test results are deleted from BUMP alone, by RELNO.
                        Case EnumDataImage.TEST
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM BUMP"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                        ' Snapshot and leak snapshot delete both the typed header and the detail
                        ' table, without calling getTrendFolder.
                        Case EnumDataImage.SNAPSHOT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadSnapShot)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM SNAPSHOT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.LEAKSNAP
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadLeakSnapShot)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LEAK"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                        ' An event category covers three tables: alarm, trouble and power events.
                        Case EnumDataImage.EVNT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM ALARM_EVENT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM TROUBLE_EVENT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM POWER_EVENT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")"
                            cnt.ExecuteSql(SelStr)
                    End Select

                ' Like scope 2, but the category comes from the parent node and each delete is
                ' limited to the month in s2.
                Case 3 'Delete Sub-Folder for Test or AutoCal.
                    '
                    ' Delete in Test or AutoCal folder is selected.
                    '
                    '
                    ' Get type
                    '
                    Select Case parent.ImageIndex
                        Case EnumDataImage.ALARM
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadAlarm)
                            ' The month range is half-open. The first bound is the first of the
                            ' month in s2, and the second is the first of the next month; Format
                            ' "s" gives yyyy-MM-ddTHH:mm:ss and Substring(0,10) keeps yyyy-MM-dd.
                            ' For month 12, AddMonths(1) rolls over to January of the next year.
                            ' If s2 is shorter than 7 characters or not numeric, this throws
                            ' before CommitTrans.
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.INTERVAL
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadInterval)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM INTERVAL_EVENT"
                            ' INTERVAL_EVENT is dated by DATETIMES, not DATES, so its month filter
                            ' names that column.
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATETIMES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.BARHOLE
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadBarhole)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                        ' Each CHISTORY row is judged by one date. Rows whose CAL_DATE_PC equals
                        ' the literal #12/31/1899# are matched on DATES, and all other rows on
                        ' CAL_DATE_PC. Together the two statements cover each row at most once.
                        Case EnumDataImage.CALIBRATION
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM CHISTORY"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            ' This first pass takes only the rows that carry the literal value in
                            ' CAL_DATE_PC.
                            SelStr = SelStr & " AND CAL_DATE_PC = #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM CHISTORY"
                            ' The second pass takes the rows whose CAL_DATE_PC falls in the month
                            ' and differs from the literal.
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND CAL_DATE_PC >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            SelStr = SelStr & " AND CAL_DATE_PC <> #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                        ' BUMP follows the same two-pass rule as CHISTORY, with DATE_PC in place
                        ' of CAL_DATE_PC.
                        Case EnumDataImage.TEST
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM BUMP"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            SelStr = SelStr & " AND DATE_PC = #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM BUMP"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATE_PC >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            SelStr = SelStr & " AND DATE_PC <> #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                        ' Header and detail rows are each filtered on their own DATES column, so
                        ' both are limited to the same month.
                        Case EnumDataImage.SNAPSHOT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadSnapShot)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM SNAPSHOT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.LEAKSNAP
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE SEQNO IN (" & SeqList & ")" & " AND TYPES =" & CStr(HeaderTypeEnums.enumHeadLeakSnapShot)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LEAK"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.EVNT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM ALARM_EVENT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM TROUBLE_EVENT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM POWER_EVENT"
                            SelStr = SelStr & " WHERE RELNO IN (" & SeqList & ")" & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                    End Select

                ' A root category has no device, station or month above it, so these deletes
                ' ignore SeqList and clear the whole category.
                Case 4 'Delete level for three sub-folder of Test and AutoCal.
                    '
                    ' Delete in sub-three node for folder named Power On, Interval Check or Bump Check.
                    '
                    Select Case typ
                        Case EnumDataImage.ALARM
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            ' This removes every alarm header, whatever its serial, station or
                            ' user.
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadAlarm)
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.INTERVAL
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadInterval)
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM INTERVAL_EVENT"
                            ' With no WHERE clause, every INTERVAL_EVENT row is deleted.
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.BARHOLE
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadBarhole)
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                        ' This empties CHISTORY completely; in the same way, TEST below empties
                        ' BUMP.
                        Case EnumDataImage.CALIBRATION
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM CHISTORY"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.TEST
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM BUMP"
                            cnt.ExecuteSql(SelStr)
                        ' Both the typed headers and every row of the detail table are removed.
                        Case EnumDataImage.SNAPSHOT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadSnapShot)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM SNAPSHOT"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.LEAKSNAP
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadLeakSnapShot)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LEAK"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.EVNT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM ALARM_EVENT"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM TROUBLE_EVENT"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM POWER_EVENT"
                            cnt.ExecuteSql(SelStr)
                    End Select

                ' A category limited to one month, across all devices: scope 5 is a month under a
                ' root category, and scope 7 is a category under a root month.
                Case 5, 7 'Delete in selected one folder named Power On, Interval Check or Bump Check.
                    ' For scope 5 the selected node is the month, so the category is its parent.
                    ' For scope 7 the selected node is the category itself.
                    If iFlag = 5 Then
                        Ret = parent.ImageIndex
                    Else
                        Ret = typ
                    End If

                    ' Any other image index matches no case and deletes nothing.
                    Select Case Ret
                        Case EnumDataImage.ALARM
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadAlarm)
                            ' These deletes carry no SeqList filter, so the month range applies to
                            ' every serial, station and user.
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.INTERVAL
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadInterval)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM INTERVAL_EVENT"
                            ' The WHERE keyword goes in its own line because no SEQNO or TYPES
                            ' condition precedes the date range.
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATETIMES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.BARHOLE
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadBarhole)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                        ' This uses the same two-pass split on CAL_DATE_PC as scope 3, but without
                        ' the RELNO condition.
                        Case EnumDataImage.CALIBRATION
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM CHISTORY"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            SelStr = SelStr & " AND CAL_DATE_PC = #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM CHISTORY"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " CAL_DATE_PC >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            SelStr = SelStr & " AND CAL_DATE_PC <> #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                        ' BUMP uses the same two passes on DATE_PC.
                        Case EnumDataImage.TEST
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM BUMP"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            SelStr = SelStr & " AND DATE_PC = #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM BUMP"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATE_PC >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            SelStr = SelStr & " AND DATE_PC <> #12/31/1899#"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.EVNT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM ALARM_EVENT"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM TROUBLE_EVENT"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM POWER_EVENT"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                        ' Unlike scopes 2 to 4, the snapshot and leak snapshot header deletes here
                        ' go through getTrendFolder.
                        Case EnumDataImage.SNAPSHOT
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadSnapShot)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM SNAPSHOT"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                        Case EnumDataImage.LEAKSNAP
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LOG_HEAD"
                            SelStr = SelStr & " WHERE TYPES =" & CStr(HeaderTypeEnums.enumHeadLeakSnapShot)
                            SelStr = SelStr & " AND DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(cnt, SelStr, Folder)
                            cnt.ExecuteSql(SelStr)
                            SelStr = "DELETE"
                            SelStr = SelStr & " FROM LEAK"
                            SelStr = SelStr & " WHERE "
                            SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            cnt.ExecuteSql(SelStr)
                    End Select

                ' A root month node clears that month in LOG_HEAD and every detail table, with no
                ' type or SeqList filter.
                Case 6 'Delete in selected folder named System.
                    '
                    ' Delete in selected folder named System.
                    '
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM LOG_HEAD"
                    SelStr = SelStr & " WHERE "
                    ' The LOG_HEAD delete has no TYPES filter, so headers of every type in the
                    ' month go. getTrendFolder sees them first.
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    Call getTrendFolder(cnt, SelStr, Folder)
                    cnt.ExecuteSql(SelStr)
                    ' INTERVAL_DATA is not touched in this scope; only INTERVAL_EVENT is cleared
                    ' by month.
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM INTERVAL_EVENT"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATETIMES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    cnt.ExecuteSql(SelStr)
                    ' Calibration history is cleared in the same two passes as in scope 3, without
                    ' the RELNO filter.
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM CHISTORY"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    SelStr = SelStr & " AND CAL_DATE_PC = #12/31/1899#"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM CHISTORY"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " CAL_DATE_PC >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    SelStr = SelStr & " AND CAL_DATE_PC <> #12/31/1899#"
                    cnt.ExecuteSql(SelStr)
                    ' Test results are cleared in the two DATE_PC passes as well.
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM BUMP"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    SelStr = SelStr & " AND DATE_PC = #12/31/1899#"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM BUMP"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATE_PC >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    SelStr = SelStr & " AND DATE_PC <> #12/31/1899#"
                    cnt.ExecuteSql(SelStr)
                    ' The three event tables, the snapshot table and the leak table follow, each
                    ' limited by DATES to the month.
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM ALARM_EVENT"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM TROUBLE_EVENT"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"
                    SelStr = SelStr & " FROM POWER_EVENT"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    cnt.ExecuteSql(SelStr)
                    ' The snapshot and leak detail tables close the list; together with the
                    ' statements above, this matches the tables cleared in scope 1, apart from
                    ' INTERVAL_DATA.
                    SelStr = "DELETE"

                    SelStr = SelStr & " FROM SNAPSHOT"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    cnt.ExecuteSql(SelStr)
                    SelStr = "DELETE"

                    SelStr = SelStr & " FROM LEAK"
                    SelStr = SelStr & " WHERE "
                    SelStr = SelStr & " DATES >= #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(s2.Substring(0, 4), s2.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    cnt.ExecuteSql(SelStr)

            End Select

            ' Files are deleted only after this commit succeeds. If the commit throws, the Finally
            ' block runs and no file is touched.
            cnt.CommitTrans()

            ' Folder stays Nothing when no getTrendFolder call ran or none filled it, so the loop
            ' is skipped.
            If Not (Folder Is Nothing) Then
                For KeyValue As Integer = 0 To Folder.GetUpperBound(0)
                    ' Dir returns an empty string when the file does not exist, so Kill runs only
                    ' on existing files and a file already gone raises no error.
                    If (Dir(Folder(KeyValue), vbNormal) <> "") Then
                        Kill(Folder(KeyValue))
                    End If
                Next
            End If


            ' Refresh tree for history.
            m_DoNotExec = True
            ' m_DoNotExec is True only while RefreshHistoryTree rebuilds the tree and is cleared
            ' right after.
            RefreshHistoryTree()
            m_DoNotExec = False


            ' Setup selected path for history tree.
            Dim nodes As TreeNodeCollection = tvwHistory.Nodes
            ' This walks the saved path one segment per level, from the root nodes down. For
            ' example, A\B\C gives key A, then s0 is B\C, because InStr returns 2 for the
            ' backslash and Substring(2) skips A\.
            While s0 <> ""
                Dim key As String
                If InStr(s0, "\") > 0 Then
                    ' InStr is 1-based, so InStr-1 is the length of the first segment.
                    key = s0.Substring(0, InStr(s0, "\") - 1)
                    ' The same 1-based index, used as a 0-based Substring start, skips both the
                    ' segment and its backslash.
                    s0 = s0.Substring(InStr(s0, "\"))
                Else
                    key = s0
                    s0 = ""
                End If

                'Get a index of selected node.
                Ret = g_ClsOther.GetTreeViewNodeIndex(nodes, key)
                ' A negative index means this segment is no longer in the rebuilt tree. The list
                ' view is cleared and the walk stops, leaving the deepest node found so far
                ' selected.
                If Ret < 0 Then
                    lvwHistory.Clear()
                    Exit While
                End If

                'Setup selected node for tree of history.
                tvwHistory.SelectedNode = nodes(Ret)
                ' Each matched node is selected and expanded, so that its children are shown
                ' before the next level is searched.
                tvwHistory.SelectedNode.Expand()
                ' The search continues among the children of the node just selected.
                nodes = tvwHistory.SelectedNode.Nodes
            End While

            ' The Message593 confirmation is shown whatever scope ran, including scope 0, where no
            ' DELETE was issued.
            ErrMsg = g_ClsAppMessage.GetMessage("Message593")
            MessageBox.Show(ErrMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Finally
            ' Disconnect runs on success, on the early exit and on exceptions. The transaction is
            ' begun only after the early exit, and it is committed only on the normal path.
            If Not (cnt Is Nothing) Then cnt.Disconnect()

            ' Cursor to default.
            Cursor.Current = Cursors.Default

        End Try

    End Sub

#End Region

#Region "Method/Function - Event"
#End Region

End Class
