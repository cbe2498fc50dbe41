' Declares the shared vocabulary of the model: ILoadable is the receiver through which selection
' properties hand constraints, loads, element matrices, node transforms and master-slave couplings
' to a set of equations, addressed by node id and PointLoadType degree of freedom, and the enums
' name face shapes, property kinds, analysis types and the field values that can be shown. Most
' enums start at 1, so a variable left at its default of 0 matches no member; FieldValueType is
' the exception, where 0 is None.
Option Explicit On

Imports System.Xml.XPath
Imports MWField

''' <summary>
''' Each call addresses one node and one PointLoadType degree of freedom;
''' ISelectionProperty.ApplyConstraints and ApplyLoads receive an implementation as their equations
''' argument.
''' </summary>
Friend Interface ILoadable
    Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double)

    ''' <summary>
    ''' Same addressing as ApplyConstraint plus a load case id, so values for different load cases
    ''' can be sent to the same receiver.
    ''' </summary>
    Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer)

    Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix)

    Sub ApplyMassMatrix(ByVal matrix As ElementMatrix)

    ''' <summary>
    ''' The displacements flag is passed straight through; UntransformNode takes the identical
    ''' argument list, so a caller can hand the same node, matrix and flag to both.
    ''' </summary>
    Sub ApplyNodeTransform(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean)

    Sub UntransformNode(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean)

    ''' <summary>
    ''' Couples one degree of freedom of the slave node to one of the master node; each side names
    ''' its own node and PointLoadType.
    ''' </summary>
    Sub AddMasterSlave(ByVal masterNode As Integer, ByVal masterDof As PointLoad.PointLoadType, ByVal slaveNode As Integer, ByVal slaveDof As PointLoad.PointLoadType)

End Interface

''' <summary>
''' Point is 1, so counting up gives Line2 the value 2 and Quad9 the value 8.
''' </summary>
Public Enum FaceShapeType
    Point = 1
    Line2
    Line3
    Tri3
    Tri6
    Quad4
    Quad8
    Quad9
End Enum

Friend Enum ElectromagneticPropertiesType
    Isotropic = 1
    Orthotropic = 2
    Extensive = 3
    NoType = 4
End Enum

Public Enum AnalysisTypeType
    ''' <summary>
    ''' MaxCode is listed first but equals 28, the same value Nonlinear3D gets by counting up from
    ''' Static2D = 1; converting 28 back to a name can yield either, and a member added after
    ''' Nonlinear3D would be 29 unless MaxCode is raised too.
    ''' </summary>
    MaxCode = 28
    Static2D = 1
    StaticAxi
    Static3D
    Eigen2D
    HelmholtzMembrane
    Eigen3D
    Modal2D
    Modal3D
    DynResp2D
    DynRespAxi
    DynResp3D
    ThermalSteady3D
    ThermalTransient3D
    PotentialFlow2D
    NonNewtonianVelocity
    NavierStokes2D
    NavierStokesAxi
    PotentialFlow3D
    DCCurrent3D
    ElectroStatic2D
    ElectroStatic3D
    MagnetoStatic2D
    HelmholtzAcoustic2D
    HelmholtzAcoustic3D
    BucklingBeam2D
    Buckling3D
    AcousticModalResponse3D
    Nonlinear3D
End Enum

Friend Enum FluidPropertiesType
    Isotropic = 1
    Orthotropic
    Newtonian
    HerschelBulkley
    ''' <summary>
    ''' Counting from Isotropic = 1, NoType is 5.
    ''' </summary>
    NoType
End Enum

Friend Enum FaceThingType
    ForcePerAreaGlobal = 1
    ForcePerAreaLocal
    ForcePerLengthGlobal
End Enum

Friend Enum GeometricPropertiesType
    Plate = 1
    CSection
    TSection
    LSection
    ISection
    RectangularBar
    RectangularTube
    CircularBar
    UniformCircularTube
    UniformGeneralSection
    ''' <summary>
    ''' NoType is fixed at 12 while UniformGeneralSection counts up to 10, so 11 belongs to no
    ''' member.
    ''' </summary>
    NoType = 12
End Enum

Public Enum Axis
    X = 1
    Y
    Z
End Enum

''' <summary>
''' Different values for what field value to display on the graphics screen
''' </summary>
Public Enum FieldValueType
    ''' <summary>
    ''' None is 0, the value a FieldValueType variable holds before assignment, and DisplacementMag
    ''' starts the implicit count at 1.
    ''' </summary>
    None = 0
    DisplacementMag = 1
    DisplacementX
    DisplacementY
    DisplacementZ
    RotationX
    RotationY
    RotationZ
    VelocityMag
    VelocityX
    VelocityY
    VelocityZ
    AccelerationMag
    AccelerationX
    AccelerationY
    AccelerationZ
    StressXX
    StressYY
    StressZZ
    StressXY
    StressYZ
    StressZX
    StressRR
    StressRZ
    StressNormal
    StressVonMises
    StressVonMisesUpper
    StressVonMisesBottom
    StressVonMisesMembrane
    StressVonMisesMax
    StressTresca
    StressPrincipal1
    StressPrincipal2
    StressPrincipal3
    StressPrincipal1US
    StressPrincipal2US
    StressPrincipal1BS
    StressPrincipal2BS
    StressPrincipal1Membrane
    StressPrincipal2Membrane
    MomentX
    MomentY
    MomentXY
    MomentMaxPrincipal
    MomentMinPrincipal
    ShearXZ
    ShearYZ
    Angle
    Temperature
    ForceTensile
    ForceShearLocalY
    ForceShearLocalZ
    Torsion
    BendingMomentLocalY
    BendingMomentLocalZ
    StressLongitudinalPoint1
    StressLongitudinalPoint2
    StressLongitudinalPoint3
    StressLongitudinalPoint4
    StressLongitudinalUserDefined
    AverageVelocity
    Velocity
    FlowRate
    Pressure
    VelocityPotential
    StreamFunction
    Vorticity
    ElectricVoltage
    ElectricCurrent
    dPdX
    dPdY
    dZdX
    dZdY
    MagneticFieldStrength
    dBdX
    dBdY
    HeatFluxMag
    HeatFluxX
    HeatFluxY
    HeatFluxZ
    CurrentDensityMag
    CurrentDensityX
    CurrentDensityY
    CurrentDensityZ
    ElectricFieldMag
    ElectricFieldX
    ElectricFieldY
    ElectricFieldZ
    ElectricFluxDensityMag
    ElectricFluxDensityX
    ElectricFluxDensityY
    ElectricFluxDensityZ
    MagneticFluxLines
    MagneticFluxDensityMag
    MagneticFluxDensityX
    MagneticFluxDensityY
    MagneticFieldIntensityMag
    MagneticFieldIntensityX
    MagneticFieldIntensityY
    PowerDensity
    EnergyDensity
    TwistAngle
    Custom1
    VorticityMag
    VorticityX
    VorticityY
    VorticityZ
    StressUU
    StressVV
    StressUV
    MomentU
    MomentV
    MomentUV
    ShearUW
    ShearVW

    ''' <summary>
    ''' Numbering carries on across the blank lines: ShearVW is 114, DynamicPressure 115, and
    ''' ReactionForceX to ReactionMomentZ run from 116 to 121.
    ''' </summary>
    DynamicPressure

    ReactionForceX
    ReactionForceY
    ReactionForceZ
    ReactionMomentX
    ReactionMomentY
    ReactionMomentZ

    ''' <summary>
    ''' The Lam block restarts at 201 and runs in groups of six per index from 1 to 40, so group n
    ''' starts at 201 + 6(n - 1): LamP1B2 is 207 and LamUVU40, the last member, is 440.
    ''' </summary>
    LamP1B1 = 201
    LamP2B1
    LamUVB1
    LamP1U1
    LamP2U1
    LamUVU1
    LamP1B2
    LamP2B2
    LamUVB2
    LamP1U2
    LamP2U2
    LamUVU2
    LamP1B3
    LamP2B3
    LamUVB3
    LamP1U3
    LamP2U3
    LamUVU3
    LamP1B4
    LamP2B4
    LamUVB4
    LamP1U4
    LamP2U4
    LamUVU4
    LamP1B5
    LamP2B5
    LamUVB5
    LamP1U5
    LamP2U5
    LamUVU5
    LamP1B6
    LamP2B6
    LamUVB6
    LamP1U6
    LamP2U6
    LamUVU6
    LamP1B7
    LamP2B7
    LamUVB7
    LamP1U7
    LamP2U7
    LamUVU7
    LamP1B8
    LamP2B8
    LamUVB8
    LamP1U8
    LamP2U8
    LamUVU8
    LamP1B9
    LamP2B9
    LamUVB9
    LamP1U9
    LamP2U9
    LamUVU9
    LamP1B10
    LamP2B10
    LamUVB10
    LamP1U10
    LamP2U10
    LamUVU10
    LamP1B11
    LamP2B11
    LamUVB11
    LamP1U11
    LamP2U11
    LamUVU11
    LamP1B12
    LamP2B12
    LamUVB12
    LamP1U12
    LamP2U12
    LamUVU12
    LamP1B13
    LamP2B13
    LamUVB13
    LamP1U13
    LamP2U13
    LamUVU13
    LamP1B14
    LamP2B14
    LamUVB14
    LamP1U14
    LamP2U14
    LamUVU14
    LamP1B15
    LamP2B15
    LamUVB15
    LamP1U15
    LamP2U15
    LamUVU15
    LamP1B16
    LamP2B16
    LamUVB16
    LamP1U16
    LamP2U16
    LamUVU16
    LamP1B17
    LamP2B17
    LamUVB17
    LamP1U17
    LamP2U17
    LamUVU17
    LamP1B18
    LamP2B18
    LamUVB18
    LamP1U18
    LamP2U18
    LamUVU18
    LamP1B19
    LamP2B19
    LamUVB19
    LamP1U19
    LamP2U19
    LamUVU19
    LamP1B20
    LamP2B20
    LamUVB20
    LamP1U20
    LamP2U20
    LamUVU20
    LamP1B21
    LamP2B21
    LamUVB21
    LamP1U21
    LamP2U21
    LamUVU21
    LamP1B22
    LamP2B22
    LamUVB22
    LamP1U22
    LamP2U22
    LamUVU22
    LamP1B23
    LamP2B23
    LamUVB23
    LamP1U23
    LamP2U23
    LamUVU23
    LamP1B24
    LamP2B24
    LamUVB24
    LamP1U24
    LamP2U24
    LamUVU24
    LamP1B25
    LamP2B25
    LamUVB25
    LamP1U25
    LamP2U25
    LamUVU25
    LamP1B26
    LamP2B26
    LamUVB26
    LamP1U26
    LamP2U26
    LamUVU26
    LamP1B27
    LamP2B27
    LamUVB27
    LamP1U27
    LamP2U27
    LamUVU27
    LamP1B28
    LamP2B28
    LamUVB28
    LamP1U28
    LamP2U28
    LamUVU28
    LamP1B29
    LamP2B29
    LamUVB29
    LamP1U29
    LamP2U29
    LamUVU29
    LamP1B30
    LamP2B30
    LamUVB30
    LamP1U30
    LamP2U30
    LamUVU30
    LamP1B31
    LamP2B31
    LamUVB31
    LamP1U31
    LamP2U31
    LamUVU31
    LamP1B32
    LamP2B32
    LamUVB32
    LamP1U32
    LamP2U32
    LamUVU32
    LamP1B33
    LamP2B33
    LamUVB33
    LamP1U33
    LamP2U33
    LamUVU33
    LamP1B34
    LamP2B34
    LamUVB34
    LamP1U34
    LamP2U34
    LamUVU34
    LamP1B35
    LamP2B35
    LamUVB35
    LamP1U35
    LamP2U35
    LamUVU35
    LamP1B36
    LamP2B36
    LamUVB36
    LamP1U36
    LamP2U36
    LamUVU36
    LamP1B37
    LamP2B37
    LamUVB37
    LamP1U37
    LamP2U37
    LamUVU37
    LamP1B38
    LamP2B38
    LamUVB38
    LamP1U38
    LamP2U38
    LamUVU38
    LamP1B39
    LamP2B39
    LamUVB39
    LamP1U39
    LamP2U39
    LamUVU39
    LamP1B40
    LamP2B40
    LamUVB40
    LamP1U40
    LamP2U40
    LamUVU40
End Enum

''' <summary>
''' Slots of a summary FieldValueCollection: the maximum and the minimum of each field value.
''' </summary>
Public Enum FieldValueDataType
    ''' <summary>
    ''' NodeMin is 2, and 0 belongs to no slot.
    ''' </summary>
    NodeMax = 1
    NodeMin = 2
End Enum
