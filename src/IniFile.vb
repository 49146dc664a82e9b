''' <summary>
''' Reads and writes Windows INI files in managed code, with the rules of
''' GetPrivateProfileString/WritePrivateProfileString: section and key names ignore case and
''' surrounding blanks, values are trimmed and lose one pair of enclosing quotes, the first
''' matching section and key win, and writing creates the file, the section or the key as needed
''' while every other line stays as it was.
''' </summary>
Public Class IniFile

    ' One lock for every instance, so that two writers never interleave on a file.
    Private Shared ReadOnly s_Lock As New Object

    ''' <summary>
    ''' The value of key in section, or defaultValue when the file, the section or the key is missing.
    ''' </summary>
    Public Function ReadValueFromIniFile(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal fileName As String) As String
        SyncLock s_Lock
            If Not IO.File.Exists(fileName) Then
                Return defaultValue
            End If
            Dim lines As List(Of String) = ReadLines(fileName, Nothing)
            Dim keyLine As Integer = FindKey(lines, FindSection(lines, section), key)
            If keyLine < 0 Then
                Return defaultValue
            End If
            Dim value As String = lines(keyLine).Substring(lines(keyLine).IndexOf("="c) + 1).Trim()
            If value.Length >= 2 AndAlso (value.StartsWith("""") AndAlso value.EndsWith("""") OrElse value.StartsWith("'") AndAlso value.EndsWith("'")) Then
                value = value.Substring(1, value.Length - 2)
            End If
            Return value
        End SyncLock
    End Function

    ''' <summary>
    ''' Sets key=value in section, creating the file, the section (at the end of the file) or the
    ''' key (after the section's last entry) when missing.
    ''' </summary>
    Public Sub WriteValueToIniFile(ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String)
        SyncLock s_Lock
            Dim enc As Text.Encoding = Nothing
            Dim lines As List(Of String)
            If IO.File.Exists(fileName) Then
                lines = ReadLines(fileName, enc)
            Else
                lines = New List(Of String)
            End If
            Dim newLine As String = key.Trim() & "=" & value

            Dim secLine As Integer = FindSection(lines, section)
            If secLine < 0 Then
                lines.Add("[" & section.Trim() & "]")
                lines.Add(newLine)
            Else
                Dim keyLine As Integer = FindKey(lines, secLine, key)
                If keyLine >= 0 Then
                    lines(keyLine) = newLine
                Else
                    ' After the last non-blank line of the section.
                    Dim last As Integer = secLine
                    Dim i As Integer = secLine + 1
                    Do While i < lines.Count AndAlso Not IsSectionLine(lines(i))
                        If lines(i).Trim() <> "" Then
                            last = i
                        End If
                        i += 1
                    Loop
                    lines.Insert(last + 1, newLine)
                End If
            End If

            If enc Is Nothing Then
                enc = DefaultEncoding()
            End If
            Using sw As New IO.StreamWriter(fileName, False, enc)
                For Each l As String In lines
                    sw.Write(l & vbCrLf)
                Next
            End Using
        End SyncLock
    End Sub

    ''' <summary>
    ''' The file's lines; enc receives the encoding found (a byte order mark, else the default).
    ''' </summary>
    Private Function ReadLines(ByVal fileName As String, ByRef enc As Text.Encoding) As List(Of String)
        Dim lines As New List(Of String)
        Using sr As New IO.StreamReader(fileName, DefaultEncoding(), True)
            Dim l As String = sr.ReadLine()
            Do While l IsNot Nothing
                lines.Add(l)
                l = sr.ReadLine()
            Loop
            enc = sr.CurrentEncoding
        End Using
        Return lines
    End Function

    ''' <summary>
    ''' The system's ANSI code page, as the Windows functions use; UTF-8 without a byte order mark
    ''' where that is the default (Mono).
    ''' </summary>
    Private Function DefaultEncoding() As Text.Encoding
        If Text.Encoding.Default.CodePage = 65001 Then
            Return New Text.UTF8Encoding(False)
        End If
        Return Text.Encoding.Default
    End Function

    Private Function IsSectionLine(ByVal line As String) As Boolean
        Return line.TrimStart().StartsWith("[")
    End Function

    ''' <summary>
    ''' Index of the first line "[section]", or -1.
    ''' </summary>
    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            If t.StartsWith("[") Then
                Dim close As Integer = t.IndexOf("]"c)
                Dim name As String
                If close < 0 Then
                    name = t.Substring(1)
                Else
                    name = t.Substring(1, close - 1)
                End If
                If String.Compare(name.Trim(), section.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Index of the first line "key=..." in the section that starts at secLine, or -1.
    ''' </summary>
    Private Function FindKey(ByVal lines As List(Of String), ByVal secLine As Integer, ByVal key As String) As Integer
        If secLine < 0 Then
            Return -1
        End If
        Dim i As Integer = secLine + 1
        Do While i < lines.Count AndAlso Not IsSectionLine(lines(i))
            Dim eq As Integer = lines(i).IndexOf("="c)
            If eq >= 0 AndAlso Not lines(i).TrimStart().StartsWith(";") _
                AndAlso String.Compare(lines(i).Substring(0, eq).Trim(), key.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then
                Return i
            End If
            i += 1
        Loop
        Return -1
    End Function

End Class
