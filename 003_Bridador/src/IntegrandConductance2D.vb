''' <summary>
''' Integrand ∇N^T k ∇N · thickness for the conductance matrix of a plane element with one dof per
''' node, Etype square. k is the 2×2 conductivity in global X and Y.
''' </summary>
Friend Class IntegrandConductance2D
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private Thickness As Double
    Private Conductivity As LittleMatrix

    Public Sub New(thisElement As ElementWrapper, thickness As Double, conductivity As LittleMatrix)
        Me.ThisElement = thisElement
        Me.Thickness = thickness
        Me.Conductivity = conductivity
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim B As New LittleMatrix(2, ThisElement.Etype)
        For node = 1 To ThisElement.Etype
            B(1, node) = inverseJacobian(1, 1) * NR(node) + inverseJacobian(1, 2) * NS(node)
            B(2, node) = inverseJacobian(2, 1) * NR(node) + inverseJacobian(2, 2) * NS(node)
        Next
        Dim BTK As New LittleMatrix(ThisElement.Etype, 2)
        BTK.MatrixMatrixMultiply(B, Conductivity, Thickness, True, False)
        Dim out As New LittleMatrix(ThisElement.Etype, ThisElement.Etype)
        out.MatrixMatrixMultiply(BTK, B, 1, False, False)
        Return out
    End Function
End Class
