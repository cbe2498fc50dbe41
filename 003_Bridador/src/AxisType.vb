''' <summary>
''' Numbers the three Cartesian axes from 1 (X = 1 to Z = 3), with None left at zero for no axis.
''' </summary>
Public Enum AxisType
  None
  X = 1
  Y = 2
  Z = 3
End Enum
