' Supplies a one-point rule on the 0-to-1 square as a lazily created shared instance. It
' extrapolates by giving every element node the single integration-point value.
Partial Friend Class IntegrationPointsQuad1
    Implements IIntegrationPoints


    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints
        If Instance Is Nothing Then Instance = New IntegrationPointsQuad1
        Return Instance
    End Function


    Public Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 1
    End Function

    Public Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' The point is the square's centre, and its weight of 1 equals the square's area.
        Return 0.5
    End Function

    Public Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 0.5
    End Function

    Public Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function

    Public Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return 1
    End Function


    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        ' The array is sized node count plus one so that nodes 1 to EType index it directly; index
        ' 0 stays 0.
        Dim nodeValues(ElementImplementation.EType(elementShape)) As Double

        For nodeNo = 1 To ElementImplementation.EType(elementShape)
            nodeValues(nodeNo) = valuesAtIntegrationPoints(1)
        Next

        Return nodeValues
    End Function


    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        ' Index 0 is a placeholder, and the single function is 1 everywhere, matching the plain
        ' copy done in ExtrapolateToNodes.
        Return {0, 1}
    End Function
End Class
