' Records a device's latest calibration and bump state in a local database, using SQL text built
' by concatenation and run on the supplied connection. InsertLastCalHist replaces the device's row
' in cLatestHist: it deletes the row matching serial number, user and station, works out the next
' sequence number, and then inserts one row of per-gas settings and calibration results.
' UpdatePortCal and UpdatePortBump each rewrite the numbered per-sensor columns of the PORT row
' whose ID matches this device, taking values from LastCalibration and LastBump respectively. All
' three methods take their values from the device's Read properties at the time of the call.
Partial Public Class GX2012
    Inherits BaseDevice

#Region "Method"

    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim i As Integer
        Dim lngVal As Long
        Dim strSQL As String

        '최종 보정이력리스트 삭제
        strSQL = "Delete From cLatestHist Where "
        ' Deleting first leaves at most one latest row per serial number, user and station,
        ' because the insert below adds a new row with the same three keys.
        strSQL = strSQL & " SerialNo='" & Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "'"
        strSQL = strSQL & " And UserID='" & g_ClsOther.ChkNullsQuotes(User, 16) & "'"
        strSQL = strSQL & " And StationID ='" & g_ClsOther.ChkNullsQuotes(Station, 16) & "'"
        logOleDB.ExecuteSql(strSQL)

        '보정이력 시퀀스 확인
        strSQL = "SELECT MAX(SEQNO)+1"
        strSQL = strSQL & " FROM cLatestHist"
        Dim vntVal As Object = logOleDB.SelectSqlScalar(strSQL)
        ' MAX over an empty table yields NULL, which arrives as DBNull, so numbering starts at 1;
        ' otherwise a current maximum of 7 gives 8. Because the delete has already run, the
        ' removed row's number is handed out again if it held the maximum.
        If vntVal Is DBNull.Value Then
            lngVal = 1
        Else
            lngVal = CLng(vntVal)
        End If

        '최종 보정이력 리스트
        strSQL = "Insert Into cLatestHist (SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit,"
        ' After the six leading columns, the column list names five gas groups of fifteen columns
        ' each. The loop below therefore emits fifteen values per sensor, and the value count
        ' matches the column list only when SensorCmdCount is 5.
        strSQL = strSQL & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1AutoCal,Gas1CalDate,Gas1Before,Gas1After,"
        strSQL = strSQL & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
        strSQL = strSQL & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2AutoCal,Gas2CalDate,Gas2Before,Gas2After,"
        strSQL = strSQL & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
        strSQL = strSQL & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3AutoCal,Gas3CalDate,Gas3Before,Gas3After,"
        strSQL = strSQL & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
        strSQL = strSQL & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4AutoCal,Gas4CalDate,Gas4Before,Gas4After,"
        strSQL = strSQL & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
        strSQL = strSQL & "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Ratio,Gas5Enable,Gas5AutoCal,Gas5CalDate,Gas5Before,Gas5After,"
        strSQL = strSQL & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
        strSQL = strSQL & ") Values ("
        strSQL = strSQL & lngVal & ",'" & g_ClsOther.ChkNullsQuotes(User, 16) & "','" & Replace(g_ClsOther.ChkNulls(SerialNo, 20), "'", "''") & "','" & g_ClsOther.ChkNullsQuotes(Station, 16) & "',"
        ' Date literals are wrapped in # and formatted with LocaleDateFormat. The write time comes
        ' from the local clock at the moment of insert.
        strSQL = strSQL & "#" & Format(Now, LocaleDateFormat) & "#," & CalibrationPeriodCheckMethod.Read & ","
        ' Each pass appends one gas group in column order. The last pass closes the VALUES list
        ' with ");" instead of a trailing comma.
        For i = 0 To SensorCmdCount - 1
            strSQL = strSQL & logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(FullScale.Read.Data(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(Digit.Read.Data(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(Point.Read.Point(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(Unit.Read.Data(i)) & ","
            ' Only the first sensor stores its Ratio reading; every other sensor stores
            ' enumGasEventNONE in that column.
            If i = 0 Then
                strSQL = strSQL & logOleDB.Val2SqlStr(Ratio.Read.Data(i)) & ","
            Else
                strSQL = strSQL & logOleDB.Val2SqlStr(enumGasEventNONE) & ","
            End If
            ' The Enable column is True when ch2port returns anything other than -1 for this
            ' sensor index.
            strSQL = strSQL & (IIf(ch2port(CShort(i)) <> -1, "True", "False")) & ","

            strSQL = strSQL & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i)) & ","
            strSQL = strSQL & "#" & Format(LastCalibration.Read.CalDate(i), LocaleDateFormat) & "#,"
            strSQL = strSQL & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i)) & ","
            strSQL = strSQL & logOleDB.Val2SqlStr(LastCalibration.Read.After(i)) & ","
            ' All four IRHi columns are filled with enumGasEventNONE, and the last of them is
            ' quoted as a string.
            strSQL = strSQL & enumGasEventNONE & "," & enumGasEventNONE & "," & enumGasEventNONE & ",'" & enumGasEventNONE & "'"
            strSQL = strSQL & (IIf(i = SensorCmdCount - 1, ");", ","))
        Next i
        logOleDB.ExecuteSql(strSQL)
    End Sub

    ''' <summary>
    ''' [Update]최종 보정이력
    ''' </summary>
    ''' <param name="logOleDB">Handle to Database</param>
    Public Overrides Sub UpdatePortCal(ByVal logOleDB As DockingE2.General.OleDbCon)

        Try
            Dim strSQL As String = "UPDATE PORT SET "

            ' nIndex starts at 1 to build the column suffixes CAL_DATE1, CAL_DATE2 and so on,
            ' while the calibration arrays are read at nIndex - 1. The comma is skipped after the
            ' last sensor, so with two sensors the SET list ends at CAL_AFTER2.
            For nIndex As Integer = 1 To m_SensorCmdCount
                strSQL = strSQL & "  CAL_DATE" & nIndex & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(nIndex - 1))
                strSQL = strSQL & ", CAL_BEFORE" & nIndex & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.Before(nIndex - 1))
                strSQL = strSQL & ", CAL_AFTER" & nIndex & " = " & logOleDB.Val2SqlStr(LastCalibration.Read.After(nIndex - 1))
                strSQL = strSQL & (IIf(nIndex = m_SensorCmdCount, "", ","))
            Next nIndex

            strSQL = strSQL & " WHERE ID = " & logOleDB.Val2SqlStr(ID)

            logOleDB.ExecuteSql(strSQL)
        Catch ex As Exception
            ' Failures are written to the application log and swallowed, so the caller gets no
            ' error when the update fails.
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' [Update]최종 Bump이력
    ''' </summary>
    ''' <param name="logOleDB">Handle to Database</param>
    Public Overrides Sub UpdatePortBump(ByVal logOleDB As DockingE2.General.OleDbCon)
        Try
            Dim strSQL As String = "UPDATE PORT SET "

            For nIndex As Integer = 1 To m_SensorCmdCount
                ' Bump data reuses the calibration record shape: CalDate fills BUMP_DATE, Before
                ' holds the result and After holds the concentration.
                strSQL = strSQL & "  BUMP_DATE" & nIndex & " = " & logOleDB.Val2SqlStr(LastBump.Read.CalDate(nIndex - 1))
                strSQL = strSQL & ", BUMP_RESULT" & nIndex & " = " & logOleDB.Val2SqlStr(LastBump.Read.Before(nIndex - 1))
                strSQL = strSQL & ", BUMP_CONCENTRATION" & nIndex & " = " & logOleDB.Val2SqlStr(LastBump.Read.After(nIndex - 1))
                strSQL = strSQL & (IIf(nIndex = m_SensorCmdCount, "", ","))
            Next nIndex

            strSQL = strSQL & " WHERE ID = " & logOleDB.Val2SqlStr(ID)

            logOleDB.ExecuteSql(strSQL)
        Catch ex As Exception
            ' As in UpdatePortCal, errors are logged only and not rethrown.
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

#End Region

End Class
