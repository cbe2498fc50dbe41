''' <summary>
''' Stores added values in order and returns the mean or sum of the latest N of them, or the sum of
''' all.
''' </summary>
Class MovingMean
    Dim values As New List(Of Double)
    Sub AddValue(value As Double)
        values.Add(value)
    End Sub

    Function Mean(numberOfValues As Integer) As Double
        If numberOfValues < 1 Then Throw New Exception("E234462")
        Dim total As Double = 0
        Dim count As Integer = 0
        ' Starting index clamps at 0, so a large N covers every value; with 5 values and N=3 it
        ' reads indexes 2 to 4.
        For i As Integer = Math.Max(0, values.Count - numberOfValues) To values.Count - 1
            total += values(i)
            count += 1
        Next
        ' Zero only when no value was added yet.
        If count > 0 Then
            Return total / count
        Else
            Throw New Exception("E235523")
        End If
    End Function

    Function Sum(numberOfValues As Integer) As Double
        ' With N of zero or less, start equals Count and the result is 0.
        Dim start As Integer = Math.Max(0, values.Count - numberOfValues)
        Dim total As Double = 0
        For i As Integer = start To values.Count - 1
            total += values(i)
        Next
        Return total
    End Function

    Function Sum() As Double
        Return Sum(values.Count)
    End Function
End Class
