''' <summary>
''' Like IntegrationPointsTri4, this centroid rule with a negative weight serves integration only; it has no interpolation through its points.
''' </summary>
Partial Friend Class IntegrationPointsTet5

    ''' <summary>
    ''' Both overloads throw NotImplementedException for any shape and values. Nodal results
    ''' therefore can't be extrapolated from this rule; a caller that needs them has to choose a
    ''' rule that interpolates.
    ''' </summary>
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6() Implements IIntegrationPoints.ExtrapolateToNodes
        Throw New NotImplementedException
    End Function
    ''' <summary>
    ''' No function through the points is defined, so this throws before any array is built.
    ''' </summary>
    Function ShapeFunctions(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctions
        Throw New NotImplementedException
    End Function
    ''' <summary>
    ''' Each of the three derivative methods throws the same way instead of returning an array.
    ''' </summary>
    Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeR
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeS
        Throw New NotImplementedException
    End Function
    Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double() Implements IIntegrationPoints.ShapeFunctionDerivativeT
        Throw New NotImplementedException
    End Function
End Class
