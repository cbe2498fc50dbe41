''' <summary>
''' Steps through parallel key and value arrays together, yielding each position as a two-element
''' {key, value} array; it starts before the first element, so MoveNext must be called before
''' Current.
''' </summary>
Class InterpolationTableEnumerator
    Implements IEnumerator(Of Double())

    Dim CurrentIndex As Integer
    Dim Keys() As Double
    Dim Values() As Double

    Public Sub New(keys() As Double, values() As Double)
        Me.Keys = keys
        Me.Values = values
        CurrentIndex = -1
    End Sub

    Public ReadOnly Property Current As Double() Implements IEnumerator(Of Double()).Current
        Get
            ' Each read allocates a new array, and reading before the first MoveNext or after the
            ' end goes out of range.
            Return {Keys(CurrentIndex), Values(CurrentIndex)}
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        CurrentIndex = CurrentIndex + 1
        ' The key array sets the length, so the value array must be at least as long; with 3 keys,
        ' MoveNext returns True for indices 0, 1 and 2, then False.
        Return CurrentIndex <= Keys.Length - 1
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        CurrentIndex = -1
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' No resources are held, so Dispose only records that it has been called.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
