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
        ''' Opens (appends to) the log file. Older logs in the same folder whose names differ from
        ''' this one only by their digits (the time stamp) are deleted but for the newest
        ''' keepCount of them.
        ''' </summary>
        Public Sub Open(ByVal path As String, ByVal keepCount As Integer)
            SyncLock m_Lock
                CloseWriter()
                DeleteOldLogs(path, keepCount)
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

        ''' <summary>
        ''' Deletes the older generations of the log named by path, keeping the newest keepCount.
        ''' </summary>
        Private Sub DeleteOldLogs(ByVal path As String, ByVal keepCount As Integer)
            Dim dir As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
            Dim name As String = IO.Path.GetFileName(path)
            Dim ext As String = IO.Path.GetExtension(name)
            Dim prefix As String = IO.Path.GetFileNameWithoutExtension(name).TrimEnd("0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "-"c, "_"c)
            Dim olds As New List(Of String)

            If keepCount < 0 OrElse Not IO.Directory.Exists(dir) Then
                Exit Sub
            End If
            For Each f As String In IO.Directory.GetFiles(dir)
                Dim fn As String = IO.Path.GetFileName(f)
                If fn <> name AndAlso fn.Length > prefix.Length + ext.Length _
                    AndAlso fn.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) _
                    AndAlso fn.EndsWith(ext, StringComparison.OrdinalIgnoreCase) Then
                    Dim stamp As String = fn.Substring(prefix.Length, fn.Length - prefix.Length - ext.Length)
                    If stamp.Trim("0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "-"c, "_"c) = "" Then
                        olds.Add(f)
                    End If
                End If
            Next
            ' Time-stamped names sort oldest first.
            olds.Sort(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To olds.Count - keepCount - 1
                Try
                    IO.File.Delete(olds(i))
                Catch ex As IO.IOException
                    ' A log still open elsewhere stays.
                Catch ex As UnauthorizedAccessException
                    ' So does a read-only one.
                End Try
            Next
        End Sub

    End Class

End Namespace
