Partial Public Class Series03

    ' Control character codes for Chr(), the same characters as BaseCommunication's.
    Private Const CHAR_ETX As Integer = AscW(ETX)
    Private Const CHAR_EOT As Integer = AscW(EOT)
    Private Const CHAR_ACK As Integer = AscW(ACK)

    Private Class CommCommand
        Public Const ACK As Char = BaseCommunication.ACK
    End Class

    ''' <summary>
    ''' Results of the device commands, as the other families return them: 0 success, -5 the
    ''' echo of a write never matched, -9 an exception.
    ''' </summary>
    Private Enum CommErr
        NORMAL = 0
        ERR_RETRYOVER = -5
        ERR_EXECPTION = -9
    End Enum

    ''' <summary>Success of the reads and of InsertDeviceLog.</summary>
    Private Const NO_ERROR As Integer = CommErr.NORMAL

    ''' <summary>
    ''' Level passed to frmMain.WriteLogList: a standard line (AppLog RELEASE).
    ''' </summary>
    Private Enum RichTextBoxStyle
        Plain = General.AppLog.EnumLogMode.RELEASE
    End Enum

    ''' <summary>
    ''' GasBase.Sampling of a history: 0 a calibration, anything else a bump test.
    ''' </summary>
    Private Enum MeasModeEnums
        calibration = 0
    End Enum

End Class
