''' <summary>
''' Integration point locations and weights for a 9 point Gauss integration rule over
''' a quad4.
''' </summary>
Partial Friend Class IntegrationPointsQuad9
    'Natural coordinates should be in the range 0..1
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Shared Function GetInstance() As IIntegrationPoints
        ' Built on first call and shared afterwards.
        Instance = If(Instance, New IntegrationPointsQuad9())

        Return Instance
    End Function

    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        'No of integration points of GP
        Return 9
    End Function


    'Returns the R-coordinate of Gauss point no
    Function R(pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' Coordinates are 0.5 ± 0.5·√(3/5), giving ≈ 0.1127, 0.5 and ≈ 0.8873. The order matches
        ' the centre-0 rule, with R varying fastest.
        Select Case pointNo
            Case 1
                Return 0.5 - 0.5 * Math.Sqrt(3.0 / 5)
            Case 2
                Return 0.5
            Case 3
                Return 0.5 + 0.5 * Math.Sqrt(3.0 / 5)
            Case 4
                Return 0.5 - 0.5 * Math.Sqrt(3.0 / 5)
            Case 5
                Return 0.5
            Case 6
                Return 0.5 + 0.5 * Math.Sqrt(3.0 / 5)
            Case 7
                Return 0.5 - 0.5 * Math.Sqrt(3.0 / 5)
            Case 8
                Return 0.5
            Case 9
                Return 0.5 + 0.5 * Math.Sqrt(3.0 / 5)
        End Select
    End Function

    'Returns the S-coordinate of Gauss point no
    Function S(pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return 0.5 - 0.5 * Math.Sqrt(3.0 / 5)
            Case 2
                Return 0.5 - 0.5 * Math.Sqrt(3.0 / 5)
            Case 3
                Return 0.5 - 0.5 * Math.Sqrt(3.0 / 5)
            Case 4
                Return 0.5
            Case 5
                Return 0.5
            Case 6
                Return 0.5
            Case 7
                Return 0.5 + 0.5 * Math.Sqrt(3.0 / 5)
            Case 8
                Return 0.5 + 0.5 * Math.Sqrt(3.0 / 5)
            Case 9
                Return 0.5 + 0.5 * Math.Sqrt(3.0 / 5)
        End Select
    End Function


    'Returns the T-coordinate of Gauss point no
    Function T(pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0.0
    End Function


    'Returns the weight for Gauss point no
    Function Weight(pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' These are the centre-0 weights divided by 4 for the 0..1 square: 25/324, 40/324, 64/324.
        ' All nine sum to 1.
        Select Case pointNo
            Case 1
                Return 0.07716049382716049
            Case 2
                Return 0.12345679012345678
            Case 3
                Return 0.07716049382716049
            Case 4
                Return 0.12345679012345678
            Case 5
                Return 0.19753086419753085
            Case 6
                Return 0.12345679012345678
            Case 7
                Return 0.07716049382716049
            Case 8
                Return 0.12345679012345678
            Case 9
                Return 0.07716049382716049
        End Select
    End Function


    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Dim functions(NumPoints()) As Double
        ' Node order and values come from the centre-0 rule; only the coordinates are mapped, so R
        ' = 0.5 becomes r0 = 0 and R = 1 becomes 1.
        Dim r0 As Double = 2 * R - 1              'Substitute r,s=0..1 with r0,s0 -1..1
        Dim s0 As Double = 2 * S - 1

        functions = IntegrationPointsQuad9Center0.GetInstance.ShapeFunctions(r0, s0, 0.0)

        'Shape function for the quad9 on form N1..N9, same order as nodes.
        'Quad coordinates are given according to the normal PM 9-element elementnodes, 0..1.

        ShapeFunctions = functions
    End Function


    Public Function ExtrapolateToNodes(elementShape As ShapeType, ByVal valuesAtIntegrationPoints As Double()) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)
        ' Index 0 is unused; nodes are numbered from 1.
        Dim nodeR(numNodes) As Double
        Dim nodeS(numNodes) As Double

        For i As Integer = 1 To numNodes
            ' This is the centre-0 scaling done about 0.5. A node at 1 maps to 0.5 + 0.5·1.291 ≈
            ' 1.146, a node at 0 to ≈ -0.146, and a midside node at 0.5 is unchanged. 5 / 3 is
            ' floating division.
            nodeR(i) = (ElementWrapper.Node_R(elementShape, i) - 0.5) * Math.Sqrt(5 / 3) + 0.5

            nodeS(i) = (ElementWrapper.Node_S(elementShape, i) - 0.5) * Math.Sqrt(5 / 3) + 0.5
        Next

        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS)
    End Function

End Class
