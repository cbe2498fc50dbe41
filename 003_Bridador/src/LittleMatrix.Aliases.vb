Partial Friend Class LittleMatrix

    ''' <summary>
    ''' The same entry as the default property Value, under the name some callers use.
    ''' </summary>
    Public Property Data(ByVal row As Integer, ByVal col As Integer) As Double
        Get
            Return Value(row, col)
        End Get
        Set(ByVal newValue As Double)
            Value(row, col) = newValue
        End Set
    End Property

    ''' <summary>
    ''' The same entry as the default property Value, under the name some callers use.
    ''' </summary>
    Public Property Item(ByVal row As Integer, ByVal col As Integer) As Double
        Get
            Return Value(row, col)
        End Get
        Set(ByVal newValue As Double)
            Value(row, col) = newValue
        End Set
    End Property

    ''' <summary>
    ''' Replaces (x, y, z) with this 3×3 matrix times (x, y, z).
    ''' </summary>
    Public Sub MatrixVectorMultiply(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Dim newX As Double = Value(1, 1) * x + Value(1, 2) * y + Value(1, 3) * z
        Dim newY As Double = Value(2, 1) * x + Value(2, 2) * y + Value(2, 3) * z
        Dim newZ As Double = Value(3, 1) * x + Value(3, 2) * y + Value(3, 3) * z
        x = newX
        y = newY
        z = newZ
    End Sub
End Class
