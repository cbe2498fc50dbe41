' Holds two 2-point rules for line elements, each handed out as a lazily created shared instance.
' IntegrationPointsLine2 works on a parameter from 0 to 1, and IntegrationPointsLine2Center0 on
' one from -1 to 1. Only the 0-to-1 version extrapolates to nodes: it rescales node positions so
' its two points land at 0 and 1, then calls ElementStressFunctions.ExtrapolateToNodes with itself
' as the rule.
Partial Friend Class IntegrationPointsLine2
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints

        If Instance Is Nothing Then Instance = New IntegrationPointsLine2

        Return Instance
    End Function




    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 2
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1
                ' These are about 0.2113 and 0.7887, the -1-to-1 points halved and shifted into
                ' the range 0 to 1.
                Return 0.5 - 0.5 / Math.Sqrt(3)
            Case 2
                Return 0.5 + 0.5 / Math.Sqrt(3)
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 0
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function


    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' The two weights of 0.5 sum to 1, the length of the 0-to-1 range.
        Return 0.5
    End Function


    Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim numNodes As Integer = ElementImplementation.EType(elementShape)

        Dim nodeR(numNodes) As Double
        For nodeNo = 1 To numNodes
            ' Stretches each position's distance from 0.5 by Sqrt(3), so point 1 at about 0.2113
            ' maps to 0 and point 2 maps to 1. Node positions 0 and 1 map to about -0.366 and
            ' 1.366.
            nodeR(nodeNo) = (ElementWrapper.Node_R(elementShape, nodeNo) - 0.5) * Math.Sqrt(3) + 0.5
        Next

        Return ElementStressFunctions.ExtrapolateToNodes(elementShape, valuesAtIntegrationPoints, Me, nodeR)
    End Function

    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        ' Evaluates the LINE2 shape functions at R and copies entries 1 and 2 into a fresh array,
        ' leaving index 0 as 0.
        Dim old(NumPoints()) As Double
        ElementWrapper.ShapeFunctions(R, 0, 0, old, ShapeType.LINE2)
        Dim lineFunctions(NumPoints()) As Double
        lineFunctions(1) = old(1)
        lineFunctions(2) = old(2)
        Return lineFunctions
    End Function
End Class

Partial Friend Class IntegrationPointsLine2Center0
    Implements IIntegrationPoints

    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints

        If Instance Is Nothing Then Instance = New IntegrationPointsLine2Center0

        Return Instance
    End Function




    Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 2
    End Function

    Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        Select Case pointNo
            Case 1
                ' These are about -0.5774 and +0.5774, symmetric about 0.
                Return -1.0 / Math.Sqrt(3)
            Case 2
                Return +1.0 / Math.Sqrt(3)
        End Select
    End Function

    Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 0
    End Function

    Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function


    Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        ' Each weight is 1, so the pair sums to 2, the length of the range -1 to 1.
        Return 1
    End Function
End Class
