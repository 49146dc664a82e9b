' Stand-in for the SDM-E2 cradle itself (frame address 01): its serial number, LEDs, gas valves,
' pump and charger, and whether a detector sits in it. See Program.vb.

''' <summary>
''' The cradle's state and its answers. Valve 0 lets air in; valve n (1, 2) the gas of inlet n.
''' </summary>
Public Class SdmE2Cradle

    Private Const ROM_VERSION As String = "E2C01"
    Private Const ROM_SUM As String = "5A3C"
    Private Const SOLENOIDS As Integer = 2

    Private m_Serial As String
    Private ReadOnly m_Leds(4) As Integer
    Private m_Pump As Integer
    Private m_ChargeState As Integer
    Private m_ChargeEnd As Date
    Private m_Display As String = "01"

    ''' <summary>A detector sits in the cradle.</summary>
    Public Docked As Boolean
    ''' <summary>The open gas valve: 0 = air, 1..2 = gas inlet.</summary>
    Public Valve As Integer

    Public Sub New(ByVal serial As String)
        m_Serial = Fit(serial, 11)
    End Sub

    ''' <summary>
    ''' The detector is switched on and docked (RC answers with its model), else "NOTUSED".
    ''' </summary>
    Public Property DetectorOn As Boolean = True

    Public Function Answer(ByVal command As String, ByVal subCommand As String, ByVal data As String) As Reply
        Select Case command & "," & subCommand
            Case "RC,R"
                Return Reply.Text(If(Docked AndAlso DetectorOn, "EAGLE2 ", "NOTUSED"))
            Case "IN,R"
                Return Reply.Text(m_Serial)
            Case "IN,W"
                m_Serial = Fit(data, 11)
                Return Reply.Text(data)
            Case "VP,R"
                Return Reply.Text(ROM_VERSION)
            Case "VS,R"
                Return Reply.Text(ROM_SUM)
            Case "RK,R"
                Dim position As Integer
                If Integer.TryParse(data, position) AndAlso position >= 1 AndAlso position <= 4 Then
                    Return Reply.Text(CStr(m_Leds(position)))
                End If
            Case "RK,W"
                Dim parts() As String = data.Split(","c)
                Dim position, led As Integer
                If parts.Length = 2 AndAlso Integer.TryParse(parts(0), position) AndAlso Integer.TryParse(parts(1), led) _
                    AndAlso position >= 1 AndAlso position <= 4 AndAlso led >= 0 AndAlso led <= 6 Then
                    m_Leds(position) = led
                    Return Reply.Text(data)
                End If
            Case "BC,R"
                Return Reply.Text(CStr(Valve))
            Case "BC,W"
                Dim n As Integer
                If Integer.TryParse(data, n) AndAlso n >= 0 AndAlso n <= SOLENOIDS Then
                    Valve = n
                    Return Reply.Text(data)
                End If
            Case "BP,R"
                Return Reply.Text(CStr(m_Pump))
            Case "BP,W"
                Dim n As Integer
                If Integer.TryParse(data, n) AndAlso n >= 0 AndAlso n <= 9 Then
                    m_Pump = n
                    Return Reply.Text(data)
                End If
            Case "JB,R"
                ' "state,seconds left": 0 idle, 2 charging.
                Dim left As Integer = 0
                If m_ChargeState = 2 Then
                    left = CInt(Math.Max(0, (m_ChargeEnd - Now).TotalSeconds))
                    If left = 0 Then m_ChargeState = 0
                End If
                Return Reply.Text(CStr(m_ChargeState) & "," & left.ToString("X4"))
            Case "JB,S"
                If Docked Then
                    m_ChargeState = 2
                    m_ChargeEnd = Now.AddHours(1)
                End If
                Return Reply.Text(data)
            Case "JB,E"
                m_ChargeState = 0
                Return Reply.Text(data)
            Case "EX,R"
                Return Reply.Text(m_Display)
            Case "EX,W"
                If data <> "" Then m_Display = data
                Return Reply.Ack()
        End Select
        Return Reply.Nak()
    End Function

    ''' <summary>
    ''' text cut or padded with spaces to width characters.
    ''' </summary>
    Friend Shared Function Fit(ByVal text As String, ByVal width As Integer) As String
        If text.Length > width Then Return text.Substring(0, width)
        Return text.PadRight(width)
    End Function

End Class
