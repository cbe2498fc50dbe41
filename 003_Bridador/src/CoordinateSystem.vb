''' <summary>
''' Three ICoordinateSystem implementations convert VectorDouble points to and from Cartesian
''' coordinates, and name and classify each of the three coordinate slots. Cartesian passes points
''' through unchanged. The cylindrical and spherical systems are built around an axis fixed at
''' construction. In both, the X slot holds the radius and the Y slot holds an angle around that
''' axis. The Z slot holds the axial position in the cylindrical system and the polar angle in the
''' spherical one. Angles are in radians, as Math.Atan2, Math.Sin and Math.Cos use. Atan2 gives
''' azimuths in (-π, π]. For the same axis, FromCartesian and ToCartesian undo each other up to that
''' angle wrap.
''' </summary>
Class CoordinateSystemCartesian
  Implements ICoordinateSystem

  ''' <summary>
  ''' Identity in both directions: Cartesian coordinates are already the internal form.
  ''' </summary>
  Public Function FromCartesian(ByVal point As VectorDouble) As VectorDouble Implements ICoordinateSystem.FromCartesian
    Return point
  End Function

  Public Function ToCartesian(ByVal point As VectorDouble) As VectorDouble Implements ICoordinateSystem.ToCartesian
    Return point
  End Function

  Public Function CoordinateName(ByVal coordinate As AxisType) As String Implements ICoordinateSystem.CoordinateName
    Return CommonCode.AxisName(coordinate)
  End Function

  Public Overrides Function ToString() As String
    Return "Cartesian"
  End Function

  Public Function Quantity(ByVal coordinate As AxisType) As QuantityType Implements ICoordinateSystem.Quantity
    ' All three slots report the same quantity as the radius slot of the other systems.
    Return QuantityType.First
  End Function

End Class


Class CoordinateSystemCylindrical
  Implements ICoordinateSystem

  ''' <summary>
  ''' Picks which Cartesian component becomes the axial coordinate. The other two components, taken
  ''' in cyclic order, form the plane where radius and angle are measured.
  ''' </summary>
  Private AxisId As AxisType

  Sub New(ByVal Axis As AxisType)
    AxisId = Axis
  End Sub

  ''' <summary>
  ''' Returns (radius, angle, axial). For the Z axis, (0, 2, 5) gives radius 2, angle Atan2(2, 0) =
  ''' π/2 and axial 5. There is no Case Else, so an axis value outside X, Y and Z returns an unset
  ''' vector.
  ''' </summary>
  Public Function FromCartesian(ByVal point As VectorDouble) As VectorDouble Implements ICoordinateSystem.FromCartesian
    Dim result As VectorDouble
    Select Case AxisId
      Case AxisType.X
        result.X = Math.Sqrt(point.Y ^ 2 + point.Z ^ 2)
        ' Around X, the angle runs from +Y toward +Z. The Y and Z cases keep the same cyclic order
        ' (Z toward X, X toward Y).
        result.Y = Math.Atan2(point.Z, point.Y)
        result.Z = point.X
      Case AxisType.Y
        result.X = Math.Sqrt(point.Z ^ 2 + point.X ^ 2)
        result.Y = Math.Atan2(point.X, point.Z)
        result.Z = point.Y
      Case AxisType.Z
        result.X = Math.Sqrt(point.X ^ 2 + point.Y ^ 2)
        result.Y = Math.Atan2(point.Y, point.X)
        result.Z = point.Z
    End Select
    Return result
  End Function

  ''' <summary>
  ''' Inverse of FromCartesian. For the Z axis, (2, π/2, 5) gives X = 2·cos(π/2) ≈ 0, Y = 2 and Z =
  ''' 5.
  ''' </summary>
  Public Function ToCartesian(ByVal point As VectorDouble) As VectorDouble Implements ICoordinateSystem.ToCartesian
    Dim result As VectorDouble
    Select Case AxisId
      Case AxisType.X
        result.Y = point.X * Math.Cos(point.Y)
        result.Z = point.X * Math.Sin(point.Y)
        result.X = point.Z
      Case AxisType.Y
        result.Z = point.X * Math.Cos(point.Y)
        result.X = point.X * Math.Sin(point.Y)
        result.Y = point.Z
      Case AxisType.Z
        result.X = point.X * Math.Cos(point.Y)
        result.Y = point.X * Math.Sin(point.Y)
        result.Z = point.Z
    End Select
    Return result
  End Function

  ''' <summary>
  ''' The third slot takes the axis name, so labels match the axial coordinate. Any value other than
  ''' X, Y or Z throws.
  ''' </summary>
  Public Function CoordinateName(ByVal coordinate As AxisType) As String Implements ICoordinateSystem.CoordinateName
    Dim result As String
    Select Case coordinate
      Case AxisType.X
        result = "Radius"
      Case AxisType.Y
        result = "Angle"
      Case AxisType.Z
        result = CommonCode.AxisName(AxisId)
      Case Else
        Throw New Exception("E198794")
    End Select
    Return result
  End Function

  Public Overrides Function ToString() As String
    Return "Cylindrical (" + CommonCode.AxisName(AxisId) + " axis)"
  End Function

  ''' <summary>
  ''' Only the Y slot is an angle. With no Case Else, other values return the enum's default value.
  ''' </summary>
  Public Function Quantity(ByVal coordinate As AxisType) As QuantityType Implements ICoordinateSystem.Quantity
    Dim result As QuantityType
    Select Case coordinate
      Case AxisType.X
        result = QuantityType.First
      Case AxisType.Y
        result = QuantityType.Angle
      Case AxisType.Z
        result = QuantityType.First
    End Select
    Return result
  End Function

End Class

Class CoordinateSystemSpherical
  Implements ICoordinateSystem


  Private AxisId As AxisType

  Sub New(ByVal Axis As AxisType)
    AxisId = Axis
  End Sub

  ''' <summary>
  ''' The radius is the distance from the origin, the same for every axis. The polar angle is
  ''' measured from the chosen axis. Its first Atan2 argument is never negative, so it stays in [0,
  ''' π]. For the Z axis, (0, 0, 3) gives (3, 0, 0).
  ''' </summary>
  Public Function FromCartesian(ByVal point As VectorDouble) As VectorDouble Implements ICoordinateSystem.FromCartesian
    Dim result As VectorDouble
    result.X = Math.Sqrt(point.X ^ 2 + point.Y ^ 2 + point.Z ^ 2)
    Select Case AxisId
      Case AxisType.X
        result.Y = Math.Atan2(point.Z, point.Y)
        result.Z = Math.Atan2(Math.Sqrt(point.Y ^ 2 + point.Z ^ 2), point.X)
      Case AxisType.Y
        result.Y = Math.Atan2(point.X, point.Z)
        result.Z = Math.Atan2(Math.Sqrt(point.Z ^ 2 + point.X ^ 2), point.Y)
      Case AxisType.Z
        result.Y = Math.Atan2(point.Y, point.X)
        result.Z = Math.Atan2(Math.Sqrt(point.X ^ 2 + point.Y ^ 2), point.Z)
    End Select
    Return result
  End Function

  ''' <summary>
  ''' Inverse of FromCartesian, with Y as azimuth and Z as polar angle. For the Z axis, (1, 0, π/2)
  ''' gives X = 1·sin(π/2)·cos(0) = 1, Y = 0 and Z = cos(π/2) ≈ 0.
  ''' </summary>
  Public Function ToCartesian(ByVal point As VectorDouble) As VectorDouble Implements ICoordinateSystem.ToCartesian
    Dim result As VectorDouble
    Select Case AxisId
      Case AxisType.X
        result.X = point.X * Math.Cos(point.Z)
        result.Y = point.X * Math.Sin(point.Z) * Math.Cos(point.Y)
        result.Z = point.X * Math.Sin(point.Z) * Math.Sin(point.Y)
      Case AxisType.Y
        result.X = point.X * Math.Sin(point.Z) * Math.Sin(point.Y)
        result.Y = point.X * Math.Cos(point.Z)
        result.Z = point.X * Math.Sin(point.Z) * Math.Cos(point.Y)
      Case AxisType.Z
        result.X = point.X * Math.Sin(point.Z) * Math.Cos(point.Y)
        result.Y = point.X * Math.Sin(point.Z) * Math.Sin(point.Y)
        result.Z = point.X * Math.Cos(point.Z)
    End Select
    Return result
  End Function

  Public Function CoordinateName(ByVal coordinate As AxisType) As String Implements ICoordinateSystem.CoordinateName
    Dim result As String
    Select Case coordinate
      Case AxisType.X
        result = "Radius"
      Case AxisType.Y
        result = "Azimuth"
      Case AxisType.Z
        result = "Polar angle"
      Case Else
        Throw New Exception("E198794")
    End Select
    Return result
  End Function

  Public Overrides Function ToString() As String
    Return "Spherical (" + CommonCode.AxisName(AxisId) + " axis)"
  End Function

  ''' <summary>
  ''' The azimuth and polar slots are both angles, and the radius is not.
  ''' </summary>
  Public Function Quantity(ByVal coordinate As AxisType) As QuantityType Implements ICoordinateSystem.Quantity
    Dim result As QuantityType
    Select Case coordinate
      Case AxisType.X
        result = QuantityType.First
      Case AxisType.Y
        result = QuantityType.Angle
      Case AxisType.Z
        result = QuantityType.Angle
    End Select
    Return result
  End Function

End Class
