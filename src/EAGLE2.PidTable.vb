' Sends two-letter commands with R or W through MakeCmdStrAndSendCmdStr for PID table entries,
' conversion entries and several single-value settings, then parses the fixed-position reply into
' the m_ Read fields. Each method sets m_CommTimeOut first and returns one of three results: 0 on
' success, the send routine's nonzero code on failure, or CmdUnknowError after logging an
' exception. The multi-field writes resend until the payload echoed from index 10 matches the sent
' Data, then parse that echo into the same cache a read fills. The LJ and LA reads set flags on a
' -3 result, and those flags make the matching writes return 0 without sending. Two binary dump
' routines receive a raw block and write it into FilePath.
Imports DockingE2.General
Imports System.IO.Ports
Imports System.IO

Partial Public Class EAGLE2
    Inherits BaseDevice
    
#Region "09 - PID"
    ''' <summary>
    ''' Reads PID entry No with LJ and fills slot 0 of m_PIDtable.Read(No). The reply is fixed-width
    ''' from index 10: No at 10–11, FullScale 13–16, Point 18, Unit 20, Digit 22–23, Warn 25–28,
    ''' Alarm 30–33, Stel 35–38, Twa 40–43, AutoCal 45–48 and Factor 50–53, separated by commas.
    ''' </summary>
    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "LJ"
            Dim Com As String = "R"
            ' Entry number as at least two uppercase hex digits, e.g. No 10 sends "0A" and No 3
            ' sends "03".
            Dim Data As String = Hex$(No).PadLeft(2, "0"c)

            '[Recieve Value]
            Dim RData As String = ""
            Dim pointValue As Integer

            'MR_B, MR_C, MR_E には未対応

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                ' A -3 result is not passed on: both flags are set and 0 is returned, so callers
                ' see success while PIDHighWrite later skips sending.
                If iRtn = -3 Then
                    NAK_LJ = True
                    m_invalidLJ = True
                    Return 0
                End If
                Return iRtn
            End If

            ' The point count is read first because every scaled field below except Factor is
            ' converted with it; a non-digit here throws and ends in CmdUnknowError.
            pointValue = CInt(RData.Substring(18, 1))
            m_PIDtable.Read(No).Point(0) = pointValue
            m_PIDtable.Read(No).FullScale(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(13, 4), pointValue)
            ' Unit is one hex character turned into a code number and then into text by
            ' CodeUnitStr.
            m_PIDtable.Read(No).Unit(0) = g_ClsOther.CodeUnitStr(CInt("&H" & RData.Substring(20, 1)))
            m_PIDtable.Read(No).Digit(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(22, 2), pointValue)
            m_PIDtable.Read(No).Warn(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(25, 4), pointValue)
            m_PIDtable.Read(No).Alarm(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(30, 4), pointValue)
            m_PIDtable.Read(No).Stel(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(35, 4), pointValue)
            m_PIDtable.Read(No).Twa(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(40, 4), pointValue)
            m_PIDtable.Read(No).AutoCal(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(45, 4), pointValue)
            ' ここはポイントはｓ２だから（で問題はない) 中はは1をpointにしている
            m_PIDtable.Read(No).Factor(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(50, 4), 2)

            ' Cleared only after a full parse, so a good read re-enables PIDHighWrite as long as
            ' NAK_LJ and m_invalidLI are also clear.
            m_invalidLJ = False
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Builds the LJ write payload in the same field order that PIDHighRead parses and sends it.
    ''' The read cache then gets the device's echo, not the arguments.
    ''' </summary>
    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
        Try
            ' Returns 0 without sending when an earlier LJ read got -3 or the LI flag is set, so
            ' the caller cannot tell a skipped write from a successful one.
            If NAK_LJ OrElse m_invalidLJ OrElse m_invalidLI Then Return 0

            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "LJ"
            Dim Com As String = "W"
            Dim Data As String = ""

            '[Data]
            Dim Delm As String = ""
            Delm = ","
            Data &= Hex$(No).PadLeft(2, "0"c) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(FullScale, Point) & _
                   Delm & Hex$(Point) & _
                   Delm & Hex$(Unit) & _
                   Delm & Right$("00" & Hex$(Digit / 0.1 ^ Point), 2) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(Warn, Point) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(Alarm, Point) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(Stel, Point) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(Twa, Point) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(AutoCal, Point) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(Factor, 2)

            '[Recieve Value]
            Dim RData As String = ""
            Dim pointValue As Integer
            Dim iRtn As Integer
            Dim iCnt As Integer = 1
            ' Retries until the reply echoes Data from index 10. iCnt is tested only after a
            ' mismatch, so with MaxRetry 3 the command is sent at most 4 times, and the fourth
            ' mismatch (iCnt 4 > 3) returns SetCommandWriteError.
            While True
                iRtn = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
                If iRtn <> 0 Then
                    ' A communication failure ends the loop at once; retries cover only a reply
                    ' that differs from what was sent.
                    Return iRtn
                End If
                ' If the reply is shorter than 10 plus Data.Length, Substring throws and the catch
                ' returns CmdUnknowError.
                If Data = RData.Substring(10, Data.Length) Then
                    Exit While
                End If
                If iCnt > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                iCnt += 1
            End While

            ' Parses the confirmed echo with PIDHighRead's offsets, which line up only when each
            ' formatted value field is 4 characters wide.
            pointValue = CInt(RData.Substring(18, 1))
            m_PIDtable.Read(No).Point(0) = pointValue
            m_PIDtable.Read(No).FullScale(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(13, 4), pointValue)
            m_PIDtable.Read(No).Unit(0) = g_ClsOther.CodeUnitStr(CInt("&H" & RData.Substring(20, 1)))
            m_PIDtable.Read(No).Digit(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(22, 2), pointValue)
            m_PIDtable.Read(No).Warn(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(25, 4), pointValue)
            m_PIDtable.Read(No).Alarm(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(30, 4), pointValue)
            m_PIDtable.Read(No).Stel(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(35, 4), pointValue)
            m_PIDtable.Read(No).Twa(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(40, 4), pointValue)
            m_PIDtable.Read(No).AutoCal(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(45, 4), pointValue)
            m_PIDtable.Read(No).Factor(0) = g_ClsOther.CheckToGasValuePoint("&H" & RData.Substring(50, 4), 2)

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "10 - PID"
    ''' <summary>
    ''' Reads both names of PID entry No with LS: a 20-character long name from index 13 and a
    ''' 3-character short name from index 34.
    ''' </summary>
    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            'MR_Bにのみ対応

            '[Command]
            Dim Command As String = "LS"
            Dim Com As String = "R"
            Dim Data As String = Hex$(No).PadLeft(2, "0"c)

            '[Recieve Value]
            Dim RData As String = ""
            Dim iRtn As Integer

            iRtn = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If
            ' Padding spaces are kept, so the stored names are exactly 20 and 3 characters long.
            m_PIDtable.Read(No).LongName = RData.Substring(13, 20)
            m_PIDtable.Read(No).Name = RData.Substring(34, 3)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Writes both names of entry No. Only m_invalidLJ is checked, so a -3 from LS itself comes
    ''' back as an error code rather than 0.
    ''' </summary>
    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer
        Try
            If m_invalidLJ Then Return 0
            m_CommTimeOut = g_Setting.TimeOutA

            'MR_Bにのみ対応

            '[Command]
            Dim Command As String = "LS"
            Dim Com As String = "W"
            Dim Data As String = ""

            '[Data]
            Dim Delm As String = ""
            Delm = ","
            ' PadRight lengthens but never cuts, e.g. "ABC" becomes "ABC" plus 17 spaces. lname
            ' must be at most 20 characters and sname at most 3 for the echo to line up with
            ' offsets 13 and 34 below.
            Data &= Hex$(No).PadLeft(2, "0"c) & _
                   Delm & lname.PadRight(20) & _
                   Delm & sname.PadRight(3)

            '[Recieve Value]
            Dim RData As String = ""
            Dim iRtn As Integer
            Dim iCnt As Integer = 1
            ' Same echo-and-retry rule as PIDHighWrite: at most MaxRetry + 1 sends, then
            ' SetCommandWriteError.
            While True
                iRtn = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
                If iRtn <> 0 Then
                    Return iRtn
                End If
                If Data = RData.Substring(10, Data.Length) Then
                    Exit While
                End If
                If iCnt > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                iCnt += 1
            End While
            m_PIDtable.Read(No).LongName = RData.Substring(13, 20)
            m_PIDtable.Read(No).Name = RData.Substring(34, 3)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "55 - FAN"
    ''' <summary>
    ''' Reads one BP setting value from index 10 of the reply. m_BalvePomp.Read is reset to 0 first,
    ''' so a failed or skipped parse leaves 0 rather than a stale value.
    ''' </summary>
    Public Overrides Function BalvePompRead() As Integer
        Try
            m_BalvePomp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "BP"
            Dim Com As String = "R"
            Dim Data As String = ""

            '[Recieve Value]
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If

            'アラーム解除の時はロギングデータ消失チェックをおこなう
            If RData.Substring(8, 1) <> "A" Then
                m_DataLogClear.Complete = True
                m_BalvePomp.Read = CInt(RData.Substring(10, 1).Trim)
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Sends value as decimal text (e.g. 1 sends "1") without an echo check, then caches the single
    ''' character the device returns at index 10.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "BP"
            Dim Com As String = "W"
            Dim Data As String = CStr(value)
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If
            m_BalvePomp.Read = CInt(RData.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
#End Region

#Region "59 - EEP"
    ''' <summary>
    ''' Reads an 8192-byte block with EF and writes it from offset 0 into FilePath. There is no Try
    ''' here, so file and receive exceptions reach the caller.
    ''' </summary>
    Public Function GetBinFramDump(ByVal FilePath As String) As Integer
        m_CommTimeOut = g_Setting.TimeOutA

        '[COMMAND]
        Dim Command As String = "EF"
        Dim Com As String = "R"
        Dim Data As String = ""

        Dim RData() As Byte
        ' ReDim takes the upper bound, so the buffer holds 8192 bytes, and the whole array is
        ' written to the file.
        ReDim RData(8191)

        ' mBinDumpPath and InitializeBinary are set up before the send. The file is opened only
        ' after SendStrReceiveBin returns 0, so nothing is written here on failure.
        mBinDumpPath = FilePath
        'バイナリをスルーする
        InitializeBinary(FilePath, 8192)

        Dim iRtn As Integer = SendStrReceiveBin(Command, Com, Data, MES_EOT, RData, 8192)
        If iRtn <> 0 Then
            Return iRtn
        End If
        'バッファをfile展開
        Dim fs As FileStream = New FileStream(FilePath, FileMode.Open)
        Dim binary As BinaryWriter = New BinaryWriter(fs, System.Text.Encoding.ASCII)
        binary.Seek(0, SeekOrigin.Begin)
        binary.Write(RData)
        ' Closing the BinaryWriter also closes fs.
        binary.Close()

        Return 0
    End Function

    ''' <summary>
    ''' Sends ET with W and no data; only the send result is checked, not the reply content.
    ''' </summary>
    Public Overrides Function SubBoardWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            'EEP Data to FRAM
            Dim Command As String = "ET"
            Dim Com As String = "W"
            Dim Data As String = ""
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
#End Region

#Region "validity check"
    ''' <summary>
    ''' Reads one hex digit at index 10 into m_battery.Read, e.g. "A" gives 10. The value is reset
    ''' to 0 first, so a failed read leaves 0.
    ''' </summary>
    Public Overrides Function BatteryRead() As Integer
        Try
            m_battery.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "HB"
            Dim Com As String = "R"
            Dim Data As String = ""

            '[Recieve Value]
            Dim RData As String = ""

            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If
            m_battery.Read = CInt("&H" & RData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Sends dat as unpadded hex (e.g. 12 sends "C") and caches the reply's one character at index
    ''' 10, parsed as hex.
    ''' </summary>
    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "HB"
            Dim Com As String = "W"
            Dim Data As String = Hex$(dat)
            Dim RData As String = ""

            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If
            m_battery.Read = CInt("&H" & RData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "15 - Conversion Information"
    ''' <summary>
    ''' Reads conversion entry No with LA. Unlike the fixed offsets elsewhere, this reply is split
    ''' on commas: field 0 is the entry number, followed by Warn, Alarm, Ratio and type.
    ''' </summary>
    Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "LA"
            Dim Com As String = "R"
            Dim Data As String = Hex$(No).PadLeft(2, "0"c)

            '[Recieve Value]
            Dim RData As String = ""
            Dim Buf As String
            Dim RetArrayStr() As String

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                ' Same -3 handling as PIDHighRead: the flags are set, 0 is returned, and
                ' ConvInfoWrite later skips sending.
                If iRtn = -3 Then
                    NAK_LA = True
                    m_invalidLA = True
                    Return 0
                End If
                Return iRtn
            End If

            Buf = RData.Substring(10)
            ' Drops the last 4 characters of the payload so the final comma field holds only type;
            ' a payload shorter than 4 characters throws.
            Buf = Left(Buf, Len(Buf) - 4)

            RetArrayStr = Split(Buf, ",")
            m_invalidLA = False
            ' Warn and Alarm are scaled with the point count cached in m_Point.Read.Point(0), so
            ' it must be read beforehand for these values to match the device.
            m_ConvInfo.Read(No).Warn = g_ClsOther.CheckToGasValuePoint(("&H" & RetArrayStr(1)), m_Point.Read.Point(0))
            m_ConvInfo.Read(No).Alarm = g_ClsOther.CheckToGasValuePoint(("&H" & RetArrayStr(2)), m_Point.Read.Point(0))
            m_ConvInfo.Read(No).Ratio = g_ClsOther.code2ppm(CInt("&H" & RetArrayStr(3)))

            m_ConvInfo.Read(No).type = CInt(RetArrayStr(4))
            ' Debug.Print output appears only in debug builds and has no effect on the result.
            If No >= 30 Then
                Debug.Print(CStr(m_ConvInfo.Read(No).Warn))
                Debug.Print(CStr(m_ConvInfo.Read(No).Alarm))
                Debug.Print(CStr(m_ConvInfo.Read(No).Ratio))
                Debug.Print(CStr(m_ConvInfo.Read(No).type))
            End If

            m_invalidLA = False
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    '0x15　機器設定
    Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal type As Integer) As Integer
        '[Recieve Value]
        Dim RData As String = ""
        ' Returns 0 without sending while NAK_LA or m_invalidLA is set. The payload is No, then
        ' Warn, Alarm and Ratio each 4 characters wide, then type, which places the echoed fields
        ' at 13, 18, 23 and 28.
        Try
            If NAK_LA OrElse m_invalidLA Then Return 0
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "LA"
            Dim Com As String = "W"
            Dim Data As String = ""

            '[Data]
            Dim Delm As String = ""
            Delm = ","
            ' PadLeft(4, "0") keeps each value field 4 characters wide when the formatter returns
            ' fewer, e.g. "3C" becomes "003C", so the read-back offsets hold.
            Data &= Hex$(No).PadLeft(2, "0"c) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(Warn, m_Point.Read.Point(0)).PadLeft(4, "0"c) & _
                   Delm & g_ClsOther.GasValueAtFormatSendPoint(Alarm, m_Point.Read.Point(0)).PadLeft(4, "0"c) & _
                   Delm & g_ClsOther.Hex4format(CInt(Ratio)).PadLeft(4, "0"c)

            Data &= Delm & Hex$(type)
            Dim iRtn As Integer
            Dim iCnt As Integer = 1
            ' Same echo-and-retry loop as the other writes: at most MaxRetry + 1 sends.
            While True
                iRtn = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
                If iRtn <> 0 Then
                    Return iRtn
                End If
                If Data = RData.Substring(10, Data.Length) Then
                    Exit While
                End If
                If iCnt > g_Setting.MaxRetry Then
                    Return Rs232Result.SetCommandWriteError
                End If
                iCnt += 1
            End While

            ' The cache is filled from the echo, so it holds what the device confirmed rather than
            ' the arguments.
            m_ConvInfo.Read(No).Warn = g_ClsOther.CheckToGasValuePoint(("&H" & RData.Substring(13, 4)), m_Point.Read.Point(0))
            m_ConvInfo.Read(No).Alarm = g_ClsOther.CheckToGasValuePoint(("&H" & RData.Substring(18, 4)), m_Point.Read.Point(0))
            m_ConvInfo.Read(No).Ratio = g_ClsOther.code2ppm(CInt("&H" & RData.Substring(23, 4)))
            m_ConvInfo.Read(No).type = CInt(RData.Substring(28, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
#End Region

#Region "59 - EEP"
    ''' <summary>
    ''' Works like GetBinFramDump but uses EP and a FLASH_SIZE buffer. It neither sets mBinDumpPath
    ''' nor calls InitializeBinary, so FilePath must already exist for FileMode.Open.
    ''' </summary>
    Private Function GetBinDump(ByVal FilePath As String) As Integer
        m_CommTimeOut = g_Setting.TimeOutA

        '[COMMAND]
        Dim Command As String = "EP"
        Dim Com As String = "R"
        Dim Data As String = ""

        Dim RData() As Byte
        ' ReDim takes the upper bound, hence the -1 to get exactly FLASH_SIZE bytes.
        ReDim RData(CInt(FLASH_SIZE) - 1)

        Dim iRtn As Integer = SendStrReceiveBin(Command, Com, Data, MES_EOT, RData, CInt(FLASH_SIZE))
        If iRtn <> 0 Then
            Return iRtn
        End If
        'バッファをfile展開
        Dim fs As FileStream = New FileStream(FilePath, FileMode.Open)
        Dim binary As BinaryWriter = New BinaryWriter(fs, System.Text.Encoding.ASCII)
        binary.Seek(0, SeekOrigin.Begin)
        binary.Write(RData)
        binary.Close()

        Return 0
    End Function

#End Region

#Region "FE - OtherEV"
    ''' <summary>
    ''' Reads one hex digit of the FH setting at index 10 into m_OtherEV.Read, which is reset to 0
    ''' first.
    ''' </summary>
    Public Overrides Function OtherEVRead() As Integer
        Try
            m_OtherEV.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "FH"
            Dim Com As String = "R"
            Dim Data As String = ""

            '[Recieve Value]
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If

            m_OtherEV.Read = CInt("&H" & RData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Sends dat as unpadded hex and caches the one hex character the device returns at index 10.
    ''' </summary>
    Public Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "FH"
            Dim Com As String = "W"
            Dim Data As String = Hex$(dat)

            '[Recieve Value]
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If

            m_OtherEV.Read = CInt("&H" & RData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "FF - LogoDisp"
    ''' <summary>
    ''' Reads one hex digit of the UV setting at index 10 into m_LogoDisp.Read, which is reset to 0
    ''' first.
    ''' </summary>
    Public Overrides Function LogoDispRead() As Integer
        Try
            m_LogoDisp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "UV"
            Dim Com As String = "R"
            Dim Data As String = ""

            '[Recieve Value]
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If

            m_LogoDisp.Read = CInt("&H" & RData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "UV"
            Dim Com As String = "W"
            ' Hex and Hex$ give the same text here; e.g. 11 sends "B".
            Dim Data As String = Hex(dat)

            '[Recieve Value]
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If

            m_LogoDisp.Read = CInt("&H" & RData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

#Region "GG - Demand Display, Zero Span, FullCircle Display"
    ''' <summary>
    ''' Reads SG and takes Data1 from index 10 and Data2 from index 12, one hex character each. All
    ''' three fields are zeroed first, so a failed read leaves 0.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        Try
            m_DemandZeroSpanFCDisp.Data1 = 0
            m_DemandZeroSpanFCDisp.Data2 = 0
            m_DemandZeroSpanFCDisp.Data3 = 0
            m_CommTimeOut = g_Setting.TimeOutA

            '[Command]
            Dim Command As String = "SG"
            Dim Com As String = "R"
            Dim Data As String = ""

            '[Recieve Value]
            Dim RData As String = ""

            'Make & Send
            Dim iRtn As Integer = MakeCmdStrAndSendCmdStr(Command, Com, Data, MES_EOT, RData, 10)
            If iRtn <> 0 Then
                Return iRtn
            End If

            ' Data1 is taken only when the character is a hex digit 0 to F; any other character
            ' leaves it at 0.
            If System.Uri.IsHexDigit(RData.Chars(10)) Then
                m_DemandZeroSpanFCDisp.Data1 = CInt("&H" & RData.Substring(10, 1))
            End If
            ' Data2 has no hex-digit check: a non-hex character there throws and returns
            ' CmdUnknowError, while Data1 keeps whatever was already parsed.
            m_DemandZeroSpanFCDisp.Data2 = CInt("&H" & RData.Substring(12, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

#End Region

End Class
