''' <summary>
''' Integrand −N_i·ρ·a(x) for the inertial load of a rotating solid element, where a is the
''' centripetal acceleration at the point's position x: three rows per node, 3·Etype by 1.
''' </summary>
Friend Class IntegrandCentrifugalForce
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private NodeCoordinates() As VectorDouble
    Private Density As Double
    Private LinearAcceleration As DelegateVectorToVector

    Public Sub New(thisElement As ElementWrapper, nodeCoordinates() As VectorDouble, density As Double, linearAcceleration As DelegateVectorToVector)
        Me.ThisElement = thisElement
        Me.NodeCoordinates = nodeCoordinates
        Me.Density = density
        Me.LinearAcceleration = linearAcceleration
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
        ' The load opposes the acceleration that keeps the material on its circle.
        Dim force As VectorDouble = LinearAcceleration(position).Times(-Density)
        Dim out As New LittleMatrix(3 * ThisElement.Etype, 1)
        For nodeNo = 1 To ThisElement.Etype
            out((nodeNo - 1) * 3 + 1, 1) = shapeFunctions(nodeNo) * force.X
            out((nodeNo - 1) * 3 + 2, 1) = shapeFunctions(nodeNo) * force.Y
            out((nodeNo - 1) * 3 + 3, 1) = shapeFunctions(nodeNo) * force.Z
        Next
        Return out
    End Function
End Class
