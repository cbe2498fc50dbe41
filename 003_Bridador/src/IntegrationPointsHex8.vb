' Supplies the 2-by-2-by-2 rule on the cube from -1 to 1, with every coordinate at plus or minus
' 0.577350269189626, and reuses those points to carry values from integration points out to
' element nodes. ExtrapolateToNodes gets node coordinates scaled by Sqrt(3) from
' FindNodeCoordinates. It then passes them, together with this instance, to
' ElementStressFunctions.ExtrapolateToNodes.
Partial Friend Class IntegrationPointsHex8
    Implements IIntegrationPoints


    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints
        If Instance Is Nothing Then Instance = New IntegrationPointsHex8
        Return Instance
    End Function


    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 8
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' Points follow the corner order of ShapeFunctions: 1 (-,-,-), 2 (+,-,-), 3 (+,+,-) and 4
        ' (-,+,-), then 5 to 8 repeat that square with T positive.
        Select Case pointNo
            Case 1
                Return -0.577350269189626
            Case 2
                Return +0.577350269189626
            Case 3
                Return +0.577350269189626
            Case 4
                Return -0.577350269189626
            Case 5
                Return -0.577350269189626
            Case 6
                Return +0.577350269189626
            Case 7
                Return +0.577350269189626
            Case 8
                Return -0.577350269189626
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Select Case pointNo
            Case 1
                Return -0.577350269189626
            Case 2
                Return -0.577350269189626
            Case 3
                Return +0.577350269189626
            Case 4
                Return +0.577350269189626
            Case 5
                Return -0.577350269189626
            Case 6
                Return -0.577350269189626
            Case 7
                Return +0.577350269189626
            Case 8
                Return +0.577350269189626
        End Select
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Select Case pointNo
            Case 1
                Return -0.577350269189626
            Case 2
                Return -0.577350269189626
            Case 3
                Return -0.577350269189626
            Case 4
                Return -0.577350269189626
            Case 5
                Return +0.577350269189626
            Case 6
                Return +0.577350269189626
            Case 7
                Return +0.577350269189626
            Case 8
                Return +0.577350269189626
        End Select
    End Function

    ''' <summary>
    ''' Each per-axis weight is 1, so every product is 1 and the eight weights sum to 8, the cube's
    ''' volume.
    ''' </summary>
    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return 1
    End Function


    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeR(), nodeS(), nodeT() As Double
        FindNodeCoordinates(elementShape, nodeR, nodeS, nodeT)

        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR, nodeS, nodeT)
    End Function

    Private Sub FindNodeCoordinates(ByVal elementShape As ShapeType, ByRef R() As Double, ByRef S() As Double, ByRef T() As Double)
        Dim numNodes = ElementImplementation.EType(elementShape)


        ' The arrays are sized numNodes + 1 so that node numbers index them directly, leaving
        ' index 0 unused.
        ReDim R(numNodes), S(numNodes), T(numNodes)
        For nodeNo = 1 To numNodes
            Dim nodeR = ElementWrapper.Node_R(elementShape, nodeNo)
            Dim nodeS = ElementWrapper.Node_S(elementShape, nodeNo)
            Dim nodeT = ElementWrapper.Node_T(elementShape, nodeNo)

            ' Multiplying by Sqrt(3) turns the point offset 0.577350269189626 into 1, so in this
            ' coordinate the eight integration points sit where each shape function is 1 or 0. A
            ' node at 1 moves to about 1.732, beyond the points.
            R(nodeNo) = nodeR * Math.Sqrt(3)
            S(nodeNo) = nodeS * Math.Sqrt(3)
            T(nodeNo) = nodeT * Math.Sqrt(3)
        Next
    End Sub


    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions

        ' Index 0 stays 0 so that sf(k) matches integration point k.
        Dim sf(NumPoints()) As Double


        Dim RP1 As Double = 1.0 + R
        Dim RM1 As Double = 1.0 - R
        Dim SP1 As Double = 1.0 + S
        Dim SM1 As Double = 1.0 - S
        Dim TP1 As Double = 1.0 + T
        Dim TM1 As Double = 1.0 - T

        ' These are trilinear functions, each 1 at its own corner and 0 at the other seven. At
        ' (1.732, 1.732, 1.732), sf(7) is 0.125 * 2.732^3, about 2.549, while sf(1) is about
        ' -0.049.
        sf(1) = 0.125 * RM1 * SM1 * TM1
        sf(2) = 0.125 * RP1 * SM1 * TM1
        sf(3) = 0.125 * RP1 * SP1 * TM1
        sf(4) = 0.125 * RM1 * SP1 * TM1
        sf(5) = 0.125 * RM1 * SM1 * TP1
        sf(6) = 0.125 * RP1 * SM1 * TP1
        sf(7) = 0.125 * RP1 * SP1 * TP1
        sf(8) = 0.125 * RM1 * SP1 * TP1

        Return sf
    End Function
End Class
