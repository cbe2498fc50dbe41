' Supplies a five-point rule over the tetrahedron in 0..1 natural coordinates, read point by point
' through R, S, T and Weight on one shared instance from GetInstance. Point 1 sits at the centroid
' (0.25, 0.25, 0.25). Points 2–4 put 0.5 on R, S and T in turn, with 1/6 elsewhere, and point 5
' has all three at 1/6, leaving 1 − r − s − t = 0.5. Each Select Case covers only points 1..5; any
' other number falls through to 0.0.
Partial Friend Class IntegrationPointsTet5
    'Natural coordinates should be in the range 0..1
    Implements IIntegrationPoints
    Private Shared Instance As IIntegrationPoints

    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsTet5())

        Return Instance
    End Function


    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        'No of integration points of GP

        Return 5
    End Function


    'Returns the R-coordinate of Gauss point no
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1
                Return 0.25
            Case 2
                Return 0.50
            Case 3
                Return 1.0 / 6.0
            Case 4
                Return 1.0 / 6.0
            Case 5
                Return 1.0 / 6.0
        End Select
    End Function

    'Returns the S-coordinate of Gauss point no
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return 0.25
            Case 2
                Return 1.0 / 6.0
            Case 3
                Return 0.50
            Case 4
                Return 1.0 / 6.0
            Case 5
                Return 1.0 / 6.0
        End Select
    End Function


    'Returns the T-coordinate of Gauss point no
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Select Case pointNo
            Case 1
                Return 0.25
            Case 2
                Return 1.0 / 6.0
            Case 3
                Return 1.0 / 6.0
            Case 4
                Return 0.50
            Case 5
                Return 1.0 / 6.0
        End Select
    End Function

    'Returns the weight for Gauss point no
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' The centroid weight is negative, so callers must not assume the weights are positive.
        ' The total −0.13333 + 4 × 0.075 ≈ 0.16667 is 1/6, the volume of the tetrahedron r, s, t ≥
        ' 0, r+s+t ≤ 1.
        Select Case pointNo
            Case 1
                Return -0.13333333333336
            Case 2
                Return 0.075000000000015
            Case 3
                Return 0.075000000000015
            Case 4
                Return 0.075000000000015
            Case 5
                Return 0.075000000000015
        End Select
    End Function

End Class
