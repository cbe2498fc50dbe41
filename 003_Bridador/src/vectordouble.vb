Imports System.Runtime.CompilerServices

''' <summary>
''' Vector of doubles.
''' </summary>
Friend Structure VectorDouble
  Public Sub New(x As Double, y As Double, z As Double)
    Me.X = x
    Me.Y = y
    Me.Z = z
  End Sub
  ''' <summary>
  ''' Widens the single-precision SlimDX components to Double.
  ''' </summary>
  Public Sub New(slimDxVector As SlimDX.Vector3)
    Me.X = slimDxVector.X
    Me.Y = slimDxVector.Y
    Me.Z = slimDxVector.Z
  End Sub

  Public X As Double, Y As Double, Z As Double

  Public Function Times(multiplicand As Double) As VectorDouble
    Return New VectorDouble(X * multiplicand, Y * multiplicand, Z * multiplicand)
  End Function
  ''' <summary>
  ''' Returns the largest signed component, not the largest absolute value.
  ''' </summary>
  Public Function Max() As Double
    Return Math.Max(Math.Max(X, Y), Z)
  End Function
  Public Function Plus(addend As VectorDouble) As VectorDouble
    Return New VectorDouble(X + addend.X, Y + addend.Y, Z + addend.Z)
  End Function
  Public Function Minus(otherVector As VectorDouble) As VectorDouble
    Return New VectorDouble(X - otherVector.X, Y - otherVector.Y, Z - otherVector.Z)
  End Function
  Public Function Cross(rightVector As VectorDouble) As VectorDouble
    Return New VectorDouble With {
            .X = Me.Y * rightVector.Z - Me.Z * rightVector.Y,
            .Y = Me.Z * rightVector.X - Me.X * rightVector.Z,
            .Z = Me.X * rightVector.Y - Me.Y * rightVector.X
           }
  End Function
  Public Function Dot(otherVector As VectorDouble) As Double
    Return X * otherVector.X + Y * otherVector.Y + Z * otherVector.Z
  End Function

  ''' <summary>
  ''' Removes the component along the normal: v - n(v·n)/(n·n), so the normal need not be unit
  ''' length. For example, v = (1,2,3) and n = (0,0,2) give 6/4, so (0,0,3) is subtracted and the
  ''' result is (1,2,0). A zero normal gives NaN.
  ''' </summary>
  Public Function ProjectOntoPlane(planeNormal As VectorDouble) As VectorDouble
    Return Minus(planeNormal.Times(Dot(planeNormal) / planeNormal.Dot(planeNormal)))
  End Function

  ''' <summary>
  ''' Works in place. When NonZero rejects the magnitude, assigning Nothing to a Double gives 0, so
  ''' the vector becomes (0,0,0).
  ''' </summary>
  Public Sub Normalize()
    Dim magnitude As Double = Me.Magnitude
    If CommonUtilities.NonZero(magnitude) Then
      X /= magnitude
      Y /= magnitude
      Z /= magnitude
    Else
      X = Nothing
      Y = Nothing
      Z = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Assigning the structure copies it, so the caller's vector stays unchanged.
  ''' </summary>
  Public Function Normalized() As VectorDouble
    Dim result As VectorDouble = Me
    result.Normalize()
    Return result
  End Function


  ''' <summary>
  ''' Divides without checking the magnitude first. A zero vector produces NaN, which triggers the
  ''' fallback to the unit X vector (1,0,0), whereas Normalize returns (0,0,0).
  ''' </summary>
  Public Function NormalizedReally() As VectorDouble
    Dim magnitude As Double = Me.Magnitude

    Dim result As VectorDouble = Me
    result.X /= magnitude
    result.Y /= magnitude
    result.Z /= magnitude
    If CommonUtilities.IsNaNOrInfinity(result.X) OrElse CommonUtilities.IsNaNOrInfinity(result.Y) OrElse CommonUtilities.IsNaNOrInfinity(result.Z) Then
      result.X = 1
      result.Y = 0
      result.Z = 0

    End If
    Return result

  End Function

  Public Function Magnitude() As Double
    Return Math.Sqrt(X ^ 2 + Y ^ 2 + Z ^ 2)
  End Function

  Public Function MagnitudeSquared() As Double
    Return X ^ 2 + Y ^ 2 + Z ^ 2
  End Function

  ''' <summary>
  ''' Length of the vector with the normal axis's component dropped. For example, (3,4,12) with
  ''' normal axis Z gives 5.
  ''' </summary>
  Public Function MagnitudeInPlane(normalAxis As AxisType) As Double
    Select Case normalAxis
      Case AxisType.X
        Return Math.Sqrt(Y ^ 2 + Z ^ 2)
      Case AxisType.Y
        Return Math.Sqrt(Z ^ 2 + X ^ 2)
      Case AxisType.Z
        Return Math.Sqrt(X ^ 2 + Y ^ 2)
      Case AxisType.None
        Throw New Exception("E203453")
    End Select
  End Function

  Public Function ToVector3() As SlimDX.Vector3
    Return New SlimDX.Vector3(X, Y, Z)
  End Function

  ''' <summary>
  ''' Uses exact comparison, so tiny rounding residues are not treated as zero.
  ''' </summary>
  Public ReadOnly Property IsZero As Boolean
    Get
      Return X = 0 And Y = 0 And Z = 0
    End Get
  End Property


  Public Function DistanceFrom(other As VectorDouble) As Double
    Return Math.Sqrt((other.X - X) ^ 2 + (other.Y - Y) ^ 2 + (other.Z - Z) ^ 2)
  End Function

  ''' <summary>
  ''' Acts as the default property, so v(AxisType.Y) reads or writes Y. The axis actually used is
  ''' whatever ChooseAxis returns for the two arguments.
  ''' </summary>
  Default Public Property Component(componentAxis As AxisType, Optional nextAxis As Integer = 0) As Double
    Get
      Select Case CommonUtilities.ChooseAxis(componentAxis, nextAxis)
        Case AxisType.X
          Return X
        Case AxisType.Y
          Return Y
        Case AxisType.Z
          Return Z
      End Select
    End Get
    Set(value As Double)
      Select Case CommonUtilities.ChooseAxis(componentAxis, nextAxis)
        Case AxisType.X
          X = value
        Case AxisType.Y
          Y = value
        Case AxisType.Z
          Z = value
      End Select
    End Set
  End Property

  ''' <summary>
  ''' An axis other than X, Y or Z returns the default structure, (0,0,0).
  ''' </summary>
  Shared ReadOnly Property UnitAxis(axis As AxisType) As VectorDouble
    Get
      Select Case axis
        Case AxisType.X
          Return New VectorDouble(1, 0, 0)
        Case AxisType.Y
          Return New VectorDouble(0, 1, 0)
        Case AxisType.Z
          Return New VectorDouble(0, 0, 1)
      End Select
    End Get
  End Property

  ''' <summary>
  ''' Builds R = I + sin(angle)K + (1-cos(angle))K², where K is the cross-product matrix of the
  ''' normalized axis, and applies it to this vector. The angle is in radians. The axis is
  ''' normalized on a by-value copy, so the caller's axis is unchanged. For example, rotating
  ''' (1,0,0) about (0,0,1) by π/2 gives (0,1,0).
  ''' </summary>
  Public Function RotateAxisAngle(axis As VectorDouble, angle As Double) As VectorDouble
    Dim vBar As LittleMatrix = New LittleMatrix(3, 3)
    Dim vt As New LittleMatrix(3, 3)
    axis.Normalize()
    vBar(1, 1) = 0
    vBar(1, 2) = -axis.Z
    vBar(1, 3) = axis.Y
    vBar(2, 1) = axis.Z
    vBar(2, 2) = 0
    vBar(2, 3) = -axis.X
    vBar(3, 1) = -axis.Y
    vBar(3, 2) = axis.X
    vBar(3, 3) = 0
    vt = LittleMatrix.Identity(3)
    vt.Add(vBar.Times(Math.Sin(angle)), 0)
    vt.Add(vBar.Times(vBar).Times((1 - Math.Cos(angle))), 0)
    Return vt.Times(Me)
  End Function

  Public Overrides Function ToString() As String
    Return X & ", " & Y & ", " & Z
  End Function

End Structure
