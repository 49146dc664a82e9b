' Builds a device-list report from the rows of lvwDevice and sends it to a landscape printout, a
' CSV file or the clipboard. All three outputs are built by MakeDeviceListStream as one in-memory
' text stream: the first line is a title, the second holds the column headers, and each remaining
' line is one device row. For printing, btnPrint_Click resets m_CountPage and stores the reader in
' m_SRforPrint. pdcDeviceList_Print then consumes that reader page by page, using the column
' layout in m_PrintAttr that the stream builder filled. Other members query the database for a
' serial number's oldest per-channel calibration or bump date, and marshal port-signal,
' status-label and config-button updates onto the UI thread.
Option Strict Off
Option Explicit On 
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports DockingE2.General
Imports System.IO
Imports System.Drawing.Printing
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region " Windows 窗体设计器生成的代码 "

#End Region


    ''' <summary>
    ''' Returns, without its time part, the oldest of the per-channel latest calibration dates
    ''' recorded at the serial number's most recent load. For example, if channel 1 was last
    ''' calibrated a month before channel 2, channel 1's date is returned. When no channel has a
    ''' date, the fixed fallback date is returned.
    ''' </summary>
    Private Function LeastCalDate(ByVal serialno As String) As Date
        Dim odbc As OleDbCon = Nothing
        Dim dtr As OleDbDataReader
        Dim iSetpID As Integer
        Dim iCalLimitsGas As Integer
        Dim LoadDateLeast As Date
        Dim strModel As String = ""
        Dim strSQL As String
        Dim obj As Object
        ' The Finally block disconnects the connection even when a query throws; the exception
        ' itself still reaches the caller.
        Try
            'Connect to DB
            odbc = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)

            '取得最後上線的開關設記編號
            strSQL = ""
            strSQL += " SELECT "
            strSQL += " MAX(LOAD_DATE),MODEL,ID"
            strSQL += " FROM IDS "
            ' Grouping by MODEL and ID gives one row per load record, sorted oldest load first.
            strSQL += " WHERE SERIALNO = " & odbc.Val2SqlStr(serialno) & " GROUP BY MODEL,ID ORDER BY MAX(LOAD_DATE)"

            dtr = odbc.SelectSql(strSQL)

            ' Each Read overwrites the variables, so the last row, which is the newest load, wins.
            ' With no rows, strModel stays "" and every later subquery filters on a serial with no
            ' IDS rows, so the fallback date results.
            Do While (dtr.Read = True)
                LoadDateLeast = CType(dtr.GetValue(0), Date)
                strModel = dtr.GetValue(1)
                iSetpID = dtr.GetValue(2)
            Loop

            '取得校正氣體為多少時才會自動校正設定值
            iCalLimitsGas = 1
            ' Only GX-2012 reads its reminder setting; every other model keeps 1, so its ASA-10
            ' channels are never filtered out.
            If strModel = "GX-2012" Then
                strSQL = ""
                strSQL += " SELECT "
                strSQL += " CAL_REMINDER_GAS"
                strSQL += " FROM SETUP2012 "
                strSQL += " WHERE ID = " & iSetpID

                obj = odbc.SelectSqlScalar(strSQL)

                ' A stored value of 0 makes the channel query below exclude ASA-10 temperature and
                ' humidity sensors.
                iCalLimitsGas = CType(obj, Integer)

            End If


            strSQL = "SELECT MIN(CAL_DATE)"
            strSQL += " FROM ("
            ' Builds seven SELECTs, one per channel slot 1 to 7, joined by UNION. The IIf closes
            ' the derived table after slot 7. A slot whose CHANNEL_MAPn is 0 is skipped, and the
            ' outer MIN picks the oldest of the per-slot maxima.
            For iSensorType As Integer = 1 To 7
                strSQL += " SELECT "
                strSQL += " MAX(p.CAL_DATE" & iSensorType & ") as CAL_DATE"
                strSQL += " FROM PORT p, IDS i "
                strSQL += " WHERE i.SERIALNO = " & odbc.Val2SqlStr(serialno)
                strSQL += "  AND i.ID = p.ID "
                ' Matches the exact load record by comparing text to the second. The SQL pattern
                ' uses nn for minutes and the .NET pattern uses mm, so both sides produce the same
                ' layout.
                strSQL += "  AND FORMAT(i.LOAD_DATE,'yyyy/mm/dd hh:nn:ss') = '" & Format(LoadDateLeast, "yyyy/MM/dd HH:mm:ss") & "'"
                strSQL += "  AND p.CHANNEL_MAP" & iSensorType & " <> 0 "
                ' because ASA-10 can't calibrate , so no cal_date
                If iCalLimitsGas = 0 Then
                    strSQL += "  AND p.SENSOR_TYPE" & iSensorType & " <> " & EnumSensorName.ASA10Temp
                    strSQL += "  AND p.SENSOR_TYPE" & iSensorType & " <> " & EnumSensorName.ASA10Humi

                End If

                strSQL += IIf(iSensorType < 7, " UNION ", ")")
            Next

            obj = odbc.SelectSqlScalar(strSQL)
            ' MAX over no rows yields NULL, and MIN over only NULLs stays NULL, so DBNull means no
            ' qualifying channel has a date.
            If obj Is DBNull.Value = False Then
                LeastCalDate = CType(obj, Date)
                Return LeastCalDate.Date
            End If

            '年份越大時間越新，找不到時傳回1900/01/01
            Return #1/1/1900#


        Finally
            If odbc Is Nothing = False Then
                odbc.Disconnect()
                odbc = Nothing
            End If
        End Try


    End Function

    ''' <summary>
    ''' Mirrors LeastCalDate step for step, but uses BUMP_DATEn and BUMP_REMINDER_GAS. A change to
    ''' the load lookup or the date matching in one method has to be repeated in the other for the
    ''' two to agree.
    ''' </summary>
    Private Function LeastBumpDate(ByVal serialno As String) As Date
        Dim odbc As OleDbCon = Nothing
        Dim dtr As OleDbDataReader
        Dim iSetpID As Integer
        Dim iBumpLimitsGas As Integer
        Dim LoadDateLeast As Date
        Dim strModel As String = ""
        Dim strSQL As String
        Dim obj As Object
        Try
            'Connect to DB
            odbc = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)

            '取得最後上線的開關設記編號
            strSQL = ""
            strSQL += " SELECT "
            strSQL += " MAX(LOAD_DATE),MODEL,ID"
            strSQL += " FROM IDS "
            strSQL += " WHERE SERIALNO = " & odbc.Val2SqlStr(serialno) & " GROUP BY MODEL,ID ORDER BY MAX(LOAD_DATE)"

            dtr = odbc.SelectSql(strSQL)

            ' The newest load ends up in the variables because rows arrive oldest first.
            Do While (dtr.Read = True)
                LoadDateLeast = CType(dtr.GetValue(0), Date)
                strModel = dtr.GetValue(1)
                iSetpID = dtr.GetValue(2)
            Loop

            '取得測試氣體為多少時才會自動測試設定值
            iBumpLimitsGas = 1
            ' As in LeastCalDate, only GX-2012 can set the limit to 0 and so drop ASA-10 channels.
            If strModel = "GX-2012" Then
                strSQL = ""
                strSQL += " SELECT "
                strSQL += " BUMP_REMINDER_GAS"
                strSQL += " FROM SETUP2012 "
                strSQL += " WHERE ID = " & iSetpID

                obj = odbc.SelectSqlScalar(strSQL)

                iBumpLimitsGas = CType(obj, Integer)

            End If


            strSQL = "SELECT MIN(BUMP_DATE)"
            strSQL += " FROM ("
            ' One MAX(BUMP_DATEn) per slot, combined by UNION; the last iteration closes the
            ' parenthesis.
            For iSensorType As Integer = 1 To 7
                strSQL += " SELECT "
                strSQL += " MAX(p.BUMP_DATE" & iSensorType & ") as BUMP_DATE"
                strSQL += " FROM PORT p, IDS i "
                strSQL += " WHERE i.SERIALNO = " & odbc.Val2SqlStr(serialno)
                strSQL += "  AND i.ID = p.ID "
                strSQL += "  AND FORMAT(i.LOAD_DATE,'yyyy/mm/dd hh:nn:ss') = '" & Format(LoadDateLeast, "yyyy/MM/dd HH:mm:ss") & "'"
                strSQL += "  AND p.CHANNEL_MAP" & iSensorType & " <> 0 "
                ' because ASA-10 can't calibrate , so no cal_date
                If iBumpLimitsGas = 0 Then
                    strSQL += "  AND p.SENSOR_TYPE" & iSensorType & " <> " & EnumSensorName.ASA10Temp
                    strSQL += "  AND p.SENSOR_TYPE" & iSensorType & " <> " & EnumSensorName.ASA10Humi

                End If

                strSQL += IIf(iSensorType < 7, " UNION ", ")")
            Next

            obj = odbc.SelectSqlScalar(strSQL)
            ' DBNull here means no mapped channel at that load has a bump date.
            If obj Is DBNull.Value = False Then
                LeastBumpDate = CType(obj, Date)
                Return LeastBumpDate.Date
            End If

            '年份越大時間越新，找不到時傳回1900/01/01
            Return #1/1/1900#

        Finally
            If odbc Is Nothing = False Then
                odbc.Disconnect()
                odbc = Nothing
            End If
        End Try


    End Function


    ''' <summary>
    ''' Asks for confirmation, then prints the device list through PrintDocument. The PrintDocument
    ''' raises pdcDeviceList_Print once per page.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Dim msg As String
        Dim prtmain As PrintDocument
        Dim prtDefault As String
        Dim stm As System.IO.MemoryStream
        Try

            msg = g_ClsAppMessage.GetMessage("Message037")
            If MessageBox.Show(msg, Application.ProductName, _
                                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If

            ' If the configured printer is missing, prtDefault is "" and the PrintDocument keeps
            ' its default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                prtDefault = g_Setting.Printer
            Else
                prtDefault = ""
            End If


            ' The separator must be vbTab, because pdcDeviceList_Print splits fields only on tabs.
            ' This call also fills m_PrintAttr, which the page handler needs.
            stm = MakeDeviceListStream(vbTab)
            m_SRforPrint = New System.IO.StreamReader(stm)

            prtmain = New PrintDocument

            If prtDefault <> "" Then prtmain.PrinterSettings.PrinterName = prtDefault
            ' PrintDocument margins are in hundredths of an inch.
            prtmain.DefaultPageSettings.Margins.Left = 10
            prtmain.DefaultPageSettings.Margins.Right = 40
            prtmain.DefaultPageSettings.Margins.Top = 40
            prtmain.DefaultPageSettings.Margins.Bottom = 80
            prtmain.DefaultPageSettings.Landscape = True

            ' Setting the counter to 1 makes the first PrintPage call count the pages and read the
            ' title and header lines.
            m_CountPage = 1 '印表機使用的計頁器重設
            prtmain.DocumentName = Application.ProductName
            AddHandler prtmain.PrintPage, AddressOf pdcDeviceList_Print
            Try
                ' A Win32Exception from the print system is swallowed without a message; any other
                ' exception reaches the outer Catch and is logged.
                prtmain.Print()
            Catch ex As System.ComponentModel.Win32Exception
            End Try

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the device list to a user-chosen file, using separater between fields.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim strMsg As String
        Try
            Dim dlg As SaveFileDialog = New SaveFileDialog()

            dlg.FileName = "Sample.csv"
            dlg.OverwritePrompt = True
            dlg.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
            If dlg.ShowDialog() = DialogResult.Cancel Then Exit Sub
            ' The stream is read back into a string here, so the file receives exactly the text
            ' that was built.
            Dim stream As System.IO.MemoryStream = MakeDeviceListStream(separater)
            Dim str As System.IO.StreamReader = New System.IO.StreamReader(stream)
            Dim strContent As String = str.ReadToEnd
            str.Close()


            ' FileMode.Create truncates an existing file. Encoding.Default makes the bytes depend
            ' on the machine's default encoding.
            Dim file As FileStream = New FileStream(dlg.FileName, FileMode.Create)
            Dim writer As StreamWriter = New StreamWriter(file, Encoding.Default)
            writer.Write(strContent)
            writer.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the list as tab-separated text, so it pastes into spreadsheet columns. Passing True
    ''' keeps the data on the clipboard after the program exits.
    ''' </summary>
    Private Sub btnClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipBoard.Click
        Dim strMsg As String
        Try
            Dim stream As System.IO.MemoryStream = MakeDeviceListStream(vbTab)
            Dim str As System.IO.StreamReader = New System.IO.StreamReader(stream)
            Dim strContent As String = str.ReadToEnd
            str.Close()
            Clipboard.SetDataObject(strContent, True)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Returns a rewound stream with the title line, the header line and one line per listed
    ''' device, with fields joined by sep. As a side effect it sets m_PrintAttr, even when the
    ''' caller is saving or copying.
    ''' </summary>
    Private Function MakeDeviceListStream(ByVal sep As String) As MemoryStream
        Dim format0 As New System.Drawing.StringFormat()
        format0.Alignment = Drawing.StringAlignment.Near
        Dim format1 As New System.Drawing.StringFormat()
        format1.Alignment = Drawing.StringAlignment.Far

        Dim sw As StreamWriter
        Dim stm As MemoryStream
        Dim OldValue As Boolean
        Dim strMsg As String

        '暫時設定不顯示已連結的設備
        OldValue = chkConnectedDevice.Checked
        ' The connected-device filter is switched off while the list is read. It is restored at
        ' the end only if it was on; if it was off, it stays off.
        chkConnectedDevice.Checked = False


        stm = New MemoryStream
        sw = New StreamWriter(stm)

        strMsg = g_ClsAppMessage.GetMessage("String191")

        sw.Write(strMsg)
        sw.Write(vbNewLine)

        ' ReDim with bound 7 gives eight entries, one per output column, in the same order the
        ' fields are written. The print handler indexes this array by field position.
        ReDim m_PrintAttr(7)


        With lvwDevice.Columns
            sw.Write(.Item(.IndexOf(chdSerialNo)).Text)
            sw.Write(sep)
            sw.Write(.Item(.IndexOf(chdModel)).Text)
            sw.Write(sep)
            sw.Write(.Item(.IndexOf(chdStationID)).Text)
            sw.Write(sep)
            sw.Write(.Item(.IndexOf(chdUserID)).Text)
            sw.Write(sep)
            sw.Write(.Item(.IndexOf(chdNextTestDate)).Text)
            sw.Write(sep)
            sw.Write(.Item(.IndexOf(chdNextCalDate)).Text)
            sw.Write(sep)
            sw.Write(.Item(.IndexOf(chdCalInterval)).Text)
            sw.Write(sep)
            sw.Write(.Item(.IndexOf(chdSamInterval)).Text)
            sw.Write(vbNewLine)
            Dim CharWidth As Single
            ' Print widths are 90 percent of the on-screen column widths; a 100-pixel column
            ' becomes 90.
            CharWidth = 0.9
            m_PrintAttr(0).Width = .Item(.IndexOf(chdSerialNo)).Width * CharWidth
            m_PrintAttr(1).Width = .Item(.IndexOf(chdModel)).Width * CharWidth
            m_PrintAttr(2).Width = .Item(.IndexOf(chdStationID)).Width * CharWidth
            m_PrintAttr(3).Width = .Item(.IndexOf(chdUserID)).Width * CharWidth
            m_PrintAttr(4).Width = .Item(.IndexOf(chdNextTestDate)).Width * CharWidth
            m_PrintAttr(5).Width = .Item(.IndexOf(chdNextCalDate)).Width * CharWidth
            m_PrintAttr(6).Width = .Item(.IndexOf(chdCalInterval)).Width * CharWidth
            m_PrintAttr(7).Width = .Item(.IndexOf(chdSamInterval)).Width * CharWidth
            m_PrintAttr(0).StrFormat = format0
            m_PrintAttr(1).StrFormat = format0
            m_PrintAttr(2).StrFormat = format0
            m_PrintAttr(3).StrFormat = format0
            m_PrintAttr(4).StrFormat = format0
            m_PrintAttr(5).StrFormat = format0
            ' The last two columns, the two intervals, are right-aligned; the other six are
            ' left-aligned.
            m_PrintAttr(6).StrFormat = format1
            m_PrintAttr(7).StrFormat = format1


        End With
        Dim objitem As ListViewItem
        For Each objitem In lvwDevice.Items
            With lvwDevice.Columns
                Dim strModel As String = objitem.SubItems.Item(.IndexOf(chdModel)).Text
                ' Rows for these six models are omitted from every output, but the header line is
                ' still written.
                If strModel = "SDM-E2" OrElse strModel = "SDM-2012" _
                OrElse strModel = "Gas Tracer" OrElse strModel = "SDM-2009" OrElse strModel = "SDM-CX2" OrElse strModel = "SDM-03" Then Continue For

                ' Columns are looked up through IndexOf, so the field order stays fixed even if
                ' the column collection's order differs.
                sw.Write(objitem.SubItems.Item(.IndexOf(chdSerialNo)).Text)
                sw.Write(sep)
                sw.Write(objitem.SubItems.Item(.IndexOf(chdModel)).Text)
                sw.Write(sep)
                sw.Write(objitem.SubItems.Item(.IndexOf(chdStationID)).Text)
                sw.Write(sep)
                sw.Write(objitem.SubItems.Item(.IndexOf(chdUserID)).Text)
                sw.Write(sep)
                sw.Write(objitem.SubItems.Item(.IndexOf(chdNextTestDate)).Text)
                sw.Write(sep)
                sw.Write(objitem.SubItems.Item(.IndexOf(chdNextCalDate)).Text)
                sw.Write(sep)
                sw.Write(objitem.SubItems.Item(.IndexOf(chdCalInterval)).Text)
                sw.Write(sep)
                sw.Write(objitem.SubItems.Item(.IndexOf(chdSamInterval)).Text)
                sw.Write(vbNewLine)
            End With

        Next

        ' Flush moves the buffered text into the MemoryStream, and Seek rewinds it so the caller's
        ' reader starts at the title. The writer is not closed, because closing a StreamWriter
        ' also closes the stream it wraps.
        sw.Flush()
        stm.Seek(0, SeekOrigin.Begin)

        If OldValue = True Then chkConnectedDevice.Checked = OldValue
        Return stm

    End Function
    ''' <summary>
    ''' Draws one page from m_SRforPrint. It sets HasMorePages so the PrintDocument calls it again
    ''' for the next page.
    ''' </summary>
    Private Sub pdcDeviceList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim strMsg As String
        Try

            Dim fontHead As Font = New Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
            Dim fontSubHead As Font = New Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
            Dim fontArtical As Font = New Font(Me.Font.Name, 9, FontStyle.Regular)
            Dim Brush1 As New SolidBrush(Color.Black)
            Dim Pen1 As New Pen(Color.Black, 1)
            Dim Pen2 As New Pen(Color.Black, 2)
            Dim Pen3 As New Pen(Color.Black, 0.5)
            Dim TabString As String = vbTab
            Dim format0 As New System.Drawing.StringFormat()
            format0.Alignment = Drawing.StringAlignment.Near
            Dim format1 As New System.Drawing.StringFormat()
            format1.Alignment = Drawing.StringAlignment.Far

            Dim row_height, max_lines As Integer
            Dim countLine As Integer
            Dim Col As Integer
            Dim x As Integer, y As Integer
            Dim chr_wid As Short
            Dim LineString As String
            Dim stmp As String
            Dim l As Integer      '分頁用

            '計算行高以及每列可以有多少行
            row_height = fontArtical.GetHeight(e.Graphics) / 9 * 10 + 2
            max_lines = CInt(e.MarginBounds.Height / row_height)
            countLine = 0

            '字元的寬度
            chr_wid = fontArtical.Height / 2

            ' First page only: skip the title and header lines, count the data rows to get
            ' m_TotalPage, then rewind.
            If m_CountPage = 1 Then
                '取得欄位名稱列

                LineString = m_SRforPrint.ReadLine
                ' The second ReadLine discards the header line, so the loop below counts only
                ' device rows.
                LineString = m_SRforPrint.ReadLine


                '先計算頁數
                m_TotalPage = 1

                '前面幾個return values
                Dim intCountReturn As Integer = 0
                Dim intCurLine As Integer = 0
                ' Each page uses 5 lines: title, page number, a blank line, the header line and the rule line.
                intCurLine += 4
                intCurLine += 1  'space line
                l = intCurLine
                Do
                    LineString = m_SRforPrint.ReadLine
                    If LineString Is Nothing Then Exit Do
                    intCountReturn += 1
                    l += 1
                    If l > max_lines - 1 And m_SRforPrint.Peek > -1 Then
                        intCurLine += 4
                        intCurLine += 1  'space line
                        l = 5
                        m_TotalPage += 1
                    End If

                Loop
                ' -Int(-x) is a ceiling, and it replaces the count from the loop. Example: 50 rows
                ' plus 10 header lines on 30-line pages gives 60/30, which is 2 pages.
                m_TotalPage = - Int(-((intCountReturn + intCurLine) / max_lines))
                ' Rewinding lets the title and header be read again for drawing, after the
                ' counting pass reached the end.
                m_SRforPrint.BaseStream.Seek(0, SeekOrigin.Begin)

                '印表機頭
                m_HeaderTitle = m_SRforPrint.ReadLine
                ' The timestamp is captured once, so every page shows the same print time.
                m_HeaderDateTime = Format(Now, "G")

            End If


            ' Row 0 holds the title on the left and the print time on the right; row 1 holds the
            ' page number.
            y = e.MarginBounds.Top + countLine * row_height
            e.Graphics.DrawString(m_HeaderTitle, fontHead, Brush1, e.MarginBounds.Left, y, format0)
            e.Graphics.DrawString(m_HeaderDateTime, fontSubHead, Brush1, e.MarginBounds.Right, y, format1)
            countLine += 1

            y = e.MarginBounds.Top + countLine * row_height
            e.Graphics.DrawString(m_CountPage & " / " & m_TotalPage, fontSubHead, Brush1, e.MarginBounds.Right, y, format1)

            '要空兩行
            countLine += 2
            If m_CountPage = 1 Then
                ' The header line is read once, on page 1, and cached; later pages reuse
                ' m_LogColName because the reader has already moved past it.
                m_LogColName = m_SRforPrint.ReadLine
            End If
            LineString = m_LogColName

            y = e.MarginBounds.Top + countLine * row_height
            Col = 1
            x = 0
            ' Splits the line on tabs and draws each field in a box of its column width plus the
            ' gap. For example, "A<tab>B" draws "A", then "B", and then the empty remainder ends
            ' the loop. A line with more than eight fields would index past m_PrintAttr.
            Do
                If InStr(LineString, TabString) > 0 Then
                    stmp = Strings.Left(LineString, InStr(LineString, TabString) - 1)
                    LineString = Mid(LineString, InStr(LineString, TabString) + 1)
                ElseIf LineString = "" Then
                    Exit Do
                Else
                    stmp = LineString
                    LineString = ""
                End If
                e.Graphics.DrawString(stmp, fontArtical, Brush1, New RectangleF(e.MarginBounds.Left + x, y, m_PrintAttr(Col - 1).Width + chr_wid, fontArtical.GetHeight(e.Graphics)), m_PrintAttr(Col - 1).StrFormat)
                x += (m_PrintAttr(Col - 1).Width + chr_wid)
                Col += 1

            Loop
            ' The header takes one row and the rule line takes another. The rule is drawn one
            ' heading-font height below the header's top.
            countLine += 1
            countLine += 1
            y = y + fontHead.GetHeight(e.Graphics)
            e.Graphics.DrawLine(Pen1, e.MarginBounds.Left, y, e.MarginBounds.Right, y)

            '設備列
            Do While countLine < max_lines
                ' Reading stops at the end of the text or when the page's row budget is used up;
                ' fields are split and placed the same way as in the header.
                LineString = m_SRforPrint.ReadLine
                If LineString Is Nothing Then Exit Do
                y = e.MarginBounds.Top + countLine * row_height
                Col = 1
                x = 0
                Do
                    If InStr(LineString, TabString) > 0 Then
                        stmp = Strings.Left(LineString, InStr(LineString, TabString) - 1)
                        LineString = Mid(LineString, InStr(LineString, TabString) + 1)
                    ElseIf LineString = "" Then
                        Exit Do
                    Else
                        stmp = LineString
                        LineString = ""
                    End If
                    e.Graphics.DrawString(stmp, fontArtical, Brush1, New RectangleF(e.MarginBounds.Left + x, y, m_PrintAttr(Col - 1).Width + chr_wid, fontArtical.GetHeight(e.Graphics)), m_PrintAttr(Col - 1).StrFormat)
                    x += (m_PrintAttr(Col - 1).Width + chr_wid)
                    Col += 1
                Loop
                countLine += 1
            Loop
            m_CountPage += 1
            ' More pages are requested only when the page filled before the text ran out and Peek
            ' still sees data. When the rows exactly fill a page, Peek returns -1 and no blank
            ' page follows.
            If Not LineString Is Nothing And m_SRforPrint.Peek > -1 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            fontHead.Dispose()
            fontSubHead.Dispose()
            fontArtical.Dispose()
            Brush1.Dispose()
            Pen1.Dispose()
            Pen2.Dispose()
            Pen3.Dispose()
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    'Signal.port
    Public WriteOnly Property SetPortSignal() As Boolean
        Set(ByVal value As Boolean)
            ' Invoke runs the setter on the UI thread and blocks the calling thread until it
            ' finishes.
            If Me.InvokeRequired Then
                Me.Invoke(New DelegateBoolean(AddressOf SetPortSignal_), New Object() {value})
            Else
                SetPortSignal_(value)
            End If
        End Set
    End Property

    Private Sub SetPortSignal_(ByVal isOn As Boolean)

        ' True shows the port indicator green; false turns it off.
        If isOn Then
            sigPort.Signal = Signal.EnumSignal.GREEN
        Else
            sigPort.Signal = Signal.EnumSignal.OFF
        End If

    End Sub

    'lblStatus
    Public Property Status() As EnumStatus
        Get
            ' Returns the stored value, which the setter has already normalized.
            Return m_Status
        End Get
        Set(ByVal value As EnumStatus)

            Dim msgstr As String
            ' The field is stored before the Select, so the Case Else branch can overwrite it with
            ' STANDBY.
            m_Status = value
            Select Case m_Status
                Case EnumStatus.STANDBY
                    msgstr = g_ClsAppMessage.GetMessage("Message101")
                Case EnumStatus.LEAK
                    msgstr = g_ClsAppMessage.GetMessage("Message103")
                Case EnumStatus.ERROR_
                    msgstr = g_ClsAppMessage.GetMessage("Message104")
                Case EnumStatus.CALIBRATION
                    msgstr = g_ClsAppMessage.GetMessage("String171")
                Case EnumStatus.BUMP
                    msgstr = g_ClsAppMessage.GetMessage("String174")
                ' Any other value (CANCEL, POLLING_STOPPED) shows the standby text and is stored as
                ' STANDBY.
                Case Else
                    msgstr = g_ClsAppMessage.GetMessage("Message101")
                    m_Status = EnumStatus.STANDBY
            End Select

            'Invoke
            If Me.InvokeRequired Then
                ' The message text is resolved on the calling thread, and only the label update is
                ' marshalled to the UI thread.
                Me.Invoke(New DelegateStr(AddressOf SetStatus_), New Object() {msgstr})
            Else
                SetStatus_(msgstr)
            End If
        End Set
    End Property

    Private Sub SetStatus_(ByVal msgStr As String)
        lblStatus.Text = msgStr
    End Sub
    
    ''' <summary>
    ''' Enables or disables btnConfig from any thread, marshalling through Invoke when needed; no
    ''' other control is touched.
    ''' </summary>
    Public Sub EnableMenu(ByVal isEnable As Boolean)

        'Invoke
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateBoolean(AddressOf EnableMenu_), New Object() {isEnable})
        Else
            EnableMenu_(isEnable)
        End If

    End Sub


    Private Sub EnableMenu_(ByVal isEnable As Boolean)

        Me.btnConfig.Enabled = isEnable

    End Sub

End Class
