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

End Class
