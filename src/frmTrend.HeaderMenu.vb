' Code for the trend form that handles the IR graph unit switch, the header menu and the layout on
' resize. When either IR graph radio button becomes checked, the graph unit is set, the data is
' reloaded, a .Dat log file is read if a folder is selected, and the log graph is repainted.
' mnuHeaderSetup reads the LOG_HEAD row whose SEQNO equals m_LogID. It fills the header menu with
' the first gas that has a positive ratio and with six threshold values, and it blanks those items
' when there is no row or an error occurs.
Imports System.IO
Imports DockingE2.General
Imports System.Management
Imports System.Data.OleDb


Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    Private Sub rdoIRGraph_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoIRGraph0.CheckedChanged, rdoIRGraph1.CheckedChanged
        Dim LogFileName As String
        Dim SerialNo As String = lhdHeader.txtSerialNo.Text
        ' When m_DoNotExec is set, the handler returns before changing the unit, reloading or
        ' repainting.
        If Me.m_DoNotExec Then Exit Sub
        ' Both radio buttons raise CheckedChanged, including the one being unchecked, so only the
        ' newly checked sender runs the reload and the work happens once per switch.
        If sender.Checked = True Then
            If rdoIRGraph0.Checked = True Then
                Me.m_CurrentGraphUnitIR = EnumIRGraphType.ABSOLUTE
            ElseIf rdoIRGraph1.Checked = True Then
                Me.m_CurrentGraphUnitIR = -175
            End If


            '     READ FROM FILE AS LOG FILE WERE HERE
            getData(False)

            ' The log file is read only after getData has reloaded data and only when a folder is
            ' selected. The path is the main file name of the data location plus "_Trend\", then
            ' the trimmed serial number, the SwitchRL'd folder and the sample id, ending in
            ' ".Dat".
            If Not Me.m_folder = "" Then
                LogFileName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) _
                               & "_Trend\" & ValideName(Trim(SerialNo)) & "\" _
                               & g_ClsOther.SwitchRL(Me.m_folder) & "\" & ValideName(Me.m_LogSamID) & ".Dat"

                Call GetLogDataFile(LogFileName)

            End If

            ' The repaint comes last so the graph draws the unit and data set above.
            Me.picLogGraph.Refresh()
        End If
    End Sub

    Private Sub mnuHeaderSetup()

        Dim Con As OleDbCon = Nothing
        Dim ldr As OleDbDataReader
        Dim str As String
        Dim GasNo As Integer
        Dim j As Short
        Dim valString As String

        Try
            Con = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)


            '   GETDATA FROM LOG_HEAD
            str = "SELECT "
            str = str & "LEL_LO ,"
            str = str & "LEL_HI ,"
            str = str & "PPM_LO ,"
            str = str & "PPM_HI ,"
            str = str & "VOL_LO ,"
            str = str & "VOL_HI ,"
            str = str & "GAS1RATIO ,GAS2RATIO ,GAS3RATIO ,GAS4RATIO ,GAS5RATIO ,GAS6RATIO ,"
            str = str & "GAS1NAME ,GAS2NAME ,GAS3NAME ,GAS4NAME ,GAS5NAME ,GAS6NAME "
            str = str & " FROM LOG_HEAD"
            str = str & " WHERE SEQNO = " & Me.m_LogID

            ldr = Con.SelectSql(str)

            ' Reader columns: 0 to 5 are the LEL, ppm and vol thresholds, 6 to 11 are GAS1RATIO to
            ' GAS6RATIO, and 12 to 17 are GAS1NAME to GAS6NAME.
            If ldr.Read Then
                ' Finds the first gas ratio above zero. If none is, the loop finishes with j at
                ' 12.
                For j = 6 To 11
                    If ldr.GetValue(j) > 0 Then
                        Exit For
                    End If
                Next

                ' No positive ratio raises an error, which the Catch handles by blanking every
                ' menu item.
                If j > 11 Then Err.Raise(vbObjectError + 513, , "blank")

                ' Turns the column index into a gas number. For example, j = 7 (GAS2RATIO) gives
                ' GasNo 2, so the name is column 2+5+6 = 13 (GAS2NAME) and the ratio is column 2+5
                ' = 7.
                GasNo = j - 5

                MenuItem1.Text = ">>> " & ldr.GetValue(GasNo + 5 + 6) & " <<<"
                MenuItem2.Text = "Ratio " & ldr.GetValue(GasNo + 5)

                ' Either no-data value shows as "*****". Otherwise LEL and ppm are formatted as
                ' whole numbers and vol with two decimals, all right-aligned in 10 characters.
                If ldr.GetValue(0) = enumGasEventNODATA Or ldr.GetValue(0) = g_ClsConst.NO_DATA Then
                    valString = "*****"
                Else
                    valString = Format(ldr.GetValue(0), "#0")
                End If
                MenuItem4.Text = "LEL 1st " & valString.PadLeft(10, " "c)

                If ldr.GetValue(1) = enumGasEventNODATA Or ldr.GetValue(1) = g_ClsConst.NO_DATA Then
                    valString = "*****"
                Else
                    valString = Format(ldr.GetValue(1), "#0")
                End If
                MenuItem5.Text = "LEL 2nd " & valString.PadLeft(10, " "c)

                If ldr.GetValue(2) = enumGasEventNODATA Or ldr.GetValue(2) = g_ClsConst.NO_DATA Then
                    valString = "*****"
                Else
                    valString = Format(ldr.GetValue(2), "#0")
                End If
                MenuItem6.Text = "ppm 1st " & valString.PadLeft(10, " "c)

                If ldr.GetValue(3) = enumGasEventNODATA Or ldr.GetValue(3) = g_ClsConst.NO_DATA Then
                    valString = "*****"
                Else
                    valString = Format(ldr.GetValue(3), "#0")
                End If
                MenuItem7.Text = "ppm 2nd " & valString.PadLeft(10, " "c)

                If ldr.GetValue(4) = enumGasEventNODATA Or ldr.GetValue(4) = g_ClsConst.NO_DATA Then
                    valString = "*****"
                Else
                    valString = Format(ldr.GetValue(4), "#0.00")
                End If
                MenuItem8.Text = "vol 1st " & valString.PadLeft(10, " "c)

                If ldr.GetValue(5) = enumGasEventNODATA Or ldr.GetValue(5) = g_ClsConst.NO_DATA Then
                    valString = "*****"
                Else
                    valString = Format(ldr.GetValue(5), "#0.00")
                End If
                MenuItem9.Text = "vol 2nd " & valString.PadLeft(10, " "c)
            Else
                MenuItem1.Text = ""
                MenuItem2.Text = ""
                MenuItem4.Text = ""
                MenuItem5.Text = ""
                MenuItem6.Text = ""
                MenuItem7.Text = ""
                MenuItem8.Text = ""
                MenuItem9.Text = ""
            End If
            ldr.Close()


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)


            MenuItem1.Text = ""
            MenuItem2.Text = ""
            MenuItem4.Text = ""
            MenuItem5.Text = ""
            MenuItem6.Text = ""
            MenuItem7.Text = ""
            MenuItem8.Text = ""
            MenuItem9.Text = ""
        Finally

            ' Con stays Nothing if the constructor threw, so Disconnect is called only on a
            ' connection that was created.
            If Not Con Is Nothing Then
                Con.Disconnect()
            End If

        End Try

    End Sub

    Private Sub frmTrend_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Each checkbox is placed at the right edge of the one before it, so the six sit side by
        ' side from chkData0's position.
        Me.chkData1.Left = Me.chkData0.Left + Me.chkData0.Width
        Me.chkData2.Left = Me.chkData1.Left + Me.chkData1.Width
        Me.chkData3.Left = Me.chkData2.Left + Me.chkData2.Width
        Me.chkData4.Left = Me.chkData3.Left + Me.chkData3.Width
        Me.chkData5.Left = Me.chkData4.Left + Me.chkData4.Width


    End Sub

    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

End Class
