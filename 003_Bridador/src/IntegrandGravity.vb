''' <summary>
''' Integrand N_i·ρ·a for the load of a uniform acceleration (or force per volume, with density 1)
''' on a solid element: three rows per node, 3·Etype by 1.
''' </summary>
Friend Class IntegrandGravity
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private NodeCoordinates() As VectorDouble
    Private Density As Double
    Private Acceleration As VectorDouble

    Public Sub New(thisElement As ElementWrapper, nodeCoordinates() As VectorDouble, density As Double, acceleration As VectorDouble)
        Me.ThisElement = thisElement
        Me.NodeCoordinates = nodeCoordinates
        Me.Density = density
        Me.Acceleration = acceleration
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        ' Slots 1 to Etype hold one value per node, and slot 0 is not read by the loop below.
        Dim shapeFunctions(27) As Double
        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)
        If ThisElement.Inverted(NodeCoordinates) Then
            ThisElement.InvertNodeValues(shapeFunctions, ShapeType.None)
        End If
        ' Node coordinates are used only for the inversion check above. No Jacobian determinant or
        ' integration weight is applied here.
        Dim out As New LittleMatrix(3 * ThisElement.Etype, 1)
        ' Rows 3(n−1)+1 to 3(n−1)+3 are the x, y and z parts for node n. For node 2 with N=0.25,
        ' density 7850 and a=(0,0,−9.81), rows 4 and 5 are 0 and row 6 is −19252.125.
        For nodeNo = 1 To ThisElement.Etype
            Dim f As Double = shapeFunctions(nodeNo) * Density
            out((nodeNo - 1) * 3 + 1, 1) = f * Acceleration.X
            out((nodeNo - 1) * 3 + 2, 1) = f * Acceleration.Y
            out((nodeNo - 1) * 3 + 3, 1) = f * Acceleration.Z
        Next
        Return out
    End Function
End Class
