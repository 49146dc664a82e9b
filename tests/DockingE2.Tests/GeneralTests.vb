Imports System.Collections.Generic
Imports System.Linq
Imports DockingE2.General

''' <summary>
''' Tests of the program's own helpers: message placeholders, message texts, the INI file and the
''' ListView sorter.
''' </summary>
Public Class GeneralTests

    <Fact>
    Public Sub FormatMessage_FillsPlaceholdersOneToThree()
        Dim sh As New StringHandler

        Assert.Equal("A 1 B 2 C 3", sh.FormatMessage("A %1 B %2 C %3", 1, "2", 3))
        ' Omitted arguments leave their placeholders empty.
        Assert.Equal("SN1: ", sh.FormatMessage("%1: %2", "SN1"))
        ' A placeholder may repeat, and one inside an argument is not expanded again.
        Assert.Equal("%2-%2 x", sh.FormatMessage("%1-%1 %2", "%2", "x", ""))
        ' Text without placeholders, and a % not followed by 1 to 3, stay as they are.
        Assert.Equal("50 %LEL %4", sh.FormatMessage("50 %LEL %4", "a", "b", "c"))
    End Sub

    <Fact>
    Public Sub GetMessage_ReturnsTextForKnownKeyAndKeyForUnknown()
        Dim am As New AppMessage

        ' Message010 is shown when start-up creates a new log database.
        Dim text As String = am.GetMessage("Message010")
        Assert.False(String.IsNullOrEmpty(text))
        Assert.NotEqual("Message010", text)
        ' Message042 is filled by FormatMessage with the seconds to wait.
        Assert.Contains("%1", am.GetMessage("Message042"))
        Assert.Equal("NoSuchKey999", am.GetMessage("NoSuchKey999"))
    End Sub

    <Fact>
    Public Sub IniFile_ReadsBackWhatItWrote()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "h1_" & Guid.NewGuid().ToString("N") & ".ini")
        Dim ini As New IniFile
        Try
            ' The file and its sections are created by writing.
            ini.WriteValueToIniFile("Communication", "TimeOutA", "20", path)
            ini.WriteValueToIniFile("Communication", "TimeOutB", "3", path)
            ini.WriteValueToIniFile("Cylinder List", "1", "CH4(50 % LEL),81-0154RK-02", path)
            ' Writing an existing key replaces its value only.
            ini.WriteValueToIniFile("communication", "timeouta", "25.5", path)

            Assert.Equal("25.5", ini.ReadValueFromIniFile("Communication", "TimeOutA", "-1", path))
            Assert.Equal("3", ini.ReadValueFromIniFile("COMMUNICATION", "TIMEOUTB", "-1", path))
            Assert.Equal("CH4(50 % LEL),81-0154RK-02", ini.ReadValueFromIniFile("Cylinder List", "1", "", path))
            Assert.Equal(1, IO.File.ReadAllLines(path).Count(Function(l) l.StartsWith("TimeOutA", StringComparison.OrdinalIgnoreCase)))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub IniFile_ReturnsDefaultForMissingKeySectionOrFile()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "h1_" & Guid.NewGuid().ToString("N") & ".ini")
        Dim ini As New IniFile
        Try
            Assert.Equal("-1", ini.ReadValueFromIniFile("Communication", "TimeOutA", "-1", path))
            IO.File.WriteAllText(path, "[Last]" & vbCrLf & "Certificate = ""pt-BR"" " & vbCrLf & "[Other]" & vbCrLf & "Key=1" & vbCrLf)
            Assert.Equal("", ini.ReadValueFromIniFile("Last", "CylinderListVersion", "", path))
            Assert.Equal("0", ini.ReadValueFromIniFile("Missing", "Key", "0", path))
            ' Blanks and one pair of quotes around a value are dropped.
            Assert.Equal("pt-BR", ini.ReadValueFromIniFile("Last", "Certificate", "", path))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts one-column items with the sorter set by Sorter(0, ...) and returns their texts.
    ''' </summary>
    Private Function SortTexts(ByVal texts() As String, ByVal ascending As Boolean, ByVal type As Comparer.SortType) As String()
        Dim items As New List(Of ListViewItem)
        For Each t As String In texts
            items.Add(New ListViewItem(New String() {"", t}))
        Next
        Dim cmp As New Comparer
        items.Sort(New Comparison(Of ListViewItem)(Function(a, b) cmp.Sorter(1, ascending, type).Compare(a, b)))
        Return items.Select(Function(i) i.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub Comparer_SortsStringsNumbersAndDatesBothWays()
        Dim strs() As String = {"b", "C", "a"}
        Assert.Equal(New String() {"a", "b", "C"}, SortTexts(strs, True, Comparer.SortType.ByString))
        Assert.Equal(New String() {"C", "b", "a"}, SortTexts(strs, False, Comparer.SortType.ByString))

        ' Numbers compare by value, not as text.
        Dim neg As String = (-1.5D).ToString()
        Dim nums() As String = {"10", "9", "100", neg}
        Assert.Equal(New String() {neg, "9", "10", "100"}, SortTexts(nums, True, Comparer.SortType.ByDecimal))
        Assert.Equal(New String() {"100", "10", "9", neg}, SortTexts(nums, False, Comparer.SortType.ByDecimal))

        ' Dates as the lists show them (format "G" of the current culture).
        Dim d1 As String = Format(New Date(2023, 12, 31, 23, 0, 0), "G")
        Dim d2 As String = Format(New Date(2024, 1, 2, 8, 30, 0), "G")
        Dim d3 As String = Format(New Date(2024, 11, 1, 0, 0, 0), "G")
        Assert.Equal(New String() {d1, d2, d3}, SortTexts(New String() {d3, d1, d2}, True, Comparer.SortType.ByDateTime))
        Assert.Equal(New String() {d3, d2, d1}, SortTexts(New String() {d2, d3, d1}, False, Comparer.SortType.ByDateTime))

        ' The SortOrder overload used by frmLog sorts the same way.
        Dim cmp As New Comparer
        Dim a As New ListViewItem(New String() {"", d1})
        Dim b As New ListViewItem(New String() {"", d2})
        Assert.True(cmp.Sorter(1, Comparer.SortOrder.Descending, Comparer.SortType.ByDateTime).Compare(a, b) > 0)
    End Sub

End Class
