' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono lacks: translates the Jet SQL
' the program sends into SQLite's dialect. Text inside quotes is left as it is, except US date-times.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Jet SQL to SQLite: #date# literals and 'MM/dd/yyyy HH:mm:ss' texts to canonical ISO text,
    ''' FORMAT to strftime, ADD PRIMARY KEY to a unique index, MEMO/INTEGER/LONG to TEXT/INT,
    ''' UNION ALL ( ... ) without the parentheses, a UNION's ORDER BY names as column numbers,
    ''' DROP TABLE IF EXISTS.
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
        Private Shared ReadOnly FinalOrderBy As New Regex("\bUNION\b.*\bORDER\s+BY\s+([^()]+?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly FirstSelect As New Regex("^\s*SELECT\s+(?:DISTINCT\s+)?", RegexOptions.IgnoreCase)
        Private Shared ReadOnly ColumnName As New Regex("(?:\bAS\s+|\.|^)\[?(\w+)\]?\s*(ASC|DESC)?$", RegexOptions.IgnoreCase)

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
            sql = UnionOrderByPositions(sql)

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

        ''' <summary>
        ''' After a UNION, Jet sorts by the first SELECT's column names (SERIALNO for QD.SERIALNO);
        ''' SQLite takes only aliases or the same expression, so such names become column numbers.
        ''' </summary>
        Private Shared Function UnionOrderByPositions(ByVal sql As String) As String
            Dim orderBy As Match = FinalOrderBy.Match(sql)
            Dim start As Match = FirstSelect.Match(sql)
            If Not orderBy.Success OrElse Not start.Success Then Return sql
            ' The first SELECT's columns: split at commas outside parentheses, up to its FROM.
            Dim names As New List(Of String)
            Dim depth As Integer = 0
            Dim from As Integer = start.Length
            For i As Integer = start.Length To sql.Length - 1
                If sql(i) = "("c Then depth += 1
                If sql(i) = ")"c Then depth -= 1
                Dim atFrom As Boolean = depth = 0 AndAlso String.Compare(sql, i, " FROM ", 0, 6, StringComparison.OrdinalIgnoreCase) = 0
                If depth = 0 AndAlso (sql(i) = ","c OrElse atFrom) Then
                    Dim name As Match = ColumnName.Match(sql.Substring(from, i - from).Trim())
                    names.Add(If(name.Success, name.Groups(1).Value.ToUpperInvariant(), ""))
                    from = i + 1
                    If atFrom Then Exit For
                End If
            Next
            Dim terms As String() = orderBy.Groups(1).Value.Split(","c)
            For t As Integer = 0 To terms.Length - 1
                Dim term As Match = ColumnName.Match(terms(t).Trim())
                If term.Success AndAlso names.Contains(term.Groups(1).Value.ToUpperInvariant()) Then
                    terms(t) = " " & (names.IndexOf(term.Groups(1).Value.ToUpperInvariant()) + 1) & " " & term.Groups(2).Value
                End If
            Next
            Return sql.Substring(0, orderBy.Groups(1).Index) & String.Join(",", terms)
        End Function

    End Class

End Namespace
