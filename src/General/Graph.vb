Namespace General

    ''' <summary>
    ''' The trend graph of frmTrend. The form fills the sample arrays and one PointData per sensor,
    ''' sets the margins, Graphics, Width and Height, then calls the Draw subs in order. X values are
    ''' the form's own units (DataX); Y values are the stored values times DataMagnification.
    ''' </summary>
    Public Class Graph

        ''' <summary>
        ''' One sensor's series: its Y values (one per sample, same index as DataX), its Y range and
        ''' the settings used to label it.
        ''' </summary>
        Public Class PointData
            Public Caption As String = ""
            Public Enable As Boolean
            Public SensorNo As Integer
            Public DataY() As Single
            Public MinY As Double
            Public MaxY As Double
            Public DefMinY As Double
            Public DefMaxY As Double
            Public OldMinY As Double
            Public OldMaxY As Double
            Public FullScale As Double
            Public Digit As Double
            ''' <summary>Decimal places of the values.</summary>
            Public Point As Integer
            Public Unit As String = ""
            Public Ratio As Double
            ''' <summary>
            ''' Where the Y labels go: a value of 0 or more is the labels' right edge from the left
            ''' side, a negative value the right edge measured back from the right side.
            ''' </summary>
            Public PosX As Integer
            Public IrHighChg As Double
            Public IrHighFS As Double
            Public IrHighPoint As Integer
            Public IrHighUnit As String = ""
        End Class

        ''' <summary>
        ''' The series of the graph, in sensor order.
        ''' </summary>
        Public Class PointDataCollection
            Inherits CollectionBase

            Public Sub Add(ByVal data As PointData)
                List.Add(data)
            End Sub

            Default Public ReadOnly Property Item(ByVal index As Integer) As PointData
                Get
                    Return CType(List(index), PointData)
                End Get
            End Property
        End Class

        ' Sample arrays, all indexed alike.
        Public DataX() As Double
        Public DataDate() As Date
        Public DataSEQNO() As Integer
        ''' <summary>0 for a sample, another value for an event row.</summary>
        Public DataType() As Integer
        Public DataXLabel() As String
        Public DataMagnification As Integer = 1

        ' X range shown, the full range and the range before the last zoom.
        Public MinX As Double
        Public MaxX As Double
        Public DefMinX As Double
        Public DefMaxX As Double
        Public OldMinX As Double
        Public OldMaxX As Double
        ' Scroll bar values before the last zoom.
        Public OldValX As Integer
        Public OldValY As Integer

        Public MarginLeft As Integer
        Public MarginRight As Integer
        Public MarginTop As Integer
        Public MarginBottom As Integer
        ''' <summary>Size of the drawing surface, in its own units.</summary>
        Public Width As Integer
        Public Height As Integer

        Public Graphics As System.Drawing.Graphics
        Public Pen As New System.Drawing.Pen(System.Drawing.Color.Black)
        Public Brush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        ''' <summary>Format of the Y labels; its Alignment places them against PosX.</summary>
        Public StrFormatYLabel As New System.Drawing.StringFormat

        Public PointDatas As New PointDataCollection

        Private m_Font As New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 8)
        Private m_Center As New System.Drawing.StringFormat With {.Alignment = System.Drawing.StringAlignment.Center}

        ' Number of Y graduations.
        Private Const Y_DIVISIONS As Integer = 10
        ' Screen coordinates are held within this, however far a zoom puts a point off the graph.
        Private Const COORD_LIMIT As Double = 1000000.0

        ''' <summary>
        ''' Index of the last sample, or -1 when there is none.
        ''' </summary>
        Public ReadOnly Property DataUBound() As Integer
            Get
                If DataX Is Nothing Then Return -1
                Return DataX.GetUpperBound(0)
            End Get
        End Property

        ''' <summary>
        ''' Turns a point on the drawing surface into graph values: X in DataX units and Y in the
        ''' units of series index.
        ''' </summary>
        Public Function TranslatePoint(ByVal p As System.Drawing.Point, ByVal index As Integer) As System.Drawing.Point
            Dim pd As PointData = PointDatas(index)
            Dim x As Double = MinX + (p.X - MarginLeft) * (MaxX - MinX) / PlotWidth()
            Dim y As Double = pd.MinY + (Height - MarginBottom - p.Y) * (pd.MaxY - pd.MinY) / PlotHeight()
            Return New System.Drawing.Point(CInt(x), CInt(y))
        End Function

        ''' <summary>
        ''' Draws the dotted horizontal graduation lines with Pen.
        ''' </summary>
        Public Sub DrawGraphYGraduation()
            For k As Integer = 1 To Y_DIVISIONS - 1
                Dim y As Single = CSng(MarginTop + k * PlotHeight() / Y_DIVISIONS)
                Graphics.DrawLine(Pen, MarginLeft, y, Width - MarginRight, y)
            Next
        End Sub

        ''' <summary>
        ''' Draws the values of series index at each Y graduation, and its unit above them, with
        ''' Brush at the series' PosX.
        ''' </summary>
        Public Sub DrawGraphYLabel(ByVal index As Integer)
            Dim pd As PointData = PointDatas(index)
            Dim right As Single = If(pd.PosX >= 0, pd.PosX, Width + pd.PosX)
            Dim h As Single = m_Font.GetHeight(Graphics)
            Dim w As Single = Math.Max(right, 1)

            For k As Integer = 0 To Y_DIVISIONS
                Dim v As Double = (pd.MinY + k * (pd.MaxY - pd.MinY) / Y_DIVISIONS) / DataMagnification
                Dim y As Single = CSng(Height - MarginBottom - k * PlotHeight() / Y_DIVISIONS - h / 2)
                Graphics.DrawString(FormatValue(v, pd.Point), m_Font, Brush, New System.Drawing.RectangleF(right - w, y, w, h), StrFormatYLabel)
            Next
            Graphics.DrawString(pd.Unit, m_Font, Brush, New System.Drawing.RectangleF(right - w, MarginTop - h - 2, w, h), StrFormatYLabel)
        End Sub

        ''' <summary>
        ''' Draws the dotted vertical graduation lines with Pen and the time of each under the graph.
        ''' </summary>
        Public Sub DrawGraphXLabel()
            Dim n As Integer = Math.Max(1, Math.Min(10, CInt(PlotWidth()) \ 90))
            Dim h As Single = m_Font.GetHeight(Graphics)
            Dim bottom As Integer = Height - MarginBottom

            For k As Integer = 0 To n
                Dim x As Single = CSng(MarginLeft + k * PlotWidth() / n)
                If k > 0 And k < n Then
                    Graphics.DrawLine(Pen, x, MarginTop, x, bottom)
                End If
                Dim text As String = TimeLabel(MinX + k * (MaxX - MinX) / n)
                Graphics.DrawString(text, m_Font, Brush, New System.Drawing.RectangleF(x - 50, bottom + 2, 100, h), m_Center)
            Next
        End Sub

        ''' <summary>
        ''' Draws the frame of the plot area with Pen.
        ''' </summary>
        Public Sub DrawGraphFrameLine()
            Graphics.DrawRectangle(Pen, MarginLeft, MarginTop, CInt(PlotWidth()), CInt(PlotHeight()))
        End Sub

        ''' <summary>
        ''' Draws series index with Pen, inside the plot area. Event rows and values of -100 or less
        ''' (no reading) break the line.
        ''' </summary>
        Public Sub DrawGraphLine(ByVal index As Integer)
            Dim pd As PointData = PointDatas(index)
            If pd.DataY Is Nothing Then Exit Sub

            Dim run As New List(Of System.Drawing.PointF)
            Graphics.SetClip(New System.Drawing.Rectangle(MarginLeft, MarginTop, CInt(PlotWidth()) + 1, CInt(PlotHeight()) + 1))
            Try
                For j As Integer = 0 To Math.Min(DataUBound, pd.DataY.GetUpperBound(0))
                    If DataType(j) = 0 AndAlso pd.DataY(j) / DataMagnification > -100 Then
                        run.Add(New System.Drawing.PointF(ScreenX(DataX(j)), ScreenY(pd.DataY(j), pd)))
                    Else
                        DrawRun(run)
                    End If
                Next
                DrawRun(run)
            Finally
                Graphics.ResetClip()
            End Try
        End Sub

        ''' <summary>
        ''' Draws the title centred above the plot area with Brush.
        ''' </summary>
        Public Sub DrawGraphHeader(ByVal text As String)
            Dim h As Single = m_Font.GetHeight(Graphics)
            Dim y As Single = Math.Max(0, MarginTop - 2 * h - 4)
            Graphics.DrawString(text, m_Font, Brush, New System.Drawing.RectangleF(0, y, Width, h), m_Center)
        End Sub

        ''' <summary>
        ''' Draws text centred below the time labels with Brush.
        ''' </summary>
        Public Sub DrawGraphFooter(ByVal text As String)
            Dim h As Single = m_Font.GetHeight(Graphics)
            Graphics.DrawString(text, m_Font, Brush, New System.Drawing.RectangleF(0, Height - MarginBottom + h + 4, Width, h), m_Center)
        End Sub

        ''' <summary>
        ''' Draws a vertical line with Pen at sample index, when it lies in the X range shown.
        ''' </summary>
        Public Sub DrawCursor(ByVal index As Integer)
            If index < 0 Or index > DataUBound Then Exit Sub
            If DataX(index) < MinX Or DataX(index) > MaxX Then Exit Sub
            Dim x As Single = ScreenX(DataX(index))
            Graphics.DrawLine(Pen, x, MarginTop, x, Height - MarginBottom)
        End Sub

        ''' <summary>
        ''' Marks an event at X value x: a triangle with Brush, halfWidth wide each side and
        ''' markerHeight high, hanging from the top of the plot area, and text beside it, offset
        ''' further down.
        ''' </summary>
        Public Sub DrawEvent(ByVal x As Double, ByVal halfWidth As Integer, ByVal markerHeight As Integer, ByVal text As String, ByVal offset As Integer)
            If x < MinX Or x > MaxX Then Exit Sub
            Dim sx As Single = ScreenX(x)
            Dim marker() As System.Drawing.PointF = { _
                New System.Drawing.PointF(sx - halfWidth, MarginTop), _
                New System.Drawing.PointF(sx + halfWidth, MarginTop), _
                New System.Drawing.PointF(sx, MarginTop + markerHeight)}
            Graphics.FillPolygon(Brush, marker)
            Graphics.DrawString(text, m_Font, Brush, sx + halfWidth, MarginTop + markerHeight + offset)
        End Sub

        Private Function PlotWidth() As Double
            Return Math.Max(1, Width - MarginLeft - MarginRight)
        End Function

        Private Function PlotHeight() As Double
            Return Math.Max(1, Height - MarginTop - MarginBottom)
        End Function

        Private Function ScreenX(ByVal x As Double) As Single
            Dim span As Double = If(MaxX = MinX, 1, MaxX - MinX)
            Return Limit(MarginLeft + (x - MinX) * PlotWidth() / span)
        End Function

        Private Function ScreenY(ByVal y As Double, ByVal pd As PointData) As Single
            Dim span As Double = If(pd.MaxY = pd.MinY, 1, pd.MaxY - pd.MinY)
            Return Limit(Height - MarginBottom - (y - pd.MinY) * PlotHeight() / span)
        End Function

        Private Shared Function Limit(ByVal v As Double) As Single
            Return CSng(Math.Max(-COORD_LIMIT, Math.Min(COORD_LIMIT, v)))
        End Function

        ''' <summary>
        ''' Draws the points collected so far as one line (a dot when alone) and empties the list.
        ''' </summary>
        Private Sub DrawRun(ByVal run As List(Of System.Drawing.PointF))
            If run.Count = 1 Then
                Using dot As New System.Drawing.SolidBrush(Pen.Color)
                    Graphics.FillRectangle(dot, run(0).X - 1, run(0).Y - 1, 2, 2)
                End Using
            ElseIf run.Count > 1 Then
                Graphics.DrawLines(Pen, run.ToArray())
            End If
            run.Clear()
        End Sub

        ''' <summary>
        ''' The time at X value x, read between the two samples around it; "" without samples.
        ''' </summary>
        Private Function TimeLabel(ByVal x As Double) As String
            Dim last As Integer = DataUBound
            If last < 0 OrElse DataDate Is Nothing Then Return ""
            Dim j As Integer = 0
            Do While j < last - 1 AndAlso DataX(j + 1) < x
                j += 1
            Loop
            Dim t As Date = DataDate(j)
            If j < last AndAlso DataX(j + 1) <> DataX(j) Then
                Dim ticks As Double = (DataDate(j + 1) - DataDate(j)).Ticks * (x - DataX(j)) / (DataX(j + 1) - DataX(j))
                t = DataDate(j).AddTicks(CLng(ticks))
            End If
            ' To the nearest second, as the label shows seconds.
            t = New Date(CLng(Math.Round(t.Ticks / TimeSpan.TicksPerSecond)) * TimeSpan.TicksPerSecond)
            Return Format(t, "HH:mm:ss")
        End Function

        Private Shared Function FormatValue(ByVal v As Double, ByVal point As Integer) As String
            Return v.ToString("F" & CStr(Math.Max(0, point)))
        End Function

    End Class

End Namespace
