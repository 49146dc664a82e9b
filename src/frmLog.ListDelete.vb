Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports DockingE2.General
Partial Public Class frmLog
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Uses one of two paths, chosen by how the list is laid out. When a single log row is listed,
	''' it deletes that log by its sequence number and timestamp. Otherwise it deletes everything
	''' under the selected tree node: it first gathers the matching LOG_HEAD sequence numbers and
	''' then deletes from LOG_HEAD and each child table. All database work runs in one transaction.
	''' Trend files are removed from disk only after the commit, and then the tree or list is
	''' rebuilt.
	''' </summary>
	Private Sub deleteHistoryList()
		'********************************************************************************
		'Purpose: This procedure delete from log database file in History screen
		'Inputs :
		'Return:
		'********************************************************************************
		Dim intSeries As Integer
		' Holds a Date despite its prefix; under Option Strict Off the text of list column 5 is
		' converted to a date when it is assigned.
		Dim strEventDate As Date
		Dim lngSeqno As Integer
		' Code from 1 to 7 chosen by the icon Select below; it stays 0 when no case matches, and
		' then the multi-row branch deletes nothing but still commits.
		Dim delType As Short
		' These bounds are only assigned through the PonPoff calls in the single-log snapshot and
		' leak cases.
		Dim dtSnapshotEnd, dtSnapshotStart, dtLeakEnd, dtLeakStart As Date
		' Only filled through the getTrendFolder calls, which receive each LOG_HEAD delete before
		' it runs; the files named in it are removed after the commit.
		Dim strRemoveList() As String = Nothing
		Dim strTemp As String = ""
		Dim strName As String = ""
		Dim strLogNO As String = ""
		Dim objOleDbCon As OleDbCon = Nothing
		Dim strSerialNo As String = ""
		' True when the list shows individual log rows; it picks the single-log branch in every
		' later If.
		Dim blnSingleLog As Boolean
		Dim strSQL As String = ""
		Dim strSerialSQL As String = ""
		
		' Set before the Try so that the Finally block always restores the default cursor.
		Cursor.Current = Cursors.WaitCursor
		
		Dim strSource As String
		Dim strSeries2 As String
		Dim i As Integer
		Dim selected As TreeNode
		Dim msgType As Short
		Dim strSeries As String
		' Cleared when the station filter has to take its value from the list item text; a False
		' value makes the user filter be skipped.
		Dim IsSeqno As Boolean
		Dim parentNode As TreeNode
		Dim strTypeName As String
		Dim strNames As String
		Dim objReader As OleDbDataReader
		Dim strComma As String
		' Icon index that the delType 5 and 7 branch switches on; it comes from the tree node for
		' 5 and from the list item for 7.
		Dim lngTarget As Short
		Dim lngCount As Integer
		Dim lngNodeIndex As Integer
		Dim objTreeNodes As TreeNodeCollection
		Dim strNode As String
		
		Try
			' The first column header matching this resource text marks the list as showing
			' individual logs, so the selected row's cells are read into the single-log values.
			If lvwHistory.Columns(0).Text = g_ClsAppMessage.GetMessage("String121") Then
				' m_lastSelectedIndex must point at a real row; CInt throws on a non-numeric ID,
				' and the Finally block then only disconnects and restores the cursor.
				lngSeqno = CInt(lvwHistory.Items(m_lastSelectedIndex).SubItems(LVM_HISTORY_ID_COL).Text)
				strSerialNo = lvwHistory.Items(m_lastSelectedIndex).SubItems(1).Text
				strName = lvwHistory.Items(m_lastSelectedIndex).SubItems(4).Text
				strLogNO = lvwHistory.Items(m_lastSelectedIndex).SubItems(LVM_HISTORY_LOGNO_COL).Text
				strEventDate = lvwHistory.Items(m_lastSelectedIndex).SubItems(5).Text
				' Column 8 text is used only by the event case of the single-log delete, to choose
				' among the trouble, power and alarm event tables.
				strTemp = lvwHistory.Items(m_lastSelectedIndex).SubItems(8).Text
				blnSingleLog = True
			Else
				blnSingleLog = False
			End If
			
			'===================================
			'Getting selected node full path...
			'===================================
			strSeries = tvwHistory.SelectedNode.FullPath
			' strSeries is consumed segment by segment by the filter builders below, so this copy
			' keeps the full path for reselecting the node after the tree is rebuilt.
			strSeries2 = strSeries
			
			selected = tvwHistory.SelectedNode
			' The icon of the selected list row decides what kind of item is being deleted. It is
			' read on both paths, although only the multi-row path uses it.
			msgType = CShort(lvwHistory.Items(m_lastSelectedIndex).ImageIndex)
			strSource = ""
			
			If Not blnSingleLog Then
				If rdbType.Checked Then
					If msgType = EnumDataImage.YEARMONTH Then
						strSource = lvwHistory.Items(m_lastSelectedIndex).Text
					Else
						' Takes the last path segment: for "A\B\C" InStrRev returns 4, so Mid from
						' position 5 gives "C".
						strSource = Mid(strSeries, InStrRev(strSeries, "\", -1, CompareMethod.Binary) + 1)
					End If
				Else
					If InStr(strSeries, "\", CompareMethod.Binary) > 0 Then
						' Drops the last segment: for "D\M\T" InStrRev returns 4 and Mid(1, 3)
						' gives "D\M". A path with no backslash is used whole.
						strSource = Mid(strSeries, 1, InStrRev(strSeries, "\", -1, CompareMethod.Binary) - 1)
					Else
						strSource = strSeries
					End If
				End If
				
				' Each delType is a combination of the list row icon and the selected tree node
				' icon. An owner icon in the list gives 1, whole owner. A type icon gives 2 under
				' an owner node, 7 under a month node, or 4 with no node. A month icon gives 6
				' with no node, and 3 or 5 when the node is a type icon that has or lacks a
				' parent.
				Select Case msgType
					Case EnumDataImage.STATION, EnumDataImage.USER, EnumDataImage.DEVICE2009, EnumDataImage.DEVICEEAGLE2, EnumDataImage.DEVICE2012, EnumDataImage.DEVICE2012GT
						delType = 1
					Case EnumDataImage.YEARMONTH
						If selected Is Nothing Then
							delType = 6
						Else
							' A month row under a node whose icon is not a data type leaves
							' delType unchanged, so nothing is deleted for it.
							Select Case selected.ImageIndex
								Case EnumDataImage.INTERVAL, EnumDataImage.ALARM, EnumDataImage.CALIBRATION, EnumDataImage.TEST, EnumDataImage.EVNT, EnumDataImage.MEMO, EnumDataImage.BARHOLE, EnumDataImage.SNAPSHOT, EnumDataImage.LEAKSNAP
									parentNode = selected.Parent
									If parentNode Is Nothing Then
										delType = 5
									Else
										delType = 3
									End If
							End Select
						End If
						
					Case EnumDataImage.INTERVAL, EnumDataImage.ALARM, EnumDataImage.CALIBRATION, EnumDataImage.TEST, EnumDataImage.EVNT, EnumDataImage.MEMO, EnumDataImage.BARHOLE, EnumDataImage.SNAPSHOT, EnumDataImage.LEAKSNAP
						If selected Is Nothing Then
							delType = 4
						Else
							Select Case selected.ImageIndex
								Case EnumDataImage.STATION, EnumDataImage.USER, EnumDataImage.DEVICE2009, EnumDataImage.DEVICEEAGLE2, EnumDataImage.DEVICE2012, EnumDataImage.DEVICE2012GT
									delType = 2
								Case EnumDataImage.YEARMONTH
									delType = 7
							End Select
						End If
				End Select
				
				' The WHERE text below is built by peeling tree path segments from the left, in
				' the order serial, station, user, one segment for each checked box.
				IsSeqno = True
				If chkSerialNo.Checked Then
					strSQL = "WHERE"
					If InStr(strSeries, "\", CompareMethod.Binary) > 0 Then
						' With strSeries "S9\ST\U1", InStr gives 3, so Substring(0, 2) yields "S9"
						' and Mid from 4 leaves "ST\U1" for the next filter. Single quotes are
						' doubled before the text is embedded in the literal.
						strSQL = strSQL & " SERIALNO = '" & strSeries.Substring(0, InStr(strSeries, "\", CompareMethod.Binary) - 1).Replace("'", "''") & "'"
						strSeries = Mid(strSeries, InStr(strSeries, "\", CompareMethod.Binary) + 1)
					Else
						strSQL = strSQL & " SERIALNO = '" & strSeries.Replace("'", "''") & "'"
						' The whole remaining path was consumed as the serial, so later filters
						' see an empty string.
						strSeries = ""
					End If
				End If
				
				If chkStationID.Checked Then
					' An empty strSQL means no earlier filter was added, so this one starts the
					' clause; otherwise it is joined with AND.
					If strSQL = "" Then
						strSQL = "WHERE"
					Else
						strSQL = strSQL & " AND"
					End If
					If InStr(strSeries, "\", CompareMethod.Binary) > 0 Then
						strSQL = strSQL & " STATIONID = '" & strSeries.Substring(0, InStr(strSeries, "\", CompareMethod.Binary) - 1).Replace("'", "''") & "'"
						strSeries = Mid(strSeries, InStr(strSeries, "\", CompareMethod.Binary) + 1)
					Else
						If strSeries = "" Then
							' When the path is already used up, the station comes from the
							' selected list row's text, and the user filter is then suppressed
							' through IsSeqno.
							strSQL = strSQL & " STATIONID = '" & lvwHistory.Items(m_lastSelectedIndex).Text.Replace("'", "''") & "'"
							IsSeqno = False
						Else
							strSQL = strSQL & " STATIONID = '" & strSeries.Replace("'", "''") & "'"
							strSeries = ""
						End If
					End If
				End If
				
				' Skipped when the station took the list row text, so that the same row text is
				' never also used as a user ID.
				If chkUserID.Checked And IsSeqno Then
					If strSQL = "" Then
						strSQL = "WHERE"
					Else
						strSQL = strSQL & " AND"
					End If
					If InStr(strSeries, "\", CompareMethod.Binary) > 0 Then
						strSQL = strSQL & " USERID = '" & strSeries.Substring(0, InStr(strSeries, "\", CompareMethod.Binary) - 1).Replace("'", "''") & "'"
						strSeries = Mid(strSeries, InStr(strSeries, "\", CompareMethod.Binary) + 1)
					Else
						If strSeries = "" Then
							' The list row text stands in for the user when the path is exhausted,
							' in the same way as for the station.
							strSQL = strSQL & " USERID = '" & lvwHistory.Items(m_lastSelectedIndex).Text.Replace("'", "''") & "'"
						Else
							strSQL = strSQL & " USERID = '" & strSeries.Replace("'", "''") & "'"
							strSeries = ""
						End If
					End If
				End If
			Else
				If rdbType.Checked Then
					' Takes the second-to-last segment: for "A\B\C" InStrRev gives 4, Substring(0,
					' 3) is "A\B", and Mid after its last backslash gives "B".
					strTypeName = strSeries.Substring(0, InStrRev(strSeries, "\", -1, CompareMethod.Binary) - 1)
					strTypeName = Mid(strTypeName, InStrRev(strTypeName, "\", -1, CompareMethod.Binary) + 1)
				Else
					' Takes the last segment: the 1-based position of the last backslash equals
					' the 0-based index of the character after it, so "A\B\C" yields "C".
					strTypeName = strSeries.Substring(InStrRev(strSeries, "\", -1, CompareMethod.Binary))
				End If
				
				' Maps the localized type name to the series code used by the single-log Select
				' further down; a name matching no resource leaves intSeries at 0, and nothing is
				' deleted.
				Select Case strTypeName
					Case g_ClsAppMessage.GetMessage("String061")
						intSeries = 4
					Case g_ClsAppMessage.GetMessage("String062")
						intSeries = 1
					Case g_ClsAppMessage.GetMessage("String063")
						intSeries = 2
					Case g_ClsAppMessage.GetMessage("String064")
						intSeries = 6
					Case g_ClsAppMessage.GetMessage("String065")
						intSeries = 3
					Case g_ClsAppMessage.GetMessage("String066")
						intSeries = 5
					Case g_ClsAppMessage.GetMessage("String069")
						intSeries = 7
					Case g_ClsAppMessage.GetMessage("String070")
						intSeries = 8
					Case g_ClsAppMessage.GetMessage("String080")
						intSeries = 9
				End Select
			End If
			
			' A single connection and transaction cover every delete below; the Finally block
			' disconnects it whether or not the work succeeds.
			objOleDbCon = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
			objOleDbCon.BeginTrans()
			
			If Not blnSingleLog Then
				strNames = ""
				
				' With no checkbox checked, strSQL is empty and strNames stays empty, so the RELNO
				' and SEQNO IN lists below get no values.
				If strSQL <> "" Then
					strSerialSQL = "SELECT DISTINCT SERIALNO FROM LOG_HEAD " & strSQL
					' The same filter text is reused to collect the distinct LOG_HEAD sequence
					' numbers that the child tables reference through RELNO.
					strSQL = "SELECT DISTINCT SEQNO FROM LOG_HEAD " & strSQL
					objReader = objOleDbCon.SelectSql(strSQL)
					strComma = ""
					Do While objReader.Read()
						' Builds a comma list such as "12,15,40"; strComma is empty only before
						' the first value.
						strNames &= strComma & objReader.GetValue(0)
						strComma = ","
					Loop
					' The reader is closed before any command runs on the same connection.
					objReader.Close()
				End If
				
				' The whole owner is deleted: the LOG_HEAD rows plus every child table row whose
				' RELNO is in the collected list. The list was captured before any delete, so the
				' order of the child deletes does not change which rows they match.
				If delType = 1 Then
					strSQL = "DELETE"
					strSQL = strSQL & " FROM LOG_HEAD"
					strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ")"
					' getTrendFolder gets the DELETE text while the LOG_HEAD rows still exist, so
					' it must run before ExecuteSql; the same pairing is repeated for every
					' LOG_HEAD delete.
					getTrendFolder(objOleDbCon, strSQL, strRemoveList)
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM INTERVAL_EVENT"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM INTERVAL_DATA"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM ALARM_DATA"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM CHISTORY"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM BUMP"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM ALARM_EVENT"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					strSQL = "DELETE"
					strSQL = strSQL & " FROM TROUBLE_EVENT"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM POWER_EVENT"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM SNAPSHOT"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM LEAK"
					strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
					objOleDbCon.ExecuteSql(strSQL)
				ElseIf delType = 2 Then
					' Only one data type is deleted for the collected sequence numbers. The
					' LOG_HEAD deletes are narrowed by the NAMES prefix of that type, and
					' calibration, test and event rows live only in child tables.
					Select Case msgType
						Case EnumDataImage.ALARM
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							' This branch touches only LOG_HEAD; no child table is cleared for
							' alarm logs here.
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'AL%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.INTERVAL
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'IV%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM INTERVAL_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.CALIBRATION
							strSQL = "DELETE"
							strSQL = strSQL & " FROM CHISTORY"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.TEST
							strSQL = "DELETE"
							strSQL = strSQL & " FROM BUMP"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.EVNT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM ALARM_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
							strSQL = "DELETE"
							strSQL = strSQL & " FROM TROUBLE_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM POWER_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.SNAPSHOT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'SS%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM SNAPSHOT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.LEAKSNAP
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'LK%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LEAK"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							objOleDbCon.ExecuteSql(strSQL)
					End Select
					
				ElseIf delType = 3 Then
					' Switches on the tree node icon rather than the list icon, because the list
					' row here is the month and the node carries the data type.
					Select Case selected.ImageIndex
						Case EnumDataImage.ALARM
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'AL%'"
							' strSource must hold the year at characters 0–3 and the month at
							' characters 5–6. Format "s" gives "yyyy-MM-ddTHH:mm:ss", and
							' Substring(0, 10) keeps "yyyy-MM-dd". The upper bound uses
							' AddMonths(1) with "<", so a December month ends at the first of
							' January of the next year. Text that is not numeric there makes CInt
							' or New Date throw, and the commit is then skipped.
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.INTERVAL
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'IV%'"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM INTERVAL_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							' INTERVAL_EVENT keeps its timestamp in DATETIMES rather than DATES,
							' so the month range is applied to that column.
							strSQL = strSQL & " AND DATETIMES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.CALIBRATION
							strSQL = "DELETE"
							strSQL = strSQL & " FROM CHISTORY"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							' The first delete handles rows whose CAL_DATE_PC equals the literal,
							' judging them by DATES.
							strSQL = strSQL & " AND CAL_DATE_PC = #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM CHISTORY"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							' The second delete handles every other row by CAL_DATE_PC, so each
							' calibration row is tested against exactly one date column.
							strSQL = strSQL & " AND CAL_DATE_PC >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							strSQL = strSQL & " AND CAL_DATE_PC <> #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.TEST
							strSQL = "DELETE"
							strSQL = strSQL & " FROM BUMP"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							' BUMP uses the same two-step split as CHISTORY, with DATE_PC as the
							' deciding column.
							strSQL = strSQL & " AND DATE_PC = #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM BUMP"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATE_PC >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							strSQL = strSQL & " AND DATE_PC <> #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.EVNT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM ALARM_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							strSQL = "DELETE"
							strSQL = strSQL & " FROM TROUBLE_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM POWER_EVENT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.SNAPSHOT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'SS%'"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM SNAPSHOT"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.LEAKSNAP
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE SEQNO IN (" & strNames & ") AND [NAMES] LIKE 'LK%'"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LEAK"
							strSQL = strSQL & " WHERE RELNO IN (" & strNames & ")"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
					End Select
					
				ElseIf delType = 4 Then
					' No owner or month filter applies, so the calibration, test and event cases
					' empty whole tables, and the log types remove every LOG_HEAD row with their
					' NAMES prefix.
					Select Case msgType
						Case EnumDataImage.ALARM
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'AL%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.INTERVAL
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'IV%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM INTERVAL_EVENT"
							' Has no WHERE clause, so every INTERVAL_EVENT row is removed, not
							' only those that belong to the deleted headers.
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.CALIBRATION
							strSQL = "DELETE"
							strSQL = strSQL & " FROM CHISTORY"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.TEST
							strSQL = "DELETE"
							strSQL = strSQL & " FROM BUMP"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.EVNT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM ALARM_EVENT"
							objOleDbCon.ExecuteSql(strSQL)
							strSQL = "DELETE"
							strSQL = strSQL & " FROM TROUBLE_EVENT"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM POWER_EVENT"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.SNAPSHOT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'SS%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM SNAPSHOT"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.LEAKSNAP
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'LK%'"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LEAK"
							objOleDbCon.ExecuteSql(strSQL)
					End Select
					
				ElseIf delType = 5 Or delType = 7 Then
					' For 5 the data type comes from the parentless tree node, and for 7 from the
					' list row. Both then delete that type for one month across all owners, with
					' no SEQNO list.
					If delType = 5 Then
						lngTarget = CShort(selected.ImageIndex)
					Else
						lngTarget = msgType
					End If
					Select Case lngTarget
						Case EnumDataImage.ALARM
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'AL%'"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.INTERVAL
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'IV%'"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM INTERVAL_EVENT"
							strSQL = strSQL & " WHERE "
							' The WHERE text above ends in a space and this part adds another,
							' which is harmless in the built SQL.
							strSQL = strSQL & " DATETIMES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.CALIBRATION
							strSQL = "DELETE"
							strSQL = strSQL & " FROM CHISTORY"
							strSQL = strSQL & " WHERE "
							strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							strSQL = strSQL & " AND CAL_DATE_PC = #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM CHISTORY"
							strSQL = strSQL & " WHERE "
							strSQL = strSQL & " CAL_DATE_PC >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							strSQL = strSQL & " AND CAL_DATE_PC <> #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.TEST
							strSQL = "DELETE"
							strSQL = strSQL & " FROM BUMP"
							strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							strSQL = strSQL & " AND DATE_PC = #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM BUMP"
							strSQL = strSQL & " WHERE DATE_PC >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							strSQL = strSQL & " AND DATE_PC <> #12/31/1899#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.EVNT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM ALARM_EVENT"
							strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							strSQL = "DELETE"
							strSQL = strSQL & " FROM TROUBLE_EVENT"
							strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM POWER_EVENT"
							strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.SNAPSHOT
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'SS%'"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM SNAPSHOT"
							strSQL = strSQL & " WHERE "
							strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Case EnumDataImage.LEAKSNAP
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LOG_HEAD"
							strSQL = strSQL & " WHERE [NAMES] LIKE 'LK%'"
							strSQL = strSQL & " AND DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							getTrendFolder(objOleDbCon, strSQL, strRemoveList)
							objOleDbCon.ExecuteSql(strSQL)
							
							strSQL = "DELETE"
							strSQL = strSQL & " FROM LEAK"
							strSQL = strSQL & " WHERE "
							strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
							objOleDbCon.ExecuteSql(strSQL)
					End Select
					
				ElseIf delType = 6 Then
					' Deletes the month from LOG_HEAD and from every child table, whatever the
					' type or owner.
					strSQL = "DELETE"
					strSQL = strSQL & " FROM LOG_HEAD"
					strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					getTrendFolder(objOleDbCon, strSQL, strRemoveList)
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM INTERVAL_EVENT"
					strSQL = strSQL & " WHERE DATETIMES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM CHISTORY"
					strSQL = strSQL & " WHERE "
					strSQL = strSQL & " DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					' Applies the same single-column split for calibration rows as the other
					' branches, here without any sequence number filter.
					strSQL = strSQL & " AND CAL_DATE_PC = #12/31/1899#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM CHISTORY"
					strSQL = strSQL & " WHERE "
					strSQL = strSQL & " CAL_DATE_PC >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					strSQL = strSQL & " AND CAL_DATE_PC <> #12/31/1899#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM BUMP"
					strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					strSQL = strSQL & " AND DATE_PC = #12/31/1899#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM BUMP"
					strSQL = strSQL & " WHERE DATE_PC >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					strSQL = strSQL & " AND DATE_PC <> #12/31/1899#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM ALARM_EVENT"
					strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					objOleDbCon.ExecuteSql(strSQL)
					strSQL = "DELETE"
					strSQL = strSQL & " FROM TROUBLE_EVENT"
					strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM POWER_EVENT"
					strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM SNAPSHOT"
					strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					objOleDbCon.ExecuteSql(strSQL)
					
					strSQL = "DELETE"
					strSQL = strSQL & " FROM LEAK"
					strSQL = strSQL & " WHERE DATES >= #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(strSource.Substring(0, 4)), CInt(strSource.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
					objOleDbCon.ExecuteSql(strSQL)
				End If
			Else
				'=DELETE INDIVIDUAL LOG=
				Select Case intSeries
					' Series 1 and 4 both remove the LOG_HEAD row, and only series 4 also removes
					' the INTERVAL_EVENT rows that point to it.
					Case 1, 4
						strSQL = "DELETE "
						strSQL = strSQL & " FROM LOG_HEAD "
						strSQL = strSQL & " WHERE SEQNO = " & lngSeqno
						getTrendFolder(objOleDbCon, strSQL, strRemoveList)
						objOleDbCon.ExecuteSql(strSQL)
						
						If intSeries = 4 Then
							strSQL = "DELETE "
							strSQL = strSQL & " FROM INTERVAL_EVENT "
							strSQL = strSQL & " WHERE RELNO = " & lngSeqno
							objOleDbCon.ExecuteSql(strSQL)
						End If
					Case 2
						strSQL = "DELETE"
						strSQL = strSQL & " FROM CHISTORY"
						strSQL = strSQL & " WHERE SEQNO = " & CStr(lngSeqno)
						' The exact timestamp is formatted as "yyyy-MM-dd HH:mm:ss" by replacing
						' the "T" of the "s" pattern. A calibration row is matched on DATES in one
						' delete and on CAL_DATE_PC in the other.
						strSQL = strSQL & " AND DATES = #" & Format(strEventDate, "s").Replace("T", " ") & "#"
						objOleDbCon.ExecuteSql(strSQL)
						
						strSQL = "DELETE"
						strSQL = strSQL & " FROM CHISTORY"
						strSQL = strSQL & " WHERE SEQNO = " & CStr(lngSeqno)
						strSQL = strSQL & " AND CAL_DATE_PC = #" & Format(strEventDate, "s").Replace("T", " ") & "#"
						objOleDbCon.ExecuteSql(strSQL)
					Case 6
						strSQL = "DELETE"
						strSQL = strSQL & " FROM BUMP"
						strSQL = strSQL & " WHERE SEQNO = " & CStr(lngSeqno)
						strSQL = strSQL & " AND DATES = #" & Format(strEventDate, "s").Replace("T", " ") & "#"
						objOleDbCon.ExecuteSql(strSQL)
						
						strSQL = "DELETE"
						strSQL = strSQL & " FROM BUMP"
						strSQL = strSQL & " WHERE SEQNO = " & CStr(lngSeqno)
						strSQL = strSQL & " AND DATE_PC = #" & Format(strEventDate, "s").Replace("T", " ") & "#"
						objOleDbCon.ExecuteSql(strSQL)
					Case 3
						' The event table is picked from column 8 text with a case-sensitive
						' match; text containing neither "Fail" nor "POWER" falls to ALARM_EVENT.
						If InStr(strTemp, "Fail", CompareMethod.Binary) <> 0 Then
							strSQL = "DELETE"
							strSQL = strSQL & " FROM TROUBLE_EVENT"
							strSQL = strSQL & " WHERE SEQNO = " & CStr(lngSeqno)
							strSQL = strSQL & " AND DATES = #" & Format(strEventDate, "s").Replace("T", " ") & "#"
							lngCount = objOleDbCon.ExecuteSql(strSQL)
							
						ElseIf InStr(strTemp, "POWER", CompareMethod.Binary) <> 0 Then
							strSQL = "DELETE"
							strSQL = strSQL & " FROM POWER_EVENT"
							strSQL = strSQL & " WHERE SEQNO = " & CStr(lngSeqno)
							strSQL = strSQL & " AND DATES = #" & Format(strEventDate, "s").Replace("T", " ") & "#"
							objOleDbCon.ExecuteSql(strSQL)
							
						Else
							strSQL = "DELETE"
							strSQL = strSQL & " FROM ALARM_EVENT"
							strSQL = strSQL & " WHERE SEQNO = " & CStr(lngSeqno)
							strSQL = strSQL & " AND DATES = #" & Format(strEventDate, "s").Replace("T", " ") & "#"
							lngCount = objOleDbCon.ExecuteSql(strSQL)
						End If
					Case 7
						strSQL = "DELETE "
						strSQL = strSQL & " FROM LOG_HEAD "
						strSQL = strSQL & " WHERE SEQNO = " & lngSeqno
						' This series removes the header row without calling getTrendFolder, so no
						' file is queued for removal.
						objOleDbCon.ExecuteSql(strSQL)
					Case 8
						' The snapshot window comes from PonPoff. Both ends are inclusive ("<="),
						' unlike the half-open month ranges, and the LOG_HEAD delete is further
						' narrowed by the SS name prefix.
						PonPoff(strName, strSerialNo, strEventDate, dtSnapshotStart, dtSnapshotEnd)
						
						strSQL = "DELETE"
						strSQL = strSQL & " FROM LOG_HEAD"
						strSQL = strSQL & " WHERE [NAMES] LIKE 'SS%'"
						strSQL = strSQL & " AND DATES >= #" & Format(dtSnapshotStart, "s").Replace("T", " ") & "# AND DATES <= #" & Format(dtSnapshotEnd, "s").Replace("T", " ") & "#"
						
						getTrendFolder(objOleDbCon, strSQL, strRemoveList)
						objOleDbCon.ExecuteSql(strSQL)
						
						strSQL = "DELETE"
						strSQL = strSQL & " FROM SNAPSHOT"
						strSQL = strSQL & " WHERE "
						strSQL = strSQL & " DATES >= #" & Format(dtSnapshotStart, "s").Replace("T", " ") & "# AND DATES <= #" & Format(dtSnapshotEnd, "s").Replace("T", " ") & "#"
						objOleDbCon.ExecuteSql(strSQL)
						
					Case 9
						' Same pattern as the snapshot case, using the leak window, the LK prefix
						' and the LEAK table.
						PonPoff(strName, strSerialNo, strEventDate, dtLeakStart, dtLeakEnd)
						
						strSQL = "DELETE"
						strSQL = strSQL & " FROM LOG_HEAD"
						strSQL = strSQL & " WHERE [NAMES] LIKE 'LK%'"
						strSQL = strSQL & " AND DATES >= #" & Format(dtLeakStart, "s").Replace("T", " ") & "# AND DATES <= #" & Format(dtLeakEnd, "s").Replace("T", " ") & "#"
						
						getTrendFolder(objOleDbCon, strSQL, strRemoveList)
						objOleDbCon.ExecuteSql(strSQL)
						
						strSQL = "DELETE"
						strSQL = strSQL & " FROM LEAK"
						strSQL = strSQL & " WHERE "
						strSQL = strSQL & " DATES >= #" & Format(dtLeakStart, "s").Replace("T", " ") & "# AND DATES <= #" & Format(dtLeakEnd, "s").Replace("T", " ") & "#"
						objOleDbCon.ExecuteSql(strSQL)
				End Select
			End If
			
			' Committed before any file is removed, so files are deleted only after every database
			' delete has succeeded. If a delete throws, execution jumps to Finally and no file is
			' touched.
			objOleDbCon.CommitTrans()
			
			If Not strRemoveList Is Nothing Then
				For i = 0 To strRemoveList.GetUpperBound(0)
					' Dir returns an empty string for a path that does not exist, so Kill is
					' called only on files that are present.
					If Not Dir(strRemoveList(i), FileAttribute.Normal) = "" Then Kill(strRemoveList(i))
				Next
			End If
			
			If Not blnSingleLog Then
				' m_DoNotExec is held True only while RefreshHistoryTree rebuilds the tree, and
				' reset right after.
				m_DoNotExec = True
				RefreshHistoryTree()
				m_DoNotExec = False
				objTreeNodes = tvwHistory.Nodes
				' Walks the saved path one segment at a time from the root to reselect the
				' previously selected node; "A\B\C" is read as "A", then "B", then "C".
				Do While strSeries2 <> ""
					If InStr(strSeries2, "\", CompareMethod.Binary) > 0 Then
						strNode = strSeries2.Substring(0, InStr(strSeries2, "\", CompareMethod.Binary) - 1)
						' Substring with InStr's 1-based position starts just after the backslash,
						' leaving "B\C" from "A\B\C".
						strSeries2 = strSeries2.Substring(InStr(strSeries2, "\", CompareMethod.Binary))
					Else
						strNode = strSeries2
						strSeries2 = ""
					End If
					lngNodeIndex = g_ClsOther.GetTreeViewNodeIndex(objTreeNodes, strNode)
					' A segment missing from the rebuilt tree means that node was removed by the
					' delete, so the list is cleared and selection stays at the deepest surviving
					' ancestor.
					If lngNodeIndex < 0 Then
						lvwHistory.Clear()
						Exit Do
					Else
						tvwHistory.SelectedNode = objTreeNodes.Item(lngNodeIndex)
						tvwHistory.SelectedNode.Expand()
					End If
					' Moves down a level; the next segment is looked up among the children of the
					' node just selected.
					objTreeNodes = tvwHistory.SelectedNode.Nodes
				Loop
			Else
				' The single-log path keeps the tree as it is and only reloads the list and clears
				' the detail pane.
				RefreshHistoryList()
				ClearHistoryDetail()
			End If
		Finally
			If Not objOleDbCon Is Nothing Then objOleDbCon.Disconnect()
			Cursor.Current = Cursors.Default
		End Try
		
	End Sub
	
End Class
