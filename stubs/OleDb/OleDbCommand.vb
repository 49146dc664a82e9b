' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono lacks: OleDbCommand,
' OleDbParameterCollection, OleDbDataReader, OleDbDataAdapter and OleDbCommandBuilder. Commands run
' on SQLite after JetSql translates them; values come back with Jet's types.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' A Jet SQL statement run on the connection's SQLite file.
    ''' </summary>
    Public Class OleDbCommand

        Private ReadOnly m_Sql As String
        Private ReadOnly m_Connection As OleDbConnection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            m_Sql = cmdText
            m_Connection = connection
        End Sub

        ''' <summary>
        ''' Kept for the caller; SQLite runs every command of a connection in its open transaction.
        ''' </summary>
        Public Property Transaction As OleDbTransaction

        ''' <summary>The values of the statement's ? placeholders, in order.</summary>
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Private Function Create() As SqliteCommand
            Dim cmd As New SqliteCommand(JetSql.Translate(m_Sql), m_Connection.Inner)
            For Each value As Object In Parameters.Values
                ' Dates are stored as the canonical text JetSql gives #date# literals.
                If TypeOf value Is Date Then value = CDate(value).ToString(JetSql.IsoFormat, CultureInfo.InvariantCulture)
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim cmd As SqliteCommand = Create()
            Return New OleDbDataReader(m_Connection, cmd, cmd.ExecuteReader())
        End Function

        ''' <summary>
        ''' The first column of the first row; Nothing when there is no row.
        ''' </summary>
        Public Function ExecuteScalar() As Object
            Dim reader As OleDbDataReader = ExecuteReader()
            Try
                If reader.Read() Then Return reader.GetValue(0)
                Return Nothing
            Finally
                reader.Close()
            End Try
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = Create()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

    End Class

    ''' <summary>
    ''' The positional values of an OleDbCommand; their names are not used.
    ''' </summary>
    Public Class OleDbParameterCollection

        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub

    End Class

    ''' <summary>
    ''' Reader giving Jet's types: 32-bit integers, and dates as Date also for aggregates and for text
    ''' SQLite cannot parse.
    ''' </summary>
    Public Class OleDbDataReader

        Friend ReadOnly Inner As SqliteDataReader
        Private ReadOnly m_Connection As OleDbConnection
        Private ReadOnly m_Command As SqliteCommand

        Friend Sub New(ByVal connection As OleDbConnection, ByVal command As SqliteCommand, ByVal reader As SqliteDataReader)
            m_Connection = connection
            m_Command = command
            Inner = reader
            connection.Readers.Add(Me)
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return Inner.FieldCount
            End Get
        End Property

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Inner.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        ''' <summary>
        ''' Closes the reader and frees its statement, so the connection can close.
        ''' </summary>
        Public Sub Close()
            Inner.Close()
            m_Command.Dispose()
            m_Connection.Readers.Remove(Me)
        End Sub

        Public Function GetName(ByVal i As Integer) As String
            Return Inner.GetName(i)
        End Function

        Public Function GetOrdinal(ByVal name As String) As Integer
            Return Inner.GetOrdinal(name)
        End Function

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return Inner.IsDBNull(i)
        End Function

        Public Function GetValue(ByVal i As Integer) As Object
            Dim value As Object
            Try
                value = Inner.GetValue(i)
            Catch ex As FormatException
                ' A DATE column holding text that is not ISO: parse it as Jet would.
                Return JetSql.ParseDate(Inner.GetString(i))
            End Try
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then
                Return CInt(value)
            End If
            ' An expression such as MAX(DATES) has no declared type and comes back as ISO text.
            If TypeOf value Is String AndAlso Inner.GetDataTypeName(i) = "" AndAlso JetSql.IsoDate.IsMatch(CStr(value)) Then
                Return Date.ParseExact(CStr(value), JetSql.IsoFormat, CultureInfo.InvariantCulture)
            End If
            Return value
        End Function

        ''' <summary>
        ''' The type GetValue gives for the current row.
        ''' </summary>
        Public Function GetFieldType(ByVal i As Integer) As Type
            Dim value As Object = GetValue(i)
            If value Is DBNull.Value Then Return Inner.GetFieldType(i)
            Return value.GetType()
        End Function

    End Class

    ''' <summary>
    ''' Fills a DataTable from its SelectCommand.
    ''' </summary>
    Public Class OleDbDataAdapter

        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim reader As OleDbDataReader = SelectCommand.ExecuteReader()
            Try
                dataTable.Load(reader.Inner)
            Finally
                reader.Close()
            End Try
            Return dataTable.Rows.Count
        End Function

    End Class

    ''' <summary>
    ''' Made for an adapter; its commands are never used.
    ''' </summary>
    Public Class OleDbCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub

    End Class

End Namespace
