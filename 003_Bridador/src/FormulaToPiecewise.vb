''' <summary>
''' Approximates a formula over the time range from 0 to a limit by a piecewise-linear set of kept
''' time points. The constructor samples the formula, raised to an optional exponent, at evenly
''' spaced times. It then recursively splits the range at the sample farthest from the straight
''' chord until every sample lies within a tolerance of its chord. TimePoints returns the kept times
''' in ascending order, and ErrorCount reports how often a split reached adjacent samples.
''' </summary>
Class FormulaToPiecewise
    Private ReadOnly Formula As DelegateDoubleToDouble
    Private ReadOnly MaxTime As Double
    Private ReadOnly MaxPoints As Integer = 10001
    Public ReadOnly RelativeError As Double = 0.0001
    Private FunctionValues As Double()
    Private Epsilon As Double
    Private KeptTimes As New List(Of Double)
    Private _ErrorCount As Integer
    Public Sub New(sourceFormula As DelegateDoubleToDouble, timeLimit As Double, Optional exponent As Integer = 1)
        Me.Formula = sourceFormula
        Me.MaxTime = timeLimit
        DoIt(exponent)
    End Sub
    Public ReadOnly Property ErrorCount As Integer
        Get
            Return _ErrorCount
        End Get
    End Property
    Private Sub DoIt(exponent As Integer)
        _ErrorCount = 0
        Dim max = [Double].MinValue
        Dim min = [Double].MaxValue
        ReDim FunctionValues(MaxPoints - 1)
        For i = 0 To MaxPoints - 1
            Dim value = Formula.Invoke(TimeOf(i)) ^ exponent
            max = Math.Max(max, value)
            min = Math.Min(min, value)
            FunctionValues(i) = value
        Next
        ' The tolerance is relative to the sampled range: values from -2 to 3 give 5 * 0.0001 =
        ' 0.0005. A constant formula gives a tolerance of zero, so only the two end times are
        ' kept.
        Epsilon = (max - min) * RelativeError
        Keep(0)
        ' The order of left half, then split point, then right half keeps the times ascending,
        ' which Keep checks.
        SubDivide(0, MaxPoints - 1)
        Keep(MaxPoints - 1)
    End Sub

    Public Function TimePoints() As IList(Of Double)
        Return KeptTimes
    End Function
    Private Function TimeOf(index As Integer) As Double
        ' With 10001 samples, index 5000 and a limit of 2 give 5000 / 10000 * 2 = 1.0.
        Return index / (MaxPoints - 1) * MaxTime
    End Function
    Private Sub SubDivide(startIndex As Integer, endIndex As Integer)
        If startIndex + 1 >= endIndex Then _ErrorCount += 1
        Dim maxIndex As New Integer, maxDistance As New Double
        For index = startIndex + 1 To endIndex - 1
            Dim distance = DistanceFromLine(startIndex, endIndex, index)
            If distance > maxDistance Then
                maxDistance = distance
                maxIndex = index
            End If
        Next
        ' A split point found here lies strictly between the two ends, so each recursion works on
        ' a shorter range.
        If maxDistance > Epsilon AndAlso Epsilon > 0 Then
            SubDivide(startIndex, maxIndex)
            Keep(maxIndex)
            SubDivide(maxIndex, endIndex)
        End If
    End Sub
    Private Function DistanceFromLine(startIndex As Integer, endIndex As Integer, testIndex As Integer) As Double
        ' The chord value comes from linear interpolation between the end samples; start 0, end 10
        ' and test 3 give a fraction of 0.3.
        Dim testFrac As Double = (testIndex - startIndex) / (endIndex - startIndex)
        Return Math.Abs(FunctionValues(testIndex) - (testFrac * FunctionValues(endIndex) + (1 - testFrac) * FunctionValues(startIndex)))
    End Function
    Private Sub Keep(index As Integer)
        KeptTimes.Add(TimeOf(index))
        ' Times must strictly increase. A zero time limit makes every time 0, so the final Keep
        ' throws.
        If KeptTimes.Count >= 2 AndAlso KeptTimes(KeptTimes.Count - 1) <= KeptTimes(KeptTimes.Count - 2) Then Throw New Exception("E129534")
    End Sub
End Class
