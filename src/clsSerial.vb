''' <summary>
''' The cradle's serial port. BaseCommunication sets only PortName; the line settings stay at the
''' SerialPort defaults. Text goes out and comes in one byte per character (Latin-1), so the
''' frames' control characters and any byte value pass unchanged.
''' </summary>
Public Class clsSerial
    Inherits System.IO.Ports.SerialPort

    Public Sub New()
        MyBase.New()
        Me.Encoding = System.Text.Encoding.GetEncoding(28591)
    End Sub

    ''' <summary>
    ''' Opens the port if it is closed. A port that is busy, absent or refused stays closed without
    ''' an exception; the caller tests IsOpen and tries again.
    ''' </summary>
    Public Sub SerialOpen()
        If IsOpen Then
            Exit Sub
        End If
        Try
            Open()
        Catch ex As UnauthorizedAccessException
        Catch ex As System.IO.IOException
        End Try
    End Sub

End Class
