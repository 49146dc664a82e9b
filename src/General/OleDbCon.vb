' Wraps one Jet OLE DB connection to an Access database file, opened as soon as the object is
' built, and runs SQL text through it. Every query and update method attaches whichever
' transaction is active, the nested one if set or else the outer one, so BeginTrans must come
' before Begin, and sub-transactions must be committed or rolled back before CommitTrans or
' RollbackTrans. Parameter values fill ? placeholders by position, while Val2SqlStr turns values
' into SQL literals for text built by the caller. Failures are logged with the SQL and stack
' trace, then rethrown.
Imports System.Data.Common

Namespace General

Public Class OleDbCon


    ''' <summary>
    ''' The single connection for this instance. Each command created here runs on it, and the
    ''' DbConnection property exposes it for outside use.
    ''' </summary>
    Private m_DbCon As New OleDb.OleDbConnection

    ''' <summary>
    ''' Outer transaction from BeginTrans. When both fields are Nothing, commands run with no
    ''' transaction.
    ''' </summary>
    Private m_Transaction As OleDb.OleDbTransaction = Nothing
    ''' <summary>
    ''' Nested transaction from Begin. While set, it takes precedence over m_Transaction for every
    ''' command built here.
    ''' </summary>
    Private m_subTransaction As OleDb.OleDbTransaction = Nothing

    ''' <summary>
    ''' Shared by all instances, so ExecuteSql calls are serialized across every OleDbCon. The
    ''' select methods and DDL do not take this lock.
    ''' </summary>
    Private Shared alter_lock As New Object

    ''' <summary>
    ''' MsAcces資料庫連結Class
    ''' </summary>
    Public Sub New(ByVal dataSource As String, ByVal password As String, ByVal retryInterval As Integer, ByVal retryTimes As Integer)

        ' The connection string is built from the file path and password and opened immediately,
        ' so any open failure surfaces as an exception from New.
        Dim conStr As String

        '-- 設定連線字串
        conStr = "Provider=Microsoft.Jet.OLEDB.4.0"
        conStr &= ";Data Source=" & dataSource
        conStr &= ";Jet OLEDB:Database Password=" & password
        conStr = conStr & ";Jet OLEDB:Database Locking Mode=1"

        Connect(conStr)

    End Sub

    Public ReadOnly Property DbConnection() As System.Data.Common.DbConnection
        Get
            Return m_DbCon
        End Get
    End Property

    Public Sub Connect(ByVal ConStr As String)

        ' An open connection is left as it is, so a second Connect call with a different string
        ' has no effect until Disconnect closes the first.
        If m_DbCon.State <> ConnectionState.Closed Then Return

        m_DbCon.ConnectionString = ConStr
        '-- 建立資料庫連結
        m_DbCon.Open()

    End Sub

    Public Sub Disconnect()

        m_DbCon.Close()

    End Sub
    ''' <summary>
    ''' Fills the caller's table and returns the adapter. The command builder created below stays
    ''' attached to it, so a later adapter.Update on that table can generate insert, update and
    ''' delete commands from the select text.
    ''' </summary>
    Public Function SelectSqlToDataTable(ByVal sqlStr As String, ByRef datTable As DataTable) As OleDb.OleDbDataAdapter

        Try

            Dim DbAdp As New System.Data.OleDb.OleDbDataAdapter
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, sqlStr)
            DbAdp.SelectCommand = New OleDb.OleDbCommand(sqlStr, m_DbCon)
            If m_subTransaction Is Nothing Then
                DbAdp.SelectCommand.Transaction = m_Transaction
            Else
                DbAdp.SelectCommand.Transaction = m_subTransaction
            End If
            ' Kept only for its side effect of registering with DbAdp; the variable itself is not
            ' used again.
            Dim cb As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(DbAdp)
            DbAdp.Fill(datTable)
            Return DbAdp
        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, sqlStr)
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader that the caller owns and must close. The SQL is logged at DEBUG
    ''' before the command runs.
    ''' </summary>
    Public Function SelectSql(ByVal sqlStr As String, ByVal ParamArray values() As Object) As OleDb.OleDbDataReader

        Try

            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, sqlStr)
            Dim OleDbCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sqlStr, m_DbCon)
            AddParameters(OleDbCmd, values)
            If m_subTransaction Is Nothing Then
                OleDbCmd.Transaction = m_Transaction
            Else
                OleDbCmd.Transaction = m_subTransaction
            End If

            Return OleDbCmd.ExecuteReader

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, sqlStr)
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows.
    ''' </summary>
    Public Function SelectSqlScalar(ByVal sqlStr As String, ByVal ParamArray values() As Object) As Object

        Try

            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, sqlStr)
            Dim OleDbCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sqlStr, m_DbCon)
            AddParameters(OleDbCmd, values)
            If m_subTransaction Is Nothing Then
                OleDbCmd.Transaction = m_Transaction
            Else
                OleDbCmd.Transaction = m_subTransaction
            End If

            Return OleDbCmd.ExecuteScalar

        Catch ex As Exception

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, sqlStr)
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Throw ex

        End Try

    End Function

    Public Function ExecuteSql(ByVal sqlStr As String, ByVal ParamArray values() As Object) As Integer

        ' Held for the whole command, including logging and any rethrow, and released even when an
        ' exception propagates.
        SyncLock alter_lock
            Try
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, sqlStr)
                Dim OleDbCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sqlStr, m_DbCon)
                AddParameters(OleDbCmd, values)
                If m_subTransaction Is Nothing Then
                    OleDbCmd.Transaction = m_Transaction
                Else
                    OleDbCmd.Transaction = m_subTransaction
                End If
                Return OleDbCmd.ExecuteNonQuery

            Catch ex As Exception

                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, sqlStr)
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

                Throw ex

            End Try
        End SyncLock
    End Function


    ''' <summary>
    ''' Gives the values, in order, to the statement's ? placeholders, as their literals in the
    ''' text gave them: dates cut to whole seconds, and a Single as the Double of its text (0.1,
    ''' not the 0.100000001490116 a widened Single stores).
    ''' </summary>
    Private Sub AddParameters(ByVal OleDbCmd As OleDb.OleDbCommand, ByVal values() As Object)
        For Each value As Object In values
            ' Removes the sub-second ticks. For example, 12:30:45.678 has 6,780,000 ticks past the
            ' second; subtracting them leaves 12:30:45.
            If TypeOf value Is Date Then value = CDate(value).AddTicks(-(CDate(value).Ticks Mod TimeSpan.TicksPerSecond))
            If TypeOf value Is Single Then value = CDbl(CStr(value))
            OleDbCmd.Parameters.AddWithValue("?", value)
        Next
    End Sub

    Public Sub BeginTrans()
        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Begin Transaction")
        ' Uses ReadCommitted isolation. The handle is kept so that later commands and Begin can
        ' use it.
        m_Transaction = m_DbCon.BeginTransaction(IsolationLevel.ReadCommitted)
    End Sub

    Public Sub Begin()
        Try
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Begin")
            ' Without an outer transaction, no nested one is started, and commands keep running
            ' without a transaction.
            If m_Transaction Is Nothing Then
                Exit Sub
            End If
            m_subTransaction = m_Transaction.Begin()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Throw ex
        End Try

    End Sub
    Public Sub CommitSubTrans()
        Try
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Commit Sub Transaction")
            ' Clearing the field afterward sends later commands back to the outer transaction.
            m_subTransaction.Commit()
            m_subTransaction = Nothing
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Throw ex
        End Try

    End Sub

    Public Sub RollbackSubTrans()

        Try
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Rollback Sub Transaction")
            m_subTransaction.Rollback()
            m_subTransaction = Nothing
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Throw ex
        End Try

    End Sub


    Public Sub CommitTrans()
        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Commit Transaction")
        ' Both fields are cleared, because the nested transaction belongs to the outer one and
        ' cannot be used once the outer one ends.
        m_Transaction.Commit()
        m_Transaction = Nothing
        m_subTransaction = Nothing
    End Sub

    Public Sub RollbackTrans()
        g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Rollback Transaction")
        m_Transaction.Rollback()
        m_Transaction = Nothing
        m_subTransaction = Nothing
    End Sub


    ''' <summary>
    ''' Produces a literal for SQL text that the caller concatenates. For example, DBNull gives
    ''' NULL, and the string O'Neil gives 'O''Neil'. Dates are written between # signs as yyyy-MM-dd
    ''' HH:mm:ss, with the "s" format's T replaced by a space.
    ''' </summary>
    Public Function Val2SqlStr(ByVal dbValue As Object) As String

        Dim objType As String = dbValue.GetType.FullName

        If dbValue Is DBNull.Value Then

            Val2SqlStr = "NULL"

        Else
            Select Case objType

                Case "System.String"

                    Val2SqlStr = "'" & EscapeQuote(dbValue) & "'"

                Case "System.DateTime"

                    ' The default Date value, 0001-01-01 00:00:00, is written as NULL rather than
                    ' as a date literal.
                    If dbValue = New Date Then
                        Val2SqlStr = "NULL"
                    Else
                        Val2SqlStr = "#" & Format(dbValue, "s").Replace("T", " ") & "#"
                    End If

                Case "System.Int16", "System.Int32", "System.Int64"

                    ' Relies on implicit conversion, so 42 becomes the unquoted text 42.
                    Val2SqlStr = dbValue

                Case "System.Single"

                    Val2SqlStr = "'" & EscapeQuote(dbValue) & "'"

                Case Else

                    Debug.Print(objType)
                    Val2SqlStr = dbValue

            End Select
        End If

    End Function

    Private Function EscapeQuote(ByRef value As String) As String

        EscapeQuote = value.Replace("'", "''")

    End Function


    ''' <summary>
    ''' Runs schema statements directly. No transaction is attached, no lock is taken, and nothing
    ''' is logged.
    ''' </summary>
    Public Function DDL(ByVal defStr As String) As Integer

        Dim DbCmd As New OleDb.OleDbCommand(defStr, m_DbCon)

        Return DbCmd.ExecuteNonQuery


    End Function

    ''' <summary>
    ''' Returns 1 if the table has the column, -1 if the table exists but the column was not found,
    ''' and 0 if no table of that name exists. Names are compared without regard to case.
    ''' </summary>
    Public Function chkTable(ByVal column As String, ByVal table As String) As Integer

        chkTable = 0

        Dim schemaTable As DataTable

        schemaTable = m_DbCon.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Nothing, Nothing})

        For Each schemaRow As DataRow In schemaTable.Rows()
            ' In the OLE DB Columns schema rowset, index 2 holds TABLE_NAME and index 3 holds
            ' COLUMN_NAME. A later row of the same table can raise the result from -1 to 1, which
            ' ends the scan.
            If UCase(schemaRow(2)) = UCase(table) Then
                chkTable = -1
                If UCase(schemaRow(3)) = UCase(column) Then
                    chkTable = 1
                    Exit For
                End If
            End If
        Next

        Return chkTable

    End Function

End Class
End Namespace
