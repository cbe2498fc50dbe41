Public Enum MouseModeType
  SelectRectangle = 0
  ''' <summary>The selection mode the program starts in: the rectangle.</summary>
  SelectDefault = SelectRectangle
  SelectCircle = 1
  TapeMeasure = 2
  SelectPaint = 8
  SelectEdgeDetecting = 9
  PickPoint = 10
End Enum

Public Enum QuantityType As Integer
  ''' <summary>
  ''' Length is pinned to 1 so that First..Last covers every quantity.
  ''' </summary>
  First = 1
  Length = First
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
  Acceleration
  Multiple
  Time
  LengthToTheFour
  Area
  StrainPerTemperatureChange
  ForcePerUnitVelocity
  SpecificHeat
  ThermalConductivity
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
  InverseLength
  InverseAngle
  InverseVoltage
  AreaPerUnitForce
  InverseAbsoluteTemperature
  PiezoelectricD
  AngularAcceleration
  SpecificAcousticImpedance
  MomentPerUnitAngle
  TemperatureArea
  TemperatureVolume
  PowerLength
  ArealDensity
  ''' <summary>
  ''' New quantities go before ArealDensity, or Last must move to the new final member.
  ''' </summary>
  Last = ArealDensity
End Enum

''' <summary>
''' Values are implicit from 0, so inserting a member renumbers every one after it.
''' </summary>
Public Enum PredefinedSystemType
  SI
  SI_deg
  MmNs
  MmNs_deg
  Mmgs
  Mmgs_deg
  Ips
  Ips_deg
  IpsMass
  IpsMass_deg
  Fps
  Fps_deg
End Enum

''' <summary>
''' Each property category opens with its own "No…Type" member. Values are explicit, so new
''' members need an unused number.
''' </summary>
Public Enum MaterialTypeType
  NoGeometricType = 0
  Plate = 1
  Composite = 2
  CSection = 3
  TSection = 4
  LSection = 5
  LSectionAxisAligned = 6
  ISection = 7
  RectangularBar = 8
  RectangularTube = 9
  CircularBar = 10
  CircularTube = 11
  UniformGeneralSection = 12
  NoMechanicalType = 13
  Isotropic = 14
  Orthotropic = 15
  StiffnessMatrix = 16
  Spring = 17
  SixDofSpring = 18
  Damper = 19
  Laminate = 20
  ComplianceMatrix = 21
  TensionOnly = 22
  Gap = 23
  NeoHooke = 24
  MooneyRivlin = 25
  NoDensityType = 26
  SimpleDensity = 27
  Mass = 28
  NoPlasticType = 29
  BilinearIsotropicHardening = 30
  BilinearKinematicHardening = 31
  IsotropicHardeningCurve = 32
  KinematicHardeningCurve = 33
  RambergOsgood = 34
  NoThermalType = 35
  IsotropicThermal = 36
  TempDependentThermal = 37
  OrthotropicThermal = 38
  NoEMType = 39
  IsotropicEM = 40
  OrthotropicEM = 41
  TempDependentEM = 42
  PermittivityMatrix = 43
  Resistor = 44
  NoFailureType = 45
  VonMises = 46
  TsaiWu = 47
  NoPiezoelectricType = 48
  EMatrix = 49
  DMatrix = 50
  NoCcxMaterialType = 51
  CcxCustom = 52
  NoRadiossMaterialType = 53
  RadiossCustom = 54
  ''' <summary>
  ''' Older names of section types above.
  ''' </summary>
  UniformCircularTube = CircularTube
  RoundTube = CircularTube
  RoundBeam = CircularBar
  RectangularBeam = RectangularBar
  IBeam = ISection
End Enum

''' <summary>
''' The geometric (section) types by their older names, as MaterialTypeType values so they compare
''' with MaterialProperties.GeometricType.
''' </summary>
Public NotInheritable Class GeometricPropertiesType
  Public Const Plate As MaterialTypeType = MaterialTypeType.Plate
  Public Const CSection As MaterialTypeType = MaterialTypeType.CSection
  Public Const TSection As MaterialTypeType = MaterialTypeType.TSection
  Public Const LSection As MaterialTypeType = MaterialTypeType.LSection
  Public Const ISection As MaterialTypeType = MaterialTypeType.ISection
  Public Const RectangularBar As MaterialTypeType = MaterialTypeType.RectangularBar
  Public Const RectangularTube As MaterialTypeType = MaterialTypeType.RectangularTube
  Public Const CircularBar As MaterialTypeType = MaterialTypeType.CircularBar
  Public Const UniformCircularTube As MaterialTypeType = MaterialTypeType.CircularTube
  Public Const UniformGeneralSection As MaterialTypeType = MaterialTypeType.UniformGeneralSection
  Private Sub New()
  End Sub
End Class

''' <summary>
''' ModelDataBase.ShellNormalPreset: 0 means no preset, so 3D shell normals come from the
''' elements (CurvedShell.DefaultNormals); other values are the presets of CurvedShell.NormalPreset.
''' </summary>
Public Enum ShellNormalPresetType
  None = 0
  [Default] = None
End Enum

Public Enum OrientationType
  DefaultWay = 0
  VectorU = 5
  VectorV = 6
  VectorUV = 7
End Enum

Public Enum ShapeType
  ''' <summary>
  ''' This equals HEX20 (None = 0 restarts the count, so LINE2 = 1 … HEX20 = 14). Adding a shape
  ''' means raising it.
  ''' </summary>
  MaxShape = 14
  None = 0
  LINE2
  LINE3
  TRI3
  TRI6
  QUAD4
  QUAD8
  TET4
  TET10
  PYR5
  PYR13
  WEDGE6
  WEDGE15
  HEX8
  HEX20
  ''' <summary>
  ''' An element whose shape was never set (e.g. an id skipped in a file).
  ''' </summary>
  UNKNOWN = None
  ''' <summary>
  ''' Passed as the shape to use in shape-function calls: the element's own shape.
  ''' </summary>
  Normal = None
  ''' <summary>
  ''' Shapes of older versions that no element of this program has: files with quad9 elements
  ''' are converted to quad8 on reading. They lie above MaxShape.
  ''' </summary>
  QUAD9 = 15
  TET10Advanced = 16
End Enum

''' <summary>
''' There is no zero member, so an unassigned VALID (0) matches none of these.
''' </summary>
Public Enum VALID
  REQD = 1 'Required
  USEFUL = 2 'Useful - optional
  IGNORED = 3 'Ignored
  NOTALLOWED = 4 'Not allowed
End Enum

Public Enum RubberBandShape
  None
  Rectangle
  Circle
  Line
End Enum

Public Enum SolverType
  Internal
  CCX
  CodeAster
  Mystran
  Radioss
  ''' <summary>
  ''' No solver chosen. A model always has one of the solvers above.
  ''' </summary>
  None = -1
  ''' <summary>
  ''' Other names some files use for the solvers above: the program's own solver (its 64- and
  ''' 32-bit builds, its default) and CalculiX.
  ''' </summary>
  [Default] = Internal
  Mecsol = Internal
  Bridador64 = Internal
  Bridador86 = Internal
  Calculix = CCX
End Enum

''' <summary>
''' Powers of two, so selections combine with Or; None = 0 is the empty set.
''' </summary>
<Flags()>
Public Enum SelectionType
  None = 0
  Nodes = 1
  Faces = 2
  Elements = 4
  WholeModel = 8

End Enum

''' <summary>
''' Each block starts at its First value and counts up, so its Last must equal the final member.
''' For example, Thickness = 2 and Ca = 3 through ShearCenterW = 35 give LastGeometric. Mechanical
''' runs 40 to CompressiveTensileModulusRatio = 112. The gaps between blocks leave room to add
''' members without shifting the next block, but a block's new Last must stay below the next
''' First.
''' </summary>
Public Enum MaterialProp
  FirstGeometric = 2
  LastGeometric = 35
  FirstMechanical = 40
  LastMechanical = 112
  FirstDensity = 120
  LastDensity = 122
  FirstThermal = 140
  LastThermal = 144
  FirstEM = 151
  LastEM = 163
  FirstFailure = 170
  LastFailure = 176
  ''' <summary>
  ''' The piezoelectric range spans both the E block (187–204) and the D block (205–222). Names
  ''' sharing a value, such as FirstPiezoE and EMatrix111, can't be told apart by value.
  ''' </summary>
  FirstPiezoelectric = 187
  LastPiezoelectric = 222
  FirstPiezoE = 187
  LastPiezoE = 204
  FirstPiezoD = 205
  LastPiezoD = 222
  FirstPlastic = 230
  LastPlastic = 233
  ''' <summary>
  ''' Equals LastPlastic. A block placed above 233 would exceed it.
  ''' </summary>
  max = 233 'overall largest propID, do not change without checking other uses

  Thickness = FirstGeometric

  Ca = 3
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
  Id 'I property
  Recta 'rectangular tube
  Rectb
  RectThickness
  RoundOD 'round tube OD
  RoundID 'round tube ID
  Iyy 'derived for arbitrary cross section in sections macro
  Izz 'derived for arbitrary cross section in sections macro
  TorsionConstant
  Perimeter
  Area
  StressRecoveryY
  StressRecoveryZ
  PlaneStrain
  ShearFlexibility
  ShearFactorV
  ShearFactorW
  ShearCenterV
  ShearCenterW
  'derived for arbitrary cross section in sections macro

  YoungsModulus = FirstMechanical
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
  ThermalExpansionCoeff
  ThermalExpansionCoeffU
  ThermalExpansionCoeffV
  ThermalExpansionCoeffW
  C11
  C12
  C13
  C14
  C15
  C16
  C22
  C23
  C24
  C25
  C26
  C33
  C34
  C35
  C36
  C44
  C45
  C46
  C55
  C56
  C66
  SpeedOfSound
  SpringConstant
  DampingCoefficient
  S11
  S12
  S13
  S14
  S15
  S16
  S22
  S23
  S24
  S25
  S26
  S33
  S34
  S35
  S36
  S44
  S45
  S46
  S55
  S56
  S66
  HyperElasticD1
  HyperElasticC10
  HyperElasticC01
  InitialClearance
  GapStiffness
  GapForce
  KU
  KV
  KW
  KRU
  KRV
  KRW
  CompressiveTensileModulusRatio

  Density = FirstDensity
  Mass
  RotationalInertia

  ThermalConductivity = FirstThermal
  SpecificHeat
  ThermalConductivityU
  ThermalConductivityV
  ThermalConductivityW


  Permittivity = FirstEM
  Permittivity11_U
  Permittivity12
  Permittivity13
  Permittivity22_V
  Permittivity23
  Permittivity33_W
  PermittivityConstantStress
  Resistance 'Resistor type materials
  Conductivity
  ConductivityU
  ConductivityV
  ConductivityW

  UniaxialTensileStrength = FirstFailure
  ''' <summary>
  ''' The failure block runs from 170 to TsaiWuInteractionCoefficient12 = 176.
  ''' </summary>
  TensileStrength1
  CompressiveStrength1

  TensileStrength2
  CompressiveStrength2
  ShearStrength12
  TsaiWuInteractionCoefficient12 ' Tsai-Wu F12 parameter

  EMatrix111 = FirstPiezoE
  EMatrix122
  EMatrix133
  EMatrix123
  EMatrix113
  EMatrix112
  EMatrix211
  EMatrix222
  EMatrix233
  EMatrix223
  EMatrix213
  EMatrix212
  EMatrix311
  EMatrix322
  EMatrix333
  EMatrix323
  EMatrix313
  EMatrix312

  DMatrix111 = FirstPiezoD
  DMatrix122
  DMatrix133
  DMatrix123
  DMatrix113
  DMatrix112
  DMatrix211
  DMatrix222
  DMatrix233
  DMatrix223
  DMatrix213
  DMatrix212
  DMatrix311
  DMatrix322
  DMatrix333
  DMatrix323
  DMatrix313
  DMatrix312

  YieldStrength = FirstPlastic
  TangentModulus
  RambergOsgoodExponent
  RambergOsgoodAlpha

  ''' <summary>
  ''' Other names some files use for the properties above. They share the values, so CalcProp and
  ''' Prop treat them alike: e.g. CrossSectionalArea is Area, ElasticModulus is YoungsModulus and
  ''' the radii of gyration are asked for as the second moments Iyy and Izz (the files multiply
  ''' them by density for the torsional inertia). Second to Fourth geometric are the area's
  ''' companions I22, I33 and J of beam sections.
  ''' </summary>
  CrossSectionalArea = Area
  CrossSecArea = Area
  CrossSection = Area
  BeamArea = Area
  SectionArea = Area
  CrossSectionalPerimeter = Perimeter
  CrossSectionalRadiusGyrationU = Iyy
  CrossSectionalRadiusGyrationV = Izz
  SecondGeometric = Iyy
  ThirdGeometric = Izz
  FourthGeometric = TorsionConstant
  Ir1 = Iyy
  Ir2 = Izz
  ThicknessNoPly = Thickness
  shellthick1 = Thickness
  ElasticModulus = YoungsModulus
  ELASTIC_MODULUS = YoungsModulus
  stiffness_E = YoungsModulus
  stiffness_G = ShearModulusUV
  MassDensity = Density
  BeamDensity = Density
  ThermalExpansionCoeff1 = ThermalExpansionCoeffU
  ThermalExpansionCoeff2 = ThermalExpansionCoeffV
  ThermalExpansionCoeff3 = ThermalExpansionCoeffW
  ThermalExpansionCoeff_x = ThermalExpansionCoeffU
  ThermalExpansionCoeff_y = ThermalExpansionCoeffV
  ThermalExpansionCoeff_z = ThermalExpansionCoeffW
  ThermalExpansionX = ThermalExpansionCoeffU
  ThermalExpansionY = ThermalExpansionCoeffV
  ThermalExpansionZ = ThermalExpansionCoeffW
  ''' <summary>
  ''' Derived only, never stored, so it lies past max: CalcProp works it out from the solid
  ''' stiffness. stiffness_B is the name the contact stiffness default asks for it by.
  ''' </summary>
  BulkModulus = max + 1
  stiffness_B = BulkModulus

End Enum
