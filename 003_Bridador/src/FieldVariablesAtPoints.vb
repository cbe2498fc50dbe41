''' <summary>
''' Stores values of several field variables at numbered points, with one Double array per variable
''' type created on its first write. Reading a variable that was never written returns NoValue,
''' while unwritten points of a written variable read as 0. NumberOfPoints reports the highest point
''' index written, not a count of points.
''' </summary>
Friend Class FieldVariablesAtPoints
    Private values As New Dictionary(Of FieldVariableType, Double())
    Private _numberOfPoints As Integer
    Private MaxPoints As Integer

    Public Sub New(numberOfPoints As Integer)
        MaxPoints = numberOfPoints
    End Sub

    Sub New()
        MaxPoints = 27
    End Sub

    Default Public Property Value(fieldVariableId As FieldVariableType, pointNumber As Integer) As Double
        Get
            Dim array() As Double
            If values.TryGetValue(fieldVariableId, array) Then
                Return array(pointNumber)
            Else
                Return NoValue
            End If
        End Get
        Set(newValue As Double)
            If values.ContainsKey(fieldVariableId) = False Then
                ' The array has MaxPoints + 1 slots, indices 0 to MaxPoints (28 slots with the
                ' default of 27), so a larger point index throws.
                Dim array(MaxPoints) As Double
                values(fieldVariableId) = array
            End If
            values(fieldVariableId)(pointNumber) = newValue
            _numberOfPoints = Math.Max(_numberOfPoints, pointNumber)
        End Set
    End Property

    Public Sub Remove(fieldVariableId As FieldVariableType)
        values.Remove(fieldVariableId)
    End Sub

    Public Function Has(fieldVariableId As FieldVariableType) As Boolean
        Return values.ContainsKey(fieldVariableId)
    End Function

    Public Function Types() As IEnumerable(Of FieldVariableType)
        Return values.Keys
    End Function

    Public Function NumberOfPoints() As Integer
        Return _numberOfPoints
    End Function
End Class
