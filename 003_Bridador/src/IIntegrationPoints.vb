''' <summary>
''' A quadrature rule whose numbered points each have natural coordinates R, S, T and a weight. An
''' integral is approximated by summing integrand times Weight over every point, and the rule also
''' supplies shape functions and their derivatives.
''' </summary>
Friend Interface IIntegrationPoints

  Function NumPoints() As Integer
  Function R(pointNo As Integer) As Double
  Function S(pointNo As Integer) As Double
  Function T(pointNo As Integer) As Double
  Function Weight(pointNo As Integer) As Double

  ''' <summary>
  ''' Two overloads extrapolate either scalars or Vector6 values, each taking one value per
  ''' integration point and giving values at the nodes of the element shape.
  ''' </summary>
  Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Double) As Double()
  Function ExtrapolateToNodes(elementShape As ShapeType, valuesAtIntegrationPoints() As Vector6) As Vector6()

  Function ShapeFunctions(R As Double, S As Double, T As Double) As Double()
  Function ShapeFunctionDerivativeR(R As Double, S As Double, T As Double) As Double()
  Function ShapeFunctionDerivativeS(R As Double, S As Double, T As Double) As Double()
  Function ShapeFunctionDerivativeT(R As Double, S As Double, T As Double) As Double()

End Interface
