''' <summary>
''' Integration point locations and weights for a 4 point Gauss integration rule over
''' a quad4.
''' </summary>
Friend Class IntegrationPointsQuad4Center0
    'Natural coordinates should be in the range -1..1
	'ie this is a based on a center 0 reference element.

    'This only works for box elements, not any quad.
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    ''' <summary>
    ''' Built on first call and shared afterwards; there is no per-call state.
    ''' </summary>
    Shared Function GetInstance() As IIntegrationPoints
        Instance = If(Instance, New IntegrationPointsQuad4Center0())

        Return Instance
    End Function

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        'No of integration points of GP
        Return 4
    End Function


    'Returns the R-coordinate of Gauss point no
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' Points sit at ±1/√3 ≈ ±0.5774, with R varying fastest, as in the 0..1 quad4 rule. A
        ' pointNo outside 1..4 returns 0.0.
        Select Case pointNo
            Case 1
                Return -1 / Math.Sqrt(3.0)
            Case 2
                Return 1 / Math.Sqrt(3.0)
            Case 3
                Return -1 / Math.Sqrt(3.0)
            Case 4
                Return 1 / Math.Sqrt(3.0)
        End Select
    End Function

    'Returns the S-coordinate of Gauss point no
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return -1 / Math.Sqrt(3.0)
            Case 2
                Return -1 / Math.Sqrt(3.0)
            Case 3
                Return 1 / Math.Sqrt(3.0)
            Case 4
                Return 1 / Math.Sqrt(3.0)
        End Select
    End Function


    'Returns the T-coordinate of Gauss point no
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0.0
    End Function


    'Returns the weight for Gauss point no
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' The four weights sum to 4, the area of the -1..1 square.
        Return 1.0
    End Function

    ''' <summary>Extrapolates from IP values to nodal values.</summary>
    ''' <returns>Nodal values.</returns>
    Public Function ExtrapolateToNodes(elementShape As ShapeType, ByVal valuesAtIntegrationPoints As Double()) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR As Double()
        Dim nodeS As Double()
        FindNodeCoordinates(elementShape, nodeR, nodeS)

        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS)
    End Function

    ''' <summary>
    ''' Uses the same node coordinates as the scalar overload; only the value type differs.
    ''' </summary>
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
            ' Node coordinates arrive as 0..1 and are mapped to -1..1. They are then scaled by √3,
            ' so the points at ±1/√3 land on ±1; a corner at 1 becomes ≈ 1.732.
            Dim nodeR As Double = ElementWrapper.Node_R(elementShape, i) * 2 - 1
            Dim nodeS As Double = ElementWrapper.Node_S(elementShape, i) * 2 - 1
            'Command A to extrapolate from center
            R(i) = nodeR * Math.Sqrt(3.0)
            S(i) = nodeS * Math.Sqrt(3.0)
        Next
    End Sub

    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        'Shape function for the quad4 on form N1..N4, same order as nodes.
        'Quad coordinates are given according to the center 0 PM element.
        Dim functions(NumPoints()) As Double
        ' N_k is 1 at corner k and 0 at the other three. Corners are ordered (-1,-1), (1,-1),
        ' (-1,1), (1,1), matching the point order. The four values always sum to 1.
        functions(1) = 0.25 * (1.0 - R) * (1.0 - S)        'N1
        functions(2) = 0.25 * (1.0 + R) * (1.0 - S)        'N2
        functions(3) = 0.25 * (1.0 - R) * (1.0 + S)        'N3
        functions(4) = 0.25 * (1.0 + R) * (1.0 + S)        'N4

        ShapeFunctions = functions
    End Function


    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        'Shape function derivatives of R for the quad4 on form N1..N4, same order as nodes.

        Dim functions(NumPoints()) As Double
        ' These derivatives do not depend on R and sum to 0 for any S, because the N always sum to
        ' 1. At S=0 they are -0.25, 0.25, -0.25, 0.25.
        functions(1) = 0.25 * (-1.0 + S)                     'N,r1
        functions(2) = 0.25 * (1.0 - S)                       'N,r2
        functions(3) = 0.25 * (-1.0 + -S)                     'N,r3
        functions(4) = 0.25 * (1.0 + S)                       'N,r4

        ShapeFunctionDerivativeR = functions
    End Function


    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        'Shape function derivatives of S for the quad4 on form N1..N4, same order as nodes.

        Dim functions(NumPoints()) As Double
        ' These do not depend on S and sum to 0 for any R. At R=0 they are -0.25, -0.25, 0.25,
        ' 0.25.
        functions(1) = 0.25 * (-1.0 + R)                          'N,s1
        functions(2) = 0.25 * (-1.0 - R)                          'N,s2
        functions(3) = 0.25 * (1.0 - R)                         'N,s3
        functions(4) = 0.25 * (1.0 + R)                          'N,s4

        ShapeFunctionDerivativeS = functions
    End Function


    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        ' Indices 0..4, all zero: the element has no T dependence.
        ShapeFunctionDerivativeT = New Double(4) {}
    End Function


End Class
