' Holds a symmetric 3x3 tensor as six doubles in the order 11, 22, 33, 12, 23, 31. The values are
' read and written by 1-based index through the default Value property, or by name through two
' sets of aliases. Plus, Minus and Times return new values and leave both operands unchanged.
' Transform expands the six values into a full 3x3 LittleMatrix, multiplies it on both sides by a
' transform matrix, and packs the result back into six values.
Option Explicit On
Option Strict On

Friend Structure Vector6
  'Very similar to a 6x1 LittleMatrix but without the overhead of the checking.. And the structure... But otherwise the same.
  Dim c11 As Double
  Dim c22 As Double
  Dim c33 As Double
  Dim c12 As Double
  Dim c23 As Double
  Dim c31 As Double

  ''' <summary>
  ''' Element 0 of values is ignored, so seven arguments are needed, e.g. From1BasedArray(0, xx, yy,
  ''' zz, xy, yz, zx). Fewer arguments throw IndexOutOfRangeException. The Vector6 is returned boxed
  ''' as Object, so callers must cast it under Option Strict.
  ''' </summary>
  Shared Function From1BasedArray(ByVal ParamArray values As Double()) As Object '1-indexed array for the 6 values
    Dim result As New Vector6
    result.c11 = values(1)
    result.c22 = values(2)
    result.c33 = values(3)
    result.c12 = values(4)
    result.c23 = values(5)
    result.c31 = values(6)
    Return result
  End Function

  Function ToArray() As Double()
    ' This declares indices 0 to 6. Index 0 stays 0, so the layout matches From1BasedArray.
    Dim result(6) As Double
    result(1) = c11
    result(2) = c22
    result(3) = c33
    result(4) = c12
    result(5) = c23
    result(6) = c31
    Return result
  End Function

  Function Plus(ByVal other As Vector6) As Vector6
    Dim result As New Vector6
    result.c11 = c11 + other.c11
    result.c22 = c22 + other.c22
    result.c33 = c33 + other.c33
    result.c12 = c12 + other.c12
    result.c23 = c23 + other.c23
    result.c31 = c31 + other.c31
    Return result
  End Function

  Function Minus(ByVal other As Vector6) As Vector6
    Dim result As New Vector6
    For i As Integer = 1 To 6
      ' Writing through the indexer works here because result is a local variable, not a copy
      ' returned by a property.
      result.Value(i) = Value(i) - other.Value(i)
    Next
    Return result
  End Function

  Function Times(ByVal scalar As Double) As Vector6
    Dim result As New Vector6
    result.c11 = c11 * scalar
    result.c22 = c22 * scalar
    result.c33 = c33 * scalar
    result.c12 = c12 * scalar
    result.c23 = c23 * scalar
    result.c31 = c31 * scalar
    Return result
  End Function

  Default Property Value(ByVal index As Integer) As Double
    Get
      ' An index outside 1 to 6 matches no case, so the getter returns 0 and the setter does
      ' nothing.
      Select Case index
        Case 1
          Return c11
        Case 2
          Return c22
        Case 3
          Return c33
        Case 4
          Return c12
        Case 5
          Return c23
        Case 6
          Return c31
      End Select
    End Get
    Set(value As Double)
      Select Case index
        Case 1
          c11 = value
        Case 2
          c22 = value
        Case 3
          c33 = value
        Case 4
          c12 = value
        Case 5
          c23 = value
        Case 6
          c31 = value
      End Select
    End Set
  End Property

  'Properties
  Public Property UU() As Double
    Get
      Return c11
    End Get
    Set(ByVal Value As Double)
      c11 = Value
    End Set
  End Property
  Public Property VV() As Double
    Get
      Return c22
    End Get
    Set(ByVal Value As Double)
      c22 = Value
    End Set
  End Property
  Public Property WW() As Double
    Get
      Return c33
    End Get
    Set(ByVal Value As Double)
      c33 = Value
    End Set
  End Property
  Public Property UV() As Double
    Get
      Return c12
    End Get
    Set(ByVal Value As Double)
      c12 = Value
    End Set
  End Property
  Public Property VW() As Double
    Get
      Return c23
    End Get
    Set(ByVal Value As Double)
      c23 = Value
    End Set
  End Property
  Public Property WU() As Double
    Get
      Return c31
    End Get
    Set(ByVal Value As Double)
      c31 = Value
    End Set
  End Property

  ''' <summary>
  ''' XX to ZX alias the same fields as UU to WU, so a write through either name is seen by both.
  ''' </summary>
  Public Property XX() As Double
    Get
      Return c11
    End Get
    Set(ByVal Value As Double)
      c11 = Value
    End Set
  End Property
  Public Property YY() As Double
    Get
      Return c22
    End Get
    Set(ByVal Value As Double)
      c22 = Value
    End Set
  End Property
  Public Property ZZ() As Double
    Get
      Return c33
    End Get
    Set(ByVal Value As Double)
      c33 = Value
    End Set
  End Property
  Public Property XY() As Double
    Get
      Return c12
    End Get
    Set(ByVal Value As Double)
      c12 = Value
    End Set
  End Property
  Public Property YZ() As Double
    Get
      Return c23
    End Get
    Set(ByVal Value As Double)
      c23 = Value
    End Set
  End Property
  Public Property ZX() As Double
    Get
      Return c31
    End Get
    Set(ByVal Value As Double)
      c31 = Value
    End Set
  End Property

  Function Transform(ByVal transformMatrix As LittleMatrix, ByVal shearFactor As Double, ByVal transposeTransform As Boolean) As Vector6
    'This function takes following form
    'result = T^t.A.T where T is the ''transformMatrix''.
    Dim stressIt As New LittleMatrix(3, 3)
    stressIt(1, 1) = UU
    stressIt(2, 2) = VV
    stressIt(3, 3) = WW
    ' Shear entries are divided by shearFactor on the way in and multiplied by it on the way out.
    ' With shearFactor 2, an input UV of 0.02 becomes the matrix entry 0.01; a factor of 1 leaves
    ' shear entries unchanged, and 0 gives infinite or NaN entries.
    stressIt(1, 2) = UV / shearFactor
    stressIt(2, 1) = UV / shearFactor
    stressIt(2, 3) = VW / shearFactor
    stressIt(3, 2) = VW / shearFactor
    stressIt(3, 1) = WU / shearFactor
    stressIt(1, 3) = WU / shearFactor

    Dim temp As New LittleMatrix(3, 3)
    ' transposeTransform is passed for the first operand here and negated for the second operand
    ' of the next product, so the transform matrix is transposed on exactly one side.
    temp.MatrixMatrixMultiply(transformMatrix, stressIt, 1.0, transposeTransform, False)

    Dim result1 As New LittleMatrix(3, 3)
    result1.MatrixMatrixMultiply(temp, transformMatrix, 1.0, False, Not transposeTransform)

    Dim result As New Vector6
    result.XX = result1(1, 1)
    result.YY = result1(2, 2)
    result.ZZ = result1(3, 3)
    result.XY = result1(1, 2) * shearFactor
    result.YZ = result1(2, 3) * shearFactor
    ' Only one entry of each off-diagonal pair is read, which relies on a symmetric matrix staying
    ' symmetric when multiplied this way on both sides.
    result.ZX = result1(3, 1) * shearFactor
    Return result
  End Function
End Structure
