' Maps each material property to the kind of quantity its unit measures, and keeps unit settings
' consistent across the stored properties, the temperature-dependent tables, the ply data and the
' hardening curve. It also builds three matrices from the stored values and caches each one: the
' 6×6 stiffness tensor, the 3×6 piezoelectric e-matrix and the 3×3 permittivity matrix. The
' permittivity matrix reads the e-matrix and stiffness tensor when stress correction is on, and
' the e-matrix reads the stiffness tensor when it is entered in d-form, so one call can fill all
' three caches. Each cache is built only while its field is Nothing, so the Prop values read at
' first use are returned on later calls until that field is cleared.
Option Strict On
Option Explicit On
Imports System.Math, System.Double, Bridador.CommonUtilities, Bridador.CommonCode, Bridador.TextDataSupport

Partial Class MaterialProperties

#Region " Members "

  'Declare Members

#Region " Constants "

#End Region

#Region " Fields "


#End Region

  'This property indicates what quantity is represented by each material property. It allows unit classes to be created and updated based on the default unit system.
  Public Shared Function PropQuantity(ByVal PropertyID As MaterialProp) As QuantityType
    ' This is a pure lookup with no state. Every enum member the program can pass must have its
    ' own arm, because anything unlisted falls to the exception at the end. The boundary members
    ' such as FirstGeometric, FirstMechanical and FirstEM get real quantities, because code below
    ' reads some of them as values: FirstMechanical is the isotropic modulus and FirstEM the
    ' isotropic permittivity. Select Case takes the first arm that matches, so if two members
    ' shared a value, the earlier arm would decide.
    Select Case PropertyID
      'First, we have the geometric properties.
      Case MaterialProp.FirstGeometric
        ' Members such as RoundOD, Perimeter and the section offsets share QuantityType.First.
        ' Iyy, Izz and TorsionConstant below use LengthToTheFour, and Area uses Area.
        PropQuantity = QuantityType.First
      Case MaterialProp.Ca
        PropQuantity = QuantityType.First
      Case MaterialProp.Cb
        PropQuantity = QuantityType.First
      Case MaterialProp.Cc
        PropQuantity = QuantityType.First
      Case MaterialProp.Cd
        PropQuantity = QuantityType.First
      Case MaterialProp.Ta
        PropQuantity = QuantityType.First
      Case MaterialProp.Tb
        PropQuantity = QuantityType.First
      Case MaterialProp.Tc
        PropQuantity = QuantityType.First
      Case MaterialProp.Td
        PropQuantity = QuantityType.First
      Case MaterialProp.La
        PropQuantity = QuantityType.First
      Case MaterialProp.Lb
        PropQuantity = QuantityType.First
      Case MaterialProp.Lc
        PropQuantity = QuantityType.First
      Case MaterialProp.Ia
        PropQuantity = QuantityType.First
      Case MaterialProp.Ib
        PropQuantity = QuantityType.First
      Case MaterialProp.Ic
        PropQuantity = QuantityType.First
      Case MaterialProp.Id
        PropQuantity = QuantityType.First
      Case MaterialProp.Recta
        PropQuantity = QuantityType.First
      Case MaterialProp.Rectb
        PropQuantity = QuantityType.First
      Case MaterialProp.RectThickness
        PropQuantity = QuantityType.First
      Case MaterialProp.RoundOD
        PropQuantity = QuantityType.First
      Case MaterialProp.RoundID
        PropQuantity = QuantityType.First
      Case MaterialProp.Iyy
        PropQuantity = QuantityType.LengthToTheFour
      Case MaterialProp.Izz
        PropQuantity = QuantityType.LengthToTheFour
      Case MaterialProp.TorsionConstant
        PropQuantity = QuantityType.LengthToTheFour
      Case MaterialProp.Perimeter
        PropQuantity = QuantityType.First
      Case MaterialProp.Area
        PropQuantity = QuantityType.Area
      Case MaterialProp.StressRecoveryY
        PropQuantity = QuantityType.First
      Case MaterialProp.StressRecoveryZ
        PropQuantity = QuantityType.First
      Case MaterialProp.PlaneStrain
        ' PlaneStrain and the shear factors are pure numbers, so a unit-system change leaves their
        ' values alone.
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.ShearFlexibility
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.ShearFactorV
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.ShearFactorW
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.ShearCenterV
        PropQuantity = QuantityType.First
      Case MaterialProp.LastGeometric
        PropQuantity = QuantityType.First

        'Next, the mechanical properties:
      Case MaterialProp.FirstMechanical
        ' ElasticityTensorSolid reads FirstMechanical as the isotropic modulus, so it carries
        ' Pressure like the directional moduli that follow.
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.YoungsModulusU
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.YoungsModulusV
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.YoungsModulusW
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.PoissonRatio
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.PoissonRatioUV
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.PoissonRatioVW
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.PoissonRatioWU
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.ShearModulusUV
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.ShearModulusVW
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.ShearModulusWU
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.ThermalExpansionCoeff
        ' The isotropic coefficient and the three directional ones share the same quantity, so
        ' switching between isotropic and directional input needs no unit change.
        PropQuantity = QuantityType.StrainPerTemperatureChange
      Case MaterialProp.ThermalExpansionCoeffU
        PropQuantity = QuantityType.StrainPerTemperatureChange
      Case MaterialProp.ThermalExpansionCoeffV
        PropQuantity = QuantityType.StrainPerTemperatureChange
      Case MaterialProp.ThermalExpansionCoeffW
        PropQuantity = QuantityType.StrainPerTemperatureChange

      ' The 21 stiffness coefficients form the upper triangle of the 6×6 matrix that
      ' ElasticityTensorSolid builds, so each one has the quantity of a modulus.
      Case MaterialProp.C11
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C12
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C13
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C14
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C15
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C16
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C22
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C23
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C24
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C25
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C26
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C33
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C34
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C35
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C36
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C44
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C45
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C46
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C55
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C56
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.C66
        PropQuantity = QuantityType.Pressure

      ' The compliance coefficients are the matrix inverse of the stiffness, so their quantity is
      ' the reciprocal of pressure. HyperElasticD1 below uses the same quantity.
      Case MaterialProp.S11
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S12
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S13
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S14
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S15
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S16
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S22
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S23
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S24
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S25
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S26
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S33
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S34
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S35
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S36
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S44
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S45
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S46
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S55
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S56
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.S66
        PropQuantity = QuantityType.AreaPerUnitForce

      Case MaterialProp.SpeedOfSound
        PropQuantity = QuantityType.Velocity
      Case MaterialProp.SpringConstant
        PropQuantity = QuantityType.ForcePerUnitLength
      Case MaterialProp.DampingCoefficient
        PropQuantity = QuantityType.ForcePerUnitVelocity
      Case MaterialProp.HyperElasticD1
        PropQuantity = QuantityType.AreaPerUnitForce
      Case MaterialProp.HyperElasticC10
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.HyperElasticC01
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.InitialClearance
        PropQuantity = QuantityType.First
      Case MaterialProp.GapStiffness
        PropQuantity = QuantityType.ForcePerUnitLength
      Case MaterialProp.GapForce
        PropQuantity = QuantityType.Force
      Case MaterialProp.KU
        PropQuantity = QuantityType.ForcePerUnitLength
      Case MaterialProp.KV
        PropQuantity = QuantityType.ForcePerUnitLength
      Case MaterialProp.KW
        PropQuantity = QuantityType.ForcePerUnitLength
      Case MaterialProp.KRU
        PropQuantity = QuantityType.MomentPerUnitAngle
      Case MaterialProp.KRV
        PropQuantity = QuantityType.MomentPerUnitAngle
      Case MaterialProp.KRW
        PropQuantity = QuantityType.MomentPerUnitAngle
      Case MaterialProp.LastMechanical
        PropQuantity = QuantityType.Dimensionless

        'Then the Density and Inertia:
      Case MaterialProp.FirstDensity
        ' The density group's boundary members differ from each other: FirstDensity is a Density
        ' and LastDensity a RotationalInertia, with Mass between them.
        PropQuantity = QuantityType.Density
      Case MaterialProp.Mass
        PropQuantity = QuantityType.Mass
      Case MaterialProp.LastDensity
        PropQuantity = QuantityType.RotationalInertia

        'Next, the thermal properties:
      Case MaterialProp.SpecificHeat
        ' SpecificHeat is listed ahead of FirstThermal. The order of the arms does not change the
        ' result unless two members share a value.
        PropQuantity = QuantityType.SpecificHeat
      Case MaterialProp.FirstThermal
        PropQuantity = QuantityType.ThermalConductivity
      Case MaterialProp.ThermalConductivityU
        PropQuantity = QuantityType.ThermalConductivity
      Case MaterialProp.ThermalConductivityV
        PropQuantity = QuantityType.ThermalConductivity
      Case MaterialProp.LastThermal
        PropQuantity = QuantityType.ThermalConductivity
      Case MaterialProp.Resistance
        PropQuantity = QuantityType.Resistance

        'The electromagnetic properties
      Case MaterialProp.FirstEM
        ' The permittivities are stored as pure numbers. PermittivityMatrix3D multiplies them by
        ' PermittivityOfFreeSpaceSI to get absolute values.
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.Permittivity11_U
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.Permittivity22_V
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.Permittivity33_W
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.Permittivity23
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.Permittivity13
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.Permittivity12
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.PermittivityConstantStress
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.Conductivity
        PropQuantity = QuantityType.Conductivity
      Case MaterialProp.ConductivityU
        PropQuantity = QuantityType.Conductivity
      Case MaterialProp.ConductivityV
        PropQuantity = QuantityType.Conductivity
      Case MaterialProp.LastEM
        PropQuantity = QuantityType.Conductivity

      ' The strengths are stresses, so they scale with the pressure unit. The closing LastFailure
      ' member is dimensionless.
      Case MaterialProp.FirstFailure
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.TensileStrength1
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.CompressiveStrength1
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.TensileStrength2
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.CompressiveStrength2
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.ShearStrength12
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.LastFailure
        PropQuantity = QuantityType.Dimensionless

        'The piezoelectric E-matrix
      Case MaterialProp.FirstPiezoelectric
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix122
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix133
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix112
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix113
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix123
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix211
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix222
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix233
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix212
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix213
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix223
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix311
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix322
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix333
        PropQuantity = QuantityType.ElectricFluxDensity
      ' LastPiezoE is not the last arm of its group. PiezoelectricEMatrixSolid puts it in row 3 at
      ' the contracted index of the (1,2) pair, beside EMatrix313 and EMatrix323.
      Case MaterialProp.LastPiezoE
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix313
        PropQuantity = QuantityType.ElectricFluxDensity
      Case MaterialProp.EMatrix323
        PropQuantity = QuantityType.ElectricFluxDensity

        'The piezoelectric D-matrix
      Case MaterialProp.FirstPiezoD
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix122
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix133
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix112
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix113
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix123
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix211
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix222
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix233
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix212
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix213
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix223
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix311
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix322
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix333
        PropQuantity = QuantityType.PiezoelectricD
      ' LastPiezoelectric plays the same role for the d-matrix: it fills row 3 at the contracted
      ' (1,2) column in PiezoelectricEMatrixSolid.
      Case MaterialProp.LastPiezoelectric
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix313
        PropQuantity = QuantityType.PiezoelectricD
      Case MaterialProp.DMatrix323
        PropQuantity = QuantityType.PiezoelectricD

      Case MaterialProp.FirstPlastic
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.TangentModulus
        PropQuantity = QuantityType.Pressure
      Case MaterialProp.RambergOsgoodExponent
        PropQuantity = QuantityType.Dimensionless
      Case MaterialProp.LastPlastic
        PropQuantity = QuantityType.Dimensionless

      ' A value with no arm above raises a generic exception instead of returning a default
      ' quantity, so a new MaterialProp member needs an arm here.
      Case Else 'Something is broken if we get here
        Throw New Exception("E112313")
    End Select
  End Function

#End Region

#Region " Methods "

  'This method renames the material.
  Public Sub Rename(ByVal newName As String, ByVal materials As MaterialCollection)
    ' The manager-changed flag is raised before the name is assigned.
    ViewChanges.Manager = True
    ' FixName gets both the requested name and this material, and whatever it returns becomes the
    ' stored name, so the final name can differ from newName.
    _Name = materials.FixName(newName, Me)
  End Sub

  'This method allows the user to edit the material using the user interface
  Public Function EditUI(Optional assumePlyMaterial As Boolean = False) As Boolean
    ' The form gets this material itself, plus the flag that says whether to treat it as a ply
    ' material.
    Dim dialog As New frmMaterial(Me, assumePlyMaterial)
    ' The method returns True only when the dialog result is OK. Any other result, such as a
    ' cancel, gives False.
    Return CommonCode.UIState.ShowForm(dialog, True, Nothing) = System.Windows.Forms.DialogResult.OK
  End Function

  'Cycle through the properties and change the units of each
  Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    ' The graphics-changed flag is raised only when values are kept as raw numbers. Under a new
    ' unit, those numbers then stand for different amounts. When values are converted, the flag is
    ' left as it was.
    If convertValues = False Then
      ViewChanges.Graphics = True
    End If

    ' The stored default is the result of DeepCopy, not the caller's newSystem object.
    DefaultUnitSystem = newSystem.DeepCopy
    ' Slot 0 of Properties is never visited, and empty slots are skipped. If the upper bound is 5,
    ' for example, indices 1 to 5 are changed.
    For i As Integer = 1 To Properties.GetUpperBound(0)
      If Not (Properties(i) Is Nothing) Then
        Properties(i).ChangeUnits(newSystem, convertValues)
      End If
    Next i

    TemperatureDependentSpecificHeat.ChangeUnits(newSystem, convertValues)
    TemperatureDependentThermalConductivity.ChangeUnits(newSystem, convertValues)
    TemperatureDependentConductivity.ChangeUnits(newSystem, convertValues)

    ' Changing units of composite plates
    Dim oldLengthUnit, oldAngleUnit As UnitClass

    ' The old unit must be copied before ChangeUnit runs, because the conversion below needs both
    ' the old and the new unit. If the copy came after, every thickness would be converted from
    ' the new unit to itself.
    oldLengthUnit = CompositeLengthUnit.DeepCopy
    CompositeLengthUnit.ChangeUnit(newSystem)
    If convertValues = True Then 'If we should alter the values so that they remain unchanged in the view
      ' The ply data is read from index 1 to NumberOfPlies, so with no plies the loop does
      ' nothing. A thickness of 2 in millimetres, for example, becomes 0.002 if the new length
      ' unit is metres.
      For i As Integer = 1 To NumberOfPlies
        PlyData(i).UserThickness = oldLengthUnit.ConvertToOther(PlyData(i).UserThickness, CompositeLengthUnit)
      Next
    End If

    ' The angle unit follows the same copy-then-change order, so ply angles keep their meaning.
    ' For example, 90 in degrees becomes about 1.5708 if the new angle unit is radians.
    oldAngleUnit = CompositeAngleUnit.DeepCopy
    CompositeAngleUnit.ChangeUnit(newSystem)
    If convertValues = True Then 'If we should alter the values so that they remain unchanged in the view
      For i As Integer = 1 To NumberOfPlies
        PlyData(i).UserAngle = oldAngleUnit.ConvertToOther(PlyData(i).UserAngle, CompositeAngleUnit)
      Next
    End If

    ' The hardening curve gets the same convertValues choice, so its points are handled the same
    ' way as the scalar properties.
    _PlasticHardeningCurve.ChangeUnits(newSystem, convertValues)
  End Sub

  'Updates the unit system based on the default unit system
  Public Sub UpdateUnitSystem(ByVal system As UnitSystem)

    'Loop through each Property value and update it.
    For i As Integer = 1 To Properties.GetUpperBound(0)
      ' As in ChangeUnits, index 0 is skipped and Nothing slots are ignored.
      If Not (Properties(i) Is Nothing) Then
        Properties(i).UpdateUnitSystem(system)
      End If
    Next i

    'Then update the temperature-dependent properties.
    TemperatureDependentThermalConductivity.UpdateUnitSystem(system)
    TemperatureDependentSpecificHeat.UpdateUnitSystem(system)
    TemperatureDependentConductivity.UpdateUnitSystem(system)

    'Update the composite and laminate units
    If NumberOfPlies > 0 Then
      ' The composite units are updated only when plies exist. ChangeUnits, by contrast, changes
      ' them regardless of the ply count.
      CompositeLengthUnit.UpdateUnitSystem(system)
      CompositeAngleUnit.UpdateUnitSystem(system)
    End If

    ' The three laminate units are updated only when NumberOfLayers is positive. ChangeUnits does
    ' not touch them.
    If NumberOfLayers > 0 Then
      LaminateLengthUnit.UpdateUnitSystem(system)
      LaminateAngleUnit.UpdateUnitSystem(system)
      LaminatePressureUnit.UpdateUnitSystem(system)
    End If

    _PlasticHardeningCurve.UpdateUnitSystem(system)
  End Sub

  ''' <summary>
  ''' This exposes the same curve object that ChangeUnits and UpdateUnitSystem operate on.
  ''' </summary>
  Public ReadOnly Property PlasticHardeningCurve() As StressStrainCurve
    Get
      Return _PlasticHardeningCurve
    End Get
  End Property

  ''' <summary>
  ''' The result is cached in PermittivityMatrix, so later edits to the permittivity properties show
  ''' only after that field is reset to Nothing.
  ''' </summary>
  Public Function PermittivityMatrix3D() As LittleMatrix
    If PermittivityMatrix Is Nothing Then
      PermittivityMatrix = New LittleMatrix(3, 3)
      ' The isotropic case puts one value on all three diagonal entries, and the orthotropic case
      ' uses three separate diagonal values. The full-matrix case sets the upper triangle and
      ' mirrors it down. Any other EMType sets no entries before the scaling.
      Select Case EMType
        Case MaterialTypeType.IsotropicEM
          PermittivityMatrix(1, 1) = Prop(MaterialProp.FirstEM)
          PermittivityMatrix(2, 2) = Prop(MaterialProp.FirstEM)
          PermittivityMatrix(3, 3) = Prop(MaterialProp.FirstEM)

        Case MaterialTypeType.OrthotropicEM
          PermittivityMatrix(1, 1) = Prop(MaterialProp.Permittivity11_U)
          PermittivityMatrix(2, 2) = Prop(MaterialProp.Permittivity22_V)
          PermittivityMatrix(3, 3) = Prop(MaterialProp.Permittivity33_W)

        Case MaterialTypeType.PermittivityMatrix
          PermittivityMatrix(1, 1) = Prop(MaterialProp.Permittivity11_U)
          PermittivityMatrix(1, 2) = Prop(MaterialProp.Permittivity12)
          PermittivityMatrix(1, 3) = Prop(MaterialProp.Permittivity13)
          PermittivityMatrix(2, 2) = Prop(MaterialProp.Permittivity22_V)
          PermittivityMatrix(2, 3) = Prop(MaterialProp.Permittivity23)
          PermittivityMatrix(3, 3) = Prop(MaterialProp.Permittivity33_W)
          PermittivityMatrix.EnforceSymmetryFromUpperTriangle()

      End Select
      ' The entered values are relative permittivities. For example, a stored 2 on the diagonal
      ' becomes 2 times the free-space constant.
      PermittivityMatrix = PermittivityMatrix.Times(PermittivityOfFreeSpaceSI)

      'Correct the permittivity to account for stress:
      If Prop(MaterialProp.PermittivityConstantStress) <> 0 Then
        Dim ElasticityTensor As LittleMatrix = ElasticityTensorSolid.Matrix
        ' The stiffness tensor is inverted to get the compliance. This builds the stiffness cache
        ' if it is empty, and it may throw for an uninvertible compliance input.
        Dim ComplianceTensor As LittleMatrix = ElasticityTensor.Inverse(True, False)
        If ComplianceTensor Is Nothing Then
          ' The cache is cleared before throwing, so a later call starts over instead of returning
          ' the scaled but uncorrected matrix.
          PermittivityMatrix = Nothing
          Throw New SolverException("Material stiffness matrix cannot be inverted.")
        End If

        'Correct for Stress
        Dim eMatrix As LittleMatrix = PiezoelectricEMatrixSolid.Times(ComplianceTensor)
        ' The e-matrix times the transpose of that product is 3×3, the same size as the
        ' permittivity matrix. Its negative is added in place, which lowers the permittivity by
        ' the piezoelectric coupling term.
        PermittivityMatrix.Add(PiezoelectricEMatrixSolid.Times(eMatrix.Transpose).Times(-1), 0)
      End If
    End If
    Return PermittivityMatrix
  End Function

  Public Function PiezoelectricEMatrixSolid() As LittleMatrix
    ' The result is cached in the eMatrix field. Rows are the three field directions and columns
    ' the six contracted strain indices. Normal components use columns 1 to 3, and the shear pairs
    ' use whatever column ContractTensorIndices returns.
    If eMatrix Is Nothing Then
      eMatrix = New LittleMatrix(3, 6)
      Select Case PiezoElectricType
        Case MaterialTypeType.EMatrix 'If the E-matrix is present (this is the default)...
          ' FirstPiezoelectric is read as the (1,1) coefficient, so that enum member holds real
          ' data and not just a marker.
          eMatrix(1, 1) = Prop(MaterialProp.FirstPiezoelectric)
          eMatrix(1, 2) = Prop(MaterialProp.EMatrix122)
          eMatrix(1, 3) = Prop(MaterialProp.EMatrix133)
          eMatrix(1, ContractTensorIndices(1, 2)) = Prop(MaterialProp.EMatrix112)
          eMatrix(1, ContractTensorIndices(2, 3)) = Prop(MaterialProp.EMatrix123)
          eMatrix(1, ContractTensorIndices(1, 3)) = Prop(MaterialProp.EMatrix113)
          eMatrix(2, 1) = Prop(MaterialProp.EMatrix211)
          eMatrix(2, 2) = Prop(MaterialProp.EMatrix222)
          eMatrix(2, 3) = Prop(MaterialProp.EMatrix233)
          eMatrix(2, ContractTensorIndices(1, 2)) = Prop(MaterialProp.EMatrix212)
          eMatrix(2, ContractTensorIndices(2, 3)) = Prop(MaterialProp.EMatrix223)
          eMatrix(2, ContractTensorIndices(1, 3)) = Prop(MaterialProp.EMatrix213)
          eMatrix(3, 1) = Prop(MaterialProp.EMatrix311)
          eMatrix(3, 2) = Prop(MaterialProp.EMatrix322)
          eMatrix(3, 3) = Prop(MaterialProp.EMatrix333)
          eMatrix(3, ContractTensorIndices(1, 2)) = Prop(MaterialProp.LastPiezoE)
          eMatrix(3, ContractTensorIndices(2, 3)) = Prop(MaterialProp.EMatrix323)
          eMatrix(3, ContractTensorIndices(1, 3)) = Prop(MaterialProp.EMatrix313)
        Case MaterialTypeType.DMatrix 'If, instead, the D-matrix is present...
          ' The d-form coefficients are loaded into the same 3×6 layout as the e-form, so the
          ' matrix product below lines up column by column.
          Dim dMatrix As LittleMatrix = New LittleMatrix(3, 6)
          dMatrix(1, 1) = Prop(MaterialProp.FirstPiezoD)
          dMatrix(1, 2) = Prop(MaterialProp.DMatrix122)
          dMatrix(1, 3) = Prop(MaterialProp.DMatrix133)
          dMatrix(1, ContractTensorIndices(1, 2)) = Prop(MaterialProp.DMatrix112)
          dMatrix(1, ContractTensorIndices(2, 3)) = Prop(MaterialProp.DMatrix123)
          dMatrix(1, ContractTensorIndices(1, 3)) = Prop(MaterialProp.DMatrix113)
          dMatrix(2, 1) = Prop(MaterialProp.DMatrix211)
          dMatrix(2, 2) = Prop(MaterialProp.DMatrix222)
          dMatrix(2, 3) = Prop(MaterialProp.DMatrix233)
          dMatrix(2, ContractTensorIndices(1, 2)) = Prop(MaterialProp.DMatrix212)
          dMatrix(2, ContractTensorIndices(2, 3)) = Prop(MaterialProp.DMatrix223)
          dMatrix(2, ContractTensorIndices(1, 3)) = Prop(MaterialProp.DMatrix213)
          dMatrix(3, 1) = Prop(MaterialProp.DMatrix311)
          dMatrix(3, 2) = Prop(MaterialProp.DMatrix322)
          dMatrix(3, 3) = Prop(MaterialProp.DMatrix333)
          dMatrix(3, ContractTensorIndices(1, 2)) = Prop(MaterialProp.LastPiezoelectric)
          dMatrix(3, ContractTensorIndices(2, 3)) = Prop(MaterialProp.DMatrix323)
          dMatrix(3, ContractTensorIndices(1, 3)) = Prop(MaterialProp.DMatrix313)
          ' The e-matrix is the d-matrix times the 6×6 stiffness matrix, giving a 3×6 result. This
          ' calls ElasticityTensorSolid, which may build its own cache or throw.
          eMatrix = dMatrix.Times(ElasticityTensorSolid.Matrix)
      End Select
    End If
    Return eMatrix
  End Function

  'Return the symmetric Material Stiffness Tensor in reduced tensor notation, which can be used by all solids
  Public Function ElasticityTensorSolid() As Tensor4thOrder

    ' The tensor is cached in MaterialStiffness, so the same tensor is returned later even if
    ' MechanicalType or the stored values change, until the field is cleared.
    If MaterialStiffness Is Nothing Then
      Dim TensorMatrix As LittleMatrix = New LittleMatrix(6, 6)
      Dim PoissonRatio As Double
      Dim ElasticModulus As Double
      Select Case MechanicalType 'Assign the values to the tensor and values needed
        Case MaterialTypeType.Isotropic
          PoissonRatio = Prop(MaterialProp.PoissonRatio)
          ' This local holds E/((1+ν)(1−2ν)), not E itself. For E = 200 and ν = 0.25, the factor
          ' is 200/(1.25 × 0.5) = 320. With ν = 0.5 the denominator is zero, and the double
          ' arithmetic gives non-finite entries.
          ElasticModulus = Prop(MaterialProp.FirstMechanical) / ((1 + PoissonRatio) * (1 - 2 * PoissonRatio))
          ' With the same numbers, each normal diagonal entry is 320 × 0.75 = 240 and each
          ' off-diagonal normal entry is 320 × 0.25 = 80.
          TensorMatrix(1, 1) = ElasticModulus * (1 - PoissonRatio)
          TensorMatrix(1, 2) = ElasticModulus * PoissonRatio
          TensorMatrix(1, 3) = ElasticModulus * PoissonRatio
          TensorMatrix(2, 1) = ElasticModulus * PoissonRatio
          TensorMatrix(2, 2) = ElasticModulus * (1 - PoissonRatio)
          TensorMatrix(2, 3) = ElasticModulus * PoissonRatio
          TensorMatrix(3, 1) = ElasticModulus * PoissonRatio
          TensorMatrix(3, 2) = ElasticModulus * PoissonRatio
          TensorMatrix(3, 3) = ElasticModulus * (1 - PoissonRatio)
          ' The shear diagonal is 320 × 0.5 / 2 = 80, which equals E/(2(1+ν)) = 200/2.5, the shear
          ' modulus.
          TensorMatrix(4, 4) = ElasticModulus * ((1 - 2 * PoissonRatio) / 2)
          TensorMatrix(5, 5) = ElasticModulus * ((1 - 2 * PoissonRatio) / 2)
          TensorMatrix(6, 6) = ElasticModulus * ((1 - 2 * PoissonRatio) / 2)
          MaterialStiffness = New Tensor4thOrder(TensorMatrix)

        Case MaterialTypeType.Orthotropic
          Dim E1 As Double = Prop(MaterialProp.YoungsModulusU)
          Dim E2 As Double = Prop(MaterialProp.YoungsModulusV)
          Dim E3 As Double = Prop(MaterialProp.YoungsModulusW)
          Dim nu12 As Double = Prop(MaterialProp.PoissonRatioUV)
          Dim nu23 As Double = Prop(MaterialProp.PoissonRatioVW)
          Dim nu31 As Double = Prop(MaterialProp.PoissonRatioWU)

          ' The minor Poisson ratios come from the symmetry rule νji/Ej = νij/Ei. For example, ν12
          ' = 0.3 with E1 = 200 and E2 = 100 gives ν21 = 0.15.
          Dim nu21 As Double = nu12 * E2 / E1
          Dim nu32 As Double = nu23 * E3 / E2
          Dim nu13 As Double = nu31 * E1 / E3

          ' This is the determinant of the 3×3 normal-compliance block. The last term,
          ' 2·ν12·ν23·ν31, equals 2·ν21·ν32·ν13 through the symmetry rule. A zero modulus or a
          ' zero determinant makes the entries below non-finite.
          Dim DETERMINANT As Double = (1 - nu12 * nu21 - nu23 * nu32 - nu31 * nu13 - 2 * nu12 * nu23 * nu31) / _
              (E1 * E2 * E3)

          ' Each normal entry is a cofactor of that compliance block divided by the determinant.
          ' With all moduli equal to E and all ratios equal to ν, C11 reduces to
          ' E(1−ν)/((1+ν)(1−2ν)), matching the isotropic case.
          TensorMatrix(1, 1) = (1 - nu23 * nu32) / (E2 * E3 * DETERMINANT)
          TensorMatrix(1, 2) = (nu21 + nu31 * nu23) / (E2 * E3 * DETERMINANT)
          TensorMatrix(1, 3) = (nu31 + nu21 * nu32) / (E2 * E3 * DETERMINANT)
          TensorMatrix(2, 1) = TensorMatrix(1, 2)
          TensorMatrix(2, 2) = (1 - nu31 * nu13) / (E3 * E1 * DETERMINANT)
          TensorMatrix(2, 3) = (nu32 + nu31 * nu12) / (E3 * E1 * DETERMINANT)
          TensorMatrix(3, 1) = TensorMatrix(1, 3)
          TensorMatrix(3, 2) = TensorMatrix(2, 3)
          TensorMatrix(3, 3) = (1 - nu12 * nu21) / (E1 * E2 * DETERMINANT)
          ' The shear moduli go directly onto the diagonal at the contracted index of their axis
          ' pair. Shear entries stay uncoupled from the normal ones.
          TensorMatrix(ContractTensorIndices(1, 2), ContractTensorIndices(1, 2)) =
              Prop(MaterialProp.ShearModulusUV)
          TensorMatrix(ContractTensorIndices(2, 3), ContractTensorIndices(2, 3)) =
              Prop(MaterialProp.ShearModulusVW)
          TensorMatrix(ContractTensorIndices(3, 1), ContractTensorIndices(3, 1)) =
              Prop(MaterialProp.ShearModulusWU)
          MaterialStiffness = New Tensor4thOrder(TensorMatrix)

        Case MaterialTypeType.StiffnessMatrix
          TensorMatrix(1, 1) = Prop(MaterialProp.C11)
          TensorMatrix(1, 2) = Prop(MaterialProp.C12)
          TensorMatrix(1, 3) = Prop(MaterialProp.C13)
          ' The entered coefficients are not placed at their own numeric positions. Coefficient
          ' column 6 goes to matrix column 4, 4 goes to 5, and 5 goes to 6. For example, C16 lands
          ' at (1,4), C66 at (4,4) and C44 at (5,5).
          TensorMatrix(1, 4) = Prop(MaterialProp.C16)
          TensorMatrix(1, 5) = Prop(MaterialProp.C14)
          TensorMatrix(1, 6) = Prop(MaterialProp.C15)
          TensorMatrix(2, 2) = Prop(MaterialProp.C22)
          TensorMatrix(2, 3) = Prop(MaterialProp.C23)
          TensorMatrix(2, 4) = Prop(MaterialProp.C26)
          TensorMatrix(2, 5) = Prop(MaterialProp.C24)
          TensorMatrix(2, 6) = Prop(MaterialProp.C25)
          TensorMatrix(3, 3) = Prop(MaterialProp.C33)
          TensorMatrix(3, 4) = Prop(MaterialProp.C36)
          TensorMatrix(3, 5) = Prop(MaterialProp.C34)
          TensorMatrix(3, 6) = Prop(MaterialProp.C35)
          TensorMatrix(4, 4) = Prop(MaterialProp.C66)
          TensorMatrix(4, 5) = Prop(MaterialProp.C46)
          TensorMatrix(4, 6) = Prop(MaterialProp.C56)
          TensorMatrix(5, 5) = Prop(MaterialProp.C44)
          TensorMatrix(5, 6) = Prop(MaterialProp.C45)
          TensorMatrix(6, 6) = Prop(MaterialProp.C55)
          ' Only the upper triangle was filled, so mirroring it makes the matrix symmetric.
          TensorMatrix.EnforceSymmetryFromUpperTriangle()
          MaterialStiffness = New Tensor4thOrder(TensorMatrix)

        Case MaterialTypeType.ComplianceMatrix
          Dim comp As Tensor4thOrder = New Tensor4thOrder(ComplianceMatrix())
          ' When the inversion fails, MaterialStiffness stays Nothing before the throw, so the
          ' next call tries again.
          MaterialStiffness = comp.Inverse()
          If MaterialStiffness Is Nothing Then Throw New SolverException("Compliance matrix cannot be inverted.")

        Case Else 'Nothing specified
          ' An unrecognised MechanicalType is cached like any other result, and e-matrix and
          ' permittivity calculations then receive this tensor.
          MaterialStiffness = New Tensor4thOrder(TensorMatrix) 'No values, return zeros
      End Select
    End If
    Return MaterialStiffness
  End Function

#End Region

#Region " Properties "

#End Region

End Class
