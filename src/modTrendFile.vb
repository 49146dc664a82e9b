''' <summary>
''' Reads and writes fixed 32-byte records in a random-access file opened elsewhere by number. Each
''' record holds a date at byte 1 and then one four-byte Single per mode from byte 9. PutData stores
''' zero as DUMMY_ZERO so GetData can tell a written zero from an unwritten slot. The module also
''' deletes folder trees and makes strings safe for file names.
''' </summary>
Friend Module modTrendFile
    ''' <summary>
    ''' An eight-byte date plus 24 bytes leaves room for modes 1 to 6 in each record.
    ''' </summary>
    Public Const REC_SIZE As Integer = 32
    Private Const DATE_P As Integer = 1    'Date Start at pos 1 Size 8
    Private Const GAS_P As Integer = 9  'Value Start at Pos 9
    Public Const DUMMY_ZERO As Single = -100

    Public Sub PutData(ByVal RecNo As Long, ByVal fno As Integer, ByVal ModeNo As Integer, ByVal Value As Single, _
                       ByVal SampleDate As Date)
        Dim v As Single
        FilePut(fno, SampleDate, DATE_P + ((RecNo - 1) * REC_SIZE))
        v = Value
        If v = 0.0 Then
            v = DUMMY_ZERO
        End If
        ' For example, RecNo 3 and ModeNo 2 give 9 + 4 + 64 = byte 77.
        FilePut(fno, v, GAS_P + ((ModeNo - 1) * 4) + ((RecNo - 1) * REC_SIZE))
    End Sub

    Public Sub DeleteFolder(ByVal strFolder As String)
        Dim files() As String
        Dim file As String
        Dim subfolders() As String
        Dim subfolder As String

        ' A failed delete is skipped silently, so a folder that still has files stays in place.
        On Error Resume Next

        files = IO.Directory.GetFiles(strFolder)
        For Each file In files
            IO.File.Delete(file)
        Next
        subfolders = IO.Directory.GetDirectories(strFolder)
        For Each subfolder In subfolders
            ' Subfolders are emptied first because Directory.Delete needs the folder to be empty.
            DeleteFolder(subfolder)
        Next
        IO.Directory.Delete(strFolder)
        On Error GoTo 0
    End Sub
    Public Sub GetData(ByVal RecNo As Long, ByVal fno As Integer, ByVal ModeNo As Integer, ByRef Value As Single)
        FileGet(fno, Value, GAS_P + ((ModeNo - 1) * 4) + ((RecNo - 1) * REC_SIZE))
        ' A slot that was never written reads 0 and is returned as -101.
        If Value = 0 Then
            Value = -101
        ElseIf Value = DUMMY_ZERO Then
            Value = 0
        End If
    End Sub
    Public Function ValideName(ByRef idstr As String) As String
        Dim rtn As String = ""
        Dim i As Integer
        Dim ivar As Integer
        ' Builds control characters 0 to 31, which are also replaced.
        For i = 0 To 31
            rtn = rtn & Chr(i)
        Next
        Dim c As Char
        Dim tmpStr As String = idstr
        Dim InvalideChars As String = "*<>:" & "\" & "/?|" & Chr(34) & rtn
        For Each c In InvalideChars
            Do
                ivar = InStr(tmpStr, c)
                If ivar = 0 Then
                    Exit Do
                End If
                ' Each match becomes "_", so "a:b?c" gives "a_b_c".
                tmpStr = Mid(tmpStr, 1, ivar - 1) & "_" & Mid(tmpStr, ivar + 1)
            Loop
        Next
        Return tmpStr
    End Function
End Module
