''' <summary>
''' Five independent view flags, each False in a new value until set.
''' </summary>
Friend Structure ViewInvalidation
  Public Controls As Boolean
  Public Manager As Boolean
  Public LightGraphics As Boolean
  Public HeavyGraphics As Boolean
  Public MeshInterior As Boolean
End Structure
