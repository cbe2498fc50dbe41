''' <summary>
''' Bit flags that can be combined; All (&amp;H7) is the union of _2D, _3D and Axi.
''' </summary>
Public Enum Dimension
  _2D = &H1
  _3D = &H2
  Axi = &H4
  All = &H7
End Enum
