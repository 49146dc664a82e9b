Imports System.Globalization
Imports System.IO

Namespace General

    ''' <summary>
    ''' Values shared by the whole program.
    ''' </summary>
    Public Module OtherGlobals

        ''' <summary>
        ''' The log database's password, also locked on to serialise the log writes (EAGLE2).
        ''' </summary>
        Public ReadOnly g_CSKey As String = mdlCalibrationStation.MDB_PASSWORD

    End Module

    ''' <summary>
    ''' Gas value conversions between the detector, the database and the screen, plus small UI and
    ''' file helpers.
    ''' Values of -101 and below are the enumGasEvent codes of mdlCalibrationStation (-100 - the
    ''' detector's event number); as values they mark no data (-101, FFFF), over range (-118, FEFE)
    ''' and not set (-121, DDDD).
    ''' </summary>
    Public Class Other

        Private Const NO_DATA As Integer = enumGasEventNONE
        Private Const CODE_FEFE As Integer = enumGasEventIMPOSSIBLE
        Private Const NOT_SET As Integer = enumGasEventNODATA
        ''' <summary>Text shown and sent for a value that is not set.</summary>
        Private Const NOT_SET_TEXT As String = "*****"
        ''' <summary>Display units chosen for CAT sensors with a ratio (LUNCHBREAK 0, 1, 2).</summary>
        Private Const CAT_PPM As Integer = enumGasEventOpePPM
        Private Const CAT_VOL As Integer = enumGasEventOpeVOL

#Region "Gas values to and from the detector"

        ''' <summary>
        ''' A detector value as a number. value is 4 hex digits ("&amp;H01F4") or a number as text;
        ''' it is divided by 10^point. DDDD, FEFE and FFFF give -121, -118 and -101; other DDxx
        ''' codes (e.g. DDBD, line failure) are returned unscaled.
        ''' </summary>
        Public Function CheckToGasValuePoint(ByVal value As String, ByVal point As Integer) As Single
            Dim n As Double
            If value.Trim.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then
                n = Convert.ToInt64(value.Trim.Substring(2), 16)
            Else
                n = CDbl(value)
            End If
            Select Case n
                Case &HDDDD
                    Return NOT_SET
                Case &HFEFE
                    Return CODE_FEFE
                Case &HFFFF
                    Return NO_DATA
                Case &HDD00 To &HDDFF
                    Return CSng(n)
            End Select
            Return CSng(n / 10 ^ point)
        End Function

        ''' <summary>
        ''' A detector value sent as decimal text ("  2.5", GX/CX-2/03 families), rounded to point
        ''' decimals. Text that is not a number ("*****") gives -121. With decimalText False the
        ''' text is read as by the two-argument form.
        ''' </summary>
        Public Function CheckToGasValuePoint(ByVal decimalText As Boolean, ByVal value As String, ByVal point As Integer) As Single
            Dim n As Double
            If Not decimalText Then
                Return CheckToGasValuePoint(value, point)
            End If
            If Not Double.TryParse(value.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, n) Then
                Return NOT_SET
            End If
            Return CSng(Math.Round(n, Math.Max(point, 0), MidpointRounding.AwayFromZero))
        End Function

        ''' <summary>
        ''' A value as the detector takes it: value * 10^point as 4 hex digits ("01F4"), 16 bits.
        ''' -121, -118 and -101 give DDDD, FEFE and FFFF.
        ''' </summary>
        Public Function GasValueAtFormatSendPoint(ByVal value As Single, ByVal point As Integer) As String
            Select Case value
                Case NOT_SET
                    Return "DDDD"
                Case CODE_FEFE
                    Return "FEFE"
                Case NO_DATA
                    Return "FFFF"
            End Select
            Dim n As Long = CLng(Math.Round(CDbl(value) * 10 ^ point, MidpointRounding.AwayFromZero))
            Return Hex(n And &HFFFFL).PadLeft(4, "0"c)
        End Function

        ''' <summary>
        ''' A value as decimal text with point decimals ("2.5"), for the families that send text.
        ''' Marker values (-101 and below) give "*****". With decimalText False it gives hex as the
        ''' two-argument form.
        ''' </summary>
        Public Function GasValueAtFormatSendPoint(ByVal decimalText As Boolean, ByVal value As Single, ByVal point As Integer) As String
            If Not decimalText Then
                Return GasValueAtFormatSendPoint(value, point)
            End If
            If value <= NO_DATA Then
                Return NOT_SET_TEXT
            End If
            Return CDbl(value).ToString("F" & Math.Max(point, 0), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The detector's 16-bit concentration code as a number (ratios, log readings); the code
        ''' is the value itself, the inverse of Hex4format.
        ''' </summary>
        Public Function code2ppm(ByVal code As Integer) As Single
            Return CSng(code)
        End Function

        ''' <summary>
        ''' A whole number as at least 4 hex digits: 100 gives "0064".
        ''' </summary>
        Public Function Hex4format(ByVal value As Integer) As String
            Return Hex(value).PadLeft(4, "0"c)
        End Function

        ''' <summary>
        ''' Number of decimals of a digit (resolution) text: "0.05" gives 2, "  1" gives 0.
        ''' </summary>
        Public Function CheckPointPos(ByVal digit As String) As Integer
            Dim s As String = Trim(digit)
            Dim pos As Integer = s.IndexOfAny(New Char() {"."c, ","c})
            If pos < 0 Then
                Return 0
            End If
            Return s.Length - pos - 1
        End Function

        ''' <summary>
        ''' A log event code from the detector's event number: -100 - number (82 gives -182).
        ''' </summary>
        Public Function CheckToEventValue(ByVal eventNo As Integer) As Integer
            Return -100 - eventNo
        End Function

        ''' <summary>
        ''' One hex digit of the IR high range: part 0 gives the decimals (bits 0-1), part 1 the
        ''' unit code (bits 2-3).
        ''' </summary>
        Public Function BitUnitPoint(ByVal value As Integer, ByVal part As Integer) As Integer
            If part = 0 Then
                Return value And 3
            End If
            Return (value >> 2) And 3
        End Function

        ''' <summary>
        ''' Binary digits of a number without leading zeros: 5 gives "101", 0 gives "0".
        ''' </summary>
        Public Function Dec2Bin(ByVal value As Integer) As String
            Return Convert.ToString(value, 2)
        End Function

        ''' <summary>
        ''' A number from binary digits: "0000101" gives 5.
        ''' </summary>
        Public Function Bin2Dec(ByVal bits As String) As Integer
            Return Convert.ToInt32(bits, 2)
        End Function

        ''' <summary>
        ''' A density rounded to the nearest multiple of the step the detector takes (its digit).
        ''' </summary>
        Public Function CreateDenstSend(ByVal value As Single, ByVal digit As Single) As Single
            If digit <= 0 Then
                Return value
            End If
            Dim stepSize As Decimal = CDec(digit)
            Return CSng(Math.Round(CDec(value) / stepSize, MidpointRounding.AwayFromZero) * stepSize)
        End Function

#End Region

#Region "Units"

        ''' <summary>
        ''' Unit text of a unit code: 0 vol%, 1 %LEL, 2 ppm, 3 ppb; "" for others.
        ''' </summary>
        Public Function CodeUnitStr(ByVal code As Integer) As String
            Select Case code
                Case 0
                    Return "vol%"
                Case 1
                    Return "%LEL"
                Case 2
                    Return "ppm"
                Case 3
                    Return "ppb"
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Unit code of a unit text, the inverse of CodeUnitStr (case and spaces ignored); a code
        ''' given as digits is returned as it is. -1 when unknown.
        ''' </summary>
        Public Function StrUnitCode(ByVal unit As String) As Integer
            Dim s As String = Trim(unit).ToUpperInvariant()
            Select Case s
                Case "VOL%"
                    Return 0
                Case "%LEL"
                    Return 1
                Case "PPM"
                    Return 2
                Case "PPB"
                    Return 3
            End Select
            If IsAlphaNumeric(s, 4) Then
                Return CInt(s)
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Gas caption as the cylinder and log tables name it: name(value unit), e.g. "CO(50ppm)";
        ''' "---(---)" for an empty slot.
        ''' </summary>
        Public Function GasNameAndUnitStr(ByVal name As String, ByVal unit As String, ByVal value As Single, ByVal point As Integer) As String
            If Trim(name) = "" OrElse Trim(name) = "---" Then
                Return mdlCalibrationStation.NoGasNameFull
            End If
            Return name & "(" & Format(value, GasValueFormat(point)) & unit & ")"
        End Function

        ''' <summary>
        ''' Splits a gas caption into its text without the number and the number: "CO(50ppm)" gives
        ''' "CO(ppm)" and 50. The number is the one right after the first "("; without one the
        ''' text is kept whole and the number is 0.
        ''' </summary>
        Public Sub PickupNumeric(ByVal text As String, ByRef sym As String, ByRef num As Object)
            Dim s As String = If(text, "")
            Dim i As Integer = s.IndexOf("("c) + 1
            Dim j As Integer = i
            Do While i > 0 AndAlso j < s.Length AndAlso (Char.IsDigit(s.Chars(j)) OrElse s.Chars(j) = "."c OrElse s.Chars(j) = ","c)
                j += 1
            Loop
            Dim n As Double
            If j = i OrElse Not Double.TryParse(s.Substring(i, j - i).Replace(","c, "."c), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then
                sym = s
                num = 0
                Return
            End If
            sym = s.Substring(0, i) & s.Substring(j)
            num = CSng(n)
        End Sub

        ''' <summary>
        ''' Unit shown after a logged value: ppm or vol% when a CAT sensor with a ratio is shown in
        ''' that unit (cat -174, -175); the IR high-range unit when the value is above the full
        ''' scale; otherwise unit. flag is not used.
        ''' </summary>
        Public Function UnitStr(ByVal cat As Integer, ByVal ratio As Object, ByVal value As Object, ByVal fullScale As Object, _
                                ByVal irUnit As Object, ByVal unit As Object, ByVal flag As Boolean) As String
            If IsNumeric(ratio) AndAlso CDbl(ratio) > 0 Then
                If cat = CAT_PPM Then Return "ppm"
                If cat = CAT_VOL Then Return "vol%"
            ElseIf UnitText(irUnit) <> "" AndAlso IsNumeric(value) AndAlso IsNumeric(fullScale) AndAlso CDbl(fullScale) > 0 Then
                If CDbl(value) > CDbl(fullScale) Then Return UnitText(irUnit)
            End If
            Return UnitText(unit)
        End Function

        ''' <summary>
        ''' A unit from the database: text as it is, a unit code through CodeUnitStr, DBNull "".
        ''' </summary>
        Private Function UnitText(ByVal unit As Object) As String
            If IsNumeric(unit) Then
                Return CodeUnitStr(CInt(unit))
            End If
            Return Trim(DbText(unit))
        End Function

#End Region

#Region "Values on screen and in the logs"

        ''' <summary>
        ''' Format string for point decimals: 0 gives "0", 2 gives "0.00".
        ''' </summary>
        Public Function GasValueFormat(ByVal point As Integer) As String
            If point <= 0 Then
                Return "0"
            End If
            Return "0." & New String("0"c, point)
        End Function

        ''' <summary>
        ''' A gas value for the screen with point decimals. Values of -101 and below are event
        ''' codes and give their text (see EventText; "*****" for no data and not set), DBNull
        ''' gives "---", text that is not a number is returned as it is. For an IR sensor with a
        ''' high range (irFullScale set), a value above fullScale is shown in the high range:
        ''' value * irChange / fullScale with irPoint decimals. unit and flag are not used.
        ''' </summary>
        Public Function GasValueAtFormat(ByVal value As Object, ByVal point As Integer, _
                                         Optional ByVal fullScale As Single = NO_DATA, Optional ByVal irChange As Single = NO_DATA, _
                                         Optional ByVal irPoint As Integer = NO_DATA, Optional ByVal irFullScale As Single = NO_DATA, _
                                         Optional ByVal unit As String = "", Optional ByVal flag As Boolean = False) As String
            If value Is Nothing OrElse IsDBNull(value) Then
                Return "---"
            End If
            If Not IsNumeric(value) Then
                Return CStr(value)
            End If
            Dim v As Double = CDbl(value)
            If v <= NO_DATA Then
                Return EventText(CInt(v))
            End If
            If irFullScale > 0 AndAlso irChange > 0 AndAlso fullScale > 0 AndAlso v > fullScale Then
                Return Format(v * irChange / fullScale, GasValueFormat(irPoint))
            End If
            Return Format(v, GasValueFormat(point))
        End Function

        ''' <summary>
        ''' A value formatted with the decimals of digit (the resolution, e.g. 0.05 gives 2):
        ''' forDevice True gives "." as the decimal point (device text), False the user's culture.
        ''' </summary>
        Public Function DigitToFormat(ByVal value As Single, ByVal digit As Single, ByVal forDevice As Boolean) As String
            Dim fmt As String = GasValueFormat(CheckPointPos(digit.ToString(CultureInfo.InvariantCulture)))
            If forDevice Then
                Return CDbl(value).ToString(fmt, CultureInfo.InvariantCulture)
            End If
            Return Format(value, fmt)
        End Function

        ''' <summary>
        ''' A logged value for the screen with the decimals of digit (see DigitToFormat).
        ''' </summary>
        Public Function DigitToFormat2(ByVal value As Single, ByVal digit As Single) As String
            Return DigitToFormat(value, digit, False)
        End Function

        ''' <summary>
        ''' Full scale to check a logged value against: the full scale itself, or -101 (no check)
        ''' for a CAT sensor with a ratio, whose values may be shown in another unit.
        ''' </summary>
        Public Function catFS(ByVal fullScale As Object, ByVal ratio As Object) As Single
            If IsNumeric(ratio) AndAlso CDbl(ratio) > 0 Then
                Return NO_DATA
            End If
            Return CSng(fullScale)
        End Function

        ''' <summary>
        ''' A %LEL value of a CAT sensor with a ratio (ppm at 100 %LEL) in the unit of cat: -174
        ''' ppm (v * ratio / 100), -175 vol% (v * ratio / 1000000). Other cats, ratio 0 and values
        ''' that are not numbers or are -101 and below are returned as they are. asText True gives
        ''' text (ppm without, vol% with 2 decimals); False a number.
        ''' </summary>
        Public Function catData(ByVal cat As Integer, ByVal value As Object, ByVal ratio As Object, ByVal asText As Boolean) As Object
            If Not (IsNumeric(ratio) AndAlso CDbl(ratio) > 0) OrElse Not IsNumeric(value) Then
                Return value
            End If
            Dim v As Double = CDbl(value)
            If v <= NO_DATA Then
                Return value
            End If
            Select Case cat
                Case CAT_PPM
                    v = v * CDbl(ratio) / 100
                    If asText Then Return Format(v, GasValueFormat(0))
                Case CAT_VOL
                    v = v * CDbl(ratio) / 1000000
                    If asText Then Return Format(v, GasValueFormat(2))
                Case Else
                    Return value
            End Select
            Return CSng(v)
        End Function

        ''' <summary>
        ''' "OVER" when a value (number or text) is above the full scale; otherwise the value as
        ''' text. A full scale of 0 or less is not checked.
        ''' </summary>
        Public Function CheckGasFullScale(ByVal value As Object, ByVal fullScale As Object) As String
            Return CheckGasFullScale_(value, fullScale)
        End Function

        ''' <summary>
        ''' See CheckGasFullScale.
        ''' </summary>
        Public Function CheckGasFullScale_(ByVal value As Object, ByVal fullScale As Object) As String
            If IsNumeric(value) AndAlso IsNumeric(fullScale) Then
                If CDbl(fullScale) > 0 AndAlso CDbl(value) > CDbl(fullScale) Then
                    Return "OVER"
                End If
            End If
            Return DbText(value)
        End Function

        ''' <summary>
        ''' An IR reading for the trend graph in the high-range unit (unitIR -175):
        ''' value * irChange / fullScale, rounded to irPoint decimals. Otherwise value.
        ''' </summary>
        Public Function IrData(ByVal caption As String, ByVal unitIR As Integer, ByVal value As Single, ByVal fullScale As Single, _
                               ByVal irChange As Single, ByVal irPoint As Single, ByVal irFullScale As Single) As Single
            If unitIR <> CAT_VOL OrElse fullScale <= 0 OrElse irChange <= 0 Then
                Return value
            End If
            Return CSng(Math.Round(CDbl(value) * irChange / fullScale, CInt(Math.Max(irPoint, 0)), MidpointRounding.AwayFromZero))
        End Function

        ''' <summary>
        ''' Snapshot sensor status as an event code: a detector event number goes through
        ''' CheckToEventValue, a code (-101 and below) stays; 0 (READY) and a non-number give READY.
        ''' </summary>
        Public Function SnapDataSts(ByVal status As Object) As Object
            If Not IsNumeric(status) OrElse CInt(status) = enumGasEventREADY Then
                Return enumGasEventREADY
            End If
            If CInt(status) <= NO_DATA Then
                Return CInt(status)
            End If
            Return CheckToEventValue(CInt(status))
        End Function

        ''' <summary>
        ''' Cell colour for a logged value or event code: yellow for alarm events (WARN to OVER,
        ''' and over range), orange for failures, the window colour otherwise.
        ''' </summary>
        Public Function EventColor(ByVal status As Object) As Color
            If IsNumeric(status) Then
                Select Case CInt(status)
                    Case enumGasEventOVER To enumGasEventWARN, enumGasEventIMPOSSIBLE
                        Return Color.Yellow
                    Case enumGasEventSFAIL To enumGasEventCFAIL, enumGasEventFailSensorZeroFollower To enumGasEventFailZERO, _
                         enumGasEventFailBodyCLOCK To enumGasEventFailBodyALKALI
                        Return Color.Orange
                End Select
            End If
            Return SystemColors.Window
        End Function

        ''' <summary>
        ''' Text of a log event code, named as the enumGasEvent constants of mdlCalibrationStation
        ''' name it; "*****" for no data, not set and unknown codes.
        ''' </summary>
        Private Function EventText(ByVal code As Integer) As String
            Select Case code
                Case enumGasEventNORM : Return "NORM"
                Case enumGasEventWARN : Return "WARN"
                Case enumGasEventALRM : Return "ALRM"
                Case enumGasEventSTL : Return "STEL"
                Case enumGasEventTWA : Return "TWA"
                Case enumGasEventOVER, enumGasEventIMPOSSIBLE : Return "OVER"
                Case enumGasEventDEWARN : Return "DEWARN"
                Case enumGasEventDEALRM : Return "DEALRM"
                Case enumGasEventDESTL : Return "DESTEL"
                Case enumGasEventDETWA : Return "DETWA"
                Case enumGasEventDEOVER : Return "DEOVER"
                Case enumGasEventCAL : Return "CAL"
                Case enumGasEventCFAIL : Return "CFAIL"
                Case enumGasEventSFAIL : Return "SFAIL"
                Case enumGasEventCLG : Return "CLG"
                Case enumGasEventMAX : Return "MAX"
                Case enumGasEventMIN : Return "MIN"
                Case enumGasEventSAMPLING : Return "SAMPLING"
                Case enumGasEventFailZERO : Return "FAIL ZERO"
                Case enumGasEventFailSPAN : Return "FAIL SPAN"
                Case enumGasEventFailSensorSENSOR : Return "FAIL SENSOR"
                Case enumGasEventFailSensorCOMM : Return "FAIL COMM"
                Case enumGasEventFailSensorRAM : Return "FAIL RAM"
                Case enumGasEventFailSensorROM : Return "FAIL ROM"
                Case enumGasEventFailSensorEXROM : Return "FAIL EXROM"
                Case enumGasEventFailSensorZeroFollower : Return "FAIL ZERO FOLLOWER"
                Case enumGasEventFailBodyALKALI : Return "FAIL ALKALI"
                Case enumGasEventFailBodyNIMH : Return "FAIL NIMH"
                Case enumGasEventFailBodyFLOW : Return "FAIL FLOW"
                Case enumGasEventFailBodyRAM : Return "FAIL RAM"
                Case enumGasEventFailBodyROM : Return "FAIL ROM"
                Case enumGasEventFailBodyFRAM : Return "FAIL FRAM"
                Case enumGasEventFailBodyFLASH : Return "FAIL FLASH"
                Case enumGasEventFailBodyCLOCK : Return "FAIL CLOCK"
                Case enumGasEventFLOW_NORMAL : Return "FLOW NORMAL"
                Case enumGasEventOpeCALON : Return "CAL ON"
                Case enumGasEventOpeCALOFF : Return "CAL OFF"
                Case enumGasEventOpeCLEARLOG : Return "CLEAR LOG"
                Case enumGasEventOpeLEL : Return "LEL"
                Case enumGasEventOpePPM : Return "PPM"
                Case enumGasEventOpeVOL : Return "VOL"
                Case enumGasEventOpeELEON : Return "ELE ON"
                Case enumGasEventOpeELEOFF : Return "ELE OFF"
                Case enumGasEventOpeCATON : Return "CAT ON"
                Case enumGasEventOpeCATOFF : Return "CAT OFF"
                Case enumGasEventOpeZEROON : Return "ZERO ON"
                Case enumGasEventOpeN2ADJUST : Return "N2 ADJUST"
                Case enumGasEventOpeSTATION : Return "STATION"
            End Select
            Return NOT_SET_TEXT
        End Function

        Private Function DbText(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then
                Return ""
            End If
            Return CStr(value)
        End Function

#End Region

#Region "Text checks"

        ''' <summary>
        ''' SQL text of an ID read from a detector: a blank value (spaces or NUL) becomes length
        ''' dashes, as the log readers store it; other values are kept.
        ''' </summary>
        Public Function ChkNulls(ByVal value As String, ByVal length As Integer) As String
            If Trim(Replace(If(value, ""), Chr(0), " ")) = "" Then
                Return New String("-"c, length)
            End If
            Return value
        End Function

        ''' <summary>
        ''' ChkNulls with single quotes doubled, for use inside a quoted SQL literal.
        ''' </summary>
        Public Function ChkNullsQuotes(ByVal value As String, ByVal length As Integer) As String
            Return Replace(ChkNulls(value, length), "'", "''")
        End Function

        ''' <summary>
        ''' Trend folder of a log's folder ID: "MM/yy" gives "yy\MM".
        ''' </summary>
        Public Function SwitchRL(ByVal folderID As String) As String
            Dim pos As Integer = InStr(folderID, "/")
            If pos = 0 Then
                Return folderID
            End If
            Return Mid(folderID, pos + 1) & "\" & Left(folderID, pos - 1)
        End Function

        ''' <summary>
        ''' True when text is 1 to maxLength digits (numbers typed into numeric fields and PINs).
        ''' </summary>
        Public Function IsAlphaNumeric(ByVal text As String, ByVal maxLength As Integer) As Boolean
            If text Is Nothing OrElse text.Length = 0 OrElse text.Length > maxLength Then
                Return False
            End If
            For Each c As Char In text
                If c < "0"c OrElse c > "9"c Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' True when every character of text may be sent to the detector (see CheckE2Chr).
        ''' </summary>
        Public Function checkE2string(ByVal text As String, ByVal spaceOK As Boolean, ByVal symbolOK As Boolean) As Boolean
            For Each c As Char In If(text, "")
                If Not CheckE2Chr(AscW(c), spaceOK, symbolOK) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' True for a character the detector can show: ASCII letters and digits, backspace (8),
        ''' a space when spaceOK, other printable ASCII signs when symbolOK.
        ''' </summary>
        Public Function CheckE2Chr(ByVal code As Integer, ByVal spaceOK As Boolean, ByVal symbolOK As Boolean) As Boolean
            Select Case code
                Case 8, AscW("0"c) To AscW("9"c), AscW("A"c) To AscW("Z"c), AscW("a"c) To AscW("z"c)
                    Return True
                Case 32
                    Return spaceOK
                Case 33 To 126
                    Return symbolOK
            End Select
            Return False
        End Function

#End Region

#Region "Forms and controls"

        ''' <summary>
        ''' Adds the picture in a file to an image list.
        ''' </summary>
        Public Sub AddBmpToImageList(ByVal images As ImageList, ByVal path As String)
            images.Images.Add(Image.FromStream(New MemoryStream(File.ReadAllBytes(path))))
        End Sub

        ''' <summary>
        ''' The first form owned by owner of the given type, or Nothing.
        ''' </summary>
        Public Function GetOwnedFormByType(ByVal owner As Form, ByVal formType As Type) As Form
            For Each f As Form In owner.OwnedForms
                If f.GetType() Is formType Then Return f
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The control with the given name in a collection (not nested), or Nothing.
        ''' </summary>
        Public Function GetControlByName(ByVal controls As Control.ControlCollection, ByVal name As String) As Control
            For Each c As Control In controls
                If c.Name = name Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Index of the node whose text is key, or -1.
        ''' </summary>
        Public Function GetTreeViewNodeIndex(ByVal nodes As TreeNodeCollection, ByVal key As String) As Integer
            For i As Integer = 0 To nodes.Count - 1
                If nodes(i).Text = key Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' A list view as text: a title line, the column headers, then one line per item, cells
        ''' joined by sep. The stream is positioned at its start.
        ''' </summary>
        Public Function ListView2Stream(ByVal list As ListView, ByVal title As String, ByVal sep As String) As MemoryStream
            Dim ms As New MemoryStream()
            Dim sw As New StreamWriter(ms)
            Dim s As String

            sw.Write(title)
            sw.Write(vbCrLf)
            s = ""
            For Each ch As ColumnHeader In list.Columns
                sw.Write(s)
                sw.Write(ch.Text)
                s = sep
            Next
            sw.Write(vbCrLf)
            For Each itm As ListViewItem In list.Items
                s = ""
                For i As Integer = 0 To list.Columns.Count - 1
                    sw.Write(s)
                    If i < itm.SubItems.Count Then sw.Write(itm.SubItems(i).Text)
                    s = sep
                Next
                sw.Write(vbCrLf)
            Next
            sw.Flush()
            ms.Seek(0, SeekOrigin.Begin)
            Return ms
        End Function

        ''' <summary>
        ''' True when a printer of that name is installed.
        ''' </summary>
        Public Function ExistPrinter(ByVal name As String) As Boolean
            If name = "" Then Return False
            For Each p As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                If p = name Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Sets os to the system's name; True unless it is Windows 9x (where owned forms are not
        ''' used).
        ''' </summary>
        Public Function getOs(ByRef os As String) As Boolean
            os = Environment.OSVersion.VersionString
            Return Environment.OSVersion.Platform <> PlatformID.Win32Windows AndAlso Environment.OSVersion.Platform <> PlatformID.Win32S
        End Function

#End Region

#Region "Files"

        ''' <summary>
        ''' Writes an embedded resource (e.g. "DockingE2.SDMLogOrg.mdb") to path, replacing it.
        ''' </summary>
        Public Sub Resorce2File(ByVal resourceName As String, ByVal path As String)
            Using src As Stream = GetType(Other).Assembly.GetManifestResourceStream(resourceName)
                If src Is Nothing Then
                    Throw New FileNotFoundException("Embedded resource not found.", resourceName)
                End If
                Using dst As New FileStream(path, FileMode.Create, FileAccess.Write)
                    src.CopyTo(dst)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Compacts an Access database with JRO into path &amp; ".tmp", then puts the copy in place
        ''' of the original.
        ''' </summary>
        Public Sub CompactMDB(ByVal path As String, ByVal password As String)
            Dim tmpPath As String = path & ".tmp"
            If File.Exists(tmpPath) Then File.Delete(tmpPath)
            Dim jro As Object = CreateObject("JRO.JetEngine")
            jro.CompactDatabase(JetConnection(path, password), JetConnection(tmpPath, password))
            File.Delete(path)
            File.Move(tmpPath, path)
        End Sub

        Private Function JetConnection(ByVal path As String, ByVal password As String) As String
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";Jet OLEDB:Database Password=" & password
        End Function

#End Region

    End Class

End Namespace
