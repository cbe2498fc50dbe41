Partial Friend Class IntegrationPointsLine2Center0

    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, FindNodeCoordinates(elementShape))
    End Function
    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, FindNodeCoordinates(elementShape))
    End Function

    ''' <summary>
    ''' Node positions arrive as 0..1, are mapped to −1..1 and then scaled by √3, so the points at
    ''' ±1/√3 land on ±1. An end node goes to about ±1.732.
    ''' </summary>
    Private Function FindNodeCoordinates(elementShape As ShapeType) As Double()
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)
        Dim nodeR(numNodes) As Double
        For nodeNo = 1 To numNodes
            nodeR(nodeNo) = (ElementWrapper.Node_R(elementShape, nodeNo) * 2 - 1) * Math.Sqrt(3)
        Next
        Return nodeR
    End Function

    ''' <summary>
    ''' Linear functions, one per point, in the space where the points sit at −1 and +1. Slot 0 is
    ''' unused.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Return {0, 0.5 * (1 - R), 0.5 * (1 + R)}
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Return {0, -0.5, 0.5}
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Return {0, 0, 0}
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Return {0, 0, 0}
    End Function
End Class
