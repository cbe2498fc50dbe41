''' <summary>
''' Integrand that gives 2π times the X coordinate at a point, returned as a 1×1 matrix. X is
''' interpolated from the node coordinates with the element's shape functions. The derivative and
''' inverse-Jacobian arguments are not used.
''' </summary>
Friend Class IntegrandMatrixCircumference
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private NodeCoordinates() As VectorDouble

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal nodecoordinates() As VectorDouble)
        Me.ThisElement = thisElement
        Me.NodeCoordinates = nodecoordinates
    End Sub

    Public Function Value(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByVal NR() As Double,
                    ByVal NS() As Double, ByVal NT() As Double, ByVal inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        ' Indices run from 1 to Etype, so NodeCoordinates must be 1-based, with at least Etype + 1
        ' slots.
        Dim shapeFunctions(ThisElement.Etype) As Double
        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)

        Dim x As Double = 0.0
        For s2 = 1 To ThisElement.Etype
            x += NodeCoordinates(s2).X * shapeFunctions(s2)
        Next
        Dim answer As New LittleMatrix(1, 1)
        answer(1, 1) = 2 * Math.PI * x
        Return answer
    End Function
End Class
