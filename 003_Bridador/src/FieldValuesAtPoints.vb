''' <summary>
''' One array per field value type, created on first write with indices 0 to MaxPoints. The arrays
''' never grow, so a point number above MaxPoints throws on get or set.
''' </summary>
Public Class FieldValuesAtPoints
    'The way these arrays are set up is that the first dimension is the type of field value eg. radial stress.
    'The second dimension is the Point Number. Note that this is NOT the element number! However, to get the
    'element number, simply divide the PointNumber by 27.

    'callresultattrialpoint returns 1.0633823966279327e37 if an entry does not exist in the array
    Private values As New Dictionary(Of FieldValueType, Double())
    Private _numberOfPoints As Integer
    Private MaxPoints As Integer

    Public Sub New(ByVal pointCount As Integer)
        MaxPoints = pointCount
    End Sub

    Public Sub New()
        MaxPoints = 27
    End Sub

    Default Property Value(fieldVal As FieldValueType, pointNumber As Integer) As Double
        Get
            Dim allFieldVals As Double()
            If values.TryGetValue(fieldVal, allFieldVals) Then
                Return allFieldVals(pointNumber)
            Else
                ' Same not-set marker that NodeFieldValue uses.
                Return NoValue
            End If
        End Get
        Set(newValue As Double)
            If Not values.ContainsKey(fieldVal) Then
                Dim a(MaxPoints) As Double
                values(fieldVal) = a
            End If

            values(fieldVal)(pointNumber) = newValue
            ' Highest point number written, not a count of writes.
            _numberOfPoints = Math.Max(_numberOfPoints, pointNumber)
        End Set
    End Property

    Public Function Types() As IEnumerable(Of FieldValueType)
        Return values.Keys
    End Function

    Public Function NumberOfPoints() As Integer
        Return _numberOfPoints
    End Function


End Class
