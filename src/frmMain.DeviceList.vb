Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds lvwDevice from the latest stored record of each detector in the database, merges in
    ''' the live cradle state, then adds rows for cradles without a listed device. Sorting,
    ''' selection and column widths are applied at the end.
    ''' </summary>
    Public Sub RefreshDeviceList_()
        ' The outer Try covers the whole rebuild. Any exception, including one passed on after the
        ' inner Finally has closed the database, ends in the Catch below, which calls EndUpdate so
        ' the list can repaint again, logs the error and shows a message.
        Try

            ' arrSrc holds the serial-number texts of the rows that were selected before the
            ' rebuild. It is only compared against, never shown, and is dropped once the selection
            ' has been restored.
            Dim arrSrc As ArrayList

            Dim I As Integer
            Dim nColIndex As Integer
            Dim strTmp As String
            ' bFlag is used only while the connected-device filter is built. There it tracks
            ' whether the first OR term is still to be written.
            Dim bFlag As Boolean
            ' bChildForm records whether a frmConfig or frmStatus window owned by this form is
            ' open at the end of the refresh.
            Dim bChildForm As Boolean
            Dim frmChildForm As System.Windows.Forms.Form
            Dim bFormOpen As Boolean

            Dim DB As General.OleDbCon
            Dim strSql As String
            Dim strSqlWhere As String
            ' A single forward-only reader walks the union result once. Every row becomes one list
            ' item before the reader is closed.
            Dim dr As OleDb.OleDbDataReader

            ' Each of these variables holds the ordinal of an aliased result column, filled by
            ' GetOrdinal after the query runs. nLanguage, nLBMODE and nBarHoleTime lack the Col
            ' suffix but play the same role.
            Dim nModelCol As Integer
            Dim nTypeCol As Integer
            Dim nIDCol As Integer
            Dim nUserCol As Integer
            Dim nSerialNoCol_ As Integer
            Dim nStationCol As Integer
            Dim nDateTimeCol As Integer
            Dim nLoadDateCol As Integer
            Dim nTrendCycleCol As Integer
            Dim nSpanFactorCol As Integer
            Dim nContrastCol As Integer

            Dim nAutoZeroCol As Integer
            Dim nPasswordCol As Integer
            Dim nAlarmTypeCol As Integer
            Dim nAlarmPatternCol As Integer
            Dim nCalReminderCol As Integer
            Dim nCalLimitCol As Integer
            Dim nBumpLimitCol As Integer
            Dim nFuncCol As Integer
            Dim nCalPastDueActCol As Integer
            Dim nDataOverWriteCol As Integer
            Dim nBackLightTimeCol As Integer
            Dim nHCModeCol As Integer
            Dim nIDDisplayCol As Integer
            Dim nLunchBreakCol As Integer
            Dim nAlarmSilenceCol As Integer
            Dim nLogClearCol As Integer
            Dim nLanguage As Integer
            Dim nLBMODE As Integer
            Dim nBarHoleTime As Integer
            Dim nBeepCol As Integer
            Dim nCradleCol As Integer
            Dim nConversionCol As Integer
            Dim nBatteryCol As Integer

            Dim nDateFormatCol As Integer

            ' strPortList grows across all rows as a comma-separated list of the comm ports of
            ' docked detectors. It is searched only after the reader is done, to find cradles that
            ' still need a row of their own.
            Dim strPortList As String
            Dim strGasType As String
            Dim strAlarmPattern As String
            ' dtLeastBumpDateTime is reused for the last bump date and then for the last
            ' calibration date of the same row. Its value only matters right after each
            ' assignment.
            Dim dtLeastBumpDateTime As DateTime
            Dim strLeastBumpDate As String
            Dim strLeastCalDate As String
            Dim strAlarmType As String
            Dim nBumpInterval As Integer
            Dim strCalPassDueAct As String
            Dim strStatus As String
            Dim oBaseDevice As BaseDevice
            Dim strValue As String

            ' These cradle strings come from the live cradle when the detector is docked, or are
            ' set to "----" otherwise. They feed the item text and the first subitems.
            Dim strCradleId As String
            Dim strCradleAddress As String
            Dim strCradleSerialNo As String

            Dim oCradle As BaseCradle
            Dim nStatus As Integer
            Dim nValue As Integer
            ' Both structures are read through their Read member. sSerialNumber gives the cradle
            ' serial text, and sCustomize gives the GX-2012 customize value that is compared with
            ' 1.
            Dim sSerialNumber As BaseCommunication.StructureCommandResponse9
            Dim sCustomize As BaseCommunication.StructureCommandResponse4
            ' nIndex counts from 1 to g_Cradles.Count, while g_Cradles itself is indexed from
            ' zero, so every access subtracts one.
            Dim nIndex As Short
            Dim lvItem As System.Windows.Forms.ListViewItem

            arrSrc = New ArrayList
            ' The selected serial numbers are saved before the list is cleared, so the selection
            ' can be restored after the rebuild at 883.
            For I = 0 To lvwDevice.SelectedIndices.Count - 1
                arrSrc.Add(lvwDevice.SelectedItems(I).SubItems(chdSerialNo.Index).Text)
            Next

            ' Paired with EndUpdate at 896, so the whole rebuild repaints once.
            lvwDevice.BeginUpdate()
            ' After Clear no old item survives. Every row below is built new, so its colour and
            ' selection must be set again from scratch.
            lvwDevice.Items.Clear()

            ' The connection is opened for each refresh and always released in the Finally block,
            ' even when the query or row building throws.
            DB = New General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            ' The inner Try has only a Finally. Errors are not handled here, but the connection is
            ' still disconnected before they reach the outer Catch.
            Try
                ' strSqlWhere starts empty, so when the filter is not used the same empty text is
                ' appended to both halves of the union and changes nothing.
                strSqlWhere = ""

                ' With the checkbox cleared, every detector that has a matching stored record is
                ' listed, whether it is docked or not.
                If chkConnectedDevice.Checked = True Then
                    ' This filter is appended to both halves of the union, after WHERE conditions
                    ' that already exist, so it must start with " AND". It restricts the list to
                    ' detectors currently sitting in a cradle.
                    strSqlWhere = strSqlWhere & _
                                  " AND ("
                    ' The filter terms come from the devices held by the live cradles, not from
                    ' the database, so only detectors docked at this moment can pass.
                    If g_Cradles.Count > 0 Then
                        ' bFlag marks that no OR term has been written yet. It stays True when no
                        ' cradle holds a device, and then a placeholder term keeps the parentheses
                        ' from being empty, which would be invalid SQL.
                        bFlag = True
                        ' Cradles without a device add nothing. Example: two docked detectors give
                        ' " AND ( QD.SERIALNO = x OR QD.SERIALNO = y)", where x and y are the
                        ' values returned by DB.Val2SqlStr for their serial numbers.
                        For Each oCradle In g_Cradles
                            oBaseDevice = oCradle.Device
                            If Not oBaseDevice Is Nothing Then
                                If bFlag = True Then
                                    bFlag = False
                                Else
                                    ' The first term is written without a leading OR and every
                                    ' later term gets one, so the group never starts or ends with
                                    ' an operator.
                                    strSqlWhere = strSqlWhere & " OR"
                                End If
                                ' The serial number passes through DB.Val2SqlStr before it is
                                ' spliced into the SQL text. The finished strSqlWhere is reused
                                ' unchanged in both SELECTs.
                                strSqlWhere = strSqlWhere & _
                                              " QD.SERIALNO = " & DB.Val2SqlStr(oBaseDevice.SerialNo)
                            End If
                        Next
                        If bFlag = True Then
                            strSqlWhere = strSqlWhere & " QD.SERIALNO = 'DummyDummy'"
                        End If
                    Else
                        ' With no cradles at all, the group still needs one condition to stay
                        ' valid SQL.
                        strSqlWhere = strSqlWhere & " QD.SERIALNO = 'DummyDummyDummy'"
                    End If
                    ' The closing parenthesis is added in every filtered case, matching the one
                    ' opened above. The filter is therefore always a single parenthesized
                    ' condition joined with AND to the rest.
                    strSqlWhere = strSqlWhere & _
                                  ")"
                End If

                ' Both SELECTs are joined by UNION ALL, so their columns must stay in the same
                ' order and count. Result column names come from the first SELECT only, which is
                ' why the GetOrdinal calls below use the EAGLE2 aliases. For 2012-family rows, the
                ' SPAN_FACTOR position carries O.BOARD_TYPE, and the -1 literals fill settings
                ' that one table set does not store.
                strSql = "SELECT "
                ' Each half keeps one record per detector. The IDS2 subquery groups by SERIALNO
                ' and takes MAX(ID) among the IDS rows whose LOAD_DATE equals a MAX(LOAD_DATE)
                ' value found by QD2. The comma joins with equality tests act as inner joins, so a
                ' record without a matching SETUP, SETUP2012, FACTORY2012 or OTHER2012 row is left
                ' out. The model conditions decide which half a detector comes from, and ORDER BY
                ' SERIALNO sorts the combined result.
                strSql = strSql & _
                            "QD.ID," & _
                            "QD.TYPE," & _
                            "QD.MODEL," & _
                            "QD.SERIALNO," & _
                            "QD.STATION," & _
                            "QD.[USER]," & _
                            "QD.DATE_TIME," & _
                            "QD.LOAD_DATE," & _
                            "QD.TREND_CYCLE," & _
                            "QD.CRADLE_SERIALNO," & _
                            "S.AUTO_ZERO," & _
                            "S.PASSWORD_ONOFF," & _
                            "S.OXY_ALARM_TYPE," & _
                            "S.ALARM_PATTERN," & _
                            "S.CAL_REMINDER," & _
                            "S.CAL_LIMIT," & _
                            "-1 AS BUMP_LIMIT," & _
                            "-1 AS BUMP_FUNC, " & _
                            "S.CAL_PAST_DUE_ACT," & _
                            "S.OVERWRITE," & _
                            "S.BACKLIGHT_TIME," & _
                            "S.HC_MODE," & _
                            "S.ID_DISP," & _
                            "S.LUNCH_BREAK," & _
                            "S.ALARM_SILENCE, " & _
                            "S.DATA_LOG_CLEAR, " & _
                            "S.LBMODE, " & _
                            "S.CONFIRMATION_BEEP, " & _
                            "S.BATTERY, " & _
                            "S.[LANGUAGE]," & _
                            "S.SPAN_FACTOR," & _
                            "S.CONTRAST," & _
                            "S.BARHOLE_TIME, " & _
                            "S.CONVERSION, " & _
                            "S.DATE_FORMAT " & _
                         " FROM IDS AS QD, " & _
                            "  SETUP AS S," & _
                            "  (SELECT MAX(QD.ID) AS ID, QD.SERIALNO " & _
                            "  FROM IDS AS QD" & _
                            "  INNER JOIN " & _
                            "  (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS QD2 " & _
                            "  ON QD.LOAD_DATE = QD2.MAX_LOAD_DATE" & _
                            "  GROUP BY QD.SERIALNO) AS IDS2 " & _
                         " WHERE " & _
                            "      IDS2.ID = QD.ID" & _
                            "  AND IDS2.ID = S.ID" & _
                            "  AND QD.MODEL = 'EAGLE2'" & _
                            strSqlWhere & _
                         " UNION ALL " & _
                         "SELECT " & _
                            "QD.ID," & _
                            "QD.TYPE," & _
                            "QD.MODEL," & _
                            "QD.SERIALNO," & _
                            "QD.STATION," & _
                            "QD.[USER]," & _
                            "QD.DATE_TIME," & _
                            "QD.LOAD_DATE," & _
                            "QD.TREND_CYCLE," & _
                            "QD.CRADLE_SERIALNO," & _
                            "S.AUTO_ZERO," & _
                            "S.PASSWORD_ONOFF," & _
                            "O.OXY_ALARM_TYPE," & _
                            "F.ALARM_PATTERN," & _
                            "S.CAL_REMINDER," & _
                            "S.CAL_LIMIT," & _
                            "S.BUMP_LIMIT," & _
                            "O.BUMP_FUNC, " & _
                            "S.CAL_PAST_DUE_ACT," & _
                            "S.OVERWRITE," & _
                            "S.BACKLIGHT_TIME," & _
                            "F.HC_MODE," & _
                            "S.ID_DISP," & _
                            "F.LUNCH_BREAK," & _
                            "F.ALARM_SILENCE, " & _
                            "F.DATA_LOG_CLEAR, " & _
                            "F.LBMODE, " & _
                            "S.CONFIRMATION_BEEP, " & _
                            "O.BATTERY, " & _
                            "-1 AS [LANGUAGE]," & _
                            "O.BOARD_TYPE," & _
                            "-1 AS CONTRAST," & _
                            "F.BARHOLE_TIME, " & _
                            "-1 AS CONVERSION, " & _
                            "-1 AS DATE_FORMAT " & _
                         " FROM IDS AS QD, " & _
                            "  SETUP2012 AS S," & _
                            "  FACTORY2012 AS F," & _
                            "  OTHER2012 AS O," & _
                            "  (SELECT MAX(QD.ID) AS ID, QD.SERIALNO " & _
                            "  FROM IDS AS QD" & _
                            "  INNER JOIN " & _
                                "  (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS QD2 " & _
                                "  ON QD.LOAD_DATE = QD2.MAX_LOAD_DATE" & _
                                "  GROUP BY QD.SERIALNO) AS IDS2 " & _
                         " WHERE " & _
                            "      IDS2.ID = QD.ID" & _
                            "  AND IDS2.ID = S.ID" & _
                            "  AND IDS2.ID = F.ID" & _
                            "  AND IDS2.ID = O.ID" & _
                            "  AND (QD.MODEL = 'OX-03' OR QD.MODEL = 'HS-03' OR QD.MODEL = 'CO-03' OR QD.MODEL = 'GP-03' OR QD.MODEL = 'CX-2' OR QD.MODEL = 'GX-2012' OR QD.MODEL = 'GX-2009')" & _
                         strSqlWhere & _
                         " ORDER BY SERIALNO ASC"
                ' Column ordinals are looked up once, before reading, and reused for every row.
                dr = DB.SelectSql(strSql)
                ' GetOrdinal throws when a name is missing from the result. Renaming an alias in
                ' the first SELECT without changing these lookups therefore sends the whole
                ' refresh into the outer Catch.
                nModelCol = dr.GetOrdinal("MODEL")
                nTypeCol = dr.GetOrdinal("TYPE")
                nIDCol = dr.GetOrdinal("ID")
                nSerialNoCol_ = dr.GetOrdinal("SERIALNO")
                nStationCol = dr.GetOrdinal("STATION")
                ' The brackets around USER and LANGUAGE in the SQL only quote those names. The
                ' result columns themselves are named USER and LANGUAGE, which is why they are
                ' looked up without brackets.
                nUserCol = dr.GetOrdinal("USER")
                nDateTimeCol = dr.GetOrdinal("DATE_TIME")
                nLoadDateCol = dr.GetOrdinal("LOAD_DATE")
                nTrendCycleCol = dr.GetOrdinal("TREND_CYCLE")
                nCradleCol = dr.GetOrdinal("CRADLE_SERIALNO")
                ' CONTRAST holds a real value only on EAGLE2 rows. 2012-family rows carry -1 here,
                ' and the display code reads it only in the EAGLE2 case.
                nContrastCol = dr.GetOrdinal("CONTRAST")
                ' This ordinal points at SPAN_FACTOR on EAGLE2 rows and at BOARD_TYPE on
                ' 2012-family rows. Its meaning depends on the row's model, so every use below
                ' checks the model first.
                nSpanFactorCol = dr.GetOrdinal("SPAN_FACTOR")
                nAutoZeroCol = dr.GetOrdinal("AUTO_ZERO")
                nPasswordCol = dr.GetOrdinal("PASSWORD_ONOFF")
                nAlarmTypeCol = dr.GetOrdinal("OXY_ALARM_TYPE")
                nAlarmPatternCol = dr.GetOrdinal("ALARM_PATTERN")
                nCalReminderCol = dr.GetOrdinal("CAL_REMINDER")
                nCalLimitCol = dr.GetOrdinal("CAL_LIMIT")
                ' BUMP_LIMIT and BUMP_FUNC are -1 on EAGLE2 rows, so the per-detector bump
                ' interval below is never taken from them.
                nBumpLimitCol = dr.GetOrdinal("BUMP_LIMIT")
                nFuncCol = dr.GetOrdinal("BUMP_FUNC")
                nCalPastDueActCol = dr.GetOrdinal("CAL_PAST_DUE_ACT")
                nDataOverWriteCol = dr.GetOrdinal("OVERWRITE")
                nBackLightTimeCol = dr.GetOrdinal("BACKLIGHT_TIME")
                ' LANGUAGE, CONVERSION and DATE_FORMAT are -1 on 2012-family rows. Only the EAGLE2
                ' branches below turn these values into text.
                nLanguage = dr.GetOrdinal("LANGUAGE")
                nHCModeCol = dr.GetOrdinal("HC_MODE")
                nIDDisplayCol = dr.GetOrdinal("ID_DISP")
                nLunchBreakCol = dr.GetOrdinal("LUNCH_BREAK")
                nAlarmSilenceCol = dr.GetOrdinal("ALARM_SILENCE")
                nLogClearCol = dr.GetOrdinal("DATA_LOG_CLEAR")
                nLBMODE = dr.GetOrdinal("LBMODE")
                nBarHoleTime = dr.GetOrdinal("BARHOLE_TIME")
                nBeepCol = dr.GetOrdinal("CONFIRMATION_BEEP")
                nConversionCol = dr.GetOrdinal("CONVERSION")
                nBatteryCol = dr.GetOrdinal("BATTERY")
                nDateFormatCol = dr.GetOrdinal("DATE_FORMAT")

                ' Only strPortList accumulates across rows. strStatus is assigned again in both
                ' branches of the docking test for every row.
                strCalPassDueAct = ""
                strPortList = ""
                strStatus = ""
                ' Each row is one detector's chosen record, arriving in serial-number order.
                ' Exactly one list item is built and added for each row.
                While dr.Read
                    ' A non-Nothing result means the detector is docked right now. Otherwise the
                    ' cradle columns show "----" and the status is empty.
                    oBaseDevice = g_Cradles.DeviceBySerialNo(dr.GetValue(nSerialNoCol_))
                    ' For a docked detector, the address, port and status columns come from the
                    ' live cradle and device objects rather than from the stored record.
                    If Not oBaseDevice Is Nothing Then
                        ' The comm port fills the port subitem, and it is the key that is later
                        ' matched against strPortList.
                        strCradleId = oBaseDevice.Cradle.CommPort
                        sSerialNumber = oBaseDevice.Cradle.SerialNumber
                        ' Trim removes any padding around the serial text that the cradle reports.
                        strCradleSerialNo = Trim(sSerialNumber.Read)
                        ' strCradleAddress holds the cradle address, left-padded to
                        ' two characters. Address 3 becomes " 3", so the item text "[ 3]" sorts
                        ' before "[12]" when the list is sorted by text at 865.
                        strCradleAddress = CType(oBaseDevice.Cradle.Address, String).PadLeft(2, " "c)
                        ' GetStatusStr turns the live device status into the text shown after the
                        ' address on the first line of the item.
                        strStatus = GetStatusStr(oBaseDevice.Status)
                        ' The trailing comma separates ports in the list searched at 793.
                        strPortList = strPortList & strCradleId & ","
                    Else
                        strCradleAddress = "----"
                        strCradleId = "----"
                        strCradleSerialNo = "----"
                        strStatus = ""
                    End If
                    If Not oBaseDevice Is Nothing Then
                        ' The icon index depends on the cradle status (STS_ERROR, STS_FAILURE, or
                        ' anything else) and then on the model. GX-2012 also splits on its
                        ' Customize value.
                        If oBaseDevice.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                            Select Case oBaseDevice.Model
                                Case "EAGLE2"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 17)
                                Case "GX-2012"
                                    ' The assignment converts the BaseDevice reference to GX2012.
                                    ' A device whose Model is "GX-2012" must therefore be a GX2012
                                    ' object, or an InvalidCastException ends the refresh in the
                                    ' outer Catch.
                                    Dim oGX2012 As GX2012 = oBaseDevice
                                    sCustomize = oGX2012.Customize
                                    ' A Customize.Read of 1 picks the second GX-2012 icon in each
                                    ' status group: 27 instead of 23 here, 26 instead of 22 for
                                    ' STS_FAILURE, and 25 instead of 21 otherwise.
                                    If sCustomize.Read = 1 Then
                                        lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 27)
                                    Else
                                        lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 23)
                                    End If

                                Case "GX-2009"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 13)
                                Case "CX-2"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 33)
                                ' This case tests the live device's Model. It accepts "03-Series"
                                ' as well as the four individual 03 model names.
                                Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 39)
                                ' Unknown live models use the EAGLE2 icon of the same status
                                ' group: 17 here, 16 for STS_FAILURE and 15 otherwise.
                                Case Else
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 17)
                            End Select
                        ElseIf oBaseDevice.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then
                            Select Case oBaseDevice.Model
                                Case "EAGLE2"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 16)
                                Case "GX-2012"
                                    Dim oGX2012 As GX2012 = oBaseDevice
                                    sCustomize = oGX2012.Customize
                                    If sCustomize.Read = 1 Then
                                        lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 26)
                                    Else
                                        lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 22)
                                    End If

                                Case "GX-2009"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 12)
                                Case "CX-2"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 32)
                                Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 38)
                                Case Else
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 16)
                            End Select
                        Else
                            Select Case oBaseDevice.Model
                                Case "EAGLE2"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 15)
                                Case "GX-2012"
                                    Dim oGX2012 As GX2012 = oBaseDevice
                                    sCustomize = oGX2012.Customize
                                    If sCustomize.Read = 1 Then
                                        lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 25)
                                    Else
                                        lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 21)
                                    End If

                                Case "GX-2009"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 11)
                                Case "CX-2"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 31)
                                Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 37)
                                Case Else
                                    lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 15)
                            End Select
                        End If
                    Else
                        ' For detectors not in a cradle, the icon depends only on the stored
                        ' model.
                        Select Case dr.GetValue(nModelCol)
                            Case "EAGLE2"
                                lvItem = New System.Windows.Forms.ListViewItem("", 14)
                            Case "GX-2012"
                                ' For a GX-2012 row, SPAN_FACTOR holds O.BOARD_TYPE because of the
                                ' union's column order. A value of 1 selects the other icon set
                                ' and the "Gas Tracer" label at 481, which matches the
                                ' Customize.Read = 1 test used for docked devices.
                                If dr.GetValue(nSpanFactorCol) = 1 Then
                                    lvItem = New System.Windows.Forms.ListViewItem("", 24)
                                Else
                                    lvItem = New System.Windows.Forms.ListViewItem("", 20)
                                End If

                            Case "GX-2009"
                                lvItem = New System.Windows.Forms.ListViewItem("", 10)
                            Case "CX-2"
                                ' The text passed to the constructor does not matter, because
                                ' .Text is overwritten below for every row. For undocked rows
                                ' strCradleId is "----" anyway.
                                lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 30)
                            Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                lvItem = New System.Windows.Forms.ListViewItem(strCradleId, 36)
                            Case Else
                                ' Stored models not named above get the EAGLE2 undocked icon, 14.
                                lvItem = New System.Windows.Forms.ListViewItem("", 14)
                        End Select
                    End If
                    ' The bump due date is the last bump plus the interval in days. If no bump is
                    ' recorded (1/1/1900 is the "none" value), the last calibration date is used
                    ' instead. If neither exists, the cell stays empty. Example: a bump 10 days
                    ' ago with a 30-day interval shows a due date 20 days ahead.
                    dtLeastBumpDateTime = LeastBumpDate(dr.GetValue(nSerialNoCol_))
                    ' EAGLE2 rows carry -1 as BUMP_FUNC, so they always use the global
                    ' g_Setting.BumpTestInterval. Only rows with BUMP_FUNC = 1 use their own
                    ' BUMP_LIMIT.
                    If dr.GetValue(nFuncCol) = 1 Then
                        ' Example: a 2012-family row with BUMP_FUNC 1 and BUMP_LIMIT 30, last
                        ' bumped on 1 January, shows 31 January as its bump due date.
                        nBumpInterval = CType(dr.GetValue(nBumpLimitCol), Integer)
                    Else
                        nBumpInterval = g_Setting.BumpTestInterval
                    End If
                    If dtLeastBumpDateTime <> #1/1/1900# Then
                        ' Format with "Short Date" uses the current culture. The same date may
                        ' therefore read day-first or month-first depending on system settings.
                        strLeastBumpDate = Format(dtLeastBumpDateTime.AddDays(nBumpInterval), "Short Date")
                    Else
                        ' Example of the fallback: with no bump recorded, a last calibration on 1
                        ' March and an interval of 30 days, the bump column shows 31 March.
                        dtLeastBumpDateTime = LeastCalDate(dr.GetValue(nSerialNoCol_))
                        If dtLeastBumpDateTime <> #1/1/1900# Then
                            strLeastBumpDate = Format(dtLeastBumpDateTime.AddDays(nBumpInterval), "Short Date")
                        Else
                            ' An empty string leaves the bump column blank instead of showing "-".
                            strLeastBumpDate = ""
                        End If
                    End If
                    ' dtLeastBumpDateTime is reused here for the last calibration date. The
                    ' calibration due date is that date plus CAL_LIMIT days.
                    dtLeastBumpDateTime = LeastCalDate(dr.GetValue(nSerialNoCol_))
                    If dtLeastBumpDateTime <> #1/1/1900# Then
                        ' Example: a last calibration on 1 March with CAL_LIMIT 180 gives a due
                        ' date of 28 August. strLeastCalDate also drives the row colour further
                        ' down.
                        strLeastCalDate = Format(dtLeastBumpDateTime.AddDays(dr.GetValue(nCalLimitCol)), "Short Date")
                    Else
                        strLeastCalDate = ""
                    End If
                    ' The OXY_ALARM_TYPE coding is inverted for CX-2: 0 means L-LL there, while
                    ' for every other model 1 means L-LL. A NULL value shows "-".
                    If Not dr.IsDBNull(nAlarmTypeCol) Then
                        ' Example: a stored 0 shows "L-LL" for a CX-2 but "L-H" for an EAGLE2.
                        If dr.GetValue(nModelCol) = "CX-2" Then
                            If dr.GetValue(nAlarmTypeCol) = 0 Then
                                strAlarmType = "L-LL"
                            Else
                                strAlarmType = "L-H"
                            End If
                        Else
                            If dr.GetValue(nAlarmTypeCol) = 1 Then
                                strAlarmType = "L-LL"
                            Else
                                strAlarmType = "L-H"
                            End If
                        End If
                    Else
                        strAlarmType = "-"
                    End If
                    ' The HC_MODE gas type applies only to these models, and code 0 has a
                    ' different text for EAGLE2. NULL shows empty, codes outside 0 to 3 show "-",
                    ' and other models show "---".
                    If dr.GetValue(nModelCol) = "GX-2012" Or dr.GetValue(nModelCol) = "Gas Tracer" Or dr.GetValue(nModelCol) = "EAGLE2" Then
                        ' NULL is tested before CInt, because CInt cannot convert DBNull.
                        If Not dr.IsDBNull(nHCModeCol) Then
                            Select Case CInt(dr.GetValue(nHCModeCol))
                                Case 0
                                    ' Example: HC_MODE 0 shows the String201 text for an EAGLE2
                                    ' and the String513 text for a GX-2012. Codes 1 to 3 use the
                                    ' same texts for both models.
                                    If dr.GetValue(nModelCol) = "EAGLE2" Then
                                        strGasType = g_ClsAppMessage.GetMessage("String201")
                                    Else
                                        strGasType = g_ClsAppMessage.GetMessage("String513")
                                    End If
                                Case 1
                                    strGasType = g_ClsAppMessage.GetMessage("String202")
                                Case 2
                                    strGasType = g_ClsAppMessage.GetMessage("String203")
                                Case 3
                                    strGasType = g_ClsAppMessage.GetMessage("String204")
                                Case Else
                                    strGasType = "-"
                            End Select
                        Else
                            strGasType = ""
                        End If
                    Else
                        strGasType = "---"
                    End If
                    ' A NULL alarm pattern leaves the column empty, so Bool2OnOff is never given
                    ' DBNull here.
                    If Not dr.IsDBNull(nAlarmPatternCol) Then
                        If dr.GetValue(nModelCol) = "EAGLE2" Then
                            ' For EAGLE2 the alarm pattern flag is inverted: a stored 0 is shown
                            ' as ON. Other models pass the stored value straight to Bool2OnOff.
                            strAlarmPattern = g_ClsStringHandler.Bool2OnOff(IIf(dr.GetValue(nAlarmPatternCol) = 0, True, False))
                        Else
                            ' Other models hand the raw stored value to Bool2OnOff, so the same
                            ' stored number can read differently for EAGLE2 and for the other
                            ' models.
                            strAlarmPattern = g_ClsStringHandler.Bool2OnOff(dr.GetValue(nAlarmPatternCol))
                        End If
                    Else
                        strAlarmPattern = ""
                    End If
                    If Not dr.IsDBNull(nCalPastDueActCol) Then
                        ' Only codes 0, 1 and 2 have texts.
                        Select Case CInt(dr.GetValue(nCalPastDueActCol))
                            Case 0
                                strCalPassDueAct = g_ClsAppMessage.GetMessage("String221")
                            Case 1
                                strCalPassDueAct = g_ClsAppMessage.GetMessage("String222")
                            Case 2
                                strCalPassDueAct = g_ClsAppMessage.GetMessage("String223")
                        End Select
                    Else
                        ' A NULL past-due action leaves that column empty.
                        strCalPassDueAct = ""
                    End If
                    If Not oBaseDevice Is Nothing Then
                        If oBaseDevice.Status = BaseDevice.EnumStatus.BumpStandby Or _
                                oBaseDevice.Status = BaseDevice.EnumStatus.Bump Or _
                                oBaseDevice.Status = BaseDevice.EnumStatus.CalibrationStandby Or _
                                oBaseDevice.Status = BaseDevice.EnumStatus.Calibration Then
                            bFormOpen = True
                        End If
                    End If
                    ' lvItem always comes from one of the icon branches above, since every Select
                    ' Case there ends with a Case Else.
                    With lvItem
                        ' The item text has two lines: the padded address and status, then the
                        ' detector serial number.
                        .Text = "[" & strCradleAddress & "] " & strStatus & vbCrLf & dr.GetValue(nSerialNoCol_)
                        ' Subitems are added positionally, so their order must follow the column
                        ' order. Values are read back by column index, for example
                        ' chdSerialNo.Index at 92 and 884.
                        .SubItems.Add(strCradleAddress)
                        .SubItems.Add(dr.GetValue(nSerialNoCol_))
                        ' For undocked detectors the port column shows "----".
                        .SubItems.Add(strCradleId)
                        ' Stored model names outside this list show "-". A GX-2012 can show a
                        ' different label, chosen by the same board-type test that picks its icon.
                        Select Case dr.GetValue(nModelCol)
                            Case "EAGLE2"
                                .SubItems.Add("EAGLE2")
                            Case "GX-2012"
                                If dr.GetValue(nSpanFactorCol) = 1 Then
                                    .SubItems.Add("Gas Tracer")
                                Else
                                    .SubItems.Add("GX-2012")
                                End If
                            Case "GX-2009"
                                .SubItems.Add("GX-2009")
                            Case "CX-2"
                                .SubItems.Add("CX-2")
                            Case "GP-03"
                                .SubItems.Add("GP-03")
                            Case "HS-03"
                                .SubItems.Add("HS-03")
                            Case "CO-03"
                                .SubItems.Add("CO-03")
                            Case "OX-03"
                                .SubItems.Add("OX-03")
                            Case Else
                                .SubItems.Add("-")
                        End Select
                        ' Empty placeholder column kept so the later subitems stay aligned with
                        ' their headers.
                        .SubItems.Add("")
                        .SubItems.Add(dr.GetValue(nStationCol))
                        .SubItems.Add(dr.GetValue(nUserCol))
                        ' Format with "G" gives the general date and long time in the current
                        ' culture. LOAD_DATE below is formatted the same way.
                        .SubItems.Add(Format(dr.GetValue(nDateTimeCol), "G"))
                        ' TYPE = -1 rows show "-" in every settings column. Otherwise each model
                        ' fills its own subset, and "---" marks settings the model does not have.
                        If dr.GetValue(nTypeCol) <> -1 Then
                            ' The first five settings cells are the values prepared above, in
                            ' header order: bump due, calibration due, alarm type, gas type and
                            ' alarm pattern.
                            .SubItems.Add(strLeastBumpDate)
                            .SubItems.Add(strLeastCalDate)
                            .SubItems.Add(strAlarmType)
                            .SubItems.Add(strGasType)
                            .SubItems.Add(strAlarmPattern)
                            ' CX-2 rows show "---" for the calibration limit and trend cycle. For
                            ' the other models, DBNull2NullStr turns a NULL into text.
                            If dr.GetValue(nModelCol) <> "CX-2" Then
                                .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(nCalLimitCol)))
                                .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(nTrendCycleCol)))
                            Else
                                .SubItems.Add("---")
                                .SubItems.Add("---")
                            End If
                            ' Among the models the query can return, this test passes only for
                            ' EAGLE2 and GX-2012 rows, so only those two show the ID display
                            ' setting.
                            If dr.GetValue(nModelCol) <> "GX-2009" And _
                                    dr.GetValue(nModelCol) <> "CX-2" And _
                                    dr.GetValue(nModelCol) <> "GP-03" And _
                                    dr.GetValue(nModelCol) <> "HS-03" And _
                                    dr.GetValue(nModelCol) <> "CO-03" And _
                                    dr.GetValue(nModelCol) <> "OX-03" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nIDDisplayCol)))
                            Else
                                .SubItems.Add("---")
                            End If
                            ' CX-2 shows neither the calibration reminder nor the past-due action
                            ' text prepared above.
                            If dr.GetValue(nModelCol) <> "CX-2" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nCalReminderCol)))
                                .SubItems.Add(strCalPassDueAct)
                            Else
                                .SubItems.Add("---")
                                .SubItems.Add("---")
                            End If
                            If dr.GetValue(nModelCol) <> "GX-2009" And _
                                    dr.GetValue(nModelCol) <> "CX-2" And _
                                    dr.GetValue(nModelCol) <> "GP-03" And _
                                    dr.GetValue(nModelCol) <> "HS-03" And _
                                    dr.GetValue(nModelCol) <> "CO-03" And _
                                    dr.GetValue(nModelCol) <> "OX-03" Then
                                ' Lunch break and alarm silence follow the same rule as ID
                                ' display, so they are shown only for EAGLE2 and GX-2012.
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nLunchBreakCol)))
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nAlarmSilenceCol)))
                            Else
                                .SubItems.Add("---")
                                .SubItems.Add("---")
                            End If
                            If dr.GetValue(nModelCol) <> "CX-2" Then
                                ' Data overwrite is shown for every model except CX-2.
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nDataOverWriteCol)))
                            Else
                                .SubItems.Add("---")
                            End If

                            If dr.GetValue(nModelCol) <> "GX-2009" And _
                            dr.GetValue(nModelCol) <> "CX-2" And _
                            dr.GetValue(nModelCol) <> "GP-03" And _
                            dr.GetValue(nModelCol) <> "HS-03" And _
                            dr.GetValue(nModelCol) <> "CO-03" And _
                            dr.GetValue(nModelCol) <> "OX-03" Then
                                ' Data log clear also follows the EAGLE2 and GX-2012 rule.
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nLogClearCol)))
                            Else
                                .SubItems.Add("---")
                            End If

                            ' Only EAGLE2 has a real contrast value. The known 2012-family models
                            ' show "---", and any other stored model shows "-".
                            Select Case dr.GetValue(nModelCol)
                                Case "EAGLE2"
                                    .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(nContrastCol)))
                                Case "GX-2012"
                                    .SubItems.Add("---")
                                Case "GX-2009"
                                    .SubItems.Add("---")
                                Case "CX-2"
                                    .SubItems.Add("---")
                                Case "GP-03"
                                    .SubItems.Add("---")
                                Case "HS-03"
                                    .SubItems.Add("---")
                                Case "CO-03"
                                    .SubItems.Add("---")
                                Case "OX-03"
                                    .SubItems.Add("---")
                                Case Else
                                    .SubItems.Add("-")
                            End Select
                            ' Backlight time is shown for every model except GX-2009, including
                            ' CX-2 and the 03 models.
                            If dr.GetValue(nModelCol) <> "GX-2009" Then
                                .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dr.GetValue(nBackLightTimeCol)))
                            Else
                                .SubItems.Add("---")
                            End If
                            Select Case dr.GetValue(nModelCol)
                                Case "EAGLE2"
                                    ' The language text is looked up by a key computed from the
                                    ' stored code. For example, language 2 gives "String230".
                                    .SubItems.Add(g_ClsAppMessage.GetMessage("String" & CStr(228 + dr.GetValue(nLanguage))))
                                ' Non-EAGLE2 rows carry a LANGUAGE of -1, which would give the key
                                ' String227 if it reached the lookup. This model switch keeps
                                ' those rows away from the lookup.
                                Case "GX-2012"
                                    .SubItems.Add("---")
                                Case "GX-2009"
                                    .SubItems.Add("---")
                                Case "CX-2"
                                    .SubItems.Add("---")
                                Case "GP-03"
                                    .SubItems.Add("---")
                                Case "HS-03"
                                    .SubItems.Add("---")
                                Case "CO-03"
                                    .SubItems.Add("---")
                                Case "OX-03"
                                    .SubItems.Add("---")
                                Case Else
                                    .SubItems.Add("-")
                            End Select
                            ' Auto zero is shown for every model except CX-2.
                            If dr.GetValue(nModelCol) <> "CX-2" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nAutoZeroCol)))
                            Else
                                .SubItems.Add("---")
                            End If
                            Select Case dr.GetValue(nModelCol)
                                Case "EAGLE2"
                                    ' For EAGLE2 this column is SPAN_FACTOR. For 2012-family rows
                                    ' the same ordinal holds BOARD_TYPE, so only EAGLE2 shows it
                                    ' here.
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nSpanFactorCol)))
                                Case "GX-2012"
                                    .SubItems.Add("---")
                                Case "GX-2009"
                                    .SubItems.Add("---")
                                Case "CX-2"
                                    .SubItems.Add("---")
                                Case "GP-03"
                                    .SubItems.Add("---")
                                Case "HS-03"
                                    .SubItems.Add("---")
                                Case "CO-03"
                                    .SubItems.Add("---")
                                Case "OX-03"
                                    .SubItems.Add("---")
                                Case Else
                                    .SubItems.Add("-")
                            End Select
                            ' Password on/off is shown for every model, with no "---" case.
                            .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(nPasswordCol)))
                            ' strValue is cleared before the LBMODE cell and then reused for the
                            ' bar-hole time and beep cells.
                            strValue = ""
                            If dr.GetValue(nModelCol) <> "GX-2009" And _
                                    dr.GetValue(nModelCol) <> "CX-2" And _
                                    dr.GetValue(nModelCol) <> "GP-03" And _
                                    dr.GetValue(nModelCol) <> "HS-03" And _
                                    dr.GetValue(nModelCol) <> "CO-03" And _
                                    dr.GetValue(nModelCol) <> "OX-03" Then
                                ' LBMODE codes 0 to 3 map to fixed labels. The models excluded
                                ' above do not have this setting.
                                Select Case dr.GetValue(nLBMODE)
                                    ' Example: LBMODE 3 shows "BH & LC".
                                    Case 0
                                        strValue = "OFF"
                                    Case 1
                                        strValue = "LEAK CHECK ONLY"
                                    Case 2
                                        strValue = "BAR HOLE ONLY"
                                    Case 3
                                        strValue = "BH & LC"
                                End Select
                            Else
                                strValue = "---"
                            End If
                            .SubItems.Add(strValue)
                            If dr.GetValue(nModelCol) <> "GX-2009" And _
                                    dr.GetValue(nModelCol) <> "CX-2" And _
                                    dr.GetValue(nModelCol) <> "GP-03" And _
                                    dr.GetValue(nModelCol) <> "HS-03" And _
                                    dr.GetValue(nModelCol) <> "CO-03" And _
                                    dr.GetValue(nModelCol) <> "OX-03" Then
                                ' Bar-hole time codes 0, 1 and 2 are shown as 30, 45 and 60.
                                Select Case dr.GetValue(nBarHoleTime)
                                    ' Example: a bar-hole code of 1 shows "45".
                                    Case 0
                                        strValue = CStr(30)
                                    Case 1
                                        strValue = CStr(45)
                                    Case 2
                                        strValue = CStr(60)
                                End Select
                            Else
                                strValue = "---"
                            End If
                            .SubItems.Add(strValue)
                            Select Case dr.GetValue(nModelCol)
                                Case "EAGLE2"
                                    ' This looks up the CONVERSION ordinal again for each row. It
                                    ' gives the same index that nConversionCol already holds.
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dr.GetValue(dr.GetOrdinal("CONVERSION"))))
                                Case "GX-2012"
                                    .SubItems.Add("---")
                                Case "GX-2009"
                                    .SubItems.Add("---")
                                Case "CX-2"
                                    .SubItems.Add("---")
                                Case "GP-03"
                                    .SubItems.Add("---")
                                Case "HS-03"
                                    .SubItems.Add("---")
                                Case "CO-03"
                                    .SubItems.Add("---")
                                Case "OX-03"
                                    .SubItems.Add("---")
                                Case Else
                                    .SubItems.Add("-")
                            End Select
                            Select Case dr.GetValue(nModelCol)
                                Case "EAGLE2"
                                    ' Example: a beep code of 2 on an EAGLE2 shows "BEEP ONLY".
                                    Select Case dr.GetValue(nBeepCol)
                                        Case 0
                                            strValue = "OFF"
                                        Case 1
                                            strValue = "LIGHT ONLY"
                                        Case 2
                                            strValue = "BEEP ONLY"
                                        Case 3
                                            strValue = "LIGHT & BEEP"
                                    End Select
                                    .SubItems.Add(strValue)
                                Case "GX-2012"
                                    ' For GX-2012, any nonzero beep code is shown as ON, while
                                    ' EAGLE2 distinguishes four codes.
                                    .SubItems.Add(IIf(dr.GetValue(nBeepCol) = 0, "OFF", "ON"))
                                Case "GX-2009"
                                    .SubItems.Add("---")
                                Case "CX-2"
                                    .SubItems.Add("---")
                                Case "GP-03"
                                    .SubItems.Add("---")
                                Case "HS-03"
                                    .SubItems.Add("---")
                                Case "CO-03"
                                    .SubItems.Add("---")
                                Case "OX-03"
                                    .SubItems.Add("---")
                                Case Else
                                    .SubItems.Add("-")
                            End Select
                            ' A battery code of 0 is shown as ALKALINE, and any other value as
                            ' Ni-MH.
                            .SubItems.Add(IIf(dr.GetValue(nBatteryCol) = 0, "ALKALINE", "Ni-MH"))
                            Select Case dr.GetValue(nModelCol)
                                Case "EAGLE2"
                                    ' A date-format code of 0 is shown as MM/DD/YYYY, and any
                                    ' other value as DD/MM/YYYY.
                                    .SubItems.Add(IIf(dr.GetValue(nDateFormatCol) = 0, "MM/DD/YYYY", "DD/MM/YYYY"))
                                Case "GX-2012"
                                    .SubItems.Add("---")
                                Case "GX-2009"
                                    .SubItems.Add("---")
                                Case "CX-2"
                                    .SubItems.Add("---")
                                Case "GP-03"
                                    .SubItems.Add("---")
                                Case "HS-03"
                                    .SubItems.Add("---")
                                Case "CO-03"
                                    .SubItems.Add("---")
                                Case "OX-03"
                                    .SubItems.Add("---")
                                Case Else
                                    .SubItems.Add("-")
                            End Select
                            ' The load date and record ID close the row. The ID is the one that
                            ' IDS2 chose for this detector.
                            .SubItems.Add(Format(dr.GetValue(nLoadDateCol), "G"))
                            .SubItems.Add(dr.GetValue(nIDCol))

                        Else
                            ' The bump and calibration dates computed above are not shown on these
                            ' rows, but strLeastCalDate still decides the row colour below.
                            .SubItems.Add("-")    ' Least Bump Date
                            .SubItems.Add("-")    ' Least cal Date
                            .SubItems.Add("-")    ' Alarm Type
                            .SubItems.Add("-")    ' Gas Type
                            .SubItems.Add("-")    ' Alarm Pattern
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                        End If
                        ' The colour test sits outside the TYPE check, so it also applies to rows
                        ' whose settings show "-".
                        If strLeastCalDate <> "" Then
                            ' The row turns orange once Now is within ReCalibrationNotice days of
                            ' the calibration due date, and red once the due date has passed. The
                            ' red test comes second so it overrides orange. Example: with a notice
                            ' of 7 days, a due date 3 days ahead gives orange, and yesterday gives
                            ' red. The date is parsed back from the short-date string built at
                            ' 398, so both steps use the same culture.
                            If Now > CDate(strLeastCalDate).AddDays(-g_Setting.ReCalibrationNotice) Then
                                lvItem.BackColor = Color.Orange
                            End If
                            If Now > CDate(strLeastCalDate) Then
                                lvItem.BackColor = Color.Red
                            End If
                        End If
                    End With
                    ' Each finished item goes straight into the list. The final order is set later
                    ' by Sort, not by the order of insertion.
                    lvwDevice.Items.Add(lvItem)
                    ' Refresh is called after every row, inside the BeginUpdate block.
                    lvwDevice.Refresh()
                End While
                ' The reader is closed before the cradle pass. The connection stays open until the
                ' Finally block.
                dr.Close()

                ' This second pass reads only the live cradles, not the database. Example: with
                ' strPortList "COM3,COM5," the search text is ",COM3,COM5,", so a cradle on COM5
                ' is skipped and one on COM4 gets a row. The commas on both sides stop COM3 from
                ' matching inside COM13.
                For nIndex = 1 To g_Cradles.Count
                    ' strPortList lists the comm ports of cradles whose device produced a row.
                    ' Any cradle whose port is not found in that list gets its own idle row, with
                    ' "-" in the device columns. g_Cradles is zero-based, hence nIndex - 1.
                    If InStr("," & strPortList, "," & g_Cradles(nIndex - 1).CommPort & ",") = 0 Then
                        ' The icon for an idle cradle depends on STS_ERROR versus any other status
                        ' and on the cradle model.
                        If g_Cradles(nIndex - 1).CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                            ' SDM-2012 and any other cradle model share icons 19 and 18. Only
                            ' SDM-E2 has its own icons, 7 and 4.
                            Select Case g_Cradles(nIndex - 1).Model
                                Case "SDM-E2"
                                    lvItem = New System.Windows.Forms.ListViewItem("", 7)
                                Case "SDM-2012"
                                    lvItem = New System.Windows.Forms.ListViewItem("", 19)
                                Case Else
                                    lvItem = New System.Windows.Forms.ListViewItem("", 19)
                            End Select
                        Else
                            Select Case g_Cradles(nIndex - 1).Model
                                Case "SDM-E2"
                                    lvItem = New System.Windows.Forms.ListViewItem("", 4)
                                Case "SDM-2012"
                                    lvItem = New System.Windows.Forms.ListViewItem("", 18)
                                Case Else
                                    lvItem = New System.Windows.Forms.ListViewItem("", 18)
                            End Select
                        End If
                        With lvItem
                            ' The address is not padded here, unlike the device rows at 282.
                            .Text = "[" & CType(g_Cradles(nIndex - 1).Address, String) & "]"
                            .SubItems.Add(CType(g_Cradles(nIndex - 1).Address, String))
                            ' "-" goes where a detector row has its serial number.
                            .SubItems.Add("-")
                            ' The comm port fills the same column as on docked detector rows.
                            .SubItems.Add(g_Cradles(nIndex - 1).CommPort)
                            ' The cradle's own model name goes into the model column.
                            .SubItems.Add(g_Cradles(nIndex - 1).Model)
                            ' Every remaining column of an idle cradle row is filled with "-".
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                        End With
                        ' Idle cradle rows are added after all detector rows, and the sort that
                        ' follows places them.
                        lvwDevice.Items.Add(lvItem)
                    End If
                Next
            Finally
                ' DB is assigned before the inner Try. Disconnect therefore runs whether the query
                ' succeeded or threw.
                If Not DB Is Nothing Then
                    DB.Disconnect()
                    DB = Nothing
                End If
            End Try
            ' The status display is refreshed after all rows exist, so it covers the idle cradle
            ' rows too.
            Call RefreshDeviceListStatus()
            ' Sorts by item text, which starts with the bracketed cradle address.
            lvwDevice.Sorting = System.Windows.Forms.SortOrder.Ascending
            lvwDevice.AutoArrange = True
            ' The sort runs after the connection is closed and before the selection is restored.
            ' Restoring the selection does not depend on row order.
            lvwDevice.Sort()

            ' bChildForm starts False, and the loop below can only set it to True.
            bChildForm = False
            ' CommandEnable(-1) is called only when a frmConfig or frmStatus form owned by this
            ' form is open.
            For Each frmChildForm In OwnedForms
                ' Either form type is enough. Or evaluates both TypeOf tests, which has no side
                ' effects here.
                If TypeOf frmChildForm Is frmConfig Or TypeOf frmChildForm Is frmStatus Then
                    bChildForm = True
                End If
            Next

            If bChildForm = True Then
                Call CommandEnable(-1)
            End If

            For Each lvi As ListViewItem In lvwDevice.Items
                ' The selection is restored by comparing the serial-number column text, not item
                ' identity, because every item was recreated.
                For I = 1 To arrSrc.Count
                    ' Example: if serials A1 and B2 were selected, the rebuilt rows with those
                    ' serial texts are selected again. A saved serial that no longer appears in
                    ' the list is ignored.
                    If arrSrc(I - 1) = lvi.SubItems(chdSerialNo.Index).Text Then
                        lvi.Selected = True
                        ' Exit For leaves only the inner loop. The outer loop moves on to the next
                        ' item.
                        Exit For
                    End If
                Next
            Next
            ' The saved serial texts are no longer needed once the selection has been restored.
            arrSrc = Nothing

            ' Column 0 is hidden by giving it zero width. The others use the ListView auto-size
            ' value -2, applied after all rows are added.
            lvwDevice.Columns(0).Width = 0
            ' The loop starts at 1, so column 0 keeps the zero width set just above.
            For nColIndex = 1 To lvwDevice.Columns.Count - 1
                lvwDevice.Columns(nColIndex).Width = -2
            Next
            ' EndUpdate closes the BeginUpdate. The list then repaints once with all rows, the
            ' sort order and the new widths.
            lvwDevice.EndUpdate()
            lvwDevice.Refresh()

            ' The cursor is reset only on this success path. The Catch block leaves it unchanged.
            Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As Exception
            ' EndUpdate here balances BeginUpdate when the failure came after it. Rows added
            ' before the error stay in the list.
            lvwDevice.EndUpdate()
            ' Any failure is logged with its stack trace, and the user sees only the generic
            ' Message000 text.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Dim strTmp As String
            strTmp = g_ClsAppMessage.GetMessage("Message000")
            ' The message box uses Application.ProductName as its title and shows the error icon
            ' with a single OK button.
            MessageBox.Show(strTmp, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub


End Class
