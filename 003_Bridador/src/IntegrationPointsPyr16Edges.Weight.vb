''' <summary>
''' Like IntegrationPointsTri6Nodes, these are sample points (on the edges and corner lines of the
''' pyramid), not an integration rule, so there are no weights and no interpolation through them.
''' </summary>
Partial Friend Class IntegrationPointsPyr16Edges

    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Throw New NotImplementedException
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function
End Class
