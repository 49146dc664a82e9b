Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing

''' <summary>
''' The station and user lists of the EAGLE2 and GX-2012 windows, exported to CSV files through
''' the Save dialog and imported back through the Open dialog (in edit mode, where the import
''' buttons are enabled).
''' </summary>
Partial Public Class DeviceTests

    ''' <summary>
    ''' The EAGLE2 window writes one "number,name" line per row of each list; after the grid and the
    ''' station and user combo boxes were changed, importing the files puts the names back in both
    ''' and selects the first entry.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_StationAndUserListsExportAndImportAsCsv()
        ' The id returned by InsertLogRow is the row that frmDevice(id) opens, so the window shows
        ' this EAGLE2's lists.
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2CSV000000000000001", "EAGLE2")
        ' Both CSV files go in the folder of m_LogDb, and each test writes its own Station.csv
        ' there.
        Dim folder As String = IO.Path.GetDirectoryName(m_LogDb)
        Dim stationCsv As String = IO.Path.Combine(folder, "Station.csv")
        Dim userCsv As String = IO.Path.Combine(folder, "User.csv")

        ' The delegate only gathers values into before, after and selected; the assertions run
        ' after RunOnSta returns, outside the Using block.
        Dim before As New Dictionary(Of String, String())
        Dim after As New Dictionary(Of String, String())
        Dim selected As New List(Of Integer)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         ' Edit mode comes first because the import buttons are enabled only
                         ' there.
                         f.ToEditMode()
                         before("station") = ColumnText(f.dgvStation)
                         before("user") = ColumnText(f.dgvUser)
                         ' Each click opens a file dialog, so m_OnModal is set just before that
                         ' click and answers the dialog with the given path; each of the four
                         ' clicks gets its own answer.
                         m_OnModal = AnswerFileDialog(stationCsv)
                         ' CallPrivate invokes the private handler by name, with the button as
                         ' sender and EventArgs.Empty.
                         CallPrivate(Of Object)(f, "btnStationExport_Click", f.btnStationExport, EventArgs.Empty)
                         m_OnModal = AnswerFileDialog(userCsv)
                         CallPrivate(Of Object)(f, "btnUserExport_Click", f.btnUserExport, EventArgs.Empty)

                         ' Rows 0 and 127 are the first and last of the 128 station rows, and row
                         ' 31 is the last of the 32 user rows. Removing combo item 31 means the
                         ' import must re-add an entry, not just overwrite one.
                         f.dgvStation.Item(1, 0).Value = "CHANGED"
                         f.dgvStation.Item(1, 127).Value = "CHANGED"
                         f.cmbStationID.Items(0) = "CHANGED"
                         f.dgvUser.Item(1, 31).Value = "CHANGED"
                         f.cmbUserID.Items.RemoveAt(31)
                         m_OnModal = AnswerFileDialog(stationCsv)
                         CallPrivate(Of Object)(f, "btnStationImport_Click", f.btnStationImport, EventArgs.Empty)
                         m_OnModal = AnswerFileDialog(userCsv)
                         CallPrivate(Of Object)(f, "btnUserImport_Click", f.btnUserImport, EventArgs.Empty)
                         ' Cleared once the four dialogs have been answered.
                         m_OnModal = Nothing

                         after("station") = ColumnText(f.dgvStation)
                         after("user") = ColumnText(f.dgvUser)
                         ' The items are turned into strings with CStr so they can be compared
                         ' with the grid text in the assertions.
                         after("stationCombo") = f.cmbStationID.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray()
                         after("userCombo") = f.cmbUserID.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray()
                         ' Both indexes are expected to be 0, the first entry, after the import.
                         selected.Add(f.cmbStationID.SelectedIndex)
                         selected.Add(f.cmbUserID.SelectedIndex)
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Dim stationLines() As String = IO.File.ReadAllLines(stationCsv)
        Dim userLines() As String = IO.File.ReadAllLines(userCsv)
        ' ReadAllLines does not count a trailing newline. So 128 and 32 lines mean one line per
        ' row, with no header line.
        Assert.Equal(128, stationLines.Length)
        Assert.Equal(32, userLines.Length)
        ' A line is the 1-based row number, a comma, and the name as the grid holds it, padded to
        ' 16. For example, "1," is followed by "ST1" and 13 spaces.
        Assert.Equal("1," & "ST1".PadRight(16), stationLines(0))
        Assert.Equal("128," & "ST128".PadRight(16), stationLines(127))
        Assert.Equal("32," & "US32".PadRight(16), userLines(31))
        Assert.Equal(before("station"), after("station"))
        Assert.Equal(before("user"), after("user"))
        ' The grid's column before export must equal the combo items after import, one for one,
        ' including the restored item 31.
        Assert.Equal(before("station"), after("stationCombo"))
        Assert.Equal(before("user"), after("userCombo"))
        Assert.Equal(New Integer() {0, 0}, selected.ToArray())
    End Sub

    ''' <summary>
    ''' The GX-2012 window's lists hold 128 stations and 128 users; both files are written whole
    ''' and read back whole. The combo boxes hold the lists read from the detector and stay as
    ''' they were.
    ''' </summary>
    <Fact>
    Public Sub Gx2012Window_StationAndUserListsExportAndImportAsCsv()
        ' The GX2012 is filled directly through StationID.Read.List and UserID.Read.List rather
        ' than from a log row.
        Dim dev As New GX2012
        For i As Integer = 0 To 127
            ' For i = 0 this gives "GS1" followed by 13 spaces; for i = 127 it gives "GS128"
            ' followed by 11 spaces.
            dev.StationID.Read.List(i) = ("GS" & (i + 1)).PadRight(16)
            dev.UserID.Read.List(i) = ("GU" & (i + 1)).PadRight(16)
        Next
        Dim id As Integer = InsertLogRow(dev, "GX12CSV00000000001", "GX-2012")
        Dim folder As String = IO.Path.GetDirectoryName(m_LogDb)
        Dim stationCsv As String = IO.Path.Combine(folder, "Station.csv")
        Dim userCsv As String = IO.Path.Combine(folder, "User.csv")

        Dim before As New Dictionary(Of String, String())
        Dim after As New Dictionary(Of String, String())
        RunOnSta(Sub()
                     Using f As New frmDevice2012(id)
                         ShowWatched(f)
                         f.ToEditMode()
                         before("station") = ColumnText(f.dgvStation)
                         before("user") = ColumnText(f.dgvUser)
                         before("stationCombo") = f.cmbStationID.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray()
                         m_OnModal = AnswerFileDialog(stationCsv)
                         CallPrivate(Of Object)(f, "btnStationExport_Click", f.btnStationExport, EventArgs.Empty)
                         m_OnModal = AnswerFileDialog(userCsv)
                         CallPrivate(Of Object)(f, "btnUserExport_Click", f.btnUserExport, EventArgs.Empty)

                         ' Only the grids are changed here; the combo boxes are left as they were.
                         f.dgvStation.Item(1, 0).Value = "CHANGED"
                         f.dgvStation.Item(1, 127).Value = "CHANGED"
                         f.dgvUser.Item(1, 0).Value = "CHANGED"
                         f.dgvUser.Item(1, 127).Value = "CHANGED"
                         m_OnModal = AnswerFileDialog(stationCsv)
                         CallPrivate(Of Object)(f, "btnStationImport_Click", f.btnStationImport, EventArgs.Empty)
                         m_OnModal = AnswerFileDialog(userCsv)
                         CallPrivate(Of Object)(f, "btnUserImport_Click", f.btnUserImport, EventArgs.Empty)
                         m_OnModal = Nothing

                         after("station") = ColumnText(f.dgvStation)
                         after("user") = ColumnText(f.dgvUser)
                         after("stationCombo") = f.cmbStationID.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray()
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        Dim stationLines() As String = IO.File.ReadAllLines(stationCsv)
        Dim userLines() As String = IO.File.ReadAllLines(userCsv)
        Assert.Equal(128, stationLines.Length)
        Assert.Equal(128, userLines.Length)
        Assert.Equal("1," & "GS1".PadRight(16), stationLines(0))
        ' The user file has 128 lines here, where the EAGLE2 user file has 32.
        Assert.Equal("128," & "GU128".PadRight(16), userLines(127))
        Assert.Equal(before("station"), after("station"))
        Assert.Equal(before("user"), after("user"))
        Assert.Equal(before("station"), before("stationCombo"))
        Assert.Equal(before("stationCombo"), after("stationCombo"))
    End Sub

    ''' <summary>
    ''' An imported station name longer than the detector's 16 characters, or with a character it
    ''' cannot show, is kept whole but marked red (which the save refuses); the others stay white.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_ImportedStationNamesTheDetectorCannotTakeAreMarkedRed()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2CSV000000000000002", "EAGLE2")
        Dim folder As String = IO.Path.GetDirectoryName(m_LogDb)
        Dim stationCsv As String = IO.Path.Combine(folder, "Station.csv")
        ' The file is written by hand with CRLF line ends. Row 1 holds 9 characters, row 2 holds
        ' 17, and row 3 ends in the character ChrW(&HC9). Only three rows are given.
        IO.File.WriteAllText(stationCsv, "1,NORTH BAY" & vbCrLf & "2,SEVENTEEN CHARS.." & vbCrLf & "3,CAF" & ChrW(&HC9) & vbCrLf)

        Dim names As New List(Of String)
        Dim colours As New List(Of Color)
        RunOnSta(Sub()
                     Using f As New frmDevice(id)
                         ShowWatched(f)
                         f.ToEditMode()
                         m_OnModal = AnswerFileDialog(stationCsv)
                         CallPrivate(Of Object)(f, "btnStationImport_Click", f.btnStationImport, EventArgs.Empty)
                         m_OnModal = Nothing
                         ' Rows 0 to 3 are read, one row past the file, to show that row 3 keeps
                         ' its seeded name.
                         For i As Integer = 0 To 3
                             names.Add(CStr(f.dgvStation.Item(1, i).Value))
                             ' The colour is read from the cell's own Style.BackColor.
                             colours.Add(f.dgvStation.Item(1, i).Style.BackColor)
                         Next
                         CloseUnsaved(f)
                     End Using
                 End Sub)

        ' The imported names are kept as written: "NORTH BAY" is not padded and the 17-character
        ' name is not cut to 16. Row 3 still holds "ST4" padded to 16.
        Assert.Equal(New String() {"NORTH BAY", "SEVENTEEN CHARS..", "CAF" & ChrW(&HC9), "ST4".PadRight(16)}, names.ToArray())
        Assert.Equal(New Color() {Color.White, Color.Red, Color.Red, Color.White}, colours.ToArray())
    End Sub

    ''' <summary>The names in column 1 of a station or user grid.</summary>
    Private Shared Function ColumnText(ByVal grid As DataGridView) As String()
        ' Cells(1) is the name column that the export writes after the row number.
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value)).ToArray()
    End Function

End Class
