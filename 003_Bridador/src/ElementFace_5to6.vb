''' <summary>
''' The two sides of a flat element, by face id: face 5 lists the nodes in element order, face 6 in
''' reverse, so their normals point opposite ways.
''' </summary>
Public Enum ElementFace_5to6
  Left = 5
  Right = 6
End Enum
