' Drives the main form's device list view and the per-model device windows opened from it.
' RefreshDeviceListStatus moves onto the UI thread and rewrites each row's status text from the
' live devices and cradles held in g_Cradles. GetStatusStr and GetCradleStr turn status codes into
' localized messages for that text. Double-click, the Open menu item and Enter all go to
' ShowDeviceForm, which picks a window class by the row's model text. It reuses an open window
' found by the GetDeviceFormBySerialNo lookups, which can find it because each new window is
' registered with AddOwnedForm. DeleteDevice gathers the stored IDs of the selected, disconnected
' devices and removes their rows from the device tables inside one transaction.
Imports DockingE2.General

Imports System.Data.OleDb

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Member"

#End Region

    ''' <summary>
    ''' Callable from any thread. When the caller is not on the thread that owns the form, Invoke
    ''' runs the refresh on the UI thread and blocks until it finishes, because list view items may
    ''' only be changed from that thread.
    ''' </summary>
    Public Sub RefreshDeviceListStatus()
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateNone(AddressOf RefreshDeviceListStatus_))
        Else
            RefreshDeviceListStatus_()
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the status column and the first column of each existing row; it adds or removes no
    ''' rows. Rows are matched to live objects by the text in their serial and port columns. A row
    ''' whose device is connected shows the device status, a row with only a cradle shows the cradle
    ''' error text, and a row with neither keeps its old text.
    ''' </summary>
    Public Sub RefreshDeviceListStatus_()
        Try
            Dim lvi As ListViewItem
            Dim strPort As String
            Dim strSerial As String
            Dim strTemp As String
            Dim dev As BaseDevice
            Dim crd As BaseCradle
            Dim strStatus As String

            ' BeginUpdate stops the list view from repainting after each subitem change, and
            ' EndUpdate below repaints once at the end.
            lvwDevice.BeginUpdate()
            For Each lvi In lvwDevice.Items
                strSerial = lvi.SubItems(Me.chdSerialNo.Index).Text
                strPort = lvi.SubItems(Me.chdCOMM.Index).Text
                ' Both lookups go by the row's text, so a row for a device that is stored but not
                ' currently connected gets Nothing here.
                dev = g_Cradles.DeviceBySerialNo(strSerial)
                crd = g_Cradles.CradleByPort(strPort)
                If Not dev Is Nothing Then
                    strStatus = GetStatusStr(dev.Status)
                    lvi.SubItems(Me.chdStatus.Index).Text = strStatus
                    ' Worked example: cradle address 3 pads to " 3". A device in Download status
                    ' then shows "[ 3] ", the Download message, a line break and the serial. For
                    ' Available the status text is empty, leaving "[ 3] " and then the serial.
                    strTemp = CStr(crd.Address).PadLeft(2, " "c)
                    lvi.SubItems(0).Text = "[" + strTemp + "] " + strStatus + vbNewLine + strSerial
                Else
                    ' "----" in the port column marks a row with no port, so no cradle lookup is
                    ' made and the row's text stays as it is.
                    If strPort <> "----" Then
                        crd = g_Cradles.CradleByPort(strPort)
                        If Not crd Is Nothing Then
                            strStatus = GetCradleStr(crd.CradleErrString)
                            lvi.SubItems(Me.chdStatus.Index).Text = strStatus
                            strTemp = CStr(crd.Address).PadLeft(2, " "c)
                            ' Unlike the device case, the serial is not appended. A cradle-only
                            ' row shows just the address and the cradle error text, for example
                            ' "[12] " plus the NoDSU message, or "[12] " alone when there is no
                            ' error.
                            lvi.SubItems(0).Text = "[" + strTemp + "] " + strStatus
                        End If
                    End If
                End If
            Next

            ' A width of -2 makes the list view size the column to fit both its header and the
            ' longest status text just written.
            lvwDevice.Columns(Me.chdStatus.Index).Width = -2
            lvwDevice.EndUpdate()
            lvwDevice.Refresh()
        Catch ex As Exception
            ' Any failure is logged with its stack trace and reported with the generic Message000
            ' text; the refresh is not retried.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a device status code to its localized message through g_ClsAppMessage. Available and
    ''' any code not listed return an empty string, so such rows show only the cradle address and
    ''' the serial.
    ''' </summary>
    Private Function GetStatusStr(ByVal stsCode As BaseDevice.EnumStatus) As String
        Select Case stsCode
            Case BaseDevice.EnumStatus.Available
                Return ""
            Case BaseDevice.EnumStatus.Calibration
                Return g_ClsAppMessage.GetMessage("String171")
            Case BaseDevice.EnumStatus.Download
                Return g_ClsAppMessage.GetMessage("String172")
            Case BaseDevice.EnumStatus.SwitchMode
                Return g_ClsAppMessage.GetMessage("String173")
            Case BaseDevice.EnumStatus.Bump
                Return g_ClsAppMessage.GetMessage("String174")
            Case BaseDevice.EnumStatus.DeviceError
                Return g_ClsAppMessage.GetMessage("String178")
            Case BaseDevice.EnumStatus.NoSensor
                Return g_ClsAppMessage.GetMessage("String169")
            Case BaseDevice.EnumStatus.CradleBusy
                Return g_ClsAppMessage.GetMessage("String175")
            Case BaseDevice.EnumStatus.ClearLogs
                Return g_ClsAppMessage.GetMessage("String176")
            Case BaseDevice.EnumStatus.ReadLogs
                Return g_ClsAppMessage.GetMessage("String177")
            Case BaseDevice.EnumStatus.LowMemory
                Return g_ClsAppMessage.GetMessage("String179")
            Case BaseDevice.EnumStatus.MultipleSensor
                Return g_ClsAppMessage.GetMessage("String170")
            Case BaseDevice.EnumStatus.UnknownDevice
                Return g_ClsAppMessage.GetMessage("String168")
            Case BaseDevice.EnumStatus.FalseAlarm
                Return g_ClsAppMessage.GetMessage("String166")
            Case BaseDevice.EnumStatus.DeviceChanged
                Return g_ClsAppMessage.GetMessage("String165")
            Case BaseDevice.EnumStatus.CalibrationFailed
                Return g_ClsAppMessage.GetMessage("String114")
            Case BaseDevice.EnumStatus.DeviceResetFailed
                Return g_ClsAppMessage.GetMessage("String115")
            Case BaseDevice.EnumStatus.GasApplyTimerExpiredSingle
                Return g_ClsAppMessage.GetMessage("String120")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Only NoDSU produces text. NoError and every other cradle error code yield an empty string,
    ''' which leaves only the address in the row.
    ''' </summary>
    Private Function GetCradleStr(ByVal stsCode As BaseCradle.EnumErrString) As String
        Select Case stsCode
            Case BaseCradle.EnumErrString.NoDSU
                Return g_ClsAppMessage.GetMessage("String167")
            Case BaseCradle.EnumErrString.NoError
                Return ""
            Case Else
                Return ""
        End Select
    End Function


    '-----------------------------------------------------------------------------------
    'Event - DoubleClick
    '   Show device form when doubling click item in device list
    'Input
    '   sender : source of the event
    '   e      : EventArgs
    'Output
    '	none
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Private Sub lvwDevice_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwDevice.DoubleClick, mniOpen.Click
        ' Handles both the list double-click and the Open menu item. Because True is passed, each
        ' opens the selected devices' windows in read-only mode.
        Try
            ShowDeviceForm(True)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    '-----------------------------------------------------------------------------------
    'Event - KeyDown
    '   Show device form when pressing enter in device list
    'Input
    '   sender : source of the event
    '   e      : KeyEventArgs
    'Output
    '	none
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Private Sub lvwDevice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwDevice.KeyDown
        Try
            ' Enter opens the windows only when Alt is not held; Alt+Enter gets no action here.
            If e.KeyCode = Keys.Enter Then
                If e.Alt = False Then
                    ShowDeviceForm(True)
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    '-----------------------------------------------------------------------------------
    'Member - ShowDeviceForm
    'Show device form for editing
    'Input
    '   IsReadOnly : bool
    'Output
    '	none
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Private Sub ShowDeviceForm(ByVal IsReadOnly As Boolean)
        ' Opens one window per selected row, or brings forward the window already open for that
        ' serial. With IsReadOnly False, new and existing windows switch to edit mode, and an
        ' existing window is reloaded with the row's ID. With True, an existing window is only
        ' shown again with the data it already holds. Rows whose model text matches no branch
        ' below are passed over with no message.
        Try
            Dim lvi As ListViewItem
            Dim dev As BaseDevice
            Dim strSerialNo As String
            Dim strModel As String
            Dim lngDevID As Integer
            Dim gasDeviceForm As frmDevice ' Eagle 2 Device Form
            Dim gasDeviceForm2 As frmDevice2012 ' GX-2012 Device Form
            Dim gasDeviceForm3 As frmDevice2009 ' GX-2009 Device Form
            Dim cx2DeviceForm As frmDeviceCX2 ' CX-2 Device Form
            Dim gasDeviceForm4 As frmDevice03 ' XX-03 Device Form

            ' With nothing selected there is nothing to open, and the wait cursor is never set.
            If Me.lvwDevice.SelectedItems.Count = 0 Then Return

            Cursor.Current = Cursors.WaitCursor

            For Each lvi In lvwDevice.SelectedItems
                ' Rows whose model is one of the five model strings in this condition, or whose
                ' device ID is -1, take the empty Then branch and open no window. The ID is kept
                ' in a subitem past the last visible column, at index Columns.Count. If that text
                ' is not an integer, CInt throws and the Catch below reports it, which also stops
                ' the loop for the remaining rows.
                If lvi.SubItems(chdModel.Index).Text = "SDM-E2" OrElse _
                   lvi.SubItems(chdModel.Index).Text = "SDM-2012" OrElse _
                   lvi.SubItems(chdModel.Index).Text = "SDM-2009" OrElse _
                   lvi.SubItems(chdModel.Index).Text = "SDM-CX2" OrElse _
                   lvi.SubItems(chdModel.Index).Text = "SDM-03" OrElse _
                   CInt(lvi.SubItems(lvwDevice.Columns.Count).Text) = -1 _
                   Then
                Else

                    strSerialNo = lvi.SubItems(chdSerialNo.Index).Text

                    strModel = lvi.SubItems(chdModel.Index).Text

                    ' A device that is not connected returns Nothing and passes the check below,
                    ' so its stored settings can still be opened. A connected device is refused,
                    ' with no message, while it is downloading, clearing logs, bumping or
                    ' calibrating.
                    dev = g_Cradles.DeviceBySerialNo(strSerialNo)

                    'Edit the setting only if the device is not busy or not polling a multi-step operation
                    If dev Is Nothing OrElse _
                       (dev.Status <> BaseDevice.EnumStatus.Download And _
                        dev.Status <> BaseDevice.EnumStatus.ClearLogs And _
                        dev.Status <> BaseDevice.EnumStatus.Bump And _
                        dev.Status <> BaseDevice.EnumStatus.Calibration) Then

                        ' Same hidden ID subitem as above; it tells each window which stored
                        ' record to load.
                        lngDevID = CInt(lvi.SubItems(lvwDevice.Columns.Count).Text)

                        ' The model text chooses the window class. Each branch repeats the same
                        ' find-or-create steps with its own lookup function and form type.
                        If strModel = "EAGLE2" Then
                            ' Searches only among forms owned by this form, which is why new
                            ' windows are passed to AddOwnedForm below.
                            gasDeviceForm = GetDeviceFormBySerialNo(strSerialNo)

                            If gasDeviceForm Is Nothing Then

                                gasDeviceForm = New frmDevice(lngDevID)

                                ' Registering ownership puts the window in OwnedForms, so the next
                                ' open for the same serial finds and reuses it instead of creating
                                ' a duplicate. As an owned form it is also minimized and closed
                                ' along with this form.
                                Me.AddOwnedForm(gasDeviceForm)

                                gasDeviceForm.Show()

                                If IsReadOnly = False Then gasDeviceForm.ToEditMode()

                            Else

                                ' Setting Visible first covers a window that was hidden rather
                                ' than closed.
                                gasDeviceForm.Visible = True

                                ' A minimized window is restored to Normal; a window that is not
                                ' minimized is activated, which brings it to the front.
                                If gasDeviceForm.WindowState = FormWindowState.Minimized Then

                                    gasDeviceForm.WindowState = FormWindowState.Normal

                                Else

                                    gasDeviceForm.Activate()

                                End If

                                If IsReadOnly = False Then
                                    gasDeviceForm.ToEditMode()
                                    ' The reload happens only on the edit path, so a reused window
                                    ' in read-only mode keeps whatever record it was showing.
                                    gasDeviceForm.ReloadDevice(lngDevID)
                                End If

                            End If

                        ElseIf strModel = "GX-2012" Or strModel = "Gas Tracer" Then
                            'For GX-2012 device
                            gasDeviceForm2 = GetDeviceFormBySerialNo2012(strSerialNo)

                            ' Same find-or-create sequence as the branch above, for the one window
                            ' class shared by both model strings tested in the ElseIf.
                            If gasDeviceForm2 Is Nothing Then

                                gasDeviceForm2 = New frmDevice2012(lngDevID)

                                Me.AddOwnedForm(gasDeviceForm2)

                                gasDeviceForm2.Show()

                                If IsReadOnly = False Then gasDeviceForm2.ToEditMode()

                            Else

                                gasDeviceForm2.Visible = True

                                If gasDeviceForm2.WindowState = FormWindowState.Minimized Then

                                    gasDeviceForm2.WindowState = FormWindowState.Normal

                                Else

                                    gasDeviceForm2.Activate()

                                End If

                                If IsReadOnly = False Then
                                    gasDeviceForm2.ToEditMode()
                                    gasDeviceForm2.ReloadDevice(lngDevID)
                                End If

                            End If
                        ElseIf strModel = "GX-2009" Then
                            'For GX-2009 device
                            gasDeviceForm3 = GetDeviceFormBySerialNo2009(strSerialNo)

                            ' Same find-or-create sequence, for the single model string of this
                            ' branch.
                            If gasDeviceForm3 Is Nothing Then

                                gasDeviceForm3 = New frmDevice2009(lngDevID)
                                Me.AddOwnedForm(gasDeviceForm3)
                                gasDeviceForm3.Show()

                                If IsReadOnly = False Then gasDeviceForm3.ToEditMode()
                            Else
                                gasDeviceForm3.Visible = True

                                If gasDeviceForm3.WindowState = FormWindowState.Minimized Then

                                    gasDeviceForm3.WindowState = FormWindowState.Normal
                                Else

                                    gasDeviceForm3.Activate()
                                End If

                                If IsReadOnly = False Then
                                    gasDeviceForm3.ToEditMode()
                                    gasDeviceForm3.ReloadDevice(lngDevID)
                                End If
                            End If
                        ElseIf strModel = "CX-2" Then
                            'For CX-2 device
                            cx2DeviceForm = GetDeviceFormBySerialNoCX2(strSerialNo)

                            ' Same find-or-create sequence, using the CX2 lookup and window class.
                            If cx2DeviceForm Is Nothing Then

                                cx2DeviceForm = New frmDeviceCX2(lngDevID)
                                Me.AddOwnedForm(cx2DeviceForm)
                                cx2DeviceForm.Show()

                                If IsReadOnly = False Then cx2DeviceForm.ToEditMode()
                            Else
                                cx2DeviceForm.Visible = True

                                If cx2DeviceForm.WindowState = FormWindowState.Minimized Then
                                    cx2DeviceForm.WindowState = FormWindowState.Normal
                                Else
                                    cx2DeviceForm.Activate()
                                End If

                                If IsReadOnly = False Then
                                    cx2DeviceForm.ToEditMode()
                                    cx2DeviceForm.ReloadDevice(lngDevID)
                                End If

                            End If
                        ElseIf strModel = "GP-03" Or strModel = "OX-03" Or strModel = "HS-03" Or strModel = "CO-03" Then
                            'XX-03 device is found
                            gasDeviceForm4 = GetDeviceFormBySerialNo03(strSerialNo)

                            ' The four model strings tested in the ElseIf all open this one window
                            ' class, with the same find-or-create sequence as the branches above.
                            If gasDeviceForm4 Is Nothing Then

                                gasDeviceForm4 = New frmDevice03(lngDevID)

                                Me.AddOwnedForm(gasDeviceForm4)

                                gasDeviceForm4.Show()

                                If IsReadOnly = False Then gasDeviceForm4.ToEditMode()

                            Else

                                gasDeviceForm4.Visible = True

                                If gasDeviceForm4.WindowState = FormWindowState.Minimized Then

                                    gasDeviceForm4.WindowState = FormWindowState.Normal

                                Else

                                    gasDeviceForm4.Activate()

                                End If

                                If IsReadOnly = False Then
                                    gasDeviceForm4.ToEditMode()
                                    gasDeviceForm4.ReloadDevice(lngDevID)
                                End If

                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    '-----------------------------------------------------------------------------------
    'Member - GetDeviceFormBySerialNo 
    '	<Gets device form by serial No>
    'Input
    '	serialNo, string
    'Output
    '	frmDevice
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Public Function GetDeviceFormBySerialNo(ByVal serialNo As String) As frmDevice
        ' Returns the first owned window of this type whose header serial text equals serialNo, or
        ' Nothing when none matches. Windows of other device types are skipped by the TypeOf test,
        ' even if they show the same serial.
        For Each frm As Form In Me.OwnedForms
            If TypeOf frm Is frmDevice Then
                If DirectCast(frm, frmDevice).txtHeaderSerialNo.Text = serialNo Then Return DirectCast(frm, frmDevice)
            End If
        Next

        Return Nothing

    End Function


    '-----------------------------------------------------------------------------------
    'Member - GetDeviceFormBySerialNo2012
    '	<Gets device form by serial No>
    'Input
    '	serialNo, string
    'Output
    '	frmDevice2012
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Public Function GetDeviceFormBySerialNo2012(ByVal serialNo As String) As frmDevice2012
        ' Same search as GetDeviceFormBySerialNo, limited to frmDevice2012 windows; returns
        ' Nothing when no open window of that type shows this serial.
        For Each frm As Form In Me.OwnedForms
            If TypeOf frm Is frmDevice2012 Then
                If DirectCast(frm, frmDevice2012).txtHeaderSerialNo.Text = serialNo Then Return DirectCast(frm, frmDevice2012)
            End If
        Next

        Return Nothing
    End Function

    '-----------------------------------------------------------------------------------
    'Member - GetDeviceFormBySerialNo2009
    '	<Gets device form by serial No>
    'Input
    '	serialNo, string
    'Output
    '	frmDevice2009
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Public Function GetDeviceFormBySerialNo2009(ByVal serialNo As String) As frmDevice2009
        ' Same search, limited to frmDevice2009 windows; Nothing means ShowDeviceForm will create
        ' a new one.
        For Each frm As Form In Me.OwnedForms
            If TypeOf frm Is frmDevice2009 Then
                If DirectCast(frm, frmDevice2009).txtHeaderSerialNo.Text = serialNo Then Return DirectCast(frm, frmDevice2009)
            End If
        Next

        Return Nothing
    End Function

    '-----------------------------------------------------------------------------------
    'Member - GetDeviceFormBySerialNoCX2
    '	<Gets device form by serial No>
    'Input
    '	serialNo, string
    'Output
    '	frmDeviceCX2
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Public Function GetDeviceFormBySerialNoCX2(ByVal serialNo As String) As frmDeviceCX2
        ' Same search, limited to frmDeviceCX2 windows; the first match in OwnedForms order wins.
        For Each frm As Form In Me.OwnedForms
            If TypeOf frm Is frmDeviceCX2 Then
                If DirectCast(frm, frmDeviceCX2).txtHeaderSerialNo.Text = serialNo Then Return DirectCast(frm, frmDeviceCX2)
            End If
        Next

        Return Nothing
    End Function

    '-----------------------------------------------------------------------------------
    'Member - GetDeviceFormBySerialNo03
    '	<Gets device form by serial No>
    'Input
    '	serialNo, string
    'Output
    '	frmDevice03
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Public Function GetDeviceFormBySerialNo03(ByVal serialNo As String) As frmDevice03
        ' Same search, limited to frmDevice03 windows, which serve all four model strings of that
        ' branch.
        For Each frm As Form In Me.OwnedForms
            If TypeOf frm Is frmDevice03 Then
                If DirectCast(frm, frmDevice03).txtHeaderSerialNo.Text = serialNo Then Return DirectCast(frm, frmDevice03)
            End If
        Next

        Return Nothing
    End Function


#Region "Delete Device"
    '-----------------------------------------------------------------------------------
    'Member - DeleteDevice
    'Delete a device from database
    'Input
    '   none
    'Output
    '	none
    'Note
    '	none
    '-----------------------------------------------------------------------------------
    Private Sub DeleteDevice()
        ' Deletes the stored records of the selected devices after a password dialog and a
        ' confirmation. IDs for each selected serial are collected first, and a connected device
        ' aborts the whole operation before anything is deleted. One transaction then removes rows
        ' by ID from each table and by serial from CLATESTHIST, and the list is refreshed. Every
        ' exit after the Try begins passes through Finally, which disconnects and restores the
        ' cursor.
        Dim oleCmd As OleDbCon = Nothing
        Dim oleRes As OleDbDataReader = Nothing
        Dim strSQL As String                                'Store the sql command
        Dim strFile() As String = Nothing                   'Store the files need to be deleted
        Dim strMsg As String
        Dim strID As String = ""
        Dim strSerialNo As String
        Dim strSerialList As String = ""
        Dim strDevModel As String
        Dim iCount As Integer
        Dim strPrexID As String = ""
        Dim drResult As DialogResult                        'Store the result returned by message box
        Dim frmPwd As frmPassword                           'delete data Password control
        Dim bDelPwd As Boolean

        ' Deletion is allowed only while the form status is STANDBY or POLLING_STOPPED; otherwise
        ' the call returns with no message.
        If Me.Status <> EnumStatus.STANDBY And Me.Status <> EnumStatus.POLLING_STOPPED Then Return

        ' Also refused, with no message, when checkStatus returns True for the Download status.
        ' Both guards run before the Try, so no connection is open yet.
        If checkStatus(BaseDevice.EnumStatus.Download) Then Exit Sub
        Try
            If Me.lvwDevice.SelectedItems.Count = 0 Then

                strMsg = g_ClsAppMessage.GetMessage("Message044") ' No devices selected.
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Exit Sub
            End If

            strSQL = "" ' Init

            'Ask the user enter the password
            frmPwd = New frmPassword
            'Close application if cancel else allow user to delete device data
            drResult = frmPwd.ShowDialog()
            ' Cancel ends the operation here; Yes and any other result go on to the delete.
            If drResult = Windows.Forms.DialogResult.Cancel Then
                frmPwd.Dispose()
                Exit Sub
            End If
            If drResult = DialogResult.Yes Then bDelPwd = True Else bDelPwd = False
            frmPwd.Dispose()
            Cursor.Current = Cursors.WaitCursor
            ' The connection is opened only after the password dialog is accepted, and Finally
            ' disconnects it on every later exit.
            oleCmd = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            Dim lvi As ListViewItem

            ' The accumulators start empty. strPrexID stays empty until the first ID is appended,
            ' so the list never starts with a comma.
            strSerialNo = ""
            strID = ""
            strPrexID = ""
            For Each lvi In lvwDevice.SelectedItems
                strDevModel = lvi.SubItems(chdModel.Index).Text
                ' Rows with one of the five model strings are left out of the delete, matching the
                ' rows ShowDeviceForm skips.
                If strDevModel <> "SDM-E2" _
                 And strDevModel <> "SDM-2012" _
                 And strDevModel <> "SDM-2009" _
                 And strDevModel <> "SDM-CX2" _
                 And strDevModel <> "SDM-03" Then

                    strSerialNo = lvi.SubItems(chdSerialNo.Index).Text
                    ' A connected device stops the whole operation, even if earlier rows were
                    ' already collected. Nothing has been deleted yet, because the transaction
                    ' starts later.
                    If g_Cradles.DeviceBySerialNo(strSerialNo) IsNot Nothing Then
                        strMsg = g_ClsAppMessage.GetMessage("Message053") ' Can not delete while device is connected
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    'Get the related id
                    strSQL = "SELECT DISTINCT ID FROM IDS WHERE SERIALNO = " & "'" & strSerialNo.Replace("'", "''") & "'"
                    ' Doubling single quotes keeps a serial that contains an apostrophe inside one
                    ' SQL string literal. One serial may map to several IDs, and each of them is
                    ' appended.
                    oleRes = oleCmd.SelectSql(strSQL)

                    While oleRes.Read
                        ' Worked example: serial A with IDs 5 and 7, then serial B with ID 9,
                        ' builds "5,7,9". strPrexID becomes "," after the first value and keeps
                        ' that value for all later serials.
                        strID = strID & strPrexID & oleRes.GetValue(0)
                        strPrexID = ","
                    End While
                    oleRes.Close()

                    ' The serial list is built alongside, quoted, for example "'A','B'". A serial
                    ' is added here even when it had no IDs.
                    If strSerialList <> "" Then strSerialList = strSerialList & ","
                    strSerialList = strSerialList & "'" & strSerialNo.Replace("'", "''") & "'"
                End If
            Next
            'Exit the sub if not related data was found


            If strID = "" Then Exit Sub

            'Confirm the delete operation
            strMsg = g_ClsAppMessage.GetMessage("Message014")
            ' When no selected serial had any ID, the sub has already returned above without
            ' asking. Cancel here also returns, leaving every table untouched.
            If MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then Exit Sub
            'Using transaction mechanism to remove data from various table
            'ALL Command must be executed successful else rollback

            oleCmd.BeginTrans()

            ' Each table is cleared with the same ID IN list, so one statement removes the records
            ' of all selected devices at once, for example DELETE FROM IDS WHERE ID IN (5,7,9). If
            ' any statement throws, control jumps to the Catch and CommitTrans is never reached.
            strSQL = "DELETE"
            strSQL = strSQL & " FROM IDS"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM PORT"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM SETUP"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM FACTORY"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM OTHER"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM OPT"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM INTERNAL"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM GASNAME"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM CAT_ALARM"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)
            strSQL = "DELETE"
            strSQL = strSQL & " FROM TABLE_DATA"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            ' CLATESTHIST is keyed by serial rather than ID, so it uses the quoted serial list,
            ' for example WHERE SERIALNO IN ('A','B').
            strSQL = "DELETE"
            strSQL = strSQL & " FROM CLATESTHIST"
            strSQL = strSQL & " WHERE SERIALNO IN (" + strSerialList + ")"

            oleCmd.ExecuteSql(strSQL)

            'SDM2012 Table
            strSQL = "DELETE"
            ' The tables with the 2012 suffix are cleared with the same ID list for every deleted
            ' device, whatever its model.
            strSQL = strSQL & " FROM SETUP2012"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM FACTORY2012"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM OTHER2012"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM INTERNAL2012"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)

            strSQL = "DELETE"
            strSQL = strSQL & " FROM TABLE_DATA2012"
            strSQL = strSQL & " WHERE ID IN (" + strID + ")"

            oleCmd.ExecuteSql(strSQL)
            'SDM2012 Table End

            oleCmd.CommitTrans()

            If Not strFile Is Nothing Then

                For iCount = 0 To strFile.GetUpperBound(0)
                    If strFile(iCount) = "" OrElse Dir(strFile(iCount), FileAttribute.Normal) = "" Then Continue For
                    Kill(strFile(iCount))
                Next

            End If

            ' Reached only when every delete and the commit succeeded; on a failure this call is
            ' skipped and the list is not refreshed.
            RefreshDeviceList()

        Catch ex As Exception
            ' Errors from the ID queries, any delete or the commit land here and are logged and
            ' reported with the generic message; Finally still runs afterwards.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' oleCmd is still Nothing when the Try exits before the connection is opened, such as
            ' on an empty selection or a cancelled password dialog.
            If Not oleCmd Is Nothing Then oleCmd.Disconnect()
            Cursor.Current = Cursors.Default
        End Try

    End Sub

#End Region


End Class
