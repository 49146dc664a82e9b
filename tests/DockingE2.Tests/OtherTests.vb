Imports DockingE2.General

''' <summary>
''' Tests of General.Other: gas values to and from the detector, unit codes, SQL text of IDs and
''' binary digits.
''' </summary>
Public Class OtherTests

    Private ReadOnly m_Other As New Other

    <Fact>
    Public Sub CheckToGasValuePoint_ReadsHexValuesWithTheirDecimalPoint()
        ' 4 hex digits as the EAGLE2 sends them, divided by 10^point.
        Assert.Equal(50.0F, m_Other.CheckToGasValuePoint("&H01F4", 1))
        Assert.Equal(5.0F, m_Other.CheckToGasValuePoint("&H01F4", 2))
        Assert.Equal(100.0F, m_Other.CheckToGasValuePoint("&H0064", 0))
        Assert.Equal(20.9F, m_Other.CheckToGasValuePoint("&H00D1", 1))
        ' A number already read as decimal text is scaled the same way.
        Assert.Equal(50.0F, m_Other.CheckToGasValuePoint("500", 1))
        ' Marker codes become the program's marker values and are not scaled.
        Assert.Equal(-121.0F, m_Other.CheckToGasValuePoint("&HDDDD", 1))
        Assert.Equal(-118.0F, m_Other.CheckToGasValuePoint("&HFEFE", 1))
        Assert.Equal(-101.0F, m_Other.CheckToGasValuePoint("&HFFFF", 2))
        ' Other DDxx codes (DDBD, line failure) stay as they are for the bump check.
        Assert.Equal(CSng(&HDDBD), m_Other.CheckToGasValuePoint("&HDDBD", 1))
    End Sub

    <Fact>
    Public Sub CheckToGasValuePoint_ReadsDecimalTextFields()
        ' GX, CX-2 and 03 detectors send 5-character decimal fields; the digit field gives the point.
        Assert.Equal(2, m_Other.CheckPointPos(" 0.05"))
        Assert.Equal(1, m_Other.CheckPointPos("  0.5"))
        Assert.Equal(0, m_Other.CheckPointPos("    1"))
        Assert.Equal(2.5F, m_Other.CheckToGasValuePoint(True, "  2.5", 1))
        Assert.Equal(100.0F, m_Other.CheckToGasValuePoint(True, "  100", 0))
        Assert.Equal(0.05F, m_Other.CheckToGasValuePoint(True, " 0.05", 2))
        ' A field that is not a number ("*****") is a value that is not set.
        Assert.Equal(-121.0F, m_Other.CheckToGasValuePoint(True, "*****", 1))
    End Sub

    <Fact>
    Public Sub GasValueAtFormatSendPoint_WritesFourHexDigitsWithTheDecimalPoint()
        Assert.Equal("01F4", m_Other.GasValueAtFormatSendPoint(50.0F, 1))
        Assert.Equal("00FA", m_Other.GasValueAtFormatSendPoint(2.5F, 2))
        Assert.Equal("00D1", m_Other.GasValueAtFormatSendPoint(20.9F, 1))
        Assert.Equal("0000", m_Other.GasValueAtFormatSendPoint(0.0F, 0))
        ' Marker values go back as their codes.
        Assert.Equal("DDDD", m_Other.GasValueAtFormatSendPoint(-121.0F, 1))
        Assert.Equal("FFFF", m_Other.GasValueAtFormatSendPoint(-101.0F, 1))
        ' What is sent reads back as the same value.
        For Each v As Single In New Single() {0.0F, 0.5F, 12.5F, 100.0F, 999.9F}
            Assert.Equal(v, m_Other.CheckToGasValuePoint("&H" & m_Other.GasValueAtFormatSendPoint(v, 1), 1))
        Next
    End Sub

    <Fact>
    Public Sub GasValueAtFormatSendPoint_WritesDecimalTextForTheTextFamilies()
        Assert.Equal("2.5", m_Other.GasValueAtFormatSendPoint(True, 2.5F, 1))
        Assert.Equal("100", m_Other.GasValueAtFormatSendPoint(True, 100.0F, 0))
        Assert.Equal("0.05", m_Other.GasValueAtFormatSendPoint(True, 0.05F, 2))
        Assert.Equal("19.0", m_Other.GasValueAtFormatSendPoint(True, 19.0F, 1))
        ' A value that is not set is sent as asterisks and reads back as not set.
        Assert.Equal("*****", m_Other.GasValueAtFormatSendPoint(True, -121.0F, 1))
        Assert.Equal(-121.0F, m_Other.CheckToGasValuePoint(True, m_Other.GasValueAtFormatSendPoint(True, -121.0F, 1), 1))
    End Sub

    <Fact>
    Public Sub GasValueAtFormat_ShowsPointDecimalsAndEventCodesAsText()
        Assert.Equal(Format(2.5, "0.00"), m_Other.GasValueAtFormat(2.5F, 2))
        Assert.Equal("50", m_Other.GasValueAtFormat(50, 0, -101.0F, -101.0F, -101, -101.0F, "", False))
        Assert.Equal("*****", m_Other.GasValueAtFormat(-121.0F, 1))
        Assert.Equal("*****", m_Other.GasValueAtFormat(-101.0F, 1, -101.0F, -101.0F, -101, -101.0F, , False))
        ' Other codes of -101 and below are log events, shown by name.
        Assert.Equal("ALRM", m_Other.GasValueAtFormat(-104, 0, -101.0F, -101.0F, -101, -101.0F, "", False))
        Assert.Equal("OVER", m_Other.GasValueAtFormat(-118.0F, 1))
        ' Text that is not a number is shown as it is.
        Assert.Equal("*****", m_Other.GasValueAtFormat("*****", 1))
    End Sub

    <Fact>
    Public Sub UnitCodes_ConvertBothWays()
        Assert.Equal("vol%", m_Other.CodeUnitStr(0))
        Assert.Equal("%LEL", m_Other.CodeUnitStr(1))
        Assert.Equal("ppm", m_Other.CodeUnitStr(2))
        Assert.Equal("ppb", m_Other.CodeUnitStr(3))
        Assert.Equal("", m_Other.CodeUnitStr(9))
        For code As Integer = 0 To 3
            Assert.Equal(code, m_Other.StrUnitCode(m_Other.CodeUnitStr(code)))
        Next
        ' Unit fields of the text families are padded to 4 characters; case does not matter.
        Assert.Equal(2, m_Other.StrUnitCode("ppm "))
        Assert.Equal(1, m_Other.StrUnitCode("%lel"))
        ' A code given as digits (IR high range) stays that code; unknown text gives -1.
        Assert.Equal(2, m_Other.StrUnitCode("2"))
        Assert.Equal(-1, m_Other.StrUnitCode("mg/m3"))
    End Sub

    <Fact>
    Public Sub ChkNulls_TurnsBlankIDsIntoDashesOfTheColumnLength()
        Assert.Equal(New String("-"c, 16), m_Other.ChkNulls(" ", 16))
        Assert.Equal(New String("-"c, 20), m_Other.ChkNulls("", 20))
        Assert.Equal(New String("-"c, 20), m_Other.ChkNulls(New String(Chr(0), 20), 20))
        Assert.Equal("SN-0001", m_Other.ChkNulls("SN-0001", 20))
        ' ChkNullsQuotes also doubles quotes for a quoted SQL literal.
        Assert.Equal("O''NEIL", m_Other.ChkNullsQuotes("O'NEIL", 16))
        Assert.Equal(New String("-"c, 16), m_Other.ChkNullsQuotes("   ", 16))
    End Sub

    <Fact>
    Public Sub Dec2BinAndBin2Dec_ConvertBothWays()
        Assert.Equal("101", m_Other.Dec2Bin(5))
        Assert.Equal("0", m_Other.Dec2Bin(0))
        Assert.Equal("1111111", m_Other.Dec2Bin(&H7F))
        Assert.Equal(5, m_Other.Bin2Dec("0000101"))
        For i As Integer = 0 To 255
            Assert.Equal(i, m_Other.Bin2Dec(m_Other.Dec2Bin(i).PadLeft(8, "0"c)))
        Next
    End Sub

End Class
