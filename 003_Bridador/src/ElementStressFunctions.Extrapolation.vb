Partial Friend Class ElementStressFunctions
    ''' <summary>
    ''' One-dimensional scalar variant; S and T are fixed at 0.
    ''' </summary>
    Public Shared Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double, integrationPoints As IIntegrationPoints, NodeRInGaussElementCoordinates() As Double) As Double()
        Dim values(ElementImplementation.EType(elementShape)) As Double
        For node As Integer = 1 To ElementImplementation.EType(elementShape)
            ' The integration rule's own shape functions, evaluated at the node's position in the
            ' rule's coordinates, give one weight per integration point, so each node value starts
            ' at 0 and sums weighted point values.
            Dim N() As Double = integrationPoints.ShapeFunctions(NodeRInGaussElementCoordinates(node), 0, 0)
            For iPt As Integer = 1 To integrationPoints.NumPoints
                ' For example, point values 10 and 20 with weights 1.5 and −0.5 give 15 − 10 = 5
                ' at the node; nodes outside the points get such extrapolated weights.
                values(node) += valuesAtIntegrationPoints(iPt) * N(iPt)
            Next
        Next
        Return values
    End Function
    ''' <summary>
    ''' Three-dimensional scalar variant.
    ''' </summary>
    Public Shared Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double, integrationPoints As IIntegrationPoints, NodeRInGaussElementCoordinates() As Double, NodeSInGaussElementCoordinates() As Double, NodeTInGaussElementCoordinates() As Double) As Double()
        Dim values(ElementImplementation.EType(elementShape)) As Double
        For node As Integer = 1 To ElementImplementation.EType(elementShape)
            ' As in the line variant, but the node is placed by all three of its coordinates in
            ' the rule's system.
            Dim N() As Double = integrationPoints.ShapeFunctions(NodeRInGaussElementCoordinates(node), NodeSInGaussElementCoordinates(node), NodeTInGaussElementCoordinates(node))
            For iPt As Integer = 1 To integrationPoints.NumPoints
                values(node) += valuesAtIntegrationPoints(iPt) * N(iPt)
            Next
        Next
        Return values
    End Function
End Class
