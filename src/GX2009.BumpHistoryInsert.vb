' Writes a device's stored bump-test history into the OleDb log database as one Log_Head header
' row plus one bump row per test record. InsertBumpHist first looks for an existing bump-test
' header; if none is found, it takes the next header sequence number and inserts a header built
' from GasBase and the per-sensor GasLists settings. Each record in mDates and GasDataHist is then
' inserted into bump under that header number, skipping any record whose date is already stored
' for it. All SQL is built as literal text, and Option Strict Off lets the Object scalar results
' be compared and converted late-bound.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class GX2009
    Inherits BaseDevice

#Region "Varibles..."
    ' Normal control value
    ' Gas List 
    ' Gas history 

#End Region

#Region "Methods..."
    Friend Overrides Sub InsertBumpHist(logOleDB As OleDbCon, cradle As String, calDatePC As Date)
        Dim ii As Integer
        Dim bmNo As Integer
        Dim RelNo As Long
        Dim bumpSeqNo As Long
        Dim sSql As String
        Dim Temp As Object
        Dim SqlCheck As String

        ' A non-negative result is reused as the header number, so repeat runs attach new bump
        ' rows to the same header; a negative result is taken to mean no bump-test header exists
        ' yet.
        RelNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBumpTest)
        If RelNo < 0 Then
            'If R Log_Head Is No
            SqlCheck = "SELECT MAX(SEQNO)+1"
            SqlCheck = SqlCheck & " FROM Log_Head"
            Temp = logOleDB.SelectSqlScalar(SqlCheck)
            ' MAX over an empty Log_Head returns DBNull, so the first header gets 1; otherwise,
            ' for example, a highest SeqNo of 7 yields 8.
            If Temp Is System.DBNull.Value Then
                RelNo = 1
            Else
                RelNo = CLng(Temp)
            End If

            ' Insert Log_Head
            sSql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo," _
                & "Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak," _
                & "LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"

            sSql = sSql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sSql = sSql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sSql = sSql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sSql = sSql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sSql = sSql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"

            sSql = sSql & ") Values ("
            ' RelNo becomes the header's SeqNo here and is later written as RelNo on every bump
            ' row, which is what links the two tables.
            sSql = sSql & RelNo & ","
            sSql = sSql & "'Bump Test',"
            ' Dates are written as #-delimited literals in LocaleDateFormat, so that format must
            ' stay one the database parses as a date.
            sSql = sSql & "#" & Format$(GasBase.Dates, LocaleDateFormat) & "#,"
            sSql = sSql & "#" & Format$(GasBase.Last, LocaleDateFormat) & "#,"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, SQLNull.chkString16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, SQLNull.chkString16) & "',"
            sSql = sSql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, SQLNull.chkString20) & "',"
            ' Types stores the numeric value of the same enum passed to CheckDuplicate.
            sSql = sSql & CStr(HeaderTypeEnums.enumHeadBumpTest) & ","
            sSql = sSql & "'" & Replace(Model, "'", "''") & "',"
            sSql = sSql & RomNumber.Read & ","
            sSql = sSql & GasBase.Interval & ","
            sSql = sSql & GasBase.Sampling & ","
            ' FolderID is always written as the fixed text '-----' for these headers.
            sSql = sSql & "'-----',"
            sSql = sSql & GasBase.Dcount & ","
            sSql = sSql & GasBase.LunchBreak & ","
            sSql = sSql & GasBase.LEL_lo & ","
            sSql = sSql & GasBase.LEL_hi & ","
            sSql = sSql & GasBase.ppm_lo & ","
            sSql = sSql & GasBase.ppm_hi & ","
            sSql = sSql & GasBase.vol_lo & ","
            sSql = sSql & GasBase.vol_hi & ","

            ' One group of values is appended per sensor, in the same order as the Gas1..Gas4
            ' column groups above.
            For ii = 0 To SensorCount - 1
                ' An empty gas name or unit is written as a single space rather than an empty
                ' string; embedded quotes are doubled so the text literal stays intact.
                sSql = sSql & "'" & IIf(Len(GasLists(ii).Names) > 0, Replace(GasLists(ii).Names, "'", "''"), " ") & "','"
                sSql = sSql & GasLists(ii).FullScale & "','"
                sSql = sSql & GasLists(ii).Digit & "',"
                ' The Enabled flag is written as the bare word True or False, not quoted.
                sSql = sSql & IIf(GasLists(ii).Enabled, "True", "False") & ","
                sSql = sSql & GasLists(ii).Points & ",'"
                sSql = sSql & IIf(Len(GasLists(ii).Units) > 0, Replace(GasLists(ii).Units, "'", "''"), " ") & "','"
                sSql = sSql & GasLists(ii).Max & "','"
                sSql = sSql & GasLists(ii).Avr & "','"
                sSql = sSql & GasLists(ii).Min & "',"
                sSql = sSql & "#" & Format$(GasLists(ii).MaxDate, LocaleDateFormat) & "#,"
                sSql = sSql & "#" & Format$(GasLists(ii).MinDate, LocaleDateFormat) & "#,'"
                sSql = sSql & GasLists(ii).Warning & "','"
                sSql = sSql & GasLists(ii).Alarm & "','"
                sSql = sSql & GasLists(ii).Stel & "','"
                sSql = sSql & GasLists(ii).Twa & "',"
                sSql = sSql & GasLists(ii).Ratio & ","
                sSql = sSql & GasLists(ii).IR_Hi_FullScale & ","
                sSql = sSql & GasLists(ii).IR_Hi_Chg & ","
                sSql = sSql & GasLists(ii).IR_Hi_Point & ",'"
                sSql = sSql & Replace(GasLists(ii).IR_Hi_Unit, "'", "''") & "'"

                ' The last sensor closes the value list instead of adding a comma; with
                ' SensorCount 2, sensor 0 appends "," and sensor 1 appends ");".
                sSql = sSql & IIf(ii = SensorCount - 1, ");", ",")

            Next ii
            logOleDB.ExecuteSql(sSql)
        End If
        ' mDates and the second index of GasDataHist are parallel, one entry per stored bump
        ' record, mCount in total.
        For bmNo = 0 To mCount - 1
            SqlCheck = "SELECT count(*)"
            SqlCheck = SqlCheck & " FROM bump"
            SqlCheck = SqlCheck & " Where RelNo=" & RelNo
            ' A record counts as already saved when a bump row exists with the same header number
            ' and the same record date, so only new records are inserted.
            SqlCheck = SqlCheck & " And Dates=#" & Format$(mDates(bmNo), LocaleDateFormat) & "#"
            Temp = logOleDB.SelectSqlScalar(SqlCheck)
            If Temp = 0 Then
                ' Check SEQN
                SqlCheck = "SELECT MAX(SEQNO)+1"
                SqlCheck = SqlCheck & " FROM bump"
                Temp = logOleDB.SelectSqlScalar(SqlCheck)
                If Temp Is System.DBNull.Value Then
                    bumpSeqNo = 1
                Else
                    bumpSeqNo = CLng(Temp)
                End If
                sSql = "Insert Into bump (SeqNo,RelNo,UserID,StationID,SerialNo,WriteDates,Dates,LunchBreak, cradle, Date_Pc, process_err,"
                sSql = sSql & "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Ratio,Gas1Enable,Gas1Before,Gas1After,Gas1Judge,"
                sSql = sSql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
                sSql = sSql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Ratio,Gas2Enable,Gas2Before,Gas2After,Gas2Judge,"
                sSql = sSql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
                sSql = sSql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Ratio,Gas3Enable,Gas3Before,Gas3After,Gas3Judge,"
                sSql = sSql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"

                sSql = sSql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Ratio,Gas4Enable,Gas4Before,Gas4After,Gas4Judge,"
                sSql = sSql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit"

                sSql = sSql & ") Values ("
                sSql = sSql & bumpSeqNo & ","
                sSql = sSql & RelNo & ",'"
                sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, SQLNull.chkString16) & "','"
                sSql = sSql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, SQLNull.chkString16) & "','"
                sSql = sSql & g_ClsOther.ChkNulls(GasBase.SerialNo, SQLNull.chkString20) & "',"
                ' #1/1/1900# means no PC date was supplied; in that case, and for records dated
                ' before calDatePC, cradle is left empty, Date_Pc gets #12/31/1899# and
                ' process_err gets 0.
                If Not calDatePC = #1/1/1900# Then
                    ' Only records on or after calDatePC get the cradle name, calDatePC and the
                    ' current err value.
                    If mDates(bmNo) >= calDatePC Then
                        ' WriteDates is the time of insertion, while Dates is the record's own
                        ' time from the device.
                        sSql = sSql & "#" & Format$(Now, LocaleDateFormat) & "#,"
                        sSql = sSql & "#" & Format$(mDates(bmNo), LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ",'" & Replace(cradle, "'", "''") & "'"
                        sSql = sSql & ",#" & Format$(calDatePC, LocaleDateFormat) & "#," & err & ","
                    Else
                        sSql = sSql & "#" & Format$(Now, LocaleDateFormat) & "#,"
                        sSql = sSql & "#" & Format$(mDates(bmNo), LocaleDateFormat) & "#,"
                        sSql = sSql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                    End If
                Else
                    sSql = sSql & "#" & Format$(Now, LocaleDateFormat) & "#,"
                    sSql = sSql & "#" & Format$(mDates(bmNo), LocaleDateFormat) & "#,"
                    sSql = sSql & GasBase.LunchBreak & ",'',#12/31/1899#, 0,"
                End If

                For ii = 0 To SensorCount - 1
                    sSql = sSql & "'" & Replace(GasLists(ii).Names, "'", "''") & "','"
                    sSql = sSql & GasLists(ii).FullScale & "','"
                    sSql = sSql & GasLists(ii).Digit & "','"
                    sSql = sSql & GasLists(ii).Points & "','"
                    sSql = sSql & Replace(GasLists(ii).Units, "'", "''") & "','"
                    sSql = sSql & GasLists(ii).Ratio & "',"
                    ' Enabled is appended without quotes, so the Boolean's text form, True or
                    ' False, goes in as the value.
                    sSql = sSql & GasLists(ii).Enabled & ",'"
                    ' GasDataHist is indexed by sensor first and bump record second; Before, After
                    ' and BumpJudge come from the record, everything else from the current sensor
                    ' settings.
                    sSql = sSql & GasDataHist(ii, bmNo).Before & "','"
                    sSql = sSql & GasDataHist(ii, bmNo).After & "',"
                    sSql = sSql & GasDataHist(ii, bmNo).BumpJudge & ","
                    sSql = sSql & GasLists(ii).IR_Hi_FullScale & ","
                    sSql = sSql & GasLists(ii).IR_Hi_Chg & ","
                    sSql = sSql & GasLists(ii).IR_Hi_Point & ",'"
                    sSql = sSql & Replace(GasLists(ii).IR_Hi_Unit, "'", "''") & "'"

                    ' As in the header insert, the final sensor group closes the statement with
                    ' ");".
                    sSql = sSql & IIf(ii = SensorCount - 1, ");", ",")
                Next ii
                logOleDB.ExecuteSql(sSql)
            End If
        Next bmNo
    End Sub
#End Region

End Class
