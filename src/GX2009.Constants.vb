Partial Public Class GX2009

    ''' <summary>The NAK of the frame, the same as BaseCommunication's.</summary>
    Private Const NACK As Char = NAK

    ''' <summary>
    ''' Holder of the result code that Cradle.SendCommand and MakeCmdStrAndSendCmdStr give for
    ''' success.
    ''' </summary>
    Private Class GLOBALS
        Public Const baser_SUCCESS As Integer = 0
    End Class

    ' Subcommands of the frame: read, write, completion poll.
    Private Const CMD_READ As String = "R"
    Private Const CMD_WRITE As String = "W"
    Private Const CMD_CHECK As String = "C"

    ''' <summary>
    ''' Command codes of the frame used in GX2009.vb.
    ''' </summary>
    Private Class GasSensor
        ''' <summary>Zero calibration.</summary>
        Public Const SZ As String = "SZ"
        ''' <summary>Station IDs.</summary>
        Public Const XS As String = "XS"
        ''' <summary>Span calibration.</summary>
        Public Const S1 As String = "S1"
        ''' <summary>User name.</summary>
        Public Const HN As String = "HN"
        ''' <summary>User IDs.</summary>
        Public Const XZ As String = "XZ"
    End Class

    Private Class Condition
        ''' <summary>Serial number.</summary>
        Public Const [IN] As String = "IN"
    End Class

    ''' <summary>
    ''' Text lengths given to ChkNulls/ChkNullsQuotes: 16 for user and station IDs, 20 for the
    ''' serial number, as in the other families' SQL.
    ''' </summary>
    Private Enum SQLNull
        chkString16 = 16
        chkString20 = 20
    End Enum

    ''' <summary>Function state read from the detector: 1 is on (BumpFunc).</summary>
    Private Enum eFuncSt
        [oN] = 1
    End Enum

    ''' <summary>
    ''' Sensor types stored in SensorType.Read.Type (mdlCalibrationStation.SensorTypeEnum), as
    ''' GX2009.DetectorOptions writes them: slot 0 catalytic, slot 1 oxygen, slots 2 and 3 toxic.
    ''' </summary>
    Private Enum EnumSensorType
        CatalystCombustible = SensorTypeEnum.enumSensorCAT
        OxygenConcentration = SensorTypeEnum.enumSensorOXY
        ElectrochemicalToxic = SensorTypeEnum.enumSensorTOX
    End Enum

End Class
