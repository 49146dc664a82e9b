' Displays one log record (header text boxes plus a sensor list view), prints it as a report, and
' produces a printed gauge certificate backed by database rows. Printing a report goes
' btnPrint_Click, then MakeLogStream, which writes every visible field as tab-separated lines into
' a memory stream; m_SRforPrint then hands those lines in order to pdcList_Print and
' DrawReportHeader, so the reading order must mirror the writing order. The certificate goes
' btnCertificate_Click, then CertificateSet, which fills the shared m_frmCertificate dialog, shows
' it and saves its text, then Certificate_Print, which draws from that dialog's controls before it
' is disposed. LogType picks the report title, an extra header row, page orientation and the
' column layout.
Imports system.Threading
Imports System.Globalization
Imports System.Data.OleDb
Imports DockingE2.General

Public Class LogHeader

    ''' <summary>
    ''' Log kind that drives the layout: 0, 1 and 2 get their own titles, 2 also adds a
    ''' sample-interval row, landscape paper and a ten-column table, and any other value falls to
    ''' the bracketed titles.
    ''' </summary>
    Public Property LogType() As Integer
        Get
            Return m_LogType
        End Get
        Set(ByVal Value As Integer)
            m_LogType = Value
        End Set
    End Property
    ''' <summary>
    ''' Reader over the stream built by MakeLogStream; created per print click and consumed line by
    ''' line by pdcList_Print and DrawReportHeader, so each ReadLine must match the line written at
    ''' that position.
    ''' </summary>
    Private m_SRforPrint As IO.StreamReader
    Private m_LogType As Integer
    ''' <summary>
    ''' Certificate dialog for the current certificate click only; created in btnCertificate_Click,
    ''' read by CertificateSet and Certificate_Print, then disposed and set to Nothing in the
    ''' Finally block.
    ''' </summary>
    Private m_frmCertificate As frmCertificate

    ''' <summary>
    ''' SEQNO together with RELNO keys the T_CERTIFICATE row; both are concatenated as plain numbers
    ''' into the SELECT, INSERT and UPDATE text.
    ''' </summary>
    Public Property SEQNO() As Integer
        Get
            Return m_SEQNO
        End Get
        Set(ByVal Value As Integer)
            m_SEQNO = Value
        End Set
    End Property
    Private m_SEQNO As Integer
    Public Property RELNO() As Integer
        Get
            Return m_RELNO
        End Get
        Set(ByVal Value As Integer)
            m_RELNO = Value
        End Set
    End Property
    Private m_RELNO As Integer
    ''' <summary>
    ''' VB declares the upper bound, so each array holds seven entries, indexes 0 to 6; any other
    ''' index throws IndexOutOfRangeException.
    ''' </summary>
    Private m_alarm(6) As String
    Private m_warning(6) As String
    ''' <summary>
    ''' Default property, so indexing the instance itself, as in header(3), reads or writes the
    ''' warning entry.
    ''' </summary>
    Default Public Property Warning(ByVal idx As Integer) As String
        Get
            Return m_warning(idx)
        End Get
        Set(ByVal Value As String)
            m_warning(idx) = Value
        End Set
    End Property
    Public Property Alarm(ByVal idx As Integer) As String
        Get
            Return m_alarm(idx)
        End Get
        Set(ByVal Value As String)
            m_alarm(idx) = Value
        End Set
    End Property
    ''' <summary>
    ''' Model text copied unchanged into the certificate's model label.
    ''' </summary>
    Private m_Model As String
    Public Property Model() As String
        Get
            Return m_Model
        End Get
        Set(ByVal Value As String)
            m_Model = Value
        End Set
    End Property

#Region "印刷処理"
    ''' <summary>
    ''' Asks for confirmation, serialises the screen into a stream, then prints it synchronously
    ''' through a new PrintDocument.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Try
            Dim MsgStr As String
            MsgStr = g_ClsAppMessage.GetMessage("Message037")
            'メッセージを表示
            If MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            Dim Printer As String
            ' An empty printer name leaves PrintDocument on the system default printer, used when
            ' the configured one is not installed.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                Printer = g_Setting.Printer
            Else
                Printer = ""
            End If


            '印刷用streamの設定
            Dim ms As IO.MemoryStream = MakeLogStream(vbTab)

            ' Stored in the field because the PrintPage handler has no other way to reach the
            ' stream; each click replaces the previous reader.
            m_SRforPrint = New IO.StreamReader(ms)


            Dim pd As Printing.PrintDocument

            pd = New Printing.PrintDocument()

            If Printer <> "" Then
                pd.PrinterSettings.PrinterName = Printer
            End If
            ' PrintDocument margins are in hundredths of an inch, so 10 is a tenth of an inch on
            ' the left.
            pd.DefaultPageSettings.Margins.Left = 10
            pd.DefaultPageSettings.Margins.Right = 40
            pd.DefaultPageSettings.Margins.Top = 40
            pd.DefaultPageSettings.Margins.Bottom = 80

            ' Type 2 prints ten columns reaching 1080 units right of the margin, which needs the
            ' wider landscape page.
            If m_LogType = 2 Then
                pd.DefaultPageSettings.Landscape = True
            Else
                pd.DefaultPageSettings.Landscape = False
            End If

            pd.DocumentName = Application.ProductName

            'PrintPageイベントハンドラの追加
            AddHandler pd.PrintPage, AddressOf pdcList_Print
            ' Print raises PrintPage on this thread before returning; printer errors surface as
            ' Win32Exception and only reach debug output, with no message to the user.
            Try
                pd.Print()
            Catch oEx As System.ComponentModel.Win32Exception
                Debug.WriteLine(oEx.ErrorCode)
            End Try

        Catch ex As Exception
            ' Any other failure is logged with its stack trace and shown as a generic error
            ' message.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim ErrMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(ErrMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "印刷オブジェクト生成"
    ''' <summary>
    ''' Writes the report as sep-separated lines: title, a caption pair, date, the sample interval
    ''' for type 2 only, serial, station, user, the column-header row, one row per list item, then
    ''' an empty line that marks the end of the table.
    ''' </summary>
    Private Function MakeLogStream(ByVal sep As String) As IO.MemoryStream

        Dim ms As New IO.MemoryStream()
        ' The writer is flushed rather than disposed, because disposing it would also close the
        ' memory stream the caller still needs.
        Dim sw As New IO.StreamWriter(ms)

        Dim sTitle As String

        ' The title becomes the first line, which pdcList_Print reads alone in the large font.
        Select Case m_LogType
            Case 0
                sTitle = g_ClsAppMessage.GetMessage("String512")
            Case 1
                sTitle = g_ClsAppMessage.GetMessage("String511")
            Case 2
                sTitle = g_ClsAppMessage.GetMessage("String514")
            Case 3
                ' Type 3 and every other value get their caption wrapped in square brackets.
                sTitle = "[" & g_ClsAppMessage.GetMessage("String070") & "]"
            Case Else
                sTitle = "[" & g_ClsAppMessage.GetMessage("String080") & "]"
        End Select
        sw.Write(sTitle)
        sw.Write(vbCrLf)

        ' Second line pairs two captions; DrawReportHeader splits it at the tab and rules a line
        ' under it.
        sw.Write(g_ClsAppMessage.GetMessage("String141"))
        sw.Write(sep)

        sw.Write(g_ClsAppMessage.GetMessage("String142"))
        sw.Write(vbCrLf)
        sw.Write(lblDateTime.Text)
        sw.Write(sep)
        sw.Write(txtDateTime.Text)
        sw.Write(vbCrLf)

        ' This extra row is why DrawReportHeader reads five header rows for type 2 instead of
        ' four; the two places must change together.
        If m_LogType = 2 Then
            sw.Write(lblSampleInterval.Text)
            sw.Write(sep)
            sw.Write(txtSampleInterval.Text)
            sw.Write(vbCrLf)
        End If

        sw.Write(lblSerialNo.Text)
        sw.Write(sep)
        sw.Write(txtSerialNo.Text)
        sw.Write(vbCrLf)

        sw.Write(lblStationID.Text)
        sw.Write(sep)
        sw.Write(txtStationID.Text)
        sw.Write(vbCrLf)

        sw.Write(lblUserID.Text)
        sw.Write(sep)
        sw.Write(txtUserID.Text)
        sw.Write(vbCrLf)

        Dim ch As ColumnHeader
        Dim sep_col As String
        ' The separator starts empty and is set after the first cell, so columns A, B, C give
        ' "A<tab>B<tab>C" with no leading tab.
        sep_col = ""
        For Each ch In lvwSensor.Columns
            sw.Write(sep_col)
            sw.Write(ch.Text)
            sep_col = sep
        Next
        sw.Write(vbCrLf)

        Dim li As ListViewItem
        For Each li In lvwSensor.Items

            sep_col = ""
            ' Walks by column count, so every item needs at least as many subitems as the list has
            ' columns or SubItems(i) throws.
            For i As Integer = 0 To lvwSensor.Columns.Count - 1
                sw.Write(sep_col)
                sw.Write(li.SubItems(i).Text)
                sep_col = sep
            Next
            sw.Write(vbCrLf)
        Next
        ' The empty line ends the table loop in DrawReportHeader; ReadLine also returns Nothing at
        ' end of stream, which VB compares equal to "".
        sw.Write(vbCrLf)
        ' Flush moves buffered text into the stream and Seek rewinds it so the reader starts at
        ' the title line.
        sw.Flush()
        ms.Seek(0, IO.SeekOrigin.Begin)

        Return ms

    End Function
#End Region
#Region "印刷用イベントハンドラ"
    ''' <summary>
    ''' Draws the title and the print time on the same top row, then leaves the rest to
    ''' DrawReportHeader; HasMorePages is never set, so the whole report goes on one page.
    ''' </summary>
    Private Sub pdcList_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim cnt_r As Integer = 0

        Dim fntTitle As New Font(SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
        Dim fntDate As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
        Dim fntItem As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Regular)
        Dim fntVal As New Font(SystemInformation.MenuFont.Name, 9, FontStyle.Regular)

        Dim brsPrint As New SolidBrush(Color.Black)

        Dim dtPrint As String

        Dim sfLeft As New StringFormat()
        sfLeft.Alignment = StringAlignment.Near

        Dim sfRight As New StringFormat()
        sfRight.Alignment = StringAlignment.Far

        ' Row height is the item font height plus two, rounded to whole units.
        Dim print_h As Integer = CType(fntItem.GetHeight(e.Graphics) + 2, Integer)

        Dim sLine As String
        sLine = m_SRforPrint.ReadLine()
        ' "G" gives the general date and time pattern of the current culture.
        dtPrint = Format(Now, "G")

        e.Graphics.DrawString(sLine, fntTitle, brsPrint, e.MarginBounds.Left, e.MarginBounds.Top + cnt_r * print_h, sfLeft)
        e.Graphics.DrawString(dtPrint, fntDate, brsPrint, e.MarginBounds.Right, e.MarginBounds.Top + cnt_r * print_h, sfRight)
        ' Skips four rows before the header block; cnt_r passes ByRef, and DrawReportHeader
        ' multiplies it by its own row height from the form font, not this one.
        cnt_r = cnt_r + 4

        'ヘッダ部(基本情報)
        DrawReportHeader(cnt_r, e)

        ' Fonts, brush and formats are created per page and released here.
        fntTitle.Dispose()
        fntDate.Dispose()
        fntItem.Dispose()
        fntVal.Dispose()
        brsPrint.Dispose()
        sfLeft.Dispose()
        sfRight.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the caption pair, the header rows and the table from the shared reader, advancing
    ''' cnt_r; each header line is split at its first tab, label at the left margin and value 300
    ''' units to the right.
    ''' </summary>
    Private Sub DrawReportHeader(ByRef cnt_r As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim brsPrint As New SolidBrush(Color.Black)
        ' Must match the vbTab that btnPrint_Click passes to MakeLogStream.
        Dim sep As String = Chr(9)

        Dim penThin As New Pen(Color.Black, 1)
        Dim penWide As New Pen(Color.Black, 2)
        Dim sLine As String
        Dim sLeft As String
        ' The form's own font, so it is not disposed here along with the other drawing objects.
        Dim fntPrint As Font = Me.Font()

        Dim sfLeft As New StringFormat()
        sfLeft.Alignment = StringAlignment.Near

        Dim sfRight As New StringFormat()
        sfRight.Alignment = StringAlignment.Far

        Dim print_h As Integer = CType(fntPrint.GetHeight(e.Graphics) + 2, Integer)

        '日時、シリアル番号等の処理

        sLine = m_SRforPrint.ReadLine()
        Dim sy As Integer = e.MarginBounds.Top + cnt_r * print_h
        ' InStr is 1-based: for "Serial<tab>A12" it returns 7, Left takes 6 characters ("Serial")
        ' and Mid from 8 gives "A12"; a line with no tab makes the length -1, which Left rejects.
        sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)
        e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left, sy, sfLeft)
        sLeft = Mid(sLine, InStr(sLine, sep) + 1)
        e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 300, sy, sfLeft)
        cnt_r = cnt_r + 1
        ' The thin rule sits one font height below the caption row.
        sy = sy + fntPrint.GetHeight(e.Graphics)
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, sy, e.MarginBounds.Right, sy)

        Dim hcnt As Integer
        ' Four rows are date, serial, station and user; type 2 adds the sample interval written
        ' between date and serial.
        hcnt = 4
        If m_LogType = 2 Then
            hcnt = 5
        End If

        For j As Integer = 1 To hcnt
            sLine = m_SRforPrint.ReadLine()
            sy = e.MarginBounds.Top + cnt_r * print_h
            sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)
            e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left, sy, sfLeft)
            sLeft = Mid(sLine, InStr(sLine, sep) + 1)
            e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 300, sy, sfLeft)
            cnt_r = cnt_r + 1

        Next

        ' One blank row between the header block and the table.
        cnt_r = cnt_r + 1
        Dim blnFirst As Boolean = True

        ' ログファイル出力時項目行 
        Do

            sLine = m_SRforPrint.ReadLine()

            ' Stops at the empty line written after the last item, or at end of stream.
            If sLine = "" Then
                Exit Do
            End If


            'センサ項目文字列
            If m_LogType <> 2 Then

                sy = e.MarginBounds.Top + cnt_r * print_h
                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left, sy, sfLeft)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 220, sy, sfRight)

                ' Types below 2 expect four columns, with right edges at 340 and 460; other non-2
                ' types expect three, the last ending at 340.
                If m_LogType < 2 Then
                    sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)
                    sLine = Mid(sLine, InStr(sLine, sep) + 1)
                    e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 340, sy, sfRight)

                    ' The last cell takes whatever remains of the line, so any extra columns would
                    ' print joined into this cell.
                    sLeft = sLine
                    e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 460, sy, sfRight)

                Else
                    sLeft = sLine
                    e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 340, sy, sfRight)

                End If
            Else

                ' Type 2 splits ten cells: the first left-aligned, the rest right-aligned on edges
                ' at 180, 280, 380, 530, 680, 780, 880, 980 and 1080 units.
                sy = e.MarginBounds.Top + cnt_r * print_h
                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left, sy, sfLeft)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 180, sy, sfRight)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 280, sy, sfRight)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 380, sy, sfRight)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 530, sy, sfRight)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 680, sy, sfRight)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 780, sy, sfRight)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 880, sy, sfRight)

                sLeft = Microsoft.VisualBasic.Left(sLine, InStr(sLine, sep) - 1)

                sLine = Mid(sLine, InStr(sLine, sep) + 1)
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 980, sy, sfRight)

                sLeft = sLine
                e.Graphics.DrawString(sLeft, fntPrint, brsPrint, e.MarginBounds.Left + 1080, sy, sfRight)
            End If

            ' Only the first table row, the column headers, gets a rule beneath it.
            If blnFirst = True Then

                sy = sy + (fntPrint.GetHeight(e.Graphics))
                e.Graphics.DrawLine(penThin, e.MarginBounds.Left, sy, e.MarginBounds.Right, sy)
                blnFirst = False

            End If

            cnt_r = cnt_r + 1

        Loop

        ' sy still holds the last drawn row's position, so the wide closing rule falls two font
        ' heights below it.
        sy = sy + fntPrint.GetHeight(e.Graphics) * 2
        e.Graphics.DrawLine(penWide, e.MarginBounds.Left, sy, e.MarginBounds.Right, sy)
        cnt_r = cnt_r + 2

        penThin.Dispose()
        penWide.Dispose()
        brsPrint.Dispose()
        sfLeft.Dispose()
        sfRight.Dispose()


    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Stretches the ID text boxes and shifts the date and panel controls in proportion to a
    ''' 520-pixel design width.
    ''' </summary>
    Private Sub LogHeader_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
#Region "テキストボックススタイル定数"
        '(ｼﾘｱﾙ番号)
        '(ｽﾃｰｼｮﾝID)
        '(ﾕｰｻﾞID)
        Const TXT_ID_WIDTH As Integer = 128
        ' Design-time x positions; the resize offset is added to each of these.
        Const LBL_DATE_X As Integer = 224
        Const TXT_DATE_X As Integer = 328
        Const PNL_X As Integer = 224
#End Region

        Dim wRatio As Single
        Dim txtWidth As Integer
        Dim txtSize As Size
        Dim pos As Point

        ' Example: a form 780 wide gives 1.5, so txtWidth = 128 * 1.5 - 128 = 64; boxes grow to
        ' 192, the date label moves to 288, the date box to 392 and both panels to 288.
        wRatio = CType(Me.Size.Width / 520, Single)

        ' At 520 wide the offset is 0 and everything returns to design size; narrower forms give a
        ' negative offset that shrinks and shifts left.
        txtWidth = CType((TXT_ID_WIDTH * wRatio - TXT_ID_WIDTH), Integer)

        'シリアル番号
        txtSize.Width = TXT_ID_WIDTH + txtWidth
        ' Only the width changes; each box keeps its current height.
        txtSize.Height = txtSerialNo.Size.Height
        txtSerialNo.Size = txtSize

        'ステーションID
        txtSize.Width = TXT_ID_WIDTH + txtWidth
        txtSize.Height = txtStationID.Size.Height
        txtStationID.Size = txtSize

        'ユーザID
        txtSize.Width = TXT_ID_WIDTH + txtWidth
        txtSize.Height = txtUserID.Size.Height
        txtUserID.Size = txtSize

        '日付ラベル位置
        pos.X = LBL_DATE_X + txtWidth
        pos.Y = lblDateTime.Location.Y
        lblDateTime.Location = pos

        '日付テキストボックス位置
        pos.X = TXT_DATE_X + txtWidth
        pos.Y = txtDateTime.Location.Y
        txtDateTime.Location = pos

        'パネルの位置
        pos.X = PNL_X + txtWidth
        pos.Y = pnlHistoryDetailTrend.Location.Y
        pnlHistoryDetailTrend.Location = pos

        pos.X = PNL_X + txtWidth
        pos.Y = pnlOperator.Location.Y
        pnlOperator.Location = pos

    End Sub

#Region "ｹﾞｰｼﾞ検定"
    ''' <summary>
    ''' Doubles single quotes so the text fits inside a '...' SQL literal, e.g. it's becomes it''s.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Fills the certificate dialog from this form and the database, shows it, then saves the
    ''' edited text; returns False on Cancel, True after saving.
    ''' </summary>
    Private Function CertificateSet() As Boolean


        Dim sql As String
        Dim objectReader As OleDbDataReader
        Dim ret As Boolean   '処理結果

        Dim pos As Integer

        'グリッド
        pos = InStr(txtDateTime.Text, " ")

        If pos > 1 Then
            m_frmCertificate.lblDate_val.Text = Mid(txtDateTime.Text, 1, pos - 1)
        Else
            m_frmCertificate.lblDate_val.Text = txtDateTime.Text
        End If

        Dim sTmp As String
        sTmp = ""

        '証明書番号
        m_frmCertificate.lblNumber_val.Text = sTmp
        m_frmCertificate.lblSerial_val.Text = txtSerialNo.Text
        ' Fixed manufacturer text, not taken from the log record.
        m_frmCertificate.lblManu_val.Text = "ALTEVIO BRINEVO"
        m_frmCertificate.lblModel_val.Text = m_Model
        m_frmCertificate.lblStation_val.Text = txtStationID.Text
        m_frmCertificate.lblUser_val.Text = txtUserID.Text

        Dim RngNum As String
        Dim sUniNam As String
        Dim sSymNam As String
        sUniNam = ""
        RngNum = ""
        sSymNam = ""


        ' Labels of nine or more characters switch to these smaller fonts so they fit the
        ' certificate cells.
        Dim fontsmall As New Font(m_frmCertificate.lblGas1Range.Font.Name, 7)
        Dim fontsmall2 As New Font(m_frmCertificate.lblGas1Range.Font.Name, 6.5)


        '-----ガス1
        g_ClsOther.PickupNumeric(lvwSensor.Items(0).SubItems(0).Text, sSymNam, RngNum)
        m_frmCertificate.lblGas1.Text = sSymNam

        If m_frmCertificate.lblGas1.Text.Length >= 9 Then
            m_frmCertificate.lblGas1.Font = fontsmall2
        End If

        ' The unit is the text after the first "(" minus its last character: "CO(ppm)" with range
        ' "500" gives "ppm)" and then "0-500ppm".
        sUniNam = Mid(sSymNam, InStr(sSymNam, "(") + 1)
        m_frmCertificate.lblGas1Range.Text = "0-" & RngNum & Mid(sUniNam, 1, sUniNam.Length - 1)
        If m_frmCertificate.lblGas1Range.Text.Length >= 9 Then
            m_frmCertificate.lblGas1Range.Font = fontsmall
        End If

        m_frmCertificate.lblGas1Before.Text = lvwSensor.Items(0).SubItems(1).Text
        m_frmCertificate.lblGas1After.Text = lvwSensor.Items(0).SubItems(2).Text
        ' The Cons label shows the same value as the After label.
        m_frmCertificate.lblGas1Cons.Text = m_frmCertificate.lblGas1After.Text

        '-----ガス2
        If lvwSensor.Items.Count > 1 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items(1).SubItems(0).Text, sSymNam, RngNum)
            m_frmCertificate.lblGas2.Text = sSymNam

            If m_frmCertificate.lblGas2.Text.Length >= 9 Then
                m_frmCertificate.lblGas2.Font = fontsmall2
            End If

            sUniNam = Mid(sSymNam, InStr(sSymNam, "(") + 1)
            m_frmCertificate.lblGas2Range.Text = "0-" & RngNum & Mid(sUniNam, 1, sUniNam.Length - 1)

            If m_frmCertificate.lblGas2Range.Text.Length >= 9 Then
                m_frmCertificate.lblGas2Range.Font = fontsmall
            End If

            m_frmCertificate.lblGas2Before.Text = lvwSensor.Items(1).SubItems(1).Text
            m_frmCertificate.lblGas2After.Text = lvwSensor.Items(1).SubItems(2).Text
            m_frmCertificate.lblGas2Cons.Text = m_frmCertificate.lblGas2After.Text
        End If

        '-----ガス3
        If lvwSensor.Items.Count > 2 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items(2).SubItems(0).Text, sSymNam, RngNum)
            m_frmCertificate.lblGas3.Text = sSymNam
            If m_frmCertificate.lblGas3.Text.Length >= 9 Then
                m_frmCertificate.lblGas3.Font = fontsmall2
            End If
            sUniNam = Mid(sSymNam, InStr(sSymNam, "(") + 1)
            m_frmCertificate.lblGas3Range.Text = "0-" & RngNum & Mid(sUniNam, 1, sUniNam.Length - 1)

            If m_frmCertificate.lblGas3Range.Text.Length >= 9 Then
                m_frmCertificate.lblGas3Range.Font = fontsmall
            End If

            m_frmCertificate.lblGas3Before.Text = lvwSensor.Items(2).SubItems(1).Text
            m_frmCertificate.lblGas3After.Text = lvwSensor.Items(2).SubItems(2).Text
            m_frmCertificate.lblGas3Cons.Text = m_frmCertificate.lblGas3After.Text
        End If

        '-----ガス4
        If lvwSensor.Items.Count > 3 Then
            g_ClsOther.PickupNumeric(lvwSensor.Items(3).SubItems(0).Text, sSymNam, RngNum)
            m_frmCertificate.lblGas4.Text = sSymNam
            If m_frmCertificate.lblGas4.Text.Length >= 9 Then
                m_frmCertificate.lblGas4.Font = fontsmall2
            End If
            sUniNam = Mid(sSymNam, InStr(sSymNam, "(") + 1)
            m_frmCertificate.lblGas4Range.Text = "0-" & RngNum & Mid(sUniNam, 1, sUniNam.Length - 1)
            If m_frmCertificate.lblGas4Range.Text.Length >= 9 Then
                m_frmCertificate.lblGas4Range.Font = fontsmall
            End If

            m_frmCertificate.lblGas4Before.Text = lvwSensor.Items(3).SubItems(1).Text
            m_frmCertificate.lblGas4After.Text = lvwSensor.Items(3).SubItems(2).Text
            m_frmCertificate.lblGas4Cons.Text = m_frmCertificate.lblGas4After.Text
        End If

        Dim objConn As OleDbCon = Nothing
        ret = False
        Dim No As Integer
        objConn = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
        sql = "SELECT "
        sql = sql & "C_NUMBER,"
        sql = sql & "CERTIFICATE,"
        sql = sql & "LABO_NAME,"
        sql = sql & "LABO_ADDRESS,"
        sql = sql & "STANDARD,"
        sql = sql & "TRACEABILITY,"
        sql = sql & "ENVIRONMENTAL,"
        sql = sql & "OBSERVATIONS,"
        sql = sql & "EXECUTOR"
        ' First looks for a certificate already saved for this RELNO and SEQNO pair.
        sql = sql & " FROM T_CERTIFICATE WHERE RELNO=" & RELNO & " AND SEQNO=" & SEQNO
        objectReader = objConn.SelectSql(sql)
        ' No saved certificate: the row with the highest C_NUMBER becomes a template for the text
        ' fields, and ret True marks that a new certificate will be inserted.
        If Not objectReader.HasRows Then
            sql = "SELECT "
            sql = sql & "C_NUMBER,"
            sql = sql & "CERTIFICATE,"
            sql = sql & "LABO_NAME,"
            sql = sql & "LABO_ADDRESS,"
            sql = sql & "STANDARD,"
            sql = sql & "TRACEABILITY,"
            sql = sql & "ENVIRONMENTAL,"
            sql = sql & "OBSERVATIONS,"
            sql = sql & "EXECUTOR"
            sql = sql & " FROM T_CERTIFICATE WHERE C_NUMBER = (SELECT MAX(C_NUMBER) FROM T_CERTIFICATE)"
            objectReader.Close()

            objectReader = objConn.SelectSql(sql)
            ret = True
        End If

        ' For an existing certificate the number shows as CERTIFICATE-C_NUMBER; for a template row
        ' only the text fields are copied; an empty table also leads to ret True.
        If objectReader.HasRows Then
            objectReader.Read()
            m_frmCertificate.txtLABO_NAME.Text = g_ClsStringHandler.DBNull2NullStr(objectReader.GetValue(objectReader.GetOrdinal("LABO_NAME")))
            m_frmCertificate.txtLABO_ADR.Text = g_ClsStringHandler.DBNull2NullStr(objectReader.GetValue(objectReader.GetOrdinal("LABO_ADDRESS")))
            If ret = False Then
                m_frmCertificate.lblNumber_val.Text = objectReader.GetValue(objectReader.GetOrdinal("CERTIFICATE")) & "-" & objectReader.GetValue(objectReader.GetOrdinal("C_NUMBER"))
            End If
            m_frmCertificate.txtSTD.Text = g_ClsStringHandler.DBNull2NullStr(objectReader.GetValue(objectReader.GetOrdinal("STANDARD")))
            m_frmCertificate.txtTRACE.Text = g_ClsStringHandler.DBNull2NullStr(objectReader.GetValue(objectReader.GetOrdinal("TRACEABILITY")))
            m_frmCertificate.txtENV.Text = g_ClsStringHandler.DBNull2NullStr(objectReader.GetValue(objectReader.GetOrdinal("ENVIRONMENTAL")))
            m_frmCertificate.txtOBSERV.Text = g_ClsStringHandler.DBNull2NullStr(objectReader.GetValue(objectReader.GetOrdinal("OBSERVATIONS")))
            m_frmCertificate.txtEXEC.Text = g_ClsStringHandler.DBNull2NullStr(objectReader.GetValue(objectReader.GetOrdinal("EXECUTOR")))
        Else
            ret = True
        End If

        objectReader.Close()


        Dim objConn2 As OleDbCon = Nothing
        ' New certificate: proposes the stored counter plus one, e.g. ADMIN 41 gives No 42 shown
        ' as g_CertificateGUID-42; the counter is written back only after OK.
        If ret = True Then
            objConn2 = New OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)
            sql = "SELECT ADMIN"
            sql = sql & " FROM M_RIGHTUSE"
            sql = sql & " WHERE [OBJECT] = 'CERTIFICATE_COUNT'"

            objectReader = objConn2.SelectSql(sql)
            objectReader.Read()
            No = CInt(objectReader.GetValue(objectReader.GetOrdinal("ADMIN")))
            No = No + 1
            m_frmCertificate.lblNumber_val.Text = g_CertificateGUID & "-" & No
            objectReader.Close()

        End If


        ' Limits scale with g_MaxCharByRow to the rows each box prints into: with 40 per row, 78
        ' for the two-row fields, 117 for the three-row ones and 196 for observations.
        m_frmCertificate.txtLABO_NAME.MaxLength = g_MaxCharByRow * 2 - 2
        m_frmCertificate.txtLABO_ADR.MaxLength = g_MaxCharByRow * 2 - 2
        m_frmCertificate.txtSTD.MaxLength = g_MaxCharByRow * 2 - 2
        m_frmCertificate.txtTRACE.MaxLength = g_MaxCharByRow * 3 - 3
        m_frmCertificate.txtENV.MaxLength = g_MaxCharByRow * 3 - 3
        m_frmCertificate.txtOBSERV.MaxLength = g_MaxCharByRow * 5 - 4
        m_frmCertificate.txtEXEC.MaxLength = 26


        ' Cancel closes whichever connections were opened and returns False with nothing written;
        ' objConn2 exists only when ret is True.
        If m_frmCertificate.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            If ret = True Then
                objConn2.Disconnect()
            End If
            objConn.Disconnect()
            Return False
        End If

        Dim sSQL As String

        ' New certificate: saves the incremented counter, then inserts a row with number No and
        ' the g_CertificateGUID prefix.
        If ret = True Then
            sSQL = "UPDATE M_RIGHTUSE SET "
            sSQL = sSQL & _
                "  ADMIN = '" & No & "'"
            sSQL = sSQL & " WHERE [OBJECT]= 'CERTIFICATE_COUNT'"
            objConn2.ExecuteSql(sSQL)
            objConn2.Disconnect()

            '証明書テーブル
            sSQL = "INSERT INTO T_CERTIFICATE"
            sSQL = sSQL & "(RELNO, SEQNO,"
            sSQL = sSQL & " C_NUMBER, CERTIFICATE,"
            sSQL = sSQL & " LABO_NAME, LABO_ADDRESS,"
            sSQL = sSQL & " STANDARD, TRACEABILITY,"
            sSQL = sSQL & " ENVIRONMENTAL, OBSERVATIONS, EXECUTOR)"
            sSQL = sSQL & " VALUES"
            sSQL = sSQL & " (" & RELNO & ", " & SEQNO & ","
            sSQL = sSQL & No & ", '" & g_CertificateGUID & "',"
            sSQL = sSQL & " '" & SqlText(m_frmCertificate.txtLABO_NAME.Text) & "','" & SqlText(m_frmCertificate.txtLABO_ADR.Text) & "',"
            sSQL = sSQL & " '" & SqlText(m_frmCertificate.txtSTD.Text) & "','" & SqlText(m_frmCertificate.txtTRACE.Text) & "',"
            sSQL = sSQL & " '" & SqlText(m_frmCertificate.txtENV.Text) & "','" & SqlText(m_frmCertificate.txtOBSERV.Text) & "',"
            sSQL = sSQL & " '" & SqlText(m_frmCertificate.txtEXEC.Text) & "')"

        Else
            ' Existing certificate: only the text columns change; its number stays as stored.
            sSQL = "UPDATE T_CERTIFICATE SET "
            sSQL = sSQL & " LABO_NAME = '" & SqlText(m_frmCertificate.txtLABO_NAME.Text) & "'"
            sSQL = sSQL & " ,LABO_ADDRESS = '" & SqlText(m_frmCertificate.txtLABO_ADR.Text) & "'"
            sSQL = sSQL & " ,STANDARD = '" & SqlText(m_frmCertificate.txtSTD.Text) & "'"
            sSQL = sSQL & " ,TRACEABILITY = '" & SqlText(m_frmCertificate.txtTRACE.Text) & "'"
            sSQL = sSQL & " ,ENVIRONMENTAL = '" & SqlText(m_frmCertificate.txtENV.Text) & "'"
            sSQL = sSQL & " ,OBSERVATIONS = '" & SqlText(m_frmCertificate.txtOBSERV.Text) & "'"
            sSQL = sSQL & " ,EXECUTOR = '" & SqlText(m_frmCertificate.txtEXEC.Text) & "'"
            sSQL = sSQL & " WHERE RELNO=" & RELNO & " AND SEQNO=" & SEQNO
        End If

        ' Runs the INSERT or UPDATE built above on the data-location connection.
        objConn.ExecuteSql(sSQL)
        objConn.Disconnect()

        ' Assigning to the function name sets the return value.
        CertificateSet = True

    End Function

    ''' <summary>
    ''' Runs CertificateSet on a fresh dialog, then prints the certificate in the language chosen on
    ''' it, restoring the UI culture afterwards.
    ''' </summary>
    Private Sub btnCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCertificate.Click
        Dim prevCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            m_frmCertificate = New frmCertificate
            If CertificateSet() = False Then
                ' Exit Try skips printing but still runs the Finally block, which disposes the
                ' dialog.
                Exit Try
            End If
            Dim Printer As String

            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                Printer = g_Setting.Printer
            Else
                Printer = ""
            End If
            Dim pd As Printing.PrintDocument
            pd = New Printing.PrintDocument()

            If Printer <> "" Then
                pd.PrinterSettings.PrinterName = Printer
            End If
            ' In hundredths of an inch: 0.8 inch at the sides, 1.2 at the top and 2.6 at the
            ' bottom.
            pd.DefaultPageSettings.Margins.Left = 80
            pd.DefaultPageSettings.Margins.Right = 80
            pd.DefaultPageSettings.Margins.Top = 120
            pd.DefaultPageSettings.Margins.Bottom = 260
            pd.DefaultPageSettings.Landscape = False


            ' The UI culture follows the language chosen on the form while printing. Afterwards it
            ' is set back to what it was before.
            If m_frmCertificate.rdoEng.Checked Then
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Else
                ' Any choice other than English prints with pt-BR.
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("pt-BR")
            End If

            pd.DocumentName = Application.ProductName

            'PrintPageイベントハンドラの追加
            AddHandler pd.PrintPage, AddressOf Certificate_Print
            Try
                ' Certificate_Print runs during this call on the same thread, so the culture set
                ' above applies to all of its drawing.
                pd.Print()
            Catch oEx As System.ComponentModel.Win32Exception
                Debug.WriteLine(oEx.ErrorCode)
            End Try

            ' Restored here and again in Finally, so the culture reverts whether or not printing
            ' throws.
            Thread.CurrentThread.CurrentUICulture = prevCulture

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim ErrMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(ErrMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Thread.CurrentThread.CurrentUICulture = prevCulture
            ' Safe to dispose here because Print has already finished drawing from the dialog's
            ' controls.
            If m_frmCertificate IsNot Nothing Then
                m_frmCertificate.Dispose()
            End If
            m_frmCertificate = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Draws the single-page certificate: an outer box 33 rows high, captions centred at x1 in the
    ''' left column, values from x2 rightwards, and a five-cell gas grid in the value area.
    ''' </summary>
    Private Sub Certificate_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim cnt_r As Integer = 1
        Dim fntTitle As New Font(SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
        Dim fntItem As New Font(SystemInformation.MenuFont.Name, 9, FontStyle.Regular)
        Dim fntItem_b As New Font(SystemInformation.MenuFont.Name, 8, FontStyle.Bold)
        Dim fntVal As New Font(SystemInformation.MenuFont.Name, 7, FontStyle.Regular)

        Dim brsPrint As New SolidBrush(Color.Black)

        Dim sfLeft As New StringFormat()
        sfLeft.Alignment = StringAlignment.Near

        Dim sfCenter As New StringFormat()
        sfCenter.Alignment = StringAlignment.Center

        Dim sfRight As New StringFormat()
        sfRight.Alignment = StringAlignment.Far

        ' Every row is a multiple of this height, the bold 8-point font height plus five, rounded.
        Dim print_h As Integer = CType(fntItem_b.GetHeight(e.Graphics) + 5, Integer)
        Dim Y_Axis As Single

        Dim rctTitle As Integer = 33 * print_h

        Dim penBold As New Pen(Color.Black, 2)
        Dim penThin As New Pen(Color.Black, 1)
        Dim penRed As New Pen(Color.Red, 1)
        Dim retrec As RectangleF


        ' The title is centred horizontally two rows above the top margin, outside the box.
        Dim Title As Single = e.MarginBounds.Top - 2 * print_h
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate01"), fntTitle, brsPrint, (e.MarginBounds.Right + e.MarginBounds.Left) / 2, Title, sfCenter)

        cnt_r = cnt_r + 3

        'Rectangle （最初の項目についてはボーダーを太めにする）
        cnt_r = 0
        ' Row 0 is the top of the outer box drawn with the bold pen.
        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawRectangle(penBold, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Width, rctTitle)

        Dim x1 As Single
        Dim x2 As Single
        Dim x3 As Single
        Dim y1 As Single
        Dim Y_Adjust As Single
        Dim Y_Adjust2 As Single


        '１項目の情報
        x1 = e.MarginBounds.Left + e.MarginBounds.Width * 0.15
        x2 = e.MarginBounds.Left + e.MarginBounds.Width * 0.3
        ' Y_Adjust drops text slightly below each rule; Y_Adjust2 indents left-aligned text from
        ' the vertical rules.
        Y_Adjust = 2.8
        Y_Adjust2 = 3
        y1 = e.MarginBounds.Width * 0.7
        x3 = x2 + y1 / 2

        'Rectangleの縦罫線
        e.Graphics.DrawLine(penBold, x2, Y_Axis, x2, e.MarginBounds.Top + rctTitle)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate02"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)
        e.Graphics.DrawString(m_frmCertificate.lblDate_val.Text, fntItem, brsPrint, x3, Y_Axis, sfCenter)

        'サービスレポート番号
        cnt_r = cnt_r + 1
        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)

        ' Name spans rows 1 to 2, so its caption is placed half a row down.
        Y_Axis = Y_Axis + print_h / 2 + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate03"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)

        ' One-line text is drawn at a point; text with a line break or longer than g_MaxCharByRow
        ' wraps inside a rectangle y1 wide and about two rows tall, which clips what does not fit.
        If InStr(m_frmCertificate.txtLABO_NAME.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtLABO_NAME.Text) <= g_MaxCharByRow Then

            ' rdoLeft chooses left alignment just right of x2; otherwise the text is centred on
            ' x3.
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, fntItem, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, fntItem, brsPrint, x3, Y_Axis, sfCenter)
            End If
        Else
            retrec.X = x2 + Y_Adjust2
            retrec.Y = CType(Y_Axis - print_h / 4 - Y_Adjust, Single)
            retrec.Width = y1
            retrec.Height = CType(print_h * 2 - print_h / 4 - Y_Adjust, Single)
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, fntItem, brsPrint, retrec, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_NAME.Text, fntItem, brsPrint, retrec, sfCenter)
            End If
        End If

        'サービスレポート住所
        cnt_r = cnt_r + 2

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + print_h / 2 + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate04"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)

        If InStr(m_frmCertificate.txtLABO_ADR.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtLABO_ADR.Text) <= g_MaxCharByRow Then

            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, fntItem, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, fntItem, brsPrint, x3, Y_Axis, sfCenter)
            End If

        Else
            retrec.X = x2 + Y_Adjust2
            retrec.Y = CType(Y_Axis - print_h / 4 - Y_Adjust, Single)
            retrec.Width = y1
            retrec.Height = CType(print_h * 2 - print_h / 4 - Y_Adjust, Single)
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, fntItem, brsPrint, retrec, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtLABO_ADR.Text, fntItem, brsPrint, retrec, sfCenter)
            End If
        End If

        '証明書番号
        cnt_r = cnt_r + 2

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + print_h / 2 + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate05"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)

        e.Graphics.DrawString(m_frmCertificate.lblNumber_val.Text, fntItem, brsPrint, x3, Y_Axis, sfCenter)

        'センサ種類
        cnt_r = cnt_r + 2

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Dim z2 As Single
        Dim z3 As Single

        ' z3 is one sixth of the value width, about 78 in the example above; z2 = x2 + 3 * z3 is
        ' the middle of the value area.
        z3 = y1 / 6
        z2 = x2 + z3 * 3

        ' Vertical rule from row 7 to row 12 separating the small device captions from their
        ' values.
        e.Graphics.DrawLine(penThin, x2 + z3, Y_Axis, x2 + z3, e.MarginBounds.Top + 12 * print_h)

        Y_Axis = Y_Axis + Y_Adjust

        ' Small captions sit at the left of the value area and the values start one z3 further
        ' right.
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate07"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblSerial_val.Text, fntItem, brsPrint, x2 + z3 + Y_Adjust2, Y_Axis, sfLeft)

        'シリアル番号
        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate08"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblManu_val.Text, fntItem, brsPrint, x2 + z3 + Y_Adjust2, Y_Axis, sfLeft)

        'メーカー
        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate09"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblModel_val.Text, fntItem, brsPrint, x2 + z3 + Y_Adjust2, Y_Axis, sfLeft)

        '機種
        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate10"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblStation_val.Text, fntItem, brsPrint, x2 + z3 + Y_Adjust2, Y_Axis, sfLeft)

        'ステーションID
        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h

        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate11"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblUser_val.Text, fntItem, brsPrint, x2 + z3 + Y_Adjust2, Y_Axis, sfLeft)

        'ユーザID
        cnt_r = cnt_r + 1

        '業者
        Y_Axis = e.MarginBounds.Top + cnt_r * print_h

        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        'ｾﾝｻ項目
        Y_Axis = e.MarginBounds.Top + 9 * print_h + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate06"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)

        ' Standard caption rectangle spans the caption column across rows 12 to 13.
        retrec.X = e.MarginBounds.Left
        retrec.Y = CType(Y_Axis + print_h / 2 - Y_Adjust, Single)
        retrec.Width = x2 - e.MarginBounds.Left
        retrec.Height = CType(print_h * 2 - print_h / 2 + Y_Adjust, Single)
        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate15"), fntItem_b, brsPrint, retrec, sfCenter)

        If InStr(m_frmCertificate.txtSTD.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtSTD.Text) <= g_MaxCharByRow Then


            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, fntItem, brsPrint, x2 + Y_Adjust2, Y_Axis + CType(print_h / 2, Single) + Y_Adjust, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, fntItem, brsPrint, x3, Y_Axis + CType(print_h / 2, Single) + Y_Adjust, sfCenter)
            End If
        Else
            retrec.X = x2 + Y_Adjust2
            retrec.Y = CType(Y_Axis + (print_h / 4), Single)
            retrec.Width = y1
            retrec.Height = CType(print_h * 2 - print_h / 4 - Y_Adjust, Single)
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, fntItem, brsPrint, retrec, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtSTD.Text, fntItem, brsPrint, retrec, sfCenter)
            End If
        End If

        'センサ
        cnt_r = cnt_r + 2

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)

        ' English starts the caption rectangle one row down with two rows of height; other
        ' languages start half a row down with two and a half rows.
        If m_frmCertificate.rdoEng.Checked Then
            retrec = New RectangleF(e.MarginBounds.Left, Y_Axis + print_h, x2 - e.MarginBounds.Left, print_h * 3 - print_h)
            e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate16"), fntItem_b, brsPrint, retrec, sfCenter)
        Else
            retrec = New RectangleF(e.MarginBounds.Left, CType(Y_Axis + print_h / 2 - Y_Adjust, Single), x2 - e.MarginBounds.Left, CType(print_h * 3 - print_h / 2, Single))
            e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate16"), fntItem_b, brsPrint, retrec, sfCenter)
        End If

        If InStr(m_frmCertificate.txtTRACE.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtTRACE.Text) <= g_MaxCharByRow Then

            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, fntItem, brsPrint, x2 + Y_Adjust2, Y_Axis + print_h + Y_Adjust, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, fntItem, brsPrint, x3, Y_Axis + print_h + Y_Adjust, sfCenter)
            End If
        Else
            retrec.X = x2 + Y_Adjust2
            retrec.Y = CType(Y_Axis + print_h / 2 - Y_Adjust, Single)
            retrec.Width = y1
            retrec.Height = CType(print_h * 3 - print_h / 2 + Y_Adjust, Single)
            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, fntItem, brsPrint, retrec, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtTRACE.Text, fntItem, brsPrint, retrec, sfCenter)
            End If
        End If

        'ガス名
        cnt_r = cnt_r + 3
        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)
        ' Rule at x2 + 2 * z3 from row 17 to 22; with the rules at 3, 4 and 5 z3 drawn below, the
        ' caption cell is two z3 wide and each gas column one z3.
        e.Graphics.DrawLine(penThin, x2 + z3 * 2, Y_Axis, x2 + z3 * 2, e.MarginBounds.Top + 22 * print_h)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate18"), fntVal, brsPrint, x2 + z3, Y_Axis, sfCenter)

        ' Gas names are centred in their column, half a z3 in from its left rule.
        e.Graphics.DrawString(m_frmCertificate.lblGas1.Text, fntVal, brsPrint, x2 + z3 * 2 + z3 / 2, Y_Axis, sfCenter)

        e.Graphics.DrawString(m_frmCertificate.lblGas2.Text, fntVal, brsPrint, x2 + z3 * 3 + z3 / 2, Y_Axis, sfCenter)

        e.Graphics.DrawString(m_frmCertificate.lblGas3.Text, fntVal, brsPrint, x2 + z3 * 4 + z3 / 2, Y_Axis, sfCenter)

        e.Graphics.DrawString(m_frmCertificate.lblGas4.Text, fntVal, brsPrint, x2 + z3 * 5 + z3 / 2, Y_Axis, sfCenter)


        'ガスレンジ 
        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h

        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate19"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        ' Range, Cons, Before and After values are left-aligned just inside each gas column.
        e.Graphics.DrawString(m_frmCertificate.lblGas1Range.Text, fntVal, brsPrint, x2 + z3 * 2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas2Range.Text, fntVal, brsPrint, x2 + z3 * 3 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas3Range.Text, fntVal, brsPrint, x2 + z3 * 4 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas4Range.Text, fntVal, brsPrint, x2 + z3 * 5 + Y_Adjust2, Y_Axis, sfLeft)


        '単位
        cnt_r = cnt_r + 1
        Y_Axis = e.MarginBounds.Top + cnt_r * print_h

        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate20"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas1Cons.Text, fntVal, brsPrint, x2 + z3 * 2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas2Cons.Text, fntVal, brsPrint, x2 + z3 * 3 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas3Cons.Text, fntVal, brsPrint, x2 + z3 * 4 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas4Cons.Text, fntVal, brsPrint, x2 + z3 * 5 + Y_Adjust2, Y_Axis, sfLeft)

        '調整前
        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h

        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate21"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas1Before.Text, fntVal, brsPrint, x2 + z3 * 2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas2Before.Text, fntVal, brsPrint, x2 + z3 * 3 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas3Before.Text, fntVal, brsPrint, x2 + z3 * 4 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas4Before.Text, fntVal, brsPrint, x2 + z3 * 5 + Y_Adjust2, Y_Axis, sfLeft)

        '調整後
        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Y_Axis = Y_Axis + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate22"), fntVal, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas1After.Text, fntVal, brsPrint, x2 + z3 * 2 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas2After.Text, fntVal, brsPrint, x2 + z3 * 3 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas3After.Text, fntVal, brsPrint, x2 + z3 * 4 + Y_Adjust2, Y_Axis, sfLeft)

        e.Graphics.DrawString(m_frmCertificate.lblGas4After.Text, fntVal, brsPrint, x2 + z3 * 5 + Y_Adjust2, Y_Axis, sfLeft)

        cnt_r = cnt_r + 1

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, x2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        Dim i As Integer

        ' Rules between the gas columns, rows 17 to 22.
        For i = 3 To 5
            e.Graphics.DrawLine(penThin, x2 + z3 * i, e.MarginBounds.Top + 17 * print_h, x2 + z3 * i, e.MarginBounds.Top + 22 * print_h)
        Next

        '校正基準
        Y_Axis = e.MarginBounds.Top + 19 * print_h + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate17"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)


        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)


        ' Environment rows 22 to 24, so its caption sits one row down.
        Y_Axis = Y_Axis + print_h + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate23"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)

        If InStr(m_frmCertificate.txtENV.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtENV.Text) <= g_MaxCharByRow Then

            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, fntItem, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, fntItem, brsPrint, x3, Y_Axis, sfCenter)
            End If
        Else
            retrec.X = x2 + Y_Adjust2
            ' The wrap rectangle starts one row above the caption line so it covers the three
            ' rows.
            retrec.Y = Y_Axis - print_h + Y_Adjust
            retrec.Width = y1
            retrec.Height = CType(print_h * 3 - print_h / 2 + Y_Adjust, Single)

            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, fntItem, brsPrint, retrec, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtENV.Text, fntItem, brsPrint, retrec, sfCenter)
            End If
        End If

        cnt_r = cnt_r + 3

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        e.Graphics.DrawLine(penThin, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)

        ' Observations rows 25 to 29, so the caption sits two rows down.
        Y_Axis = Y_Axis + print_h * 2 + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate24"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)


        If InStr(m_frmCertificate.txtOBSERV.Text, vbNewLine) = 0 And Len(m_frmCertificate.txtOBSERV.Text) <= g_MaxCharByRow Then

            If m_frmCertificate.rdoLeft.Checked Then

                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, fntItem, brsPrint, x2 + Y_Adjust2, Y_Axis, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, fntItem, brsPrint, x3, Y_Axis, sfCenter)
            End If

        Else
            retrec.X = x2 + Y_Adjust2
            ' The wrap rectangle starts two rows above the caption line and is about five rows
            ' tall.
            retrec.Y = Y_Axis - print_h * 2 + Y_Adjust
            retrec.Width = y1
            retrec.Height = CType(print_h * 5 - print_h / 2 - Y_Adjust, Single)

            If m_frmCertificate.rdoLeft.Checked Then
                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, fntItem, brsPrint, retrec, sfLeft)
            Else
                e.Graphics.DrawString(m_frmCertificate.txtOBSERV.Text, fntItem, brsPrint, retrec, sfCenter)
            End If
        End If

        cnt_r = cnt_r + 5

        Y_Axis = e.MarginBounds.Top + cnt_r * print_h

        ' Bold rule at row 30 and a bold vertical at z2 down to the box bottom; the executor text
        ' goes in the right-hand part.
        e.Graphics.DrawLine(penBold, e.MarginBounds.Left, Y_Axis, e.MarginBounds.Right, Y_Axis)
        e.Graphics.DrawLine(penBold, z2, Y_Axis, z2, e.MarginBounds.Top + rctTitle)

        Y_Axis = Y_Axis + print_h + Y_Adjust

        e.Graphics.DrawString(g_ClsAppMessage.GetMessage("Certificate25"), fntItem_b, brsPrint, x1, Y_Axis, sfCenter)

        cnt_r = cnt_r + 2
        Y_Axis = e.MarginBounds.Top + cnt_r * print_h
        ' The executor text is drawn just below this thin rule at row 32, centred between z2 and
        ' the right margin unless left alignment is chosen.
        e.Graphics.DrawLine(penThin, z2, Y_Axis, e.MarginBounds.Right, Y_Axis)

        If m_frmCertificate.rdoLeft.Checked Then
            e.Graphics.DrawString(m_frmCertificate.txtEXEC.Text, fntItem, brsPrint, z2 + Y_Adjust2, Y_Axis, sfLeft)
        Else
            e.Graphics.DrawString(m_frmCertificate.txtEXEC.Text, fntItem, brsPrint, z2 + (e.MarginBounds.Right - z2) / 2, Y_Axis, sfCenter)
        End If

        Y_Axis = Y_Axis + print_h + Y_Adjust
        ' Fixed page marker, since the certificate always prints on one page.
        e.Graphics.DrawString("1/1", fntItem_b, brsPrint, CType(e.MarginBounds.Left + e.MarginBounds.Width / 2, Single), Y_Axis, sfCenter)

    End Sub
#End Region
End Class
