' Writes the device's latest calibration or bump-check readings into its row of the PORT table.
' Each method builds one UPDATE statement with three columns per sensor, numbered 1 to
' m_SensorCmdCount. Every value is passed through Val2SqlStr on the given connection, and the
' statement is filtered on the device ID. Any exception is written to the application log and not
' rethrown.
Imports DockingE2.General
Imports DockingE2.BaseDevice
Imports DockingE2.Instruments.Commands

Partial Public Class Series03
    Inherits BaseDevice

#Region "Function"
    ''' <summary>
    ''' Spec Share Update data of calibration.
    ''' </summary>
    Public Overrides Sub UpdatePortCal(ByVal logOleDB As OleDbCon)
        Try
            Dim strUpdate As String = "UPDATE PORT SET "
            ' Column suffixes are 1-based while the reading arrays are 0-based, so sensor 1 reads
            ' index 0.
            For intCount As Integer = 1 To Me.m_SensorCmdCount
                strUpdate &= "  CAL_DATE" & intCount & " = " & logOleDB.Val2SqlStr(Me.LastCalibration.Read.CalDate(intCount - 1))
                strUpdate &= ", CAL_BEFORE" & intCount & " = " & logOleDB.Val2SqlStr(Me.LastCalibration.Read.Before(intCount - 1))
                strUpdate &= ", CAL_AFTER" & intCount & " = " & logOleDB.Val2SqlStr(Me.LastCalibration.Read.After(intCount - 1))
                ' Only the last sensor group gets no trailing comma; with a count of 2 the list
                ' reads CAL_DATE1, CAL_BEFORE1, CAL_AFTER1, CAL_DATE2, CAL_BEFORE2, CAL_AFTER2.
                strUpdate &= IIf(intCount = Me.m_SensorCmdCount, "", ",")
            Next
            strUpdate &= " WHERE ID = " & logOleDB.Val2SqlStr(Me.ID)
            logOleDB.ExecuteSql(strUpdate)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Spec Share Update data of bump check.
    ''' </summary>
    Public Overrides Sub UpdatePortBump(ByVal logOleDB As OleDbCon)
        Try
            Dim strUpdate As String = "UPDATE PORT SET "
            For intCount As Integer = 1 To Me.m_SensorCmdCount
                strUpdate &= "  BUMP_DATE" & intCount & " = " & logOleDB.Val2SqlStr(Me.LastBump.Read.CalDate(intCount - 1))
                ' Bump data reuses the calibration reading fields: Before feeds BUMP_RESULT and
                ' After feeds BUMP_CONCENTRATION.
                strUpdate &= ", BUMP_RESULT" & intCount & " = " & logOleDB.Val2SqlStr(Me.LastBump.Read.Before(intCount - 1))
                strUpdate &= ", BUMP_CONCENTRATION" & intCount & " = " & logOleDB.Val2SqlStr(Me.LastBump.Read.After(intCount - 1))
                strUpdate &= IIf(intCount = Me.m_SensorCmdCount, "", ",")
            Next
            strUpdate &= " WHERE ID = " & logOleDB.Val2SqlStr(Me.ID)
            logOleDB.ExecuteSql(strUpdate)
        Catch ex As Exception
            ' Failures are only logged, so callers do not receive the exception.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
        End Try

    End Sub
#End Region

End Class
