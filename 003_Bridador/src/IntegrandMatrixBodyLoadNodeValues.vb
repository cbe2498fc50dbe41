''' <summary>
''' Builds the integrand for a body load given by node values. The load is interpolated from the
''' element's nodal values with its shape functions at (R, S, T), and each node then receives that
''' load times its own shape function, giving an Etype-by-1 column. Node-indexed arrays are 1-based
''' throughout.
''' </summary>
Friend Class IntegrandMatrixBodyLoadNodeValues
    Implements IIntegrandMatrix
    Dim ThisElement As ElementWrapper
    Dim NodeCoordinates() As VectorDouble

    Dim LocalNodeLoadValues() As Double

    Public Sub New(ByVal thisElement As ElementWrapper, ByVal nodeCoordinates() As VectorDouble, ByVal localNodeLoadValues() As Double)
        Me.ThisElement = thisElement
        Me.NodeCoordinates = nodeCoordinates

        Me.LocalNodeLoadValues = localNodeLoadValues
    End Sub


    Function Value(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByVal NR As Double(), ByVal NS As Double(), ByVal NT As Double(), ByVal inverseJacobian As LittleMatrix) As LittleMatrix Implements IIntegrandMatrix.Value
        ' Indexes 1 to 20 are usable and index 0 is left unused, so the element may have at most
        ' 20 nodes.
        Dim shapeFunctions(20) As Double

        ThisElement.ShapeFunctions(R, S, T, shapeFunctions)
        If ThisElement.Inverted(NodeCoordinates) Then
            ThisElement.InvertNodeValues(shapeFunctions, ShapeType.None)
        End If


        Dim integrandTerm As Double = 0
        ' Gives the interpolated load. For example, two nodes with loads 3 and 5, sampled at the
        ' midpoint where both shape functions are 0.5, give 4, and the resulting column is 2 and
        ' 2.
        For nodeNo = 1 To ThisElement.Etype
            integrandTerm += LocalNodeLoadValues(nodeNo) * shapeFunctions(nodeNo)
        Next

        Dim integrandMatrix As New LittleMatrix(ThisElement.Etype, 1)
        For nodeNo = 1 To ThisElement.Etype
            integrandMatrix(nodeNo, 1) = shapeFunctions(nodeNo) * integrandTerm
        Next

        Return integrandMatrix
    End Function

End Class
