Imports System.Collections.Generic
Imports DockingE2.General

Partial Public Class DeviceTests

#Region " A note saved alone from a device window "

    ''' <summary>
    ''' The EAGLE2 window, opened from its log row and put in edit mode (as Edit in the main
    ''' window's menu does; the note box is read-only otherwise), saves a typed note alone: OK asks
    ''' Message005, Yes writes the note to the window's IDS row and closes the window.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_SavesAChangedNoteToItsLogRow()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2MEMO00000000000001", "EAGLE2")
        Const NOTE As String = "Sensor 2 replaced"

        Dim shown As Dictionary(Of String, Object) = SaveNoteThroughOk(id, NOTE, DialogResult.Yes)

        Assert.True(CBool(shown("readOnlyBefore")), "the note box is read-only until edit mode")
        Assert.False(CBool(shown("readOnlyInEdit")))
        Assert.False(CBool(shown("flagBefore")), "loading the window counts as no note change")
        Assert.True(CBool(shown("flagAfter")), "typing the note sets the window's note flag")
        Assert.Equal(New String() {g_ClsAppMessage.GetMessage("Message005")}, CType(shown("asked"), List(Of String)).ToArray())
        Assert.True(CBool(shown("closed")), "the window closes after the note is saved")
        Assert.Equal(NOTE, ReadNote(id))
    End Sub

    ''' <summary>
    ''' Answering No to Message005 closes the EAGLE2 window at once, without the unsaved-changes
    ''' prompt, and leaves the stored note as it was.
    ''' </summary>
    <Fact>
    Public Sub Eagle2Window_NoToSavingTheNoteClosesWithoutWriting()
        Dim dev As EAGLE2 = NewEagle2()
        Dim id As Integer = InsertLogRow(dev, "E2MEMO00000000000002", "EAGLE2")
        Dim before As String = ReadNote(id)

        Dim shown As Dictionary(Of String, Object) = SaveNoteThroughOk(id, "Not kept", DialogResult.No)

        Assert.Equal(1, CType(shown("asked"), List(Of String)).Count)
        Assert.True(CBool(shown("closed")), "No closes the window")
        Assert.Equal(before, ReadNote(id))
    End Sub

#End Region

#Region " Helpers for the note "

    ''' <summary>
    ''' Opens the EAGLE2 window on device log row id as the main window does for Edit
    ''' (ShowDeviceForm(False): shown, then ToEditMode, with the parameter-setting right on), types
    ''' note into its note box, presses OK and gives answer to the message box that asks. Returns
    ''' what it saw.
    ''' </summary>
    Private Function SaveNoteThroughOk(ByVal id As Integer, ByVal note As String, ByVal answer As DialogResult) As Dictionary(Of String, Object)
        Dim shown As New Dictionary(Of String, Object)
        Dim asked As New List(Of String)
        shown("asked") = asked
        Dim oldRight As Boolean = g_Setting.CanDeviceParameterSetting
        Dim oldSensor As Boolean = g_Setting.CanDeviceSensorSetting
        m_OnModal = Function(box As Form)
                        Dim fi As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                        If fi Is Nothing OrElse CStr(fi.GetValue(box)) <> g_ClsAppMessage.GetMessage("Message005") Then Return False
                        asked.Add(CStr(fi.GetValue(box)))
                        box.DialogResult = answer
                        box.Close()
                        Return True
                    End Function
        g_Setting.CanDeviceParameterSetting = True
        Try
            RunOnSta(Sub()
                         Using f As New frmDevice(id)
                             ShowWatched(f)
                             shown("readOnlyBefore") = f.txtMemo.ReadOnly
                             f.ToEditMode()
                             shown("readOnlyInEdit") = f.txtMemo.ReadOnly
                             shown("flagBefore") = GetField(f, "m_IsModifyComment")
                             f.txtMemo.Text = note
                             shown("flagAfter") = GetField(f, "m_IsModifyComment")
                             CallPrivate(Of Object)(f, "btnOK_Click", f.btnOK, EventArgs.Empty)
                             Application.DoEvents()
                             shown("closed") = f.IsDisposed
                             If Not f.IsDisposed Then CloseUnsaved(f)
                         End Using
                     End Sub)
        Finally
            m_OnModal = Nothing
            ' Through the fields: each property sets both rights.
            SetField(g_Setting, "m_CanDeviceParameterSetting", oldRight)
            SetField(g_Setting, "m_CanDeviceSensorSetting", oldSensor)
        End Try
        Return shown
    End Function

    ''' <summary>The NOTE of the IDS row id in the test's log database.</summary>
    Private Function ReadNote(ByVal id As Integer) As String
        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            Return CStr(con.SelectSqlScalar("SELECT [NOTE] FROM IDS WHERE ID = ?", id))
        Finally
            con.Disconnect()
        End Try
    End Function

#End Region

End Class
