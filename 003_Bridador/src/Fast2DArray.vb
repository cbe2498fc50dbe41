''' <summary>
''' A rows × columns table of T held in one flat array, indexed (row, column) from 0.
''' </summary>
Friend Class Fast2DArray(Of T)

    ''' <summary>
    ''' Row-major storage: entry (row, column) sits at row * NumColumns + column, so in a 2 × 3
    ''' table (1, 2) is element 5.
    ''' </summary>
    Private ReadOnly Data As T()
    Private ReadOnly _NumRows As Integer
    Private ReadOnly _NumColumns As Integer

    Public Sub New(ByVal numRows As Integer, ByVal numColumns As Integer)
        If numRows < 0 Or numColumns < 0 Then Throw New ArgumentOutOfRangeException(NameOf(numRows))
        _NumRows = numRows
        _NumColumns = numColumns
        ' An upper bound of -1 gives an empty array, so a table with zero rows or columns is
        ' valid.
        Data = New T(numRows * numColumns - 1) {}
    End Sub

    Public ReadOnly Property NumRows As Integer
        Get
            Return _NumRows
        End Get
    End Property

    Public ReadOnly Property NumColumns As Integer
        Get
            Return _NumColumns
        End Get
    End Property

    Default Public Property Item(ByVal row As Integer, ByVal column As Integer) As T
        Get
            Return Data(Index(row, column))
        End Get
        Set(ByVal value As T)
            Data(Index(row, column)) = value
        End Set
    End Property

    Private Function Index(ByVal row As Integer, ByVal column As Integer) As Integer
        ' Each index is checked on its own because the flat index alone would accept (0, 3) in a 2
        ' × 3 table and return (1, 0).
        If row < 0 Or row >= _NumRows Or column < 0 Or column >= _NumColumns Then Throw New IndexOutOfRangeException()
        Return row * _NumColumns + column
    End Function

End Class
