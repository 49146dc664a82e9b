Partial Public Class CX2

    ' Control characters of the frame, the same as BaseCommunication's.
    Private Const vbStx As Char = STX
    Private Const vbEtx As Char = ETX
    Private Const vbEot As Char = EOT
    Private Const vbAck As Char = ACK
    Private Const vbNak As Char = NAK
    ''' <summary>SUB at the status position: the detector is busy or refused the request.</summary>
    Private Const vbSub As Char = SUBS
    Private Const asciiACK As Char = ACK

    ''' <summary>
    ''' Results of MakeCmdStrAndSendCmdStr, the codes of every device class: 0 success, -1 timeout
    ''' (SendCommand), -2 checksum, -3 NAK, -4 header, -5 SUB (returned without retry).
    ''' </summary>
    Private Const cERR_NORMAL As Integer = 0
    Private Const cERR_TIME_OUT As Integer = -1
    Private Const cERR_CHECK_SUM As Integer = -2
    Private Const cERR_RESPONSE As Integer = -3
    Private Const cERR_HEADER2 As Integer = -4
    Private Const cERR_INVALID_DATA As Integer = -5

    ''' <summary>
    ''' Markers stored in the trend files for a reading that is not a number, the values the
    ''' other families store for the flash codes: "*****" or blank is no value (FFFF, -101),
    ''' "OVER" over range (FEFE, -118), "FAIL" sensor failure (DDDD, -121).
    ''' </summary>
    Private Const SENSOR_IDLE As Integer = enumGasEventNONE
    Private Const SENSOR_OVERRANGE As Integer = enumGasEventIMPOSSIBLE
    Private Const SENSOR_FAIL As Integer = enumGasEventNODATA

    ''' <summary>
    ''' Levels passed to frmMain.WriteLogList: both are standard lines (AppLog RELEASE), as the
    ''' other families write the same messages.
    ''' </summary>
    Private Enum EnumLogType
        ERR = General.AppLog.EnumLogMode.RELEASE
        INFO = General.AppLog.EnumLogMode.RELEASE
    End Enum

    ''' <summary>
    ''' Sensor types stored in SensorType.Read.Type and written to SENSOR_TYPE: slot 0 is the CO
    ''' sensor (toxic), slot 1 the oxygen sensor, as frmDeviceCX2 sets them.
    ''' </summary>
    Private Enum EnumSensorType
        NoDefine = SensorTypeEnum.enumSensorNONE
        AssistSensor = SensorTypeEnum.enumSensorTOX
        Sensor = SensorTypeEnum.enumSensorOXY
    End Enum

    ''' <summary>
    ''' Command codes of the frame.
    ''' </summary>
    Private Class Command
        ''' <summary>Current gas readings.</summary>
        Public Const DN As String = "DN"
        ''' <summary>First alarm points.</summary>
        Public Const A1 As String = "A1"
        ''' <summary>Second alarm points.</summary>
        Public Const A2 As String = "A2"
    End Class

End Class
