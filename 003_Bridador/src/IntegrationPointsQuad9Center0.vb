''' <summary>
''' Integration point locations and weights for a 9 point Gauss integration rule over
''' a quad4.
''' </summary>
Partial Friend Class IntegrationPointsQuad9Center0
    'Natural coordinates should be in the range -1..1
    'ie this is the PM 9 node element based on a center 0 reference element.

    'This only works for box elements, not any quad.
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Shared Function GetInstance() As IIntegrationPoints
        ' Built on first call and shared afterwards.
        Instance = If(Instance, New IntegrationPointsQuad9Center0())

        Return Instance
    End Function

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        'No of integration points of GP
        Return 9
    End Function


    'Returns the R-coordinate of Gauss point no
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' The points form a 3x3 grid with R varying fastest. Points 1-3 are at S = -√(3/5) ≈
        ' -0.7746, points 4-6 at S = 0, and points 7-9 at S ≈ +0.7746; point 5 is the centre. A
        ' pointNo outside 1..9 returns 0.0.
        Select Case pointNo
            Case 1
                Return -Math.Sqrt(3.0 / 5)
            Case 2
                Return 0.0
            Case 3
                Return Math.Sqrt(3.0 / 5)
            Case 4
                Return -Math.Sqrt(3.0 / 5)
            Case 5
                Return 0.0
            Case 6
                Return Math.Sqrt(3.0 / 5)
            Case 7
                Return -Math.Sqrt(3.0 / 5)
            Case 8
                Return 0.0
            Case 9
                Return Math.Sqrt(3.0 / 5)
        End Select
    End Function

    'Returns the S-coordinate of Gauss point no
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return -Math.Sqrt(3.0 / 5)
            Case 2
                Return -Math.Sqrt(3.0 / 5)
            Case 3
                Return -Math.Sqrt(3.0 / 5)
            Case 4
                Return 0.0
            Case 5
                Return 0.0
            Case 6
                Return 0.0
            Case 7
                Return Math.Sqrt(3.0 / 5)
            Case 8
                Return Math.Sqrt(3.0 / 5)
            Case 9
                Return Math.Sqrt(3.0 / 5)
        End Select
    End Function


    'Returns the T-coordinate of Gauss point no
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0.0
    End Function


    'Returns the weight for Gauss point no
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' Weights are products of the 1D weights 5/9, 8/9, 5/9 in grid order: corner 25/81 ≈
        ' 0.309, edge 40/81 ≈ 0.494, centre 64/81 ≈ 0.790. All nine sum to 4, the area of the
        ' -1..1 square.
        Dim w8 As Double = 8.0 / 9
        Dim w5 As Double = 5.0 / 9

        Select Case pointNo
            Case 1
                Return w5 * w5
            Case 2
                Return w8 * w5
            Case 3
                Return w5 * w5
            Case 4
                Return w5 * w8
            Case 5
                Return w8 * w8
            Case 6
                Return w5 * w8
            Case 7
                Return w5 * w5
            Case 8
                Return w8 * w5
            Case 9
                Return w5 * w5
        End Select
    End Function


    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        'Shape function for the quad9 on form N1..N9, same order as nodes.
        'Quad coordinates are given according to the center 0 PM element.

        Dim functions(NumPoints()) As Double
        ' Each N_k is a product of 1D quadratics; for example N1 = 0.25·R·S·(R-1)·(S-1), which is
        ' 1 at (-1,-1) and 0 at the other eight nodes. Nodes follow the same 3x3 order as the
        ' points, and N5 = (1-R²)(1-S²) belongs to the centre. The nine always sum to 1.
        functions(1) = 0.25 * (R ^ 2 * S ^ 2 - S * R ^ 2 - R * S ^ 2 + R * S)       'N1
        functions(2) = 0.5 * (S ^ 2 - R ^ 2 * S ^ 2 - S + S * R ^ 2)                'N2
        functions(3) = 0.25 * (R ^ 2 * S ^ 2 - S * R ^ 2 + R * S ^ 2 - R * S)       'N3
        functions(4) = 0.5 * (R ^ 2 - R ^ 2 * S ^ 2 - R + R * S ^ 2)                'N4
        functions(5) = 1.0 - S ^ 2 - R ^ 2 + R ^ 2 * S ^ 2                          'N5
        functions(6) = 0.5 * (R ^ 2 - R ^ 2 * S ^ 2 + R - R * S ^ 2)                'N6
        functions(7) = 0.25 * (R ^ 2 * S ^ 2 + S * R ^ 2 - R * S ^ 2 - R * S)       'N7
        functions(8) = 0.5 * (S ^ 2 - R ^ 2 * S ^ 2 + S - S * R ^ 2)                'N8
        functions(9) = 0.25 * (R ^ 2 * S ^ 2 + S * R ^ 2 + R * S ^ 2 + R * S)       'N9

        ShapeFunctions = functions
    End Function


    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints As Double()) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR As Double()
        Dim nodeS As Double()
        ' R and S come back already scaled into the frame where the integration points sit at ±1.
        FindNodeCoordinates(elementShape, nodeR, nodeS)

        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS)
    End Function

    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints As Vector6()) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR As Double()
        Dim nodeS As Double()
        FindNodeCoordinates(elementShape, nodeR, nodeS)

        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS)
    End Function

    ''' <summary>
    ''' R and S are reallocated here, so callers may pass unassigned arrays; index 0 stays unused.
    ''' </summary>
    Private Sub FindNodeCoordinates(elementShape As ShapeType, ByRef R() As Double, ByRef S() As Double)
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)

        ReDim R(numNodes)
        ReDim S(numNodes)

        For i As Integer = 1 To numNodes
            ' Coordinates are mapped to -1..1 and then scaled by √(5/3) ≈ 1.291, so the points at
            ' ±√(3/5) land on ±1. A corner at 1 becomes ≈ 1.291, and a midside node at 0 stays 0.
            ' "/" is floating division, so 5 / 3 is 1.667, not 1.
            Dim nodeR As Double = ElementWrapper.Node_R(elementShape, i) * 2 - 1
            Dim nodeS As Double = ElementWrapper.Node_S(elementShape, i) * 2 - 1
            'Command A to extrapolate from center
            R(i) = nodeR * Math.Sqrt(5 / 3)
            S(i) = nodeS * Math.Sqrt(5 / 3)
        Next
    End Sub

End Class
