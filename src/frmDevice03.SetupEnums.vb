' Gives each setup option of the device form a fixed integer index from 0 to 21, covering bump and
' calibration limits, logging, display, zeroing, password, wake-up, buzzer and span settings.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices.Marshal
Imports DockingE2.Filter

Partial Public Class frmDevice03
    Inherits System.Windows.Forms.Form

#Region "  count variable declarations  "
    ''' <summary>
    ''' Values are consecutive with no gaps, so inserting or reordering a member shifts every later
    ''' index.
    ''' </summary>
    Private Enum SetupEnums As Integer
        enumBumpLimit = 0
        enumBumpLimDisp = 1
        enumBumpLimCheck = 2
        enumBumpTime = 3
        enumBumpThreshold = 4
        enumBumpFailCalTime = 5
        enumBumpFailAfter = 6
        enumConfirmation = 7
        enumLogOverWrite = 8
        enumCalLimit = 9
        enumCalLimDisp = 10
        enumCalLimCheck = 11
        enumLcdBackLight = 12
        enumAutoZero = 13
        enumDemandZero = 14
        enumUseUserPassword = 15
        enumUserPassword = 16
        enumPasswordProtect = 17
        enumAutoWakeUP = 18
        enumBuzzerSelect = 19
        enumSpanAllowance = 20
        enumCaltime = 21
    End Enum
#End Region


End Class
