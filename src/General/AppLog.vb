Namespace General

    ''' <summary>
    ''' The program's log file. Main opens it once; every thread writes lines through WriteLine,
    ''' which keeps a line only when its level is at or below the current Mode.
    ''' </summary>
    Public Class AppLog
        ''' <summary>
        ''' Log levels, from the least to the most detailed. NONE writes nothing.
        ''' </summary>
        Public Enum EnumLogMode
            NONE
            RELEASE
            DEBUG
            INFO
            INFO_L2
            RECEIVE
            TRACE
        End Enum

        Private ReadOnly m_Lock As New Object
        Private m_Writer As IO.StreamWriter = Nothing
        Private m_Mode As EnumLogMode = EnumLogMode.RELEASE

        ''' <summary>
        ''' The most detailed level that is written.
        ''' </summary>
        Public Property Mode() As EnumLogMode
            Get
                Return m_Mode
            End Get
            Set(ByVal Value As EnumLogMode)
                m_Mode = Value
            End Set
        End Property

        ''' <summary>
        ''' Opens (appends to) the log file. Main passes 2 as the second argument; nothing in the
        ''' program says what it stands for, so it is not used.
        ''' </summary>
        Public Sub Open(ByVal path As String, ByVal n As Integer)
            SyncLock m_Lock
                CloseWriter()
                Dim fs As New IO.FileStream(path, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
                m_Writer = New IO.StreamWriter(fs, New Text.UTF8Encoding(False))
                m_Writer.AutoFlush = True
            End SyncLock
        End Sub

        ''' <summary>
        ''' Writes one time-stamped line if level is at or below Mode.
        ''' </summary>
        Public Sub WriteLine(ByVal level As EnumLogMode, ByVal text As String)
            If level = EnumLogMode.NONE OrElse m_Mode = EnumLogMode.NONE OrElse level > m_Mode Then
                Exit Sub
            End If
            SyncLock m_Lock
                If m_Writer Is Nothing Then
                    Exit Sub
                End If
                m_Writer.WriteLine(Format(Now, "yyyy/MM/dd HH:mm:ss.fff") & " [" & level.ToString() & "] " & text)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Writes one line at the RELEASE level.
        ''' </summary>
        Public Sub WriteLine(ByVal text As String)
            WriteLine(EnumLogMode.RELEASE, text)
        End Sub

        ''' <summary>
        ''' Closes the log file; later lines are dropped until Open is called again.
        ''' </summary>
        Public Sub Close()
            SyncLock m_Lock
                CloseWriter()
            End SyncLock
        End Sub

        Private Sub CloseWriter()
            If m_Writer IsNot Nothing Then
                m_Writer.Close()
                m_Writer = Nothing
            End If
        End Sub

    End Class

End Namespace
