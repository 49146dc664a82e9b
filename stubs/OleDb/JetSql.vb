' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono lacks: translates the Jet SQL
' the program sends into SQLite's dialect. Text inside quotes is left as it is, except US date-times.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Jet SQL to SQLite: #date# literals and 'MM/dd/yyyy HH:mm:ss' texts to canonical ISO text,
    ''' FORMAT to strftime, ADD PRIMARY KEY to a unique index, MEMO/INTEGER/LONG to TEXT/INT,
    ''' UNION ALL ( ... ) without the parentheses, DROP TABLE IF EXISTS.
    ''' </summary>
    Friend NotInheritable Class JetSql

        ''' <summary>How every date is stored, so that text order is date order.</summary>
        Friend Const IsoFormat As String = "yyyy-MM-dd HH:mm:ss"
        Friend Shared ReadOnly IsoDate As New Regex("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d$")

        Private Const Mark As Char = ChrW(1)
        Private Shared ReadOnly UsDateTime As New Regex("^\d\d/\d\d/\d{4} \d\d:\d\d:\d\d$")
        Private Shared ReadOnly DateForms As String() = {"M/d/yyyy H:m:s", "M/d/yyyy h:m:s tt", "M/d/yyyy",
            "yyyy-M-d H:m:s", "yyyy-M-d", "yyyy/M/d H:m:s", "yyyy/M/d"}
        Private Shared ReadOnly Quoted As New Regex("'(?:[^']|'')*'")
        Private Shared ReadOnly Literal As New Regex(Mark & "(\d+)" & Mark)
        Private Shared ReadOnly DateLiteral As New Regex("#([^#]+)#")
        Private Shared ReadOnly JetFormat As New Regex("\bFORMAT\s*\(\s*([^,()]+?)\s*,\s*" & Mark & "(\d+)" & Mark & "\s*\)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly FormatPart As New Regex("yyyy|MM|mm|dd|hh|HH|nn|ss")
        Private Shared ReadOnly AddPrimaryKey As New Regex("^\s*ALTER\s+TABLE\s+\[?(\w+)\]?\s+ADD\s+PRIMARY\s+KEY\s*(\([^)]*\))", RegexOptions.IgnoreCase)
        Private Shared ReadOnly TableDdl As New Regex("^\s*(CREATE|ALTER)\s+TABLE\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly UnionAll As New Regex("\bUNION\s+ALL\s*\(", RegexOptions.IgnoreCase)
        Private Shared ReadOnly DropTable As New Regex("^\s*DROP\s+TABLE\s+(?!IF\s)", RegexOptions.IgnoreCase)

        ''' <summary>
        ''' A date as Jet reads it: US month/day order first, then the current culture.
        ''' </summary>
        Friend Shared Function ParseDate(ByVal text As String) As Date
            Dim d As Date
            If Date.TryParseExact(text.Trim(), DateForms, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
            Return Date.Parse(text, CultureInfo.CurrentCulture)
        End Function

        Public Shared Function Translate(ByVal sql As String) As String
            ' Quoted texts are set aside as numbered marks, so the rules below see only SQL.
            Dim texts As New List(Of String)
            Dim keep As Func(Of String, String) =
                Function(text)
                    texts.Add(text)
                    Return Mark & (texts.Count - 1) & Mark
                End Function
            sql = Quoted.Replace(sql,
                Function(m)
                    Dim inner As String = m.Value.Substring(1, m.Length - 2)
                    If UsDateTime.IsMatch(inner) Then Return keep(Canonical(Date.ParseExact(inner, "MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)))
                    Return keep(m.Value)
                End Function)

            sql = DateLiteral.Replace(sql, Function(m) keep(Canonical(ParseDate(m.Groups(1).Value))))

            sql = JetFormat.Replace(sql,
                Function(m)
                    Dim pattern As String = texts(CInt(m.Groups(2).Value))
                    pattern = FormatPart.Replace(pattern, Function(p) StrftimePart(p.Value))
                    Return "strftime(" & pattern & ", " & m.Groups(1).Value & ")"
                End Function)

            Dim pk As Match = AddPrimaryKey.Match(sql)
            If pk.Success Then
                sql = "CREATE UNIQUE INDEX IF NOT EXISTS [PK_" & pk.Groups(1).Value & "] ON [" & pk.Groups(1).Value & "] " & pk.Groups(2).Value
            ElseIf TableDdl.IsMatch(sql) Then
                sql = Regex.Replace(sql, "\bMEMO\b", "TEXT", RegexOptions.IgnoreCase)
                sql = Regex.Replace(sql, "\b(INTEGER|LONG)\b", "INT", RegexOptions.IgnoreCase)
            End If

            sql = DropTable.Replace(sql, "DROP TABLE IF EXISTS ")
            sql = WithoutUnionParentheses(sql)

            Return Literal.Replace(sql, Function(m) texts(CInt(m.Groups(1).Value)))
        End Function

        Private Shared Function Canonical(ByVal d As Date) As String
            Return "'" & d.ToString(IsoFormat, CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' Jet's Format codes: mm and MM are the month, nn the minute, hh the 24-hour hour.
        ''' </summary>
        Private Shared Function StrftimePart(ByVal part As String) As String
            Select Case part
                Case "yyyy" : Return "%Y"
                Case "MM", "mm" : Return "%m"
                Case "dd" : Return "%d"
                Case "hh", "HH" : Return "%H"
                Case "nn" : Return "%M"
                Case Else : Return "%S"
            End Select
        End Function

        ''' <summary>
        ''' "UNION ALL ( SELECT ... )" becomes "UNION ALL SELECT ...".
        ''' </summary>
        Private Shared Function WithoutUnionParentheses(ByVal sql As String) As String
            Dim m As Match = UnionAll.Match(sql)
            While m.Success
                Dim open As Integer = m.Index + m.Length - 1
                Dim depth As Integer = 0
                Dim close As Integer = open
                Do
                    If sql(close) = "("c Then depth += 1
                    If sql(close) = ")"c Then depth -= 1
                    If depth = 0 Then Exit Do
                    close += 1
                Loop
                Dim b As New StringBuilder(sql)
                b.Remove(close, 1)
                b.Remove(open, 1)
                sql = b.ToString()
                m = UnionAll.Match(sql, m.Index + m.Length - 1)
            End While
            Return sql
        End Function

    End Class

End Namespace
