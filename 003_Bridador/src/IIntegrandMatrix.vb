''' <summary>
''' Evaluates a matrix integrand at natural coordinates R, S, T from shape-function derivatives and
''' the inverse Jacobian.
''' </summary>
Friend Interface IIntegrandMatrix

  Function Value(R As Double, S As Double, T As Double,
                  NR() As Double, NS() As Double, NT() As Double,
                  inverseJacobian As LittleMatrix) As LittleMatrix

End Interface
