Partial Friend Class IntegrationPointsLine2

    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)
        Dim nodeR(numNodes) As Double
        ' The same node positions as the Vector6 overload.
        For nodeNo = 1 To numNodes
            nodeR(nodeNo) = (ElementWrapper.Node_R(elementShape, nodeNo) - 0.5) * Math.Sqrt(3) + 0.5
        Next
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR)
    End Function

    ''' <summary>
    ''' ShapeFunctions are 1 − R and R, so their slopes in R are −1 and 1. Slot 0 is unused.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Return {0, -1, 1}
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Return {0, 0, 0}
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Return {0, 0, 0}
    End Function
End Class
