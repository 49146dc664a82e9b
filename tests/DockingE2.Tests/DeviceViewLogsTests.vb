Imports System.Collections.Generic
Imports System.Linq
Imports DockingE2.General

''' <summary>
''' The device windows' View Logs button: the log window opens on the device of the window, owned
''' by the main window, or the log window already open is turned to that device.
''' </summary>
Partial Public Class DeviceTests

#Region " View Logs from the device windows "

    ''' <summary>
    ''' For one detector of each family, whose device row (InsertLogRow) and a calibration log (the
    ''' family's own InsertCalHist) are in the log database, View Logs on its read-only window opens
    ''' one log window, owned by the main window, on that serial number only, with the device
    ''' selected and its calibration logs listed under it.
    ''' </summary>
    <Fact>
    Public Sub DeviceWindows_ViewLogsOpensTheLogWindowOnTheDevice()
        Dim families As List(Of KeyValuePair(Of String, Func(Of Form))) = ViewLogsFamilies()

        Dim shown As New List(Of String)
        RunOnSta(Sub()
                     CloseLogWindows()
                     Try
                         For Each fam As KeyValuePair(Of String, Func(Of Form)) In families
                             Using f As Form = fam.Value.Invoke()
                                 ShowWatched(f)
                                 CallPrivate(Of Object)(f, "btnViewLogs_Click", f, EventArgs.Empty)
                                 Application.DoEvents()
                                 shown.Add(fam.Key & ": " & DescribeLogWindows())
                                 CloseLogWindows()
                                 f.Close()
                             End Using
                         Next
                     Finally
                         CloseLogWindows()
                     End Try
                 End Sub)

        Assert.Equal(String.Join(vbLf, families.Select(Function(fam) fam.Key & ": " & ExpectedLogWindow(fam.Key))), String.Join(vbLf, shown))
    End Sub

    ''' <summary>
    ''' View Logs with a log window already open (opened from the EAGLE2 window, then left open)
    ''' turns that window to the device of each family's window in turn instead of opening a
    ''' second one, and selects the device.
    ''' </summary>
    <Fact>
    Public Sub DeviceWindows_ViewLogsTurnsTheOpenLogWindowToTheDevice()
        Dim families As List(Of KeyValuePair(Of String, Func(Of Form))) = ViewLogsFamilies()

        Dim shown As New List(Of String)
        Dim reused As New List(Of Boolean)
        RunOnSta(Sub()
                     CloseLogWindows()
                     Try
                         Dim opened As frmLog
                         Using f As Form = families.Last().Value.Invoke()
                             ShowWatched(f)
                             CallPrivate(Of Object)(f, "btnViewLogs_Click", f, EventArgs.Empty)
                             Application.DoEvents()
                             opened = g_MainForm.OwnedForms.OfType(Of frmLog)().FirstOrDefault()
                             f.Close()
                         End Using
                         For Each fam As KeyValuePair(Of String, Func(Of Form)) In families
                             Using f As Form = fam.Value.Invoke()
                                 ShowWatched(f)
                                 CallPrivate(Of Object)(f, "btnViewLogs_Click", f, EventArgs.Empty)
                                 Application.DoEvents()
                                 shown.Add(fam.Key & ": " & DescribeLogWindows())
                                 reused.Add(opened IsNot Nothing AndAlso g_MainForm.OwnedForms.OfType(Of frmLog)().FirstOrDefault() Is opened)
                                 f.Close()
                             End Using
                         Next
                     Finally
                         CloseLogWindows()
                     End Try
                 End Sub)

        Assert.Equal(String.Join(vbLf, families.Select(Function(fam) fam.Key & ": " & ExpectedLogWindow(fam.Key))), String.Join(vbLf, shown))
        Assert.All(reused, Sub(r) Assert.True(r, "the open log window was not the one shown"))
    End Sub

    ''' <summary>
    ''' One detector of each family (GX-2012, GX-2009, CX-2, 03, EAGLE2), keyed by its serial
    ''' number: its device row is written by InsertLogRow and one calibration by the family's
    ''' InsertCalHist. The function opens the family's window read-only on the device row.
    ''' </summary>
    Private Function ViewLogsFamilies() As List(Of KeyValuePair(Of String, Func(Of Form)))
        Dim list As New List(Of KeyValuePair(Of String, Func(Of Form)))

        Dim gx12 As New GX2012
        Dim id12 As Integer = InsertLogRowAndCalibration(gx12, "GX12VIEW0000000001", "GX-2012")
        list.Add(New KeyValuePair(Of String, Func(Of Form))("GX12VIEW0000000001", Function() New frmDevice2012(id12)))

        Dim gx09 As New GX2009
        Dim id09 As Integer = InsertLogRowAndCalibration(gx09, "GX09VIEW0000000001", "GX-2009")
        list.Add(New KeyValuePair(Of String, Func(Of Form))("GX09VIEW0000000001", Function() New frmDevice2009(id09)))

        Dim cx2 As New CX2
        cx2.Station = "ST-CX2"
        cx2.User = "US-CX2"
        Dim idCx2 As Integer = InsertLogRowAndCalibration(cx2, "CX2VIEW00001", "CX-2")
        list.Add(New KeyValuePair(Of String, Func(Of Form))("CX2VIEW00001", Function() New frmDeviceCX2(idCx2)))

        Dim s03 As New Series03
        s03.Station = "ST-03"
        s03.User = "US-03"
        SetStructField(s03, "m_AutoWakeUpTime", "Read", "2405010900")
        SetStructField(s03, "m_StartDate", "Read", "240401")
        Dim id03 As Integer = InsertLogRowAndCalibration(s03, "GP03VIEW00000001", "GP-03")
        list.Add(New KeyValuePair(Of String, Func(Of Form))("GP03VIEW00000001", Function() New frmDevice03(id03)))

        Dim e2 As EAGLE2 = NewEagle2()
        Dim idE2 As Integer = InsertLogRowAndCalibration(e2, "E2VIEW00000000000001", "EAGLE2")
        list.Add(New KeyValuePair(Of String, Func(Of Form))("E2VIEW00000000000001", Function() New frmDevice(idE2)))

        Return list
    End Function

    ''' <summary>
    ''' InsertLogRow, then one calibration of channel 0 stored by the family's InsertCalHist, as
    ''' the calibration job stores it. Returns the device log ID.
    ''' </summary>
    Private Function InsertLogRowAndCalibration(ByVal dev As BaseDevice, ByVal serial As String, ByVal model As String) As Integer
        Dim id As Integer = InsertLogRow(dev, serial, model)
        PrepareForHistory(dev, serial, model)
        dev.setHeaderBuffer()
        dev.setHistBuffer(New Date(2024, 5, 3, 11, 0, 0))
        dev.setBumpBuffer(0, 20.5F, 19.8F, 0)
        Dim con As New OleDbCon(m_LogDb, "", 1000, 10)
        Try
            dev.InsertCalHist(con, "CRADLE01", #12/31/1899#)
        Finally
            con.Disconnect()
        End Try
        Return id
    End Function

    ''' <summary>
    ''' What the log window opened by View Logs shows for the device: its title, the devices in
    ''' its tree, the selected node and the list of what the device holds.
    ''' </summary>
    Private Shared Function ExpectedLogWindow(ByVal serial As String) As String
        Return "1 window, owned, from DEVICE; title " & g_ClsAppMessage.GetMessage("String109") & "( " & serial & " )" &
            "; tree [" & serial & "]; selected " & serial & "; list [" & g_ClsAppMessage.GetMessage("String063") & "]"
    End Function

    Private Shared Function DescribeLogWindows() As String
        Dim logs As List(Of frmLog) = g_MainForm.OwnedForms.OfType(Of frmLog)().ToList()
        If logs.Count = 0 Then Return "no log window"
        Dim frm As frmLog = logs(0)
        Return logs.Count & " window" & If(logs.Count = 1, "", "s") &
            If(frm.Owner Is g_MainForm, ", owned", ", not owned") &
            ", from " & frm.whereFrom.ToString() & "; title " & frm.Text &
            "; tree [" & String.Join(", ", frm.tvwHistory.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text)) & "]" &
            "; selected " & If(frm.tvwHistory.SelectedNode Is Nothing, "nothing", frm.tvwHistory.SelectedNode.Text) &
            "; list [" & String.Join(", ", frm.lvwHistory.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text)) & "]"
    End Function

    ''' <summary>
    ''' Closes the log windows the main window owns through their Close button (frmLog's Closed
    ''' handler leaves its owner); one left owned is taken off the main window and disposed.
    ''' </summary>
    Private Shared Sub CloseLogWindows()
        For Each frm As frmLog In g_MainForm.OwnedForms.OfType(Of frmLog)().ToList()
            If frm.Visible Then CallPrivate(Of Object)(frm, "btnClose_Click", frm.btnClose, EventArgs.Empty)
            If g_MainForm.OwnedForms.Contains(frm) Then
                g_MainForm.RemoveOwnedForm(frm)
                frm.Dispose()
            End If
        Next
    End Sub

#End Region

End Class
