Imports System.Drawing
Imports DockingE2

''' <summary>
''' The nine windows that load DockingE2.&lt;Class&gt;.resources are built from their resources:
''' construction only (Load runs on Show), so no window is shown. Run under xvfb-run.
''' </summary>
<Collection("DockingE2 globals")>
Public Class ResourceTests

    ''' <summary>Builds the window or control of the given class with its parameterless constructor.</summary>
    Private Shared Function Create(ByVal name As String) As Control
        ' Each case must match one InlineData value of the theory below, so a window added there
        ' also needs a case here; otherwise it falls through to the exception.
        Select Case name
            Case "frmMain" : Return New frmMain
            Case "frmLog" : Return New frmLog
            Case "LogHeader" : Return New LogHeader
            Case "frmConfig" : Return New frmConfig
            Case "frmTrend" : Return New frmTrend
            Case "frmGasGroup" : Return New frmGasGroup
            Case "frmSplash" : Return New frmSplash
            Case "frmCylinder" : Return New frmCylinder
            Case "frmCertificate" : Return New frmCertificate
        End Select
        ' An unknown name throws with the name as its message, so a mistyped InlineData value
        ' fails its case instead of passing with nothing built.
        Throw New ArgumentException(name)
    End Function

    ''' <summary>Every control lies inside its parent's client area, at every level.</summary>
    Private Shared Sub AssertInside(ByVal parent As Control, ByVal path As String)
        ' The bound is ClientSize, not Size, so a control that reaches into a form's border or
        ' title bar counts as outside.
        Dim area As Size = parent.ClientSize
        For Each c As Control In parent.Controls
            Dim r As Rectangle = c.Bounds
            ' The message gives the control's path from the top window down, its bounds and the
            ' parent's area, so a failing assertion shows which control lies outside.
            Dim where As String = path & "/" & c.Name & " " & r.ToString() & " in " & area.ToString()
            Assert.True(r.Left >= 0 AndAlso r.Top >= 0, where)
            Assert.True(r.Right <= area.Width AndAlso r.Bottom <= area.Height, where)
            ' The recursion checks each child against its own parent's client area, not the top
            ' window's.
            AssertInside(c, path & "/" & c.Name)
        Next
    End Sub

    <Theory>
    <InlineData("frmMain")>
    <InlineData("frmLog")>
    <InlineData("LogHeader")>
    <InlineData("frmConfig")>
    <InlineData("frmTrend")>
    <InlineData("frmGasGroup")>
    <InlineData("frmSplash")>
    <InlineData("frmCylinder")>
    <InlineData("frmCertificate")>
    Public Sub WindowIsBuiltFromItsResources(ByVal name As String)
        Dim w As Control = Create(name)
        Try
            Assert.True(w.Width > 0 AndAlso w.Height > 0, name)
            AssertInside(w, name)
            ' Four windows get extra checks on images, an icon or button text loaded from their
            ' resources. The other five get only the size and bounds checks.
            Select Case name
                Case "frmMain"
                    Dim f As frmMain = DirectCast(w, frmMain)
                    Assert.Equal(40, f.ilsDeviceLarge.Images.Count)
                    Assert.Equal(40, f.ilsDeviceSmall.Images.Count)
                    Assert.Equal("Exit", f.btnExit.Text)
                Case "frmSplash"
                    Assert.NotNull(DirectCast(w, frmSplash).picSplash.Image)
                Case "frmCylinder"
                    Assert.NotNull(DirectCast(w, Form).Icon)
                Case "frmCertificate"
                    Assert.NotNull(DirectCast(w, frmCertificate).Button1.Image)
            End Select
        Finally
            ' Disposing in Finally frees the window even when an assertion fails, so a failed case
            ' does not leave its handles to later cases.
            w.Dispose()
        End Try
    End Sub

End Class
