' Partial class members for a device that is driven by two-letter command codes over a serial
' link, plus the routines that pull its logs into the database. Each exchange first sets the
' shared m_CommTimeOut to TimeOutA. It then sends a command with sub-command R (read), W (write)
' or C (complete) through MakeCmdStrAndSendCmdStr and reads hex text from the reply starting at
' character 10 into a field that a property exposes. DownloadLogs dumps the device memory to a
' file, parses it into the database under one lock and transaction, and then returns the device to
' Standby. FlashMemoryPartRead fetches only the calibration records and feeds the same calibration
' history reader.
Imports System.Data.OleDb
Imports DockingE2.General.modTrendFile
Imports System.Runtime.InteropServices
Imports System.Threading
Imports DockingE2.General.clsCrypt

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "Declaration Field"

#End Region

#Region "Property"

#End Region

#Region "Method"
    ''' <summary>
    ''' Reads a four-hex-digit value with command HF and stores it in m_FlowValueThreshold.Read;
    ''' OptRead is only cleared. A failed send is not returned: Read becomes m_FlowError and the
    ''' method still gives 0, so callers must inspect Read to detect it. Only exceptions yield
    ''' CmdUnknowError.
    ''' </summary>
    Public Overrides Function FlowValueThresholdRead() As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Dim HexValue As String

        Try
            m_FlowValueThreshold.Read = 0
            m_FlowValueThreshold.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "HF"
            SubCmd = "R"
            DataString = ""
            ValString = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Not Ret = 0 Then
                m_FlowValueThreshold.Read = m_FlowError
            Else
                ' The payload is four characters from index 10 of the reply. A reply shorter than
                ' 14 characters makes Substring throw, which lands in the Catch. Trim lets a blank
                ' field leave Read at 0 instead of failing the hex conversion.
                HexValue = ValString.Substring(10, 4).Trim
                If Not HexValue = "" Then
                    ' Prefixing "&H" makes CInt parse the text as hexadecimal, so "01F4" gives
                    ' 500.
                    m_FlowValueThreshold.Read = CInt("&H" & HexValue)
                End If
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Same exchange as FlowValueThresholdRead but with command DD. A failed send is returned to
    ''' the caller with m_FlowVolume.Read left at the 0 set above.
    ''' </summary>
    Public Overrides Function FlowVolumeRead() As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Dim HexValue As String
        Try
            m_FlowVolume.Read = 0
            m_FlowVolume.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "DD"
            SubCmd = "R"
            DataString = ""
            ValString = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            HexValue = ValString.Substring(10, 4).Trim
            If Not HexValue = "" Then
                m_FlowVolume.Read = CInt("&H" & HexValue)
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Property InertOnoff() As StructureCommandResponse4
        Get
            Return m_InertOnoff
        End Get
        Set(ByVal Value As StructureCommandResponse4)
            m_InertOnoff = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads a one-character flag with command IF. On a failed send Read is set to -1 and 0 is
    ''' still returned, so -1 in Read is the failure signal.
    ''' </summary>
    Public Function InertOnOffRead() As Integer
        Dim CmdCode As String
        Dim SubCmd As String
        Dim DataString As String
        Dim Ret As Integer
        Dim ResponseValue As String
        Try
            m_InertOnoff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "IF"
            SubCmd = "R"
            DataString = ""
            ResponseValue = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ResponseValue, 10)
            If Not Ret = 0 Then
                m_InertOnoff.Read = -1
            Else
                ' Only the single character at index 10 is parsed, as one hex digit, so Read
                ' ranges from 0 to 15. A non-hex character throws, and the method then returns
                ' CmdUnknowError.
                m_InertOnoff.Read = CInt("&H" & ResponseValue.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Sends dat as its decimal text (CStr of 1 gives "1") with IF/W, then stores the flag echoed
    ''' in the reply the same way InertOnOffRead does. A failed send returns its code with Read left
    ''' at 0.
    ''' </summary>
    Public Function InertOnOffWrite(ByVal dat As Int16) As Integer
        Dim CmdCode As String
        Dim SubCmd As String
        Dim DataString As String
        Dim Ret As Integer
        Dim ResponseValue As String
        Try
            m_InertOnoff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "IF"
            SubCmd = "W"
            DataString = CStr(dat)
            ResponseValue = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ResponseValue, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            m_InertOnoff.Read = CInt("&H" & ResponseValue.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Property Inert1st() As Single
        Get
            Return m_Inert1st
        End Get
        Set(ByVal Value As Single)
            m_Inert1st = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads a four-hex-digit value with command I1. It hands the value, still as "&amp;H"-prefixed
    ''' text, together with m_Point.Read.Point(1), to g_ClsOther.CheckToGasValuePoint, and the
    ''' result becomes m_Inert1st. m_Inert1st is cleared first, so a failed send or a blank payload
    ''' leaves 0.
    ''' </summary>
    Public Function Inert1stRead() As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Dim HexValue As String
        Try
            m_Inert1st = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "I1"
            SubCmd = "R"
            DataString = ""
            ValString = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            HexValue = ValString.Substring(10, 4).Trim
            If Not HexValue = "" Then
                m_Inert1st = g_ClsOther.CheckToGasValuePoint(("&H" & HexValue), Me.m_Point.Read.Point(1))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    ''' <summary>
    ''' Formats dat with GasValueAtFormatSendPoint, using the same point entry the reads use, and
    ''' writes it with I1/W. It then stores the value the device echoes back, converted as in
    ''' Inert1stRead.
    ''' </summary>
    Public Function Inert1stWrite(ByVal dat As Single) As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Dim HexValue As String
        Dim Temp As String
        Try
            m_Inert1st = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "I1"
            SubCmd = "W"
            DataString = ""
            ValString = ""
            Temp = g_ClsOther.GasValueAtFormatSendPoint(dat, Me.m_Point.Read.Point(1))
            ' PadLeft fills the field to four characters, so "1F" becomes "001F". It never
            ' truncates, so a longer formatted value is sent whole.
            DataString = DataString & Temp.PadLeft(4, "0"c)
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            HexValue = ValString.Substring(10, 4).Trim
            If Not HexValue = "" Then
                m_Inert1st = g_ClsOther.CheckToGasValuePoint(("&H" & HexValue), Me.m_Point.Read.Point(1))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Property Inert2nd() As Single
        Get
            Return m_Inert2nd
        End Get
        Set(ByVal Value As Single)
            m_Inert2nd = Value
        End Set
    End Property

    ''' <summary>
    ''' Same as Inert1stRead with command I2, storing into m_Inert2nd.
    ''' </summary>
    Public Function Inert2ndRead() As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Dim HexValue As String
        Try
            m_Inert2nd = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "I2"
            SubCmd = "R"
            DataString = ""
            ValString = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            HexValue = ValString.Substring(10, 4).Trim
            If Not HexValue = "" Then
                m_Inert2nd = g_ClsOther.CheckToGasValuePoint(("&H" & HexValue), Me.m_Point.Read.Point(1))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Same as Inert1stWrite with command I2; the echoed value replaces m_Inert2nd.
    ''' </summary>
    Public Function Inert2ndWrite(ByVal dat As Single) As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Dim HexValue As String
        Dim Temp As String
        Try
            m_Inert2nd = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "I2"
            SubCmd = "W"
            DataString = ""
            ValString = ""
            Temp = g_ClsOther.GasValueAtFormatSendPoint(dat, Me.m_Point.Read.Point(1))
            DataString = DataString & Temp.PadLeft(4, "0"c)
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            HexValue = ValString.Substring(10, 4).Trim
            If Not HexValue = "" Then
                m_Inert2nd = g_ClsOther.CheckToGasValuePoint(("&H" & HexValue), Me.m_Point.Read.Point(1))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function

    Public Property isCATOther() As Short
        Get
            Return m_isCATOther
        End Get
        Set(ByVal Value As Short)
            m_isCATOther = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the one-digit flag for command OC like InertOnOffRead: -1 marks a failed send, and the
    ''' method still returns 0.
    ''' </summary>
    Public Function isCATOtherRead() As Integer
        Dim CmdCode As String
        Dim SubCmd As String
        Dim DataString As String
        Dim Ret As Integer
        Dim ResponseValue As String
        Try
            m_isCATOther = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "OC"
            SubCmd = "R"
            DataString = ""
            ResponseValue = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ResponseValue, 10)
            If Not Ret = 0 Then
                m_isCATOther = -1
            Else
                ' The hex digit is converted with CInt and narrowed to the Short field; a single
                ' digit (0 to 15) always fits.
                m_isCATOther = CInt("&H" & ResponseValue.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Writes dat's decimal text with OC/W and stores the echoed digit. A failed send returns its
    ''' code with m_isCATOther left at 0.
    ''' </summary>
    Public Function isCATOtherWrite(ByVal dat As Int16) As Integer
        Dim CmdCode As String
        Dim SubCmd As String
        Dim DataString As String
        Dim Ret As Integer
        Dim ResponseValue As String
        Try
            m_isCATOther = 0
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "OC"
            SubCmd = "W"
            DataString = CStr(dat)
            ResponseValue = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ResponseValue, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            m_isCATOther = CInt("&H" & ResponseValue.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Sends dat with EX/W and repeats the same send until the character at index 10 of the reply
    ''' equals ASCII.ACK. A transport error returns at once without a retry. Exceptions return
    ''' CmdUnknowError without being logged.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
        Dim DataString As String
        Dim ValString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim RetryCount As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "EX"
            SubCmd = "W"
            DataString = dat
            ValString = ""

            RetryCount = 1
            Do
                Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
                If Not Ret = 0 Then
                    Return Ret
                End If
                If ASCII.ACK = ValString.Substring(10, 1) Then Exit Do
                ' With MaxRetry = 2 the counter runs 1, 2, 3, and the third reply without an
                ' acknowledgement returns -5. So at most MaxRetry + 1 sends are made for any
                ' MaxRetry of 0 or more.
                If RetryCount > g_Setting.MaxRetry Then Return -5
                RetryCount += 1
            Loop

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Sends dat padded on the right with spaces to six characters, so "AB" gains four spaces;
    ''' longer text is sent unshortened. Only the send result matters; the reply content is not
    ''' examined.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Dim CmdCode As String
        Dim SubCmd As String
        Dim DataString As String
        Dim Ret As Integer
        Dim ResponseValue As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "RC"
            SubCmd = "R"
            DataString = dat.PadRight(6, " "c)
            ResponseValue = ""

            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ResponseValue, 10)
            If Not Ret = 0 Then
                Return Ret
            End If
            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' m_catOnOff is preset to -1 and is only overwritten by the hex digit at index 10 when the LE
    ''' read succeeds. A failed send therefore leaves -1 while the method still returns 0.
    ''' </summary>
    Public Overrides Function catOnOffRead() As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Try
            m_catOnOff = -1
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "LE"
            SubCmd = "R"
            DataString = ""
            ValString = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Ret = 0 Then
                m_catOnOff = CInt("&H" & ValString.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Writes data1 as decimal text with LE/W. On success the echoed digit replaces m_catOnOff; on
    ''' failure the send code is returned and m_catOnOff keeps its previous value.
    ''' </summary>
    Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer
        Dim DataString As String
        Dim Ret As Integer
        Dim SubCmd As String
        Dim CmdCode As String
        Dim ValString As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "LE"
            SubCmd = "W"
            DataString = CStr(data1)
            ValString = ""
            Ret = MakeCmdStrAndSendCmdStr(CmdCode, SubCmd, DataString, MES_EOT, ValString, 10)
            If Not Ret = 0 Then
                Return Ret
            End If

            m_catOnOff = CInt("&H" & ValString.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return Rs232Result.CmdUnknowError
        End Try
    End Function
    ''' <summary>
    ''' Sends the caller's command code with sub-command C and no data, so completion means only
    ''' that the exchange returned 0. Both the raw code and the Boolean are kept in m_Complete, so
    ''' callers can read the reason afterwards. An exception is logged and gives False.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdData As String, Ret As Integer, ResponseValue As String
            Dim SubCmd As String = "C"
            CmdData = ""
            ResponseValue = ""
            Ret = MakeCmdStrAndSendCmdStr(cmd, SubCmd, CmdData, MES_EOT, ResponseValue, 10)
            m_Complete.Ret = Ret
            If Ret = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            Return m_Complete.Complete
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Dumps the device memory to a file, parses it into the database with six readers sharing one
    ''' transaction, and then puts the device back to Standby. The result is 0 on success, the
    ''' dump's code if the dump fails, or -9 after a database or other exception.
    ''' </summary>
    Friend Overrides Function DownloadLogs() As Integer
        Dim DumpFilePath As String = ""
        Dim mOleDbCon As General.OleDbCon = Nothing
        Dim Ret As Integer
        Dim Msg As String
        Try
            Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, Msg)

            ' For example, serial "A123" and model "X" give a file named A123_X.DAT in the log
            ' folder under the startup path, provided ValideName returns the serial unchanged.
            DumpFilePath = String.Concat(New String() {Application.StartupPath, "\log\", modTrendFile.ValideName(SerialNo), "_", Model, ".DAT"})
            ' Set before the dump; the interval trend reader later sets it again either way.
            Downloaded = True
            ' NAK_UA selects which dump routine fills the file; both write to the same path.
            If Not NAK_UA Then
                Ret = FlashMemoryDumpRead(DumpFilePath)
            Else
                Ret = GetBinDump(DumpFilePath)
            End If

            ' Returning here skips the Standby and LED block after End Try, so the device status
            ' is left as it was. Only Finally runs, and with no connection opened yet it does
            ' nothing.
            If Not Ret = 0 Then
                Downloaded = False
                Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "")
                g_MainForm.WriteLogList(1, Msg)
                Return Ret
            End If
            ' Busy is set only once the dump has succeeded; the block after End Try is what resets
            ' it to Standby.
            Status = BaseDevice.EnumStatus.Busy
            Cradle.EnablePolling = True
            mOleDbCon = New General.OleDbCon(g_Setting.DataLocation, General.g_CSKey, 1000, 10)
            Dim tmpid As Integer
            ' ID is copied once, so every reader below receives the same value.
            tmpid = ID
            ' The lock object is the same g_CSKey handed to the OleDbCon constructor, so the whole
            ' transaction is serialized against other code that locks that key.
            SyncLock General.g_CSKey
                Try
                    mOleDbCon.BeginTrans()
                    ' This is the only reader whose result can set Downloaded back to True; each
                    ' later reader can only clear it. Downloaded therefore ends True only when all
                    ' six readers return 0.
                    Ret = IntervalTrendFileRead(tmpid, mOleDbCon, DumpFilePath)
                    If Not Ret = 0 Then
                        Downloaded = False
                    Else
                        Downloaded = True
                    End If
                    Ret = AlarmTrendFileRead(tmpid, mOleDbCon, DumpFilePath)
                    If Not Ret = 0 Then
                        Downloaded = False
                    End If

                    Ret = AlarmEventFileRead(tmpid, mOleDbCon, DumpFilePath)
                    If Not Ret = 0 Then
                        Downloaded = False
                    End If

                    Ret = TroubleEventFileRead(tmpid, mOleDbCon, DumpFilePath)
                    If Not Ret = 0 Then
                        Downloaded = False
                    End If

                    ' Unlike the other readers, this one takes no device ID. It gets an empty
                    ' cradle string, a fixed date and True, where FlashMemoryPartRead passes real
                    ' values and False.
                    Ret = CalibrationHistoryFileRead("", New DateTime(1899, 12, 31), mOleDbCon, DumpFilePath, True)
                    If Not Ret = 0 Then
                        Downloaded = False
                    End If

                    Ret = PowerOnOffEventFileRead(tmpid, mOleDbCon, DumpFilePath)
                    If Not Ret = 0 Then
                        Downloaded = False
                    End If
                    ' The commit happens whatever the readers returned; only an exception reaches
                    ' the rollback below. Records from readers that reported errors are therefore
                    ' still kept.
                    mOleDbCon.CommitTrans()
                    If (Downloaded = True) Then
                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, Msg)
                    End If
                Catch ex As ThreadAbortException
                Catch ex As Exception
                    ' Any exception other than a thread abort is logged, rolls the transaction
                    ' back and sets the result to -9. A thread abort is caught by the empty
                    ' handler above and skips this rollback and logging.
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    mOleDbCon.RollbackTrans()
                    Downloaded = False
                    Msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, Msg)
                    ' The -9 is kept while the standby and LED block below still runs. The Finally
                    ' still disconnects.
                    DownloadLogs = -9
                End Try
            End SyncLock
        Catch ex As Exception
            ' Reached when an exception escapes outside the inner handler, for example while
            ' building messages or opening the connection. The result becomes -9 and control still
            ' falls through to the Standby block below.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Downloaded = False
            DownloadLogs = -9
        Finally
            ' The connection is closed on every exit path, including the early return after a
            ' failed dump.
            If Not mOleDbCon Is Nothing Then
                mOleDbCon.Disconnect()
                mOleDbCon = Nothing
            End If
        End Try
        ' This is reached after success, and after a database failure or a logged outer
        ' exception, which have set the result to -9 and Downloaded to False. The device still
        ' goes back to Standby.
        Try

            ' When no -9 has been assigned the function ends returning 0, since nothing else sets
            ' its value on the success path.
            Status = BaseDevice.EnumStatus.Standby
            g_MainForm.RefreshDeviceList()
            ' Each LED write failure is only logged with the cradle's port and never changes the
            ' function's result.
            Ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            If Not Ret = 0 Then
                Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, Msg)
            End If
            Ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If Not Ret = 0 Then
                Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, Msg)
            End If

            ' With WaitingTimeForAutoPowerOff = 60, for example, the deadline is one minute after
            ' the LEDs are set.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Reads only the calibration records into FilePath and passes them to
    ''' CalibrationHistoryFileRead with the caller's cradle and date. mBinDumpPath and
    ''' InitializeBinary run before the Try, so a failure there reaches the caller as an exception
    ''' rather than as -9.
    ''' </summary>
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        Dim mOleDbCon As General.OleDbCon = Nothing
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
        Try
            Dim Ret As Integer
            Dim StartPosition As Long
            Dim GetCount As Integer
            If Not Me.NAK_UA Then
                ' A uc_calibration_sec_pnt of 0 picks the CalibrationSectorSp start; any other
                ' value picks CalibrationSectorEp.
                If m_LoggerPointer.uc_calibration_sec_pnt = 0 Then
                    StartPosition = CalibrationSectorSp
                Else
                    StartPosition = CalibrationSectorEp
                End If
                ' Rounds up to whole blocks of IRDA_GETN units. With 3 records of size 32 and a
                ' block of 64, 96 \ 64 = 1 and the remainder of 32 adds 1, so 2 blocks are read.
                ' The product is formed in Long so it cannot overflow Integer before the division.
                GetCount = CInt((CLng(m_LoggerPointer.uc_calibration_cnt) * LG_CALIBRATION_SZ) \ IRDA_GETN + IIf(Not ((CLng(m_LoggerPointer.uc_calibration_cnt) * LG_CALIBRATION_SZ) Mod IRDA_GETN = 0), 1, 0))
                ' With no recorded calibrations nothing is read from the device, and the history
                ' reader still runs on the file as InitializeBinary left it.
                If 0 < GetCount Then
                    Ret = GetBinDump2(FilePath, StartPosition, GetCount)
                    If Not Ret = 0 Then Return Ret
                End If
            Else
                ' When NAK_UA is set, the full dump is read instead of only the calibration part.
                Ret = GetBinDump(FilePath)
                If Not Ret = 0 Then Return Ret
            End If

            mOleDbCon = New General.OleDbCon(g_Setting.DataLocation, General.g_CSKey, 1000, 10)
            ' Ret from this call is not returned. The function yields 0 here whatever the history
            ' read reports; only dump failures and exceptions reach the caller.
            Ret = Me.CalibrationHistoryFileRead(cradle, calDatePc, mOleDbCon, FilePath, False)

        Catch ex As Exception
            ' Exceptions are logged and give -9, and Finally still closes the connection.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        Finally
            If Not mOleDbCon Is Nothing Then
                mOleDbCon.Disconnect()
                mOleDbCon = Nothing
            End If
        End Try

    End Function

#End Region

End Class
