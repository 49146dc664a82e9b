' Writes this device's last calibration and last bump-test readings into its row of the PORT
' table, building one UPDATE statement per call from per-sensor arrays and running it on the given
' connection. Array slot i-1 feeds the columns suffixed i, and errors are logged, not rethrown.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

    Public Overrides Sub UpdatePortCal(ByVal logOleDB As OleDbCon)
        Try
            Dim strListField As String, i As Integer
            strListField = "UPDATE PORT SET "
            ' For two sensors this yields CAL_DATE1, CAL_BEFORE1, CAL_AFTER1, CAL_DATE2,
            ' CAL_BEFORE2, CAL_AFTER2, with no comma after the last.
            For i = 1 To m_SensorCmdCount
                strListField = strListField & "  CAL_DATE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & _
                ", CAL_BEFORE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & _
                ", CAL_AFTER" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & _
                IIf(i = m_SensorCmdCount, "", ",")
            Next

            strListField = strListField & " WHERE ID = " & logOleDB.Val2SqlStr(ID)
            logOleDB.ExecuteSql(strListField)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Public Overrides Sub UpdatePortBump(ByVal logOleDB As OleDbCon)
        Dim strComma As String = "", strListField As String, i As Integer
        Try
            strListField = "UPDATE PORT SET "
            For i = 1 To m_SensorCmdCount
                ' A sensor whose bump date renders as NULL is skipped, so its bump columns keep
                ' their stored values.
                If logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) <> "NULL" Then
                    strListField = strListField & strComma
                    strListField = strListField & "  BUMP_DATE" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & _
                    ", BUMP_RESULT" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & _
                    ", BUMP_CONCENTRATION" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1))
                    ' The separator is set only after a sensor is written, so it never comes
                    ' first.
                    strComma = ","
                End If
            Next

            ' With no sensor written, no statement is run.
            If strComma <> "" Then
                strListField = strListField & " WHERE ID = " & logOleDB.Val2SqlStr(ID)
                logOleDB.ExecuteSql(strListField)
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
End Class
