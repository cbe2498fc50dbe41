Partial Friend Class IntegrationPointsLine3Center0

    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, FindNodeCoordinates(elementShape))
    End Function
    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, FindNodeCoordinates(elementShape))
    End Function

    ''' <summary>
    ''' Node positions arrive as 0..1, are mapped to −1..1 and then scaled by √(5/3), so the points
    ''' at ±√(3/5) land on ±1. An end node goes to about ±1.291.
    ''' </summary>
    Private Function FindNodeCoordinates(elementShape As ShapeType) As Double()
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)
        Dim nodeR(numNodes) As Double
        For nodeNo = 1 To numNodes
            nodeR(nodeNo) = (ElementWrapper.Node_R(elementShape, nodeNo) * 2 - 1) * Math.Sqrt(5 / 3)
        Next
        Return nodeR
    End Function

    ''' <summary>
    ''' Quadratics, one per point, in the space where the points sit at −1, 0 and +1. Slot 0 is
    ''' unused.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Return {0, 0.5 * R * (R - 1), 1 - R * R, 0.5 * R * (R + 1)}
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Return {0, R - 0.5, -2 * R, R + 0.5}
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Return {0, 0, 0, 0}
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Return {0, 0, 0, 0}
    End Function
End Class
