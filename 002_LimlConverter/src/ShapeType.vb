''' <summary>
''' Element shapes numbered 1 to 16 from LINE2 to QUAD12. AnyTrue is 0 and MaxShape equals HEX20's
''' 15.
''' </summary>
Public Enum ShapeType
  AnyTrue = 0
  MaxShape = 15

  LINE2 = 1
  LINE3		
  TRI3		
  TRI6		
  QUAD4		
  QUAD8		
  QUAD9		
  TET4		
  TET10		
  PYR5		
  PYR13		
  WEDGE6	
  WEDGE15	
  HEX8		
  HEX20	
  QUAD12
End Enum
