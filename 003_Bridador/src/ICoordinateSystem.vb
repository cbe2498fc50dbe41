''' <summary>
''' Converts points to and from Cartesian form and names each axis and its quantity type.
''' </summary>
Friend Interface ICoordinateSystem
  Function FromCartesian(point As VectorDouble) As VectorDouble
  Function ToCartesian(point As VectorDouble) As VectorDouble
  Function CoordinateName(coordinate As AxisType) As String
  Function Quantity(coordinate As AxisType) As QuantityType
End Interface
