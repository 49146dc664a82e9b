Partial Public Class frmMain

    ' Levels passed to WriteLogList: 1 is a standard line, 2 a detail line (indented, left out
    ' while LogListMode is 1). They are the AppLog.EnumLogMode values of the same meaning.
    Private Const LOG_LEVEL_1 As Short = General.AppLog.EnumLogMode.RELEASE
    Private Const LOG_LEVEL_2 As Short = General.AppLog.EnumLogMode.DEBUG

    Private Enum EnumMessageType
        ProcessInfo = General.AppLog.EnumLogMode.RELEASE
    End Enum

    ''' <summary>
    ''' Values of BaseDevice.err during calibration and bump, the codes the log view
    ''' (frmLog.HistoryDetail) and the cradle LEDs (frmMain.EepromCheck and .BumpResult) read:
    ''' -4 insufficient flow (blinks green), -5 communication error, -6 zero calibration failed, -9 any other error.
    ''' ZeroCalibrationCheck answering -5 (SUB) means the zero calibration is still running.
    ''' </summary>
    Private Enum EnumError
        AirFlow_Low = -4
        ZeroCalibration_Write = -5
        ZeroCalibration_Failed = -6
        Exception = -9
    End Enum

    Private Const ERR_NONE As Integer = 0
    ''' <summary>A command to the detector failed: communication error.</summary>
    Private Const ERR_CONNECTION_OTHER As Integer = EnumError.ZeroCalibration_Write

    ' Flammable pattern subcommands (LP,W). 1 and 2 are the patterns of older firmware, which
    ' the detector echoes into FlammablePattern; FlammableNew firmware takes the states 3 and 4
    ' (5 restores), which leave FlammablePattern as it was.
    Private Const SUBCMD_LEL_VOL_CONC1 As Integer = 1
    Private Const SUBCMD_LEL_VOL_CONC2 As Integer = 2
    Private Const SUBCMD_LEL_VOL_STATE As Integer = 3
    Private Const SUBCMD_LEL_VOL_STATE2 As Integer = 4

    ' Added up over the cylinders of a calibration run; from 100 on (a vol% combustible gas was
    ' applied) AirTime purges with air for at least 30 s.
    Private Const GAS_NULL As Integer = 0
    Private Const GAS_LEL As Integer = 1
    Private Const GAS_VOL As Integer = 100

    ''' <summary>
    ''' First sensor index checked by CatOnOff: the slots after the four standard sensors, where
    ''' EAGLE2 carries its IR and PID sensors.
    ''' </summary>
    Private Const BUMP_COUNT As Integer = 4

    ''' <summary>Sensor type code of a CO2 sensor (7).</summary>
    Private Const SENSORTYPE_CO2 As Integer = SensorTypeEnum.enumSensorOTHER

    Private Enum EnumSensorType
        IR = SensorTypeEnum.enumSensorIR
    End Enum

    ''' <summary>GX-2012 sensor type of slot 3 when it holds the CO2 sensor.</summary>
    Private Enum EnumCO2SensorType
        IR_10000_PPM = SensorTypeEnum.enumSensorOTHER
    End Enum

    ''' <summary>
    ''' SENSOR_TYPE codes of the ASA-10 temperature and humidity channels, which are never
    ''' calibrated. No detector of this program writes them (codes 8 to 15 are unused).
    ''' </summary>
    Private Enum EnumSensorName
        ASA10Temp = 8
        ASA10Humi = 9
    End Enum

    ''' <summary>
    ''' Holder of the values used with BaseDevice.catOnOff / catOnOffWrite (LE) and
    ''' BaseDevice.Unit.
    ''' </summary>
    Private Class DeviceItem
        ''' <summary>catOnOff is -1 when LE,R failed (not supported); LE,W 1 enables, 0 disables.</summary>
        Public Enum EnumFunctionStatus
            NOTSUPPORT = -1
            DISABLE = 0
            ENABLE = 1
        End Enum
        ''' <summary>Unit code 0 (vol%), under which the catalytic sensor must stay off.</summary>
        Public Enum EnumUnit
            NONE = 0
        End Enum
    End Class

    ''' <summary>
    ''' Type of the unused local calResults in frmMain.CalibrationSteps; no member is read.
    ''' </summary>
    Private Class StructureCal
    End Class

End Class
