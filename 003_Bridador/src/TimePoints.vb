''' <summary>
''' Keeps a sorted set of distinct time points as SortedDictionary keys, whose values are unused.
''' The points come from load-component time lists and sampled time-dependent formulas, from even
''' spacing, or from merging with another instance. Reads go through a list of the keys that is
''' built lazily and cached, and Merge discards that cache.
''' </summary>
Friend Class TimePoints
    Private Values As New SortedDictionary(Of Double, Integer)
    Private ValuesList As List(Of Double)

    Sub New()
        'Useful for merging
    End Sub
    Sub New(ByVal loadComponents As IEnumerable(Of ILoadComponent), ByVal totalTime As Double, Optional position As VectorDouble = Nothing, Optional ByVal minCountMult As Integer = 1)
        For Each loadComponent In loadComponents
            If TypeOf loadComponent Is LoadComponentTimeList Then
                For Each timeAndValue In DirectCast(loadComponent, LoadComponentTimeList).NativePairs
                    ' Element 0 of each pair is the time; equal times from several components
                    ' collapse into one key.
                    Me.Values(timeAndValue(0)) = 0
                Next
            ElseIf TypeOf loadComponent Is LoadComponentFormula AndAlso loadComponent.DependsOnTime Then
                Dim temp2 As IList(Of Double)

                ' With no positive total time, formula components contribute no points.
                If totalTime > 0.0# Then
                    temp2 = New FormulaToPiecewise(Function(ByVal time As Double) DirectCast(loadComponent, LoadComponentFormula).NativeValue(time, position), totalTime, minCountMult).TimePoints
                Else
                    temp2 = New List(Of Double)
                End If
                For Each time In temp2
                    Me.Values(time) = 0
                Next
            End If
        Next

        ' Ensures at least one point, time zero, when no component yields any time.
        If Me.Values.Count = 0 Then
            Me.Values(0.0#) = 0
        End If
    End Sub
    ''' <summary>
    ''' Create evenly spaced times from zero to max.
    ''' </summary>
    ''' <param name="max"></param>
    ''' <param name="count"></param>
    Sub New(ByVal max As Double, ByVal count As Integer)
        For Index = 0 To count - 1
            ' For example, max 10 and count 3 give the times 0, 5 and 10.
            Me.Values(Index / (count - 1) * max) = 0
        Next
    End Sub
    Sub Merge(ByVal other As TimePoints)
        ' Discarding the cached list makes the next read rebuild it including the merged times.
        ValuesList = Nothing
        For Each time In other.Values.Keys
            Me.Values(time) = 0
        Next
    End Sub
    Private Sub LazyGenerateList()
        If Me.ValuesList Is Nothing Then
            ' The keys come out in ascending order, so the list stays sorted.
            Me.ValuesList = New List(Of Double)(Values.Keys)
        End If
    End Sub
    Function GetAsList() As List(Of Double)
        Me.LazyGenerateList()
        Return Me.ValuesList
    End Function
    Function ByIndex(ByVal index As Integer) As Double
        LazyGenerateList()
        ' The index is zero-based over the ascending times, so index 0 is the earliest time.
        Return ValuesList(index)
    End Function
    ReadOnly Property Count As Integer
        Get
            Return Values.Count
        End Get
    End Property
End Class
