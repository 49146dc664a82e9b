' Produces the delimited text behind the history print-out and draws it page by page, and also
' holds the settings-saving and tree-deletion handlers of the history form. MakeStream walks the
' selected history node up to its root to build a title line, then writes both list views' column
' titles and their rows, tagged _CAL or _TEST, into a rewound memory stream. The PrintPage handler
' expects that same layout from m_SRforPrint: a title line, two column-name lines, then
' tab-separated rows whose first field is _CAL or _TEST. It counts pages on its first call and
' keeps its place across calls through m_CountPage and the shared reader, while prtColumnName
' draws each per-type heading block. WriteCurrentValue upserts four form settings in one
' transaction, and the tree menu handlers gate and confirm deletion of a history node.
Option Strict Off
Option Explicit On 

Imports System.IO

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns a stream positioned at its start. It holds the node path line, the lvwPrint column
    ''' titles, the lvwPrintTest column titles, and then, as isCal and isTest request, one line per
    ''' list item made of a _CAL or _TEST marker, then sep, then each cell. The caller owns the
    ''' returned stream.
    ''' </summary>
    Private Function MakeStream(ByVal sep As String, ByVal SubTitle As String, ByVal isCal As Boolean, ByVal isTest As Boolean) As MemoryStream
        Dim tn As TreeNode = tvwHistory.SelectedNode
        Dim tvwseq As String
        Dim tvwsep As String
        tvwseq = ""
        tvwsep = ""
        ' Climbs from the selected node to the root, prepending each parent's text, so the path
        ' reads root first; Root > Day > File gives "Root   Day   File". With no selection the
        ' loop is skipped, tvwsep stays empty and the line is just SubTitle.
        Do Until tn Is Nothing
            tvwseq = tn.Text + tvwsep + tvwseq
            tn = tn.Parent
            tvwsep = "   "
        Loop
        tvwseq = tvwseq + tvwsep + SubTitle

        Dim ms As New System.IO.MemoryStream()
        Dim sw As New StreamWriter(ms)

        'write log file name /  CSV file name
        sw.Write(tvwseq)
        sw.Write(vbCrLf)

        Dim ch As ColumnHeader
        Dim itm As ListViewItem

        Dim i, start As Integer

        'write title #1
        SubTitle = ""
        ' SubTitle is reused as the pending separator: empty before the first title and sep after
        ' it, so no separator leads or trails the line.
        For Each ch In lvwPrint.Columns
            sw.Write(SubTitle)
            sw.Write(ch.Text)
            SubTitle = sep
        Next
        sw.Write(vbCrLf)

        'write title #2
        SubTitle = ""
        For Each ch In lvwPrintTest.Columns
            sw.Write(SubTitle)
            sw.Write(ch.Text)
            SubTitle = sep
        Next

        sw.Write(vbCrLf)


        ' Each calibration row starts with _CAL and a separator, so its cells sit one field to the
        ' right of the titles, matching the marker-first layout the print handler parses.
        If isCal Then
            For Each itm In lvwPrint.Items
                sw.Write("_CAL")
                SubTitle = sep
                For start = 0 To lvwPrint.Columns.Count - 1
                    sw.Write(SubTitle)
                    ' An item with fewer sub-items than lvwPrint has columns gets only the
                    ' separator for each missing cell, so the field count still equals the column
                    ' count.
                    If start >= itm.SubItems.Count Then
                        Debug.Print("why ???")
                    Else
                        sw.Write(itm.SubItems(start).Text)
                    End If
                    SubTitle = sep
                Next
                sw.Write(vbCrLf)
            Next

        End If

        ' SubTitle still holds sep from the title loop, so _TEST is also followed by a separator.
        ' Unlike the _CAL loop, this one needs every item to have at least as many sub-items as
        ' lvwPrintTest has columns, or the indexer throws.
        If isTest Then
            For Each itm In lvwPrintTest.Items

                sw.Write("_TEST")
                For i = 0 To lvwPrintTest.Columns.Count - 1
                    sw.Write(SubTitle)
                    sw.Write(itm.SubItems(i).Text)
                    SubTitle = sep
                Next
                sw.Write(vbCrLf)
            Next
        End If

        ' Flush moves the buffered text into ms, and the seek rewinds it so reading starts at the
        ' first line. The writer is not closed, because closing a StreamWriter also closes the
        ' stream it wraps.
        sw.Flush()
        ms.Seek(0, SeekOrigin.Begin)

        Return ms

    End Function

    ''' <summary>
    ''' Runs once per printed page and relies on form fields that persist between calls: m_CountPage
    ''' (1 on the first page), m_SRforPrint left where the previous page stopped, and the header
    ''' strings captured on page 1.
    ''' </summary>
    Private Sub pdcCalTest_Print(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim m_fntTitle As Font = New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            Dim m_fntDateTime As Font = New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim m_Brush As SolidBrush = New SolidBrush(Color.Black)
            Dim m_Pen As Pen = New Pen(Color.Black, 1)
            Dim m_PenBold As Pen = New Pen(Color.Black, 2)
            Dim svfAlignNear As New StringFormat()
            svfAlignNear.Alignment = StringAlignment.Near
            Dim svfAlignFar As New StringFormat()
            svfAlignFar.Alignment = StringAlignment.Far
            Dim svfAlignCenter As New StringFormat()
            svfAlignCenter.Alignment = StringAlignment.Center
            Dim chrTab As String = Chr(9)
            Dim lnh As Integer
            ' The row pitch is the font height plus 2 units; a 15.3 height gives 17 after the
            ' implicit Integer conversion.
            lnh = m_fntCalTest.GetHeight(e.Graphics) + 2
            Dim nLines As Integer
            nLines = e.MarginBounds.Height / lnh
            ' Rounds the row count down to 6 plus a multiple of 3, because the page header and
            ' each column-name block take 3 rows apiece; 50 rows become Fix(44/3)*3+6 = 48.
            nLines = Fix((nLines - 6) / 3) * 3 + 6
            Dim SOneLine As String = ""
            Dim nRecO As Integer = 0
            Dim nLeftRec As Short = 0
            Dim nPageLine As Integer
            Dim sCurrTypStr As String = ""
            Dim chrType As String = ""
            Dim sHeadLine As String

            ' First page only: a counting pass over the whole stream yields m_TotalPage, then a
            ' rewind reads the header for real.
            If m_CountPage = 1 Then
                'Read Type Name
                sHeadLine = m_SRforPrint.ReadLine
                ' Skips the title line and the two column-name lines, so only data rows are
                ' counted.
                sHeadLine = m_SRforPrint.ReadLine
                sHeadLine = m_SRforPrint.ReadLine
                m_TotalPage = 1
                Dim i As Integer

                Dim LineCount As Integer = 0
                LineCount = 0
                ' LineCount starts at 3 for the page header rows.
                LineCount = LineCount + 3
                nPageLine = LineCount

                Do
                    'Read one line Data
                    sHeadLine = m_SRforPrint.ReadLine

                    If sHeadLine Is Nothing Then
                        Exit Do
                    End If

                    If InStr(sHeadLine, chrTab) > 0 Then
                        Dim sLineTyp As String = Microsoft.VisualBasic.Left(sHeadLine, InStr(sHeadLine, chrTab) - 1)
                        ' Whenever the row type changes, 3 rows are reserved for the heading block
                        ' that the drawing loop prints for that type.
                        If sLineTyp = "_CAL" Or sLineTyp = "_TEST" Then
                            If Not sLineTyp = sCurrTypStr Then
                                LineCount = LineCount + 3
                                sCurrTypStr = sLineTyp
                                nPageLine = nPageLine + 3
                            End If
                        End If
                    End If

                    i = i + 1
                    nPageLine = nPageLine + 1
                    ' On overflow, 6 extra rows are charged (the header plus a repeated heading
                    ' block, since chrType restarts on each page). The next page resumes at row 7:
                    ' those 6 rows plus this line.
                    If nPageLine > nLines Then
                        'one page
                        LineCount = LineCount + 3
                        LineCount = LineCount + 3
                        nPageLine = 7
                        m_TotalPage = m_TotalPage + 1
                    End If

                Loop
                ' Ceiling of (data rows + overhead rows) / rows per page, computed as -Int(-x).
                ' With 100 rows, 9 overhead and 48 per page, 109/48 = 2.27 gives 3 pages. This
                ' replaces the running count from the loop.
                m_TotalPage = -Int(-((i + LineCount) / nLines))

                ' Rewinds so the title line becomes the header reused on every page. The date is
                ' taken once here, so all pages show the same time.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)
                '---------------------------------------------------------------
                '   print Header
                '---------------------------------------------------------------
                m_HeaderTitle = m_SRforPrint.ReadLine
                m_HeaderDateTime = Format(Now, "G")

            End If

            Dim lnPos As Integer
            ' Rows are indexed from the top margin: row 0 holds the title and date, row 1 the
            ' "page / total" counter, and the body starts at row 3.
            lnPos = e.MarginBounds.Top + (nRecO * lnh)
            e.Graphics.DrawString(m_HeaderTitle, m_fntTitle, m_Brush, CType(e.MarginBounds.Left, Single), CType(lnPos, Single), svfAlignNear)
            e.Graphics.DrawString(m_HeaderDateTime, m_fntDateTime, m_Brush, CType(e.MarginBounds.Right, Single), CType(lnPos, Single), svfAlignFar)
            nRecO = nRecO + 1
            lnPos = e.MarginBounds.Top + (nRecO * lnh)
            e.Graphics.DrawString(CStr(m_CountPage) + " / " + CStr(m_TotalPage), m_fntDateTime, m_Brush, CType(e.MarginBounds.Right, Single), CType(lnPos, Single), svfAlignFar)
            nRecO = nRecO + 2
            ' The two column-name lines follow the title. Later pages continue from the reader
            ' position left by the previous page, so the names are read only here.
            If m_CountPage = 1 Then
                m_LogColName = m_SRforPrint.ReadLine
                m_LogColNameTest = m_SRforPrint.ReadLine
            End If

            ' Draws rows until the page row limit. An empty line, or end of stream (ReadLine's
            ' Nothing compares equal to ""), ends the page early.
            While nRecO < nLines
                SOneLine = m_SRforPrint.ReadLine
                If SOneLine = "" Then Exit While
                Dim nIdxColWid As Integer = 1
                Dim WordWidth As Integer = 0

                Do
                    Dim sCellData As String
                    ' Splits off one tab-delimited field at a time; the last field has no trailing
                    ' tab, and the loop ends once the remainder is empty.
                    If InStr(SOneLine, chrTab) > 0 Then
                        sCellData = Microsoft.VisualBasic.Left(SOneLine, InStr(SOneLine, chrTab) - 1)
                        SOneLine = Mid(SOneLine, InStr(SOneLine, chrTab) + 1)
                    ElseIf SOneLine = "" Then
                        Exit Do
                    Else
                        sCellData = SOneLine
                        SOneLine = ""
                    End If

                    ' A marker draws a heading only when its type differs from the previous row on
                    ' this page. chrType is local, so every page begins with a heading for its
                    ' first row's type, and prtColumnName advances nRecO by 3.
                    If sCellData = "_CAL" Or sCellData = "_TEST" Then
                        If Not sCellData = chrType Then
                            chrType = sCellData
                            If chrType = "_CAL" Then
                                sCellData = g_ClsAppMessage.GetMessage("String512")
                                prtColumnName(m_LogColName, nRecO, sCellData, nLeftRec, e, chrTab)
                            Else
                                sCellData = g_ClsAppMessage.GetMessage("String511")
                                prtColumnName(m_LogColNameTest, nRecO, sCellData, nLeftRec, e, chrTab)
                            End If
                        End If
                    Else
                        ' Data fields are laid out left to right: field n after the marker uses
                        ' m_PrintAttr(n-1) for width and alignment, and the x offset accumulates
                        ' those widths. nLeftRec stays 0 here.
                        lnPos = e.MarginBounds.Top + (nRecO * lnh)
                        e.Graphics.DrawString(sCellData, m_fntCalTest, m_Brush, New RectangleF(e.MarginBounds.Left + WordWidth, lnPos, m_PrintAttr(nIdxColWid - 1).Width + nLeftRec, m_fntCalTest.GetHeight(e.Graphics)), m_PrintAttr(nIdxColWid - 1).StrFormat)
                        WordWidth = WordWidth + (m_PrintAttr(nIdxColWid - 1).Width + nLeftRec)
                        nIdxColWid = nIdxColWid + 1
                    End If
                Loop
                nRecO = nRecO + 1
            End While

            m_fntTitle.Dispose()
            m_fntDateTime.Dispose()
            m_Brush.Dispose()
            m_Pen.Dispose()
            m_PenBold.Dispose()
            svfAlignNear.Dispose()
            svfAlignFar.Dispose()
            svfAlignCenter.Dispose()

            ' Peek returns -1 only when no characters remain, so another page is requested while
            ' any text is left.
            m_CountPage = m_CountPage + 1
            If m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

        Catch ex As Exception
            ' Any error is logged and shown. HasMorePages keeps its default of False, so printing
            ' stops.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    '---------------------------------------------------------------
    '   Print Column Name
    '---------------------------------------------------------------
    Private Sub prtColumnName(ByVal line As String, ByRef cnt_r As Integer, ByVal TyepStr As String, ByVal ofs As Short, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal sep As String)
        ' Draws a 3-row heading block: the TyepStr label on the row after cnt_r, the sep-delimited
        ' column names one font height below it, and a rule under them. cnt_r is ByRef and comes
        ' back 3 higher, so the caller continues below the rule.
        Dim m_fntTitle As Font = m_fntCalTest
        Dim m_Brush As SolidBrush = New SolidBrush(Color.Black)
        Dim m_Pen As Pen = New Pen(Color.Black, 1)
        Dim m_fntLine As Font = New Font(SystemInformation.MenuFont.Name, 3.75, FontStyle.Regular)
        Dim lnh As Integer
        lnh = m_fntTitle.GetHeight(e.Graphics) + 2
        Dim svfAlignNear As New StringFormat()
        svfAlignNear.Alignment = StringAlignment.Near
        Dim svfAlignFar As New StringFormat()
        svfAlignFar.Alignment = StringAlignment.Far
        Dim svfAlignCenter As New StringFormat()
        svfAlignCenter.Alignment = StringAlignment.Center
        cnt_r = cnt_r + 1
        Dim lnPos As Integer
        ' The label row uses the lnh pitch (height + 2), while the names and the rule are offset
        ' by plain font heights, so they sit slightly tighter than body rows.
        lnPos = e.MarginBounds.Top + (cnt_r * lnh)
        e.Graphics.DrawString(TyepStr, m_fntCalTest, m_Brush, CType(e.MarginBounds.Left, Single), CType(lnPos, Single), svfAlignNear)
        Dim WordHeight As Single = 0
        Dim nIdxColWid As Integer = 1
        Dim WordWidth As Integer = 0

        Do
            Dim sCellData As String
            ' Mid skips exactly one character past the separator, so sep must be a single
            ' character, such as the tab the print handler passes.
            If InStr(line, sep) > 0 Then
                sCellData = Microsoft.VisualBasic.Left(line, InStr(line, sep) - 1)
                line = Mid(line, InStr(line, sep) + 1)
            ElseIf line = "" Then
                Exit Do
            Else
                sCellData = line
                line = ""
            End If

            ' Each name uses the same m_PrintAttr width and alignment as the data cells below it,
            ' so headings and values line up column by column; ofs widens every column equally.
            e.Graphics.DrawString(sCellData, m_fntCalTest, m_Brush, New RectangleF(e.MarginBounds.Left + WordWidth, lnPos + m_fntCalTest.GetHeight(e.Graphics) + WordHeight, m_PrintAttr(nIdxColWid - 1).Width + ofs, m_fntCalTest.GetHeight(e.Graphics)), m_PrintAttr(nIdxColWid - 1).StrFormat)

            WordWidth = WordWidth + (m_PrintAttr(nIdxColWid - 1).Width + ofs)
            nIdxColWid = nIdxColWid + 1
        Loop
        cnt_r = cnt_r + 2
        lnPos = lnPos + (m_fntCalTest.GetHeight(e.Graphics) * 2)
        ' The rule lies two font heights below the label row, under the column names.
        e.Graphics.DrawLine(m_Pen, e.MarginBounds.Left, lnPos, e.MarginBounds.Right, lnPos)

        ' m_fntTitle is the shared m_fntCalTest and stays alive.
        m_Brush.Dispose()
        m_Pen.Dispose()
        m_fntLine.Dispose()
        svfAlignNear.Dispose()
        svfAlignFar.Dispose()
        svfAlignCenter.Dispose()

    End Sub

    ''' <summary>
    ''' Saves four frmLog settings into M_RIGHTUSE inside one transaction. Each is an upsert: UPDATE
    ''' the row keyed by OBJECT, and INSERT it when the update reports 0. A failure in any statement
    ''' is logged and rolls back all four. The connection is closed in every case, but a failure
    ''' while opening it or starting the transaction propagates to the caller.
    ''' </summary>
    Private Sub WriteCurrentValue()

        Cursor.Current = Cursors.WaitCursor
        Dim ret As Short
        Dim sqlStr As String
        Dim oleDB As DockingE2.General.OleDbCon = Nothing
        Try
            oleDB = New General.OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10)
            oleDB.BeginTrans()
            Try
                ' ------------------------------------------
                '   M_RIGHTUSE
                ' ------------------------------------------
                sqlStr = "UPDATE M_RIGHTUSE"
                sqlStr = sqlStr & " SET"
                ' CInt turns the setting into a number before Val2SqlStr formats it for the SQL
                ' text. The INSERT below uses the same expression, so both paths store identical
                ' data.
                sqlStr = sqlStr & " ADMIN = " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_chkSerialNo))
                sqlStr = sqlStr & " WHERE OBJECT = 'frmLog_chkSerialNo'"
                ret = oleDB.ExecuteSql(sqlStr)
                If ret = 0 Then
                    sqlStr = "INSERT INTO M_RIGHTUSE"
                    sqlStr = sqlStr & " ([OBJECT], ADMIN)"
                    sqlStr = sqlStr & " VALUES"
                    sqlStr = sqlStr & " ('frmLog_chkSerialNo', " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_chkSerialNo)) & ")"
                    oleDB.ExecuteSql(sqlStr)
                End If

                sqlStr = "UPDATE M_RIGHTUSE"
                sqlStr = sqlStr & " SET"
                sqlStr = sqlStr & " ADMIN = " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_chkStationID))
                sqlStr = sqlStr & " WHERE OBJECT = 'frmLog_chkStationID'"
                ret = oleDB.ExecuteSql(sqlStr)
                If ret = 0 Then
                    sqlStr = "INSERT INTO M_RIGHTUSE"
                    sqlStr = sqlStr & " ([OBJECT], ADMIN)"
                    sqlStr = sqlStr & " VALUES"
                    sqlStr = sqlStr & " ('frmLog_chkStationID', " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_chkStationID)) & ")"
                    oleDB.ExecuteSql(sqlStr)
                End If

                sqlStr = "UPDATE M_RIGHTUSE"
                sqlStr = sqlStr & " SET"
                sqlStr = sqlStr & " ADMIN = " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_chkUserID))
                sqlStr = sqlStr & " WHERE OBJECT = 'frmLog_chkUserID'"
                ret = oleDB.ExecuteSql(sqlStr)
                If ret = 0 Then
                    sqlStr = "INSERT INTO M_RIGHTUSE"
                    sqlStr = sqlStr & " ([OBJECT], ADMIN)"
                    sqlStr = sqlStr & " VALUES"
                    sqlStr = sqlStr & " ('frmLog_chkUserID', " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_chkUserID)) & ")"
                    oleDB.ExecuteSql(sqlStr)
                End If

                sqlStr = "UPDATE M_RIGHTUSE"
                sqlStr = sqlStr & " SET"
                sqlStr = sqlStr & " ADMIN = " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_rdbType))
                sqlStr = sqlStr & " WHERE OBJECT = 'frmLog_rdbType'"
                ret = oleDB.ExecuteSql(sqlStr)
                If ret = 0 Then
                    sqlStr = "INSERT INTO M_RIGHTUSE"
                    sqlStr = sqlStr & " ([OBJECT], ADMIN)"
                    sqlStr = sqlStr & " VALUES"
                    sqlStr = sqlStr & " ('frmLog_rdbType', " & oleDB.Val2SqlStr(CInt(g_Setting.frmLog_rdbType)) & ")"
                    oleDB.ExecuteSql(sqlStr)
                End If

                ' Committing only after all four upserts keeps the stored settings all-or-nothing.
                oleDB.CommitTrans()
            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                oleDB.RollbackTrans()
            End Try

        Finally
            If Not oleDB Is Nothing Then
                oleDB.Disconnect()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Enables the delete item only when every check passes: the clicked node is the selected one,
    ''' the main form is in STANDBY or POLLING_STOPPED, no device is downloading, and neither the
    ''' node nor its parent is a message entry. A root node passes the parent check.
    ''' </summary>
    Private Sub mnuTree_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTree.Popup

        ' This is a reference comparison: the menu can open over a node other than the selection,
        ' while deletion acts on the selection.
        If Not m_lastSelectedTree Is m_lastClickTreeNode Then
            mniDeleteTree.Enabled = False
            Return
        End If

        If (Not g_MainForm.Status = frmMain.EnumStatus.STANDBY) And (Not g_MainForm.Status = frmMain.EnumStatus.POLLING_STOPPED) Then
            mniDeleteTree.Enabled = False
            Return
        End If

        If g_MainForm.checkStatus(BaseDevice.EnumStatus.Download) = True Then
            mniDeleteTree.Enabled = False
            Return
        End If

        If tvwHistory.SelectedNode Is Nothing Then
            mniDeleteTree.Enabled = False
            Return
        End If

        If tvwHistory.SelectedNode.ImageIndex = enumTreeIndex.Message Then
            mniDeleteTree.Enabled = False
            Return
        End If

        Dim tn As TreeNode = tvwHistory.SelectedNode.Parent
        If tn Is Nothing Then
            mniDeleteTree.Enabled = True
        Else
            If tn.ImageIndex = enumTreeIndex.Message Then
                mniDeleteTree.Enabled = False
            Else
                mniDeleteTree.Enabled = True
            End If
        End If

        ' An Empty-image node whose only child carries the String066 text stands for a blank log.
        ' It cannot be deleted, which overrides the enable set above.
        If (tvwHistory.SelectedNode.ImageIndex = enumTreeIndex.Empty And _
            tvwHistory.SelectedNode.Nodes.Count = 1) Then
            'LogFile is on Blank
            If tvwHistory.SelectedNode.Nodes.Item(0).Text = g_ClsAppMessage.GetMessage("String066") Then
                mniDeleteTree.Enabled = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' Polling is stopped first. Once stopped, it is restarted by the Finally on every exit path,
    ''' including the early Exit Sub calls and a cancelled confirmation. If stopping fails, the
    ''' handler returns before the Try, so PollingEnable(True) is not called.
    ''' </summary>
    Private Sub mniDeleteTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDeleteTree.Click
        If g_MainForm.PollingEnable(False) <> 0 Then Exit Sub
        Try
            Dim msg As String
            Dim tn As TreeNode
            Dim dlgResult As System.Windows.Forms.DialogResult

            ' Repeats the selection checks of mnuTree_Popup, so this handler does not delete a
            ' message node or a child of one.
            If tvwHistory.SelectedNode Is Nothing Then Exit Sub
            'Orange is Message Info
            If tvwHistory.SelectedNode.ImageIndex = enumTreeIndex.Message Then Exit Sub

            tn = tvwHistory.SelectedNode.Parent
            If Not tn Is Nothing Then
                'Orange is Message Info
                If tn.ImageIndex = enumTreeIndex.Message Then Exit Sub
            End If

            Try
                Dim oPasswordDlg As New frmPassword
                ' The password dialog returns Cancel to abort and Yes for an administrator; any
                ' other result counts as a non-administrator.
                dlgResult = oPasswordDlg.ShowDialog()
                If dlgResult = Windows.Forms.DialogResult.Cancel Then
                    oPasswordDlg.Dispose()
                    Exit Sub
                End If
                Dim isAdmin As Boolean
                If dlgResult = Windows.Forms.DialogResult.Yes Then
                    isAdmin = True
                Else
                    isAdmin = False
                End If
                oPasswordDlg.Dispose()

                msg = g_ClsAppMessage.GetMessage("Message014")
                ' A second confirmation; Cancel returns, still passing through the outer Finally.
                If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

                ' deleteHistoryTree runs while polling is stopped. Its exceptions are logged and
                ' shown like those of the dialogs above.
                deleteHistoryTree()

            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                msg = g_ClsAppMessage.GetMessage("Message000")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


        Finally
            g_MainForm.PollingEnable(True)
        End Try


    End Sub

End Class
