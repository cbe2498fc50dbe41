Partial Friend Class IntegrationPointsTet4

    ' The two coordinate values of the points: a + 3b = 1.
    Private Const PointA As Double = 0.5854101966249685
    Private Const PointB As Double = 0.1381966011250105

    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR(), nodeS(), nodeT() As Double
        FindNodeCoordinates(elementShape, nodeR, nodeS, nodeT)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS, nodeT)
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR(), nodeS(), nodeT() As Double
        FindNodeCoordinates(elementShape, nodeR, nodeS, nodeT)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS, nodeT)
    End Function

    ''' <summary>
    ''' Expresses each node in the space where the four points are the corners of the unit
    ''' tetrahedron: point 2 at the origin and points 1, 4 and 3 one unit along R, S and T. A
    ''' corner node at 0 goes to about −0.309 and one at 1 to about 1.927.
    ''' </summary>
    Private Sub FindNodeCoordinates(ByVal elementShape As ShapeType, ByRef R() As Double, ByRef S() As Double, ByRef T() As Double)
        Dim numNodes = ElementImplementation.EType(elementShape)
        ReDim R(numNodes), S(numNodes), T(numNodes)
        For nodeNo = 1 To numNodes
            R(nodeNo) = (ElementWrapper.Node_R(elementShape, nodeNo) - PointB) / (PointA - PointB)
            S(nodeNo) = (ElementWrapper.Node_S(elementShape, nodeNo) - PointB) / (PointA - PointB)
            T(nodeNo) = (ElementWrapper.Node_T(elementShape, nodeNo) - PointB) / (PointA - PointB)
        Next
    End Sub

    ''' <summary>
    ''' Linear functions, one per point, in the space described at FindNodeCoordinates. Slot 0 is
    ''' unused and the four always sum to 1.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Return {0, R, 1 - R - S - T, T, S}
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Return {0, 1, -1, 0, 0}
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Return {0, 0, -1, 0, 1}
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Return {0, 0, -1, 1, 0}
    End Function
End Class
