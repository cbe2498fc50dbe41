''' <summary>
''' Stores per-element field values as one fixed array per field type, indexed by local node or
''' integration point. Types that were never set read back as NoValue.
''' </summary>
Public Class FieldValuesOneElement
    Private values As New Dictionary(Of FieldValueType, Double())
    Private NumLocalNodes As Integer

    Default Public Property Value(ByVal fieldVal As FieldValueType, ByVal localNodeOrPoint As Integer) As Double
        Get
            Dim thing As Double() = Nothing
            If values.TryGetValue(fieldVal, thing) Then
                Return thing(localNodeOrPoint)
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal value As Double)
            If Not values.ContainsKey(fieldVal) Then
                ' The array has 28 slots, indices 0 to 27, and a larger index throws
                ' IndexOutOfRangeException.
                Dim thing(27) As Double
                values(fieldVal) = thing
            End If

            values(fieldVal)(localNodeOrPoint) = value
            ' This keeps the highest index written so far; for example, writes at 0 and 7 give 7.
            NumLocalNodes = Math.Max(NumLocalNodes, localNodeOrPoint)
        End Set
    End Property

    Public Function Types() As IEnumerable(Of FieldValueType)
        Return values.Keys
    End Function

    Public Function NumberOfLocalNodes() As Integer
        Return NumLocalNodes
    End Function
End Class
