Partial Public MustInherit Class BaseDevice

    ''' <summary>
    ''' Values of err and of the process results in frmMain. SolenoidFault is the -5 a failed
    ''' valve or pump write leaves (COMMUNICATION ERROR in the log view), CradleFault the -9 of an
    ''' exception. The ERR_ members are the same two codes as returned by the device commands
    ''' (EAGLE2.StelTwaAlarms): -5 when the echo never matched, -9 after an exception.
    ''' </summary>
    Public Enum EnumErr
        NONE = 0
        SolenoidFault = -5
        CradleFault = -9
        ERR_CheckDataErr = -5
        ERR_PortSys = -9
        ''' <summary>ExecuteCalibration ran to its end (or had nothing to do): 0, success.</summary>
        CONTINUE_PROCESS = 0
        ''' <summary>ExecuteCalibration stopped because getSolenoid found no usable cylinder.</summary>
        RESUME_PROCESS = 1
    End Enum

    ''' <summary>
    ''' Sensor types as read into SensorType.Read.Type (mdlCalibrationStation.SensorTypeEnum).
    ''' </summary>
    Public Enum EnumSensor
        SensorTOX = SensorTypeEnum.enumSensorTOX
    End Enum

    ''' <summary>
    ''' Argument of frmMain.ShowResult: 1 shows the calibration result (Ctrl+Shift+C), 0 the bump
    ''' test result (Ctrl+Shift+T).
    ''' </summary>
    Public Enum EnumTimeZone
        SingleCal = 1
    End Enum

End Class
