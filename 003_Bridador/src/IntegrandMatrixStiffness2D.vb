''' <summary>
''' Integrand B^T D B for a plane or axisymmetric element stiffness matrix, dofsPerNode·Etype
''' square. Plane elements are scaled by the thickness; axisymmetric ones by r, per
''' radian of revolution as LoadableKuEqualsF keeps the loads.
''' </summary>
Friend Class IntegrandMatrixStiffness2D
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private IsAxi As Boolean
    Private Thickness As Double
    Private Elasticity As LittleMatrix
    Private DofsPerNode As Integer
    Private NodeCoordinates() As VectorDouble

    Public Sub New(thisElement As ElementWrapper, isAxi As Boolean, thickness As Double, elasticity As LittleMatrix, dofsPerNode As Integer, nodeCoordinates() As VectorDouble)
        Me.ThisElement = thisElement
        Me.IsAxi = isAxi
        Me.Thickness = thickness
        Me.Elasticity = elasticity
        Me.DofsPerNode = dofsPerNode
        Me.NodeCoordinates = nodeCoordinates
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim shapeFunctions(27) As Double
        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)
        If ThisElement.Inverted(NodeCoordinates) Then
            ThisElement.InvertNodeValues(shapeFunctions, ShapeType.None)
        End If
        Dim radius As Double
        Dim strainDisplacement(,) As Double = ElementMatrices.StrainDisplacementMatrixMembrane(ThisElement, inverseJacobian, NR, NS, IsAxi, shapeFunctions, radius)

        ' Rows follow the elasticity: ε_x, ε_y, γ_xy and, for a 4×4 elasticity, the hoop strain.
        Dim numStrains As Integer = Elasticity.NumRows
        Dim size As Integer = DofsPerNode * ThisElement.Etype
        Dim B As New LittleMatrix(numStrains, size)
        For row = 1 To Math.Min(numStrains, 4)
            For node = 1 To ThisElement.Etype
                B(row, (node - 1) * DofsPerNode + 1) = strainDisplacement(row, 2 * node - 1)
                B(row, (node - 1) * DofsPerNode + 2) = strainDisplacement(row, 2 * node)
            Next
        Next

        Dim factor As Double = If(IsAxi, radius, Thickness)
        Dim BTD As New LittleMatrix(size, numStrains)
        BTD.MatrixMatrixMultiply(B, Elasticity, factor, True, False)
        Dim out As New LittleMatrix(size, size)
        out.MatrixMatrixMultiply(BTD, B, 1, False, False)
        Return out
    End Function
End Class
