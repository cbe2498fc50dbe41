' Copies the state of the material editor form into a MaterialProperties object and computes
' preview values from it. StoreFormData clears the target and then walks independent groups of
' radio buttons: geometry, mechanical, density, plastic, thermal, EM, failure, piezoelectric, and
' the Ccx and Radioss custom text. For each group it sets exactly one type and copies the values
' of the controls that belong to it. StoreProp is the shared path that reads a value from the
' EditingControls map, but only when the target accepts that property. Closing the form stores
' into the form's own Material. UpdateTheta and UpdateSectionProperties instead store into a
' throwaway object and pass it to BeamSection, so that derived section values can be shown without
' touching Material.
Imports SlimDX.Direct3D9
Imports System.Drawing.Drawing2D
Imports System.Xml.Serialization
Partial Class frmMaterial
	Inherits Form

	''' <summary>
	''' Rebuilds target from the current form state. Each group below is an If/ElseIf chain, so at
	''' most one branch per group runs, and a group with no checked button gets its "No...Type"
	''' value. Within a branch the type is assigned before the values are stored, so the
	''' PropertyValidForType check in StoreProp sees the newly chosen type. materials is used only
	''' to resolve composite ply names.
	''' </summary>
	Private Sub StoreFormData(target As MaterialProperties, materials As MaterialCollection)
		' Clearing first means values from a previously selected type cannot survive into the
		' result when the user switches to another type.
		target.Clear()
		' Only the eight shaped beam sections get unit suggestions for the computed output fields.
		' The uniform general section, plate and composite choices skip this step.
		If rdoC.Checked Or rdoT.Checked Or rdoL.Checked Or rdoI.Checked Or rdoRectBar.Checked Or rdoRectTube.Checked Or rdoCircularBar.Checked Or rdoCircularTube.Checked Then
			' Each call passes a one-element array, so the default unit system suggests a unit for
			' that single output control.
			CommonCode.DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {ControlIyyOutput.UnitChooser})
			CommonCode.DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {ControlIzzOutput.UnitChooser})
			CommonCode.DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {ControlTorsionConstantOutput.UnitChooser})
			CommonCode.DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {ControlAreaOutput.UnitChooser})
			CommonCode.DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {ControlShearCenterVOutput.UnitChooser})
			CommonCode.DefaultUnitSystem.SuggestUnits(New UnitChooserControl() {ControlShearCenterWOutput.UnitChooser})
		End If
		If rdoPlate.Checked Then
			target.GeometricType = MaterialTypeType.Plate
			' The plate's geometric value is written under the FirstGeometric key through the
			' normal StoreProp path.
			StoreProp(target, MaterialProp.FirstGeometric)
			' Checkbox states are stored as numeric flags, 1 when checked and 0 when not, because
			' Prop holds numbers.
			If chkPlainStrain.Checked Then
				target.Prop(MaterialProp.PlaneStrain) = 1
			Else
				target.Prop(MaterialProp.PlaneStrain) = 0
			End If
		ElseIf RdoComposite.Checked Then
			' For composites, SetCompositeType receives the collection rather than a GeometricType
			' being assigned here. The ply count then comes from the grid helper, not from
			' counting rows in this loop.
			target.SetCompositeType(materials)
			target.NumberOfPlies = DgvCompositeNumRows()
			' Ply indices passed to PlyMaterial, UserPlyThickness and UserPlyAngle are 1-based.
			Dim RowNumber As Integer = 1
			For Each CurrentRow As DataGridViewRow In DgvComposite.Rows
				' The grid's trailing new-entry row holds no ply data and must not consume a ply
				' index.
				If CurrentRow.IsNewRow Then Continue For
				' This guards the ply arrays against more data rows than NumberOfPlies. For
				' example, if the count is 3, a fourth real row gives RowNumber 4 and throws with
				' both numbers in the message.
				If RowNumber > target.NumberOfPlies Then Throw New Exception("E878712 " & RowNumber & ", " & target.NumberOfPlies)
				' The column layout is fixed: cell 1 is the material name, cell 2 the thickness
				' and cell 3 the angle. Cell 0 is not read here.
				Dim SelectedMaterialName As String = CStr(CurrentRow.Cells(1).Value)
				' The "none" entry in the material column stores Nothing instead of looking up a
				' material by that display text.
				If SelectedMaterialName = NonePlyMaterialText Then
					target.PlyMaterial(RowNumber) = Nothing
				Else
					target.PlyMaterial(RowNumber) = materials.GetByName(SelectedMaterialName)
				End If
				' Thickness and angle are parsed with ValDbl from the cell text. Their units come
				' from the two composite unit controls read after the loop, not from the
				' individual cells.
				target.UserPlyThickness(RowNumber) = ValDbl(CStr(CurrentRow.Cells(2).Value))
				target.UserPlyAngle(RowNumber) = ValDbl(CStr(CurrentRow.Cells(3).Value))
				RowNumber += 1
			Next
			' A single length unit and a single angle unit apply to every ply.
			target.CompositeLengthUnit.UpdateFromControl(ControlCompositeLengthUnit)
			target.CompositeAngleUnit.UpdateFromControl(ControlCompositeAngleUnit)
		ElseIf rdoC.Checked Then
			target.GeometricType = MaterialTypeType.CSection
			StoreProp(target, MaterialProp.Ca)
			StoreProp(target, MaterialProp.Cb)
			StoreProp(target, MaterialProp.Cc)
			StoreProp(target, MaterialProp.Cd)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoT.Checked Then
			target.GeometricType = MaterialTypeType.TSection
			StoreProp(target, MaterialProp.Ta)
			StoreProp(target, MaterialProp.Tb)
			StoreProp(target, MaterialProp.Tc)
			StoreProp(target, MaterialProp.Td)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoL.Checked Then
			' The L section has two geometric types that share the same La/Lb/Lc fields. The only
			' difference is the axis-aligned checkbox, which UpdateTheta also consults.
			If ChkLAxisAligned.Checked Then
				target.GeometricType = MaterialTypeType.LSectionAxisAligned
			Else
				target.GeometricType = MaterialTypeType.LSection
			End If
			StoreProp(target, MaterialProp.La)
			StoreProp(target, MaterialProp.Lb)
			StoreProp(target, MaterialProp.Lc)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoI.Checked Then
			target.GeometricType = MaterialTypeType.ISection
			StoreProp(target, MaterialProp.Ia)
			StoreProp(target, MaterialProp.Ib)
			StoreProp(target, MaterialProp.Ic)
			StoreProp(target, MaterialProp.Id)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoRectBar.Checked Then
			target.GeometricType = MaterialTypeType.RectangularBar
			' The rectangular bar and tube each have their own controls for the same Recta/Rectb
			' properties, so the control is named explicitly instead of being looked up in
			' EditingControls. These calls also bypass the PropertyValidForType check in
			' StoreProp.
			target.UpdateFromControl(MaterialProp.Recta, ControlRectaBar)
			target.UpdateFromControl(MaterialProp.Rectb, ControlRectbBar)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoRectTube.Checked Then
			target.GeometricType = MaterialTypeType.RectangularTube
			target.UpdateFromControl(MaterialProp.Recta, ControlRectaTube)
			target.UpdateFromControl(MaterialProp.Rectb, ControlRectbTube)
			StoreProp(target, MaterialProp.RectThickness)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoCircularBar.Checked Then
			target.GeometricType = MaterialTypeType.CircularBar
			' The circular bar and tube likewise keep separate outer-diameter controls for the one
			' RoundOD property.
			target.UpdateFromControl(MaterialProp.RoundOD, ControlRoundODBar)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoCircularTube.Checked Then
			target.GeometricType = MaterialTypeType.CircularTube
			target.UpdateFromControl(MaterialProp.RoundOD, ControlRoundODTube)
			StoreProp(target, MaterialProp.RoundID)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		ElseIf rdoUniformGeneralSection.Checked Then
			' The uniform general section takes its section constants directly from the user,
			' rather than deriving them from dimensions as the shaped sections do.
			target.GeometricType = MaterialTypeType.UniformGeneralSection
			StoreProp(target, MaterialProp.Iyy)
			StoreProp(target, MaterialProp.Izz)
			StoreProp(target, MaterialProp.TorsionConstant)
			StoreProp(target, MaterialProp.Area)
			StoreProp(target, MaterialProp.Perimeter)
			' Stored as a 1/0 numeric flag in the same way as the plate's plane strain option.
			If ChkShearFlexibility.Checked Then
				target.Prop(MaterialProp.ShearFlexibility) = 1
			Else
				target.Prop(MaterialProp.ShearFlexibility) = 0
			End If
			StoreProp(target, MaterialProp.ShearFactorV)
			StoreProp(target, MaterialProp.ShearFactorW)
			StoreProp(target, MaterialProp.ShearCenterV)
			' LastGeometric is stored under its own key through StoreProp, just like the named
			' properties above it.
			StoreProp(target, MaterialProp.LastGeometric)
			StoreProp(target, MaterialProp.StressRecoveryY)
			StoreProp(target, MaterialProp.StressRecoveryZ)
		Else
			target.GeometricType = MaterialTypeType.NoGeometricType
		End If
		If rdoIsotropic.Checked Then
			target.MechanicalType = MaterialTypeType.Isotropic
			' Young's modulus is written under FirstMechanical. Thermal expansion is shared by
			' several mechanical types, so each type reads it from its own control rather than
			' from the EditingControls map.
			target.UpdateFromControl(MaterialProp.FirstMechanical, ControlYoungsModulusIsotropic)
			StoreProp(target, MaterialProp.PoissonRatio)
			target.UpdateFromControl(MaterialProp.ThermalExpansionCoeff, ControlThermalExpansionIsotropic)
			StoreProp(target, MaterialProp.SpeedOfSound)
		ElseIf rdoOrthotropicSolid.Checked Then
			target.MechanicalType = MaterialTypeType.Orthotropic
			StoreProp(target, MaterialProp.YoungsModulusU)
			StoreProp(target, MaterialProp.YoungsModulusV)
			StoreProp(target, MaterialProp.YoungsModulusW)
			StoreProp(target, MaterialProp.PoissonRatioUV)
			StoreProp(target, MaterialProp.PoissonRatioVW)
			StoreProp(target, MaterialProp.PoissonRatioWU)
			StoreProp(target, MaterialProp.ShearModulusUV)
			StoreProp(target, MaterialProp.ShearModulusVW)
			StoreProp(target, MaterialProp.ShearModulusWU)
			StoreProp(target, MaterialProp.ThermalExpansionCoeffU)
			StoreProp(target, MaterialProp.ThermalExpansionCoeffV)
			StoreProp(target, MaterialProp.ThermalExpansionCoeffW)
		ElseIf rdoAnisotropicSolid.Checked Then
			' The 21 entries cover the upper triangle of a symmetric 6×6 matrix, C11 through C66.
			' All of them share the one unit picked in ControlAniso3DMatrixUnit, so changing that
			' unit reinterprets every entry at once.
			target.MechanicalType = MaterialTypeType.StiffnessMatrix
			Dim CurrentUnit As UnitClass = ControlAniso3DMatrixUnit.GetUnit()
			' Each entry is parsed with ValDbl from the text box and wrapped with the shared unit.
			' The indexer on target takes a ValueWithUnit, unlike Prop, which takes a plain
			' number.
			target(MaterialProp.C11) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D11.Text))
			target(MaterialProp.C12) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D12.Text))
			target(MaterialProp.C13) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D13.Text))
			target(MaterialProp.C14) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D14.Text))
			target(MaterialProp.C15) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D15.Text))
			target(MaterialProp.C16) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D16.Text))
			target(MaterialProp.C22) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D22.Text))
			target(MaterialProp.C23) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D23.Text))
			target(MaterialProp.C24) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D24.Text))
			target(MaterialProp.C25) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D25.Text))
			target(MaterialProp.C26) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D26.Text))
			target(MaterialProp.C33) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D33.Text))
			target(MaterialProp.C34) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D34.Text))
			target(MaterialProp.C35) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D35.Text))
			target(MaterialProp.C36) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D36.Text))
			target(MaterialProp.C44) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D44.Text))
			target(MaterialProp.C45) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D45.Text))
			target(MaterialProp.C46) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D46.Text))
			target(MaterialProp.C55) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D55.Text))
			target(MaterialProp.C56) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D56.Text))
			target(MaterialProp.C66) = New ValueWithUnit(CurrentUnit, ValDbl(txtAniso3D66.Text))
		ElseIf rdoComplianceMatrix.Checked Then
			' The compliance matrix follows the same 21-entry upper-triangle layout as the
			' stiffness matrix, with its own unit control.
			target.MechanicalType = MaterialTypeType.ComplianceMatrix
			Dim CurrentUnit As UnitClass = ControlComplianceMatrixUnit.GetUnit()
			target(MaterialProp.S11) = New ValueWithUnit(CurrentUnit, ValDbl(txtS11.Text))
			target(MaterialProp.S12) = New ValueWithUnit(CurrentUnit, ValDbl(txtS12.Text))
			target(MaterialProp.S13) = New ValueWithUnit(CurrentUnit, ValDbl(txtS13.Text))
			target(MaterialProp.S14) = New ValueWithUnit(CurrentUnit, ValDbl(txtS14.Text))
			target(MaterialProp.S15) = New ValueWithUnit(CurrentUnit, ValDbl(txtS15.Text))
			target(MaterialProp.S16) = New ValueWithUnit(CurrentUnit, ValDbl(txtS16.Text))
			target(MaterialProp.S22) = New ValueWithUnit(CurrentUnit, ValDbl(txtS22.Text))
			target(MaterialProp.S23) = New ValueWithUnit(CurrentUnit, ValDbl(txtS23.Text))
			target(MaterialProp.S24) = New ValueWithUnit(CurrentUnit, ValDbl(txtS24.Text))
			target(MaterialProp.S25) = New ValueWithUnit(CurrentUnit, ValDbl(txtS25.Text))
			target(MaterialProp.S26) = New ValueWithUnit(CurrentUnit, ValDbl(txtS26.Text))
			target(MaterialProp.S33) = New ValueWithUnit(CurrentUnit, ValDbl(txtS33.Text))
			target(MaterialProp.S34) = New ValueWithUnit(CurrentUnit, ValDbl(txtS34.Text))
			target(MaterialProp.S35) = New ValueWithUnit(CurrentUnit, ValDbl(txtS35.Text))
			target(MaterialProp.S36) = New ValueWithUnit(CurrentUnit, ValDbl(txtS36.Text))
			target(MaterialProp.S44) = New ValueWithUnit(CurrentUnit, ValDbl(txtS44.Text))
			target(MaterialProp.S45) = New ValueWithUnit(CurrentUnit, ValDbl(txtS45.Text))
			target(MaterialProp.S46) = New ValueWithUnit(CurrentUnit, ValDbl(txtS46.Text))
			target(MaterialProp.S55) = New ValueWithUnit(CurrentUnit, ValDbl(txtS55.Text))
			target(MaterialProp.S56) = New ValueWithUnit(CurrentUnit, ValDbl(txtS56.Text))
			target(MaterialProp.S66) = New ValueWithUnit(CurrentUnit, ValDbl(txtS66.Text))
		ElseIf rdoSpringOnly.Checked Then
			target.MechanicalType = MaterialTypeType.Spring
			StoreProp(target, MaterialProp.SpringConstant)
		ElseIf rdoDamper.Checked Then
			target.MechanicalType = MaterialTypeType.Damper
			StoreProp(target, MaterialProp.DampingCoefficient)
		ElseIf rdoTensionOnly.Checked Then
			target.MechanicalType = MaterialTypeType.TensionOnly
			' Tension-only reuses the FirstMechanical key for Young's modulus but reads it from a
			' control separate from the isotropic one.
			target.UpdateFromControl(MaterialProp.FirstMechanical, ControlYoungsModulusTensionOnly)
			StoreProp(target, MaterialProp.LastMechanical)
		ElseIf RdoGap.Checked Then
			target.MechanicalType = MaterialTypeType.Gap
			StoreProp(target, MaterialProp.InitialClearance)
			StoreProp(target, MaterialProp.GapStiffness)
			StoreProp(target, MaterialProp.GapForce)
		ElseIf RdoSixDofSpring.Checked Then
			' The six spring constants, KU to KRW, are stored independently, and each goes through
			' the validity check in StoreProp.
			target.MechanicalType = MaterialTypeType.SixDofSpring
			StoreProp(target, MaterialProp.KU)
			StoreProp(target, MaterialProp.KV)
			StoreProp(target, MaterialProp.KW)
			StoreProp(target, MaterialProp.KRU)
			StoreProp(target, MaterialProp.KRV)
			StoreProp(target, MaterialProp.KRW)
		ElseIf rdoNeoHooke.Checked Then
			target.MechanicalType = MaterialTypeType.NeoHooke
			' The hyperelastic types store only their constants and thermal expansion. Each reads
			' from controls specific to that type because the property keys are shared with
			' Mooney-Rivlin.
			target.UpdateFromControl(MaterialProp.HyperElasticC10, ControlHyperelasticC10NeoHooke)
			target.UpdateFromControl(MaterialProp.HyperElasticD1, ControlHyperelasticD1NeoHooke)
			target.UpdateFromControl(MaterialProp.ThermalExpansionCoeff, ControlThermalExpansionNeoHooke)
			' Poisson's ratio is not stored for hyperelastic materials.
		ElseIf rdoMooneyRivlin.Checked Then
			target.MechanicalType = MaterialTypeType.MooneyRivlin
			target.UpdateFromControl(MaterialProp.HyperElasticC10, ControlHyperelasticC10MooneyRivlin)
			target.UpdateFromControl(MaterialProp.HyperElasticC01, ControlHyperelasticC01MooneyRivlin)
			target.UpdateFromControl(MaterialProp.HyperElasticD1, ControlHyperelasticD1MooneyRivlin)
			target.UpdateFromControl(MaterialProp.ThermalExpansionCoeff, ControlThermalExpansionMooneyRivlin)
			' Poisson's ratio not stored in the material properties for hyperelastic materials.
		Else
			target.MechanicalType = MaterialTypeType.NoMechanicalType
		End If
		If rdoDensitySimple.Checked Then
			target.DensityType = MaterialTypeType.SimpleDensity
			' Simple density writes the FirstDensity key. The Mass type stores Mass plus the
			' LastDensity key.
			StoreProp(target, MaterialProp.FirstDensity)
		ElseIf RdoMass.Checked Then
			target.DensityType = MaterialTypeType.Mass
			StoreProp(target, MaterialProp.Mass)
			StoreProp(target, MaterialProp.LastDensity)
		Else
			target.DensityType = MaterialTypeType.NoDensityType
		End If
		If rdoPlasticBilinearIsotropic.Checked Then
			target.PlasticType = MaterialTypeType.BilinearIsotropicHardening
			' Both bilinear models write the yield value under FirstPlastic and a tangent modulus.
			' They differ only in the type and in which pair of controls is read.
			target.UpdateFromControl(MaterialProp.FirstPlastic, ControlYieldStrengthIsotropic)
			target.UpdateFromControl(MaterialProp.TangentModulus, ControlTangentModulusIsotropic)
		ElseIf rdoPlasticBilinearKinematic.Checked Then
			target.PlasticType = MaterialTypeType.BilinearKinematicHardening
			target.UpdateFromControl(MaterialProp.FirstPlastic, ControlYieldStrengthKinematic)
			target.UpdateFromControl(MaterialProp.TangentModulus, ControlTangentModulusKinematic)
		ElseIf RdoPlasticIsotropicCurve.Checked Then
			target.PlasticType = MaterialTypeType.IsotropicHardeningCurve
			' Both hardening-curve types read from the same ControlPlasticHardening control, so
			' only the assigned PlasticType distinguishes them.
			target.UpdatePlasticHardeningFromUI(ControlPlasticHardening)
		ElseIf RdoPlasticKinematicCurve.Checked Then
			target.PlasticType = MaterialTypeType.KinematicHardeningCurve
			target.UpdatePlasticHardeningFromUI(ControlPlasticHardening)
		ElseIf rdoPlasticRambergOsgood.Checked Then
			target.PlasticType = MaterialTypeType.RambergOsgood
			' Ramberg-Osgood writes the yield value under FirstPlastic from its own control, then
			' the exponent and the LastPlastic key through StoreProp.
			target.UpdateFromControl(MaterialProp.FirstPlastic, ControlYieldStrengthRambergOsgood)
			StoreProp(target, MaterialProp.RambergOsgoodExponent)
			StoreProp(target, MaterialProp.LastPlastic)
		Else
			target.PlasticType = MaterialTypeType.NoPlasticType
		End If
		If rdoThIsotropic.Checked Then
			target.ThermalType = MaterialTypeType.IsotropicThermal
			' Isotropic thermal stores the FirstThermal key. Specific heat has separate controls
			' for the isotropic and orthotropic cases, which is why it is read explicitly.
			StoreProp(target, MaterialProp.FirstThermal)
			target.UpdateFromControl(MaterialProp.SpecificHeat, ControlSpecificHeatIso)
		ElseIf rdoThOrthotropicLocal.Checked Then
			target.ThermalType = MaterialTypeType.OrthotropicThermal
			StoreProp(target, MaterialProp.ThermalConductivityU)
			StoreProp(target, MaterialProp.ThermalConductivityV)
			StoreProp(target, MaterialProp.LastThermal)
			target.UpdateFromControl(MaterialProp.SpecificHeat, ControlSpecificHeatOrth)
		ElseIf rdoThTempDep.Checked Then
			target.ThermalType = MaterialTypeType.TempDependentThermal
			' Temperature-dependent thermal data comes from two table-style controls, one for
			' conductivity and one for specific heat, instead of single values.
			target.UpdateTempDepThermalConductivityFromUI(ControlTempDepThermalConductivity)
			target.UpdateTempDepSpecificHeatFromUI(ControlTempDepSpecificHeat)
		Else
			target.ThermalType = MaterialTypeType.NoThermalType
		End If
		If rdoEMIsotropic.Checked Then
			target.EMType = MaterialTypeType.IsotropicEM
			StoreProp(target, MaterialProp.FirstEM)
			StoreProp(target, MaterialProp.Conductivity)
			' The constant-stress flag is written in the isotropic, orthotropic and matrix EM
			' branches. It is not written in the temperature-dependent or resistor branches, so
			' after Clear those keep whatever state Clear leaves.
			If rdoEMConstantStress.Checked Then
				target.Prop(MaterialProp.PermittivityConstantStress) = 1
			Else
				target.Prop(MaterialProp.PermittivityConstantStress) = 0
			End If
		ElseIf rdoEMOrthotropic.Checked Then
			target.EMType = MaterialTypeType.OrthotropicEM
			StoreProp(target, MaterialProp.Permittivity11_U)
			StoreProp(target, MaterialProp.Permittivity22_V)
			StoreProp(target, MaterialProp.Permittivity33_W)
			StoreProp(target, MaterialProp.ConductivityU)
			StoreProp(target, MaterialProp.ConductivityV)
			StoreProp(target, MaterialProp.LastEM)
			If rdoEMConstantStress.Checked Then
				target.Prop(MaterialProp.PermittivityConstantStress) = 1
			Else
				target.Prop(MaterialProp.PermittivityConstantStress) = 0
			End If
		ElseIf rdoEMTempDependent.Checked Then
			target.EMType = MaterialTypeType.TempDependentEM
			target.UpdateTempDepConductivityFromUI(ControlTempDepConductivity)
		ElseIf rdoEMResistor.Checked Then
			target.EMType = MaterialTypeType.Resistor
			StoreProp(target, MaterialProp.Resistance)
		ElseIf rdoEMPermittivityMatrix.Checked Then
			target.EMType = MaterialTypeType.PermittivityMatrix
			' The permittivity matrix holds the six upper-triangle entries of a symmetric 3×3
			' matrix. They are stored as plain numbers through Prop without a unit, unlike the
			' stiffness and piezoelectric matrices.
			target.Prop(MaterialProp.Permittivity11_U) = ValDbl(txtPermittivity11.Text)
			target.Prop(MaterialProp.Permittivity12) = ValDbl(txtPermittivity12.Text)
			target.Prop(MaterialProp.Permittivity13) = ValDbl(txtPermittivity13.Text)
			target.Prop(MaterialProp.Permittivity22_V) = ValDbl(txtPermittivity22.Text)
			target.Prop(MaterialProp.Permittivity23) = ValDbl(txtPermittivity23.Text)
			target.Prop(MaterialProp.Permittivity33_W) = ValDbl(txtPermittivity33.Text)
			If rdoEMConstantStress.Checked Then
				target.Prop(MaterialProp.PermittivityConstantStress) = 1
			Else
				target.Prop(MaterialProp.PermittivityConstantStress) = 0
			End If
		Else
			target.EMType = MaterialTypeType.NoEMType
		End If
		If rdoFaVonMises.Checked Then
			target.FailureType = MaterialTypeType.VonMises
			' Von Mises stores the single FirstFailure key. Tsai-Wu stores five named strengths
			' plus the LastFailure key.
			StoreProp(target, MaterialProp.FirstFailure)
		ElseIf rdoFaTsaiWu.Checked Then
			target.FailureType = MaterialTypeType.TsaiWu
			StoreProp(target, MaterialProp.TensileStrength1)
			StoreProp(target, MaterialProp.CompressiveStrength1)
			StoreProp(target, MaterialProp.TensileStrength2)
			StoreProp(target, MaterialProp.CompressiveStrength2)
			StoreProp(target, MaterialProp.ShearStrength12)
			StoreProp(target, MaterialProp.LastFailure)
		Else
			target.FailureType = MaterialTypeType.NoFailureType
		End If
		If rdoPzEmatrix.Checked Then
			target.PiezoElectricType = MaterialTypeType.EMatrix
			' The 18 piezoelectric coefficients form a 3×6 layout keyed by the text box names. All
			' of them share one unit from ControlPiezoEMatrixUnit.
			Dim CurrentUnit As UnitClass = ControlPiezoEMatrixUnit.GetUnit()
			target(MaterialProp.FirstPiezoelectric) = New ValueWithUnit(CurrentUnit, ValDbl(txte111.Text))
			target(MaterialProp.EMatrix122) = New ValueWithUnit(CurrentUnit, ValDbl(txte122.Text))
			target(MaterialProp.EMatrix133) = New ValueWithUnit(CurrentUnit, ValDbl(txte133.Text))
			target(MaterialProp.EMatrix112) = New ValueWithUnit(CurrentUnit, ValDbl(txte112.Text))
			target(MaterialProp.EMatrix113) = New ValueWithUnit(CurrentUnit, ValDbl(txte113.Text))
			target(MaterialProp.EMatrix123) = New ValueWithUnit(CurrentUnit, ValDbl(txte123.Text))
			target(MaterialProp.EMatrix211) = New ValueWithUnit(CurrentUnit, ValDbl(txte211.Text))
			target(MaterialProp.EMatrix222) = New ValueWithUnit(CurrentUnit, ValDbl(txte222.Text))
			target(MaterialProp.EMatrix233) = New ValueWithUnit(CurrentUnit, ValDbl(txte233.Text))
			target(MaterialProp.EMatrix212) = New ValueWithUnit(CurrentUnit, ValDbl(txte212.Text))
			target(MaterialProp.EMatrix213) = New ValueWithUnit(CurrentUnit, ValDbl(txte213.Text))
			target(MaterialProp.EMatrix223) = New ValueWithUnit(CurrentUnit, ValDbl(txte223.Text))
			target(MaterialProp.EMatrix311) = New ValueWithUnit(CurrentUnit, ValDbl(txte311.Text))
			target(MaterialProp.EMatrix322) = New ValueWithUnit(CurrentUnit, ValDbl(txte322.Text))
			target(MaterialProp.EMatrix333) = New ValueWithUnit(CurrentUnit, ValDbl(txte333.Text))
			' The LastPiezoE key receives the value from txte312. The two boxes after it, 313 and
			' 323, fill their own named keys.
			target(MaterialProp.LastPiezoE) = New ValueWithUnit(CurrentUnit, ValDbl(txte312.Text))
			target(MaterialProp.EMatrix313) = New ValueWithUnit(CurrentUnit, ValDbl(txte313.Text))
			target(MaterialProp.EMatrix323) = New ValueWithUnit(CurrentUnit, ValDbl(txte323.Text))
		ElseIf rdoPzDMatrix.Checked Then
			target.PiezoElectricType = MaterialTypeType.DMatrix
			' The d-matrix has the same 18-entry layout and its own unit control. The
			' LastPiezoelectric key receives the txtd312 value.
			Dim CurrentUnit As UnitClass = ControlPiezoDMatrixUnit.GetUnit()
			target(MaterialProp.FirstPiezoD) = New ValueWithUnit(CurrentUnit, ValDbl(txtd111.Text))
			target(MaterialProp.DMatrix122) = New ValueWithUnit(CurrentUnit, ValDbl(txtd122.Text))
			target(MaterialProp.DMatrix133) = New ValueWithUnit(CurrentUnit, ValDbl(txtd133.Text))
			target(MaterialProp.DMatrix112) = New ValueWithUnit(CurrentUnit, ValDbl(txtd112.Text))
			target(MaterialProp.DMatrix113) = New ValueWithUnit(CurrentUnit, ValDbl(txtd113.Text))
			target(MaterialProp.DMatrix123) = New ValueWithUnit(CurrentUnit, ValDbl(txtd123.Text))
			target(MaterialProp.DMatrix211) = New ValueWithUnit(CurrentUnit, ValDbl(txtd211.Text))
			target(MaterialProp.DMatrix222) = New ValueWithUnit(CurrentUnit, ValDbl(txtd222.Text))
			target(MaterialProp.DMatrix233) = New ValueWithUnit(CurrentUnit, ValDbl(txtd233.Text))
			target(MaterialProp.DMatrix212) = New ValueWithUnit(CurrentUnit, ValDbl(txtd212.Text))
			target(MaterialProp.DMatrix213) = New ValueWithUnit(CurrentUnit, ValDbl(txtd213.Text))
			target(MaterialProp.DMatrix223) = New ValueWithUnit(CurrentUnit, ValDbl(txtd223.Text))
			target(MaterialProp.DMatrix311) = New ValueWithUnit(CurrentUnit, ValDbl(txtd311.Text))
			target(MaterialProp.DMatrix322) = New ValueWithUnit(CurrentUnit, ValDbl(txtd322.Text))
			target(MaterialProp.DMatrix333) = New ValueWithUnit(CurrentUnit, ValDbl(txtd333.Text))
			target(MaterialProp.LastPiezoelectric) = New ValueWithUnit(CurrentUnit, ValDbl(txtd312.Text))
			target(MaterialProp.DMatrix313) = New ValueWithUnit(CurrentUnit, ValDbl(txtd313.Text))
			target(MaterialProp.DMatrix323) = New ValueWithUnit(CurrentUnit, ValDbl(txtd323.Text))
		Else
			target.PiezoElectricType = MaterialTypeType.NoPiezoelectricType
		End If
		If RdoCcxCustom.Checked Then
			target.CcxType = MaterialTypeType.CcxCustom
			' The custom text is copied verbatim from the text box without parsing.
			target.CcxCustomText = TxtCcxCustomText.Text
		Else
			target.CcxType = MaterialTypeType.NoCcxMaterialType
		End If
		If RdoRadiossCustom.Checked Then
			target.RadiossType = MaterialTypeType.RadiossCustom
			target.RadiossLawName = TxtLawName.Text
			' Of the Radioss fields, only the unit id goes through a parser. The law name and the
			' field contents are copied as raw text.
			target.RadiossUnitId = ParseRadiossUnitId()
			target.RadiossCustomText = TxtRadiossFieldContents.Text
		Else
			target.RadiossType = MaterialTypeType.NoRadiossMaterialType
		End If
	End Sub

	''' <summary>
	''' Copies one property from the control registered for it in EditingControls. Nothing is
	''' written when the target reports the property invalid for its current types, so the value the
	''' property had after Clear is left in place.
	''' </summary>
	Private Sub StoreProp(target As MaterialProperties, Prop As MaterialProp)
		If target.PropertyValidForType(Prop) Then
			' EditingControls must hold an entry for every property that can pass the check. The
			' explicit UpdateFromControl calls in StoreFormData cover properties that have several
			' controls instead.
			target.UpdateFromControl(Prop, EditingControls.Item(Prop))
		End If
	End Sub

	''' <summary>
	''' Writes the edited values back into the form's Material. The project's material collection is
	''' passed so that composite ply names resolve to real materials.
	''' </summary>
	Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
		StoreFormData(Material, CommonCode.Project.ModelerModel.Materials)
	End Sub

	''' <summary>
	''' Shows the section's orientation angle in degrees in txtTheta. It is meant to run as an event
	''' handler whenever inputs change.
	''' </summary>
	Private Sub UpdateTheta(sender As Object, e As EventArgs)
		' StoreFormData reaches StoreProp, which indexes EditingControls, so this returns until
		' that map exists.
		If EditingControls Is Nothing Then
			Return
		End If
		' An axis-aligned L section always shows 0°, without building a BeamSection.
		If ChkLAxisAligned.Checked Then
			txtTheta.Text = "0 °"
			Return
		End If
		' A temporary MaterialProperties is filled so that computing the preview never changes the
		' Material being edited. The empty collection means no ply names can resolve against
		' project materials.
		Dim TempMat As New MaterialProperties()
		StoreFormData(TempMat, New MaterialCollection())
		Dim S As New BeamSection(TempMat)
		' AngleOrthogonalToElement returns radians, which RadToDeg converts. The result is
		' formatted with a trailing degree sign, so a value of π/4 shows as "45 °".
		txtTheta.Text = CStr(RadToDeg(S.AngleOrthogonalToElement())) & " °"
	End Sub

	''' <summary>
	''' Recomputes the read-only section outputs from the current inputs, using the same
	''' temporary-object approach as UpdateTheta.
	''' </summary>
	Private Sub UpdateSectionProperties(sender As Object, e As EventArgs)
		' Returns until the output controls exist, since they are written below.
		If ControlIyyOutput Is Nothing Then Return
		Dim TempMat As New MaterialProperties()
		StoreFormData(TempMat, New MaterialCollection())
		Dim S As New BeamSection(TempMat)
		' The Iyy output shows BeamSection's IVV, and the Izz output shows its IWW.
		ControlIyyOutput.NativeValue = S.IVV()
		ControlIzzOutput.NativeValue = S.IWW()
		ControlTorsionConstantOutput.NativeValue = S.TorsionConstant()
		ControlAreaOutput.NativeValue = S.Area()
		' ShearCenter receives both output controls' NativeValue properties, and the V and W shear
		' center outputs are filled from that call.
		S.ShearCenter(ControlShearCenterVOutput.NativeValue, ControlShearCenterWOutput.NativeValue)
	End Sub

	''' <summary>
	''' Poisson's ratio from bulk modulus K and shear modulus G as (3K/G − 2)/(6K/G + 2). Only the
	''' ratio K/G matters, so scaling both leaves the result unchanged. G must be nonzero.
	''' </summary>
	Private Function CalculatePoissonsRatio(initialBulkModulus As Double, initialShearModulus As Double) As Double
		Return (3 * initialBulkModulus / initialShearModulus - 2) / (6 * initialBulkModulus / initialShearModulus + 2)
	End Function

	''' <summary>
	''' Turns hyperelastic constants into a Poisson's ratio using bulk modulus 2/D1 and shear
	''' modulus 2(C10 + C01).
	''' </summary>
	Private Function PoissonsRatioFromCandD(C10 As Double, C01 As Double, D1 As Double) As Double
		Dim Result As Double
		' D1 of zero would divide by zero, so a fixed bulk-to-shear ratio of 20:1 is used instead.
		' That gives (60 − 2)/(120 + 2) = 58/122 ≈ 0.475.
		If D1 = 0 Then
			Result = CalculatePoissonsRatio(20, 1)
		Else
			' Example: C10 = 1, C01 = 0, D1 = 0.1 gives K = 20 and G = 2, a ratio of 10, so ν =
			' (30 − 2)/(60 + 2) = 28/62 ≈ 0.452. If C10 + C01 is 0, the shear modulus is 0 and the
			' division inside CalculatePoissonsRatio has no finite result.
			Result = CalculatePoissonsRatio(2 / D1, 2 * (C01 + C10))
		End If
		Return Result
	End Function

End Class
