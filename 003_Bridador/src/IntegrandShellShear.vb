''' <summary>
''' Builds the transverse-shear stiffness integrand of a shell at one point as B transposed times
''' Elasticity times B, with three columns per node. B and C are allocated once in the constructor
''' and overwritten on every Value call, so one instance must not evaluate two points at the same
''' time.
''' </summary>
Class IntegrandShellShear
    Implements IIntegrandMatrix

    Private ThisElement As ElementWrapper
    Private Elasticity As LittleMatrix

    Private B, C As LittleMatrix
    Sub New(thisElement As ElementWrapper, elasticity As LittleMatrix)
        Me.ThisElement = thisElement
        Me.Elasticity = elasticity
        B = New LittleMatrix(2, 3 * thisElement.Etype)
        C = New LittleMatrix(3 * thisElement.Etype, 2)

    End Sub

    Function NumberOfColumns(etype As Integer) As Integer
        Return 3 * etype
    End Function

    Function NumberOfRows(etype As Integer) As Integer
        Return 3 * etype
    End Function

    Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim e31, e32 As Double
        Dim H(ThisElement.ETYPE + 1) As Double

        ThisElement.ShapeFunctions(R, S, 0.0, H)

        For nn = 1 To ThisElement.Etype

            e31 = inverseJacobian(1, 1) * NR(nn) + inverseJacobian(1, 2) * NS(nn)
            e32 = inverseJacobian(2, 1) * NR(nn) + inverseJacobian(2, 2) * NS(nn)

            ' Each node's three columns hold the derivative term for the first DOF, then H for the
            ' second DOF in row 1 and -H for the third DOF in row 2.
            B(1, (nn - 1) * 3 + 1) = e31
            B(1, (nn - 1) * 3 + 2) = H(nn)
            B(1, (nn - 1) * 3 + 3) = 0.0
            B(2, (nn - 1) * 3 + 1) = e32
            B(2, (nn - 1) * 3 + 2) = 0.0
            B(2, (nn - 1) * 3 + 3) = -H(nn)
        Next

        ' C still holds the previous call's product, so it is cleared before the new one.
        C.Clear()
        C.MatrixMatrixMultiply(B, Elasticity, 1.0, True, False)

        Dim Expr As New LittleMatrix(NumberOfRows(ThisElement.Etype), NumberOfColumns(ThisElement.Etype))
        Expr.MatrixMatrixMultiply(C, B, 1.0, False, False)

        Return Expr
    End Function
End Class
