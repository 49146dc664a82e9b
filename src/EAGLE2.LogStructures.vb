' Declares record structures for gas alarm events, interval logs and gas history on the EAGLE2
' device, and converts the 17 entries of PIDtable for one range to and from delimited text.
' Pid2Csv writes one CRLF-terminated line per entry. Csv2Pid reads such lines back into PIDtable
' in order, so both routines must keep the same field order. HighLow selects which of the two
' ranges is read or written; the summary on Pid2Csv gives 0 as LEL and 1 as ppm.
Imports System.Data.OleDb
Partial Public Class EAGLE2
    Inherits DockingE2.BaseDevice

    ''E2データベース用
    ''イベント　取得構造体
    Private Structure GasAlarmValuesType
        Dim SeqNo As Long
        Dim GasNo As Integer
        Dim Dates As Date
        Dim Events As Integer
    End Structure
    ''' <summary>
    ''' Holds one interval event row: a sequence number and time, one event code for each of six
    ''' gases, and a base date.
    ''' </summary>
    Private Structure GasIntervalEventType
        Dim SeqNo As Long
        Dim Dates As Date
        Dim Gas1Event As Integer
        Dim Gas2Event As Integer
        Dim Gas3Event As Integer
        Dim Gas4Event As Integer
        Dim Gas5Event As Integer
        Dim Gas6Event As Integer
        Dim BaseDate As Date
    End Structure
    ''ログ　取得構造体
    Private Structure GasIntervalBaseInfoType
        Dim Names As String
        Dim LogNo As Long
        Dim Dates As Date
        Dim Last As Date
        Dim UserID As String
        Dim StationID As String
        Dim SerialNo As String
        Dim FolderID As String
        Dim Interval As Long
        Dim Sampling As Integer
        Dim BarHole As Boolean
        Dim Dcount As Long
        Dim LunchBreak As Integer
        Dim LEL_lo As Long
        Dim LEL_hi As Long
        Dim ppm_lo As Long
        Dim ppm_hi As Long
        Dim vol_lo As Long
        Dim vol_hi As Long
    End Structure
    ''' <summary>
    ''' Holds the display settings and statistics for one gas channel in an interval log. The
    ''' IR_Hi_* fields carry a second point, full scale and unit alongside the normal ones.
    ''' </summary>
    Private Structure GasIntervalListDataType
        Dim Names As String
        Dim FullScale As Single
        Dim Digit As Single
        Dim Points As Integer
        Dim Units As String
        Dim Avr As Single
        Dim Max As Single
        Dim Min As Single
        Dim MaxDate As DateTime
        Dim MinDate As DateTime
        Dim Enabled As Boolean
        Dim Warning As Single
        Dim Alarm As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
        Dim CanInsert As Boolean
    End Structure
    ''' <summary>
    ''' どの段階のガス測定であることを識別するためのもの
    ''' </summary>
    Private Structure GasHistoryValuesType
        Dim SeqNo As Long
        Dim Before As Single    '' リアルタイムの１つ前の測定値
        Dim After As Single     '' このゲートに入る直前の測定値
        Dim GasName As String   ''ガス名
        Dim BumpJudge As Integer     ''１:校正や設定中　　0:校正値
        Dim LunchBreak As Integer ''0:ガス測定はしていない　１：測定している
        Dim FullScale As Single '' フルスケールであることを示す
        Dim Digit As Single      ''少数点右桁数を取得するため
        Dim point As Integer  ''少数点の位置
        Dim unit As String ''ユニット
        Dim Ratio As Single ''爆発下限界
        Dim IR_Hi_Chg As Single '' IRの単位を%volに切り替えるポイント
        Dim IR_Hi_Point As Integer ''IRのときのポイント
        Dim IR_Hi_FullScale As Single '' IRのときのフルスケール
        Dim IR_Hi_Unit As String '' IRのときのユニット

    End Structure
    ''' <summary>
    ''' ピッド出力用改行コード付きリード文字列を返す
    ''' </summary>
    ''' <returns>HighLow:0=LEL 1=ppm  sep:区切り文字</returns>
    Private Function Pid2Csv(ByVal HighLow As Integer, ByVal sep As String) As String
        ' Builds the result by appending to a string, one entry at a time.
        Dim i As Integer
        Dim PidCSV As String
        Dim Points As Integer
        PidCSV = ""
        ''ＥＡＧＬＥ　PID 項目数
        For i = 0 To 16
            Points = PIDtable.Read(i).Point(HighLow)
            PidCSV = PidCSV & (i + 1) & sep
            PidCSV = PidCSV & PIDtable.Read(i).Name & sep & PIDtable.Read(i).LongName & sep
            ' Full scale, warning, alarm, STEL, TWA and AutoCal are all formatted with the entry's
            ' own point count, so each value's decimal places follow its precision.
            PidCSV = PidCSV & mdlCalibrationStation.g_ClsOther.GasValueAtFormat(PIDtable.Read(i).FullScale(HighLow), Points, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            ' Writes the precision as a fraction, for example Points 2 gives 10^2 = 100 and the
            ' text "1/100". Csv2Pid depends on exactly these strings to recover the point count.
            PidCSV = PidCSV & "1/" & (10 ^ Points) & sep
            PidCSV = PidCSV & PIDtable.Read(i).Unit(HighLow) & sep
            PidCSV = PidCSV & PIDtable.Read(i).Digit(HighLow) & sep
            PidCSV = PidCSV & mdlCalibrationStation.g_ClsOther.GasValueAtFormat(PIDtable.Read(i).Warn(HighLow), Points, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            PidCSV = PidCSV & mdlCalibrationStation.g_ClsOther.GasValueAtFormat(PIDtable.Read(i).Alarm(HighLow), Points, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            PidCSV = PidCSV & mdlCalibrationStation.g_ClsOther.GasValueAtFormat(PIDtable.Read(i).Stel(HighLow), Points, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            PidCSV = PidCSV & mdlCalibrationStation.g_ClsOther.GasValueAtFormat(PIDtable.Read(i).Twa(HighLow), Points, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            PidCSV = PidCSV & mdlCalibrationStation.g_ClsOther.GasValueAtFormat(PIDtable.Read(i).AutoCal(HighLow), Points, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, enumGasEventNONE, "", False) & sep
            ' The factor always has two decimals, for example 0.5 becomes "0.50". Every line,
            ' including the last, ends with vbCrLf, which Csv2Pid needs in order to find each
            ' line.
            PidCSV = PidCSV & Format(PIDtable.Read(i).Factor(HighLow), "#0.00") & vbCrLf
        Next

        Return PidCSV
    End Function
    ''' <summary>
    ''' ピッド入力用文字列で　ピッドテーブル更新
    ''' </summary>
    Private Sub Csv2Pid(ByVal HighLow As Integer, ByVal sep As String, ByVal Ustr As String)

        ' Csv2Pid expects the 13-field layout written by Pid2Csv. It reads field indices 1 to 12
        ' and ignores index 0.
        Dim separator() As String
        Dim sepPoint As String = ""
        Dim Point As Integer = 0
        Dim col As Integer = 0
        Dim iPos As Integer

        ' Each pass takes the text up to the next CRLF as one line and fills PIDtable entry col.
        ' Text after the last CRLF is never parsed.
        Do
            iPos = InStr(Ustr, vbCrLf)
            If iPos = 0 Then    ''vbCrLfが無ければ最終データ
                Exit Do
            End If
            ' Only the first character of sep is used as the delimiter.
            separator = Mid(Ustr, 1, iPos - 1).Split(CChar(sep))
            PIDtable.Read(col).Name = separator(1)
            PIDtable.Read(col).LongName = separator(2)
            PIDtable.Read(col).FullScale(HighLow) = CSng(separator(3))
            sepPoint = separator(4)
            ' Turns the fraction text back into a point count, for example "1/100" gives 2. Any
            ' other text leaves Point unchanged, so the entry gets the value from the previous
            ' line, or 0 on the first line.
            If sepPoint = "1/1" Then
                Point = 0
            ElseIf sepPoint = "1/10" Then
                Point = 1
            ElseIf sepPoint = "1/100" Then
                Point = 2
            ElseIf sepPoint = "1/1000" Then
                Point = 3
            End If
            PIDtable.Read(col).Point(HighLow) = Point
            PIDtable.Read(col).Unit(HighLow) = separator(5)
            PIDtable.Read(col).Digit(HighLow) = CSng(separator(6))
            ' "*****" in the warning field means no value is set. It is stored as
            ' enumGasEventNODATA instead of being converted with CSng, which cannot parse it. The
            ' same rule applies to alarm, STEL, TWA and AutoCal below.
            If separator(7) = "*****" Then      '' 警報が設定されていない
                PIDtable.Read(col).Warn(HighLow) = enumGasEventNODATA
            Else
                PIDtable.Read(col).Warn(HighLow) = CSng(separator(7))
            End If
            If separator(8) = "*****" Then      '' 警報が設定されていない
                PIDtable.Read(col).Alarm(HighLow) = enumGasEventNODATA
            Else
                PIDtable.Read(col).Alarm(HighLow) = CSng(separator(8))
            End If
            If separator(9) = "*****" Then      '' 警報が設定されていない
                PIDtable.Read(col).Stel(HighLow) = enumGasEventNODATA
            Else
                PIDtable.Read(col).Stel(HighLow) = CSng(separator(9))
            End If
            If separator(10) = "*****" Then      '' 警報が設定されていない
                PIDtable.Read(col).Twa(HighLow) = enumGasEventNODATA
            Else
                PIDtable.Read(col).Twa(HighLow) = CSng(separator(10))
            End If
            If separator(11) = "*****" Then      '' 警報が設定されていない
                PIDtable.Read(col).AutoCal(HighLow) = enumGasEventNODATA
            Else
                PIDtable.Read(col).AutoCal(HighLow) = CSng(separator(11))
            End If
            PIDtable.Read(col).Factor(HighLow) = CSng(separator(12))
            ' Entries are filled strictly in line order, so the nth line updates entry n-1,
            ' whatever its index field says.
            col = col + 1
            ' iPos points at the CR, so the remaining text starts at the LF. That LF ends up at
            ' the front of field 0 of the next line, which is never read.
            Ustr = Mid(Ustr, iPos + 1)
        Loop
    End Sub

    Public Overrides Function BumpExec() As Integer
    End Function

    Public Overrides Function BumpFuncRead() As Integer
    End Function

    Public Overrides Function BumpIntervalRead() As Integer
    End Function

    Public Overrides Function LastBumpRead() As Integer
    End Function

    Public Overrides Function ppmRangeRead() As Integer
    End Function

    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer
    End Function

    Public Overrides Function ShDryRead() As Integer
    End Function

    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer
    End Function

    Public Overrides Function EEPROMWrite() As Integer
    End Function
End Class
