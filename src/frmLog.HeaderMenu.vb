' Partial frmLog handles keys and right-clicks on the history tree and list, takes a serial number
' and origin from the opening form, and fills header menu items with gas settings for the selected
' log. Right-clicks store the node or item under the pointer in m_lastClickTreeNode or
' m_lastClickListItem. Alt+D sends the focused control to its delete menu handler, and F5 reloads
' the tree while m_DoNotExec is True. mnuHeaderSetup reads the selected list row and tree node,
' maps the node text to a log type, then either queries LOG_HEAD by sequence number or blanks
' MenuItem1 to MenuItem9.
#Region "Option definitions"

Option Explicit On

#End Region

#Region "Imports"

Imports System
Imports System.Drawing.Printing

#End Region

Partial Public Class frmLog
	Inherits System.Windows.Forms.Form

#Region "enum field"
	Public Enum enumWhereFrom As Short
		DEVICE = 1
		MAIN = 0
		RESULT = 2
	End Enum
#End Region

#Region "Struct"
	Private Structure PrintAttr
		Dim Width As Single
		Dim StrFormat As System.Drawing.StringFormat
		Dim ColumnName As String
	End Structure
#End Region

#Region "Enum"

	Private Enum enumLogType
		ALARM = 1
		CALIBRATION = 2
		EVNT = 3
		INTERVAL = 4
		MEMO = 5
		TEST = 6
		BARHOLE = 7
		SNAPSHOT = 8
		LEAKSNAP = 9
	End Enum

	Private Enum EnumDataImage As Integer
		DEVICE2001 = 0
		DEVICE2003 = 1
		STATION = 2
		USER = 3
		YEARMONTH = 4
		INTERVAL = 5
		ALARM = 6
		CALIBRATION = 7
		TEST = 8
		EVNT = 9
		INTERVAL_GRAPH = 10
		ALARM_GRAPH = 11
		LIST = 12
		DEVICE2001CL = 13
		DEVICE2003CL = 14
		EVENTDATA = 15
		MEMO = 16
		NOTE = 17
		DEVICE2009 = 18
		DEVICE2009CL = 19
		DEVICEEAGLE2 = 20
		DEVICEEAGLE2CL = 21
		BARHOLE = 22
		BARHOLE_G = 23
		SNAPSHOT = 24
		SNAPSHOT_G = 25
		DEVICE2012 = 26
		DEVICE2012CL = 27
		DEVICE2012GT = 28
		DEVICE2012GTCL = 29
		LEAKSNAP = 30
		LEAKSNAP_G = 31
		DEVICECX2 = 32
		DEVICECX2CL = 33
		DEVICE03 = 34
		DEVICE03CL = 35
	End Enum

#End Region

#Region "Field"
#End Region

#Region "Key board and mouse operation"

	Private Sub frmLog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' m_DoNotExec is raised only for the span of the reload and lowered after it.
		If e.KeyCode = Keys.F5 Then
			m_DoNotExec = True
			RefreshHistoryTree()
			m_DoNotExec = False
		End If
	End Sub

	Private Sub tvwHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwHistory.KeyDown
		' Comparison binds tighter than And, so this reads Alt And (KeyCode = D); both sides are
		' evaluated.
		If e.Alt And e.KeyCode = Keys.D Then
			' Sender and event args are passed as Nothing.
			mniDeleteTree_Click(Nothing, Nothing)
		End If
	End Sub
	Private Sub lvwHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwHistory.KeyDown
		If e.Alt And e.KeyCode = Keys.D Then
			mniDeleteList_Click(Nothing, Nothing)
		End If
	End Sub

	''' <summary>
	''' Selecting the node under a right-click makes the tree's selection match the node the menu
	''' acts on; a click on empty space stores Nothing and leaves the selection unchanged.
	''' </summary>
	Private Sub tvwHistory_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwHistory.MouseDown
		If e.Button = MouseButtons.Right Then
			m_lastClickTreeNode = Me.tvwHistory.GetNodeAt(e.X, e.Y)
			If Not m_lastClickTreeNode Is Nothing Then
				Me.tvwHistory.SelectedNode = m_lastClickTreeNode
			End If
		End If
	End Sub
	''' <summary>
	''' Only records the item under the pointer, which is Nothing on empty space; the list selection
	''' is not changed.
	''' </summary>
	Private Sub lvwHistory_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwHistory.MouseDown
		If e.Button = MouseButtons.Right Then
			m_lastClickListItem = Me.lvwHistory.GetItemAt(e.X, e.Y)
		End If
	End Sub

#End Region

#Region "from another form"
	Public Property SerialNo() As String
		Get
			Return m_SerialNo
		End Get
		Set(ByVal Value As String)
			m_SerialNo = Value
		End Set
	End Property

	Public Property whereFrom() As enumWhereFrom
		Get
			Return m_whereFrom
		End Get
		Set(ByVal Value As enumWhereFrom)
			m_whereFrom = Value
		End Set
	End Property
#End Region

#Region "Header menu"

	''' <summary>
	''' Requires a selected list item and a selected tree node; lines before the Try index them
	''' directly, so a missing selection or a non-numeric ID throws out of this method.
	''' </summary>
	Private Sub mnuHeaderSetup()
		Dim logType As Integer
		Dim nodeName As String
		Dim seqNo As Integer
		Dim con As General.OleDbCon
		Dim modelName As String = lvwHistory.SelectedItems(0).SubItems(4).Text
		Dim fullPath As String
		Dim reader As System.Data.OleDb.OleDbDataReader
		Dim sql As String
		Dim gasNo As Integer
		Dim col As Short
		Dim valueText As String

		' Rows of other models return early, leaving the menu texts as they were.
		If modelName <> "EAGLE2" Then Exit Sub

		fullPath = tvwHistory.SelectedNode.FullPath
		' With rdbType checked the type name is the parent segment, else the last one. For
		' "A\Interval\X", InStrRev gives 11, Substring(0, 10) is "A\Interval" and Mid from 3 gives
		' "Interval"; otherwise Substring(11) gives "X", because a 1-based position used as a
		' 0-based start skips the backslash.
		If rdbType.Checked Then
			nodeName = fullPath.Substring(0, InStrRev(fullPath, "\") - 1)
			nodeName = Mid(nodeName, InStrRev(nodeName, "\") + 1)
		Else
			nodeName = fullPath.Substring(InStrRev(fullPath, "\"))
		End If

		' Names are compared with localized message texts. An unmatched name leaves logType at 0,
		' which reaches the blanking branch; String065 returns with the menu untouched.
		Select Case nodeName
			Case g_ClsAppMessage.GetMessage("String061")
				logType = enumLogType.INTERVAL
			Case g_ClsAppMessage.GetMessage("String062")
				logType = enumLogType.ALARM
			Case g_ClsAppMessage.GetMessage("String063")
				logType = enumLogType.CALIBRATION
			Case g_ClsAppMessage.GetMessage("String064")
				logType = enumLogType.TEST
			Case g_ClsAppMessage.GetMessage("String065")
				Exit Sub
			Case g_ClsAppMessage.GetMessage("String066")
				logType = enumLogType.MEMO
			Case g_ClsAppMessage.GetMessage("String069")
				logType = enumLogType.BARHOLE
			Case g_ClsAppMessage.GetMessage("String070")
				logType = enumLogType.SNAPSHOT
		End Select

		seqNo = CInt(lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text)
		con = Nothing
		Try
			' Only interval, alarm, bar-hole and snapshot logs query the database.
			If Not logType = enumLogType.INTERVAL And Not logType = enumLogType.ALARM And Not logType = enumLogType.BARHOLE And Not logType = enumLogType.SNAPSHOT Then
				MenuItem1.Text = ""
				MenuItem2.Text = ""
				MenuItem4.Text = ""
				MenuItem5.Text = ""
				MenuItem6.Text = ""
				MenuItem7.Text = ""
				MenuItem8.Text = ""
				MenuItem9.Text = ""
			Else
				' Created inside the Try so the Finally always disconnects it.
				con = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)
				sql = "SELECT "
				sql &= "LEL_LO ,"
				sql &= "LEL_HI ,"
				sql &= "PPM_LO ,"
				sql &= "PPM_HI ,"
				sql &= "VOL_LO ,"
				sql &= "VOL_HI ,"
				sql &= "GAS1RATIO ,GAS2RATIO ,GAS3RATIO ,GAS4RATIO ,GAS5RATIO ,GAS6RATIO ,"
				sql &= "GAS1NAME ,GAS2NAME ,GAS3NAME ,GAS4NAME ,GAS5NAME ,GAS6NAME "
				sql &= " FROM LOG_HEAD"
				' Selected columns: 0–5 are the LEL, ppm and vol limits, 6–11 the six gas ratios,
				' 12–17 the six gas names.
				sql = sql & " WHERE SEQNO = " & CStr(seqNo)
				reader = con.SelectSql(sql)
				If reader.Read() Then
					' Finds the first gas with a positive ratio. If GAS3RATIO (column 8) is the
					' first, gasNo is 3, the name is column 3+5+6 = 14 (GAS3NAME) and the ratio is
					' column 8.
					For col = 6 To 11
						If reader.GetValue(col) > 0 Then
							Exit For
						End If
					Next
					' No positive ratio leaves col at 12; the raised error goes to the Catch,
					' which blanks the menu.
					If col > 11 Then Err.Raise(-2147220991, , "blank")
					gasNo = col - 5

					MenuItem1.Text = ">>> " & reader.GetValue(gasNo + 5 + 6) & " <<<"
					MenuItem2.Text = "Ratio " & reader.GetValue(gasNo + 5)

					' Either no-data marker shows as asterisks. LEL and ppm use whole numbers and
					' vol two decimals, each padded to ten characters.
					If reader.GetValue(0) = enumGasEventNODATA Or reader.GetValue(0) = g_ClsConst.NO_DATA Then
						valueText = "*****"
					Else
						valueText = Format(reader.GetValue(0), "#0")
					End If
					MenuItem4.Text = "LEL 1st " & valueText.PadLeft(10, " "c)

					If reader.GetValue(1) = enumGasEventNODATA Or reader.GetValue(1) = g_ClsConst.NO_DATA Then
						valueText = "*****"
					Else
						valueText = Format(reader.GetValue(1), "#0")
					End If
					MenuItem5.Text = "LEL 2nd " & valueText.PadLeft(10, " "c)

					If reader.GetValue(2) = enumGasEventNODATA Or reader.GetValue(2) = g_ClsConst.NO_DATA Then
						valueText = "*****"
					Else
						valueText = Format(reader.GetValue(2), "#0")
					End If
					MenuItem6.Text = "ppm 1st " & valueText.PadLeft(10, " "c)

					If reader.GetValue(3) = enumGasEventNODATA Or reader.GetValue(3) = g_ClsConst.NO_DATA Then
						valueText = "*****"
					Else
						valueText = Format(reader.GetValue(3), "#0")
					End If
					MenuItem7.Text = "ppm 2nd " & valueText.PadLeft(10, " "c)

					If reader.GetValue(4) = enumGasEventNODATA Or reader.GetValue(4) = g_ClsConst.NO_DATA Then
						valueText = "*****"
					Else
						valueText = Format(reader.GetValue(4), "#0.00")
					End If
					MenuItem8.Text = "vol 1st " & valueText.PadLeft(10, " "c)

					If reader.GetValue(5) = enumGasEventNODATA Or reader.GetValue(5) = g_ClsConst.NO_DATA Then
						valueText = "*****"
					Else
						valueText = Format(reader.GetValue(5), "#0.00")
					End If
					MenuItem9.Text = "vol 2nd " & valueText.PadLeft(10, " "c)
				Else
					' No LOG_HEAD row for this sequence number.
					MenuItem1.Text = ""
					MenuItem2.Text = ""
					MenuItem4.Text = ""
					MenuItem5.Text = ""
					MenuItem6.Text = ""
					MenuItem7.Text = ""
					MenuItem8.Text = ""
					MenuItem9.Text = ""
				End If
				reader.Close()
			End If
		Catch ex As Exception
			' Any failure, including the raise above, clears all eight items.
			MenuItem1.Text = ""
			MenuItem2.Text = ""
			MenuItem4.Text = ""
			MenuItem5.Text = ""
			MenuItem6.Text = ""
			MenuItem7.Text = ""
			MenuItem8.Text = ""
			MenuItem9.Text = ""
		Finally
			' con is still Nothing when the branch without a query ran.
			If Not con Is Nothing Then con.Disconnect()
		End Try
	End Sub

#End Region

End Class
