''' <summary>
''' Calls the supplied function only once, on the first Value call, and returns the cached result on
''' every later call.
''' </summary>
Friend Class LazyEvaluator(Of T)
    Private Result As T
    Private Evaluated As Boolean = False
    Private Func As DelegateFunction(Of T)

    Public Sub New(pickFace As DelegateFunction(Of T))
        Func = pickFace
    End Sub

    Public Function Value() As T
        If Not Evaluated Then
            Result = Func()
            Evaluated = True
        End If
        Return Result
    End Function
End Class
