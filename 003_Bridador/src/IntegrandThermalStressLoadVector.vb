''' <summary>
''' Integrand B^T D ε_th of the thermal load vector of a solid element, 3·Etype by 1. The thermal
''' strain comes from a function of the natural coordinates (r, s, t), given as X, Y and Z.
''' </summary>
Friend Class IntegrandThermalStressLoadVector
    Implements IIntegrandMatrix
    Private ThisElement As ElementWrapper
    Private Elasticity As Tensor4thOrder
    Private ThermalStrain As DelegateVectorToVector6

    Public Sub New(thisElement As ElementWrapper, elasticity As Tensor4thOrder, thermalStrain As DelegateVectorToVector6)
        Me.ThisElement = thisElement
        Me.Elasticity = elasticity
        Me.ThermalStrain = thermalStrain
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim B As LittleMatrix = ElementMatrices.StrainDisplacementSolid(ThisElement.Etype, inverseJacobian, NR, NS, NT)
        Dim strain As New LittleMatrix(ThermalStrain(New VectorDouble(R, S, T)))
        Dim stress As New LittleMatrix(6, 1)
        stress.MatrixMatrixMultiply(Elasticity.Matrix, strain, 1, False, False)
        Dim out As New LittleMatrix(3 * ThisElement.Etype, 1)
        out.MatrixMatrixMultiply(B, stress, 1, True, False)
        Return out
    End Function
End Class
