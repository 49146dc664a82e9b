Partial Public Class frmTrend

    ''' <summary>
    ''' m_LogType: 0 a plain log, 1 a calibration log (LOGS).
    ''' </summary>
    Private Enum EnumLogType
        NORMAL = 0
        CALIBRATION = 1
    End Enum

    ''' <summary>
    ''' Row type of m_Graph.DataType (0 a reading, others an event row) and the event codes a
    ''' channel value may hold (mdlCalibrationStation): INHIBITION, PURGE and COMP1 are the
    ''' %LEL, ppm and vol% states of a CAT sensor with a ratio, CALIBRATION the calibration event,
    ''' ID_CHANGE the station ID change whose text is in COMMONDATA.
    ''' </summary>
    Private Enum EnumLogData
        NORMAL = 0
        INHIBITION = enumGasEventOpeLEL
        PURGE = enumGasEventOpePPM
        COMP1 = enumGasEventOpeVOL
        CALIBRATION = enumGasEventCAL
        ID_CHANGE = enumGasEventOpeSTATION
    End Enum

    ''' <summary>
    ''' Units of the CAT radio buttons (rdoCATGraph0..2): %LEL -173, ppm -174, vol% -175.
    ''' </summary>
    Private Enum EnumCATGraphType
        PERCENT = enumGasEventOpeLEL
        PERCENTTLV = enumGasEventOpePPM
        LIE = enumGasEventOpeVOL
    End Enum

    ''' <summary>
    ''' IR graph mode: absolute (rdoIRGraph0, -173); -175 is the high range.
    ''' </summary>
    Private Enum EnumIRGraphType
        ABSOLUTE = enumGasEventOpeLEL
    End Enum

End Class
