''' <summary>
''' Small dense matrix of doubles with 1-based row and column indexes, stored column by column in
''' one flat array. It offers accumulating matrix products with optional transposes, a 3x3 transform
''' of a vector and transposition into a new matrix.
''' </summary>
Friend Class LittleMatrix
    Public Matrix1D() As Double
    Public NumRows As Integer
    Public Sub New(ByVal newRows As Integer, ByVal newCols As Integer)
        ReDim Matrix1D(newRows * newCols - 1)
        NumRows = newRows
    End Sub
    Public ReadOnly Property NumColumns() As Integer
        Get
            ' Derived from the array length, so it is only right while Matrix1D holds exactly rows
            ' times columns entries.
            Return (UBound(Matrix1D) + 1) \ NumRows
        End Get
    End Property
    Default Public Property Value(ByVal row As Integer, ByVal col As Integer) As Double
        Get
            ' Column-major: in a 3x3 matrix, (2,3) maps to (3-1)*3 + 2 - 1 = 7.
            Value = Matrix1D((col - 1) * NumRows + row - 1)
        End Get
        Set(ByVal newValue As Double)
            Matrix1D((col - 1) * NumRows + row - 1) = newValue
        End Set
    End Property

    Public Sub MatrixMatrixMultiply(ByVal left As LittleMatrix, ByVal right As LittleMatrix, ByVal factor As Double, ByVal transLeft As Boolean, ByVal transRight As Boolean)
        Dim LeftTemp As LittleMatrix
        If transLeft Then
            LeftTemp = left.Transpose
        Else
            LeftTemp = left
        End If
        Dim RightTemp As LittleMatrix
        If transRight Then
            RightTemp = right.Transpose
        Else
            RightTemp = right
        End If
        ' then carry out the math.
        For i As Integer = 1 To NumRows
            For j As Integer = 1 To NumColumns
                For k As Integer = 1 To RightTemp.NumRows
                    Me.Value(i, j) = Me.Value(i, j) + LeftTemp.Value(i, k) * RightTemp.Value(k, j) * factor
                Next
            Next
        Next
    End Sub

    Public Sub MatrixVectorMultiply(ByRef vecX As Double, ByRef vecY As Double, ByRef vecZ As Double)
        ' In-place form: the second overload takes the inputs ByVal, so writing outX does not
        ' disturb the Y and Z results.
        MatrixVectorMultiply(vecX, vecY, vecZ, vecX, vecY, vecZ)
    End Sub
    Public Sub MatrixVectorMultiply(ByVal vecX As Double, ByVal vecY As Double, ByVal vecZ As Double, ByRef outX As Double, ByRef outY As Double, ByRef outZ As Double)
        If NumRows = 3 Then
            outX = Me.Value(1, 1) * vecX + Me.Value(1, 2) * vecY + Me.Value(1, 3) * vecZ
            outY = Me.Value(2, 1) * vecX + Me.Value(2, 2) * vecY + Me.Value(2, 3) * vecZ
            outZ = Me.Value(3, 1) * vecX + Me.Value(3, 2) * vecY + Me.Value(3, 3) * vecZ
        Else
            Throw New Exception("E819833")
        End If
    End Sub
    Public Function Transpose() As LittleMatrix
        Dim Temp As New LittleMatrix(NumColumns, NumRows)
        For i As Integer = 1 To NumRows
            For j As Integer = 1 To NumColumns
                Temp.Value(j, i) = Value(i, j)
            Next
        Next
        Return Temp
    End Function
End Class
