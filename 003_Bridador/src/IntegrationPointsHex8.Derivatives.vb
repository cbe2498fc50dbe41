Partial Friend Class IntegrationPointsHex8

    ''' <summary>
    ''' Node positions are found for the shape, then passed with the point values to the shared
    ''' ElementStressFunctions.ExtrapolateToNodes.
    ''' </summary>
    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR(), nodeS(), nodeT() As Double
        FindNodeCoordinates(elementShape, nodeR, nodeS, nodeT)

        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS, nodeT)
    End Function

    ''' <summary>
    ''' Derivatives of ShapeFunctions in R, in the same space where the points sit at ±1.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        ' Each entry is ±0.125 times the S and T factors, so the R slope does not depend on R.
        ' Points 1, 4, 5 and 8 carry the minus sign and points 2, 3, 6 and 7 the plus sign. At the
        ' centre every entry is ±0.125, and the eight entries always sum to zero.
        Dim d(NumPoints()) As Double
        d(1) = -0.125 * (1.0 - S) * (1.0 - T)
        d(2) = 0.125 * (1.0 - S) * (1.0 - T)
        d(3) = 0.125 * (1.0 + S) * (1.0 - T)
        d(4) = -0.125 * (1.0 + S) * (1.0 - T)
        d(5) = -0.125 * (1.0 - S) * (1.0 + T)
        d(6) = 0.125 * (1.0 - S) * (1.0 + T)
        d(7) = 0.125 * (1.0 + S) * (1.0 + T)
        d(8) = -0.125 * (1.0 + S) * (1.0 + T)
        Return d
    End Function

    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim d(NumPoints()) As Double
        ' In S, points 1, 2, 5 and 6 take the minus sign, and points 3, 4, 7 and 8 take the plus
        ' sign.
        d(1) = -0.125 * (1.0 - R) * (1.0 - T)
        d(2) = -0.125 * (1.0 + R) * (1.0 - T)
        d(3) = 0.125 * (1.0 + R) * (1.0 - T)
        d(4) = 0.125 * (1.0 - R) * (1.0 - T)
        d(5) = -0.125 * (1.0 - R) * (1.0 + T)
        d(6) = -0.125 * (1.0 + R) * (1.0 + T)
        d(7) = 0.125 * (1.0 + R) * (1.0 + T)
        d(8) = 0.125 * (1.0 - R) * (1.0 + T)
        Return d
    End Function

    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Dim d(NumPoints()) As Double
        ' In T, the first four points take the minus sign and the last four the plus sign, so
        ' points 1 to 4 form the T = −1 face.
        d(1) = -0.125 * (1.0 - R) * (1.0 - S)
        d(2) = -0.125 * (1.0 + R) * (1.0 - S)
        d(3) = -0.125 * (1.0 + R) * (1.0 + S)
        d(4) = -0.125 * (1.0 - R) * (1.0 + S)
        d(5) = 0.125 * (1.0 - R) * (1.0 - S)
        d(6) = 0.125 * (1.0 + R) * (1.0 - S)
        d(7) = 0.125 * (1.0 + R) * (1.0 + S)
        d(8) = 0.125 * (1.0 - R) * (1.0 + S)
        Return d
    End Function
End Class
