Partial Public Class CradleGX2009

    ''' <summary>
    ''' Results of the cradle commands, the codes of the other cradle classes: 0 success, -1
    ''' timeout (SendCommand), -2 checksum, -3 NAK, -4 header, -5 SUB or a write whose echo
    ''' never matched, -9 an exception.
    ''' </summary>
    Private Const ERR_NONE As Integer = 0
    Private Const ERR_TIMEOUT As Integer = -1
    Private Const ERR_CHECKSUM As Integer = -2
    Private Const ERR_RESPONSE As Integer = -3
    Private Const ERR_HEARDER As Integer = -4
    Private Const ERR_FATAL As Integer = -5
    Private Const ERR_UNEXPECTED As Integer = -9

    ' Subcommands of the frame: read, write, start, end.
    Private Const CMD_R As String = "R"
    Private Const CMD_W As String = "W"
    Private Const CMD_S As String = "S"
    Private Const CMD_E As String = "E"

    ' Cradle command codes.
    ''' <summary>Solenoid valves.</summary>
    Private Const ENQ_BC As String = "BC"
    ''' <summary>Pump.</summary>
    Private Const ENQ_BP As String = "BP"
    ''' <summary>Serial number.</summary>
    Private Const ENQ_IN As String = "IN"
    ''' <summary>Charging.</summary>
    Private Const ENQ_JB As String = "JB"
    ''' <summary>Docked detector.</summary>
    Private Const ENQ_RC As String = "RC"
    ''' <summary>LEDs.</summary>
    Private Const ENQ_RK As String = "RK"
    ''' <summary>Solenoid type (count).</summary>
    Private Const ENQ_UV As String = "UV"
    ''' <summary>ROM version.</summary>
    Private Const ENQ_VP As String = "VP"
    ''' <summary>ROM checksum.</summary>
    Private Const ENQ_VS As String = "VS"

End Class
