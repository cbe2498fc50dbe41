''' <summary>
''' Physical quantity kinds numbered with no gaps from Length at 1 to Frequency at 48, so First and
''' Last bound a loop over all of them and 0 matches none.
''' </summary>
Public Enum QuantityType
	   Length  = 1	
   Mass	
   AngularVelocity	
   ForcePerUnitLength	
   Pressure	
   Force	
   Moment	
   Density	
   FlowRate	
   HeatFluxPerUnitTemperature	
   Temperature	
   PowerPerUnitVolume	
   Power	
   Angle	
   ForcePerLengthCubed	
   Dimensionless	
   RotationalInertia	
   Velocity	
   VelocityPotential	
   Acceleration	
   MagneticPotential	
   Multiple	
   Time	
   LengthToTheFour	
   Area	
   StrainPerUnitTemperature	
   ForcePerUnitVelocity	
   SpecificHeat	
   ThermalConductivity	
   PressureTimesTimeToTheN	
   DynamicViscosity	
   Resistance	
   Conductivity	
   Permittivity	
   Permeability	
   StefanBoltzmannConstant	
   PowerPerUnitArea	
   Current	
   CurrentPerUnitArea	
   Voltage	
   Charge	
   MagneticFluxDensity	
   MagneticFieldIntensity	
   ElectricField	
   ElectricFluxDensity	
   InverseTime	
   Volume	
   Frequency
   ''' <summary>
   ''' First and Last are explicit aliases, so they add no new values and the count stops at
   ''' Frequency's 48.
   ''' </summary>
   First = Length
   Last = Frequency
End Enum
