' Gives tetrahedra a single-point constant interpolation: every node takes the value at point 1,
' the one shape function is 1 and every derivative is 0, with slot 0 of each array unused.
Partial Friend Class IntegrationPointsTet1

    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        ' The array has one more slot than the node count so nodes use indices 1 to the count;
        ' slot 0 keeps its default.
        Dim nodeValues(ElementImplementation.EType(elementShape)) As Double
        For nodeNo = 1 To ElementImplementation.EType(elementShape)
            ' Only index 1 is read, so the input needs at least two slots, and any later entries
            ' are ignored.
            nodeValues(nodeNo) = valuesAtIntegrationPoints(1)
        Next
        Return nodeValues
    End Function
    ''' <summary>
    ''' Copies the same way as the Double overload, for Vector6 values.
    ''' </summary>
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Dim nodeValues(ElementImplementation.EType(elementShape)) As Vector6
        For nodeNo = 1 To ElementImplementation.EType(elementShape)
            nodeValues(nodeNo) = valuesAtIntegrationPoints(1)
        Next
        Return nodeValues
    End Function
    ''' <summary>
    ''' The single function is 1 everywhere, so its derivatives are 0. Slot 0 is unused.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Return {0, 1}
    End Function
    ''' <summary>
    ''' Two slots to match the length of the ShapeFunctions result.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Return {0, 0}
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Return {0, 0}
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Return {0, 0}
    End Function
End Class
