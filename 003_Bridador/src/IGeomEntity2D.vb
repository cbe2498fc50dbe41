''' <summary>
''' A surface entity that meshes itself into the model, optionally with quadratic elements.
''' </summary>
Friend Interface IGeomEntity2D
  Inherits IGeomEntity

  Sub GenerateMesh(ByVal model As ModelData, quadraticElements As Boolean)

End Interface
