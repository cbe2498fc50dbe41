''' <summary>
''' A point-like geometry entity with one global position.
''' </summary>
Friend Interface IGeomEntity0D
  Inherits IGeomEntity

  Function GlobalCoordinates() As VectorDouble

End Interface
