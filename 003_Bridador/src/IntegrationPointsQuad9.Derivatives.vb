Partial Friend Class IntegrationPointsQuad9

    ''' <summary>
    ''' Uses the same node positions as the scalar overload; only the value type differs.
    ''' </summary>
    Public Function ExtrapolateToNodes(elementShape As ShapeType, ByVal valuesAtIntegrationPoints As Vector6()) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        ' Node numbers run from 1 to EType, so each array gets one extra slot and slot 0 stays
        ' unused.
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)
        Dim nodeR(numNodes) As Double
        Dim nodeS(numNodes) As Double
        For i As Integer = 1 To numNodes
            ' Scales by √(5/3) about the centre 0.5, which sends the outer Gauss points 0.5 ±
            ' 0.5·√(3/5) to 0 and 1. A node at 0 lands near −0.145, a node at 1 lands near 1.145,
            ' and a node at 0.5 stays where it is.
            nodeR(i) = (ElementWrapper.Node_R(elementShape, i) - 0.5) * Math.Sqrt(5 / 3) + 0.5
            nodeS(i) = (ElementWrapper.Node_S(elementShape, i) - 0.5) * Math.Sqrt(5 / 3) + 0.5
        Next
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS)
    End Function

    ''' <summary>
    ''' The centre-0 derivatives times 2, since r0 = 2·R − 1.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        ' Maps R from 0..1 onto −1..1, so R = 0.75 is evaluated at 0.5. T is passed as 0 because
        ' the centre-0 functions ignore it.
        Dim d = IntegrationPointsQuad9Center0.GetInstance.ShapeFunctionDerivativeR(2 * R - 1, 2 * S - 1, 0.0)
        For i = 1 To NumPoints()
            d(i) *= 2
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim d = IntegrationPointsQuad9Center0.GetInstance.ShapeFunctionDerivativeS(2 * R - 1, 2 * S - 1, 0.0)
        For i = 1 To NumPoints()
            d(i) *= 2
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        ' Nothing here varies with T.
        Return New Double(NumPoints()) {}
    End Function
End Class
