Imports DockingE2.General

''' <summary>
''' The start: Sub Main on a run folder with only the shipped files (SDMSys.mdb, bmp\).
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Main_OnEmptyRunFolder_PreparesDatabasesAndOpensMainWindowWithItsList()
        Dim dir As String = Application.StartupPath
        ' Deleting these files leaves the folder as on a first start. File.Delete does nothing for
        ' a file that is absent, so the loop also works on a folder that is already clean.
        For Each f As String In {"SDM-E2.ini", "CylinderList.ini", "SDMLog.mdb", "SDMLog.mdb-wal", "SDMLog.mdb-shm"}
            IO.File.Delete(IO.Path.Combine(dir, f))
        Next
        ' Stays -1 if the callback never sees the visible main window, and the check that columns
        ' is above 0 then fails.
        Dim columns As Integer = -1
        ' Main replaces the program's globals; the other tests keep theirs.
        If g_AppLog Is Nothing Then g_AppLog = New AppLog
        ' These are saved before Main runs, so that Finally can restore each one even if Main
        ' throws.
        Dim oldLog As AppLog = g_AppLog, oldSetting As Setting = g_Setting
        Dim oldMain As frmMain = g_MainForm, oldCradles As Cradles = g_Cradles

        Using guard As New ModalGuard
            ' The main window is shown modally: note its list, then close it as Exit does.
            guard.OnModal = Function(f As Form)
                                ' Only the visible main window is handled: its column count is
                                ' recorded, Exit is pressed, and True is returned. Any other modal
                                ' form gets False.
                                If TypeOf f Is frmMain AndAlso f.Visible Then
                                    columns = CType(f, frmMain).lvwDevice.Columns.Count
                                    CType(f, frmMain).btnExit.PerformClick()
                                    Return True
                                End If
                                Return False
                            End Function
            Try
                mdlCalibrationStation.Main()
            Finally
                g_AppLog = oldLog : g_Setting = oldSetting : g_MainForm = oldMain : g_Cradles = oldCradles
            End Try
            ' The only box on a first start says that a new log database was made.
            Assert.Equal(1, guard.Closed.Count)
            ' The box's text must contain the message looked up under "Message010".
            Assert.Contains(New AppMessage().GetMessage("Message010"), guard.Closed(0))
        End Using

        Assert.True(columns > 0)
        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "SDM-E2.ini")))
        ' g_SysDataLocation is read after Main has run. Each chkTable call passes a column and a
        ' table name and expects 1.
        Dim sys As New OleDbCon(g_SysDataLocation, "", 1000, 10)
        Assert.Equal(1, sys.chkTable("CRADLE_SNO", "M_CRADLE"))
        Assert.Equal(1, sys.chkTable("EXTENT", "T_CYLINDER"))
        sys.Disconnect()
        Dim log As New OleDbCon(IO.Path.Combine(dir, "SDMLog.mdb"), "", 1000, 10)
        Assert.Equal(1, log.chkTable("SERIALNO", "IDS"))
        Assert.Equal(1, log.chkTable("SERIALNO", "LOG_HEAD"))
        Assert.Equal(1, log.chkTable("SAM_CLOSE", "T_LOG_HEAD"))
        log.Disconnect()
        ' New device log IDs follow those stored: none yet.
        Assert.Equal(1, g_deviceID)
    End Sub

    <Fact>
    Public Sub UpdateScript_RunsItsSectionOnce_WithoutItsComments()
        LogTestEnv.NewLogDb()
        LogTestEnv.Exec("CREATE TABLE UPD_TEST (N INTEGER)")
        Dim upd As String = IO.Path.Combine(Application.StartupPath, UPDATE_FILE_NAME)
        IO.File.WriteAllLines(upd, {"[CONF1]", "/* one line */ INSERT INTO UPD_TEST (N) VALUES (1);",
            "INSERT INTO UPD_TEST (N) VALUES (4); /* two", "INSERT INTO UPD_TEST (N) VALUES (2); /* not nested",
            "lines */ INSERT INTO UPD_TEST (N) VALUES (3);"})
        Try
            ' Two starts: the second finds the section's marker table.
            For i As Integer = 1 To 2
                ' updateMaster is private and Shared, so it is reached through reflection. Invoke
                ' gets Nothing as the instance and Nothing as the arguments.
                GetType(mdlCalibrationStation).GetMethod("updateMaster", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, Nothing)
            Next
        Finally
            ' The script is deleted in Finally so that no later start in another test runs it
            ' again.
            IO.File.Delete(upd)
        End Try
        ' A count of 3 after two runs shows that the second run skipped the section.
        Assert.Equal(3, LogTestEnv.Count("SELECT COUNT(*) FROM UPD_TEST"))
        Assert.Equal(8, LogTestEnv.Count("SELECT SUM(N) FROM UPD_TEST"))
    End Sub

    <Fact>
    Public Sub UpdateScript_StatementOverLines_EndingInAShortLine_Runs()
        LogTestEnv.NewLogDb()
        LogTestEnv.Exec("CREATE TABLE UPD_TEST (N INTEGER)")
        Dim upd As String = IO.Path.Combine(Application.StartupPath, UPDATE_FILE_NAME)
        ' The first insert runs over three lines and ends in the short line ");". A count of 2
        ' with a sum of 3 shows that both inserts ran.
        IO.File.WriteAllLines(upd, {"[CONF2]", "INSERT INTO UPD_TEST (N)", "VALUES (1", ");",
            "INSERT INTO UPD_TEST (N) VALUES (2);"})
        Try
            GetType(mdlCalibrationStation).GetMethod("updateMaster", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, Nothing)
        Finally
            IO.File.Delete(upd)
        End Try
        Assert.Equal(2, LogTestEnv.Count("SELECT COUNT(*) FROM UPD_TEST"))
        Assert.Equal(3, LogTestEnv.Count("SELECT SUM(N) FROM UPD_TEST"))
    End Sub

End Class
