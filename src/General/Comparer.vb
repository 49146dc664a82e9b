Namespace General

    ''' <summary>
    ''' ListView sorter: compares two ListViewItems by the text of one column, as strings,
    ''' numbers or dates, ascending or descending.
    ''' </summary>
    Public Class Comparer
        Implements IComparer

        ''' <summary>
        ''' How the column texts are compared.
        ''' </summary>
        Public Enum SortType
            ByString
            ByDecimal
            ByDateTime
        End Enum

        ''' <summary>
        ''' Sort direction.
        ''' </summary>
        Public Enum SortOrder
            Ascending
            Descending
        End Enum

        Private m_Column As Integer = 0
        Private m_Order As SortOrder = SortOrder.Ascending
        Private m_ColType As SortType = SortType.ByString

        ''' <summary>
        ''' How the sort column is compared.
        ''' </summary>
        Public Property ColType() As SortType
            Get
                Return m_ColType
            End Get
            Set(ByVal Value As SortType)
                m_ColType = Value
            End Set
        End Property

        ''' <summary>
        ''' True when the list is sorted ascending by column col; False for any other column.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal col As Integer) As Boolean
            Get
                Return col = m_Column AndAlso m_Order = SortOrder.Ascending
            End Get
        End Property

        ''' <summary>
        ''' The same as Item(col).
        ''' </summary>
        Public ReadOnly Property colAsc(ByVal col As Integer) As Boolean
            Get
                Return Item(col)
            End Get
        End Property

        ''' <summary>
        ''' Sets the column, the direction (True = ascending) and the comparison; returns this sorter.
        ''' </summary>
        Public Function Sorter(ByVal col As Integer, ByVal ascending As Boolean, Optional ByVal type As SortType = SortType.ByString) As IComparer
            If ascending Then
                Return Sorter(col, SortOrder.Ascending, type)
            End If
            Return Sorter(col, SortOrder.Descending, type)
        End Function

        ''' <summary>
        ''' Sets the column, the direction and the comparison; returns this sorter.
        ''' </summary>
        Public Function Sorter(ByVal col As Integer, ByVal order As SortOrder, ByVal type As SortType) As IComparer
            m_Column = col
            m_Order = order
            m_ColType = type
            Return Me
        End Function

        ''' <summary>
        ''' Compares two ListViewItems by the sort column. Texts that do not convert to the
        ''' column's type (and missing cells) come before those that do, and compare as strings.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim a As String = CellText(x)
            Dim b As String = CellText(y)
            Dim ret As Integer

            Select Case m_ColType
                Case SortType.ByDecimal
                    Dim da, db As Decimal
                    ret = CompareParsed(Decimal.TryParse(a, Globalization.NumberStyles.Any, Nothing, da), _
                                        Decimal.TryParse(b, Globalization.NumberStyles.Any, Nothing, db), _
                                        da.CompareTo(db), a, b)
                Case SortType.ByDateTime
                    Dim ta, tb As Date
                    ret = CompareParsed(Date.TryParse(a, ta), Date.TryParse(b, tb), ta.CompareTo(tb), a, b)
                Case Else
                    ret = String.Compare(a, b, StringComparison.CurrentCulture)
            End Select

            If m_Order = SortOrder.Descending Then
                ret = -ret
            End If
            Return ret
        End Function

        Private Function CompareParsed(ByVal okA As Boolean, ByVal okB As Boolean, ByVal valueCompare As Integer, ByVal a As String, ByVal b As String) As Integer
            If okA AndAlso okB Then
                Return valueCompare
            ElseIf okA Then
                Return 1
            ElseIf okB Then
                Return -1
            End If
            Return String.Compare(a, b, StringComparison.CurrentCulture)
        End Function

        Private Function CellText(ByVal item As Object) As String
            Dim lvi As ListViewItem = TryCast(item, ListViewItem)
            If lvi Is Nothing OrElse m_Column < 0 OrElse m_Column >= lvi.SubItems.Count Then
                Return ""
            End If
            Return lvi.SubItems(m_Column).Text
        End Function

    End Class

End Namespace
