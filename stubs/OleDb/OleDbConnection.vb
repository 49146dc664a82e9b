' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono lacks: OleDbConnection,
' OleDbTransaction and OleDbSchemaGuid. The "Data Source" of the Jet connection string names an
' SQLite file opened through Mono.Data.Sqlite; the password is ignored.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Connection to the SQLite file named by a Jet connection string. Every connection uses WAL and
    ''' waits up to BusySeconds for another writer, so readers never block writers and writers queue.
    ''' </summary>
    Public Class OleDbConnection
        Inherits DbConnection

        Friend Const BusySeconds As Integer = 60

        Friend ReadOnly Inner As New SqliteConnection
        Private m_ConnectionString As String = ""
        Private m_SavePoints As Integer = 0
        Friend ReadOnly Readers As New List(Of OleDbDataReader)

        ''' <summary>
        ''' The SQLite connection string for a Jet one: Data Source with "\" turned into "/".
        ''' </summary>
        Friend Shared Function SqliteConnectionString(ByVal jetConnectionString As String) As String
            Dim jet As New DbConnectionStringBuilder With {.ConnectionString = jetConnectionString}
            Dim lite As New DbConnectionStringBuilder
            lite("Data Source") = CStr(jet("Data Source")).Replace("\", "/")
            lite("Journal Mode") = "Wal"
            lite("Default Timeout") = BusySeconds
            Return lite.ConnectionString
        End Function

        Public Overrides Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)
                m_ConnectionString = value
                Inner.ConnectionString = SqliteConnectionString(value)
            End Set
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        ''' <summary>
        ''' Closes the readers left open too, so that SQLite really closes the file.
        ''' </summary>
        Public Overrides Sub Close()
            For Each reader As OleDbDataReader In Readers.ToArray()
                reader.Close()
            Next
            Inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Starts a write transaction (BEGIN IMMEDIATE): a second writer waits here, not midway.
        ''' </summary>
        Public Shadows Function BeginTransaction(ByVal isolationLevel As IsolationLevel) As OleDbTransaction
            Return New OleDbTransaction(Me, Nothing)
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' The Columns rowset: TABLE_NAME at index 2 and COLUMN_NAME at index 3. Restrictions are ignored.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim table As New DataTable
            For Each name As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME"}
                table.Columns.Add(name)
            Next
            ' One query instead of SqliteConnection.GetSchema, which takes a quarter second a call.
            Using cmd As New SqliteCommand("SELECT m.name, c.name FROM sqlite_master AS m, pragma_table_info(m.name) AS c WHERE m.type = 'table'", Inner)
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        table.Rows.Add(DBNull.Value, DBNull.Value, reader.GetString(0), reader.GetString(1))
                    End While
                End Using
            End Using
            Return table
        End Function

        Friend Function NextSavePoint() As String
            m_SavePoints += 1
            Return "SP" & m_SavePoints
        End Function

        Friend Sub Run(ByVal sql As String)
            Using cmd As New SqliteCommand(sql, Inner)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

    ''' <summary>
    ''' A transaction, or with a save point name a nested one started by Begin.
    ''' </summary>
    Public Class OleDbTransaction

        Private ReadOnly m_Connection As OleDbConnection
        Private ReadOnly m_SavePoint As String

        Friend Sub New(ByVal connection As OleDbConnection, ByVal savePoint As String)
            m_Connection = connection
            m_SavePoint = savePoint
            connection.Run(If(savePoint Is Nothing, "BEGIN IMMEDIATE", "SAVEPOINT " & savePoint))
        End Sub

        Public Function Begin() As OleDbTransaction
            Return New OleDbTransaction(m_Connection, m_Connection.NextSavePoint())
        End Function

        Public Sub Commit()
            m_Connection.Run(If(m_SavePoint Is Nothing, "COMMIT", "RELEASE " & m_SavePoint))
        End Sub

        Public Sub Rollback()
            If m_SavePoint Is Nothing Then
                m_Connection.Run("ROLLBACK")
            Else
                m_Connection.Run("ROLLBACK TO " & m_SavePoint)
                m_Connection.Run("RELEASE " & m_SavePoint)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Schema rowset names; only Columns is used.
    ''' </summary>
    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
    End Class

End Namespace
