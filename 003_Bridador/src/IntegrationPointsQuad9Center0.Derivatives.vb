Partial Friend Class IntegrationPointsQuad9Center0

    ''' <summary>
    ''' Derivatives in R of ShapeFunctions, in the same node order.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        ' Nodes go row by row: S = −1, 0, 1, each with R = −1, 0, 1. So node 1 sits at (−1, −1),
        ' node 5 at the centre and node 9 at (1, 1). Each entry is the R-derivative of a product
        ' of one-dimensional quadratics: ½ξ(ξ∓1) at the ends and 1 − ξ² in the middle.
        Dim d(NumPoints()) As Double
        d(1) = 0.25 * (2 * R * S ^ 2 - 2 * S * R - S ^ 2 + S)
        d(2) = 0.5 * (-2 * R * S ^ 2 + 2 * S * R)
        d(3) = 0.25 * (2 * R * S ^ 2 - 2 * S * R + S ^ 2 - S)
        d(4) = 0.5 * (2 * R - 2 * R * S ^ 2 - 1 + S ^ 2)
        d(5) = -2 * R + 2 * R * S ^ 2
        d(6) = 0.5 * (2 * R - 2 * R * S ^ 2 + 1 - S ^ 2)
        d(7) = 0.25 * (2 * R * S ^ 2 + 2 * S * R - S ^ 2 - S)
        d(8) = 0.5 * (-2 * R * S ^ 2 - 2 * S * R)
        d(9) = 0.25 * (2 * R * S ^ 2 + 2 * S * R + S ^ 2 + S)
        Return d
    End Function

    ''' <summary>
    ''' At R = S = 0, only d(2) = −0.5 and d(8) = 0.5 are nonzero. At any point the nine entries sum
    ''' to 0, just as the R-derivatives do.
    ''' </summary>
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Dim d(NumPoints()) As Double
        d(1) = 0.25 * (2 * S * R ^ 2 - R ^ 2 - 2 * R * S + R)
        d(2) = 0.5 * (2 * S - 2 * S * R ^ 2 - 1 + R ^ 2)
        d(3) = 0.25 * (2 * S * R ^ 2 - R ^ 2 + 2 * R * S - R)
        d(4) = 0.5 * (-2 * S * R ^ 2 + 2 * R * S)
        d(5) = -2 * S + 2 * S * R ^ 2
        d(6) = 0.5 * (-2 * S * R ^ 2 - 2 * R * S)
        d(7) = 0.25 * (2 * S * R ^ 2 + R ^ 2 - 2 * R * S - R)
        d(8) = 0.5 * (2 * S - 2 * S * R ^ 2 + 1 - R ^ 2)
        d(9) = 0.25 * (2 * S * R ^ 2 + R ^ 2 + 2 * R * S + R)
        Return d
    End Function

    ''' <summary>
    ''' Returns NumPoints() + 1 zeros whatever the input.
    ''' </summary>
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        ' Nothing here varies with T.
        Return New Double(NumPoints()) {}
    End Function
End Class
