Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq

''' <summary>
''' The EAGLE2 window's user conversion table and the user rows of its PID high and low range
''' tables, exported to CSV files through the Save dialog and imported back through the Open
''' dialog (in edit mode, where the import buttons are enabled).
''' </summary>
Partial Public Class DeviceTests

    ''' <summary>
    ''' The five user conversions are written one line each (number, name, long name, factor,
    ''' 1st, 2nd, ratio, carrier); a long name with a comma widens its line. After the grid was
    ''' changed, importing the file puts every value back, and every cell passes the import's check.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_UserConversionTableExportsAndImportsAsCsv()
        Dim dev As EAGLE2 = NewEagle2()
        For i As Integer = 0 To 4
            dev.UserConv.Read(i).Sname = "U" & (i + 1)
            dev.UserConv.Read(i).Lname = If(i = 2, "ISO,HEX MIX", "USER GAS " & (i + 1))
            dev.UserConv.Read(i).factor = 1.5F + i
            dev.ConvInfo.Read(i + 30).Warn = 200
            dev.ConvInfo.Read(i + 30).Alarm = 500
            dev.ConvInfo.Read(i + 30).Ratio = 1000 * (i + 1)
            dev.ConvInfo.Read(i + 30).type = If(i = 1, 1, 0)
        Next
        Dim id As Integer = InsertLogRow(dev, "E2TBL000000000000001", "EAGLE2")
        Dim folder As String = IO.Path.GetDirectoryName(m_LogDb)
        Dim csv As String = IO.Path.Combine(folder, "UserConversion.csv")

        Dim before() As String = Nothing
        Dim after() As String = Nothing
        Dim colours As New List(Of Color)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         f.ToEditMode()
                         before = GridText(f.dgvUserdefine)
                         m_OnModal = AnswerFileDialog(csv)
                         CallPrivate(Of Object)(f, "btnConvExport_Click", f.btnConvExport, EventArgs.Empty)

                         f.dgvUserdefine.Item(1, 0).Value = "XX"
                         f.dgvUserdefine.Item(2, 2).Value = "CHANGED"
                         f.dgvUserdefine.Item(3, 3).Value = "9.99"
                         f.dgvUserdefine.Item(7, 4).Value = "ME"
                         m_OnModal = AnswerFileDialog(csv)
                         CallPrivate(Of Object)(f, "btnConvImport_Click", f.btnConvImport, EventArgs.Empty)
                         m_OnModal = Nothing

                         after = GridText(f.dgvUserdefine)
                         For Each r As DataGridViewRow In f.dgvUserdefine.Rows
                             For c As Integer = 1 To 7
                                 colours.Add(r.Cells(c).Style.BackColor)
                             Next
                         Next
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Assert.Equal(New String() {
            "1,U1,USER GAS 1,1.50,200,500,1000,Normal",
            "2,U2,USER GAS 2,2.50,200,500,2000,ME",
            "3,U3,ISO,HEX MIX,3.50,200,500,3000,Normal",
            "4,U4,USER GAS 4,4.50,200,500,4000,Normal",
            "5,U5,USER GAS 5,5.50,200,500,5000,Normal"}, IO.File.ReadAllLines(csv))
        Assert.Equal("3|U3|ISO,HEX MIX|3.50|200|500|3000|Normal", before(2))
        Assert.Equal(before, after)
        Assert.All(colours, Sub(c) Assert.Equal(Color.White, c))
    End Sub

    ''' <summary>
    ''' The PID high and low range tables each export their user row (row 17, the only one the
    ''' user sets) as one line of 13 fields; a long name with a comma widens it. After the row
    ''' was changed, importing the file puts it back, and its cells pass the import's check.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_PidRangeUserRowsExportAndImportAsCsv()
        Dim dev As EAGLE2 = NewEagle2()
        For i As Integer = 0 To 16
            With dev.PIDtable.Read(i)
                .Name = "P" & (i + 1)
                .LongName = If(i = 16, "PID,USER GAS", "PID GAS " & (i + 1))
                ' High range (0): 1000 ppm in steps of 1; low range (1): 100.0 ppm in steps of 0.1.
                .FullScale(0) = 1000 : .Point(0) = 0 : .Digit(0) = 1 : .Unit(0) = "ppm"
                .Warn(0) = 100 : .Alarm(0) = 200 : .Stel(0) = 150 : .Twa(0) = 50 : .AutoCal(0) = 500 : .Factor(0) = 0.6F
                .FullScale(1) = 100 : .Point(1) = 1 : .Digit(1) = 0.1F : .Unit(1) = "ppm"
                .Warn(1) = 10 : .Alarm(1) = 20 : .Stel(1) = 15 : .Twa(1) = 5 : .AutoCal(1) = 50 : .Factor(1) = 2.5F
            End With
        Next
        Dim id As Integer = InsertLogRow(dev, "E2TBL000000000000002", "EAGLE2")
        Dim folder As String = IO.Path.GetDirectoryName(m_LogDb)
        Dim highCsv As String = IO.Path.Combine(folder, "PID_High17.csv")
        Dim lowCsv As String = IO.Path.Combine(folder, "PID_Low17.csv")

        Dim before As New Dictionary(Of String, String())
        Dim after As New Dictionary(Of String, String())
        Dim red As New List(Of String)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         f.ToEditMode()
                         before("high") = GridText(f.dgvHighRange)
                         before("low") = GridText(f.dgvLowRange)
                         m_OnModal = AnswerFileDialog(highCsv)
                         CallPrivate(Of Object)(f, "btnPIDHighExport_Click", f.btnPIDHighExport, EventArgs.Empty)
                         m_OnModal = AnswerFileDialog(lowCsv)
                         CallPrivate(Of Object)(f, "btnPIDLowExport_Click", f.btnPIDLowExport, EventArgs.Empty)

                         For Each g As DataGridView In New DataGridView() {f.dgvHighRange, f.dgvLowRange}
                             g.Item(2, 16).Value = "CHANGED"
                             g.Item(8, 16).Value = "99"
                             g.Item(12, 16).Value = "9.99"
                         Next
                         m_OnModal = AnswerFileDialog(highCsv)
                         CallPrivate(Of Object)(f, "btnPIDHighImport_Click", f.btnPIDHighImport, EventArgs.Empty)
                         m_OnModal = AnswerFileDialog(lowCsv)
                         CallPrivate(Of Object)(f, "btnPIDLowImport_Click", f.btnPIDLowImport, EventArgs.Empty)
                         m_OnModal = Nothing

                         after("high") = GridText(f.dgvHighRange)
                         after("low") = GridText(f.dgvLowRange)
                         For Each g As DataGridView In New DataGridView() {f.dgvHighRange, f.dgvLowRange}
                             For c As Integer = 1 To 12
                                 If g.Item(c, 16).Style.BackColor = Color.Red OrElse g.Item(c, 16).Style.ForeColor = Color.Red Then red.Add(g.Name & " " & c)
                             Next
                         Next
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Assert.Equal(New String() {"17,P17,PID,USER GAS,1000,1/1,ppm,1,100,200,150,50,500,0.60"}, IO.File.ReadAllLines(highCsv))
        Assert.Equal(New String() {"17,P17,PID,USER GAS,100.0,1/10,ppm,0.1,10.0,20.0,15.0,5.0,50.0,2.50"}, IO.File.ReadAllLines(lowCsv))
        Assert.Equal(before("high"), after("high"))
        Assert.Equal(before("low"), after("low"))
        Assert.Empty(red)
    End Sub

    ''' <summary>
    ''' The import checks every user conversion it reads, the first line's too: a name longer than
    ''' 3 characters and a factor above 25 are marked red (which the save refuses), accepted values
    ''' are rewritten in their display form (factor "1.5" as "1.50", carrier 1.3 as "ME").
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_ImportedConversionsTheDetectorCannotTakeAreMarkedRed()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TBL000000000000003", "EAGLE2")
        Dim folder As String = IO.Path.GetDirectoryName(m_LogDb)
        Dim csv As String = IO.Path.Combine(folder, "UserConversion.csv")
        Dim lines As New List(Of String) From {"1,ABCD,GAS 1,30,200,500,1000,1.3", "2,U2,GAS 2,1.5,200,500,1000,Normal"}
        For i As Integer = 3 To 5
            lines.Add(i & ",U" & i & ",GAS " & i & ",1.00,200,500,1000,Normal")
        Next
        IO.File.WriteAllLines(csv, lines)

        Dim texts As New List(Of String)
        Dim colours As New List(Of Color)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         f.ToEditMode()
                         m_OnModal = AnswerFileDialog(csv)
                         CallPrivate(Of Object)(f, "btnConvImport_Click", f.btnConvImport, EventArgs.Empty)
                         m_OnModal = Nothing
                         For Each cell As Point In New Point() {New Point(1, 0), New Point(3, 0), New Point(7, 0), New Point(1, 1), New Point(3, 1)}
                             texts.Add(CStr(f.dgvUserdefine.Item(cell.X, cell.Y).Value))
                             colours.Add(f.dgvUserdefine.Item(cell.X, cell.Y).Style.BackColor)
                         Next
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Assert.Equal(New String() {"ABCD", "30", "ME", "U2", "1.50"}, texts.ToArray())
        Assert.Equal(New Color() {Color.Red, Color.Red, Color.White, Color.White, Color.White}, colours.ToArray())
    End Sub

    <Fact>
    Public Sub Eagle2Window_ConversionWithEmptyPpm_IsMarkedRedNotCrashing()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2TBL000000000000004", "EAGLE2")
        Dim csv As String = IO.Path.Combine(IO.Path.GetDirectoryName(m_LogDb), "UserConversion.csv")
        Dim lines As New List(Of String) From {"1,U1,GAS 1,1.00,200,500,,Normal"}
        For i As Integer = 2 To 5
            lines.Add(i & ",U" & i & ",GAS " & i & ",1.00,200,500,1000,Normal")
        Next
        IO.File.WriteAllLines(csv, lines)

        Dim colours As New List(Of Color)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         f.ToEditMode()
                         m_OnModal = AnswerFileDialog(csv)
                         CallPrivate(Of Object)(f, "btnConvImport_Click", f.btnConvImport, EventArgs.Empty)
                         m_OnModal = Nothing
                         For c As Integer = 4 To 6
                             colours.Add(f.dgvUserdefine.Item(c, 0).Style.BackColor)
                         Next
                         colours.Add(f.dgvUserdefine.Item(4, 1).Style.BackColor)
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Assert.Equal(New Color() {Color.Red, Color.Red, Color.Red, Color.White}, colours.ToArray())
    End Sub

    ''' <summary>Each row of a grid as its cells' texts joined by "|".</summary>
    Private Shared Function GridText(ByVal grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)))).ToArray()
    End Function

End Class
