Imports DockingE2.General

''' <summary>
''' The snapshot window that frmLog opens on a snapshot (FINAL_RESULT) or leak snapshot
''' (FINAL_JUDGE) entry. It lists every SNAPSHOT row (or LEAK row for a bump-type log) of the
''' LOG_HEAD record LogID, one line per snapshot with each enabled sensor's value and status.
''' </summary>
Public Class frmSnap
    Inherits System.Windows.Forms.Form

    ''' <summary>CALIBRATION shows the SNAPSHOT table, BUMP the LEAK table.</summary>
    Friend LogType As LOGS
    ''' <summary>LOG_HEAD.SEQNO of the entry, the RELNO of its snapshot rows.</summary>
    Public LogID As String
    ''' <summary>
    ''' Only used in the window title, between the title text and LogSamDate.
    ''' </summary>
    Public LogSerialNo As String
    ''' <summary>LOG_HEAD.NAMES of the entry.</summary>
    Public LogSamID As String
    ''' <summary>
    ''' Starts the window title, before the snapshot or leak title text.
    ''' </summary>
    Public LogModel As String
    ''' <summary>
    ''' Ends the window title as given; the form does not format it as a date.
    ''' </summary>
    Public LogSamDate As String

#Region " Designer "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents lvwSnap As System.Windows.Forms.ListView
    Friend WithEvents pnlButton As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button

    ''' <summary>
    ''' The public fields are read only in Load, so the caller must set them after construction and
    ''' before the window is shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lvwSnap = New System.Windows.Forms.ListView
        Me.pnlButton = New System.Windows.Forms.Panel
        Me.btnClose = New System.Windows.Forms.Button
        Me.pnlButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwSnap
        '
        Me.lvwSnap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwSnap.FullRowSelect = True
        Me.lvwSnap.GridLines = True
        Me.lvwSnap.HideSelection = False
        Me.lvwSnap.Name = "lvwSnap"
        Me.lvwSnap.TabIndex = 0
        Me.lvwSnap.View = System.Windows.Forms.View.Details
        '
        'pnlButton
        '
        Me.pnlButton.Controls.Add(Me.btnClose)
        Me.pnlButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButton.Name = "pnlButton"
        Me.pnlButton.Size = New System.Drawing.Size(640, 44)
        Me.pnlButton.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(532, 6)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Close"
        '
        'frmSnap
        '
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(640, 360)
        Me.Controls.Add(Me.lvwSnap)
        Me.Controls.Add(Me.pnlButton)
        Me.Name = "frmSnap"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnlButton.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

#End Region

    ''' <summary>
    ''' Builds the title and fills the list. Any exception is written to the application log with
    ''' its stack trace and reported with a generic error box, but the window stays open with
    ''' whatever rows were already added.
    ''' </summary>
    Private Sub frmSnap_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Font = g_Setting.Font
            If LogType = LOGS.BUMP Then
                Me.Text = LogModel & " " & g_ClsAppMessage.GetMessage("String080")
            Else
                Me.Text = LogModel & " " & g_ClsAppMessage.GetMessage("String070")
            End If
            Me.Text = Me.Text & " " & LogSerialNo & " " & LogSamDate

            RefreshSnapList()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fills lvwSnap: No, date, then for each sensor enabled in the first row its value (headed by
    ''' name, full scale and unit) and its status (the MODE for a leak snapshot).
    ''' </summary>
    Private Sub RefreshSnapList()
        ' Starts as Nothing so the Finally block can tell whether a connection was ever opened.
        Dim con As OleDbCon = Nothing
        Dim rd As OleDb.OleDbDataReader
        Dim gasNos() As Integer
        Dim table As String
        ' Gas numbers whose columns came from the first row. Later rows are read only for these
        ' numbers, whatever their own ENABLE flags hold.
        Dim enabled As New List(Of Integer)
        ' One-based row number shown in the first column; the value 1 also marks the first row,
        ' which builds the sensor headers.
        Dim no As Integer = 1

        ' A leak log reads only the GAS4 columns of LEAK, while a calibration log reads GAS1 to
        ' GAS5 of SNAPSHOT.
        If LogType = LOGS.BUMP Then
            table = "LEAK"
            gasNos = New Integer() {4}
        Else
            table = "SNAPSHOT"
            gasNos = New Integer() {1, 2, 3, 4, 5}
        End If

        lvwSnap.BeginUpdate()
        Try
            ' Clear removes columns as well as items, so every refresh rebuilds the headers from
            ' scratch.
            lvwSnap.Clear()
            lvwSnap.Columns.Add(g_ClsAppMessage.GetMessage("String121"), 50, HorizontalAlignment.Right)
            lvwSnap.Columns.Add(g_ClsAppMessage.GetMessage("String122"), 150, HorizontalAlignment.Left)

            con = New OleDbCon(g_Setting.DataLocation, MDB_PASSWORD, SQL_RETRY_INTERVAL, SQL_RETRY_TIMES)
            ' LogID is the list's numeric ID column, given as the number RELNO holds.
            rd = con.SelectSql("SELECT * FROM " & table & " WHERE RELNO = ? ORDER BY DATES, SEQNO", CInt(LogID))
            ' With no matching rows the list keeps only the No and date columns and has no items.
            Do While rd.Read()
                Dim g As String
                If no = 1 Then
                    ' The sensor columns follow the first snapshot's settings.
                    For Each n As Integer In gasNos
                        g = "GAS" & CStr(n)
                        ' A DBNull ENABLE counts as 0, so that sensor gets no columns.
                        If CBool(g_ClsStringHandler.DBNull2Zero(rd.GetValue(rd.GetOrdinal(g & "ENABLE")))) Then
                            enabled.Add(n)
                            lvwSnap.Columns.Add(g_ClsStringHandler.DBNull2NullStr(rd.GetValue(rd.GetOrdinal(g & "NAME"))) & "(" & _
                                Format(rd.GetValue(rd.GetOrdinal(g & "FULL")), g_ClsOther.GasValueFormat(rd.GetValue(rd.GetOrdinal(g & "POINT")))) & _
                                g_ClsStringHandler.DBNull2NullStr(rd.GetValue(rd.GetOrdinal(g & "UNIT"))) & ")", 100, HorizontalAlignment.Center)
                            ' Unheaded status column paired with each value column. For example,
                            ' three enabled sensors give 2 + 3 × 2 = 8 columns, which matches the
                            ' subitems added per row.
                            lvwSnap.Columns.Add("", 80, HorizontalAlignment.Center)
                        End If
                    Next
                End If

                Dim item As ListViewItem = lvwSnap.Items.Add(CStr(no))
                ' Needed so the BackColor set on the status subitem shows; otherwise the item's
                ' own style would paint every subitem.
                item.UseItemStyleForSubItems = False
                item.SubItems.Add(Format(rd.GetValue(rd.GetOrdinal("DATES")), "G"))
                For Each n As Integer In enabled
                    g = "GAS" & CStr(n)
                    Dim value As Object = rd.GetValue(rd.GetOrdinal(g & "VAL"))
                    Dim point As Integer = CInt(g_ClsStringHandler.DBNull2Zero(rd.GetValue(rd.GetOrdinal(g & "POINT"))))
                    ' As the log header shows a snapshot value: checked against full scale, then
                    ' formatted with its unit when it is a number.
                    Dim text As String = g_ClsOther.CheckGasFullScale_(value, rd.GetValue(rd.GetOrdinal(g & "FULL")))
                    ' A non-numeric result from the full-scale check is shown as it is, without a
                    ' unit.
                    If IsNumeric(text) Then
                        text = g_ClsOther.GasValueAtFormat(value, point, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False) & _
                            g_ClsStringHandler.DBNull2NullStr(rd.GetValue(rd.GetOrdinal(g & "UNIT")))
                    End If
                    item.SubItems.Add(text)
                    If LogType = LOGS.BUMP Then
                        ' MODE is a single column per row, so in a leak log it fills the status
                        ' column of the one GAS4 sensor.
                        item.SubItems.Add(g_ClsStringHandler.DBNull2NullStr(rd.GetValue(rd.GetOrdinal("MODE"))))
                    Else
                        Dim sts As Object = g_ClsOther.SnapDataSts(rd.GetValue(rd.GetOrdinal(g & "STS")))
                        item.SubItems.Add(g_ClsOther.GasValueAtFormat(sts, point, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)).BackColor = g_ClsOther.EventColor(sts)
                    End If
                Next
                no += 1
            Loop
            rd.Close()

            For Each col As ColumnHeader In lvwSnap.Columns
                ' A width of -2 makes the list view size each column to its heading once all rows
                ' are in.
                col.Width = -2
            Next
        Finally
            ' In the Finally block so the list repaints even when reading fails part way.
            lvwSnap.EndUpdate()
            ' Disconnect runs only when the connection object was created.
            If Not con Is Nothing Then con.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' btnClose is also the CancelButton with DialogResult Cancel. Setting DialogResult does not
    ''' close a window shown modelessly, so Close is called here.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
