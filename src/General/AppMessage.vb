Namespace General

    ''' <summary>
    ''' The program's texts (messages, labels, column headers, choice lists), read from the
    ''' embedded data file General\Messages.txt: one "key=text" a line, "#" starts a comment line,
    ''' "\n" in a text is a line break and "\\" a backslash. Placeholders are %1, %2, %3
    ''' (StringHandler.FormatMessage). A line "[culture]" (e.g. "[pt-BR]") starts texts that
    ''' replace the ones before any such line while that is the thread's UI culture.
    ''' </summary>
    Public Class AppMessage

        Private Const RESOURCE_NAME As String = "DockingE2.General.Messages.txt"

        ' Message Hash Instance, loaded once for all instances: culture name ("" for the default
        ' texts) to key to text.
        Private Shared s_Messages As Dictionary(Of String, Dictionary(Of String, String)) = Nothing
        Private Shared ReadOnly s_Lock As New Object

        ''' <summary>
        ''' The text of key; the key itself when the data file has no such key.
        ''' </summary>
        Public Function GetMessage(ByVal key As String) As String
            Dim text As String = Nothing
            Dim table As Dictionary(Of String, String) = Nothing
            If key Is Nothing Then
                Return key
            End If
            If Messages().TryGetValue(Threading.Thread.CurrentThread.CurrentUICulture.Name, table) AndAlso table.TryGetValue(key, text) Then
                Return text
            End If
            If Messages()("").TryGetValue(key, text) Then
                Return text
            End If
            Return key
        End Function

        Private Shared Function Messages() As Dictionary(Of String, Dictionary(Of String, String))
            SyncLock s_Lock
                If s_Messages Is Nothing Then
                    s_Messages = Load()
                End If
                Return s_Messages
            End SyncLock
        End Function

        Private Shared Function Load() As Dictionary(Of String, Dictionary(Of String, String))
            Dim tables As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            Dim table As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            tables("") = table
            Dim st As IO.Stream = GetType(AppMessage).Assembly.GetManifestResourceStream(RESOURCE_NAME)
            If st Is Nothing Then
                Return tables
            End If
            Using sr As New IO.StreamReader(st, Text.Encoding.UTF8)
                Dim line As String = sr.ReadLine()
                Do While line IsNot Nothing
                    Dim eq As Integer = line.IndexOf("="c)
                    If line.StartsWith("[") AndAlso line.TrimEnd().EndsWith("]") Then
                        Dim culture As String = line.Trim().Trim("["c, "]"c).Trim()
                        If Not tables.TryGetValue(culture, table) Then
                            table = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                            tables(culture) = table
                        End If
                    ElseIf eq > 0 AndAlso Not line.StartsWith("#") Then
                        table(line.Substring(0, eq).Trim()) = Unescape(line.Substring(eq + 1))
                    End If
                    line = sr.ReadLine()
                Loop
            End Using
            Return tables
        End Function

        Private Shared Function Unescape(ByVal s As String) As String
            If s.IndexOf("\"c) < 0 Then
                Return s
            End If
            Dim sb As New Text.StringBuilder
            Dim i As Integer = 0
            Do While i < s.Length
                If s.Chars(i) = "\"c AndAlso i + 1 < s.Length AndAlso (s.Chars(i + 1) = "n"c OrElse s.Chars(i + 1) = "\"c) Then
                    If s.Chars(i + 1) = "n"c Then
                        sb.Append(vbCrLf)
                    Else
                        sb.Append("\"c)
                    End If
                    i += 2
                Else
                    sb.Append(s.Chars(i))
                    i += 1
                End If
            Loop
            Return sb.ToString()
        End Function

    End Class

End Namespace
