Namespace General

    ''' <summary>
    ''' Text helpers: message placeholders, file name parts and database nulls.
    ''' </summary>
    Public Class StringHandler

        ''' <summary>
        ''' Fills the placeholders %1, %2 and %3 of a message text with the arguments, in one pass
        ''' (a placeholder inside an argument stays as it is). Nothing and DBNull give "".
        ''' </summary>
        Public Function FormatMessage(ByVal fmt As String, ByVal arg1 As Object, Optional ByVal arg2 As Object = "", Optional ByVal arg3 As Object = "") As String
            Dim args() As Object = {arg1, arg2, arg3}
            Dim sb As New Text.StringBuilder
            Dim i As Integer = 0

            If fmt Is Nothing Then
                Return ""
            End If
            Do While i < fmt.Length
                If fmt.Chars(i) = "%"c AndAlso i + 1 < fmt.Length AndAlso fmt.Chars(i + 1) >= "1"c AndAlso fmt.Chars(i + 1) <= "3"c Then
                    sb.Append(Convert.ToString(args(AscW(fmt.Chars(i + 1)) - AscW("1"c))))
                    i += 2
                Else
                    sb.Append(fmt.Chars(i))
                    i += 1
                End If
            Loop
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' The path without its extension: "C:\Data\SDMLog.mdb" gives "C:\Data\SDMLog".
        ''' </summary>
        Public Function GetMainFileName(ByVal path As String) As String
            Dim dot As Integer = ExtensionDot(path)
            If dot < 0 Then
                Return path
            End If
            Return path.Substring(0, dot)
        End Function

        ''' <summary>
        ''' The extension without its dot: "C:\Data\SDMLog.mdb" gives "mdb"; "" when there is none.
        ''' </summary>
        Public Function GetFileExtension(ByVal path As String) As String
            Dim dot As Integer = ExtensionDot(path)
            If dot < 0 Then
                Return ""
            End If
            Return path.Substring(dot + 1)
        End Function

        ''' <summary>
        ''' Position of the dot that starts the extension of the last path part, or -1.
        ''' Both "\" and "/" separate folders.
        ''' </summary>
        Private Function ExtensionDot(ByVal path As String) As Integer
            If path Is Nothing Then
                Return -1
            End If
            Dim dot As Integer = path.LastIndexOf("."c)
            If dot < 0 OrElse dot < path.LastIndexOfAny(New Char() {"\"c, "/"c}) Then
                Return -1
            End If
            Return dot
        End Function

        ''' <summary>
        ''' A database value as text; DBNull (and Nothing) give "".
        ''' </summary>
        Public Function DBNull2NullStr(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then
                Return ""
            End If
            Return CStr(value)
        End Function

        ''' <summary>
        ''' A database value as a number; DBNull (and Nothing) give 0.
        ''' </summary>
        Public Function DBNull2Zero(ByVal value As Object) As Double
            If value Is Nothing OrElse IsDBNull(value) Then
                Return 0
            End If
            Return CDbl(value)
        End Function

        ''' <summary>
        ''' A database value as a date; DBNull (and Nothing) give the initial Date (Date.MinValue),
        ''' which OleDbCon.Val2SqlStr writes back as NULL.
        ''' </summary>
        Public Function DBNull2InitialDate(ByVal value As Object) As Date
            If value Is Nothing OrElse IsDBNull(value) Then
                Return New Date
            End If
            Return CDate(value)
        End Function

        ''' <summary>
        ''' "ON" for True, "OFF" for False.
        ''' </summary>
        Public Function Bool2OnOff(ByVal value As Boolean) As String
            If value Then
                Return "ON"
            End If
            Return "OFF"
        End Function

        ''' <summary>
        ''' "1" for True, "0" for False (device command flags).
        ''' </summary>
        Public Function Bool2OneZero(ByVal value As Boolean) As String
            If value Then
                Return "1"
            End If
            Return "0"
        End Function

    End Class

End Namespace
