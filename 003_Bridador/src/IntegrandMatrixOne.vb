''' <summary>
''' Supplies a constant 1×1 matrix holding 1, ignoring every coordinate, shape-function and Jacobian
''' argument passed in.
''' </summary>
Class IntegrandMatrixOne
    Implements IIntegrandMatrix
    Private OneMatrix As New LittleMatrix(1, 1)
    Sub New()
        OneMatrix(1, 1) = 1
    End Sub
    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double,
                   inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Return OneMatrix
    End Function
End Class
