Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Keeps one cLatestHist row per serial number, user and station. The old row is deleted first,
    ''' then a new one is inserted. Text values go through ChkNullsQuotes before they are joined
    ''' into the SQL.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim strSql As String

        strSql = "Delete From cLatestHist Where "
        strSql += " SerialNo='" & g_ClsOther.ChkNullsQuotes(SerialNo, SQLNull.chkString20) & "'"
        strSql += " And UserID='" & g_ClsOther.ChkNullsQuotes(User, SQLNull.chkString16) & "'"
        strSql += " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, SQLNull.chkString16) & "'"
        logOleDB.ExecuteSql(strSql)

        strSql = "SELECT MAX(SEQNO)+1"
        strSql += " FROM cLatestHist"
        ' MAX over an empty table is NULL, so MAX+1 comes back as DBNull and the first row gets 1.
        ' Otherwise a stored maximum of 41 gives 42. If the row deleted above held the maximum,
        ' its number is reused.
        Dim SeqNo As Object = logOleDB.SelectSqlScalar(strSql)
        Dim nextSeqNo As Long
        If SeqNo Is DBNull.Value Then
            nextSeqNo = 1
        Else
            nextSeqNo = CLng(SeqNo)
        End If

        ' Each gas block has 15 columns, and the loop below adds 15 values per sensor. The
        ' statement therefore matches its column list only when SensorCmdCount is 4.
        strSql = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        strSql += "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        strSql += "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        strSql += "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After,"
        strSql += "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        strSql += "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3AutoCal,Gas3CalDate,Gas3Before,Gas3After,"
        strSql += "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        strSql += "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4AutoCal,Gas4CalDate,Gas4Before,Gas4After,"
        strSql += "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"
        strSql += ") Values ("

        strSql += nextSeqNo & ",'" & g_ClsOther.ChkNullsQuotes(User, SQLNull.chkString16) & "','" & g_ClsOther.ChkNullsQuotes(SerialNo, SQLNull.chkString20) & "','" & g_ClsOther.ChkNullsQuotes(Station, SQLNull.chkString16) & "',"
        ' Dates are written as #-delimited literals using LocaleDateFormat, and the calibration
        ' limit is written unquoted.
        strSql += "#" & Format(Now, LocaleDateFormat) & "#," & CalibrationPeriodCheckMethod.Read & ","
        Dim I As Integer

        For I = 0 To SensorCmdCount - 1
            strSql += logOleDB.Val2SqlStr(Name.Read.Data(I)) & ","
            strSql += logOleDB.Val2SqlStr(FullScale.Read.Data(I)) & ","
            strSql += logOleDB.Val2SqlStr(Digit.Read.Data(I)) & ","
            strSql += logOleDB.Val2SqlStr(Point.Read.Point(I)) & ","
            strSql += logOleDB.Val2SqlStr(Unit.Read.Data(I)) & ","
            ' Only the first sensor stores its ratio, and every other sensor stores -101.
            If I = 0 Then
                strSql += logOleDB.Val2SqlStr(Ratio.Read.Data(I)) & ","
            Else
                strSql += logOleDB.Val2SqlStr(-101) & ","
            End If

            ' A sensor counts as enabled when ch2port maps its index to a port, that is, when the
            ' result is anything but -1.
            strSql += IIf(ch2port(CShort(I)) <> -1, "True", "False") & ","

            strSql += logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(I)) & ","
            strSql += "#" & Format(LastCalibration.Read.CalDate(I), LocaleDateFormat) & "#,"
            strSql += logOleDB.Val2SqlStr(LastCalibration.Read.Before(I)) & ","
            strSql += logOleDB.Val2SqlStr(LastCalibration.Read.After(I)) & ","
            ' The four IRHi columns get -101, and the last one is quoted so it is written as text.
            strSql += CStr(-101) & "," & CStr(-101) & "," & CStr(-101) & ",'" & CStr(-101) & "'"
            ' The last sensor closes the value list with ");" instead of a comma. With 4 sensors
            ' that happens at I = 3.
            strSql += IIf(I = SensorCmdCount - 1, ");", ",")
        Next

        logOleDB.ExecuteSql(strSql)
    End Sub

    ''' <summary>
    ''' Copies each sensor's last calibration date, before value and after value into the numbered
    ''' CAL_ columns of the PORT row with this ID. Any exception is only logged, so the caller never
    ''' learns that the update failed.
    ''' </summary>
    Public Overrides Sub UpdatePortCal(ByVal logOleDB As DockingE2.General.OleDbCon)
        Try
            Dim strSql As String

            strSql = "UPDATE PORT SET "
            For i As Integer = 1 To m_SensorCmdCount
                strSql = strSql & "  CAL_DATE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1))
                strSql = strSql & ", CAL_BEFORE" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1))
                strSql = strSql & ", CAL_AFTER" & i & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1))
                ' No comma follows the last sensor's group, so the SET list ends cleanly before
                ' WHERE. With 2 sensors it runs CAL_DATE1, CAL_BEFORE1, CAL_AFTER1, CAL_DATE2,
                ' CAL_BEFORE2, CAL_AFTER2.
                strSql = strSql & IIf(i = m_SensorCmdCount, "", ",")
            Next
            strSql = strSql + " WHERE ID = " & logOleDB.Val2SqlStr(ID)
            logOleDB.ExecuteSql(strSql)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Has the same shape as UpdatePortCal but reads LastBump. Before is stored as BUMP_RESULT and
    ''' After as BUMP_CONCENTRATION.
    ''' </summary>
    Public Overrides Sub UpdatePortBump(ByVal logOleDB As DockingE2.General.OleDbCon)
        Try
            Dim strSql As String
            strSql = "UPDATE PORT SET "
            For i As Integer = 1 To m_SensorCmdCount
                strSql = strSql & "  BUMP_DATE" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1))
                strSql = strSql & ", BUMP_RESULT" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1))
                strSql = strSql & ", BUMP_CONCENTRATION" & i & " = " & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1))
                strSql = strSql & IIf(i = m_SensorCmdCount, "", ",")
            Next

            strSql = strSql + " WHERE ID = " & logOleDB.Val2SqlStr(ID)
            logOleDB.ExecuteSql(strSql)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
End Class
