' Gives every result quantity the program can show a fixed numeric id, and FieldVariableTitles
' pairs an id with a caption and unit. Ids run without gaps from None = 0 to Strain12 = 167, then
' resume at 170 and at 172 to 179. [Nothing] and StressVonMisesUpper are second names for existing
' values, so Enum.ToString on 0 or 170 may give either name. Related quantities sit together, most
' often a magnitude followed by its X, Y and Z components. Because every value is assigned
' explicitly, adding a member does not shift the others.
Imports System.ComponentModel

''' <summary>
''' One row of display information: which variable, its caption and its unit. Rows of this type are
''' the values of the fieldVarInfo dictionary that IFieldVariableGroup.FillTable takes.
''' </summary>
Friend Structure FieldVariableTitles
  Public FieldVariableId As FieldVariableType
  Public DisplayName As String
  Public Unit As UnitClass
End Structure

Public Enum FieldVariableType

  ''' <summary>
  ''' Zero means no variable, so a field of this type that was never assigned reads as None.
  ''' </summary>
  None = 0
  ''' <summary>
  ''' Vector quantities list the magnitude first and then X, Y, Z; for example, DisplacementMag = 1
  ''' is followed by DisplacementX = 2 through DisplacementZ = 4.
  ''' </summary>
  DisplacementMag = 1
  DisplacementX = 2
  DisplacementY = 3
  DisplacementZ = 4
  ''' <summary>
  ''' Imaginary displacement parts repeat the real layout four places later: DisplacementXImaginary
  ''' = 6 is DisplacementX = 2 plus 4.
  ''' </summary>
  DisplacementMagImaginary = 5
  DisplacementXImaginary = 6
  DisplacementYImaginary = 7
  DisplacementZImaginary = 8

  RotationX = 9
  RotationY = 10
  RotationZ = 11
  TwistAngle = 12

  VelocityMag = 13
  VelocityX = 14
  VelocityY = 15
  VelocityZ = 16
  AngularVelocityMag = 17
  AngularVelocityX = 18
  AngularVelocityY = 19
  AngularVelocityZ = 20

  AccelerationMag = 21
  AccelerationX = 22
  AccelerationY = 23
  AccelerationZ = 24

  StressXX = 25
  StressYY = 26
  StressZZ = 27
  StressXY = 28
  StressYZ = 29
  StressZX = 30
  ''' <summary>
  ''' The U, V, W stresses (31 to 36) mirror the X, Y, Z stresses (25 to 30) in the same component
  ''' order.
  ''' </summary>
  StressUU = 31
  StressVV = 32
  StressWW = 33
  StressUV = 34
  StressVW = 35
  StressWU = 36
  StressVonMises = 37
  StressTresca = 38
  StressPrincipal1 = 39
  StressPrincipal2 = 40
  StressPrincipal3 = 41

  StressLongitudinalPoint1 = 42
  StressLongitudinalPoint2 = 43
  StressLongitudinalPoint3 = 44
  StressLongitudinalPoint4 = 45
  StressLongitudinalUserDefined = 46

  ''' <summary>
  ''' These six components follow the same XX, YY, ZZ, XY, YZ, ZX order as StressXX to StressZX;
  ''' principal and von Mises values follow.
  ''' </summary>
  ZienkiewiczZhuStressXX = 47
  ZienkiewiczZhuStressYY = 48
  ZienkiewiczZhuStressZZ = 49
  ZienkiewiczZhuStressXY = 50
  ZienkiewiczZhuStressYZ = 51
  ZienkiewiczZhuStressZX = 52
  ZZStressPrincipal1 = 53
  ZZStressPrincipal2 = 54
  ZZStressPrincipal3 = 55
  ZZStressVonMises = 56

  StrainXX = 57
  StrainYY = 58
  StrainZZ = 59
  StrainXY = 60
  StrainYZ = 61
  StrainZX = 62
  PrincipalStrain1 = 63
  PrincipalStrain2 = 64
  PrincipalStrain3 = 65
  EquivalentPlasticStrain = 66
  StrainEnergyDensity = 67

  ExternalForceMag = 68
  ExternalForceX = 69
  ExternalForceY = 70
  ExternalForceZ = 71
  ReactionForceMag = 72
  ReactionForceX = 73
  ReactionForceY = 74
  ReactionForceZ = 75
  ReactionMomentMag = 76
  ReactionMomentX = 77
  ReactionMomentY = 78
  ReactionMomentZ = 79
  BendingMomentV = 80
  BendingMomentW = 81
  SectionForceU = 82
  SectionForceV = 83
  SectionForceW = 84
  Torsion = 85

  ContactDisplacementNormal = 86
  ContactDisplacementTangential1 = 87
  ContactDisplacementTangential2 = 88
  ContactPressure = 89
  ContactStressShear1 = 90
  ContactStressShear2 = 91
  ContactState = 92

  MomentPerLengthU = 93
  MomentPerLengthV = 94
  MomentPerLengthUV = 95

  ForcePerLengthU = 96
  ForcePerLengthV = 97
  ForcePerLengthUV = 98
  ForcePerLengthWU = 99
  ForcePerLengthVW = 100

  FactorOfSafety = 101
  FirstLayerToFail = 102
  FailurePositionInLayer = 103

  Temperature = 104

  HeatFluxMag = 105
  HeatFluxX = 106
  HeatFluxY = 107
  HeatFluxZ = 108

  ElectricPotential = 109
  ElectricCurrent = 110
  CurrentDensityMag = 111
  CurrentDensityX = 112
  CurrentDensityY = 113
  CurrentDensityZ = 114
  ElectricFieldMag = 115
  ElectricFieldX = 116
  ElectricFieldY = 117
  ElectricFieldZ = 118
  ElectricFluxDensityMag = 119
  ElectricFluxDensityX = 120
  ElectricFluxDensityY = 121
  ElectricFluxDensityZ = 122
  PowerDensity = 123
  ElectricalEnergyDensity = 124

  ''' <summary>
  ''' Pressure and its imaginary part are adjacent (125, 126), unlike the displacement pairs, which
  ''' are four apart.
  ''' </summary>
  Pressure = 125
  PressureImaginary = 126

  dPdX = 127
  dPdY = 128

  KineticEnergy = 129
  InternalEnergy = 130
  ElementTimeStep = 131

  TimeStep = 132

  ''' <summary>
  ''' Each mass fraction sits six places after its mass, so ModalEffectiveMassFractionTx = 139 pairs
  ''' with ModalEffectiveMassTx = 133.
  ''' </summary>
  ModalEffectiveMassTx = 133
  ModalEffectiveMassTy = 134
  ModalEffectiveMassTz = 135
  ModalEffectiveMassRx = 136
  ModalEffectiveMassRy = 137
  ModalEffectiveMassRz = 138
  ModalEffectiveMassFractionTx = 139
  ModalEffectiveMassFractionTy = 140
  ModalEffectiveMassFractionTz = 141
  ModalEffectiveMassFractionRx = 142
  ModalEffectiveMassFractionRy = 143
  ModalEffectiveMassFractionRz = 144

  GreenLagrangeStrainXX = 145
  GreenLagrangeStrainYY = 146
  GreenLagrangeStrainZZ = 147
  GreenLagrangeStrainXY = 148
  GreenLagrangeStrainYZ = 149
  GreenLagrangeStrainZX = 150
  GreenLagrangePrincipalStrain1 = 151
  GreenLagrangePrincipalStrain2 = 152
  GreenLagrangePrincipalStrain3 = 153

  ForceNode1Mag = 154
  ForceNode1U = 155
  ForceNode1V = 156
  ForceNode1W = 157
  MomentNode1Mag = 158
  MomentNode1U = 159
  MomentNode1V = 160
  MomentNode1W = 161

  '2d axisymmetric vars
  Stress11 = 162
  Stress22 = 163
  Stress12 = 164
  Strain11 = 165
  Strain22 = 166
  Strain12 = 167

  ''' <summary>
  ''' The numbering jumps from 167 to 170, so 168 and 169 name no variable.
  ''' </summary>
  StressVonMisesTop = 170

  ''' <summary>
  ''' Another name of None, for "no variable" tests such as DeformXFieldVariable &gt; Nothing.
  ''' </summary>
  [Nothing] = None
  ''' <summary>
  ''' Shell stresses at the upper surface, mid-surface (membrane) and bottom surface, as results of
  ''' older versions named them. The upper von Mises stress is StressVonMisesTop ("vonmisesu"); no
  ''' solver of this version writes the others.
  ''' </summary>
  StressVonMisesUpper = StressVonMisesTop
  ''' <summary>
  ''' Numbering continues at 172 because StressVonMisesUpper reuses 170, which leaves 171 without a
  ''' name.
  ''' </summary>
  StressVonMisesMembrane = 172
  StressVonMisesBottom = 173
  StressPrincipal1US = 174
  StressPrincipal1Membrane = 175
  StressPrincipal1BS = 176
  StressPrincipal2US = 177
  StressPrincipal2Membrane = 178
  StressPrincipal2BS = 179

End Enum
