''' <summary>
''' Integrand ∇N^T k ∇N for the conductance matrix of a solid element with one dof per node,
''' Etype square. k is the 3×3 conductivity in global axes.
''' </summary>
Friend Class IntegrandMatrixConductanceSolid
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private Conductivity As LittleMatrix

    Public Sub New(thisElement As ElementWrapper, conductivity As LittleMatrix)
        Me.ThisElement = thisElement
        Me.Conductivity = conductivity
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        ' Row k of B is the derivative of every shape function along global axis k.
        Dim B As New LittleMatrix(3, ThisElement.Etype)
        For node = 1 To ThisElement.Etype
            For k = 1 To 3
                B(k, node) = inverseJacobian(k, 1) * NR(node) + inverseJacobian(k, 2) * NS(node) + inverseJacobian(k, 3) * NT(node)
            Next
        Next
        Dim BTK As New LittleMatrix(ThisElement.Etype, 3)
        BTK.MatrixMatrixMultiply(B, Conductivity, 1, True, False)
        Dim out As New LittleMatrix(ThisElement.Etype, ThisElement.Etype)
        out.MatrixMatrixMultiply(BTK, B, 1, False, False)
        Return out
    End Function
End Class
