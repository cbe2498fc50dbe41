''' <summary>
''' The points are a 2×2×2 Gauss rule on the pyramid seen as a hex collapsed at the apex: in each
''' ring r/(1 − t) and s/(1 − t) are ±1/√3. ShapeFunctions interpolate through the points in the
''' space (R, S, T) = (√3·r/(1 − t), √3·s/(1 − t), t), where the points sit at R, S = ±1 and the
''' two ring heights.
''' </summary>
Partial Friend Class IntegrationPointsPyr8

    Private Const RingT1 As Double = 0.544151844011225
    Private Const RingT2 As Double = 0.122514822655441

    ' Signs of r and s for the four points of a ring, in point order.
    Private Shared ReadOnly SignR() As Double = {1, 1, -1, -1}
    Private Shared ReadOnly SignS() As Double = {1, -1, -1, 1}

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
    ''' The apex (t = 1) has no r/(1 − t); it takes R = S = 0, the limit along the axis.
    ''' </summary>
    Private Sub FindNodeCoordinates(ByVal elementShape As ShapeType, ByRef R() As Double, ByRef S() As Double, ByRef T() As Double)
        Dim numNodes = ElementImplementation.EType(elementShape)
        ReDim R(numNodes), S(numNodes), T(numNodes)
        For nodeNo = 1 To numNodes
            Dim nodeT As Double = ElementWrapper.Node_T(elementShape, nodeNo)
            T(nodeNo) = nodeT
            If nodeT < 1 Then
                R(nodeNo) = ElementWrapper.Node_R(elementShape, nodeNo) / (1 - nodeT) * Math.Sqrt(3)
                S(nodeNo) = ElementWrapper.Node_S(elementShape, nodeNo) / (1 - nodeT) * Math.Sqrt(3)
            End If
        Next
    End Sub

    Private Shared Function RingFunction(pointNo As Integer, T As Double) As Double
        If pointNo <= 4 Then Return (T - RingT2) / (RingT1 - RingT2)
        Return (T - RingT1) / (RingT2 - RingT1)
    End Function

    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Dim sf(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            Dim k As Integer = (pointNo - 1) Mod 4
            sf(pointNo) = 0.25 * (1 + SignR(k) * R) * (1 + SignS(k) * S) * RingFunction(pointNo, T)
        Next
        Return sf
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            Dim k As Integer = (pointNo - 1) Mod 4
            d(pointNo) = 0.25 * SignR(k) * (1 + SignS(k) * S) * RingFunction(pointNo, T)
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            Dim k As Integer = (pointNo - 1) Mod 4
            d(pointNo) = 0.25 * (1 + SignR(k) * R) * SignS(k) * RingFunction(pointNo, T)
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            Dim k As Integer = (pointNo - 1) Mod 4
            Dim slope As Double = If(pointNo <= 4, 1 / (RingT1 - RingT2), 1 / (RingT2 - RingT1))
            d(pointNo) = 0.25 * (1 + SignR(k) * R) * (1 + SignS(k) * S) * slope
        Next
        Return d
    End Function
End Class
