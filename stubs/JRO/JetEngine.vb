' Stand-in for JRO.JetEngine (Microsoft Jet and Replication Objects, a COM class), which Mono lacks.
' Mono's CreateObject("JRO.JetEngine") finds this class by its ProgId in the program's assemblies.
' It compacts the SQLite files of the Jet provider's stand-in (stubs/OleDb).
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Namespace Global.JRO

    ''' <summary>
    ''' Compacts a database into a new file.
    ''' </summary>
    <ProgId("JRO.JetEngine")>
    Public Class JetEngine

        ''' <summary>
        ''' Writes a compacted copy of the source connection's database to the destination
        ''' connection's Data Source, which must not exist yet. Both are Jet connection strings.
        ''' </summary>
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Dim destination As New SqliteConnectionStringBuilder(Global.System.Data.OleDb.OleDbConnection.SqliteConnectionString(Destconnection))
            Using source As New SqliteConnection(Global.System.Data.OleDb.OleDbConnection.SqliteConnectionString(SourceConnection))
                source.Open()
                Using cmd As New SqliteCommand("VACUUM INTO @destination", source)
                    cmd.Parameters.Add(New SqliteParameter("@destination", destination.DataSource))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

End Namespace
