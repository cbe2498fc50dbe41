''' <summary>
''' Two sources, Renvonix = 0 and Step = 1; Step is bracketed because it is a Visual Basic keyword.
''' </summary>
Friend Enum GeometryAssemblySource
  Renvonix
  [Step]
End Enum
