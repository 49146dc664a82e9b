' Base class for a device reached over one serial port: it opens a clsSerial with a one-second
' retry, sends command strings, collects replies, and provides checksum and log-formatting helpers
' plus result structures. Both SendCommand overloads follow the same steps: reopen the port if it
' is closed, clear both buffers, write, record m_LastSendTime and m_LastCommand, then poll
' BytesToRead every 10 ms. Text replies end on ETB, EOT or CR, and binary replies end when exactly
' the expected byte count has arrived. Errors are logged through g_AppLog and returned as codes,
' not thrown.
Imports System.IO

Public MustInherit Class BaseCommunication
    ''' <summary>
    ''' Control characters used to frame commands and replies. SendCommand treats ETB, EOT and CR as
    ''' reply terminators, and ReplaceEscStr turns most of them into readable tags for the log.
    ''' </summary>
    Protected Const STX As Char = Chr(&H2) ' ※開始文字（固定）
    Protected Const ETX As Char = Chr(&H3) ' ※終了文字（固定）
    Protected Const ETB As Char = Chr(&H17) ' ※終了文字（固定）
    Protected Const EOT As Char = Chr(&H4) ' ※終了文字（固定）
    Protected Const ACK As Char = Chr(&H6) ' ※終了文字（固定）
    Protected Const NAK As Char = Chr(&H15) ' ※終了文字（固定）
    Protected Const CR As Char = Chr(&HD) ' ※終了文字（固定）
    Protected Const SUBS As Char = Chr(&H1A) ' ※終了文字（固定）
    Protected Const COMMA As Char = ","c '区切り文字

    ''' <summary>
    ''' Created only by the constructor that takes a port name. With the parameterless constructor
    ''' it stays Nothing, so every member that touches the port would fail and land in its Catch
    ''' block.
    ''' </summary>
    Private m_Serial As clsSerial
    Private m_PortName As String

    ''' <summary>
    ''' Line settings with defaults of 115200 baud, Even parity, 8 data bits and One stop bit. They
    ''' are stored here and read back through the properties and ParityN/StopBitsN, but they are not
    ''' passed to m_Serial in this class.
    ''' </summary>
    Private m_BaudRate As Integer = 115200
    Private m_Parity As String = "Even"
    Private m_DataBits As Integer = 8
    Private m_StopBits As String = "One"

    ''' <summary>
    ''' Starts at a fixed early value and is overwritten on every send by either SendCommand
    ''' overload.
    ''' </summary>
    Private m_LastSendTime As DateTime = #1/1/1900# '送信時刻 AS DateTime
    Private m_LastCommand As String = "" '送信内容

    ''' <summary>
    ''' Kept as Single but exposed as Short through CommTimeOut. In the text overload it is the
    ''' whole reply deadline; in the binary overload it is the idle gap allowed after each received
    ''' chunk.
    ''' </summary>
    Protected m_CommTimeOut As Single = 3 '送受信タイムアウト(Sec)
    Protected m_CommMaxRetry As Short = 3 'リトライ回数

    Protected disposed As Boolean = False

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Tries SerialOpen repeatedly for about one second, sleeping 10 ms and pumping the UI message
    ''' queue between tries. The loop ends whether or not the port opened, so a failed open is not
    ''' reported here; SendCommand calls ReOpen later if the port is still closed.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        Try
            m_Serial = New clsSerial
            m_Serial.PortName = pt
            Dim timeOut As Date = Now.AddSeconds(1)
            Do
                m_Serial.SerialOpen()
                If m_Serial.IsOpen = True Then
                    Exit Do
                End If
                Threading.Thread.Sleep(10)
                ' DoEvents keeps a WinForms UI responsive during the wait, but it also lets other
                ' UI events run re-entrantly during construction.
                System.Windows.Forms.Application.DoEvents()
                If Now > timeOut Then
                    Exit Do
                End If
            Loop
            ' Assigned only after the open loop. If clsSerial throws first, m_PortName stays
            ' Nothing, and ReOpen's error path then looks up the device by that value.
            m_PortName = pt
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Closes the port only when called with disposing True and the port is open. The disposed flag
    ''' is set at the end in either case, so a second call logs but does nothing else.
    ''' </summary>
    Friend Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "In Dispose " & disposed & " - " & disposing & " - " & m_Serial.IsOpen)
            If Not Me.disposed Then
                If disposing Then
                    If m_Serial.IsOpen = True Then
                        m_Serial.Close()
                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Serial Close")
                    End If
                End If
                ' Note: disposing が false の場合、Finalize() メソッド内で実行される
                ' アンマネージ リソースを解放するコードだけを実行してください。 
            End If
            Me.disposed = True
        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same one-second open loop as the constructor and logs whether it passed or failed.
    ''' On an exception it sets the device's CradleErrorCount to one more than g_Setting.TimeOutB.
    ''' The device is found through g_Cradles.DeviceByPort using m_PortName.
    ''' </summary>
    Public Sub ReOpen()
        Dim timeOut As DateTime = Now.AddSeconds(1)
        Try
            Do
                m_Serial.SerialOpen()
                If m_Serial.IsOpen = True Then
                    Exit Do
                End If
                Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()
                If Now > timeOut Then
                    Exit Do
                End If
            Loop
            If Not m_Serial.IsOpen Then
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen failed." & m_Serial.PortName)
            Else
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen pass." & m_Serial.PortName)
            End If
        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen fail a " & m_Serial.PortName)
            g_Cradles.DeviceByPort(m_PortName).Cradle.CradleErrorCount = g_Setting.TimeOutB + 1
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen fail b " & m_Serial.PortName)
            g_Cradles.DeviceByPort(m_PortName).Cradle.CradleErrorCount = g_Setting.TimeOutB + 1
        End Try
    End Sub

    Public Property PortName() As String
        Get
            Return m_PortName
        End Get
        Set(ByVal value As String)
            m_PortName = value
        End Set
    End Property

    Public Property DataBits() As Integer
        Get
            Return m_DataBits
        End Get
        Set(ByVal value As Integer)
            m_DataBits = value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return m_BaudRate
        End Get
        Set(ByVal value As Integer)
            m_BaudRate = value
        End Set
    End Property

    Public Property Parity() As String
        Get
            Return m_Parity
        End Get
        Set(ByVal value As String)
            m_Parity = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the parity name case-insensitively, so "even" or "EVEN" gives 2. A name outside the
    ''' five listed leaves the implicit return value at its default of 0, the same as "None".
    ''' </summary>
    Private ReadOnly Property ParityN() As Integer
        Get
            '0=None, 1=Odd, 2=Even, 3=Mark, 4=Space
            Dim strPrt As String = m_Parity.ToUpper
            Select Case strPrt
                Case "NONE"
                    ParityN = 0
                Case "ODD"
                    ParityN = 1
                Case "EVEN"
                    ParityN = 2
                Case "MARK"
                    ParityN = 3
                Case "SPACE"
                    ParityN = 4
            End Select
        End Get
    End Property

    Public Property StopBits() As String
        Get
            Return m_StopBits
        End Get
        Set(ByVal value As String)
            m_StopBits = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the stop-bit name case-insensitively, for example "OnePointFive" to 3. Any other text
    ''' falls through the Select and returns the default 0, the same as "None".
    ''' </summary>
    Public ReadOnly Property StopBitsN() As Integer
        Get
            '0=None, 1=One, 2=Two, 3=OnePointFive
            Dim strPrt As String = m_StopBits.ToUpper
            Select Case strPrt
                Case "NONE"
                    StopBitsN = 0
                Case "ONE"
                    StopBitsN = 1
                Case "TWO"
                    StopBitsN = 2
                Case "ONEPOINTFIVE"
                    StopBitsN = 3
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Read by callers to see when the last command went out. Both SendCommand overloads set it
    ''' right after Write, before any reply is awaited.
    ''' </summary>
    Public Property LastSendTime() As DateTime
        Get
            Return m_LastSendTime
        End Get
        Set(ByVal value As DateTime)
            m_LastSendTime = value
        End Set
    End Property

    Public Property LastCommand() As String
        Get
            Return m_LastCommand
        End Get
        Set(ByVal value As String)
            m_LastCommand = value
        End Set
    End Property

    Public Property CommMaxRetry() As Short
        Get
            Return m_CommMaxRetry
        End Get
        Set(ByVal value As Short)
            m_CommMaxRetry = value
        End Set
    End Property

    ''' <summary>
    ''' CType from Single to Short rounds to the nearest whole number, with halves going to the even
    ''' value, so a stored 2.5 reads back as 2. Values set through this property are already whole.
    ''' </summary>
    Public Property CommTimeOut() As Short
        Get
            Return CType(m_CommTimeOut, Short)
        End Get
        Set(ByVal value As Short)
            m_CommTimeOut = value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    ' 機能      : 引数の文字列のSUMを求める
    ' 返り値    : SUM(2byte)文字列
    Public Function CalculateSum(ByVal calStr As String) As String
        '②：STX～ETXのコードを加算する。（例で加算結果は&H000225）
        '　　33H+30H+30H+31H+2CH+01H+02H+2CH+02H+ETB=225H
        '③：②で取得したコードを16進数のスクリプトで２桁取り出す。
        '　　（例では取り出した結果は「25H」）
        '④：③で取り出した16進数を2の補数で計算する。
        '　　（例では「25H」に対して「DBH」の結果になります）
        '⑤：④で取得した値を文字コードに変換する。（例ではASCIIコードに変換）

        '--------------------------------------------------------------
        '②：STX～ETXのコードを加算する。（例で加算結果は&H000225）
        '--------------------------------------------------------------
        Dim sum As Integer = 0
        Dim maxLen As Integer = calStr.Length
        Dim readLen As Integer

        For readLen = 1 To maxLen
            ' Asc returns the code in the system's default code page, so characters above 127 add
            ' their code-page value, not their Unicode value.
            sum += Asc(calStr.Substring(readLen - 1, 1))
        Next

        '--------------------------------------------------------------
        '③：②で取得したコードを16進数のスクリプトで２桁取り出す。
        '　　（例では取り出した結果は「25H」）
        '--------------------------------------------------------------
        '２個目の数字を返した場合上位小断対応
        CalculateSum = Right(Hex((0 - sum)), 2).PadLeft(2, "0"c)
    End Function


    '--------------------------------------------------------------
    ' 機能      : コマンドを送信する
    ' 返り値    : 0=OK,0未満=NG
    ' 機能説明  : コマンドを送信する
    Friend Function SendCommand(ByVal cmdStr As String, ByRef retStr As String) As Integer
        Try
            Try
                '----------------------
                'シリアルポートのオープン
                '----------------------
                Dim retF As Boolean = True
                Dim sendDelimiter As String

                ' The port may have been closed or may never have opened in the constructor.
                ' ReOpen is tried once, and if it also fails, the Write below throws and the
                ' general Catch returns Err.Number.
                If Not m_Serial.IsOpen() Then
                    ReOpen()
                End If

                'シリアルポートをクリアする
                m_Serial.DiscardOutBuffer()
                ' Clearing both buffers before writing drops leftover bytes from an earlier
                ' exchange that timed out. Without this, stale bytes could be read as part of this
                ' reply or could end it early.
                m_Serial.DiscardInBuffer()

                '区切り文字
                sendDelimiter = Right(cmdStr, 1)

                m_Serial.Write(cmdStr)

                m_LastSendTime = Now
                m_LastCommand = cmdStr

                'データを受信するまで待つ
                Dim endTime As DateTime = Now.AddSeconds(m_CommTimeOut)

                'Logger
                If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
                    Try
                        ' One log file per port per day. Format "s" yields a sortable timestamp;
                        ' its first 10 characters are the date with dashes, and removing the
                        ' dashes leaves eight digits. Example: port COM3 writes to
                        ' log\SDMCOM3Command followed by the eight-digit date and .log.
                        Dim fPath As String = System.Windows.Forms.Application.StartupPath & "\log\SDM" & m_PortName & "Command" & Format(Now(), "s").Substring(0, 10).Replace("-", "") & ".log"
                        Dim f As New FileStream(fPath, FileMode.Append)
                        Dim sw As New StreamWriter(f, System.Text.Encoding.Default)
                        sw.WriteLine(Format(Now(), "HH:mm:ss.ff") & " > " & ReplaceEscStr(cmdStr))
                        sw.Close()
                        sw = Nothing
                        f = Nothing
                    Catch ex As Exception
                    End Try
                End If

                retStr = ""
                ' Polls every 10 ms and appends whatever text is available. Only the last
                ' character is tested, so a terminator in the middle of a chunk does not end the
                ' wait.
                While Now < endTime
                    ' The test comes before the sleep and read, so it is made once more after the
                    ' loop for a reply completed by the final read before endTime.
                    If Right(retStr, 1) = ETB Or Right(retStr, 1) = EOT Or Right(retStr, 1) = CR Then
                        retF = False
                        Exit While
                    End If

                    Threading.Thread.Sleep(10)
                    If m_Serial.BytesToRead > 0 Then
                        retStr += m_Serial.ReadExisting()
                    End If
                End While
                If Right(retStr, 1) = ETB Or Right(retStr, 1) = EOT Or Right(retStr, 1) = CR Then
                    retF = False
                End If

                'Logger
                If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
                    Try
                        Dim fPath As String = System.Windows.Forms.Application.StartupPath & "\log\SDM" & m_PortName & "Command" & Format(Now(), "s").Substring(0, 10).Replace("-", "") & ".log"
                        Dim f As New FileStream(fPath, FileMode.Append)
                        Dim sw As New StreamWriter(f, System.Text.Encoding.Default)
                        If retF Then
                            ' In the log, "<<" marks a reply that timed out and "<" marks a reply
                            ' that ended with a terminator.
                            sw.WriteLine(Format(Now(), "HH:mm:ss.ff") & " << " & ReplaceEscStr(retStr))
                        Else
                            sw.WriteLine(Format(Now(), "HH:mm:ss.ff") & " < " & ReplaceEscStr(retStr))
                        End If
                        sw.Close()
                        sw = Nothing
                        f = Nothing
                    Catch ex As Exception
                    End Try
                End If

                If retF Then
                    Return -1 'タイムアウト
                End If
                'データ受信した場合
                retStr = retStr.Replace(CR, EOT)
                Return 0 '正常
            Catch ex As Threading.ThreadAbortException
                '＊注意＊受信完了しないまま、ExitしているEndCommandから呼ばれる
                Return 0
            Catch ex As UnauthorizedAccessException
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                Return Err.Number
            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                Return Err.Number
            End Try
        Finally
        End Try
    End Function

    '--------------------------------------------------------------
    ' 機能      : コマンドを送信する
    ' 返り値    : 0=OK,0未満=NG
    ' 機能説明  : コマンドを送信する
    Public Function SendCommand(ByVal cmdStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        Try
            Try
                '----------------------
                'シリアルポートのオープン
                '----------------------
                Dim retF As Boolean = True
                Dim buf() As Byte
                Dim tmpLen As Integer
                Dim retLen As Integer = 0
                Dim i As Integer
                Dim sendDelimiter As String
                Dim sender As String

                If Not m_Serial.IsOpen() Then
                    ReOpen()
                End If

                'シリアルポートをクリアする
                m_Serial.DiscardOutBuffer()
                m_Serial.DiscardInBuffer()

                '区切り文字
                sendDelimiter = Right(cmdStr, 1)

                m_Serial.Write(cmdStr)

                m_LastSendTime = Now
                m_LastCommand = cmdStr

                'データを受信するまで待つ
                Dim readTimeOut As Integer = (bytelen / (4096 * 5) + 1) 'ConvertChCount:4096 RateForThroughput:5
                Dim endTime As DateTime = Now.AddSeconds(readTimeOut)

                'Logger
                If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
                    Try
                        Dim fPath As String = System.Windows.Forms.Application.StartupPath & "\log\SDM" & m_PortName & "Command" & Format(Now(), "s").Substring(0, 10).Replace("-", "") & ".log"
                        Dim f As New FileStream(fPath, FileMode.Append)
                        Dim sw As New StreamWriter(f, System.Text.Encoding.Default)
                        sw.WriteLine(Format(Now(), "HH:mm:ss.ff") & " > " & ReplaceEscStr(cmdStr))
                        sw.Close()
                        sw = Nothing
                        f = Nothing
                    Catch ex As Exception
                    End Try
                End If

                retLen = 0
                Dim breakF As Boolean = False
                While Now < endTime
                    Threading.Thread.Sleep(10)
                    tmpLen = m_Serial.BytesToRead
                    '１行読込すればそこでデータ領域から取り出され０になっている。
                    If tmpLen > 0 Then
                        ' The buffer is sized to exactly the bytes now waiting, so Read normally
                        ' returns at once. Its return count is not checked, and the full tmpLen is
                        ' taken as received.
                        ReDim buf(tmpLen - 1)
                        '!!!!問題があるとここがハングする!!!!
                        m_Serial.Read(buf, 0, tmpLen)
                        sender = ""
                        For i = 0 To buf.GetUpperBound(0)
                            ' Each chunk is copied after the bytes already collected, at offset
                            ' retLen. Example: after 100 bytes, a 50-byte chunk fills indexes 100
                            ' to 149.
                            retBin((retLen + i)) = buf(i)
                        Next
                        retLen += buf.GetLength(0)
                        If retLen = bytelen Then
                            'Find last line
                            retF = False
                            Exit While
                        ElseIf retLen > bytelen Then
                            'Stop if response length greater than bytelen
                            Return -2
                        End If
                        '１行読込が終わってCRまでくるとここに遷移してデータを有効にする。
                        endTime = Now.AddSeconds(m_CommTimeOut)
                    End If
                End While

                'Logger
                If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
                    Try
                        Dim fPath As String = System.Windows.Forms.Application.StartupPath & "\log\SDM" & m_PortName & "Command" & Format(Now(), "s").Substring(0, 10).Replace("-", "") & ".log"
                        Dim f As New FileStream(fPath, FileMode.Append)
                        Dim sw As New StreamWriter(f, System.Text.Encoding.Default)
                        If retF Then
                            ' Only a marker line is logged for binary replies, not the bytes. "<<"
                            ' marks a timeout and "< (binary)" marks a complete reply.
                            sender = Format(Now(), "HH:mm:ss.ff") & " << "
                        Else
                            sender = Format(Now(), "HH:mm:ss.ff") & " < "
                            sender += " (binary) "
                        End If
                        sw.WriteLine(sender)
                        sw.Close()
                        sw = Nothing
                        f = Nothing
                    Catch ex As Exception
                    End Try
                End If

                If retF Then
                    Return -1 'タイムアウト
                End If
                'データ受信した場合
                Return 0 '正常
            Catch ex As Threading.ThreadAbortException
                '＊注意＊受信完了しないまま、ExitしているEndCommandから呼ばれる
                Return 0
            Catch ex As UnauthorizedAccessException
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                Return Err.Number
            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                Return Err.Number
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Closes the port without changing the disposed flag, so ReOpen or SendCommand can open it
    ''' again later. Exceptions are logged, not thrown.
    ''' </summary>
    Public Sub SerialClose()
        Try
            'シリアルポートのクローズ
            m_Serial.Close()
        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '機能      : ログデータ出力用文字列置換
    '返り値    : 置換後文字列
    '機能説明  : ログデータ出力用文字列置換
    '----------------------------------------
    Public Function ReplaceEscStr(ByVal buf As String) As String

        buf = buf.Replace(STX, "[STX]")
        buf = buf.Replace(ETX, "[ETX]")
        buf = buf.Replace(ETB, "[ETB]")
        buf = buf.Replace(EOT, "[EOT]")
        buf = buf.Replace(ACK, "[ACK]")
        buf = buf.Replace(NAK, "[NAK]")
        buf = buf.Replace(SUBS, "[SUB]")
        Return buf

    End Function
    ''' <summary>
    ''' Plain containers for parsed command results, often with separate Read and Write parts. Their
    ''' array fields are Nothing until a caller assigns them.
    ''' </summary>
    Public Structure StructureCommandResponse1
        Structure StructureRead
            Public SensorValue() As Single
        End Structure
        Structure StructureWrite
            Public SensorIsOK() As Integer
        End Structure
        Public Read As StructureRead
        Public Write As StructureWrite
    End Structure
    Public Structure StructureCommandResponse2
        Structure StructureRead
            Public SensorValue() As Single
        End Structure
        Structure StructureWrite
            Public SensorValue() As Single
        End Structure
        Public Read As StructureRead
        Public Write As StructureWrite
    End Structure
    Public Structure StructureCommandResponse3
        Public Read As String
        Public Write As String
    End Structure
    Public Structure StructureCommandResponse4
        Public Read As Integer
    End Structure
    Public Structure StructureCommandResponse6
        Public Read As DateTime
        Public Write As DateTime
    End Structure
    Public Structure StructureCommandResponse7
        Structure StructureRead
            Public Sensor() As Integer
        End Structure
        Structure StructureWrite
            Public Sensor() As Integer
        End Structure
        Public Read As StructureRead
        ''' <summary>
        ''' The second part of this structure is named keep, not Write, and code using it must refer
        ''' to that name.
        ''' </summary>
        Public keep As StructureWrite
    End Structure
    Public Structure StructureCommandResponse8
        Structure StructureRead
            Public SensorValue() As Single
        End Structure
        Public Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse9
        Public Read As String 'DateTime(YYMMDDHHmmssFゲタ) 4桁年
    End Structure
    Public Structure StructureCommandResponse10
        Structure StructureRead
            Public Ch() As Integer 'ﾀﾝｸ M1.M2
            '前回, 実施値取得
        End Structure
        Public Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse11
        Public Read As Integer
        Public Write As Boolean
        Public Complete As Boolean
    End Structure
    Public Structure StructureCommandResponse12
        Public Read As Integer
    End Structure
    Public Structure StructureCommandResponse13
        Public Write As Integer
    End Structure
    Public Structure StructureCommandResponse14
        Structure StructureWrite
            Public LED1 As Integer
            Public LED2 As Integer
        End Structure
        Public Write As StructureWrite
    End Structure
    Public Structure StructureCommandResponse15
        Structure StructureRead
            Public GasName() As String
            Public Unit() As String
            Public FullScale() As Single
            Public Digit() As Single
        End Structure
        Public Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse16
        Structure StructureRead
            Public TimeOutA As Short
            Public TimeOutB As Short
        End Structure
        Structure StructureWrite
            Public TimeOutA As Short
            Public TimeOutB As Short
        End Structure
        ''' <summary>
        ''' Both Read and Write use StructureWrite. It has the same two fields as StructureRead, so
        ''' the data they hold is the same.
        ''' </summary>
        Public Read As StructureWrite
        Public Write As StructureWrite
    End Structure
    Public Structure StructureCommandResponse17
        Public Read As Boolean
    End Structure
    Public Structure StructureCommandResponse18
        Public Complete As Boolean
        Public Ret As Integer
    End Structure
    Public Structure StructureCommandResponse19
        Structure StructureRead
            Public Before() As Single
            Public After() As Single
            Public CalDate() As DateTime
        End Structure
        Public Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse20
        Structure StructureData
            Public Used As Integer
            Public Passwd As String
        End Structure
        Public Read As StructureData
        Public Write As StructureData
    End Structure
    Public Structure StructureCommandResponse21
        Public Read As Integer
        Public OptRead As Integer
    End Structure
    Public Structure StructureCommandResponse22
        Structure StructureRead
            Public Point() As Integer
        End Structure
        Public Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse23
        Structure StructureBuff
            Public List() As String
        End Structure
        Public Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse24
        Structure StructureBuff
            Public Station As Integer
            Public User As Integer
        End Structure
        Public Read As StructureBuff
    End Structure

    Public Structure StructureCommandResponse25
        Structure StructureBuff
            Public List() As String
        End Structure
        Public Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse26
        Structure StructureBuff
            Public Type() As Integer
        End Structure
        Public Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse27
        Structure StructureBuff
            Public Data() As Single
        End Structure
        Public Read As StructureBuff
    End Structure

    Public Structure StructureCommandResponse28
        Structure StructureBuff
            Public Data() As String 'NOTES
        End Structure
        Public Read As StructureBuff
    End Structure

    Public Structure StructureCommandResponse29
        Public Data1 As Integer 'previous values
        Public Data2 As Integer 'now values
        Public Data3 As Integer 'max change
    End Structure
    Public Structure StructureCommandResponse30
        Public Data1 As Boolean
        Public Data2 As Boolean
    End Structure
    Public Structure StructureCommandResponse31
        Public Data() As Integer
    End Structure
    Public Structure StructureCommandResponse32
        Structure StructureRead
            Public AutoRange As Integer
            Public SubAutoRange() As Integer
            Public IR_HiUnit() As Integer
            Public IR_HiFullScale() As Single
            Public IR_HiPoint() As Single
            Public changeDenst() As Single
            Public PIDLowRange() As Integer '13 for S shape
        End Structure
        Public Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse33
        Public ui_logger_count As Integer
        Public ui_power_count As Integer
        Public uc_interval_pnt As Byte
        Public ui_interval_offset As Integer
        Public uc_alarm_head_page_pnt As Byte
        Public ui_power_cnt As Integer
        Public uc_calibration_cnt As Byte
        Public uc_alarm_event_cnt As Byte
        Public uc_trouble_cnt As Byte
        Public uc_over_write As Byte
        Public uc_power_sec_pnt As Byte
        Public uc_calibration_sec_pnt As Byte
        Public uc_alarm_event_sec_pnt As Byte
        Public uc_trouble_sec_pnt As Byte
    End Structure
    Public Structure StructureCommandResponse34
        Structure StructureRead
            Public Sname As String
            Public Lname As String
            Public factor As Single
        End Structure
        ''' <summary>
        ''' Read is an array of StructureRead, one element per entry, unlike most structures here,
        ''' which hold a single Read with array fields.
        ''' </summary>
        Public Read() As StructureRead
    End Structure
    Public Structure StructureCommandResponse35
        Structure StructureRead
            Public Warn As Single
            Public Alarm As Single
            Public Ratio As Single
            Public type As Integer
        End Structure
        Public Read() As StructureRead
    End Structure
    Public Structure StructureCommandResponse36
        Structure StructureRead
            Public LongName As String
            Public Name As String
            Public Digit() As Single
            Public Point() As Integer
            Public Unit() As String
            Public FullScale() As Single
            Public Warn() As Single
            Public Alarm() As Single
            Public Stel() As Single
            Public Twa() As Single
            Public AutoCal() As Single
            Public Factor() As Single
        End Structure
        Public Read() As StructureRead
    End Structure
    Public Structure StructureCommandResponse37
        Public State As Integer '現在の状態
        Public Sec As Integer
        Public LastState As Integer
    End Structure
    Public Structure StructureCommandResponse38
        Public externalAd As Single
        Public data1 As Integer
        Public data2 As Integer
    End Structure

    Public Structure StructureCommandResponse39
        Structure StructureRead
            Public Name() As String
            Public FullScale() As Single
            Public Digit() As Single
            Public Unit() As String
            Public Ratio() As Single
        End Structure
        Public Read() As StructureRead
    End Structure
    Public Structure StructureCommandResponse40
        Public BumpTime As Integer
        Public threshold As Integer
        Public BumpFailCalTime As Integer
        Public BumpFailCal As Integer
    End Structure
    Public Structure StructureCommandResponse41
        Structure StructureRead
            Public judge() As Integer
            Public result() As Single
            Public test() As Single
            Public execDate() As DateTime
        End Structure
        Public Read As StructureRead
    End Structure

End Class
