Partial Friend Class IntegrationPointsQuad4

    ''' <summary>
    ''' Uses the same node positions as the scalar overload; only the value type differs.
    ''' </summary>
    Public Function ExtrapolateToNodes(elementShape As ShapeType, ByVal valuesAtIntegrationPoints As Vector6()) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)
        Dim nodeR(numNodes) As Double
        Dim nodeS(numNodes) As Double
        For i As Integer = 1 To numNodes
            nodeR(i) = (ElementWrapper.Node_R(elementShape, i) - 0.5) * Math.Sqrt(3.0) + 0.5
            nodeS(i) = (ElementWrapper.Node_S(elementShape, i) - 0.5) * Math.Sqrt(3.0) + 0.5
        Next
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS)
    End Function
End Class
