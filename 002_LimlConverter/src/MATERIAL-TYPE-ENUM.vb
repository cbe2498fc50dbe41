''' <summary>
''' Two enums numbering material property models from 1 upward, so NoType is 7 for mechanical and 4
''' for thermal, and 0 matches no member.
''' </summary>
Friend Enum MechanicalPropertiesType
  Isotropic = 1
  Orthotropic        
  AnisotropicSolid   
  AnisotropicPlate   
  SpringDamper       
  Laminate           
  NoType             
End Enum 

Friend Enum ThermalPropertiesType
Isotropic = 1
TempDependent      
OrthotropicLocal   
NoType             
End Enum
