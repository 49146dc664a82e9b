Partial Public Class EAGLE2

    ' Control characters of the frame, the same as BaseCommunication's.
    Private Const MES_EOT As Char = EOT

    Private Class ASCII
        Public Const ACK As Char = BaseCommunication.ACK
        Public Const EOT As Char = BaseCommunication.EOT
    End Class

    Private Class ControlChar
        Public Const EOT As Char = BaseCommunication.EOT
    End Class

    ''' <summary>
    ''' Results of the device commands, as MakeCmdStrAndSendCmdStr and the other families return
    ''' them: 0 success, -5 the echo of a write never matched, -9 an exception.
    ''' </summary>
    Private Enum Rs232Result
        NoError = 0
        SetCommandWriteError = -5
        CmdUnknowError = -9
    End Enum

    ''' <summary>
    ''' Sensor type codes of IT,R (mdlCalibrationStation.SensorTypeEnum) for the IR and PID slots.
    ''' </summary>
    Private Enum SensorTypePID
        Ir = SensorTypeEnum.enumSensorIR
        PID = SensorTypeEnum.enumSensorPID
    End Enum

    ''' <summary>
    ''' Sensor type codes of IT,R: the catalytic (hot-wire) sensor, type 0, is the one whose
    ''' values go through code2ppm and are scaled by FullScale / Ratio.
    ''' </summary>
    Private Class EnumSensorType
        Public Const Ratio As Integer = SensorTypeEnum.enumSensorCAT
        Public Const WIRE_TYPE As Integer = SensorTypeEnum.enumSensorCAT
        Public Enum e_SensorType
            e_Gas = SensorTypeEnum.enumSensorCAT
        End Enum
    End Class

    ''' <summary>
    ''' Third byte of an interval record: below CAL_PRE_CC (high nibble 0) the record holds a
    ''' reading of the sensor in the low nibble, from it on an event.
    ''' </summary>
    Private Enum CalCode
        CAL_PRE_CC = &H10
    End Enum

    ''' <summary>
    ''' Trend interval codes of XP (one digit, sent with CStr and read back as hex).
    ''' </summary>
    Private Enum Enum_IntervalTrendCycle_PC
        s5 = 0
        s10 = 1
        s20 = 2
        s30 = 3
        s60 = 4
        s180 = 5
        s300 = 6
        s600 = 7
    End Enum

    ''' <summary>
    ''' The trend interval in seconds, as IntervalTrendCycle.Read holds it.
    ''' </summary>
    Private Enum EnumIntervalTrendCycle
        s5 = 5
        s10 = 10
        s20 = 20
        s30 = 30
        s60 = 60
        s180 = 180
        s300 = 300
        s600 = 600
    End Enum

    ''' <summary>
    ''' LOG_HEAD Types codes of the EAGLE2 headers (see mdlCalibrationStation.HeaderTypeEnums):
    ''' 1 interval, 9 interval with sampling (bar hole), 2 alarm trend; the others name the
    ''' codes 3, 5, 6 and 7 that CheckDuplicate is asked for.
    ''' </summary>
    Private Enum HeadTypeCodesEnum
        cstNBIType = 1
        cstNBIType_GB = 9
        cstBarholeType = 9
        cstAlarmLogType = 2
        cstCommonType = 3
        cst83CommonFmt = 5
        cst26CommonFmt = 6
        cst86CommonFmtGB = 7
    End Enum

End Class
