''' <summary>
''' Named faces of a shell element. Faces 1 to 4 are its edges; face 5 is the top (t = +1).
''' </summary>
Public Enum FaceType
  Top = 5
End Enum
