''' <summary>
''' Face shapes numbered from Point = 1 upward, so Line2 is 2 and Quad8 is 7.
''' </summary>
Public Enum FaceShapeType
  Point = 1
  Line2
  Line3
  Tri3
  Tri6
  Quad4
  Quad8
End Enum

Friend Structure FaceTriangleVertex
  Public Position As VectorDouble
  Public R As Double
  Public S As Double
End Structure
