''' <summary>
''' Integrand equal to the global position of the point, a 3 by 1 column (x, y, z). Integrated over
''' an element it gives the first moment of volume.
''' </summary>
Friend Class IntegrandCentroid
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private NodeCoordinates() As VectorDouble

    Public Sub New(thisElement As ElementWrapper, nodeCoordinates() As VectorDouble)
        Me.ThisElement = thisElement
        Me.NodeCoordinates = nodeCoordinates
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim shapeFunctions(27) As Double
        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)
        If ThisElement.Inverted(NodeCoordinates) Then
            ThisElement.InvertNodeValues(shapeFunctions, ShapeType.None)
        End If
        Dim position As New VectorDouble
        For nodeNo = 1 To ThisElement.Etype
            position = position.Plus(NodeCoordinates(nodeNo).Times(shapeFunctions(nodeNo)))
        Next
        Dim out As New LittleMatrix(3, 1)
        out.ColumnVector(1) = position
        Return out
    End Function
End Class
