''' <summary>
''' Interpolates a scalar field, known at the element's nodes, at a point (R, S, T) using the
''' element's shape functions, and returns the result as a 1×1 matrix for use as an integrand.
''' </summary>
Friend Class IntegrandValuesAtNodes
    Implements IIntegrandMatrix

    Dim NodeValues() As Double
    Dim ThisElement As ElementWrapper

    Public Sub New(thisElement As ElementWrapper, nodeValues() As Double)
        Me.ThisElement = thisElement
        ' A cloned array means later changes to the caller's array do not affect this integrand.
        Me.NodeValues = CType(nodeValues.Clone, Double())
    End Sub

    Public Function Value(R As Double, S As Double, T As Double, NR() As Double, NS() As Double, NT() As Double, inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        Dim scalarvalue As Double
        ' Indices 1 to Etype are filled, so this covers elements with up to 20 nodes.
        Dim shapeFunctions(20) As Double
        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)
        For i = 1 To ThisElement.Etype
            scalarvalue += NodeValues(i) * shapeFunctions(i)
        Next
        Dim retval As New LittleMatrix(1, 1)
        retval(1, 1) = scalarvalue
        Return retval
    End Function
End Class
