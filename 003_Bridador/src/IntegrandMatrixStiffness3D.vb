''' <summary>
''' Evaluates the stiffness integrand B^T·C·B at one point of a 3D element and hands it to
''' integration code through IIntegrandMatrix. Shape-function derivatives in natural coordinates are
''' mapped to x, y and z with the inverse Jacobian. They are placed into B according to how many
''' dofs each node carries, and B is then combined with the supplied material matrix C.
''' </summary>
Friend Class IntegrandMatrixStiffness3D
    Implements IIntegrandMatrix
    Dim ThisElement As ElementWrapper, Elasticity As LittleMatrix, dofsPerNode As Integer

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal elasticity As LittleMatrix, ByVal dofsPerNode As Integer)
        Me.ThisElement = thisElement
        Me.Elasticity = elasticity
        Me.dofsPerNode = dofsPerNode
    End Sub

    Public Function Value(ByVal R As Double, ByVal S As Double, ByVal T As Double, _
        ByVal NR() As Double, ByVal NS() As Double, ByVal NT() As Double, ByVal inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value

        ' C needs at least 3 rows for one dof per node and 6 rows for three, matching the rows
        ' filled below.
        Dim SIZE As Integer = Elasticity.NumRows

        'BL = derivatives of shape functions wrt XYZ
        Dim BL As New LittleMatrix(SIZE, dofsPerNode * ThisElement.EType)

        Dim LocalNodeTimesDofsplus1, iLoc As Integer
        Dim bx, by, bz As Double

        'One node at a time (multiple dof per node)
        For iLoc = 1 To ThisElement.EType
            'First dof in this Node
            LocalNodeTimesDofsplus1 = (iLoc - 1) * dofsPerNode + 1

            ' By the chain rule, each row of the inverse Jacobian combines the three
            ' natural-coordinate derivatives into one Cartesian derivative.
            bx = inverseJacobian(1, 1) * NR(iLoc) + inverseJacobian(1, 2) * NS(iLoc) + inverseJacobian(1, 3) * NT(iLoc)
            by = inverseJacobian(2, 1) * NR(iLoc) + inverseJacobian(2, 2) * NS(iLoc) + inverseJacobian(2, 3) * NT(iLoc)
            bz = inverseJacobian(3, 1) * NR(iLoc) + inverseJacobian(3, 2) * NS(iLoc) + inverseJacobian(3, 3) * NT(iLoc)
            Select Case dofsPerNode
                Case 1
                    BL(1, LocalNodeTimesDofsplus1 + 0) = bx
                    BL(2, LocalNodeTimesDofsplus1 + 0) = by
                    BL(3, LocalNodeTimesDofsplus1 + 0) = bz

                ' Rows 1 to 3 are normal strains and rows 4 to 6 are shear strains in the xy, yz
                ' and zx pairs. Any other dofsPerNode leaves B all zero.
                Case 3
                    BL(1, LocalNodeTimesDofsplus1 + 0) = bx
                    BL(2, LocalNodeTimesDofsplus1 + 1) = by
                    BL(3, LocalNodeTimesDofsplus1 + 2) = bz
                    BL(4, LocalNodeTimesDofsplus1 + 0) = by
                    BL(4, LocalNodeTimesDofsplus1 + 1) = bx
                    BL(5, LocalNodeTimesDofsplus1 + 1) = bz
                    BL(5, LocalNodeTimesDofsplus1 + 2) = by
                    BL(6, LocalNodeTimesDofsplus1 + 0) = bz
                    BL(6, LocalNodeTimesDofsplus1 + 2) = bx

            End Select
        Next iLoc

        Dim BTC As New LittleMatrix(dofsPerNode * ThisElement.EType, SIZE)
        ' The first operand is transposed, which gives the (dofs·nodes)×SIZE shape declared above.
        BTC.MatrixMatrixMultiply(BL, Elasticity, 1, True, False)

        Dim out As New LittleMatrix(dofsPerNode * ThisElement.EType, dofsPerNode * ThisElement.EType)
        out.MatrixMatrixMultiply(BTC, BL, 1, False, False)

        Return out
    End Function

End Class
