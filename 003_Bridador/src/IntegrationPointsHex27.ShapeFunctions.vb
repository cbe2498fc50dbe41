Partial Friend Class IntegrationPointsHex27

    ''' <summary>
    ''' 1D quadratics through −1, 0 and +1, in the order of the points: index 0 for −, 1 for 0 and
    ''' 2 for +.
    ''' </summary>
    Private Shared Function Quadratic(index As Integer, x As Double) As Double
        ' Each case is 1 at its own point and 0 at the other two: index 0 gives 0.5·(−1)·(−2) = 1
        ' at x = −1, and 0 at x = 0 and at x = +1. Case Else takes every index other than 0 and 1,
        ' so an out-of-range index gets the + quadratic.
        Select Case index
            Case 0 : Return 0.5 * x * (x - 1.0)
            Case 1 : Return 1.0 - x * x
            Case Else : Return 0.5 * x * (x + 1.0)
        End Select
    End Function
    ''' <summary>
    ''' These are the slopes of the three quadratics. At x = 0 they are −0.5, 0 and +0.5, and the
    ''' three always sum to zero because the quadratics sum to one.
    ''' </summary>
    Private Shared Function QuadraticDerivative(index As Integer, x As Double) As Double
        Select Case index
            Case 0 : Return x - 0.5
            Case 1 : Return -2.0 * x
            Case Else : Return x + 0.5
        End Select
    End Function

    ''' <summary>
    ''' Triquadratic functions, one per point and indexed from 1, in the space where the points sit
    ''' at −1, 0 and +1. Function i is 1 at point i and 0 at the others.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        ' Slot 0 stays zero so that entries line up with point numbers counted from 1.
        Dim sf(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            ' The R index changes fastest, the S index every three points and the T index every
            ' nine. Point 14 gives indices (1, 1, 1), so it is the centre point, and its function
            ' peaks at R = S = T = 0.
            sf(pointNo) = Quadratic((pointNo - 1) Mod 3, R) * Quadratic(((pointNo - 1) \ 3) Mod 3, S) * Quadratic((pointNo - 1) \ 9, T)
        Next
        Return sf
    End Function
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            ' Only the R factor depends on R, so the product rule leaves one term: the R slope
            ' times the unchanged S and T factors. The S and T versions below follow the same
            ' pattern.
            d(pointNo) = QuadraticDerivative((pointNo - 1) Mod 3, R) * Quadratic(((pointNo - 1) \ 3) Mod 3, S) * Quadratic((pointNo - 1) \ 9, T)
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            d(pointNo) = Quadratic((pointNo - 1) Mod 3, R) * QuadraticDerivative(((pointNo - 1) \ 3) Mod 3, S) * Quadratic((pointNo - 1) \ 9, T)
        Next
        Return d
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Dim d(NumPoints()) As Double
        For pointNo = 1 To NumPoints()
            d(pointNo) = Quadratic((pointNo - 1) Mod 3, R) * Quadratic(((pointNo - 1) \ 3) Mod 3, S) * QuadraticDerivative((pointNo - 1) \ 9, T)
        Next
        Return d
    End Function

    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR(), nodeS(), nodeT() As Double
        ' Node positions are first mapped into the space where the points sit, so the
        ' interpolation through the point values can be evaluated at each node.
        FindNodeCoordinates(elementShape, nodeR, nodeS, nodeT)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS, nodeT)
    End Function
    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR(), nodeS(), nodeT() As Double
        FindNodeCoordinates(elementShape, nodeR, nodeS, nodeT)
        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS, nodeT)
    End Function

    ''' <summary>
    ''' Scales node positions by √(5/3), so the points at ±√(3/5) land on ±1. A corner node at 1
    ''' goes to about 1.291.
    ''' </summary>
    Private Sub FindNodeCoordinates(ByVal elementShape As ShapeType, ByRef R() As Double, ByRef S() As Double, ByRef T() As Double)
        Dim numNodes = ElementImplementation.EType(elementShape)
        ' The arrays are ReDim'd to numNodes so that node numbers index them from 1; slot 0 is
        ' left at zero.
        ReDim R(numNodes), S(numNodes), T(numNodes)
        For nodeNo = 1 To numNodes
            ' A node coordinate of 0 stays 0 under the scaling, so it lines up with the middle row
            ' of points.
            R(nodeNo) = ElementWrapper.Node_R(elementShape, nodeNo) * Math.Sqrt(5 / 3)
            S(nodeNo) = ElementWrapper.Node_S(elementShape, nodeNo) * Math.Sqrt(5 / 3)
            T(nodeNo) = ElementWrapper.Node_T(elementShape, nodeNo) * Math.Sqrt(5 / 3)
        Next
    End Sub
End Class
