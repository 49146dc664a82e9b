' Stand-in for the EAGLE2 detector docked in the cradle (frame address 02). See Program.vb.
' Layouts follow what DockingE2's EAGLE2 class reads: 7 sensor slots, values as 4 hex digits of
' value * 10^point. This one has O2 in slot 3, H2S in slot 4 and CO in slot 5 (1-based).
Imports System.Globalization
Imports System.IO
Imports System.Linq

''' <summary>
''' The detector's stored settings (read back as written), its live readings (air, or the gas
''' of the inlet the cradle's valve opens), zero and span calibrations that take a few polls to
''' finish, its clock, flash and FRAM images, pump and power.
''' </summary>
Public Class Eagle2Detector

    Private Const SLOTS As Integer = 7
    Private Const INLETS As Integer = 2
    Private Const FLASH_SIZE As Integer = 4 * 1024 * 1024
    Private Const FRAM_SIZE As Integer = 8192
    Private Const BLOCK As Integer = 1024
    Private Const NOT_SET As Integer = &HDDDD
    ''' <summary>Polls a calibration answers "busy" (SUB) before its result.</summary>
    Private Const BUSY_POLLS As Integer = 2
    Private Const FACTORY_DATE As String = "240101090000"

    ' Per slot: name, type ("@" = no sensor; 1 O2, 2 toxic), decimals, unit code (0 vol%, 2 ppm),
    ' full scale, resolution, alarms, auto-calibration value, fresh-air reading, inlet gases.
    Private Shared ReadOnly SlotName() As String = {"---", "---", "O2 ", "H2S", "CO ", "---", "---"}
    Private Shared ReadOnly SlotType() As String = {"@", "@", "1", "2", "2", "@", "@"}
    Private Shared ReadOnly SlotPoint() As Integer = {0, 0, 1, 1, 0, 0, 0}
    Private Shared ReadOnly SlotUnit() As Integer = {2, 2, 0, 2, 2, 2, 2}
    Private Shared ReadOnly SlotFullScale() As Integer = {0, 0, 250, 1000, 500, 0, 0}
    Private Shared ReadOnly SlotDigit() As Integer = {0, 0, 1, 1, 1, 0, 0}
    Private Shared ReadOnly SlotAlarm1() As Integer = {0, 0, 195, 50, 25, 0, 0}
    Private Shared ReadOnly SlotAlarm2() As Integer = {0, 0, 235, 300, 50, 0, 0}
    Private Shared ReadOnly SlotStel() As Integer = {0, 0, 0, 50, 200, 0, 0}
    Private Shared ReadOnly SlotTwa() As Integer = {0, 0, 0, 10, 25, 0, 0}
    Private Shared ReadOnly SlotAutoCal() As Integer = {0, 0, &H78, &HFA, &H64, 0, 0}
    Private Shared ReadOnly SlotAir() As Integer = {0, 0, 209, 0, 0, 0, 0}
    Private Shared ReadOnly SlotInlet1() As Integer = {0, 0, 120, 250, 50, 0, 0}
    Private Shared ReadOnly SlotInlet2() As Integer = {0, 0, 180, 100, 100, 0, 0}

    ''' <summary>
    ''' Writes that carry only some of the fields of the read: field k of the write goes to field
    ''' map(k) of the stored read.
    ''' </summary>
    Private Shared ReadOnly PartialWrites As New Dictionary(Of String, Integer()) From {
        {"GF", {0, 4, 5, 6}}, {"GD", {0, 4, 5, 6}}, {"GU", {0, 4, 5, 6}}, {"GN", {0, 1, 5, 6, 7, 8}}}

    Private ReadOnly m_Cradle As SdmE2Cradle
    Private m_Settings As New Dictionary(Of String, String)
    Private ReadOnly m_Defaults As Dictionary(Of String, String)
    Private m_Factory As Dictionary(Of String, String)
    Private ReadOnly m_Air(SLOTS - 1) As Integer
    Private ReadOnly m_Gas(INLETS, SLOTS - 1) As Integer
    Private ReadOnly m_CalDate(SLOTS - 1) As String
    Private ReadOnly m_CalBefore(SLOTS - 1) As Integer
    Private ReadOnly m_CalAfter(SLOTS - 1) As Integer
    Private m_ClockOffset As TimeSpan = TimeSpan.Zero
    Private m_Pump As Integer
    Private m_ClearPolls As Integer
    Private m_CalCommand As String
    Private m_CalData As String
    Private m_CalPolls As Integer
    Private ReadOnly m_CalResult As New Dictionary(Of String, String)
    Private ReadOnly m_Flash(FLASH_SIZE - 1) As Byte
    Private ReadOnly m_Fram(FRAM_SIZE - 1) As Byte

    Public Sub New(ByVal serial As String, ByVal cradle As SdmE2Cradle)
        m_Cradle = cradle
        For i As Integer = 0 To SLOTS - 1
            m_Air(i) = SlotAir(i)
            m_Gas(1, i) = SlotInlet1(i)
            m_Gas(2, i) = SlotInlet2(i)
            If Present(SlotType(i)) Then
                m_CalDate(i) = FACTORY_DATE
                m_CalBefore(i) = SlotInlet1(i)
                m_CalAfter(i) = SlotInlet1(i)
            Else
                m_CalDate(i) = "000000000000"
                m_CalBefore(i) = NOT_SET
                m_CalAfter(i) = NOT_SET
            End If
        Next
        Fill(m_Flash)
        Fill(m_Fram)

        Put("IN", SdmE2Cradle.Fit(serial, 20))
        Put("HN", SdmE2Cradle.Fit("MFG-" & serial, 20))
        Put("VP", "20001")
        Put("VS", "7E21")
        Put("IT", Join(SlotType))
        Put("GP", Join(Array.ConvertAll(SlotPoint, Function(v) CStr(v))))
        Put("GU", Join(Array.ConvertAll(SlotUnit, Function(v) Hex(v))))
        Put("GF", Join(Array.ConvertAll(SlotFullScale, AddressOf Hex4)))
        Put("GD", Join(Array.ConvertAll(SlotDigit, Function(v) v.ToString("X2"))))
        Put("GN", "---,---,---,O2 ,H2S,CO ,---,---,---")
        Dim blocks(SLOTS - 1) As String
        For i As Integer = 0 To SLOTS - 1
            If Present(SlotType(i)) Then
                blocks(i) = SlotName(i) & "," & Hex4(SlotFullScale(i)) & "," & SlotDigit(i).ToString("X2") & "," & Hex(SlotUnit(i))
            Else
                blocks(i) = "---,0000,00,0"
            End If
        Next
        Put("GJ", Join(blocks))
        Put("UG", "0,0,1,2,4,0,0")
        Put("US", "0,0,0,0,0,0,0")
        Put("FL", "0064,0064,0064,0064")
        Put("A1", Join(Array.ConvertAll(SlotAlarm1, AddressOf Hex4)))
        Put("A2", Join(Array.ConvertAll(SlotAlarm2, AddressOf Hex4)))
        Put("AS", Join(Array.ConvertAll(SlotStel, AddressOf Hex4)))
        Put("AW", Join(Array.ConvertAll(SlotTwa, AddressOf Hex4)))
        Put("SA", Join(Array.ConvertAll(SlotAutoCal, AddressOf Hex4)))
        Put("AC", "0000,0000,0000,0000")
        ' Zero and span calibration values (SZ has 9, S1 one per slot).
        Put("SZ", Join(Enumerable.Repeat("0000", 9).ToArray()))
        Put("S1", Join(Enumerable.Repeat("0000", SLOTS).ToArray()))
        ' A/D channels: 6 = flow (below the HF threshold is a good flow), 11 = battery.
        Dim channels(13) As String
        For i As Integer = 0 To 13
            channels(i) = "0000"
        Next
        channels(6) = "0400"
        channels(11) = "0800"
        Put("HA", Join(channels))
        Put("H2", Join(Enumerable.Repeat("0000", 12).ToArray()))
        Put("HF", "0672")
        Put("DD", "0000")
        Put("SI", "0000,0000,0000,0000")
        Put("LP", "0,0")
        Put("AP", "0")
        Put("SC", "00B4")
        Put("SD", "0")
        Put("SM", "0")
        Put("XP", "3")
        Put("XI", "0")
        Put("XL", "0")
        Put("XA", "0")
        Put("XB", "0")
        Put("XW", "0")
        Put("XT", "1E")
        Put("UL", "5")
        Put("UZ", "00")
        Put("AT", "0")
        Put("SG", "0,0")
        Put("XE", "0,0")
        Put("HH", "00,00")
        Put("HE", "00,00,00")
        Put("RP", "0000,0000")
        Put("WB", "0,0,0")
        Put("LF", "0")
        Put("LR", "0")
        Put("AL", "0")
        Put("AQ", "0000")
        Put("FF", "0,0,0000,0000,0,0,0000,0000,0,0,0000,0000,0")
        ' Logger pointers: all zero, the logs are empty.
        Put("UA", "0000,0000,00,0000,00,0000,00,00,00,00,00,00,00,00")
        Put("LN", "00")
        Put("SJ", "0")
        Put("UJ", "0")
        Put("HB", "0")
        Put("FH", "0")
        Put("UV", "0")
        Put("XD", "0")
        Put("AF", "0")
        Put("UI", "0")
        Put("UW", "0")
        Put("BN", SdmE2Cradle.Fit("EAGLE2", 20))
        Put("LE", "1")
        Put("XC", "0")
        Put("IF", "0")
        Put("I1", "0000")
        Put("I2", "0000")
        Put("OC", "0")
        Put("XV", "01,01")
        Dim longNames() As String = {"Combustible", "Oxygen", "Toxic", "Smart sensor", "Infrared", "PID"}
        For t As Integer = 0 To 5
            Put("G1," & CStr(t), CStr(t) & "," & SdmE2Cradle.Fit(longNames(t), 20))
        Next
        For n As Integer = 0 To 4
            Put("LO," & Hex(n), Hex(n) & "," & ("USER" & CStr(n + 1)).PadLeft(20) & "," & ("U" & CStr(n + 1)).PadLeft(3) & ",0064")
        Next
        For n As Integer = 0 To 29
            Dim nn As String = n.ToString("X2")
            Put("LB," & nn, nn & "," & SdmE2Cradle.Fit("GAS " & nn, 20) & "," & "G" & nn & ",0064")
        Next
        For n As Integer = 0 To 34
            Dim nn As String = n.ToString("X2")
            Put("LA," & nn, nn & ",0000,0000,0064,0")
        Next
        For n As Integer = 0 To 16
            Dim nn As String = n.ToString("X2")
            Put("LS," & nn, nn & "," & SdmE2Cradle.Fit("VOC " & nn, 20) & "," & "V" & nn)
            ' High range 4000 ppm in steps of 2, low range 100.0 ppm in steps of 0.1, factor 2.00.
            Put("LJ," & nn, nn & ",0FA0,0,2,02,0032,0064,0032,000A,0000,00C8")
            Put("LI," & nn, nn & ",03E8,1,2,01,0032,0064,0032,000A,0000,00C8")
        Next
        ' Station IDs (128) and user IDs (32), 16 characters each, numbered from 1 in hex.
        For n As Integer = 1 To 128
            Put("XS," & n.ToString("X2"), Space(16))
        Next
        For n As Integer = 1 To 32
            Put("XZ," & n.ToString("X2"), Space(16))
        Next
        m_Defaults = New Dictionary(Of String, String)(m_Settings)
        m_Factory = New Dictionary(Of String, String)(m_Settings)
    End Sub

    ''' <summary>
    ''' On (True) or switched off by RO (the cradle then answers NOTUSED).
    ''' </summary>
    Public Property Powered As Boolean
        Get
            Return m_Cradle.DetectorOn
        End Get
        Set(ByVal value As Boolean)
            m_Cradle.DetectorOn = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces a stored setting (--set); False when there is no such key.
    ''' </summary>
    Public Function SetStored(ByVal key As String, ByVal value As String) As Boolean
        If Not m_Settings.ContainsKey(key) Then Return False
        m_Settings(key) = value
        Return True
    End Function

    ''' <summary>
    ''' Loads the flash image (shorter files fill the start; the rest stays 0xFF).
    ''' </summary>
    Public Sub LoadFlash(ByVal fileName As String)
        Dim image() As Byte = File.ReadAllBytes(fileName)
        Array.Copy(image, m_Flash, Math.Min(image.Length, m_Flash.Length))
    End Sub

    Public Function Answer(ByVal command As String, ByVal subCommand As String, ByVal data As String) As Reply
        Select Case subCommand
            Case "R"
                Return Read(command, data)
            Case "W"
                Return Write(command, data)
            Case "C"
                Return Check(command)
            Case "E"
                If command = "XC" Then
                    ' Clearing the logs: the flash is erased and BP reports "A" for a few polls.
                    Fill(m_Flash)
                    m_Settings("UA") = m_Defaults("UA")
                    m_ClearPolls = BUSY_POLLS
                    Return Reply.Ack()
                End If
        End Select
        Return Reply.Nak()
    End Function

    Private Function Read(ByVal command As String, ByVal data As String) As Reply
        Select Case command
            Case "DN"
                Dim values(SLOTS - 1) As String
                For i As Integer = 0 To SLOTS - 1
                    values(i) = If(Present(i), Hex4(Reading(i)), Hex4(NOT_SET))
                Next
                Return Reply.Text(Join(values))
            Case "HC"
                Return Reply.Text((Now + m_ClockOffset).ToString("yyMMddHHmmss", CultureInfo.InvariantCulture))
            Case "SO"
                If data <> "0" Then Exit Select
                Dim entries(SLOTS - 1) As String
                For i As Integer = 0 To SLOTS - 1
                    entries(i) = m_CalDate(i) & "," & Hex4(m_CalBefore(i)) & "," & Hex4(m_CalAfter(i))
                Next
                Return Reply.Text("0," & Join(entries))
            Case "BP"
                Dim answer As Reply = Reply.Text(CStr(m_Pump))
                If m_ClearPolls > 0 Then
                    m_ClearPolls -= 1
                    answer.Status = "A"
                End If
                Return answer
            Case "RC"
                Return Reply.Text(If(data = "", "EAGLE2", data))
            Case "XS", "XZ"
                ' A page of IDs (64 stations, 32 users): "PP," then the IDs, comma-separated; XS,R,FF is
                ' the second page of stations.
                Dim first As Integer = If(command = "XS" AndAlso data = "FF", 65, 1)
                Dim count As Integer = If(command = "XS", 64, 32)
                If data <> "00" AndAlso Not (command = "XS" AndAlso data = "FF") Then Exit Select
                Dim ids(count - 1) As String
                For n As Integer = 0 To count - 1
                    ids(n) = m_Settings(command & "," & (first + n).ToString("X2"))
                Next
                Return Reply.Text(data & "," & Join(ids))
            Case "DL"
                ' DL,R,AAAAAA,NNNN: NNNN blocks of 1024 bytes from address AAAAAA, raw.
                Dim parts() As String = data.Split(","c)
                Dim address, blocks As Integer
                If parts.Length = 2 AndAlso Integer.TryParse(parts(0), NumberStyles.HexNumber, CultureInfo.InvariantCulture, address) _
                    AndAlso Integer.TryParse(parts(1), NumberStyles.HexNumber, CultureInfo.InvariantCulture, blocks) _
                    AndAlso blocks > 0 AndAlso address + blocks * BLOCK <= FLASH_SIZE Then
                    Dim bytes(blocks * BLOCK - 1) As Byte
                    Array.Copy(m_Flash, address, bytes, 0, bytes.Length)
                    Return New Reply With {.Binary = bytes}
                End If
            Case "EP"
                Return New Reply With {.Binary = CType(m_Flash.Clone(), Byte())}
            Case "EF"
                Return New Reply With {.Binary = CType(m_Fram.Clone(), Byte())}
        End Select
        Dim key As String = If(data = "", command, command & "," & data)
        If m_Settings.ContainsKey(key) Then
            Return Reply.Text(m_Settings(key))
        End If
        Return Reply.Nak()
    End Function

    Private Function Write(ByVal command As String, ByVal data As String) As Reply
        Select Case command
            Case "HC"
                Dim clock As Date
                If Date.TryParseExact(data, "yyMMddHHmmss", CultureInfo.InvariantCulture, DateTimeStyles.None, clock) Then
                    m_ClockOffset = clock - Now
                    Return Reply.Text(data)
                End If
                Return Reply.Nak()
            Case "SZ", "S1", "S2"
                If command = "S2" AndAlso Not ValidSpan(data) Then Return Reply.Nak()
                m_CalCommand = command
                m_CalData = data
                m_CalPolls = BUSY_POLLS
                Return Reply.Ack()
            Case "RO"
                Powered = False
                Return Reply.Ack()
            Case "EX"
                Return Reply.Ack()
            Case "UX"
                m_Settings = New Dictionary(Of String, String)(m_Defaults)
                Return Reply.Ack()
            Case "UD"
                m_Factory = New Dictionary(Of String, String)(m_Settings)
                Return Reply.Ack()
            Case "UP"
                m_Settings = New Dictionary(Of String, String)(m_Factory)
                Return Reply.Ack()
            Case "BP"
                Dim n As Integer
                If Integer.TryParse(data, n) AndAlso n >= 0 AndAlso n <= 9 Then
                    m_Pump = n
                    Return Reply.Text(data)
                End If
                Return Reply.Nak()
        End Select

        ' A setting: plain, or indexed by its first field (LB,W,NN,... and the like).
        Dim key As String = command
        Dim value As String = data
        If Not m_Settings.ContainsKey(key) Then
            Dim comma As Integer = data.IndexOf(","c)
            If comma <= 0 Then Return Reply.Nak()
            key = command & "," & data.Substring(0, comma)
            If Not m_Settings.ContainsKey(key) Then Return Reply.Nak()
            ' Station and user IDs are stored without their number.
            If command = "XS" OrElse command = "XZ" Then value = data.Substring(comma + 1)
        End If
        Dim stored As String = m_Settings(key)
        Dim map() As Integer = Nothing
        If PartialWrites.TryGetValue(key, map) Then
            Dim fields() As String = stored.Split(","c)
            Dim written() As String = data.Split(","c)
            If written.Length = map.Length Then
                For k As Integer = 0 To map.Length - 1
                    If fields(map(k)).Length = written(k).Length Then fields(map(k)) = written(k)
                Next
                m_Settings(key) = Join(fields)
            End If
        ElseIf value.Length = stored.Length Then
            ' Only a write of the read's own layout is kept; any other is echoed only.
            m_Settings(key) = value
        End If
        Return Reply.Text(data)
    End Function

    ''' <summary>
    ''' A completion poll: "busy" (SUB) until the calibration is done, then its result per slot
    ''' (1 done, 0 failed, 2 not asked for).
    ''' </summary>
    Private Function Check(ByVal command As String) As Reply
        If command = m_CalCommand Then
            If m_CalPolls > 0 Then
                m_CalPolls -= 1
                Return Reply.Busy()
            End If
            m_CalResult(command) = Complete(command, m_CalData)
            m_CalCommand = Nothing
        End If
        If m_CalResult.ContainsKey(command) Then
            Return Reply.Text(m_CalResult(command))
        End If
        If command = "XC" Then Return Reply.Ack()
        Return Reply.Nak()
    End Function

    ''' <summary>
    ''' Finishes a calibration. Zero (SZ) sets the fresh-air readings to clean air; span (S2,W,
    ''' flags,values) makes each flagged sensor read the given value in the gas now let in and
    ''' records the calibration (SO); S1 keeps the readings.
    ''' </summary>
    Private Function Complete(ByVal command As String, ByVal data As String) As String
        Dim result(SLOTS - 1) As String
        Dim values() As String = Nothing
        If command = "S2" Then values = data.Substring(SLOTS + 1).Split(","c)
        For i As Integer = 0 To SLOTS - 1
            Dim asked As Boolean = (command <> "S2") OrElse data(i) = "1"c
            If Not asked Then
                result(i) = "2"
            ElseIf Not Present(i) Then
                result(i) = If(command = "S2", "0", "2")
            Else
                result(i) = "1"
                Select Case command
                    Case "SZ"
                        m_Air(i) = CleanAir(i)
                    Case "S2"
                        Dim value As Integer = Convert.ToInt32(values(i), 16)
                        m_CalDate(i) = (Now + m_ClockOffset).ToString("yyMMddHHmmss", CultureInfo.InvariantCulture)
                        m_CalBefore(i) = Reading(i)
                        m_CalAfter(i) = value
                        If m_Cradle.Valve = 0 Then
                            m_Air(i) = value
                        Else
                            m_Gas(m_Cradle.Valve, i) = value
                        End If
                End Select
            End If
        Next
        Return Join(result)
    End Function

    Private Function ValidSpan(ByVal data As String) As Boolean
        If data.Length < SLOTS + 1 OrElse data(SLOTS) <> ","c Then Return False
        For i As Integer = 0 To SLOTS - 1
            If data(i) <> "0"c AndAlso data(i) <> "1"c Then Return False
        Next
        Dim values() As String = data.Substring(SLOTS + 1).Split(","c)
        If values.Length <> SLOTS Then Return False
        Dim n As Integer
        For Each v As String In values
            If Not Integer.TryParse(v, NumberStyles.HexNumber, CultureInfo.InvariantCulture, n) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' What slot i reads now: the gas of the open inlet, or fresh air when the valve is shut.
    ''' </summary>
    Private Function Reading(ByVal i As Integer) As Integer
        If m_Cradle.Valve = 0 Then Return m_Air(i)
        Return m_Gas(m_Cradle.Valve, i)
    End Function

    ''' <summary>
    ''' Clean air: 20.9 vol% for an O2 sensor, 0 for the others, in the slot's decimals.
    ''' </summary>
    Private Function CleanAir(ByVal i As Integer) As Integer
        If SlotTypeAt(i) <> "1" Then Return 0
        Return CInt(Math.Round(20.9 * 10 ^ PointAt(i)))
    End Function

    Private Function Present(ByVal i As Integer) As Boolean
        Return Present(SlotTypeAt(i))
    End Function

    Private Shared Function Present(ByVal type As String) As Boolean
        Return type.Trim() <> "@" AndAlso type.Trim() <> ""
    End Function

    Private Function SlotTypeAt(ByVal i As Integer) As String
        Dim types() As String = m_Settings("IT").Split(","c)
        Return If(i < types.Length, types(i), "@")
    End Function

    Private Function PointAt(ByVal i As Integer) As Integer
        Dim points() As String = m_Settings("GP").Split(","c)
        Dim p As Integer
        If i < points.Length AndAlso Integer.TryParse(points(i), NumberStyles.HexNumber, CultureInfo.InvariantCulture, p) Then Return p
        Return 0
    End Function

    Private Sub Put(ByVal key As String, ByVal value As String)
        m_Settings(key) = value
    End Sub

    Private Shared Function Join(ByVal parts() As String) As String
        Return String.Join(",", parts)
    End Function

    Private Shared Function Hex4(ByVal value As Integer) As String
        Return (value And &HFFFF).ToString("X4")
    End Function

    Private Shared Sub Fill(ByVal image() As Byte)
        For i As Integer = 0 To image.Length - 1
            image(i) = &HFF
        Next
    End Sub

End Class
