' Loads a trend log into m_Graph by merging two time-ordered sources: event rows from the
' INTERVAL_EVENT table, read only for normal logs, and fixed 32-byte sample records from a binary
' .Dat file. Database rows are first gathered into a scratch General.Graph. They are then
' interleaved with the file records by timestamp, so that m_Graph's parallel arrays (DataDate,
' DataType, DataSEQNO, DataX, DataXLabel and each point's DataY) share one index. File samples are
' converted using m_CurrentGraphUnit, which the CAT graph radio buttons set before calling getData
' and GetLogDataFile again. m_first makes the first load pick default units and is cleared once
' the database step finishes.
Imports System.Data.OleDb
Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False after showing a message when the .Dat file is missing or nothing was merged,
    ''' and True otherwise; exceptions from either step reach the caller after the connection is
    ''' disconnected.
    ''' </summary>
    Private Function GetLogDataFile(ByVal fpath As String) As Boolean

        ' Scratch graph that receives the database rows; it is local, and its rows are only copied
        ' into m_Graph during the merge.
        Dim objGraph As New General.Graph

        Dim l_intPointCount As Integer
        ' Holds the first output row's OLE Automation date times 10^8, so every DataX is an offset
        ' from it.
        Dim l_lngFirstOANow As Long '--第一個GRAPH DATA的時間
        Dim l_intPoints As Integer '--Data File的GRAPH內容的PONT數
        Dim l_intTotalPointDataCount As Integer
        Dim l_strSQL As String

        Dim l_intRet As Integer
        Dim l_intCount As Integer

        ' Both models take the point count from m_Graph; the scratch graph and every DataY loop
        ' below use this count.
        If m_LogModel = "EAGLE2" Then
            l_intPointCount = m_Graph.PointDatas.Count
        Else
            l_intPointCount = m_Graph.PointDatas.Count
        End If
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        l_lngFirstOANow = 0

        Dim l_NoLog As Integer
        Dim l_strMessage As String
        l_NoLog = 0
        l_intRet = 0
        l_strSQL = ""
        l_intCount = 0
        l_intTotalPointDataCount = 0
        Dim cn As General.OleDbCon = Nothing
        Dim i As Integer


        Try
            ' The connection is disconnected in the outer Finally on every path, including the
            ' early returns.
            cn = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            ' Calibration logs build no SQL, so the database step is skipped and only file records
            ' reach m_Graph.
            If m_LogType = EnumLogType.CALIBRATION Then

            ElseIf m_LogType = EnumLogType.NORMAL Then '--Interval log data set from zone's view(value,evnet in the same record) 
                l_strSQL = ""
                ' One SELECT per point joined by UNION ALL; each puts its point's event column at
                ' that point's position and -1 in the other point columns, so all parts share one
                ' layout. With three points the second part selects DATETIMES, TYPE, SEQNO, -1,
                ' GASnEVENT AS EVENT_ID, -1, where n is that point's SensorNo.
                For l_intCount = 1 To m_Graph.PointDatas.Count Step 1
                    ' Every part after the first is wrapped in parentheses, closed at the end of
                    ' the same iteration.
                    If l_intCount > 1 Then l_strSQL = l_strSQL & " UNION ALL ("
                    l_strSQL = l_strSQL & "SELECT "
                    l_strSQL = l_strSQL & " DATETIMES,"
                    ' TYPE is the same value in every part, so rows from different points differ
                    ' only by time, SEQNO and which column is not -1.
                    l_strSQL = l_strSQL & cn.Val2SqlStr(-1) & " AS TYPE ,"
                    l_strSQL = l_strSQL & " SEQNO "
                    For l_NoLog = 1 To l_intCount - 1 Step 1
                        l_strSQL = l_strSQL & " ,-1"
                    Next
                    l_strSQL = l_strSQL & ", GAS" & m_Graph.PointDatas(l_intCount - 1).SensorNo & "EVENT AS EVENT_ID"
                    For l_NoLog = l_intCount + 1 To m_Graph.PointDatas.Count Step 1
                        l_strSQL = l_strSQL & " ,-1"
                    Next
                    l_strSQL = l_strSQL & " FROM INTERVAL_EVENT"
                    l_strSQL = l_strSQL & " WHERE RELNO = " & m_LogID
                    ' Rows whose event equals NO_DATA are dropped, so a point adds rows only where
                    ' it logged an event.
                    l_strSQL = l_strSQL & " AND GAS" & m_Graph.PointDatas(l_intCount - 1).SensorNo & "EVENT <> " & CStr(g_ClsConst.NO_DATA)
                    If l_intCount > 1 Then l_strSQL = l_strSQL & ")"
                Next

                ' The result is sorted whether it is a UNION or a single SELECT. A single SELECT
                ' sorts by SEQNO alone, as Jet takes no column alias such as TYPE there.
                If m_Graph.PointDatas.Count > 1 Then l_strSQL = l_strSQL & " ORDER BY SEQNO, TYPE"
                If m_Graph.PointDatas.Count = 1 Then l_strSQL = l_strSQL & " ORDER BY SEQNO"
            End If

            ' From here l_NoLog counts the rows stored in the scratch graph.
            l_NoLog = 0
            If l_strSQL <> "" Then
                For l_intCount = 1 To l_intPointCount Step 1
                    ' One PointData per graph point, so the scratch DataY arrays line up with
                    ' m_Graph's.
                    objGraph.PointDatas.Add(New DockingE2.General.Graph.PointData)
                Next

                Dim rsTmp As OleDbDataReader
                Dim l_dtmLast As DateTime
                Dim l_shtLast As Short
                Dim l_blnTypeChanged As Boolean
                Dim l_intLastRow As Integer

                ' Start values for the first comparison: a first row is appended unless it matches
                ' both the current time and type -1.
                l_dtmLast = Now
                l_shtLast = -1
                l_blnTypeChanged = False
                rsTmp = cn.SelectSql(l_strSQL)
                While rsTmp.Read
                    ' Arrays grow in steps of DATABUFF: at row 0 they get DATABUFF + 1 slots, and
                    ' at row DATABUFF they grow to 2 × DATABUFF + 1, with Preserve keeping stored
                    ' rows. When merged rows leave l_NoLog unchanged, the same ReDim runs again at
                    ' the same size.
                    If l_NoLog Mod DATABUFF = 0 Then
                        With objGraph
                            ReDim Preserve .DataDate(l_NoLog + DATABUFF)
                            ReDim Preserve .DataType(l_NoLog + DATABUFF)
                            ReDim Preserve .DataSEQNO(l_NoLog + DATABUFF)
                            ReDim Preserve .DataX(l_NoLog + DATABUFF)
                            ReDim Preserve .DataXLabel(l_NoLog + DATABUFF)
                        End With
                        For l_intCount = 1 To objGraph.PointDatas.Count Step 1
                            With objGraph.PointDatas(l_intCount - 1)
                                ReDim Preserve .DataY(l_NoLog + DATABUFF)
                            End With
                        Next
                    End If

                    ' A row starts a new scratch row when its time or type differs from the
                    ' previous database row, or when its type is 0; otherwise it is folded into
                    ' the last stored row.
                    If rsTmp.GetValue(0) <> l_dtmLast Or rsTmp.GetValue(1) <> l_shtLast _
                    Or rsTmp.GetValue(1) = 0 Then
                        objGraph.DataDate(l_NoLog) = rsTmp.GetValue(0)
                        objGraph.DataType(l_NoLog) = rsTmp.GetValue(1)
                        objGraph.DataSEQNO(l_NoLog) = rsTmp.GetValue(2)
                        objGraph.DataXLabel(l_NoLog) = Format(rsTmp.GetValue(0), "HH:mm:ss")
                        ' Point j reads column j + 3, matching the column layout built into the
                        ' SQL.
                        objGraph.PointDatas(0).DataY(l_NoLog) = rsTmp.GetValue(3) * m_Graph.DataMagnification
                        For l_intCount = 2 To objGraph.PointDatas.Count Step 1
                            objGraph.PointDatas(l_intCount - 1).DataY(l_NoLog) = rsTmp.GetValue(l_intCount + 2) * m_Graph.DataMagnification
                        Next
                        l_intLastRow = l_NoLog
                        l_NoLog = l_NoLog + 1
                    Else
                        ' Merge step: each non -1 column fills the last row's slot for that point
                        ' only while that slot holds exactly -100. If any slot already holds
                        ' another value, the whole database row is stored as a new row instead, so
                        ' no stored event is overwritten.
                        l_blnTypeChanged = False
                        For l_intCount = 0 To objGraph.PointDatas.Count - 1 Step 1
                            If rsTmp.GetValue(l_intCount + 3) <> -1 Then
                                If objGraph.PointDatas(l_intCount).DataY(l_intLastRow) = -100 Then
                                    objGraph.PointDatas(l_intCount).DataY(l_intLastRow) = rsTmp.GetValue(l_intCount + 3) * m_Graph.DataMagnification
                                Else
                                    l_blnTypeChanged = True
                                End If
                            End If
                        Next
                        If l_blnTypeChanged Then
                            objGraph.DataDate(l_NoLog) = rsTmp.GetValue(0)
                            objGraph.DataType(l_NoLog) = rsTmp.GetValue(1)
                            objGraph.DataSEQNO(l_NoLog) = rsTmp.GetValue(2)
                            objGraph.DataXLabel(l_NoLog) = Format(rsTmp.GetValue(0), "HH:mm:ss")
                            objGraph.PointDatas(0).DataY(l_NoLog) = rsTmp.GetValue(3) * m_Graph.DataMagnification
                            For l_intCount = 2 To objGraph.PointDatas.Count Step 1
                                objGraph.PointDatas(l_intCount - 1).DataY(l_NoLog) = rsTmp.GetValue(l_intCount + 2) * m_Graph.DataMagnification
                            Next
                            l_intLastRow = l_NoLog
                            l_NoLog = l_NoLog + 1
                        End If
                    End If
                    ' The comparison keys always come from the row just read, whether it was
                    ' stored or merged.
                    l_dtmLast = rsTmp.GetValue(0)
                    l_shtLast = rsTmp.GetValue(1)
                End While
                rsTmp.Close()
            End If

            Dim l_intTotalPointDatas1 As Integer
            Dim l_intTotalPointDatas2 As Integer
            Dim l_intCount1 As Integer
            Dim l_intCount3 As Integer
            Dim l_intGraphUnit As Integer

            ' l_intTotalPointDatas1 is the database row count; l_intTotalPointDatas2 indexes the
            ' next database row to merge.
            l_intTotalPointDatas1 = l_NoLog
            l_intTotalPointDatas2 = 0
            If m_first = True Then
                m_CurrentGraphUnit = EnumCATGraphType.PERCENT
                m_CurrentGraphUnit1st = EnumCATGraphType.PERCENT
                l_intGraphUnit = EnumCATGraphType.PERCENT
            End If
            If l_intTotalPointDatas1 > 0 Then
                ' Resized without Preserve, dropping earlier data; the arrays are sized again once
                ' the file length is known.
                ReDim m_Graph.DataDate(l_intTotalPointDatas1 - 1)
                ReDim m_Graph.DataType(l_intTotalPointDatas1 - 1)
                ReDim m_Graph.DataSEQNO(l_intTotalPointDatas1 - 1)
                ReDim m_Graph.DataX(l_intTotalPointDatas1 - 1)
                ReDim m_Graph.DataXLabel(l_intTotalPointDatas1 - 1)
                For l_intCount = 1 To l_intPointCount Step 1
                    ReDim m_Graph.PointDatas(l_intCount - 1).DataY(l_intTotalPointDatas1 - 1)
                    ' On an EAGLE2 first load, each point with a positive Ratio is scanned for its
                    ' first event (magnification removed) equal to INHIBITION, PURGE or COMP1,
                    ' which picks m_CurrentGraphUnit1st; a later point with such an event
                    ' overrides an earlier one.
                    If m_first = True AndAlso m_LogModel = "EAGLE2" Then
                        If m_Graph.PointDatas(l_intCount - 1).Ratio > 0.0# Then
                            For l_intCount3 = 0 To l_intTotalPointDatas1 - 1
                                If objGraph.PointDatas(l_intCount - 1).DataY(l_intCount3) / m_Graph.DataMagnification = EnumLogData.INHIBITION Then
                                    m_CurrentGraphUnit1st = EnumCATGraphType.PERCENT
                                    Exit For
                                ElseIf objGraph.PointDatas(l_intCount - 1).DataY(l_intCount3) / m_Graph.DataMagnification = EnumLogData.PURGE Then
                                    m_CurrentGraphUnit1st = EnumCATGraphType.PERCENTTLV
                                    Exit For
                                ElseIf objGraph.PointDatas(l_intCount - 1).DataY(l_intCount3) / m_Graph.DataMagnification = EnumLogData.COMP1 Then
                                    m_CurrentGraphUnit1st = EnumCATGraphType.LIE
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            ' This replaces the percent unit set above and any radio choice made before the call,
            ' so first-load file samples take the PERCENTTLV branch below.
            If m_first = True Then m_first = False : m_CurrentGraphUnit = EnumCATGraphType.PERCENTTLV
            ' Dir returns an empty string when no normal file matches fpath; this return comes
            ' after m_Graph was resized and m_first cleared.
            If Dir(fpath, FileAttribute.Normal) = "" Then
                l_strMessage = g_ClsAppMessage.GetMessage("Message619")
                MessageBox.Show(l_strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            Try
                ' In Binary mode each FileGet reads the variable's in-memory size and advances the
                ' position.
                i = FreeFile()
                FileOpen(i, fpath, OpenMode.Binary, OpenAccess.Read)

                ' Each record is one Date (8 bytes) plus six Singles (24 bytes), 32 bytes in all,
                ' so a 3200-byte file gives 100 records. The division yields a Double that is
                ' rounded when stored in the Integer.
                l_intPoints = LOF(i) / 32
                If l_intPoints <> 0 Then
                    ' Sized for every database row plus every file record, since each is emitted
                    ' once in the merge.
                    ReDim m_Graph.DataDate(l_intTotalPointDatas1 + l_intPoints - 1)
                    ReDim m_Graph.DataType(l_intTotalPointDatas1 + l_intPoints - 1)
                    ReDim m_Graph.DataSEQNO(l_intTotalPointDatas1 + l_intPoints - 1)
                    ReDim m_Graph.DataX(l_intTotalPointDatas1 + l_intPoints - 1)
                    ReDim m_Graph.DataXLabel(l_intTotalPointDatas1 + l_intPoints - 1)
                    For l_intCount = 1 To l_intPointCount Step 1
                        ReDim m_Graph.PointDatas(l_intCount - 1).DataY(l_intTotalPointDatas1 + l_intPoints - 1)
                    Next
                End If
                Dim l_dtmDateTime As Date
                Dim l_dSmpData() As Single
                ' Six sample slots, one per sensor position in a record.
                ReDim l_dSmpData(5)

                Dim l_strItem1 As String
                Dim l_intCount2 As Integer
                Dim l_blnLoop As Boolean
                Dim x As Integer
                l_strItem1 = ""
                l_intCount2 = 0
                l_blnLoop = True
                ' l_intCount2 counts emitted file records. l_blnLoop is True when the next record
                ' must be read, and stays False while database rows earlier than the held record
                ' are copied out first.
                While l_intCount2 < l_intPoints
                    If l_blnLoop Then
                        FileGet(i, l_dtmDateTime)

                        ' A read error is swallowed; slots not yet read keep the previous record's
                        ' values.
                        Try
                            For x = 0 To 5
                                FileGet(i, l_dSmpData(x))
                                ' In the file, 0 marks a missing sample and -100 a zero reading;
                                ' these become NO_DATA and 0.
                                If l_dSmpData(x) = 0 Then
                                    l_dSmpData(x) = g_ClsConst.NO_DATA
                                ElseIf l_dSmpData(x) = -100 Then
                                    l_dSmpData(x) = 0
                                End If
                            Next x
                        Catch ex As System.Exception
                        End Try
                        l_blnLoop = False

                        ' Conversion runs once per record, right after it is read, and only for
                        ' enabled points of EAGLE2 logs.
                        For l_intCount = 0 To l_intPointCount - 1 Step 1
                            If m_Graph.PointDatas(l_intCount).Enable = True Then
                                If m_LogModel = "EAGLE2" Then
                                    ' Points with a positive Ratio follow m_CurrentGraphUnit: the
                                    ' unit text, and for PERCENTTLV a FullScale equal to Ratio,
                                    ' are set before the axis ranges are derived from FullScale.
                                    If l_dSmpData(l_intCount) <> g_ClsConst.NO_DATA AndAlso l_dSmpData(l_intCount) <> enumGasEventNODATA AndAlso m_Graph.PointDatas(l_intCount).Ratio > 0.0# Then
                                        If m_CurrentGraphUnit = EnumCATGraphType.PERCENT Then
                                            m_Graph.PointDatas(l_intCount).Unit = "%LEL"
                                        ElseIf m_CurrentGraphUnit = EnumCATGraphType.PERCENTTLV Then
                                            m_Graph.PointDatas(l_intCount).Unit = "ppm"
                                            m_Graph.PointDatas(l_intCount).FullScale = m_Graph.PointDatas(l_intCount).Ratio
                                        ElseIf m_CurrentGraphUnit = EnumCATGraphType.LIE Then
                                            m_Graph.PointDatas(l_intCount).Unit = "vol%"
                                            m_Graph.PointDatas(l_intCount).Point = 2
                                            m_Graph.PointDatas(l_intCount).Digit = 0.01
                                        End If
                                        ' Ranges run from -0.1% of full scale to full scale, both
                                        ' times the magnification: FullScale 100 with
                                        ' magnification 10 gives -1 to 1000. Default, current and
                                        ' old limits all reset to these.
                                        m_Graph.PointDatas(l_intCount).DefMinY = -0.001 * m_Graph.PointDatas(l_intCount).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(l_intCount).DefMaxY = m_Graph.PointDatas(l_intCount).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(l_intCount).MinY = -0.001 * m_Graph.PointDatas(l_intCount).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(l_intCount).MaxY = m_Graph.PointDatas(l_intCount).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(l_intCount).OldMinY = -0.001 * m_Graph.PointDatas(l_intCount).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(l_intCount).OldMaxY = m_Graph.PointDatas(l_intCount).FullScale * m_Graph.DataMagnification

                                        ' The helpers convert the sample and format it as text;
                                        ' only a numeric result replaces the sample, otherwise the
                                        ' raw value stays.
                                        l_strItem1 = g_ClsOther.GasValueAtFormat(g_ClsOther.catData(m_CurrentGraphUnit, l_dSmpData(l_intCount), m_Graph.PointDatas(l_intCount).Ratio, False), m_Graph.PointDatas(l_intCount).Point, g_ClsOther.catFS(m_Graph.PointDatas(l_intCount).FullScale, m_Graph.PointDatas(l_intCount).Ratio), g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, g_ClsConst.NO_DATA, "", False)
                                        If IsNumeric(l_strItem1) Then
                                            l_dSmpData(l_intCount) = l_strItem1
                                        End If

                                    ElseIf l_dSmpData(l_intCount) <> g_ClsConst.NO_DATA AndAlso l_dSmpData(l_intCount) <> enumGasEventNODATA AndAlso m_Graph.PointDatas(l_intCount).IrHighChg > 0.0# Then
                                        ' The IR high-range conversion applies only when
                                        ' m_CurrentGraphUnitIR is -175 and the point has a
                                        ' positive IrHighChg.
                                        If m_CurrentGraphUnitIR = -175 Then
                                            m_Graph.PointDatas(l_intCount).Unit = m_Graph.PointDatas(l_intCount).IrHighUnit
                                            m_Graph.PointDatas(l_intCount).Point = m_Graph.PointDatas(l_intCount).IrHighPoint
                                            m_Graph.PointDatas(l_intCount).Digit = 0.1
                                            l_dSmpData(l_intCount) = g_ClsOther.IrData(m_Graph.PointDatas(l_intCount).Caption, m_CurrentGraphUnitIR, l_dSmpData(l_intCount), m_Graph.PointDatas(l_intCount).FullScale, m_Graph.PointDatas(l_intCount).IrHighChg, m_Graph.PointDatas(l_intCount).IrHighPoint, m_Graph.PointDatas(l_intCount).IrHighFS)
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    End If

                    ' A database row is emitted first when one remains and its time is not after
                    ' the held file record, so on equal times the database row comes before the
                    ' file record.
                    If l_intTotalPointDatas2 < l_intTotalPointDatas1 AndAlso l_dtmDateTime.CompareTo(objGraph.DataDate(l_intTotalPointDatas2)) >= 0 Then
                        If l_intCount1 = 0 Then
                            ' One second is 1/86400 day, about 1157 DataX units at this 10^8
                            ' scale.
                            l_lngFirstOANow = CLng(objGraph.DataDate(l_intTotalPointDatas2).ToOADate * (10 ^ 8))
                            m_Graph.DataX(l_intCount1) = 0
                        Else
                            m_Graph.DataX(l_intCount1) = objGraph.DataDate(l_intTotalPointDatas2).ToOADate * (10 ^ 8) - l_lngFirstOANow
                        End If
                        m_Graph.DataXLabel(l_intCount1) = Format(objGraph.DataDate(l_intTotalPointDatas2), "HH:mm:ss")
                        m_Graph.DataDate(l_intCount1) = objGraph.DataDate(l_intTotalPointDatas2)
                        m_Graph.DataType(l_intCount1) = objGraph.DataType(l_intTotalPointDatas2)
                        m_Graph.DataSEQNO(l_intCount1) = objGraph.DataSEQNO(l_intTotalPointDatas2)

                        For l_intCount = 0 To l_intPointCount - 1 Step 1
                            ' For these models each copied INHIBITION, PURGE or COMP1 event sets
                            ' l_intGraphUnit, which then decides how later file records are stored
                            ' for point 0.
                            If m_LogModel = "GX-2012" Or m_LogModel = "Gas Tracer" Then
                                If objGraph.PointDatas(l_intCount).DataY(l_intTotalPointDatas2) / m_Graph.DataMagnification = EnumLogData.INHIBITION Then
                                    l_intGraphUnit = EnumCATGraphType.PERCENT
                                ElseIf objGraph.PointDatas(l_intCount).DataY(l_intTotalPointDatas2) / m_Graph.DataMagnification = EnumLogData.PURGE Then
                                    l_intGraphUnit = EnumCATGraphType.PERCENTTLV
                                ElseIf objGraph.PointDatas(l_intCount).DataY(l_intTotalPointDatas2) / m_Graph.DataMagnification = EnumLogData.COMP1 Then
                                    l_intGraphUnit = EnumCATGraphType.LIE
                                End If
                            End If
                            m_Graph.PointDatas(l_intCount).DataY(l_intCount1) = objGraph.PointDatas(l_intCount).DataY(l_intTotalPointDatas2)
                        Next
                        l_intTotalPointDatas2 = l_intTotalPointDatas2 + 1
                        l_intCount1 = l_intCount1 + 1
                    End If
                    ' The held file record is emitted unless another database row still precedes
                    ' it; otherwise the loop repeats without reading and copies that row first. A
                    ' database row at 10:00:05 and file records at 10:00:00 and 10:00:10 come out
                    ' as 10:00:00, 10:00:05, 10:00:10.
                    If Not (l_intTotalPointDatas2 < l_intTotalPointDatas1 AndAlso l_dtmDateTime.CompareTo(objGraph.DataDate(l_intTotalPointDatas2)) > 0) Then
                        If l_intCount1 = 0 Then
                            l_lngFirstOANow = CLng(l_dtmDateTime.ToOADate * (10 ^ 8))
                            m_Graph.DataX(l_intCount1) = 0
                        Else
                            m_Graph.DataX(l_intCount1) = l_dtmDateTime.ToOADate * (10 ^ 8) - l_lngFirstOANow
                        End If
                        m_Graph.DataXLabel(l_intCount1) = Format(l_dtmDateTime, "HH:mm:ss")
                        m_Graph.DataDate(l_intCount1) = l_dtmDateTime
                        ' File records get type 0 and keep the default SEQNO.
                        m_Graph.DataType(l_intCount1) = 0

                        For l_intCount = 0 To l_intPointCount - 1 Step 1
                            If m_LogModel = "GX-2012" Or m_LogModel = "Gas Tracer" Then
                                ' In LIE mode, point 0 gets the sample for PointDatas(4)'s sensor
                                ' times 10^6, divided by a Ratio and rounded to an integer: 0.5
                                ' with Ratio 50000 gives 10, then times the magnification. This
                                ' needs at least five points.
                                If l_intCount = 0 And l_intGraphUnit = EnumCATGraphType.LIE Then
                                    Dim l_sngtmp As Single
                                    l_sngtmp = l_dSmpData(m_Graph.PointDatas(4).SensorNo - 1) * 1000000.0# / m_Graph.PointDatas(m_Graph.PointDatas(0).SensorNo - 1).Ratio
                                    m_Graph.PointDatas(l_intCount).DataY(l_intCount1) = CInt(l_sngtmp)
                                    m_Graph.PointDatas(l_intCount).DataY(l_intCount1) = m_Graph.PointDatas(l_intCount).DataY(l_intCount1) * m_Graph.DataMagnification
                                Else
                                    ' Other points take their own sensor's sample, with SensorNo 1
                                    ' to 6 mapping to slots 0 to 5.
                                    m_Graph.PointDatas(l_intCount).DataY(l_intCount1) = l_dSmpData(m_Graph.PointDatas(l_intCount).SensorNo - 1) * m_Graph.DataMagnification
                                End If
                            Else
                                m_Graph.PointDatas(l_intCount).DataY(l_intCount1) = l_dSmpData(m_Graph.PointDatas(l_intCount).SensorNo - 1) * m_Graph.DataMagnification
                            End If
                        Next

                        ' Only emitting a file record moves on to the next one.
                        l_blnLoop = True
                        l_intCount2 = l_intCount2 + 1
                        l_intCount1 = l_intCount1 + 1
                    End If
                End While

                ' Database rows later than every file record are appended in order; with no file
                ' records, every database row is copied here.
                For l_intCount2 = l_intTotalPointDatas2 To l_intTotalPointDatas1 - 1 Step 1
                    If l_intCount1 = 0 Then
                        l_lngFirstOANow = CLng(objGraph.DataDate(l_intCount2).ToOADate * (10 ^ 8))
                        m_Graph.DataX(l_intCount1) = 0
                    Else
                        m_Graph.DataX(l_intCount1) = objGraph.DataDate(l_intCount2).ToOADate * (10 ^ 8) - l_lngFirstOANow
                    End If
                    m_Graph.DataXLabel(l_intCount1) = Format(objGraph.DataDate(l_intCount2), "HH:mm:ss")
                    m_Graph.DataDate(l_intCount1) = objGraph.DataDate(l_intCount2)
                    m_Graph.DataType(l_intCount1) = objGraph.DataType(l_intCount2)
                    m_Graph.DataSEQNO(l_intCount1) = objGraph.DataSEQNO(l_intCount2)

                    For l_intCount = 0 To l_intPointCount - 1 Step 1
                        m_Graph.PointDatas(l_intCount).DataY(l_intCount1) = objGraph.PointDatas(l_intCount).DataY(l_intCount2)
                    Next
                    l_intCount1 = l_intCount1 + 1
                Next
            Finally
                ' The file is closed whether the merge finished or threw.
                FileClose(i)
            End Try

            ' No output row from either source counts as an empty log.
            If l_intCount1 = 0 Then
                l_strMessage = g_ClsAppMessage.GetMessage("Message035")
                MessageBox.Show(l_strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Finally
            If Not cn Is Nothing Then
                cn.Disconnect()
            End If
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Sets the CAT graph unit from the checked radio button and reloads the log, so file samples
    ''' are converted in the new unit.
    ''' </summary>
    Private Sub rdoCATGraph_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoCATGraph2.CheckedChanged, rdoCATGraph1.CheckedChanged, rdoCATGraph0.CheckedChanged
        'rdoCATGraph0,rdoCATGraph2確保 只有一個呼叫。
        Dim fpath As String
        Dim SerialNo As String = lhdHeader.txtSerialNo.Text
        Const FOLDER_HEAD As String = "_Trend\"

        ' While m_DoNotExec is set, button changes do not reload anything.
        If m_DoNotExec Then Exit Sub
        ' Unchecking a button also raises this event; only the newly checked button passes this
        ' test.
        If sender.Checked = True Then
            If rdoCATGraph0.Checked = True Then
                m_CurrentGraphUnit = EnumCATGraphType.PERCENT
            ElseIf rdoCATGraph1.Checked = True Then
                m_CurrentGraphUnit = EnumCATGraphType.PERCENTTLV
            ElseIf rdoCATGraph2.Checked = True Then
                m_CurrentGraphUnit = EnumCATGraphType.LIE
            End If

            Call getData(False)
            If m_folder <> "" Then
                ' The path is the main file name of DataLocation, then _Trend\, the cleaned serial
                ' number, the folder passed through SwitchRL, and the cleaned sample ID with .Dat.
                fpath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & FOLDER_HEAD & modTrendFile.ValideName(Trim(SerialNo)) & "\" _
                    & g_ClsOther.SwitchRL(m_folder) & "\" & modTrendFile.ValideName(m_LogSamID) & ".Dat"
                ' The result is not checked; GetLogDataFile shows its own message on failure.
                GetLogDataFile(fpath)
            End If
            ' Calibration logs are also listed, and the list scrolls to item 181 for the named
            ' models and to item 361 for the others.
            If m_LogType = EnumLogType.CALIBRATION Then
                CopyLogDataFromGraphClsToListView()

                If m_LogModel = "CX-2" Or m_LogModel = "GP-03" Or m_LogModel = "HS-03" Or m_LogModel = "CO-03" Or m_LogModel = "OX-03" Then
                    Me.lvwLogList.EnsureVisible(179 + 2)
                Else
                    Me.lvwLogList.EnsureVisible(359 + 2)
                End If
            End If
            ' Redraws the graph with the reloaded data.
            picLogGraph.Refresh()
        End If
    End Sub
End Class
