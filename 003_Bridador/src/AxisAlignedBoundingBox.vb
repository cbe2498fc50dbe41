''' <summary>
''' Axis-aligned 3D box held as a low and a high corner, with an existence flag that stays False
''' until the first point is added. AddPoint grows the box to enclose each point it is given. Scale
''' and the padding methods then resize the box in place. The query methods read the two corners:
''' Min, Max and Center throw while the box is empty, ContainsPoint, Intersects and LineIntersection
''' return False, and Size and Volume do no check. All bounds tests are inclusive, except the ray
''' test, which needs a strict overlap.
''' </summary>
Structure AxisAlignedBoundingBox
  Public Function Min() As VectorDouble
    If Not _Exists Then
      Throw New System.Exception("E622642")
    End If
    Return LowCorner
  End Function

  Public Function Max() As VectorDouble
    If Not _Exists Then
      Throw New System.Exception("E622643")
    End If
    Return HighCorner
  End Function

  Public Function DiagonalSize() As Double
    Return Size.Magnitude
  End Function

  Public Function Size() As VectorDouble
    Return HighCorner.Minus(LowCorner)
  End Function

  Public Function Center() As VectorDouble
    If Not _Exists Then
      Throw New System.Exception("E622644")
    End If
    Return (LowCorner.Plus(HighCorner)).Times(0.5)
  End Function

  Private LowCorner As VectorDouble
  Private HighCorner As VectorDouble

  Public Function Volume() As Double
    Dim dia As VectorDouble
    dia = Size
    Return dia.X * dia.Y * dia.Z
  End Function

  Private _Exists As Boolean
  Public ReadOnly Property Exists() As Boolean
    Get
      Return _Exists
    End Get
  End Property

  Public Sub AddPoint(ByVal point As VectorDouble)
    If Not _Exists Then
      ' The first point seeds the corners with the extreme doubles, so the Min/Max below copy that
      ' point into both corners; points (1,5,2) then (3,0,4) give low (1,0,2) and high (3,5,4).
      LowCorner = New VectorDouble(Double.MaxValue, Double.MaxValue, Double.MaxValue)
      HighCorner = New VectorDouble(Double.MinValue, Double.MinValue, Double.MinValue)
      _Exists = True
    End If
    Dim Axis As AxisType

    For Each Axis In CommonCode.AllAxes
      LowCorner.Component(Axis) = Math.Min(LowCorner.Component(Axis), point.Component(Axis))
      HighCorner.Component(Axis) = Math.Max(HighCorner.Component(Axis), point.Component(Axis))
    Next Axis

  End Sub

  ''' <summary>
  ''' Scales each corner's offset from the center, so the center stays fixed; a box from 0 to 2 on
  ''' an axis scaled by 2 becomes -1 to 3.
  ''' </summary>
  Public Sub Scale(ByVal factor As Double)
    If _Exists Then
      Dim mid As VectorDouble = Center
      LowCorner = (LowCorner.Minus(mid)).Times(factor).Plus(mid)
      HighCorner = (HighCorner.Minus(mid)).Times(factor).Plus(mid)
    End If
  End Sub

  Public Sub UniformPad(ByVal thickness As Double)
    If _Exists Then
      Dim AxisThickness As VectorDouble
      AxisThickness = (New VectorDouble(1, 1, 1)).Times(thickness)
      AxisPad(AxisThickness)
    End If
  End Sub

  ''' <summary>
  ''' Each component pads its own axis on both sides, so a thickness of (1,0,0) widens X by 2 in
  ''' total and leaves Y and Z unchanged.
  ''' </summary>
  Public Sub AxisPad(ByVal thickness As VectorDouble)
    If _Exists Then
      LowCorner = LowCorner.Minus(thickness)
      HighCorner = HighCorner.Plus(thickness)
    End If
  End Sub

  Public Function ContainsPoint(ByVal point As VectorDouble) As Boolean
    If Not _Exists Then
      Return False
    Else
      Dim ax As AxisType
      For Each ax In CommonCode.AllAxes
        If point.Component(ax) < LowCorner.Component(ax) Or point.Component(ax) > HighCorner.Component(ax) Then Return False
      Next
      Return True
    End If
  End Function

  Public Function Intersects(ByVal other As AxisAlignedBoundingBox) As Boolean
    If Not (_Exists And other._Exists) Then Return False
    ' Boxes that only touch on a face count as intersecting, because the comparisons use <= and
    ' >=.
    Return (Min.X <= other.Max.X And Max.X >= other.Min.X) And
      (Min.Y <= other.Max.Y And Max.Y >= other.Min.Y) And
      (Min.Z <= other.Max.Z And Max.Z >= other.Min.Z)
  End Function

  Public Function LineIntersection(ByVal origin As VectorDouble, ByVal direction As VectorDouble) As Boolean
    ' This function uses the slab approach to ray-box intersection.
    ' That approach was chosen since it avoids all conditional branches, which in turn makes it deterministic with respect to execution time.

    If Not _Exists Then Return False

    Dim t1, t2 As Double
    ' Each pair gives the line parameters where the line crosses the two planes bounding one axis;
    ' a zero direction component makes these infinite under IEEE division.
    t1 = (LowCorner.X - origin.X) / direction.X
    t2 = (HighCorner.X - origin.X) / direction.X

    Dim t3, t4 As Double
    t3 = (LowCorner.Y - origin.Y) / direction.Y
    t4 = (HighCorner.Y - origin.Y) / direction.Y

    Dim t5, t6 As Double
    t5 = (LowCorner.Z - origin.Z) / direction.Z
    t6 = (HighCorner.Z - origin.Z) / direction.Z

    ' The overlap of the three parameter intervals runs from the largest entry to the smallest
    ' exit; t is never checked for sign, so crossings on either side of the origin count.
    Dim tmin As Double = Math.Max(Math.Max(Math.Min(t1, t2), Math.Min(t3, t4)), Math.Min(t5, t6))
    Dim tmax As Double = Math.Min(Math.Min(Math.Max(t1, t2), Math.Max(t3, t4)), Math.Max(t5, t6))

    Return (tmin < tmax)

  End Function
End Structure
