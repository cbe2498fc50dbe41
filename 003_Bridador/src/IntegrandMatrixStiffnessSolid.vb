''' <summary>
''' Integrand B^T D B for a solid element stiffness matrix with three displacement dofs per node,
''' 3·Etype square. No Jacobian determinant or integration weight is applied here.
''' </summary>
Friend Class IntegrandMatrixStiffnessSolid
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private Elasticity As Tensor4thOrder
    Private ExtraStiffness As LittleMatrix

    ''' <summary>
    ''' extraStiffness, when given, is a 6×6 matrix added to the elasticity at every point; callers
    ''' pass Nothing for the plain stiffness.
    ''' </summary>
    Public Sub New(thisElement As ElementWrapper, elasticity As Tensor4thOrder, extraStiffness As LittleMatrix)
        Me.ThisElement = thisElement
        Me.Elasticity = elasticity
        Me.ExtraStiffness = extraStiffness
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim B As LittleMatrix = ElementMatrices.StrainDisplacementSolid(ThisElement.Etype, inverseJacobian, NR, NS, NT)
        Dim D As LittleMatrix = Elasticity.Matrix
        If ExtraStiffness IsNot Nothing Then
            D = D.Clone
            D.Add(ExtraStiffness, 0)
        End If
        Dim BTD As New LittleMatrix(3 * ThisElement.Etype, 6)
        BTD.MatrixMatrixMultiply(B, D, 1, True, False)
        Dim out As New LittleMatrix(3 * ThisElement.Etype, 3 * ThisElement.Etype)
        out.MatrixMatrixMultiply(BTD, B, 1, False, False)
        Return out
    End Function
End Class
