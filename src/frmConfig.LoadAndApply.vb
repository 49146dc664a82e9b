' Lets the user edit a copy of the running settings and then save it: a property grid, two alarm
' grids, a pair of password boxes and a data-file path. Load clones g_Setting into
' m_SettingForInput and binds the editors to that clone. The clone replaces g_Setting only when OK
' saves. Change events from the clone, the password boxes and the path check set m_IsModify.
' Closing and OK read that flag to decide whether to ask before discarding or saving. OK checks
' the password and asks for confirmation; ApplySetting then swaps the clone in, writes it, updates
' the main window and can clear the display-order table.
Option Strict Off
Option Explicit On
Imports DockingE2.General

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region " メンバー定義 "

    ''' <summary>
    ''' The object every editor on the form works on. WithEvents lets its ValueChanged and
    ''' DefaultAlarmSettingValueChanged events reach the handlers below. After a successful
    ''' ApplySetting it is the same object as g_Setting.
    ''' </summary>
    Private WithEvents m_SettingForInput As Setting
#End Region

#Region " Windows フォーム デザイナで生成されたコード "

#End Region

#Region " フォーム関連 "

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub frmOption_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    '                                                                                          Handles MyBase.Load
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '   Comment         :   ÉtÉHÅ[ÉÄÇì«Ç›çûÇﬁéû 
    '******************************************************************************************************************************
    Private Sub frmOption_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim SizeMin As System.Drawing.Size
        Dim grdTableStyle As DataGridTableStyle
        Dim grdTxtColumn As xDataGridTextBoxColumn
        Dim grdBoolColumn As DataGridBoolColumn
        Dim Index As Integer

        ' The minimum size is taken from the size the form opens at, so the user can enlarge the
        ' dialog but never shrink it below its initial layout.
        SizeMin.Width = Me.Width
        SizeMin.Height = Me.Height
        Me.MinimumSize = SizeMin

        ' The icon file is read from the bmp folder under the startup path. If that file is
        ' missing, the Icon constructor throws and Load fails.
        Me.Icon = New System.Drawing.Icon(Application.StartupPath & "\bmp\Config.ico")

        Me.Font = g_Setting.Font

        ' The pages are cleared and re-added in a fixed order: property, parameter, database,
        ' password. The RemoveAt calls at the end of Load rely on this, with index 0 being the
        ' property page and index 1 the parameter page.
        tabOption.TabPages.Clear()
        tabOption.TabPages.Add(tpgProperty)
        tabOption.TabPages.Add(tpgParameter)
        tabOption.TabPages.Add(tpgDatabase)
        tabOption.TabPages.Add(tpgPassword)

        pgdParameter.ToolbarVisible = True
        pgdParameter.HelpVisible = True
        mniDescription.Checked = True

        ' IsModify is cleared on the fresh clone so that only edits made in this dialog count. The
        ' property grid then writes straight into the clone, and each change raises ValueChanged.
        m_SettingForInput = g_Setting.Clone()
        m_SettingForInput.IsModify = False
        pgdParameter.SelectedObject = m_SettingForInput
        ' Both boxes start with the current password. That lets OK pass the match check when the
        ' user leaves them alone. Filling them can raise TextChanged, which sets m_IsModify.
        txtNewPassword.Text = g_Setting.Password
        txtReNewPassword.Text = g_Setting.Password

        'DefaultAlarmSetting Setting
        m_DvwDefaultAlarmSetting.AllowNew = False
        ' AllowNew is off on the view, so the grid shows no new-row line. The empty data member
        ' binds the grid to the view itself.
        dgdDefaultAlarmSetting.SetDataBinding(m_DvwDefaultAlarmSetting, "")
        ' Once this style is mapped, the grid shows only the column styles added to it. Columns of
        ' the view that are not listed here stay hidden.
        grdTableStyle = New DataGridTableStyle()
        grdTableStyle.RowHeadersVisible = False
        grdTableStyle.AllowSorting = False

        'Sensor
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Sensor"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String001")
        grdTxtColumn.Width = 1
        ' In this grid the sensor name cannot be edited. The reference grid below leaves it
        ' editable.
        grdTxtColumn.ReadOnly = True
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'FullScale
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "FullScale"
        grdTxtColumn.HeaderText = "FullScale"
        grdTxtColumn.Width = 1
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTxtColumn.ReadOnly = True
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'Digit
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Digit"
        grdTxtColumn.HeaderText = "Digit"
        grdTxtColumn.Width = 1
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTxtColumn.ReadOnly = True
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'Unit
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Unit"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String008")
        grdTxtColumn.Width = 1
        grdTxtColumn.ReadOnly = True
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        '1rdAlarm
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "1stAlarm"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String003")
        grdTxtColumn.Width = 1
        ' "---" is what a DBNull cell shows. The change handler writes DBNull when an alarm value
        ' is not numeric or does not apply to the sensor and unit.
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        '2ndAlarm
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "2ndAlarm"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String004")
        grdTxtColumn.Width = 1
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'TWA
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "TWAAlarm"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String005")
        grdTxtColumn.Width = 1
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'STEL
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "STELAlarm"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String006")
        grdTxtColumn.Width = 1
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'concentration
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Concentration"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String007")
        grdTxtColumn.Width = 1
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'ZeroChase
        grdBoolColumn = New DataGridBoolColumn()
        ' With AllowNull False the checkbox has only the two states checked and unchecked, never
        ' the indeterminate one.
        grdBoolColumn.MappingName = "ZeroChase"
        grdBoolColumn.HeaderText = g_ClsAppMessage.GetMessage("String052")
        grdBoolColumn.Alignment = HorizontalAlignment.Center
        grdBoolColumn.Width = 100
        grdBoolColumn.AllowNull = False
        grdTableStyle.GridColumnStyles.Add(grdBoolColumn)

        'Threshold
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Threshold"
        If m_IsAltevio = True Then
            grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String224")
            grdTxtColumn.Width = 1
        Else
            ' A width of 0 hides the Threshold column unless m_IsAltevio is set.
            grdTxtColumn.Width = 0
        End If
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        ' Add returns the new style's index. The style takes effect only when its MappingName
        ' matches the bound table's name, so it is set to the DefaultAlarmSetting table name.
        Index = dgdDefaultAlarmSetting.TableStyles.Add(grdTableStyle)
        dgdDefaultAlarmSetting.TableStyles(Index).MappingName = m_SettingForInput.DefaultAlarmSetting.TableName

        'AlarmRefference Setting
        dgdAlarmRefference.SetDataBinding(m_DvwAlarmRefference, "")
        ' This style differs from the first in several ways: Sensor and Unit are editable,
        ' Concentration has no "---" null text, and there is no Threshold column.
        grdTableStyle = New DataGridTableStyle()
        grdTableStyle.RowHeadersVisible = False
        grdTableStyle.AllowSorting = False

        'Sensor
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Sensor"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String001")
        grdTxtColumn.Width = 1
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'FullScale
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "FullScale"
        grdTxtColumn.HeaderText = "FullScale"
        grdTxtColumn.Width = 1
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTxtColumn.ReadOnly = True
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'Digit
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Digit"
        grdTxtColumn.HeaderText = "Digit"
        grdTxtColumn.Width = 1
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTxtColumn.ReadOnly = True
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'Unit
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Unit"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String008")
        grdTxtColumn.Width = 1
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        '1rdAlarm
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "1stAlarm"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String003")
        grdTxtColumn.Width = 1
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        '2ndAlarm
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "2ndAlarm"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String004")
        grdTxtColumn.Width = 1
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'TWA
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "TWAAlarm"
        grdTxtColumn.NullText = "---"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String005")
        grdTxtColumn.Width = 1
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'STEL
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "STELAlarm"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String006")
        grdTxtColumn.Width = 1
        grdTxtColumn.NullText = "---"
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'concentration
        grdTxtColumn = New xDataGridTextBoxColumn
        grdTxtColumn.MappingName = "Concentration"
        grdTxtColumn.HeaderText = g_ClsAppMessage.GetMessage("String007")
        grdTxtColumn.Width = 1
        grdTxtColumn.Alignment = HorizontalAlignment.Right
        grdTableStyle.GridColumnStyles.Add(grdTxtColumn)

        'ZeroChase
        grdBoolColumn = New DataGridBoolColumn()
        grdBoolColumn.MappingName = "ZeroChase"
        grdBoolColumn.HeaderText = g_ClsAppMessage.GetMessage("String052")
        grdBoolColumn.Alignment = HorizontalAlignment.Center
        grdBoolColumn.Width = 100
        grdBoolColumn.AllowNull = False
        grdTableStyle.GridColumnStyles.Add(grdBoolColumn)

        Index = dgdAlarmRefference.TableStyles.Add(grdTableStyle)
        ' The style is mapped to the AlarmRefference table name so that the grid bound to
        ' m_DvwAlarmRefference uses it.
        dgdAlarmRefference.TableStyles(Index).MappingName = m_SettingForInput.AlarmRefference.TableName


        '##EXPORT COMMENT
        '#ExportÉâÉϦݐ¸íË£Â§
        RefreshDeviceListForExport()
        '##EXPORT COMMENT

        '#CONFIG
        txtLocation.Text = m_SettingForInput.DataLocation

        ' Only one of the two settings pages is kept. With m_IsAltevio the parameter page is
        ' dropped. Otherwise the property page is dropped and the parameter page is prepared.
        If m_IsAltevio = True Then
            tabOption.TabPages.RemoveAt(1)
        Else
            tabOption.TabPages.RemoveAt(0)
            PrepareParam()
        End If

        ' The flag is cleared last because the setup above can already have set it, for example
        ' through the password boxes' TextChanged. Without this step, closing an untouched dialog
        ' would still ask for confirmation.
        m_IsModify = False

    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub frmConfig_Closing(ByVal sender As Object, _
    '                                                         ByVal e As System.ComponentModel.CancelEventArgs) _
    '                                                                                   Handles Me.Closing
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '   Comment         :   ÉtÉHÅ[ÉÄÇï¬ÇÈéû 
    '******************************************************************************************************************************
    Private Sub frmConfig_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim Msg As String
        Dim Rtn As System.Windows.Forms.DialogResult

        ' The question is asked only while edits are pending. The OK and No paths clear m_IsModify
        ' before closing, so they pass through here without a second prompt.
        If m_IsModify = True Then

            Msg = g_ClsAppMessage.GetMessage("Message056")
            Rtn = MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            ' Choosing Cancel keeps the dialog open with all edits intact.
            If Rtn = DialogResult.Cancel Then e.Cancel = True
        End If
    End Sub
#End Region

#Region " Tab "

    Private Sub tabOption_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabOption.SelectedIndexChanged

    End Sub

#End Region

#Region " ButtonÉCÉxÉìÉg "

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    '                                                                                      Handles btnOK.Click
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '   Comment         :   ÉIÅ[ÉPÅ[É{É^ÉìÇâüÇ∑éû 
    '******************************************************************************************************************************
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim Msg As String
        Dim Answer As DialogResult
        Dim Rtn As Integer

        Try
            ' With nothing modified, the dialog closes without checking the password and without
            ' writing anything.
            If m_IsModify = False Then
                Me.Close()
                Exit Sub
            End If

            ' The new password must be 5 to 12 characters inclusive. "abcd" (4) is rejected and
            ' "abcde" (5) passes. The check runs even when only other settings changed, so a
            ' stored password outside this range blocks every save.
            If Len(txtNewPassword.Text) < 5 Or Len(txtNewPassword.Text) > 12 Then
                Msg = g_ClsAppMessage.GetMessage("Message095")
                System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If txtNewPassword.Text <> txtReNewPassword.Text Then
                Msg = g_ClsAppMessage.GetMessage("Message011")
                System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Yes saves, No discards and closes, and Cancel returns to the dialog. On No,
            ' m_IsModify is cleared first so that Closing does not ask again.
            Msg = g_ClsAppMessage.GetMessage("Message005")
            Answer = MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If Answer = DialogResult.Cancel Then Exit Sub
            If Answer = DialogResult.No Then
                m_IsModify = False
                Me.Close()
                Exit Sub
            End If

            ' Both flags are taken before ApplySetting because afterwards g_Setting is
            ' m_SettingForInput. Comparing the two data locations would then no longer show a
            ' change.
            Dim IsDataLocationModify As Boolean = False
            Dim IsInitializeDisplayOrder As Boolean = False

            Dim TmpDataLocation As String = g_Setting.DataLocation
            If g_Setting.DataLocation <> m_SettingForInput.DataLocation Then
                IsDataLocationModify = True
            End If

            If m_SettingForInput.InitializeDisplayOrder = True Then
                IsInitializeDisplayOrder = True
            End If

            Rtn = ApplySetting()
            ' This runs whether or not ApplySetting succeeded. The running setting, which after a
            ' successful write is the same object as m_SettingForInput, goes back to the old data path.
            g_Setting.DataLocation = TmpDataLocation
            ' ApplySetting returns 0 on success, -1 when WriteSetting fails and -2 when the display
            ' order reset fails.
            If Rtn <> 0 Then
                Select Case Rtn
                    Case -1
                        Msg = g_ClsAppMessage.GetMessage("Message012")
                    Case -2
                        Msg = g_ClsAppMessage.GetMessage("Message000")
                End Select
                System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' After -2 the settings are already written and in use, so the dialog closes as
                ' after a save.
                If Rtn <> -2 Then Exit Sub
            Else
                ' Only one notice is shown. When the display order was reset and the data location
                ' also changed, only the display-order message appears.
                If IsInitializeDisplayOrder = True Then
                    Msg = g_ClsAppMessage.GetMessage("Message638")
                    System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf IsDataLocationModify = True Then
                    Msg = g_ClsAppMessage.GetMessage("Message030")
                    System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            m_IsModify = False
            ' Setting DialogResult on a modal form closes it. Because m_IsModify was cleared just
            ' before, Closing does not prompt.
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            ' Any unexpected error is logged with its stack trace and reported. The dialog stays
            ' open with m_IsModify unchanged, so the user can retry or cancel.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            'Error Message 
            Msg = g_ClsAppMessage.GetMessage("Message000")
            System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    '                                                                                          Handles btnCancel.Click
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '   Comment         :   ÉLÉÉÉìÉZÉãÉ{É^ÉìÇâüÇ∑éû 
    '******************************************************************************************************************************
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Setting DialogResult closes the modal form. Closing then still asks for confirmation if
        ' edits are pending.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Function ApplySetting() As Integer
    '   Comment         :   ê›íËìOçÏê¨ 
    '******************************************************************************************************************************
    Private Function ApplySetting() As Integer


        ' The password is copied into the clone before the swap so that WriteSetting stores it
        ' with the other values.
        m_SettingForInput.Password = txtNewPassword.Text



        ' The swap must happen before WriteSetting, because the write is called on g_Setting.
        ' PrevSetting is kept so that a failed write can restore the running setting.
        Dim PrevSetting As Setting = g_Setting
        g_Setting = m_SettingForInput

        ' On a failed write, the previous setting is kept and the main window is not updated.
        If g_Setting.WriteSetting() <> 0 Then
            g_Setting = PrevSetting
            Return -1
        End If
        ' The main window picks up the new font and the enabled state of its bump-test and
        ' calibration buttons from the saved setting.
        g_MainForm.Font = g_Setting.Font
        g_MainForm.btnBump.Enabled = g_Setting.CanBumpTest
        g_MainForm.btnCalibration.Enabled = g_Setting.CanCalibration
        ' Auto mode needs both capabilities. If either is off, the checkbox is disabled and
        ' unchecked. If both are on, it is only re-enabled and its checked state is left as it
        ' was.
        If g_Setting.CanBumpTest = False Or g_Setting.CanCalibration = False Then
            g_MainForm.chkAuto.Enabled = False
            g_MainForm.chkAuto.Checked = False
        Else
            g_MainForm.chkAuto.Enabled = True
        End If

        ' Resetting the display order deletes every M_CRADLE row in the system data file. Errors
        ' from the delete are logged, and the function returns -2.
        If m_SettingForInput.InitializeDisplayOrder = True Then
            Dim OleDbCon As OleDbCon = Nothing
            Try
                ' The delete runs against g_SysDataLocation, not the data location edited in this
                ' dialog.
                OleDbCon = New OleDbCon(g_SysDataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
                Dim Sql As String = "DELETE"
                Sql += " FROM M_CRADLE"
                OleDbCon.ExecuteSql(Sql)
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
                Return -2
            Finally
                ' The Finally block runs on the -2 return as well, so the connection is
                ' disconnected whether or not the delete succeeded.
                If OleDbCon Is Nothing = False Then
                    OleDbCon.Disconnect()
                End If
            End Try
        End If
        ' 0 is returned both when the display order was not requested and when the delete
        ' succeeded.
        Return 0
    End Function

#End Region

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub TextBoxModify_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    '                                                 Handles txtNewPassword.TextChanged, _
    '                                                         txtReNewPassword.TextChanged
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '   Comment         :   PROPERTY ÇÃçXêVígópä÷êî 
    '******************************************************************************************************************************
    Private Sub TextBoxModify_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                Handles txtNewPassword.TextChanged, _
                                                        txtReNewPassword.TextChanged

        ' Any change in either box marks the dialog modified, even typing back the original text.
        m_IsModify = True
    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub DefaultAlarmSettingModify_ValueChanged( _
    '                                              ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) _
    '                                                              Handles m_SettingForInput.DefaultAlarmSettingValueChanged
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '   Comment         :   DefaultAlarmSettingÇÃä«óùécèàóù 
    '******************************************************************************************************************************
    Private Sub DefaultAlarmSettingModify_ValueChanged( _
                        ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) _
                                                        Handles m_SettingForInput.DefaultAlarmSettingValueChanged
        Dim ConvertUnit As New ConvertUnit

        ' The flag is set before the guard, so the handler's own corrective writes also mark the
        ' dialog modified.
        m_IsModify = True
        ' m_DoNotExec is raised around each corrective write. That write raises this event again,
        ' and the nested call consumes the flag here and leaves. Without the guard, every
        ' correction would run the checks again on the value just written.
        If m_DoNotExec = True Then
            m_DoNotExec = False
            Exit Sub
        End If

        ' Detached rows are not part of the table, so they are left alone.
        If e.Row.RowState <> DataRowState.Detached Then
            Dim Sensor As String = e.Row("Sensor")
            Dim Unit As String = e.Row("Unit")

            ' This branch covers the columns whose names contain "Alarm" (1stAlarm, 2ndAlarm,
            ' TWAAlarm, STELAlarm) as well as Concentration.
            If InStr(e.Column.ColumnName, "Alarm") > 0 Or e.Column.ColumnName = "Concentration" Then
                If IsNumeric(e.Row(e.Column.ColumnName)) = True Then
                    m_DoNotExec = True
                    ' A numeric entry is made positive and then formatted with the row's Digit
                    ' value. An entry of -3.5 is treated as 3.5 before formatting.
                    e.Row(e.Column.ColumnName) = g_ClsOther.DigitToFormat(Math.Abs(CSng(e.Row(e.Column.ColumnName))), e.Row("Digit"), False)
                    m_DoNotExec = False
                    ' Values above FullScale are capped at it. With FullScale 100, an entry of 150
                    ' is replaced by 100 formatted with the row's Digit.
                    If CSng(e.Row(e.Column.ColumnName)) > e.Row("FullScale") Then
                        m_DoNotExec = True
                        e.Row(e.Column.ColumnName) = g_ClsOther.DigitToFormat(e.Row("FullScale"), e.Row("Digit"), False)
                        m_DoNotExec = False
                    End If
                    ' For CH4 and i-C4H10 measured in vol%, the alarm columns are cleared to
                    ' DBNull. The unit is compared without regard to case, and Concentration is
                    ' kept. Because this runs after the cap, the cleared value is the one that
                    ' stays.
                    If (Sensor = "CH4" Or Sensor = "i-C4H10") And UCase(Unit) = "VOL%" And InStr(e.Column.ColumnName, "Alarm") > 0 Then
                        m_DoNotExec = True
                        e.Row(e.Column.ColumnName) = System.DBNull.Value
                        m_DoNotExec = False
                    End If
                    ' TWA and STEL values are kept only when the unit is exactly "ppm", compared
                    ' case-sensitively. For any other unit they are cleared.
                    If Unit <> "ppm" And (e.Column.ColumnName = "STELAlarm" Or e.Column.ColumnName = "TWAAlarm") Then
                        m_DoNotExec = True
                        e.Row(e.Column.ColumnName) = System.DBNull.Value
                        m_DoNotExec = False
                    End If
                Else
                    ' A non-numeric entry in these columns, including an empty one, becomes DBNull
                    ' and shows as "---".
                    m_DoNotExec = True
                    e.Row(e.Column.ColumnName) = System.DBNull.Value
                    m_DoNotExec = False
                End If

            ElseIf InStr(e.Column.ColumnName, "Threshold") <> 0 Then
                ' A numeric threshold is held between 20 and 50. An entry of 10 becomes 20, 75
                ' becomes 50, and 33.6 becomes 34 through CInt. A non-numeric threshold is left as
                ' entered.
                If IsNumeric(e.Row(e.Column.ColumnName)) = True Then
                    m_DoNotExec = True
                    If e.Row(e.Column.ColumnName) < 20 Then
                        e.Row(e.Column.ColumnName) = 20
                    ElseIf e.Row(e.Column.ColumnName) > 50 Then
                        e.Row(e.Column.ColumnName) = 50
                    Else
                        e.Row(e.Column.ColumnName) = CInt(Math.Abs(e.Row(e.Column.ColumnName)))
                    End If
                    m_DoNotExec = False
                End If
            ElseIf e.Column.ColumnName = "ZeroChase" Then

                ' Zero chase can never be switched on for the OXY sensor. Ticking the box for that
                ' row is undone at once.
                If Sensor = "OXY" Then
                    m_DoNotExec = True
                    e.Row(e.Column.ColumnName) = False
                    m_DoNotExec = False
                End If
            End If
        End If
    End Sub


#Region " Parameter Reset "
    '******************************************************************************************************************************
    '   Function Name   :   Private Sub mniReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    '                                                                                       Handles mniReset.Click
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '******************************************************************************************************************************
    Private Sub mniReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniReset.Click
        ' Returns the property selected in the grid to its default value. The change goes into
        ' m_SettingForInput like any other grid edit.
        pgdParameter.ResetSelectedProperty()
    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub mniDescription_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    '                                                                                              Handles mniDescription.Click
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '   Comment         :   ê‡ñæÇÃï\é¶ 
    '******************************************************************************************************************************
    Private Sub mniDescription_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDescription.Click
        ' The menu tick and the grid's help panel are toggled together, so they stay in step. Load
        ' turns both on.
        mniDescription.Checked = Not mniDescription.Checked
        pgdParameter.HelpVisible = mniDescription.Checked
    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub SettingForInputModify_ValueChanged() _
    '                                                              Handles m_SettingForInput.ValueChanged
    '   Comment         :   ê›íËílÇÃçXêV 
    '******************************************************************************************************************************
    Private Sub SettingForInputModify_ValueChanged() Handles m_SettingForInput.ValueChanged
        ' Any change made through the property grid on the clone marks the dialog as having
        ' unsaved edits.
        m_IsModify = True

    End Sub
    '******************************************************************************************************************************
    '   Function Name   :   Private Sub btnRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    '                                                                                          Handles btnRef.Click
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '******************************************************************************************************************************
    Private Sub btnRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRef.Click
        Dim ofdSelectDlg As System.Windows.Forms.OpenFileDialog

        ofdSelectDlg = New System.Windows.Forms.OpenFileDialog
        ' The dialog opens in the startup folder. RestoreDirectory puts the process's current
        ' directory back after the dialog closes.
        ofdSelectDlg.InitialDirectory = Application.StartupPath
        ofdSelectDlg.Filter = "access files (*.mdb)|*.mdb"
        ofdSelectDlg.FilterIndex = 1
        ofdSelectDlg.RestoreDirectory = True

        If ofdSelectDlg.ShowDialog() = DialogResult.OK Then

            txtLocation.Text = ofdSelectDlg.FileName
            ' Focus is moved to the box so that leaving it raises Validated, which checks the
            ' file and stores the path only if it passes.
            txtLocation.Focus()
        End If
    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub txtLocation_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    '                                                                             Handles txtLocation.Validated
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '******************************************************************************************************************************
    Private Sub txtLocation_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLocation.Validated
        Dim OleDbCon As OleDbCon = Nothing
        Dim Msg As String = ""
        Try

            ' The message is fetched before the connection is opened, so the Catch block already
            ' has it when opening or querying fails.
            Msg = g_ClsAppMessage.GetMessage("Message090")
            ' The path passes the check when the file opens and a count over table IDS runs
            ' without error. Files without that table are rejected.
            OleDbCon = New OleDbCon(txtLocation.Text, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            Dim Sql As String = "SELECT COUNT(*) AS CNT"
            Sql += " FROM IDS"

            Dim cnt As Object = OleDbCon.SelectSqlScalar(Sql)

            ' The path reaches m_SettingForInput only after the check succeeds, so a rejected path
            ' never becomes the setting that is saved.
            m_SettingForInput.DataLocation = txtLocation.Text
        Catch ex As Exception
            ' On any failure the text and m_SettingForInput both go back to the saved location.
            ' The setter marks the dialog modified, so it runs only when an earlier file was stored.
            txtLocation.Text = g_Setting.DataLocation
            If m_SettingForInput.DataLocation <> g_Setting.DataLocation Then m_SettingForInput.DataLocation = g_Setting.DataLocation
            System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If OleDbCon Is Nothing = False Then
                OleDbCon.Disconnect()

            End If
        End Try
    End Sub

    '******************************************************************************************************************************
    '   Function Name   :   Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    '                                                                                         Handles btnCreate.Click
    '   Parameter       :   ARG1->sender 
    '                           ARG2->e 
    '******************************************************************************************************************************
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Dim Msg As String
        Dim FileDlg As SaveFileDialog

        Try
            FileDlg = New SaveFileDialog
            FileDlg.FileName = ""
            ' With OverwritePrompt on, the dialog asks before an existing file is chosen; the
            ' chosen file is then overwritten by the copy below.
            FileDlg.OverwritePrompt = True
            FileDlg.Filter = "Data files (*.mdb)|*.mdb"

            If FileDlg.ShowDialog() = DialogResult.Cancel Then Exit Sub

            Dim newPath As String = FileDlg.FileName

            ' The file currently in use may not be chosen, so the live data file is never replaced
            ' by a fresh copy.
            If newPath = g_Setting.DataLocation Then
                Msg = g_ClsAppMessage.GetMessage("Message099")
                System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The embedded template is written to the chosen path, and the three database steps
            ' then run on it in this order. An exception at any step skips the remaining steps and
            ' is reported as a general error.
            g_ClsOther.Resorce2File("DockingE2.SDMLogOrg.mdb", newPath)
            CreateConfigDb(newPath)
            CreateLoggerDb(newPath)
            AlterLoggerDb(newPath)

            ' The new file is created but not selected. To use it, the user must pick it through
            ' the reference button or type its path into the location box.
            Msg = g_ClsAppMessage.GetMessage("Message010")
            System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Msg = g_ClsAppMessage.GetMessage("Message000")
            System.Windows.Forms.MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
