' Records one snapshot reading from the instrument in the log database as a header row in Log_Head
' and a detail row in SnapShot, linked by the header's sequence number. InsertSnapShot first asks
' CheckDuplicate for an existing snapshot header, and writes both rows only when that call returns
' a negative number, so a repeated snapshot adds nothing. Both statements are built as literal SQL
' text from the shared GasBase, GasLists and GasDatasSnap state, with single quotes doubled and
' dates wrapped in # delimiters. The header insert must run first because the detail row stores
' HeadSeqNo in RelNo.
Option Strict Off
Option Explicit On 
Imports System.Management
Partial Public Class GX2012
    Inherits BaseDevice

#Region "Insert data "

    ''' <summary>
    ''' Reads everything it writes from class members (GasBase, GasLists, GasDatasSnap,
    ''' SensorCount), so these must be filled before the call; logOleDB must be an open connection.
    ''' </summary>
    Private Sub InsertSnapShot(ByVal logOleDB As DockingE2.General.OleDbCon)

        Dim i As Integer, x As Integer
        Dim SnapSeqNo As Long
        ' A negative result means no matching snapshot header exists yet; any other value skips
        ' the whole insert.
        Dim HeadSeqNo As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadSnapShot)

        If HeadSeqNo < 0 Then

            ' New keys are MAX+1; on an empty table MAX is NULL and so is NULL+1, which comes back
            ' as DBNull and starts numbering at 1 (e.g. highest SeqNo 41 gives 42).
            Dim sSQL As String = "SELECT MAX(SEQNO)+1" : sSQL &= " FROM Log_Head"
            Dim SeqNo As Object = logOleDB.SelectSqlScalar(sSQL)

            If SeqNo Is DBNull.Value Then : HeadSeqNo = 1
            Else : HeadSeqNo = SeqNo
            End If

            ' The column list is fixed at five gas groups of 20 columns each, and the loop below
            ' appends one group of values per sensor, so values line up with columns when
            ' SensorCount is 5.
            sSQL = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
            sSQL &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSQL &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSQL &= "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sSQL &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSQL &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sSQL &= "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sSQL &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sSQL &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sSQL &= "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sSQL &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sSQL &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sSQL &= "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            sSQL &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sSQL &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sSQL &= "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            sSQL &= ") Values ("
            sSQL &= HeadSeqNo & ","
            ' An empty name is stored as a single space rather than an empty string.
            sSQL &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"

            ' Dates are formatted with LocaleDateFormat and wrapped in #...#, the Jet/Access SQL
            ' date literal syntax.
            sSQL &= "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"
            sSQL &= "#" & Format$(GasBase.Last, LocaleDateFormat) & "#,"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"
            ' Types takes the same snapshot header type that CheckDuplicate searched for.
            sSQL &= CStr(HeaderTypeEnums.enumHeadSnapShot) & ","
            ' The Model text depends on whether m_Customize reads 1.
            If m_Customize.Read = 1 Then sSQL &= "'Gas Tracer'," Else sSQL &= "'GX-2012',"
            sSQL &= RomNumber.Read & ","
            sSQL &= GasBase.Interval & ","
            sSQL &= GasBase.Sampling & ","
            sSQL &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
            sSQL &= GasBase.Dcount & ","
            sSQL &= GasBase.LunchBreak & ","
            sSQL &= GasBase.LEL_lo & ","
            sSQL &= GasBase.LEL_hi & ","
            sSQL &= GasBase.ppm_lo & ","
            sSQL &= GasBase.ppm_hi & ","
            sSQL &= GasBase.vol_lo & ","
            sSQL &= GasBase.vol_hi & ","

            ' Each pass emits 20 values in the column order Name, Full, Desit, Enable, Point,
            ' Unit, Max, Avr, Min, MaxDate, MinDate, Warning, Alarm, Stel, Twa, Ratio and the four
            ' IR_Hi fields; the last pass closes the statement with ");".
            For i = 0 To SensorCount - 1
                sSQL &= "'" & IIf(Len(GasLists(i).Names) > 0, Replace(GasLists(i).Names, "'", "''"), " ") & "','" & EscapeQuotes(GasLists(i).FullScale) & "','"
                ' Enabled goes in as an unquoted True/False literal, while numeric-looking
                ' readings are quoted as text.
                sSQL &= EscapeQuotes(GasLists(i).Digit) & "'," & IIf(GasLists(i).Enabled, "True", "False") & ","
                sSQL &= GasLists(i).Points & ",'" & IIf(Len(GasLists(i).Units) > 0, Replace(GasLists(i).Units, "'", "''"), " ") & "',"
                sSQL &= "'" & EscapeQuotes(GasLists(i).Max) & "','" & EscapeQuotes(GasLists(i).Avr) & "','" & EscapeQuotes(GasLists(i).Min) & "',"
                sSQL &= "#" & Format$(GasLists(i).MaxDate, LocaleDateFormat) & "#,#"
                sSQL &= Format$(GasLists(i).MinDate, LocaleDateFormat) & "#,'"
                sSQL &= EscapeQuotes(GasLists(i).Warning) & "','" & EscapeQuotes(GasLists(i).Alarm) & "','" & EscapeQuotes(GasLists(i).Stel) & "','"
                sSQL &= EscapeQuotes(GasLists(i).Twa) & "'," & GasLists(i).Ratio & ","
                sSQL &= GasLists(i).IR_Hi_FullScale & "," & GasLists(i).IR_Hi_Chg & "," & GasLists(i).IR_Hi_Point & ",'" & Replace(GasLists(i).IR_Hi_Unit, "'", "''") & "'"
                sSQL &= IIf(i = SensorCount - 1, ");", ",")
            Next

            logOleDB.ExecuteSql(sSQL)

            ' SnapShot keeps its own MAX+1 counter, independent of Log_Head.
            sSQL = "SELECT MAX(SEQNO)+1"
            sSQL &= " FROM SnapShot"

            SeqNo = logOleDB.SelectSqlScalar(sSQL)
            If SeqNo Is DBNull.Value Then
                SnapSeqNo = 1
            Else
                SnapSeqNo = SeqNo
            End If

            sSQL = "Insert Into SnapShot (SeqNo,"
            sSQL &= "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates ,"
            sSQL &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1val,Gas1sts,"
            sSQL &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2val,Gas2sts,"
            sSQL &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3val,Gas3sts,"
            sSQL &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts,"
            sSQL &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Enable,Gas5val,Gas5sts) values ("
            ' RelNo carries HeadSeqNo, tying this row to the header just inserted.
            sSQL &= SnapSeqNo & "," & HeadSeqNo & ","
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sSQL &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"
            ' WriteDates stamps the time of writing; Dates keeps the device's own timestamp from
            ' GasBase.
            sSQL &= "#" & Format$(Now(), LocaleDateFormat) & "#,"
            sSQL &= "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"

            ' Each sensor contributes eight values matching its Gas group: name, full scale,
            ' digit, points, unit, enabled, the snapshot value as text and the numeric event
            ' status.
            For x = 0 To SensorCount - 1
                sSQL &= "'" & IIf(Len(GasLists(x).Names) > 0, Replace(GasLists(x).Names, "'", "''"), " ") & "',"
                sSQL &= "'" & EscapeQuotes(GasLists(x).FullScale) & "',"
                sSQL &= "'" & EscapeQuotes(GasLists(x).Digit) & "',"
                sSQL &= GasLists(x).Points & ",'"
                sSQL &= IIf(Len(GasLists(x).Units) > 0, Replace(GasLists(x).Units, "'", "''"), " ") & "',"
                sSQL &= IIf(GasLists(x).Enabled, "True", "False") & ","
                sSQL &= "'" & EscapeQuotes(GasDatasSnap(x).Values) & "',"
                sSQL &= GasDatasSnap(x).Events & IIf(x = SensorCount - 1, ");", ",")
            Next

            logOleDB.ExecuteSql(sSQL)

        End If

    End Sub

    ''' <summary>
    ''' Converts any value with CStr, then doubles every single quote so it can sit inside a '...'
    ''' SQL literal, e.g. 5'0 becomes 5''0.
    ''' </summary>
    Private Shared Function EscapeQuotes(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function

#End Region

End Class
