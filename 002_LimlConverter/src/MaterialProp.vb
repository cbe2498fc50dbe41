''' <summary>
''' Numbers material and section properties in five blocks: geometric, mechanical, thermal, fluid
''' and electromagnetic. Each block has First and Last aliases equal to its end members, so two
''' comparisons place a value in its block. The blocks span 2 to 34, 39 to 86, 104 to 108, 111 to
''' 120 and 121 to 133; values below 2 or in the gaps match no member. max equals the last
''' electromagnetic value, 133.
''' </summary>
Friend Enum MaterialProp
  
   FirstGeometric = 2
   ''' <summary>
   ''' Thickness shares 2 with FirstGeometric, so the implicit run goes from Ca at 3 to
   ''' StressRecoveryZ at 33.
   ''' </summary>
   Thickness = 2       
   Ca                 
   Cb                 
   Cc                 
   Cd                 
   Ta                 
   Tb                 
   Tc                 
   Td                 	
   La                	
   Lb                	
   Lc                 
   Ia                 
   Ib                 
   Ic                 
   Id                 
   Recta              
   Rectb              
   RectThickness      
   RoundOD            
   RoundID            
   Iyy                
   Izz                
   TorsionConstant    
   Perimeter          
   Area               
   Area1              
   Area2              
   Perimeter1         
   Perimeter2         
   StressRecoveryY    
   StressRecoveryZ    
   ''' <summary>
   ''' PlaneStrain is referenced before its declaration, so LastGeometric takes PlaneStrain's
   ''' explicit 34.
   ''' </summary>
   LastGeometric = PlaneStrain     
   PlaneStrain = 34   

   ''' <summary>
   ''' The restart at 39 leaves 35 through 38 unassigned.
   ''' </summary>
   FirstMechanical = 39
   YoungsModulus = 39     
   YoungsModulusU     
   YoungsModulusV     
   YoungsModulusW     
   PoissonRatio       
   PoissonRatioUV     
   PoissonRatioVW     
   PoissonRatioWU     
   ShearModulusUV     
   ShearModulusVW     
   ShearModulusWU     
   Density            
   ThermalExpansionCoeff
   ThermalExpansionCoeffU
   ThermalExpansionCoeffV
   ThermalExpansionCoeffW
   ''' <summary>
   ''' The 21 sQ members take 55 through 75, then the six pQ members take 76 through 81.
   ''' </summary>
   sQ11               
   sQ12               
   sQ13               
   sQ14               
   sQ15               
   sQ16               
   sQ22               
   sQ23               
   sQ24               
   sQ25               
   sQ26               
   sQ33               
   sQ34               
   sQ35               
   sQ36               
   sQ44               
   sQ45               
   sQ46               
   sQ55               
   sQ56               
   sQ66               
   pQ11               
   pQ12               
   pQ13               
   pQ22               
   pQ23               
   pQ33               
   SpeedOfSound       
   SpringConstant     
   FreeLength         
   DampingCoefficient 
   PreLoad            
   LastMechanical = PreLoad
  
   ''' <summary>
   ''' After PreLoad at 86, values 87 through 103 are unassigned.
   ''' </summary>
   FirstThermal = 104
   ThermalConductivity = 104
   SpecificHeat        
   ThermalConductivityU
   ThermalConductivityV
   ThermalConductivityW
   LastThermal = ThermalConductivityW
 
   ''' <summary>
   ''' Values 109 and 110 are unassigned.
   ''' </summary>
   FirstFluid = 111
   DarcyConstant = 111
   DarcyConstantX     
   DarcyConstantY     
   DarcyConstantZ     
   SpecificStorage    
   CriticalStress     
   ConsistenceFactor  
   Exponentn          
   Viscosity          
   DynamicViscosity
   LastFluid = DynamicViscosity        

   ''' <summary>
   ''' Starts right after DynamicViscosity at 120, so the fluid and electromagnetic blocks touch
   ''' with no gap.
   ''' </summary>
   FirstEM = 121
   Permittivity = 121
   PermittivityU      
   PermittivityV      
   PermittivityW      
   Resistance         
   Conductivity       
   ConductivityU      
   ConductivityV      
   ConductivityW      
   Permeability       
   PermeabilityU      
   PermeabilityV      
   PermeabilityW      
   LastEM = PermeabilityW
 
   max = PermeabilityW

End Enum
