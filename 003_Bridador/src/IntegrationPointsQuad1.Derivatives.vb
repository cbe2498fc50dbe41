Partial Friend Class IntegrationPointsQuad1

    ''' <summary>
    ''' The same constant extrapolation as the scalar overload.
    ''' </summary>
    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeValues(ElementImplementation.EType(elementShape)) As Vector6
        For nodeNo = 1 To ElementImplementation.EType(elementShape)
            nodeValues(nodeNo) = valuesAtIntegrationPoints(1)
        Next
        Return nodeValues
    End Function
    ''' <summary>
    ''' The one function is constant, so its derivatives are 0. Slot 0 is unused.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Return {0, 0}
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Return {0, 0}
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Return {0, 0}
    End Function
End Class
