''' <summary>
''' Integrand ∇N^T e B for the piezoelectric coupling of a solid element: row i belongs to the
''' potential of node i, and the columns follow four dofs per node (u_x, u_y, u_z, φ), with the φ
''' columns left zero. e is the 3×6 piezoelectric matrix in global axes.
''' </summary>
Friend Class IntegrandMatrixPiezoelectricSolid
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private EMatrix As LittleMatrix

    Public Sub New(thisElement As ElementWrapper, eMatrix As LittleMatrix)
        Me.ThisElement = thisElement
        Me.EMatrix = eMatrix
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim etype As Integer = ThisElement.Etype
        Dim gradient As New LittleMatrix(3, etype)
        For node = 1 To etype
            For k = 1 To 3
                gradient(k, node) = inverseJacobian(k, 1) * NR(node) + inverseJacobian(k, 2) * NS(node) + inverseJacobian(k, 3) * NT(node)
            Next
        Next
        Dim B As LittleMatrix = ElementMatrices.StrainDisplacementSolid(etype, inverseJacobian, NR, NS, NT)
        Dim eB As New LittleMatrix(3, 3 * etype)
        eB.MatrixMatrixMultiply(EMatrix, B, 1, False, False)
        Dim coupling As New LittleMatrix(etype, 3 * etype)
        coupling.MatrixMatrixMultiply(gradient, eB, 1, True, False)

        Dim out As New LittleMatrix(etype, 4 * etype)
        For row = 1 To etype
            For node = 1 To etype
                For a = 1 To 3
                    out(row, (node - 1) * 4 + a) = coupling(row, (node - 1) * 3 + a)
                Next
            Next
        Next
        Return out
    End Function
End Class
