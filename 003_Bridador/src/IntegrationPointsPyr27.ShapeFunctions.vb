''' <summary>
''' The points are a 3×3×3 rule on the pyramid seen as a hex collapsed at the apex: in each layer
''' r/(1 − t) and s/(1 − t) are −√(3/5), 0 and +√(3/5). ShapeFunctions interpolate through the
''' points in the space (R, S, T) = (√(5/3)·r/(1 − t), √(5/3)·s/(1 − t), t), where the points sit
''' at R, S = −1, 0, +1 and the three layer heights.
''' </summary>
Partial Friend Class IntegrationPointsPyr27

    ' Layer heights, top layer (points 1 to 9) first.
    Private Shared ReadOnly LayerT() As Double = {0.705002209888498, 0.347003766038352, 0.07299402407315}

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
                R(nodeNo) = ElementWrapper.Node_R(elementShape, nodeNo) / (1 - nodeT) * Math.Sqrt(5 / 3)
                S(nodeNo) = ElementWrapper.Node_S(elementShape, nodeNo) / (1 - nodeT) * Math.Sqrt(5 / 3)
            End If
        Next
    End Sub

    ''' <summary>Quadratics through −1, 0 and +1; index 0 for −, 1 for 0 and 2 for +.</summary>
    Private Shared Function Quadratic(index As Integer, x As Double) As Double
        Select Case index
            Case 0 : Return 0.5 * x * (x - 1.0)
            Case 1 : Return 1.0 - x * x
            Case Else : Return 0.5 * x * (x + 1.0)
        End Select
    End Function
    Private Shared Function QuadraticDerivative(index As Integer, x As Double) As Double
        Select Case index
            Case 0 : Return x - 0.5
            Case 1 : Return -2.0 * x
            Case Else : Return x + 0.5
        End Select
    End Function
    ''' <summary>Quadratic in t that is 1 at layer "layer" and 0 at the other two.</summary>
    Private Shared Function LayerFunction(layer As Integer, t As Double) As Double
        Dim result As Double = 1
        For other = 0 To 2
            If other <> layer Then result *= (t - LayerT(other)) / (LayerT(layer) - LayerT(other))
        Next
        Return result
    End Function
    Private Shared Function LayerDerivative(layer As Integer, t As Double) As Double
        Dim result As Double = 0
        For skip = 0 To 2
            If skip = layer Then Continue For
            Dim term As Double = 1 / (LayerT(layer) - LayerT(skip))
            For other = 0 To 2
                If other <> layer And other <> skip Then term *= (t - LayerT(other)) / (LayerT(layer) - LayerT(other))
            Next
            result += term
        Next
        Return result
    End Function

    ' Within a layer r changes every three points and s every point.
    Private Shared Function IndexR(pointNo As Integer) As Integer
        Return ((pointNo - 1) Mod 9) \ 3
    End Function
    Private Shared Function IndexS(pointNo As Integer) As Integer
        Return (pointNo - 1) Mod 3
    End Function
    Private Shared Function Layer(pointNo As Integer) As Integer
        Return (pointNo - 1) \ 9
    End Function

    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Dim sf(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            sf(pointNo) = Quadratic(IndexR(pointNo), R) * Quadratic(IndexS(pointNo), S) * LayerFunction(Layer(pointNo), T)
        Next
        Return sf
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            d(pointNo) = QuadraticDerivative(IndexR(pointNo), R) * Quadratic(IndexS(pointNo), S) * LayerFunction(Layer(pointNo), T)
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            d(pointNo) = Quadratic(IndexR(pointNo), R) * QuadraticDerivative(IndexS(pointNo), S) * LayerFunction(Layer(pointNo), T)
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            d(pointNo) = Quadratic(IndexR(pointNo), R) * Quadratic(IndexS(pointNo), S) * LayerDerivative(Layer(pointNo), T)
        Next
        Return d
    End Function
End Class
