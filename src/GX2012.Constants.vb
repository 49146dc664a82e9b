Partial Public Class GX2012

    ' Control characters of the frame, the same as BaseCommunication's.
    Private Const CTRL_EOT As Char = EOT
    Private Const CTRL_ACK As Char = ACK

    ''' <summary>
    ''' Holder of the command results, the codes of the other device classes.
    ''' </summary>
    Private Class Cls_DockingE2
        Public Enum Ret
            Success = 0
            ''' <summary>The echo of a write never matched.</summary>
            SettingError = -5
            ''' <summary>An exception.</summary>
            Others = -9
        End Enum
    End Class

    ''' <summary>
    ''' Sensor types stored in SensorType.Read.Type and written to SENSOR_TYPE, as
    ''' mdlCalibrationStation.SensorTypeEnum codes (frmDevice2012 compares them): CO and H2S are
    ''' toxic, Other is the CO2 sensor (type 7, frmMain.BumpResult), CMB_20 the thermal conductivity
    ''' channel for vol% combustibles.
    ''' </summary>
    Private Enum EnumGXSensorType
        None = SensorTypeEnum.enumSensorNONE
        O2 = SensorTypeEnum.enumSensorOXY
        H2S = SensorTypeEnum.enumSensorTOX
        CO = SensorTypeEnum.enumSensorTOX
        CMB_20 = SensorTypeEnum.enumSensorTC
        Other = SensorTypeEnum.enumSensorOTHER
    End Enum

    ''' <summary>
    ''' Start value of a buffer field that holds no reading yet: -101, the "no value" marker.
    ''' </summary>
    Private Enum EnumControllerValue
        Start = enumGasEventNONE
    End Enum

    ''' <summary>
    ''' GasBase.Sampling: 0 is a plain interval log (LOG_HEAD Types 1), anything else sampling (9).
    ''' </summary>
    Private Enum enumStnSampling
        GM_Interval = 0
    End Enum

    ''' <summary>AlarmPattern.Read before a read succeeds.</summary>
    Private Enum C_AlarmPattern
        None = 0
    End Enum

    ''' <summary>IntervalTrendCycle.Read (seconds) before a read succeeds: 10 minutes.</summary>
    Private Enum C_IntervalTrendCycle
        HH10Minutes = 600
    End Enum

End Class
