' Keeps the material editor's controls in step with how the material is used and which options are
' picked. AddControl creates one editing control per property at the position of a designer text
' box and stores it in EditingControls, or in a dedicated field when one property appears in
' several groups. It sets the control's enabled state from IsEnabled. IsEnabled and TypeUseful
' weigh ShapeAndTrussUsingIt against the project's analysis type and solver. The radio-button
' handlers hide every group in their category and then show the ones that match the checked
' options. UpdateGapGraph and UpdateShearFactorsEnabled read controls that AddControl must already
' have stored.
Imports IronPython.Modules
Imports IronPython.Runtime
Imports Bridador.MaterialTypeValidity
Imports System.Windows.Forms

Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Redraws GapGraph from the current gap stiffness and yield force. NativeValue supplies SI
    ''' numbers, so the graph gets consistent inputs whatever units the user typed in.
    ''' EditingControls must already hold entries for GapStiffness and GapForce.
    ''' </summary>
    Private Sub UpdateGapGraph(sender As Object, e As System.EventArgs)
        Dim StiffnessSi As Double = EditingControls(MaterialProp.GapStiffness).NativeValue
        Dim YieldForceSi As Double = EditingControls(MaterialProp.GapForce).NativeValue
        ' Only the force control's unit chooser is read and passed on; the stiffness control's
        ' unit is not used here.
        Dim GapUnit As UnitClass = EditingControls(MaterialProp.GapForce).UnitChooser.GetUnit
        spCompressionOnlySupport.UpdateGraphSmoothedLinearGap(StiffnessSi, YieldForceSi, GapUnit,
                                                              GapGraph)
    End Sub

    ''' <summary>
    ''' Decides whether a material type is worth offering. If the material is already used, the type
    ''' must suit every user at once. Otherwise a single shape and dimensionality that would use it
    ''' is enough, or failing that, a use with no shape at all.
    ''' </summary>
    Private Function TypeUseful(materialType As MaterialTypeType) As Boolean

        ' UsefulForAll gets the whole usage collection, so one element or ply that cannot use the
        ' type makes the answer False.
        If ShapeAndTrussUsingIt.Count > 0 Then
            Return UsefulForAll(materialType,
                                CommonCode.Project.ModelerModel.AnalysisType,
                                CommonCode.Project.ModelerModel.Solver,
                                ShapeAndTrussUsingIt)
        End If

        'This material is not yet in use, so make it useful if it would be useful on any shape with any dimensionality

        For Each Shape In ElementImplementation.AllShapes
            ' Each shape is tried as 2D and then as 3D, and the first match returns at once. For
            ' example, a type useful only on 3D solids passes on the second pass of the first
            ' solid shape reached.
            For Each Is3d In {False, True}
                If Useful(materialType,
                            CommonCode.Project.ModelerModel.AnalysisType,
                            CommonCode.Project.ModelerModel.Solver,
                            Shape, Is3d, False, CommonCode.Project.ModelerModel) Then
                    Return True
                End If
            Next
        Next

        'Now check if the property applies to anything. i.e. if it applies to a load or just a beam or shell cross-section

        If Useful(materialType,
                   CommonCode.Project.ModelerModel.AnalysisType,
                   CommonCode.Project.ModelerModel.Solver,
                    ShapeType.None, False, True, Nothing) Then
            Return True
        End If
        ' Reached only when no shape/dimensionality pair and no shape-less use accepted the type.
        Return False
    End Function

    ''' <summary>
    ''' Creates the editor for one property and moves it to the spot held by locatorControl, which
    ''' serves only as a position marker. Several properties (Recta, RoundOD, SpecificHeat, etc.)
    ''' appear in more than one group box. A dictionary keyed by property can hold only one control
    ''' for each, so for these the locator's identity picks a dedicated field instead.
    ''' </summary>
    Private Sub AddControl(container As Control, propertyId As MaterialProp, locatorControl As TextBox)
        Dim NewControl = Material.EditControlOneProperty(propertyId)
        container.Controls.Add(NewControl)
        NewControl.Location = locatorControl.Location

        ' In these shared-property branches the control is never put in EditingControls. A locator
        ' that matches none of the listed boxes leaves the new control in the container but stored
        ' nowhere.
        If propertyId = MaterialProp.Recta Then
            If ReferenceEquals(locatorControl, txtRectBara) Then ControlRectaBar = NewControl
            If ReferenceEquals(locatorControl, txtRectTubea) Then ControlRectaTube = NewControl
        ElseIf propertyId = MaterialProp.Rectb Then
            If ReferenceEquals(locatorControl, txtRectBarb) Then ControlRectbBar = NewControl
            If ReferenceEquals(locatorControl, txtRectTubeb) Then ControlRectbTube = NewControl
        ElseIf propertyId = MaterialProp.RoundOD Then
            If ReferenceEquals(locatorControl, txtCircularBara) Then ControlRoundODBar = NewControl
            If ReferenceEquals(locatorControl, txtCircularTubeOD) Then ControlRoundODTube = NewControl
        ElseIf propertyId = MaterialProp.SpecificHeat Then
            If ReferenceEquals(locatorControl, txtSpecificHeatIso) Then ControlSpecificHeatIso = NewControl
            If ReferenceEquals(locatorControl, txtSpecificHeatOrth) Then ControlSpecificHeatOrth = NewControl
        ElseIf propertyId = MaterialProp.FirstMechanical Then
            If ReferenceEquals(locatorControl, txtYoungsModulus) Then ControlYoungsModulusIsotropic = NewControl
            If ReferenceEquals(locatorControl, txtYoungsModulusTensionOnly) Then ControlYoungsModulusTensionOnly = NewControl
        ElseIf propertyId = MaterialProp.FirstPlastic Then
            If ReferenceEquals(locatorControl, txtYieldStrengthIsotropic) Then ControlYieldStrengthIsotropic = NewControl
            If ReferenceEquals(locatorControl, txtYieldStrengthKinematic) Then ControlYieldStrengthKinematic = NewControl
            If ReferenceEquals(locatorControl, txtRambergYieldStrength) Then ControlYieldStrengthRambergOsgood = NewControl
        ElseIf propertyId = MaterialProp.TangentModulus Then
            If ReferenceEquals(locatorControl, txtTangentModulusIsotropic) Then ControlTangentModulusIsotropic = NewControl
            If ReferenceEquals(locatorControl, txtTangentModulusKinematic) Then ControlTangentModulusKinematic = NewControl
        ElseIf propertyId = MaterialProp.HyperElasticC10 Then
            If ReferenceEquals(locatorControl, txtNeoHookeC10) Then ControlHyperelasticC10NeoHooke = NewControl
            If ReferenceEquals(locatorControl, txtMooneyRivlinC10) Then ControlHyperelasticC10MooneyRivlin = NewControl
        ElseIf propertyId = MaterialProp.HyperElasticC01 Then
            If ReferenceEquals(locatorControl, txtMooneyRivlinC01) Then ControlHyperelasticC01MooneyRivlin = NewControl
        ElseIf propertyId = MaterialProp.HyperElasticD1 Then
            If ReferenceEquals(locatorControl, txtNeoHookeD1) Then ControlHyperelasticD1NeoHooke = NewControl
            If ReferenceEquals(locatorControl, txtMooneyRivlinD1) Then ControlHyperelasticD1MooneyRivlin = NewControl
        ElseIf propertyId = MaterialProp.ThermalExpansionCoeff Then
            If ReferenceEquals(locatorControl, TxtThermalExpansion) Then ControlThermalExpansionIsotropic = NewControl
            If ReferenceEquals(locatorControl, txtThermalExpansionNeoHooke) Then ControlThermalExpansionNeoHooke = NewControl
            If ReferenceEquals(locatorControl, txtThermalExpansionMooneyRivlin) Then ControlThermalExpansionMooneyRivlin = NewControl
        Else
            ' Single-use properties are keyed by property. Assigning replaces any control added
            ' earlier for the same key.
            EditingControls(propertyId) = NewControl
        End If

        ' Sets the state at creation only. Later changes come from UpdateShearFactorsEnabled and
        ' the plastic handler.
        NewControl.Enabled = IsEnabled(propertyId)
    End Sub

    ''' <summary>
    ''' Checking or clearing shear flexibility re-evaluates both shear factor editors.
    ''' </summary>
    Private Sub ChkShearFlexibility_CheckedChanged(sender As Object, e As EventArgs) Handles ChkShearFlexibility.CheckedChanged
        UpdateShearFactorsEnabled()
    End Sub

    ''' <summary>
    ''' The guard lets this run before AddControl has created the shear factor editors, which
    ''' happens during form setup. In that case it does nothing. Each factor and its label are
    ''' enabled only when the checkbox is checked and IsEnabled agrees. If the box is unchecked,
    ''' both are disabled whatever IsEnabled says.
    ''' </summary>
    Private Sub UpdateShearFactorsEnabled()
        If EditingControls Is Nothing OrElse
            Not EditingControls.ContainsKey(MaterialProp.ShearFactorV) OrElse
            Not EditingControls.ContainsKey(MaterialProp.ShearFactorW) Then
            Exit Sub
        End If

        Dim VEnabled As Boolean = ChkShearFlexibility.Checked AndAlso IsEnabled(MaterialProp.ShearFactorV)
        Dim WEnabled As Boolean = ChkShearFlexibility.Checked AndAlso IsEnabled(MaterialProp.ShearFactorW)
        Label134.Enabled = VEnabled
        EditingControls(MaterialProp.ShearFactorV).Enabled = VEnabled
        Label16.Enabled = WEnabled
        EditingControls(MaterialProp.ShearFactorW).Enabled = WEnabled
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order. A nonzero stored value wins first. Then come two rules that
    ''' hide certain zero-valued properties. Last, the general validity table decides. Because the
    ''' first check returns early, the two hiding rules can only ever disable properties whose value
    ''' is zero.
    ''' </summary>
    Private Function IsEnabled(Prop As MaterialProp) As Boolean
        If Material.Prop(Prop) <> 0 Then
            'If there's a value then it obviously must be meaningful and thus enabled.
            Return True
        End If

        ' HasSomeSolid becomes True if any listed shape is in use with either Boolean flag. The
        ' loop does not stop early, but the result is the same.
        Dim HasSomeSolid As Boolean = False
        For Each x In {ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.MaxShape}
            For Each IsThick In {False, True}
                If ShapeAndTrussUsingIt.ContainsKey(New MaterialProperties.ShapeAndTrussOrPly(x, IsThick)) Then HasSomeSolid = True
            Next
        Next

        ' VB gives And and AndAlso equal precedence, so this evaluates left to right. The
        ' W-direction rule needs all three things: one of the three solvers, material users that
        ' exist, and none of them solid. Example: on Mystran with only shells using the material,
        ' YoungsModulusW returns False. With no users at all the rule is skipped, and W properties
        ' fall through to the general check.
        If (CommonCode.Project.ModelerModel.Solver = SolverType.Internal Or
            CommonCode.Project.ModelerModel.Solver = SolverType.Mystran Or
            CommonCode.Project.ModelerModel.Solver = SolverType.Radioss) And
            Not HasSomeSolid And
            ShapeAndTrussUsingIt.Count > 0 AndAlso
            (Prop = MaterialProp.YoungsModulusW Or
            Prop = MaterialProp.PoissonRatioVW Or
            Prop = MaterialProp.PoissonRatioWU Or
            Prop = MaterialProp.ThermalExpansionCoeffW) Then
            'Without any solid elements these solvers don't use the W direction properties.
            Return False
        End If

        ' Covers the isotropic coefficient and all three directional ones. The key comes from the
        ' single-Boolean constructor of ShapeAndTrussOrPly. By the ordering above, only
        ' zero-valued coefficients are disabled here; a nonzero one stays enabled.
        If ShapeAndTrussUsingIt.ContainsKey(New MaterialProperties.ShapeAndTrussOrPly(True)) AndAlso
             (Prop = MaterialProp.ThermalExpansionCoeff Or
             Prop = MaterialProp.ThermalExpansionCoeffU Or
             Prop = MaterialProp.ThermalExpansionCoeffV Or
             Prop = MaterialProp.ThermalExpansionCoeffW) Then
            'If we're actually using a ply then we don't need the material nominal thermal expansion coefficients.
            Return False
        End If

        ' The final flag is True when LINE3 is in use with either Boolean value, so both variants
        ' count the same for the validity lookup.
        Return MaterialPropertyValidity.Useful(Prop,
                                                 CommonCode.Project.ModelerModel.AnalysisType,
                                                 CommonCode.Project.ModelerModel.Solver,
                                                 ShapeAndTrussUsingIt.ContainsKey(
                                                     New MaterialProperties.ShapeAndTrussOrPly(ShapeType.LINE3, False)) _
                                                 Or
                                                 ShapeAndTrussUsingIt.ContainsKey(
                                                     New MaterialProperties.ShapeAndTrussOrPly(ShapeType.LINE3, True)))

    End Function

    ''' <summary>
    ''' Handles every geometry radio button. In WinForms, clearing one radio and setting another can
    ''' fire this twice. Visibility is rebuilt from the current Checked states each time, so the
    ''' result does not depend on which call comes last.
    ''' </summary>
    Private Sub rdoGeometric_CheckedChanged(sender As Object, e As EventArgs) Handles rdoT.CheckedChanged,
                                                            rdoRectTube.CheckedChanged,
                                                            rdoRectBar.CheckedChanged,
                                                            rdoPlate.CheckedChanged,
                                                            rdoL.CheckedChanged,
                                                            rdoI.CheckedChanged,
                                                            rdoCircularTube.CheckedChanged,
                                                            rdoCircularBar.CheckedChanged,
                                                            rdoC.CheckedChanged,
                                                            rdoGeoNone.CheckedChanged,
                                                            rdoUniformGeneralSection.CheckedChanged

        'Make everything invisible

        grpPlate.Visible = False
        ' Everything is hidden first so that a group from the previously chosen section never
        ' stays visible.
        GrpComposite.Visible = False
        grpC.Visible = False
        grpT.Visible = False
        grpL.Visible = False
        grpI.Visible = False
        grpRectBar.Visible = False
        grpRectTube.Visible = False
        grpCircularBar.Visible = False
        grpUniformCircularTube.Visible = False
        grpUniformGeneralSection.Visible = False

        ' These panels are shown again below only for the beam cross-section options.
        PnlStressRecovery.Visible = False
        PnlSectionProperties.Visible = False

        ' Make whatever is suppose to be visible visible

        If rdoPlate.Checked = True Then grpPlate.Visible = True
        ' Plate and composite show only their own group; neither section panel is shown for them.
        If RdoComposite.Checked = True Then GrpComposite.Visible = True
        If rdoC.Checked = True Then
            grpC.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        If rdoT.Checked = True Then
            grpT.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        If rdoL.Checked = True Then
            grpL.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        If rdoI.Checked = True Then
            grpI.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        If rdoRectBar.Checked = True Then
            grpRectBar.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        If rdoRectTube.Checked = True Then
            grpRectTube.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        If rdoCircularBar.Checked = True Then
            grpCircularBar.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        If rdoCircularTube.Checked = True Then
            grpUniformCircularTube.Visible = True
            PnlStressRecovery.Visible = True
            PnlSectionProperties.Visible = True
        End If
        ' A uniform general section gets stress recovery but not the section properties panel,
        ' unlike the standard shapes above.
        If rdoUniformGeneralSection.Checked = True Then
            grpUniformGeneralSection.Visible = True
            PnlStressRecovery.Visible = True
        End If

        ' Called directly with Nothing as sender and event arguments to refresh section values for
        ' the newly visible shape. Bringing the panel to the front afterwards keeps it on top of
        ' any overlapping group box.
        UpdateSectionProperties(Nothing, Nothing)
        PnlSectionProperties.BringToFront()
    End Sub

    ''' <summary>
    ''' Same hide-all-then-show pattern for the mechanical model. Each checked option reveals one
    ''' group, and rdoMechNone leaves them all hidden.
    ''' </summary>
    Private Sub rdoMechanical_CheckedChanged(sender As Object, e As EventArgs) Handles rdoComplianceMatrix.CheckedChanged,
                                                        rdoMooneyRivlin.CheckedChanged,
                                                        rdoNeoHooke.CheckedChanged, rdoTensionOnly.CheckedChanged, rdoSpringOnly.CheckedChanged,
                                                       rdoOrthotropicSolid.CheckedChanged, rdoIsotropic.CheckedChanged, rdoAnisotropicSolid.CheckedChanged,
                                                       rdoMechNone.CheckedChanged, RdoGap.CheckedChanged, rdoDamper.CheckedChanged, RdoSixDofSpring.CheckedChanged

        ' Make everything invisible

        grpMeIsotropic.Visible = False
        grpOrthotropicSolid.Visible = False
        grpAnisotropicSolid.Visible = False
        grpComplianceMatrix.Visible = False
        grpSpring.Visible = False
        grpDamper.Visible = False
        grpMeTensionOnly.Visible = False
        GrpGap.Visible = False
        GrpSixDofSpring.Visible = False
        grpNeoHooke.Visible = False
        grpMooneyRivlin.Visible = False

        'Make the ones that are suppose to be visible visible.

        If rdoIsotropic.Checked = True Then grpMeIsotropic.Visible = True
        If rdoOrthotropicSolid.Checked = True Then grpOrthotropicSolid.Visible = True
        If rdoAnisotropicSolid.Checked = True Then grpAnisotropicSolid.Visible = True
        If rdoComplianceMatrix.Checked = True Then grpComplianceMatrix.Visible = True
        If rdoSpringOnly.Checked = True Then grpSpring.Visible = True
        If rdoDamper.Checked = True Then grpDamper.Visible = True
        If rdoTensionOnly.Checked = True Then grpMeTensionOnly.Visible = True
        If RdoGap.Checked = True Then GrpGap.Visible = True
        If RdoSixDofSpring.Checked = True Then GrpSixDofSpring.Visible = True
        If rdoNeoHooke.Checked = True Then grpNeoHooke.Visible = True
        If rdoMooneyRivlin.Checked = True Then grpMooneyRivlin.Visible = True

    End Sub

    ''' <summary>
    ''' Shows the simple density group or the mass group. rdoDensityNone leaves both hidden.
    ''' </summary>
    Private Sub rdoDensity_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDensityNone.CheckedChanged,
                                                        rdoDensitySimple.CheckedChanged, RdoMass.CheckedChanged

        grpDensitySimple.Visible = False
        GrpDensityMass.Visible = False
        If rdoDensitySimple.Checked = True Then grpDensitySimple.Visible = True
        If RdoMass.Checked = True Then GrpDensityMass.Visible = True

    End Sub

    ''' <summary>
    ''' Hides all plasticity groups, then shows the one for the checked model. Both hardening-curve
    ''' options share GrpPlasticHardeningCurve.
    ''' </summary>
    Private Sub rdoPlastic_CheckedChanged(sender As Object, e As EventArgs) Handles rdoPlasticRambergOsgood.CheckedChanged,
                                                        rdoPlasticNone.CheckedChanged,
                                                        rdoPlasticBilinearKinematic.CheckedChanged,
                                                        rdoPlasticBilinearIsotropic.CheckedChanged

        grpBilinearIsotropic.Visible = False
        grpBilinearKinematic.Visible = False
        grpRambergOsgood.Visible = False
        GrpPlasticHardeningCurve.Visible = False

        If rdoPlasticBilinearIsotropic.Checked = True Then grpBilinearIsotropic.Visible = True
        If rdoPlasticBilinearKinematic.Checked = True Then grpBilinearKinematic.Visible = True
        If RdoPlasticIsotropicCurve.Checked = True Then GrpPlasticHardeningCurve.Visible = True
        If RdoPlasticKinematicCurve.Checked = True Then GrpPlasticHardeningCurve.Visible = True
        If rdoPlasticRambergOsgood.Checked = True Then grpRambergOsgood.Visible = True

        ' The null check is needed because this field is set only when AddControl ran with
        ' txtYoungsModulus as locator. With a hardening curve chosen, the isotropic Young's
        ' modulus editor is disabled even when IsEnabled allows it. The tension-only modulus
        ' control is not touched.
        If ControlYoungsModulusIsotropic IsNot Nothing Then ControlYoungsModulusIsotropic.Enabled = IsEnabled(MaterialProp.FirstMechanical) AndAlso
        Not (RdoPlasticIsotropicCurve.Checked Or RdoPlasticKinematicCurve.Checked)
    End Sub

    ''' <summary>
    ''' Shows the thermal group for the checked option; rdoThermNone hides all three.
    ''' </summary>
    Private Sub rdoThermal_CheckedChanged(sender As Object, e As EventArgs) Handles rdoThIsotropic.CheckedChanged,
                                                        rdoThTempDep.CheckedChanged,
                                                        rdoThermNone.CheckedChanged,
                                                        rdoThOrthotropicLocal.CheckedChanged

        grpThIsotropic.Visible = False
        grpThTempDep.Visible = False
        grpThOrthotropicLocal.Visible = False

        If rdoThIsotropic.Checked = True Then grpThIsotropic.Visible = True
        If rdoThTempDep.Checked = True Then grpThTempDep.Visible = True
        If rdoThOrthotropicLocal.Checked = True Then grpThOrthotropicLocal.Visible = True
    End Sub

    ''' <summary>
    ''' The permittivity type group is shown with the isotropic, orthotropic and permittivity matrix
    ''' options. It stays hidden for temperature-dependent, resistor and none.
    ''' </summary>
    Private Sub rdoEM_CheckedChanged(sender As Object, e As EventArgs) Handles rdoEMOrthotropic.CheckedChanged, rdoEMIsotropic.CheckedChanged,
                                                        rdoEMResistor.CheckedChanged, rdoEMNone.CheckedChanged, rdoEMTempDependent.CheckedChanged, rdoEMPermittivityMatrix.CheckedChanged

        grpEMIsotropic.Visible = False
        grpEMOrthotropic.Visible = False
        grpEMTempDependent.Visible = False
        grpEMResistor.Visible = False
        grpEMPermittivityMatrix.Visible = False
        grpEMPermittivityType.Visible = False

        If rdoEMIsotropic.Checked = True Then
            grpEMIsotropic.Visible = True
            grpEMPermittivityType.Visible = True
        End If
        If rdoEMOrthotropic.Checked = True Then
            grpEMOrthotropic.Visible = True
            grpEMPermittivityType.Visible = True
        End If
        If rdoEMTempDependent.Checked = True Then grpEMTempDependent.Visible = True
        If rdoEMResistor.Checked = True Then grpEMResistor.Visible = True
        If rdoEMPermittivityMatrix.Checked = True Then
            grpEMPermittivityMatrix.Visible = True
            grpEMPermittivityType.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Von Mises and Tsai-Wu each show their own group; rdoFaNone hides both.
    ''' </summary>
    Private Sub rdoFailure_CheckedChanged(sender As Object, e As EventArgs) Handles rdoFaVonMises.CheckedChanged, rdoFaNone.CheckedChanged, rdoFaTsaiWu.CheckedChanged
        grpFaVonMises.Visible = False
        grpFaTsaiWu.Visible = False

        If rdoFaVonMises.Checked = True Then grpFaVonMises.Visible = True
        If rdoFaTsaiWu.Checked = True Then grpFaTsaiWu.Visible = True

    End Sub

    ''' <summary>
    ''' Shows the e-matrix or d-matrix piezoelectric group, or neither for rdoPzNone.
    ''' </summary>
    Private Sub rdoPiezo_CheckedChanged(sender As Object, e As EventArgs) Handles rdoPzEmatrix.CheckedChanged, rdoPzNone.CheckedChanged, rdoPzDMatrix.CheckedChanged
        grpPzEmatrix.Visible = False
        grpPzDMatrix.Visible = False

        If rdoPzEmatrix.Checked = True Then grpPzEmatrix.Visible = True
        If rdoPzDMatrix.Checked = True Then grpPzDMatrix.Visible = True
    End Sub

    ''' <summary>
    ''' The custom group is visible only while RdoCcxCustom is checked.
    ''' </summary>
    Private Sub rdoCcx_CheckedChanged(sender As Object, e As EventArgs) Handles RdoCcxNone.CheckedChanged, RdoCcxCustom.CheckedChanged
        GrpCcxCustom.Visible = False

        If RdoCcxCustom.Checked = True Then GrpCcxCustom.Visible = True

    End Sub

    ''' <summary>
    ''' The custom group is visible only while RdoRadiossCustom is checked.
    ''' </summary>
    Private Sub rdoRadioss_CheckedChanged(sender As Object, e As EventArgs) Handles RdoRadiossNone.CheckedChanged, RdoRadiossCustom.CheckedChanged
        GrpRadiossCustom.Visible = False

        If RdoRadiossCustom.Checked = True Then GrpRadiossCustom.Visible = True

    End Sub

End Class
