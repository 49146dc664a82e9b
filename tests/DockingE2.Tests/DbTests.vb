Imports DockingE2.General

''' <summary>
''' Tests of the database as the program uses it: General.OleDbCon over the Jet provider (on Mono its
''' SQLite stand-in), the databases that ship with the program, and compaction.
''' </summary>
Public Class DbTests
    Implements IDisposable

    Private ReadOnly m_Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "db_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        IO.Directory.CreateDirectory(m_Dir)
        If g_AppLog Is Nothing Then g_AppLog = New AppLog
        If g_ClsOther Is Nothing Then g_ClsOther = New Other
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(m_Dir, True)
    End Sub

    ''' <summary>A new log database made from the embedded template, as Main makes it.</summary>
    Private Function NewLogDb() As String
        Dim path As String = IO.Path.Combine(m_Dir, "SDMLog.mdb")
        g_ClsOther.Resorce2File("DockingE2.SDMLogOrg.mdb", path)
        Return path
    End Function

    Private Function Open(ByVal path As String) As OleDbCon
        Return New OleDbCon(path, "<MDB_PASSWORD>", 1000, 10)
    End Function

    Private Function Count(ByVal con As OleDbCon, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Return CInt(con.SelectSqlScalar(sql, values))
    End Function

    <Fact>
    Public Sub SystemDb_ShipsBesideExeWithRightsAndCylinders()
        Dim exeDir As String = IO.Path.GetDirectoryName(New Uri(GetType(OleDbCon).Assembly.CodeBase).LocalPath)
        Dim path As String = IO.Path.Combine(m_Dir, "SDMSys.mdb")
        IO.File.Copy(IO.Path.Combine(exeDir, "SDMSys.mdb"), path)
        ' Main passes a Windows path; the stand-in opens the same file.
        Dim con As OleDbCon = Open(path.Replace("/", "\"))
        Try
            ' Setting reads and updates these rows; none may be NULL.
            For Each right As String In {"Password", "CanDeviceParameterSetting", "CanDeviceSensorSetting", "CanCalibration", "CanBumpTest", "VisiblePowerEvent"}
                Dim admin As Object = con.SelectSqlScalar("SELECT ADMIN FROM M_RIGHTUSE WHERE [OBJECT] = ?", right)
                Assert.IsType(Of String)(admin)
            Next
            Assert.Equal("-1", con.SelectSqlScalar("SELECT MR.ADMIN FROM M_RIGHTUSE AS MR WHERE MR.OBJECT = 'CanCalibration'"))
            ' An UPDATE reports the rows it changed: 0 makes Setting insert the row.
            Assert.Equal(1, con.ExecuteSql("UPDATE M_RIGHTUSE SET ADMIN = ? WHERE OBJECT = 'CanBumpTest'", 0))
            Assert.Equal(0, con.ExecuteSql("UPDATE M_RIGHTUSE SET ADMIN = '0' WHERE OBJECT = 'NoSuchRight'"))
            Assert.Equal("0", con.SelectSqlScalar("SELECT ADMIN FROM M_RIGHTUSE WHERE OBJECT = 'CanBumpTest'"))

            ' Main's check: T_CYLINDER ships complete.
            Assert.Equal(1, con.chkTable("EXTENT", "T_CYLINDER"))
            ' Main drops T_CYLINDER before re-creating it; a missing table must not stop the start.
            con.DDL("DROP TABLE T_CYLINDER;")
            con.DDL("DROP TABLE T_CYLINDER;")
            Assert.Equal(0, con.chkTable("EXTENT", "T_CYLINDER"))
        Finally
            con.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub NewLogDb_TemplateThenProgramCreatesAndAltersTables()
        Dim path As String = NewLogDb()
        Dim con As OleDbCon = Open(path)
        ' The template holds only T_LOG_HEAD, which the downloads update.
        Assert.Equal(1, con.chkTable("SAM_CLOSE", "T_LOG_HEAD"))
        Assert.Equal(-1, con.chkTable("NO_SUCH_COLUMN", "T_LOG_HEAD"))
        Assert.Equal(0, con.chkTable("ID", "IDS"))
        con.Disconnect()

        CreateConfigDb(path)
        CreateLoggerDb(path)
        AlterLoggerDb(path)
        ' Every start runs it again on an existing file.
        AlterLoggerDb(path)

        con = Open(path)
        Try
            For Each check As String() In {({"ID", "IDS"}), ({"CHANNEL_MAP7", "PORT"}), ({"HC_NO", "TABLE_DATA2012"}),
                                          ({"SENSOR_START", "SETUP2012"}), ({"COMMONDATA", "INTERVAL_EVENT"}),
                                          ({"GAS4NAME", "LEAK"}), ({"C_NUMBER", "T_CERTIFICATE"}), ({"SEQNO", "LOG_HEAD"})}
                Assert.Equal(1, con.chkTable(check(0), check(1)))
            Next
            ' ADD PRIMARY KEY (ID) keeps IDs unique; MEMO keeps text as written.
            con.ExecuteSql("INSERT INTO IDS (ID, [NOTE]) VALUES (1, '0012')")
            Assert.ThrowsAny(Of Exception)(Sub() con.ExecuteSql("INSERT INTO IDS (ID) VALUES (1)"))
            Assert.Equal("0012", con.SelectSqlScalar("SELECT [NOTE] FROM IDS WHERE ID = 1"))
            ' Jet gives 32-bit integers for LONG/INTEGER columns, counts and MAX()+1.
            Assert.IsType(Of Integer)(con.SelectSqlScalar("SELECT ID FROM IDS"))
            Assert.IsType(Of Integer)(con.SelectSqlScalar("SELECT COUNT(*) FROM IDS"))
            Assert.Equal(2, con.SelectSqlScalar("SELECT MAX(ID)+1 FROM IDS"))
            Assert.Null(con.SelectSqlScalar("SELECT ID FROM IDS WHERE ID = 99"))
        Finally
            con.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub Transactions_NestedRollbackUndoesOnlyItsOwnRows()
        Dim path As String = NewLogDb()
        Dim con As OleDbCon = Open(path)
        Try
            con.DDL("CREATE TABLE T (ID LONG)")
            ' As a log download runs its readers: each in a nested transaction, a failed one rolled
            ' back, the others kept when the outer transaction commits.
            con.BeginTrans()
            con.ExecuteSql("INSERT INTO T VALUES (1)")
            con.Begin()
            con.ExecuteSql("INSERT INTO T VALUES (2)")
            con.RollbackSubTrans()
            con.Begin()
            con.ExecuteSql("INSERT INTO T VALUES (3)")
            con.CommitSubTrans()
            con.CommitTrans()
            Assert.Equal(4, Count(con, "SELECT SUM(ID) FROM T"))
        Finally
            con.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub Compact_KeepsTheDataThroughJetEngineAndCompactMDB()
        Dim path As String = NewLogDb()
        Dim con As OleDbCon = Open(path)
        con.DDL("CREATE TABLE T (ID LONG, S VARCHAR(50))")
        For i As Integer = 1 To 50
            con.ExecuteSql("INSERT INTO T VALUES (?, 'row')", i)
        Next
        con.ExecuteSql("DELETE FROM T WHERE ID > 5")
        con.Disconnect()

        ' JRO as Other uses it: Jet connection strings in, a new compacted file out.
        Dim copy As String = IO.Path.Combine(m_Dir, "copy.mdb")
        Dim jro As Object = CreateObject("JRO.JetEngine")
        jro.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";Jet OLEDB:Database Password=<MDB_PASSWORD>",
                            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & copy & ";Jet OLEDB:Database Password=<MDB_PASSWORD>")
        con = Open(copy)
        Assert.Equal(15, Count(con, "SELECT SUM(ID) FROM T"))
        con.Disconnect()

        ' The program's own call compacts the log database in place.
        g_ClsOther.CompactMDB(path, "")
        con = Open(path)
        Try
            Assert.Equal(15, Count(con, "SELECT SUM(ID) FROM T"))
            Assert.Equal(1, con.chkTable("SAM_CLOSE", "T_LOG_HEAD"))
        Finally
            con.Disconnect()
        End Try
    End Sub

End Class
