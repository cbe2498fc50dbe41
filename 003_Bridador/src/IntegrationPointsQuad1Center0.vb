' Supplies a one-point rule at the origin with weight 1, handed out as a lazily created shared
' instance. Both ExtrapolateToNodes overloads give every node the value of integration point 1:
' one works on plain numbers and one on six-component Vector6 values. ShapeFunctions reports a
' single constant function, consistent with that copy.
Imports System.Math

Partial Friend Class IntegrationPointsQuad1Center0
    Implements IIntegrationPoints


    Private Shared Instance As IIntegrationPoints

    Public Shared Function GetInstance() As IIntegrationPoints
        If Instance Is Nothing Then Instance = New IntegrationPointsQuad1Center0
        Return Instance
    End Function


    Public Function NumPoints() As Integer Implements IIntegrationPoints.NumPoints
        Return 1
    End Function

    Public Function R(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.R
        ' All three coordinates are 0, so the single point is the origin of parameter space.
        Return 0
    End Function

    Public Function S(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.S
        Return 0
    End Function

    Public Function T(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.T
        Return 0
    End Function

    Public Function Weight(ByVal pointNo As Integer) As Double Implements IIntegrationPoints.Weight
        Return 1
    End Function


    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        ' Entry 0 is unused, and nodes 1 to EType each get valuesAtIntegrationPoints(1), so a
        ' three-node element receives three copies.
        Dim nodeValues(ElementImplementation.EType(elementShape)) As Double

        For nodeNo = 1 To ElementImplementation.EType(elementShape)
            nodeValues(nodeNo) = valuesAtIntegrationPoints(1)
        Next

        Return nodeValues
    End Function


     Public Function ExtrapolateToNodes(ByVal elementShape As ShapeType, ByVal valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
         ' Copies the value component by component, for k = 1 to 6, into each node's entry, using
         ' the same 1-based node numbering.
         Dim nodeValues(ElementImplementation.EType(elementShape)) As Vector6

         For nodeNo = 1 To ElementImplementation.EType(elementShape)
             For k = 1 To 6
                 nodeValues(nodeNo)(k) = valuesAtIntegrationPoints(1)(k)
             Next
         Next

         Return nodeValues
     End Function

     Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
         ' Entry 1 is 1 for any R, S and T, and entry 0 is a placeholder.
         Return {0, 1}
     End Function
 End Class
