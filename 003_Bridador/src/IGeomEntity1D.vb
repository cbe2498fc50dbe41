''' <summary>
''' A curve entity evaluated at parameter r, with a mesh subdivision count.
''' </summary>
Friend Interface IGeomEntity1D
  Inherits IGeomEntity

  Function GlobalCoordinatesAt(r As Double) As VectorDouble
  Property MeshSubDivisions As Integer

End Interface
