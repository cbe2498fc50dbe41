Partial Friend Class ElementMatrices

    ''' <summary>
    ''' Shell u axis at a point whose director is localZ: the orientation's defining vector (the edge
    ''' from corner 1 to corner 2 by default, or its U vector) with the part along localZ removed,
    ''' at unit length, as CurvedShell builds it from a pose.
    ''' </summary>
    Public Shared Function ShellUAxis(localZ As VectorDouble, orientation As ElemOrientation, shape As ShapeType, coordinates As VectorDouble()) As VectorDouble
        Dim pose As New ElementPose()
        pose.SetOrientation(orientation.OrientationWay, orientation.VectorU, orientation.VectorV, orientation.AngleWithUnit.NativeValue)
        Dim eX As VectorDouble = localZ.Cross(pose.ShellDefiningVector(coordinates, shape)).Cross(localZ)
        eX.Normalize()
        Return eX
    End Function

    ''' <summary>
    ''' Shape function derivatives in the element plane: row 1 holds dN/dx and row 2 dN/dy of each
    ''' node (columns 1 to eType), from the natural derivatives NR and NS and the inverse Jacobian.
    ''' </summary>
    Public Shared Function ShellStrainDisplacementComponents(NR() As Double, NS() As Double, eType As Integer, inverseJacobian As LittleMatrix) As Double(,)
        Dim components(2, eType) As Double
        For i As Integer = 1 To eType
            components(1, i) = inverseJacobian(1, 1) * NR(i) + inverseJacobian(1, 2) * NS(i)
            components(2, i) = inverseJacobian(2, 1) * NR(i) + inverseJacobian(2, 2) * NS(i)
        Next
        Return components
    End Function

End Class
