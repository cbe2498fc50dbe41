''' <summary>
''' Orientation choices: DefaultWay is 0, and VectorU, VectorV and VectorUV follow OtherOrientation
''' at 4 as 5, 6 and 7.
''' </summary>
Public Enum OrientationType
  DefaultWay
  OtherOrientation = 4
  VectorU
  VectorV
  VectorUV
End Enum
