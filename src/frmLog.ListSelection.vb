' Reacts to the history list and tree on the log form, and rates one stored calibration or bump
' record as a single status code. SimpleJudge reads one record through OleDbCon, tallies per-gas
' outcomes and closes the connection in Finally. The list handlers use the selected tree node's
' FullPath to tell which history type is shown. A double-click either moves down the tree or opens
' a frmSnap or frmTrend window filled from the clicked row. A selection change records the last
' selected item in m_lastSelectedIndex and m_lastSelectedListItem.
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "History Refresh"

    ''' <summary>
    ''' Returns PROCESS_ERR when it is nonzero, 1 when every counted gas succeeded, 2 when successes
    ''' and failures are mixed, and 0 otherwise. A datType other than CALFACTOR or SAMPLE leaves the
    ''' result at 0, and so does an exception, because the Catch block falls through to End
    ''' Function.
    ''' </summary>
    Private Function SimpleJudge(ByVal seqno As Int32, ByVal datType As Integer) As Integer
        Dim i As Integer
        Dim returnValue As Integer

        Dim objCon As OleDbCon = Nothing

        Dim strDB As String
        Dim strSql As String

        Dim drResult As OleDb.OleDbDataReader
        Dim nTotalSampleCount As Integer
        Dim nTotalFailCount As Integer
        Dim nProcessErr As Integer

        Try
            objCon = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            strSql = ""

            '--- Calibration History
            If datType = DATATYPE.CALFACTOR Then
                strSql = "SELECT "
                strSql &= " GAS1AFTER, GAS2AFTER, GAS3AFTER, GAS4AFTER, GAS5AFTER, GAS6AFTER, "
                strSql &= " GAS1BEFORE, GAS2BEFORE, GAS3BEFORE, GAS4BEFORE, GAS5BEFORE, GAS6BEFORE, PROCESS_ERR "
                strSql &= " FROM CHISTORY "

                ' seqno is an Int32, so concatenating it produces only digits in the WHERE clause.
                strSql &= " WHERE SEQNO = " & seqno

                drResult = objCon.SelectSql(strSql)

                nTotalSampleCount = 0
                nTotalFailCount = 0
                nProcessErr = 0

                ' If several rows come back, the counts add up across all of them, but nProcessErr
                ' keeps only the last row's PROCESS_ERR.
                Do While drResult.Read()
                    '--Total Sample Count
                    For i = 0 To 5
                        ' Column i+6 is the gas's BEFORE value and column i its AFTER value. A gas
                        ' counts only when BEFORE is neither null nor NO_DATA, and a negative
                        ' AFTER counts as a failure. Example: AFTER 5 and -1 for gases 1 and 2
                        ' with both BEFORE values set gives one success and one failure, so the
                        ' result is 2.
                        If drResult.GetValue(i + 6) IsNot System.DBNull.Value Then
                            If drResult.GetValue(i + 6) <> g_ClsConst.NO_DATA Then
                                If CInt(drResult.GetValue(i)) >= 0 Then
                                    nTotalSampleCount = nTotalSampleCount + 1 '성공 발생 수
                                Else
                                    nTotalFailCount = nTotalFailCount + 1 '실패 발생 수
                                End If
                            End If
                        End If
                    Next
                    '--PROCESS_ERR
                    nProcessErr = drResult.GetValue(12)

                Loop

                ' A record with failures only (sample count 0) returns 0, the same as a record
                ' with nothing counted.
                If nProcessErr <> 0 Then
                    returnValue = nProcessErr
                ElseIf (nTotalSampleCount > 0) And (nTotalFailCount = 0) Then  '전체 성공
                    returnValue = 1
                ElseIf (nTotalSampleCount > 0) And (nTotalFailCount > 0) Then
                    returnValue = 2        '혼합
                Else
                    returnValue = 0
                End If

                'Bump History
            ElseIf datType = DATATYPE.SAMPLE Then
                strSql = "SELECT "
                strSql &= " GAS1JUDGE, GAS2JUDGE, GAS3JUDGE, GAS4JUDGE, GAS5JUDGE, GAS6JUDGE, "
                strSql &= " B.GAS1ENABLE, B.GAS2ENABLE, B.GAS3ENABLE, B.GAS4ENABLE, B.GAS5ENABLE, B.GAS6ENABLE, PROCESS_ERR, MODEL "
                strSql &= " FROM BUMP B, LOG_HEAD H"
                ' Joins each bump row to its LOG_HEAD row through RELNO so that MODEL, column 13,
                ' is available for the gas 5 exception.
                strSql &= " WHERE B.SEQNO = " & seqno & " AND B.RELNO = H.SEQNO"

                drResult = objCon.SelectSql(strSql)

                nTotalSampleCount = 0
                nTotalFailCount = 0
                nProcessErr = 0
                Do While drResult.Read()
                    For i = 0 To 5
                        ' Columns 6 to 11 are the per-gas enable flags, so disabled gases are
                        ' ignored whatever their judge value is.
                        If drResult.GetValue(i + 6) = True Then
                            ' For the two listed models, gas 5 (i = 4) is skipped when both
                            ' GAS1JUDGE and GAS5JUDGE are nonzero, so it adds to neither count.
                            If i = 4 AndAlso (drResult.GetValue(13) = "GX-2012" Or drResult.GetValue(13) = "Gas Tracer") Then
                                If drResult.GetValue(0) <> 0 And drResult.GetValue(4) <> 0 Then   '고농도 2회 취소 시_2014.03.06
                                    Continue For
                                End If
                            End If

                            ' Judge value 1 counts as a failure and 2 as a success. Any other
                            ' value, such as 0, is ignored.
                            Select Case CInt(drResult.GetValue(i))
                                Case 1
                                    nTotalFailCount = nTotalFailCount + 1
                                Case 2
                                    nTotalSampleCount = nTotalSampleCount + 1
                            End Select
                        End If
                    Next

                    '--PROCESS_ERR
                    nProcessErr = drResult.GetValue(12)
                Loop

                If nProcessErr <> 0 Then
                    returnValue = nProcessErr
                ElseIf (nTotalSampleCount > 0) And (nTotalFailCount = 0) Then  '전체 성공
                    returnValue = 1
                ElseIf (nTotalSampleCount > 0) And (nTotalFailCount > 0) Then
                    returnValue = 2        '혼합
                Else
                    returnValue = 0
                End If


            End If

            Return returnValue

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If Not objCon Is Nothing Then
                objCon.Disconnect()
            End If
        End Try

    End Function


    ''' <summary>
    ''' A double-click on a row under a parent tree node selects the matching child node. A
    ''' double-click on a leaf node opens a snapshot or trend window, and only for the four history
    ''' types checked below.
    ''' </summary>
    Private Sub lvwHistory_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwHistory.DoubleClick

        Dim typeCode As Integer
        Dim strMsg As String
        Dim strDetector As String
        Dim currentHistoryType As TreeNode

        Dim snapform As frmSnap
        Dim strSnapOs As String
        Dim trendform As frmTrend

        Dim header As ColumnHeader
        Dim item As ListViewItem

        Dim strTrendOs As String

        Try

            currentHistoryType = tvwHistory.SelectedNode

            '부모가 있는경우(루트노드가 아닌 경우)
            If currentHistoryType.GetNodeCount(False) > 0 Then
                Dim varInx As Integer
                Dim varSearch As String

                varInx = 0

                '클릭된 노드의 하위 노드 중
                Do
                    '찾는 문구가 있는지 확인한다.
                    varSearch = currentHistoryType.Nodes(varInx).Text

                    '찾는 문구가 있다면 종료한다.
                    If varSearch = sender.selecteditems(0).text Then
                        Exit Do
                        '찾는 문구가 없다면 계속 확인한다.
                    End If

                    varInx = varInx + 1
                Loop

                currentHistoryType = currentHistoryType.Nodes(varInx)
                tvwHistory.SelectedNode = currentHistoryType
                currentHistoryType.Expand()
            Else

                ' With rdbType checked, the type name is the second-to-last path segment,
                ' otherwise the last. Example: for FullPath "A\B\C", InStrRev returns 4. The
                ' checked branch takes Substring(0, 3) = "A\B" and then Mid gives "B". The
                ' unchecked branch gives Substring(4) = "C", because the 1-based position of the
                ' last separator equals the 0-based index of the character after it.
                If rdbType.Checked = True Then
                    strDetector = currentHistoryType.FullPath.Substring(0, InStrRev(currentHistoryType.FullPath, "\") - 1)
                    strDetector = Mid(strDetector, InStrRev(strDetector, "\") + 1)
                Else
                    strDetector = currentHistoryType.FullPath.Substring(InStrRev(currentHistoryType.FullPath, "\"))
                End If


                ' If no message text matches, typeCode keeps its default 0 and the check below
                ' exits.
                Select Case strDetector
                    Case g_ClsAppMessage.GetMessage("String061")
                        typeCode = DATATYPE.RESULT
                    Case g_ClsAppMessage.GetMessage("String062")
                        typeCode = DATATYPE.BUMP
                    Case g_ClsAppMessage.GetMessage("String063")
                        typeCode = DATATYPE.CALFACTOR
                    Case g_ClsAppMessage.GetMessage("String064")
                        typeCode = DATATYPE.SAMPLE
                    Case g_ClsAppMessage.GetMessage("String065")
                        typeCode = DATATYPE.JUDGE
                    Case g_ClsAppMessage.GetMessage("String066")
                        typeCode = DATATYPE.INFRARES
                    Case g_ClsAppMessage.GetMessage("String080")
                        typeCode = DATATYPE.FINAL_JUDGE
                    Case g_ClsAppMessage.GetMessage("String070")
                        typeCode = DATATYPE.FINAL_RESULT
                End Select

                If typeCode <> DATATYPE.RESULT And typeCode <> DATATYPE.BUMP _
                    And typeCode <> DATATYPE.FINAL_RESULT And typeCode <> DATATYPE.FINAL_JUDGE Then
                    Exit Sub
                End If

                ' FINAL_JUDGE opens the snapshot as a bump log and FINAL_RESULT opens it as a
                ' calibration log.
                If typeCode = DATATYPE.FINAL_RESULT Or typeCode = DATATYPE.FINAL_JUDGE Then
                    snapform = New frmSnap

                    strSnapOs = ""
                    ' The window is made owned by the main form only when getOs returns True. In
                    ' both cases it is shown modeless.
                    If g_ClsOther.getOs(strSnapOs) Then
                        g_MainForm.AddOwnedForm(snapform)
                    End If

                    If typeCode = DATATYPE.FINAL_JUDGE Then
                        snapform.LogType = LOGS.BUMP
                    Else
                        snapform.LogType = LOGS.CALIBRATION
                    End If

                    ' Subitems 1, 4 and 5 are read as serial number, model and date in both the
                    ' snapshot and trend branches, so the list's column layout must keep those
                    ' positions.
                    snapform.LogID = sender.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text
                    snapform.LogSerialNo = sender.SelectedItems(0).SubItems(1).Text
                    snapform.LogSamID = sender.SelectedItems(0).SubItems(LVM_HISTORY_LOGNO_COL).Text
                    snapform.LogModel = sender.SelectedItems(0).SubItems(4).Text
                    snapform.LogSamDate = sender.SelectedItems(0).SubItems(5).Text

                    snapform.Show()

                Else
                    ' Refuses to open a trend when the header shows zero samples. Non-numeric text
                    ' makes CInt throw, which the Catch block reports.
                    If CInt(lhdHeader.txtSampleCount.Text) = 0 Then

                        strMsg = g_ClsAppMessage.GetMessage("Message035")

                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    Cursor.Current = Cursors.WaitCursor

                    trendform = New frmTrend

                    strTrendOs = ""
                    If g_ClsOther.getOs(strTrendOs) Then
                        g_MainForm.AddOwnedForm(trendform)
                    End If

                    trendform.LogID = sender.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text
                    trendform.LogSerialNo = sender.SelectedItems(0).SubItems(1).Text
                    trendform.LogSamID = sender.SelectedItems(0).SubItems(LVM_HISTORY_LOGNO_COL).Text
                    trendform.LogModel = sender.SelectedItems(0).SubItems(4).Text

                    If typeCode = DATATYPE.RESULT Then
                        trendform.LogType = LOGS.CALIBRATION
                    Else
                        trendform.LogType = LOGS.BUMP
                    End If

                    trendform.LogSamDate = sender.SelectedItems(0).SubItems(5).Text

                    ' The trend window's header is copied field by field from this form's header,
                    ' so it shows the same detector summary without querying it again.
                    trendform.lhdHeader.txtSerialNo.Text = lhdHeader.txtSerialNo.Text
                    trendform.lhdHeader.txtStationID.Text = lhdHeader.txtStationID.Text
                    trendform.lhdHeader.txtUserID.Text = lhdHeader.txtUserID.Text
                    trendform.lhdHeader.lblDateTime.Text = lhdHeader.lblDateTime.Text
                    trendform.lhdHeader.txtDateTime.Text = lhdHeader.txtDateTime.Text
                    trendform.lhdHeader.txtSampleCount.Text = lhdHeader.txtSampleCount.Text
                    trendform.lhdHeader.txtSampleInterval.Text = lhdHeader.txtSampleInterval.Text
                    trendform.lhdHeader.pnlHistoryDetailTrend.Visible = lhdHeader.pnlHistoryDetailTrend.Visible

                    ' Columns and items are cloned because a WinForms ListView column or item can
                    ' belong to only one ListView at a time.
                    For Each header In lhdHeader.lvwSensor.Columns
                        trendform.lhdHeader.lvwSensor.Columns.Add(header.Clone)
                    Next

                    For Each item In lhdHeader.lvwSensor.Items
                        trendform.lhdHeader.lvwSensor.Items.Add(item.Clone)
                    Next

                    ' Copies the menu captions so the trend window shows the same text as this
                    ' form.
                    trendform.MenuItem1.Text = MenuItem1.Text
                    trendform.MenuItem2.Text = MenuItem2.Text
                    trendform.MenuItem4.Text = MenuItem4.Text
                    trendform.MenuItem5.Text = MenuItem5.Text
                    trendform.MenuItem6.Text = MenuItem6.Text
                    trendform.MenuItem7.Text = MenuItem7.Text
                    trendform.MenuItem8.Text = MenuItem8.Text
                    trendform.MenuItem9.Text = MenuItem9.Text

                    trendform.Show()

                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            strMsg = g_ClsAppMessage.GetMessage("Message000")
            '에러 발생 창 보여줌
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Records the selected row on every change. For a leaf node it also refreshes the detail view
    ''' and, for two history types, clears the selection again.
    ''' </summary>
    Private Sub lvwHistory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwHistory.SelectedIndexChanged
        Dim strMsg As String
        Dim strDetector As String
        Dim currentHistoryType As TreeNode

        Dim AbsolutePath As String

        Try

            currentHistoryType = tvwHistory.SelectedNode

            '부모가 있는경우(루트노드가 아닌 경우)
            If currentHistoryType.GetNodeCount(False) > 0 Then
                '루트노드에서 첫번째 하위 노드가 사라지므로 변경 바로 아래 값을 선택
                If sender.SelectedItems.Count > 0 Then
                    m_lastSelectedIndex = lvwHistory.SelectedItems(0).Index
                    m_lastSelectedListItem = lvwHistory.SelectedItems(0)
                End If

            Else

                If sender.SelectedItems.Count > 0 Then
                    m_lastSelectedIndex = lvwHistory.SelectedItems(0).Index
                    m_lastSelectedListItem = lvwHistory.SelectedItems(0)

                    ' The detail view is refreshed before any deselection below, so it still shows
                    ' the clicked record.
                    RefreshHistoryDetail()

                    AbsolutePath = tvwHistory.SelectedNode.FullPath

                    If rdbType.Checked = True Then
                        strDetector = AbsolutePath.Substring(0, InStrRev(AbsolutePath, "\") - 1)
                        strDetector = Mid(strDetector, InStrRev(strDetector, "\") + 1)
                    Else
                        strDetector = AbsolutePath.Substring(InStrRev(AbsolutePath, "\"))
                    End If

                    'CALFACT NOT SELECTED
                    If strDetector = g_ClsAppMessage.GetMessage("String063") Or strDetector = g_ClsAppMessage.GetMessage("String064") Then
                        lvwHistory.SelectedItems(0).Selected = False
                    End If

                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            strMsg = g_ClsAppMessage.GetMessage("Message000")
            '에러 발생 창 보여줌
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
