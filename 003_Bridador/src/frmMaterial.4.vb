' Fills the material-properties form from the Material being edited, all inside one Load handler.
' Each category's stored type enum selects a radio button. The element shape and truss pairs that
' use this material are then gathered into ShapeAndTrussUsingIt, and after that TypeUseful and
' IsEnabled decide which options, labels and editors stay enabled. Values are bound to editors
' through AddControl into EditingControls, and change handlers are attached so that section
' outputs, the gap graph and other derived displays follow edits. A starting tab is chosen last,
' and every category handler and derived-display handler is then run once directly.
Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads Material and the model throughout, so both must be set before the form loads. The
    ''' steps run in a fixed order: radio states, then the usage set, then enabling, then editor
    ''' binding and handler wiring, then label graying and the tab choice. The direct handler calls
    ''' come last, after every control they read has been filled.
    ''' </summary>
    Private Sub frmMaterial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Mdl is passed to MaterialToElement and PopulateComposite and is used for the solver and
        ' analysis-type tests. A few later lines read Project.ModelerModel directly instead.
        Dim Mdl = Project.ModelerModel

        ' Axis aligned is the default, and among the geometric cases below only LSection clears
        ' it. It is set before UpdateSectionProperties is attached to CheckedChanged further down,
        ' so neither this assignment nor those in the L cases trigger that handler.
        ChkLAxisAligned.Checked = True

        With Material

#Region "Radio button selections"
            ' Each Select Case maps one stored type to one radio button. There is no Case Else, so
            ' a value that is not listed leaves that group's buttons as the designer set them.
            Select Case .GeometricType
                Case MaterialTypeType.NoGeometricType
                    rdoGeoNone.Checked = True
                Case MaterialTypeType.Plate
                    rdoPlate.Checked = True
                Case MaterialTypeType.Composite
                    RdoComposite.Checked = True
                Case MaterialTypeType.CSection
                    rdoC.Checked = True
                Case MaterialTypeType.TSection
                    rdoT.Checked = True
                ' Both L types share rdoL. The axis-aligned variant differs only in
                ' ChkLAxisAligned, so LSection clears the box and LSectionAxisAligned sets it.
                Case MaterialTypeType.LSection
                    rdoL.Checked = True
                    ChkLAxisAligned.Checked = False
                Case MaterialTypeType.LSectionAxisAligned
                    rdoL.Checked = True
                    ChkLAxisAligned.Checked = True
                Case MaterialTypeType.ISection
                    rdoI.Checked = True
                Case MaterialTypeType.RectangularBar 'RectBar
                    rdoRectBar.Checked = True
                Case MaterialTypeType.RectangularTube 'RectTube
                    rdoRectTube.Checked = True
                Case MaterialTypeType.CircularBar
                    rdoCircularBar.Checked = True
                Case MaterialTypeType.CircularTube
                    rdoCircularTube.Checked = True
                Case MaterialTypeType.UniformGeneralSection
                    rdoUniformGeneralSection.Checked = True
            End Select

            Select Case .MechanicalType
                Case MaterialTypeType.NoMechanicalType
                    rdoMechNone.Checked = True
                Case MaterialTypeType.Isotropic
                    rdoIsotropic.Checked = True
                Case MaterialTypeType.Orthotropic
                    rdoOrthotropicSolid.Checked = True
                Case MaterialTypeType.ComplianceMatrix 'Compliance/elastic matrix type
                    rdoComplianceMatrix.Checked = True
                Case MaterialTypeType.StiffnessMatrix 'Stiffness/elastic matrix type
                    rdoAnisotropicSolid.Checked = True
                Case MaterialTypeType.Spring
                    rdoSpringOnly.Checked = True
                Case MaterialTypeType.Damper
                    rdoDamper.Checked = True
                Case MaterialTypeType.TensionOnly
                    rdoTensionOnly.Checked = True
                Case MaterialTypeType.Gap
                    RdoGap.Checked = True
                Case MaterialTypeType.SixDofSpring
                    RdoSixDofSpring.Checked = True
                Case MaterialTypeType.NeoHooke
                    rdoNeoHooke.Checked = True
                Case MaterialTypeType.MooneyRivlin
                    rdoMooneyRivlin.Checked = True
            End Select

            Select Case .DensityType
                Case MaterialTypeType.NoDensityType
                    rdoDensityNone.Checked = True
                Case MaterialTypeType.SimpleDensity
                    rdoDensitySimple.Checked = True
                Case MaterialTypeType.Mass
                    RdoMass.Checked = True
            End Select

            Select Case .PlasticType
                Case MaterialTypeType.NoPlasticType
                    rdoPlasticNone.Checked = True
                Case MaterialTypeType.BilinearIsotropicHardening
                    rdoPlasticBilinearIsotropic.Checked = True
                Case MaterialTypeType.BilinearKinematicHardening
                    rdoPlasticBilinearKinematic.Checked = True
                Case MaterialTypeType.IsotropicHardeningCurve
                    RdoPlasticIsotropicCurve.Checked = True
                Case MaterialTypeType.KinematicHardeningCurve
                    RdoPlasticKinematicCurve.Checked = True
                Case MaterialTypeType.RambergOsgood
                    rdoPlasticRambergOsgood.Checked = True
            End Select

            Select Case .ThermalType
                Case MaterialTypeType.NoThermalType
                    rdoThermNone.Checked = True
                Case MaterialTypeType.IsotropicThermal
                    rdoThIsotropic.Checked = True
                Case MaterialTypeType.TempDependentThermal
                    rdoThTempDep.Checked = True
                Case MaterialTypeType.OrthotropicThermal
                    rdoThOrthotropicLocal.Checked = True
            End Select

            Select Case .EMType
                Case MaterialTypeType.NoEMType
                    rdoEMNone.Checked = True
                Case MaterialTypeType.IsotropicEM
                    rdoEMIsotropic.Checked = True
                Case MaterialTypeType.OrthotropicEM
                    rdoEMOrthotropic.Checked = True
                Case MaterialTypeType.TempDependentEM
                    rdoEMTempDependent.Checked = True
                Case MaterialTypeType.Resistor
                    rdoEMResistor.Checked = True
                Case MaterialTypeType.PermittivityMatrix
                    rdoEMPermittivityMatrix.Checked = True
            End Select

            Select Case .FailureType
                Case MaterialTypeType.NoFailureType
                    rdoFaNone.Checked = True
                Case MaterialTypeType.VonMises
                    rdoFaVonMises.Checked = True
                Case MaterialTypeType.TsaiWu
                    rdoFaTsaiWu.Checked = True
            End Select

            Select Case .PiezoElectricType
                Case MaterialTypeType.NoPiezoelectricType
                    rdoPzNone.Checked = True
                Case MaterialTypeType.EMatrix
                    rdoPzEmatrix.Checked = True
                Case MaterialTypeType.DMatrix
                    rdoPzDMatrix.Checked = True
            End Select

            Select Case .CcxType
                Case MaterialTypeType.NoCcxMaterialType
                    RdoCcxNone.Checked = True
                Case MaterialTypeType.CcxCustom
                    RdoCcxCustom.Checked = True
            End Select

            Select Case .RadiossType
                Case MaterialTypeType.NoRadiossMaterialType
                    RdoRadiossNone.Checked = True
                Case MaterialTypeType.RadiossCustom
                    RdoRadiossCustom.Checked = True
            End Select

            ' The title carries the material name, so a material named Steel gives "Material
            ' Properties (Steel)".
            Me.Text = "Material Properties (" & Material.Name & ")"
#End Region 'Radio button selections

            'Find which elements sections use this material and mark certain controls as not enabled when they have no effect
            ShapeAndTrussUsingIt = New Dictionary(Of MaterialProperties.ShapeAndTrussOrPly, Integer)
            ' The loops ask m2e for the component ids tied to this material and then for each
            ' component's element ids, so every element reached through such a component is
            ' visited.
            Dim m2e As New MaterialToElement(Mdl)
            For Each comp In m2e.ComponentIdsOfMaterial(Material)
                For Each elem In m2e.ElemIdsOfComponent(comp)
                    With CommonCode.Project.ModelerModel.Element(elem)
                        ' Setting through the indexer instead of calling Add lets many elements
                        ' with the same Shape and Truss pair collapse into one key without a
                        ' duplicate-key exception. Only the keys matter in this handler. For
                        ' example, 500 LINE2 elements with Truss True and 20 with Truss False
                        ' leave two keys.
                        ShapeAndTrussUsingIt(New MaterialProperties.ShapeAndTrussOrPly(.Shape, .Truss)) = 0
                    End With
                Next
            Next
            ' A ply material gets one extra key from the single-argument constructor, and it is
            ' added whether or not the loop above found any elements.
            If IsAPlyMaterial Then ShapeAndTrussUsingIt(New MaterialProperties.ShapeAndTrussOrPly(True)) = 0

#Region "Enable radio button options as appropriate"
            ' Every button, the None choices included, is gated by TypeUseful, and these checks
            ' come only after ShapeAndTrussUsingIt has been filled.
            rdoGeoNone.Enabled = TypeUseful(MaterialTypeType.NoGeometricType)
            rdoPlate.Enabled = TypeUseful(MaterialTypeType.Plate)
            ' Because of the And, Composite is refused for a ply material whatever TypeUseful
            ' returns.
            RdoComposite.Enabled = TypeUseful(MaterialTypeType.Composite) And Not IsAPlyMaterial
            rdoC.Enabled = TypeUseful(MaterialTypeType.CSection)
            rdoT.Enabled = TypeUseful(MaterialTypeType.TSection)
            ' rdoL stands for both L-section types, so it is enabled when either one is useful.
            rdoL.Enabled = TypeUseful(MaterialTypeType.LSection) Or TypeUseful(MaterialTypeType.LSectionAxisAligned)
            rdoI.Enabled = TypeUseful(MaterialTypeType.ISection)
            rdoRectBar.Enabled = TypeUseful(MaterialTypeType.RectangularBar)
            rdoRectTube.Enabled = TypeUseful(MaterialTypeType.RectangularTube)
            rdoCircularBar.Enabled = TypeUseful(MaterialTypeType.CircularBar)
            rdoCircularTube.Enabled = TypeUseful(MaterialTypeType.CircularTube)
            ' This only sets a tooltip. The conditions are: the rectangular tube is unavailable,
            ' the solver is CCX, and some element using this material is LINE2. The two
            ' ContainsKey tests cover both Truss values of the LINE2 key. The note is placed on
            ' rdoRectBar, not on the disabled tube button.
            If Not rdoRectTube.Enabled And Mdl.Solver = SolverType.CCX And (ShapeAndTrussUsingIt.ContainsKey(New MaterialProperties.ShapeAndTrussOrPly(ShapeType.LINE2, True)) Or ShapeAndTrussUsingIt.ContainsKey(New MaterialProperties.ShapeAndTrussOrPly(ShapeType.LINE2, False))) Then ToolTip1.SetToolTip(rdoRectBar, "Tube and circular section shapes require line3 elements with the " & ModelData.SolverName(SolverType.CCX) & " solver.")
            rdoUniformGeneralSection.Enabled = TypeUseful(MaterialTypeType.UniformGeneralSection)


            rdoMechNone.Enabled = TypeUseful(MaterialTypeType.NoMechanicalType)
            rdoIsotropic.Enabled = TypeUseful(MaterialTypeType.Isotropic)
            rdoOrthotropicSolid.Enabled = TypeUseful(MaterialTypeType.Orthotropic)
            rdoAnisotropicSolid.Enabled = TypeUseful(MaterialTypeType.StiffnessMatrix)
            rdoComplianceMatrix.Enabled = TypeUseful(MaterialTypeType.ComplianceMatrix)
            rdoSpringOnly.Enabled = TypeUseful(MaterialTypeType.Spring)
            rdoDamper.Enabled = TypeUseful(MaterialTypeType.Damper)
            rdoTensionOnly.Enabled = TypeUseful(MaterialTypeType.TensionOnly)
            RdoGap.Enabled = TypeUseful(MaterialTypeType.Gap)
            RdoSixDofSpring.Enabled = TypeUseful(MaterialTypeType.SixDofSpring)
            rdoNeoHooke.Enabled = TypeUseful(MaterialTypeType.NeoHooke)
            rdoMooneyRivlin.Enabled = TypeUseful(MaterialTypeType.MooneyRivlin)

            rdoDensityNone.Enabled = TypeUseful(MaterialTypeType.NoDensityType)
            rdoDensitySimple.Enabled = TypeUseful(MaterialTypeType.SimpleDensity)
            RdoMass.Enabled = TypeUseful(MaterialTypeType.Mass)
            ' The two mass labels copy RdoMass's enabled state instead of asking TypeUseful
            ' themselves.
            LblMass1.Enabled = RdoMass.Enabled
            LblMass2.Enabled = RdoMass.Enabled

            rdoPlasticNone.Enabled = TypeUseful(MaterialTypeType.NoPlasticType)
            rdoPlasticBilinearIsotropic.Enabled = TypeUseful(MaterialTypeType.BilinearIsotropicHardening)
            rdoPlasticBilinearKinematic.Enabled = TypeUseful(MaterialTypeType.BilinearKinematicHardening)
            RdoPlasticIsotropicCurve.Enabled = TypeUseful(MaterialTypeType.IsotropicHardeningCurve)
            RdoPlasticKinematicCurve.Enabled = TypeUseful(MaterialTypeType.KinematicHardeningCurve)
            rdoPlasticRambergOsgood.Enabled = TypeUseful(MaterialTypeType.RambergOsgood)
            ' This only sets a tooltip. When bilinear isotropic plasticity is unavailable and the
            ' analysis type is Static3D or DynResp3D, rdoPlasticNone explains that plasticity
            ' needs a nonlinear analysis. For other analysis types no tooltip is set here.
            If Not rdoPlasticBilinearIsotropic.Enabled And (Mdl.AnalysisType = AnalysisTypeType.Static3D Or Mdl.AnalysisType = AnalysisTypeType.DynResp3D) Then ToolTip1.SetToolTip(rdoPlasticNone, "Plastic material requires a nonlinear analysis type.")

            rdoThermNone.Enabled = TypeUseful(MaterialTypeType.NoThermalType)
            rdoThIsotropic.Enabled = TypeUseful(MaterialTypeType.IsotropicThermal)
            rdoThTempDep.Enabled = TypeUseful(MaterialTypeType.TempDependentThermal)
            rdoThOrthotropicLocal.Enabled = TypeUseful(MaterialTypeType.OrthotropicThermal)

            rdoEMNone.Enabled = TypeUseful(MaterialTypeType.NoEMType)
            rdoEMIsotropic.Enabled = TypeUseful(MaterialTypeType.IsotropicEM)
            rdoEMOrthotropic.Enabled = TypeUseful(MaterialTypeType.OrthotropicEM)
            rdoEMTempDependent.Enabled = TypeUseful(MaterialTypeType.TempDependentEM)
            rdoEMResistor.Enabled = TypeUseful(MaterialTypeType.Resistor)
            rdoEMPermittivityMatrix.Enabled = TypeUseful(MaterialTypeType.PermittivityMatrix)

            rdoFaNone.Enabled = TypeUseful(MaterialTypeType.NoFailureType)
            rdoFaVonMises.Enabled = TypeUseful(MaterialTypeType.VonMises)
            rdoFaTsaiWu.Enabled = TypeUseful(MaterialTypeType.TsaiWu)

            rdoPzNone.Enabled = TypeUseful(MaterialTypeType.NoPiezoelectricType)
            rdoPzEmatrix.Enabled = TypeUseful(MaterialTypeType.EMatrix)
            rdoPzDMatrix.Enabled = TypeUseful(MaterialTypeType.DMatrix)

            RdoCcxNone.Enabled = TypeUseful(MaterialTypeType.NoCcxMaterialType)
            RdoCcxCustom.Enabled = TypeUseful(MaterialTypeType.CcxCustom)

            RdoRadiossNone.Enabled = TypeUseful(MaterialTypeType.NoRadiossMaterialType)
            RdoRadiossCustom.Enabled = TypeUseful(MaterialTypeType.RadiossCustom)
#End Region 'Enable radio button options as appropriate

            'Map all of the material values to the controls for editing the values
            EditingControls = New Dictionary(Of MaterialProp, ValueEditor)

            ' EditingControls, keyed by MaterialProp, is created just above and filled by these
            ' AddControl calls. Any AddHandler that looks an editor up by key must come after the
            ' AddControl that binds that key. Plate thickness is bound under FirstGeometric.
            AddControl(grpPlate, MaterialProp.FirstGeometric, txtThickness)
            ' The plane-strain setting is stored as a number and shown as a check box: any nonzero
            ' value checks it and 0.0 leaves it clear. ShearFlexibility uses the same reading.
            chkPlainStrain.Checked = .Prop(MaterialProp.PlaneStrain) <> 0.0
            PopulateComposite(Mdl)

            AddControl(grpC, MaterialProp.Ca, txtCa)
            AddControl(grpC, MaterialProp.Cb, txtCb)
            AddControl(grpC, MaterialProp.Cc, txtCc)
            AddControl(grpC, MaterialProp.Cd, txtCd)

            ' A change to any of the four C dimensions reruns UpdateSectionProperties on every
            ' text change, each keystroke included.
            AddHandler EditingControls(MaterialProp.Ca).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Cb).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Cc).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Cd).txtValue.TextChanged, AddressOf UpdateSectionProperties

            AddControl(grpT, MaterialProp.Ta, txtTa)
            AddControl(grpT, MaterialProp.Tb, txtTb)
            AddControl(grpT, MaterialProp.Tc, txtTc)
            AddControl(grpT, MaterialProp.Td, txtTd)

            AddHandler EditingControls(MaterialProp.Ta).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Tb).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Tc).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Td).txtValue.TextChanged, AddressOf UpdateSectionProperties

            AddControl(grpL, MaterialProp.La, txtLa)
            AddControl(grpL, MaterialProp.Lb, txtLb)
            AddControl(grpL, MaterialProp.Lc, txtLc)

            ' The L dimensions feed two handlers. .NET invokes handlers in the order they were
            ' attached, so on each La, Lb or Lc change UpdateTheta runs before
            ' UpdateSectionProperties.
            AddHandler EditingControls(MaterialProp.La).txtValue.TextChanged, AddressOf UpdateTheta
            AddHandler EditingControls(MaterialProp.Lb).txtValue.TextChanged, AddressOf UpdateTheta
            AddHandler EditingControls(MaterialProp.Lc).txtValue.TextChanged, AddressOf UpdateTheta
            AddHandler EditingControls(MaterialProp.La).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Lb).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Lc).txtValue.TextChanged, AddressOf UpdateSectionProperties
            ' Toggling axis alignment also reruns UpdateSectionProperties, in addition to
            ' ChkLAxisAligned_CheckedChanged, which this handler calls directly at its end.
            AddHandler ChkLAxisAligned.CheckedChanged, AddressOf UpdateSectionProperties

            AddControl(grpI, MaterialProp.Ia, txtIa)
            AddControl(grpI, MaterialProp.Ib, txtIb)
            AddControl(grpI, MaterialProp.Ic, txtIc)
            AddControl(grpI, MaterialProp.Id, txtId)

            AddHandler EditingControls(MaterialProp.Ia).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Ib).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Ic).txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.Id).txtValue.TextChanged, AddressOf UpdateSectionProperties

            ' Recta and Rectb are bound twice, in the bar group and in the tube group, and a
            ' Dictionary holds one value per key. The handlers therefore reach each group's editor
            ' through its own field, such as ControlRectaBar, rather than through
            ' EditingControls(MaterialProp.Recta). RectThickness is bound only once, so its
            ' handler can use the key lookup.
            AddControl(grpRectBar, MaterialProp.Recta, txtRectBara)
            AddControl(grpRectBar, MaterialProp.Rectb, txtRectBarb)
            AddHandler ControlRectaBar.txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler ControlRectbBar.txtValue.TextChanged, AddressOf UpdateSectionProperties


            AddControl(grpRectTube, MaterialProp.Recta, txtRectTubea)
            AddControl(grpRectTube, MaterialProp.Rectb, txtRectTubeb)
            AddControl(grpRectTube, MaterialProp.RectThickness, txtRectThickness)
            AddHandler ControlRectaTube.txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler ControlRectbTube.txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.RectThickness).txtValue.TextChanged, AddressOf UpdateSectionProperties

            ' RoundOD is shared by the bar and tube groups in the same way, hence
            ' ControlRoundODBar here and ControlRoundODTube below. RoundID belongs only to the
            ' tube and is looked up by key.
            AddControl(grpCircularBar, MaterialProp.RoundOD, txtCircularBara)
            AddHandler ControlRoundODBar.txtValue.TextChanged, AddressOf UpdateSectionProperties

            AddControl(grpUniformCircularTube, MaterialProp.RoundOD, txtCircularTubeOD)
            AddControl(grpUniformCircularTube, MaterialProp.RoundID, txtCircularTubeID)
            AddHandler ControlRoundODTube.txtValue.TextChanged, AddressOf UpdateSectionProperties
            AddHandler EditingControls(MaterialProp.RoundID).txtValue.TextChanged, AddressOf UpdateSectionProperties

            AddControl(grpUniformGeneralSection, MaterialProp.Iyy, txtIyy)
            AddControl(grpUniformGeneralSection, MaterialProp.Izz, txtIzz)
            AddControl(grpUniformGeneralSection, MaterialProp.TorsionConstant, txtTorsionConstant)
            AddControl(grpUniformGeneralSection, MaterialProp.Area, txtArea)
            AddControl(grpUniformGeneralSection, MaterialProp.Perimeter, txtPerimeter)
            AddControl(grpUniformGeneralSection, MaterialProp.ShearFactorV, TxtShearFactorV)
            AddControl(grpUniformGeneralSection, MaterialProp.ShearFactorW, TxtShearFactorW)
            AddControl(grpUniformGeneralSection, MaterialProp.ShearCenterV, TxtShearCenterV)
            ' The last general-section value, bound to TxtShearCenterW, uses the LastGeometric
            ' key, which is why Label136 is later gated by IsEnabled(MaterialProp.LastGeometric).
            AddControl(grpUniformGeneralSection, MaterialProp.LastGeometric, TxtShearCenterW)
            ChkShearFlexibility.Checked = .Prop(MaterialProp.ShearFlexibility) <> 0.0


            ' Only Iyy and Izz redraw the general-section picture; the other general-section
            ' values do not.
            AddHandler EditingControls(MaterialProp.Iyy).txtValue.TextChanged, AddressOf UpdateGeneralSectionPicture
            AddHandler EditingControls(MaterialProp.Izz).txtValue.TextChanged, AddressOf UpdateGeneralSectionPicture
            ' This is called once with Nothing for sender and args, so the picture matches the
            ' loaded Iyy and Izz before any edit. The handler must therefore work without a
            ' sender.
            UpdateGeneralSectionPicture(Nothing, Nothing)

            AddControl(PnlStressRecovery, MaterialProp.StressRecoveryY, txty)
            AddControl(PnlStressRecovery, MaterialProp.StressRecoveryZ, txtz)


            'Set up all of the output fields
            AddValueEditorControlReadOnly(PnlSectionProperties.Controls, ControlIyyOutput, txtIyyOutput, QuantityType.LengthToTheFour, 0.0, True)
            ' The computed section outputs are read-only editors in PnlSectionProperties, each
            ' created with a quantity type and 0.0: Iyy, Izz and the torsion constant use
            ' LengthToTheFour, the area uses Area, and the two shear-centre outputs use First.
            AddValueEditorControlReadOnly(PnlSectionProperties.Controls, ControlIzzOutput, txtIzzOutput, QuantityType.LengthToTheFour, 0.0, True)
            AddValueEditorControlReadOnly(PnlSectionProperties.Controls, ControlTorsionConstantOutput, txtTorsionConstantOutput, QuantityType.LengthToTheFour, 0.0, True)
            AddValueEditorControlReadOnly(PnlSectionProperties.Controls, ControlAreaOutput, txtAreaOutput, QuantityType.Area, 0.0, True)
            AddValueEditorControlReadOnly(PnlSectionProperties.Controls, ControlShearCenterVOutput, TxtShearCenterVOutput, QuantityType.First, 0.0, True)
            AddValueEditorControlReadOnly(PnlSectionProperties.Controls, ControlShearCenterWOutput, TxtShearCenterWOutput, QuantityType.First, 0.0, True)

            ' FirstMechanical is bound again below for the tension-only group, and
            ' ThermalExpansionCoeff again for the neo-Hooke and Mooney-Rivlin groups. These keys
            ' are therefore shared by several groups.
            AddControl(grpMeIsotropic, MaterialProp.FirstMechanical, txtYoungsModulus)
            AddControl(grpMeIsotropic, MaterialProp.PoissonRatio, txtPoissonRatio)
            AddControl(grpMeIsotropic, MaterialProp.ThermalExpansionCoeff, TxtThermalExpansion)
            AddControl(grpMeIsotropic, MaterialProp.SpeedOfSound, txtSpeedOfSound)

            ' The orthotropic keys use U, V and W while the textbox names say X, Y and Z. The
            ' binding pairs U with X, V with Y and W with Z. The Poisson ratios UV, VW and WU go
            ' to boxes 1, 2 and 3, and the shear moduli UV, VW and WU go to XY, YZ and ZX.
            AddControl(grpOrthotropicSolid, MaterialProp.YoungsModulusU, txtYoungsModulusXOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.YoungsModulusV, txtYoungsModulusYOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.YoungsModulusW, txtYoungsModulusZOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.PoissonRatioUV, txtPoissonRatio1Orth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.PoissonRatioVW, txtPoissonRatio2Orth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.PoissonRatioWU, txtPoissonRatio3Orth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.ShearModulusUV, txtShearModulusXYOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.ShearModulusVW, txtShearModulusYZOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.ShearModulusWU, txtShearModulusZXOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.ThermalExpansionCoeffU, txtThermalExpXOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.ThermalExpansionCoeffV, txtThermalExpYOrth3D)
            AddControl(grpOrthotropicSolid, MaterialProp.ThermalExpansionCoeffW, txtThermalExpZOrth3D)

            ' All 21 stiffness entries share one unit selector built from C11's unit. It is
            ' aligned with the top of txtUnitLocationAniso3D and right-aligned to its right edge,
            ' so a right edge of 400 and a selector width of 80 give Left = 320.
            ControlAniso3DMatrixUnit = .Item(MaterialProp.C11).Unit.UIEditControl
            grpAnisotropicSolid.Controls.Add(ControlAniso3DMatrixUnit)
            ControlAniso3DMatrixUnit.Top = txtUnitLocationAniso3D.Top
            ControlAniso3DMatrixUnit.Left = txtUnitLocationAniso3D.Right - ControlAniso3DMatrixUnit.Width


            ' Only the upper triangle of the 6 by 6 matrix is edited, 6 + 5 + 4 + 3 + 2 + 1 = 21
            ' entries from C11 to C66. These boxes are filled from UserValue directly, and no
            ' AddControl call binds them.
            txtAniso3D11.Text = .Item(MaterialProp.C11).UserValue
            txtAniso3D12.Text = .Item(MaterialProp.C12).UserValue
            txtAniso3D13.Text = .Item(MaterialProp.C13).UserValue
            txtAniso3D14.Text = .Item(MaterialProp.C14).UserValue
            txtAniso3D15.Text = .Item(MaterialProp.C15).UserValue
            txtAniso3D16.Text = .Item(MaterialProp.C16).UserValue
            txtAniso3D22.Text = .Item(MaterialProp.C22).UserValue
            txtAniso3D23.Text = .Item(MaterialProp.C23).UserValue
            txtAniso3D24.Text = .Item(MaterialProp.C24).UserValue
            txtAniso3D25.Text = .Item(MaterialProp.C25).UserValue
            txtAniso3D26.Text = .Item(MaterialProp.C26).UserValue
            txtAniso3D33.Text = .Item(MaterialProp.C33).UserValue
            txtAniso3D34.Text = .Item(MaterialProp.C34).UserValue
            txtAniso3D35.Text = .Item(MaterialProp.C35).UserValue
            txtAniso3D36.Text = .Item(MaterialProp.C36).UserValue
            txtAniso3D44.Text = .Item(MaterialProp.C44).UserValue
            txtAniso3D45.Text = .Item(MaterialProp.C45).UserValue
            txtAniso3D46.Text = .Item(MaterialProp.C46).UserValue
            txtAniso3D55.Text = .Item(MaterialProp.C55).UserValue
            txtAniso3D56.Text = .Item(MaterialProp.C56).UserValue
            txtAniso3D66.Text = .Item(MaterialProp.C66).UserValue

            ' The compliance matrix repeats that pattern, with S11's unit and the
            ' txtUnitLocationCompliance marker.
            ControlComplianceMatrixUnit = .Item(MaterialProp.S11).Unit.UIEditControl
            grpComplianceMatrix.Controls.Add(ControlComplianceMatrixUnit)
            ControlComplianceMatrixUnit.Top = txtUnitLocationCompliance.Top
            ControlComplianceMatrixUnit.Left = txtUnitLocationCompliance.Right - ControlComplianceMatrixUnit.Width

            ' These are the same 21 upper-triangle positions, S11 to S66.
            txtS11.Text = .Item(MaterialProp.S11).UserValue
            txtS12.Text = .Item(MaterialProp.S12).UserValue
            txtS13.Text = .Item(MaterialProp.S13).UserValue
            txtS14.Text = .Item(MaterialProp.S14).UserValue
            txtS15.Text = .Item(MaterialProp.S15).UserValue
            txtS16.Text = .Item(MaterialProp.S16).UserValue
            txtS22.Text = .Item(MaterialProp.S22).UserValue
            txtS23.Text = .Item(MaterialProp.S23).UserValue
            txtS24.Text = .Item(MaterialProp.S24).UserValue
            txtS25.Text = .Item(MaterialProp.S25).UserValue
            txtS26.Text = .Item(MaterialProp.S26).UserValue
            txtS33.Text = .Item(MaterialProp.S33).UserValue
            txtS34.Text = .Item(MaterialProp.S34).UserValue
            txtS35.Text = .Item(MaterialProp.S35).UserValue
            txtS36.Text = .Item(MaterialProp.S36).UserValue
            txtS44.Text = .Item(MaterialProp.S44).UserValue
            txtS45.Text = .Item(MaterialProp.S45).UserValue
            txtS46.Text = .Item(MaterialProp.S46).UserValue
            txtS55.Text = .Item(MaterialProp.S55).UserValue
            txtS56.Text = .Item(MaterialProp.S56).UserValue
            txtS66.Text = .Item(MaterialProp.S66).UserValue


            AddControl(grpSpring, MaterialProp.SpringConstant, txtSpringConstant)
            AddControl(grpDamper, MaterialProp.DampingCoefficient, txtDampingCoeff)
            ' The tension-only group reuses the FirstMechanical key and binds LastMechanical to
            ' TxtCompressiveTensileModulusRatio, the value that Label135 later follows.
            AddControl(grpMeTensionOnly, MaterialProp.FirstMechanical, txtYoungsModulusTensionOnly)
            AddControl(grpMeTensionOnly, MaterialProp.LastMechanical, TxtCompressiveTensileModulusRatio)
            AddControl(GrpGap, MaterialProp.InitialClearance, TxtClearance)
            AddControl(GrpGap, MaterialProp.GapStiffness, TxtGapStiffness)
            AddControl(GrpGap, MaterialProp.GapForce, TxtForceAtInfinity)

            ' The gap graph is created here in code and copies TxtGapGraphLocator's location,
            ' width and tab index, so moving that textbox in the designer moves the graph.
            GapGraph = New LoadComponentGraph
            GrpGap.Controls.Add(GapGraph)
            GapGraph.Location = TxtGapGraphLocator.Location
            GapGraph.Width = TxtGapGraphLocator.Width
            GapGraph.TabIndex = TxtGapGraphLocator.TabIndex
            ' Changes to gap stiffness, gap force or the graph's own InputChanged event redraw it;
            ' clearance changes do not. One direct call then draws the loaded values.
            AddHandler EditingControls(MaterialProp.GapStiffness).txtValue.TextChanged, AddressOf UpdateGapGraph
            AddHandler EditingControls(MaterialProp.GapForce).txtValue.TextChanged, AddressOf UpdateGapGraph
            AddHandler GapGraph.InputChanged, AddressOf UpdateGapGraph
            UpdateGapGraph(Nothing, Nothing)

            AddControl(GrpSixDofSpring, MaterialProp.KU, TxtKU)
            AddControl(GrpSixDofSpring, MaterialProp.KV, TxtKV)
            AddControl(GrpSixDofSpring, MaterialProp.KW, TxtKW)
            AddControl(GrpSixDofSpring, MaterialProp.KRU, TxtKRU)
            AddControl(GrpSixDofSpring, MaterialProp.KRV, TxtKRV)
            AddControl(GrpSixDofSpring, MaterialProp.KRW, TxtKRW)


            ' Neo-Hooke and Mooney-Rivlin both bind HyperElasticC10 and HyperElasticD1, so their
            ' handlers use per-group fields such as ControlHyperelasticC10NeoHooke rather than a
            ' key lookup.
            AddControl(grpNeoHooke, MaterialProp.HyperElasticC10, txtNeoHookeC10)
            AddControl(grpNeoHooke, MaterialProp.HyperElasticD1, txtNeoHookeD1)
            AddControl(grpNeoHooke, MaterialProp.ThermalExpansionCoeff, txtThermalExpansionNeoHooke)
            AddHandler ControlHyperelasticC10NeoHooke.txtValue.TextChanged, AddressOf UpdateHyperElasticPoissonsRatio
            AddHandler ControlHyperelasticD1NeoHooke.txtValue.TextChanged, AddressOf UpdateHyperElasticPoissonsRatio


            AddControl(grpMooneyRivlin, MaterialProp.HyperElasticC10, txtMooneyRivlinC10)
            AddControl(grpMooneyRivlin, MaterialProp.HyperElasticC01, txtMooneyRivlinC01)
            AddControl(grpMooneyRivlin, MaterialProp.HyperElasticD1, txtMooneyRivlinD1)
            AddControl(grpMooneyRivlin, MaterialProp.ThermalExpansionCoeff, txtThermalExpansionMooneyRivlin)

            ' All five hyperelastic editors feed one handler, UpdateHyperElasticPoissonsRatio,
            ' which is then run once directly for the loaded values.
            AddHandler ControlHyperelasticC10MooneyRivlin.txtValue.TextChanged, AddressOf UpdateHyperElasticPoissonsRatio
            AddHandler ControlHyperelasticC01MooneyRivlin.txtValue.TextChanged, AddressOf UpdateHyperElasticPoissonsRatio
            AddHandler ControlHyperelasticD1MooneyRivlin.txtValue.TextChanged, AddressOf UpdateHyperElasticPoissonsRatio
            UpdateHyperElasticPoissonsRatio(Nothing, Nothing)


            ' FirstDensity is bound to the simple density. The mass group binds Mass, and under
            ' LastDensity it binds TxtRotationalInertia.
            AddControl(grpDensitySimple, MaterialProp.FirstDensity, txtDensitySimple)
            AddControl(GrpDensityMass, MaterialProp.Mass, TxtMass)
            AddControl(GrpDensityMass, MaterialProp.LastDensity, TxtRotationalInertia)

            ' FirstPlastic is bound in three groups (bilinear isotropic, bilinear kinematic and
            ' Ramberg-Osgood) and TangentModulus in two, so these keys are shared.
            AddControl(grpBilinearIsotropic, MaterialProp.FirstPlastic, txtYieldStrengthIsotropic)
            AddControl(grpBilinearIsotropic, MaterialProp.TangentModulus, txtTangentModulusIsotropic)
            AddControl(grpBilinearKinematic, MaterialProp.FirstPlastic, txtYieldStrengthKinematic)
            AddControl(grpBilinearKinematic, MaterialProp.TangentModulus, txtTangentModulusKinematic)

            ' The hardening-curve editor comes from the material and is laid over GroupBox6's
            ' location and size. Edits to its list text, or a change in its unit selector at index
            ' 0, rerun UpdatePlasticYoungsModulus. A read-only Pressure editor is then added to
            ' the same group.
            ControlPlasticHardening = .PlasticHardeningUiEditControl
            GrpPlasticHardeningCurve.Controls.Add(ControlPlasticHardening)
            ControlPlasticHardening.Location = GroupBox6.Location
            ControlPlasticHardening.Size = GroupBox6.Size
            AddHandler ControlPlasticHardening.txtList.TextChanged, AddressOf UpdatePlasticYoungsModulus
            AddHandler ControlPlasticHardening.GetUnitControl(0).SelectedIndexChanged, AddressOf UpdatePlasticYoungsModulus
            AddValueEditorControlReadOnly(GrpPlasticHardeningCurve.Controls, ControlPlasticYoungsModulus, TxtPlasticYoungsModulus, QuantityType.Pressure, 0.0, True)

            ' Ramberg-Osgood reuses FirstPlastic, adds its exponent, and binds LastPlastic to
            ' txtRambergAlpha.
            AddControl(grpRambergOsgood, MaterialProp.FirstPlastic, txtRambergYieldStrength)
            AddControl(grpRambergOsgood, MaterialProp.RambergOsgoodExponent, txtRambergn)
            AddControl(grpRambergOsgood, MaterialProp.LastPlastic, txtRambergAlpha)

            ' SpecificHeat is bound in both the isotropic and the orthotropic thermal groups.
            ' FirstThermal goes to txtThermalCond and LastThermal to the W conductivity.
            AddControl(grpThIsotropic, MaterialProp.SpecificHeat, txtSpecificHeatIso)
            AddControl(grpThIsotropic, MaterialProp.FirstThermal, txtThermalCond)
            AddControl(grpThOrthotropicLocal, MaterialProp.SpecificHeat, txtSpecificHeatOrth)

            AddControl(grpThOrthotropicLocal, MaterialProp.ThermalConductivityU, txtThermalCondU)
            AddControl(grpThOrthotropicLocal, MaterialProp.ThermalConductivityV, txtThermalCondV)
            AddControl(grpThOrthotropicLocal, MaterialProp.LastThermal, txtThermalCondW)

            ' The temperature-dependent conductivity and specific-heat editors come from the
            ' material and take the position and size of GroupBox1 and GroupBox2. The EM
            ' conductivity editor below uses GroupBox4 the same way.
            ControlTempDepThermalConductivity = .TempDepThermalConductivitiyUiEditControl
            grpThTempDep.Controls.Add(ControlTempDepThermalConductivity)
            ControlTempDepThermalConductivity.Location = GroupBox1.Location
            ControlTempDepThermalConductivity.Size = GroupBox1.Size

            ControlTempDepSpecificHeat = .TempDepSpecificHeatUiEditControl
            grpThTempDep.Controls.Add(ControlTempDepSpecificHeat)
            ControlTempDepSpecificHeat.Location = GroupBox2.Location
            ControlTempDepSpecificHeat.Size = GroupBox2.Size

            AddControl(grpEMResistor, MaterialProp.Resistance, txtResistance)

            ' FirstEM goes to txtPermittivity. The orthotropic group binds three diagonal
            ' permittivities and three conductivities, with LastEM as the Z conductivity.
            AddControl(grpEMIsotropic, MaterialProp.FirstEM, txtPermittivity)
            AddControl(grpEMIsotropic, MaterialProp.Conductivity, txtConductivity)
            AddControl(grpEMOrthotropic, MaterialProp.Permittivity11_U, txtPermittivityX)
            AddControl(grpEMOrthotropic, MaterialProp.Permittivity22_V, txtPermittivityY)
            AddControl(grpEMOrthotropic, MaterialProp.Permittivity33_W, txtPermittivityZ)
            AddControl(grpEMOrthotropic, MaterialProp.ConductivityU, txtConductivityX)
            AddControl(grpEMOrthotropic, MaterialProp.ConductivityV, txtConductivityY)
            AddControl(grpEMOrthotropic, MaterialProp.LastEM, txtConductivityZ)
            ' These six boxes cover the upper triangle of a 3 by 3 permittivity matrix. They take
            ' the plain .Prop numbers rather than .Item(...).UserValue, and no unit selector is
            ' placed for them. The diagonal keys are the same ones the orthotropic group binds
            ' above.
            txtPermittivity11.Text = .Prop(MaterialProp.Permittivity11_U)
            txtPermittivity12.Text = .Prop(MaterialProp.Permittivity12)
            txtPermittivity13.Text = .Prop(MaterialProp.Permittivity13)
            txtPermittivity22.Text = .Prop(MaterialProp.Permittivity22_V)
            txtPermittivity23.Text = .Prop(MaterialProp.Permittivity23)
            txtPermittivity33.Text = .Prop(MaterialProp.Permittivity33_W)
            ' One stored number sets both buttons: 0.0 selects constant strain and any nonzero
            ' value selects constant stress, so exactly one of them is checked.
            rdoEMConstantStrain.Checked = .Prop(MaterialProp.PermittivityConstantStress) = 0.0
            rdoEMConstantStress.Checked = .Prop(MaterialProp.PermittivityConstantStress) <> 0.0

            ControlTempDepConductivity = .TempDepConductivityUiEditControl
            grpEMTempDependent.Controls.Add(ControlTempDepConductivity)
            ControlTempDepConductivity.Location = GroupBox4.Location
            ControlTempDepConductivity.Size = GroupBox4.Size


            ' Von Mises has a single value, bound under FirstFailure.
            AddControl(grpFaVonMises, MaterialProp.FirstFailure, txtTensileYieldStress)

            ' Tsai-Wu binds tensile and compressive strengths in directions 1 and 2 and a shear
            ' strength, with LastFailure as the F*12 interaction value.
            AddControl(grpFaTsaiWu, MaterialProp.TensileStrength1, txtTsaiWuXT1)
            AddControl(grpFaTsaiWu, MaterialProp.CompressiveStrength1, txtTsaiWuXC1)
            AddControl(grpFaTsaiWu, MaterialProp.TensileStrength2, txtTsaiWuXT2)
            AddControl(grpFaTsaiWu, MaterialProp.CompressiveStrength2, txtTsaiWuXC2)
            AddControl(grpFaTsaiWu, MaterialProp.ShearStrength12, txtTsaiWuX12)
            AddControl(grpFaTsaiWu, MaterialProp.LastFailure, txtTsaiWuFStar12)

            ' eunits holds the unit of the most recent nonzero E-matrix entry, and each new
            ' nonzero entry is compared with it. For entries 0, a, 0, b: the first is skipped, a
            ' sets eunits, the next zero is skipped, and b is compared with a's unit.
            Dim eunits As UnitClass = Nothing
            ' A For loop over an enum steps through its underlying numbers, so this loop relies on
            ' the E-matrix members sitting consecutively in MaterialProp.
            For m = MaterialProp.FirstPiezoelectric To MaterialProp.LastPiezoE
                If .Prop(m) = 0 Then Continue For
                Dim eunit = .Item(m).Unit
                ' Every nonzero entry across FirstPiezoelectric To LastPiezoE must have an
                ' equivalent unit, because one unit selector serves the whole E matrix. This range
                ' stops at the E-matrix entries and leaves the D-matrix entries out. Zero entries
                ' are skipped, so they never cause a mismatch. A mismatch
                ' throws "E173452" and the form does not finish loading.
                If (eunits IsNot Nothing) And Not eunit.IsEquivalentTo(eunits) Then Throw New System.Exception("E173452")
                eunits = eunit
            Next
            ' If every E-matrix entry is zero, no unit was found, so the selector falls back
            ' to an ElectricFluxDensity unit.
            If eunits Is Nothing Then eunits = New UnitClass(QuantityType.ElectricFluxDensity)
            ' The selector shows the agreed unit, or the ElectricFluxDensity fallback, and is
            ' right-aligned to txteUnitLocation in the same way as the stiffness selector.
            ControlPiezoEMatrixUnit = eunits.UIEditControl
            grpPzEmatrix.Controls.Add(ControlPiezoEMatrixUnit)
            ControlPiezoEMatrixUnit.Top = txteUnitLocation.Top
            ControlPiezoEMatrixUnit.Left = txteUnitLocation.Right - ControlPiezoEMatrixUnit.Width


            ' The 18 E-matrix boxes (3 rows of 6) are filled from UserValue. txte111 reads
            ' FirstPiezoelectric and txte312 reads LastPiezoE instead of an EMatrix-named key.
            txte111.Text = .Item(MaterialProp.FirstPiezoelectric).UserValue
            txte122.Text = .Item(MaterialProp.EMatrix122).UserValue
            txte133.Text = .Item(MaterialProp.EMatrix133).UserValue
            txte112.Text = .Item(MaterialProp.EMatrix112).UserValue
            txte113.Text = .Item(MaterialProp.EMatrix113).UserValue
            txte123.Text = .Item(MaterialProp.EMatrix123).UserValue
            txte211.Text = .Item(MaterialProp.EMatrix211).UserValue
            txte222.Text = .Item(MaterialProp.EMatrix222).UserValue
            txte233.Text = .Item(MaterialProp.EMatrix233).UserValue
            txte212.Text = .Item(MaterialProp.EMatrix212).UserValue
            txte213.Text = .Item(MaterialProp.EMatrix213).UserValue
            txte223.Text = .Item(MaterialProp.EMatrix223).UserValue
            txte311.Text = .Item(MaterialProp.EMatrix311).UserValue
            txte322.Text = .Item(MaterialProp.EMatrix322).UserValue
            txte333.Text = .Item(MaterialProp.EMatrix333).UserValue
            txte312.Text = .Item(MaterialProp.LastPiezoE).UserValue
            txte313.Text = .Item(MaterialProp.EMatrix313).UserValue
            txte323.Text = .Item(MaterialProp.EMatrix323).UserValue

            ' The D-matrix selector takes its unit from FirstPiezoD alone; no equivalence loop
            ' like the E-matrix one runs over the D entries.
            ControlPiezoDMatrixUnit = .Item(MaterialProp.FirstPiezoD).Unit.UIEditControl
            grpPzDMatrix.Controls.Add(ControlPiezoDMatrixUnit)
            ControlPiezoDMatrixUnit.Top = txtdUnitLocation.Top
            ControlPiezoDMatrixUnit.Left = txtdUnitLocation.Right - ControlPiezoDMatrixUnit.Width

            ' The 18 D entries follow the same layout, with txtd111 reading FirstPiezoD and
            ' txtd312 reading LastPiezoelectric.
            txtd111.Text = .Item(MaterialProp.FirstPiezoD).UserValue
            txtd122.Text = .Item(MaterialProp.DMatrix122).UserValue
            txtd133.Text = .Item(MaterialProp.DMatrix133).UserValue
            txtd112.Text = .Item(MaterialProp.DMatrix112).UserValue
            txtd113.Text = .Item(MaterialProp.DMatrix113).UserValue
            txtd123.Text = .Item(MaterialProp.DMatrix123).UserValue
            txtd211.Text = .Item(MaterialProp.DMatrix211).UserValue
            txtd222.Text = .Item(MaterialProp.DMatrix222).UserValue
            txtd233.Text = .Item(MaterialProp.DMatrix233).UserValue
            txtd212.Text = .Item(MaterialProp.DMatrix212).UserValue
            txtd213.Text = .Item(MaterialProp.DMatrix213).UserValue
            txtd223.Text = .Item(MaterialProp.DMatrix223).UserValue
            txtd311.Text = .Item(MaterialProp.DMatrix311).UserValue
            txtd322.Text = .Item(MaterialProp.DMatrix322).UserValue
            txtd333.Text = .Item(MaterialProp.DMatrix333).UserValue
            txtd312.Text = .Item(MaterialProp.LastPiezoelectric).UserValue
            txtd313.Text = .Item(MaterialProp.DMatrix313).UserValue
            txtd323.Text = .Item(MaterialProp.DMatrix323).UserValue

            ' The keyword line is built from the upper-cased name, so a material named Steel shows
            ' "*MATERIAL,NAME=STEEL".
            TxtMaterialKeyword.Text = "*MATERIAL,NAME=" & .Name.ToUpper
            TxtCcxCustomText.Text = .CcxCustomText
            ' The custom text box is stretched to end 5 pixels above LblCcxUnits. For example, a
            ' label top of 300 and a box top of 40 give a height of 255.
            TxtCcxCustomText.Height = LblCcxUnits.Top - TxtCcxCustomText.Top - 5

            TxtLawName.Text = .RadiossLawName
            ' RadiossMatId is found by indexing the ids that RadiossWriter.FindMatIds returns for
            ' the whole model with this material's name.
            Dim MatIds = RadiossWriter.FindMatIds(Project.ModelerModel)
            RadiossMatId = MatIds(.Name)
            ' A unit id of 0 or less leaves TxtUnitId as the designer set it, and the direct
            ' TxtUnitId_TextChanged call at the end covers that case.
            If .RadiossUnitId > 0 Then TxtUnitId.Text = .RadiossUnitId.ToString
            ' The title is the name passed through RadiossWriter.Sanitize with 100 as the second
            ' argument.
            TxtMatTitle.Text = RadiossWriter.Sanitize(.Name, 100)
            TxtRadiossFieldContents.Text = .RadiossCustomText
            ' This box is stretched the same way as the CCX one, ending 5 pixels above
            ' TxtFieldGuide.
            TxtRadiossFieldContents.Height = TxtFieldGuide.Top - TxtRadiossFieldContents.Top - 5
            TxtFieldGuide.Text = RadiossWriter.FieldGuide

            'Gray out all of the controls indicating values if they don't apply to the selected element shape
            lblThickness.Enabled = IsEnabled(MaterialProp.FirstGeometric)
            ' Labels follow IsEnabled for their property independently of the selected radio
            ' button, and the plane-strain check box itself is gated the same way.
            chkPlainStrain.Enabled = IsEnabled(MaterialProp.PlaneStrain)
            Label32.Enabled = IsEnabled(MaterialProp.Iyy)
            Label29.Enabled = IsEnabled(MaterialProp.Izz)
            Label28.Enabled = IsEnabled(MaterialProp.TorsionConstant)
            Label27.Enabled = IsEnabled(MaterialProp.Area)
            Label33.Enabled = IsEnabled(MaterialProp.Perimeter)
            Label137.Enabled = IsEnabled(MaterialProp.ShearCenterV)
            Label136.Enabled = IsEnabled(MaterialProp.LastGeometric)
            ChkShearFlexibility.Enabled = IsEnabled(MaterialProp.ShearFlexibility)
            ' This runs after ChkShearFlexibility has both its Checked value from the stored flag
            ' and its Enabled value from IsEnabled.
            UpdateShearFactorsEnabled()
            lblPy.Enabled = IsEnabled(MaterialProp.StressRecoveryY)
            lblPz.Enabled = IsEnabled(MaterialProp.StressRecoveryZ)


            Label37.Enabled = IsEnabled(MaterialProp.FirstMechanical)
            Label38.Enabled = IsEnabled(MaterialProp.PoissonRatio)
            Label45.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeff)
            Label11.Enabled = IsEnabled(MaterialProp.SpeedOfSound)

            ' For the W-direction orthotropic values the editors themselves are disabled, not only
            ' their labels.
            Label47.Enabled = IsEnabled(MaterialProp.YoungsModulusW)
            EditingControls(MaterialProp.YoungsModulusW).Enabled = IsEnabled(MaterialProp.YoungsModulusW)
            Label56.Enabled = IsEnabled(MaterialProp.PoissonRatioVW)
            EditingControls(MaterialProp.PoissonRatioVW).Enabled = IsEnabled(MaterialProp.PoissonRatioVW)
            Label55.Enabled = IsEnabled(MaterialProp.PoissonRatioWU)
            EditingControls(MaterialProp.PoissonRatioWU).Enabled = IsEnabled(MaterialProp.PoissonRatioWU)
            Label54.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffU)
            EditingControls(MaterialProp.ThermalExpansionCoeffU).Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffU)
            Label60.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffV)
            EditingControls(MaterialProp.ThermalExpansionCoeffV).Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffV)
            Label59.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffW)
            EditingControls(MaterialProp.ThermalExpansionCoeffW).Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffW)
            ' Each heading label is enabled if any of its three components is. If only
            ' YoungsModulusW is disabled, Label49 stays enabled while Label47 and the W editor are
            ' grayed.
            Label49.Enabled = IsEnabled(MaterialProp.YoungsModulusU) Or IsEnabled(MaterialProp.YoungsModulusV) Or IsEnabled(MaterialProp.YoungsModulusW)
            Label46.Enabled = IsEnabled(MaterialProp.YoungsModulusU)
            Label48.Enabled = IsEnabled(MaterialProp.YoungsModulusV)
            Label57.Enabled = IsEnabled(MaterialProp.PoissonRatioUV) Or IsEnabled(MaterialProp.PoissonRatioVW) Or IsEnabled(MaterialProp.PoissonRatioWU)
            Label58.Enabled = IsEnabled(MaterialProp.PoissonRatioUV)
            Label53.Enabled = IsEnabled(MaterialProp.ShearModulusUV) Or IsEnabled(MaterialProp.ShearModulusVW) Or IsEnabled(MaterialProp.ShearModulusWU)
            Label50.Enabled = IsEnabled(MaterialProp.ShearModulusUV)
            Label52.Enabled = IsEnabled(MaterialProp.ShearModulusVW)
            Label51.Enabled = IsEnabled(MaterialProp.ShearModulusWU)
            Label61.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffU) Or IsEnabled(MaterialProp.ThermalExpansionCoeffV) Or IsEnabled(MaterialProp.ThermalExpansionCoeffW)
            Label54.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffU)
            Label60.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffV)

            Label166.Enabled = IsEnabled(MaterialProp.SpringConstant)
            lblDampingCoeff.Enabled = IsEnabled(MaterialProp.DampingCoefficient)
            Label135.Enabled = IsEnabled(MaterialProp.LastMechanical)
            LblClearance.Enabled = IsEnabled(MaterialProp.InitialClearance)
            LblGapForce.Enabled = IsEnabled(MaterialProp.GapForce)

            Label109.Enabled = IsEnabled(MaterialProp.FirstThermal)
            Label110.Enabled = IsEnabled(MaterialProp.SpecificHeat)
            lblThermalCondU.Enabled = IsEnabled(MaterialProp.ThermalConductivityU)
            lblThermalCondV.Enabled = IsEnabled(MaterialProp.ThermalConductivityV)
            lblThermalCondW.Enabled = IsEnabled(MaterialProp.LastThermal)
            lblSpecificHeatLocal.Enabled = IsEnabled(MaterialProp.SpecificHeat)
            ' The temperature-dependent specific heat is enabled only in a ThermalTransient3D
            ' analysis. For any other analysis type its label and editor are disabled regardless
            ' of IsEnabled.
            If Project.ModelerModel.AnalysisType = AnalysisTypeType.ThermalTransient3D Then
                lblTempDepCp.Enabled = True
                ControlTempDepSpecificHeat.Enabled = True
            Else
                lblTempDepCp.Enabled = False
                ControlTempDepSpecificHeat.Enabled = False
            End If

            Label36.Enabled = IsEnabled(MaterialProp.Conductivity)

            Label75.Enabled = IsEnabled(MaterialProp.FirstEM)
            Label175.Enabled = IsEnabled(MaterialProp.ConductivityU)
            Label176.Enabled = IsEnabled(MaterialProp.ConductivityV)
            Label177.Enabled = IsEnabled(MaterialProp.LastEM)
            Label132.Enabled = IsEnabled(MaterialProp.Permittivity11_U)
            Label131.Enabled = IsEnabled(MaterialProp.Permittivity22_V)
            Label130.Enabled = IsEnabled(MaterialProp.Permittivity33_W)
            ' The constant-strain and constant-stress choice is grayed as a whole group, keyed on
            ' PermittivityConstantStress.
            grpEMPermittivityType.Enabled = IsEnabled(MaterialProp.PermittivityConstantStress)

            Label164.Enabled = IsEnabled(MaterialProp.Resistance)

            ' Mats holds, in ascending order, the numbers of categories that have at least one
            ' useful type other than None: 0 geometric, 1 mechanical, 2 density, 3 plastic, 4
            ' thermal, 5 EM, 6 failure, 7 piezoelectric, 8 CCX custom, 9 Radioss custom. These
            ' numbers are used directly as Tab1 indices, so Tab1's pages must be in this order.
            Dim Mats = New Generic.List(Of Integer) 'ordered list of material tabs that are useful
            ' The None types are never tested here, so a category where only None is useful adds
            ' no tab. Both L types count for the geometric tab.
            If TypeUseful(MaterialTypeType.Plate) Or TypeUseful(MaterialTypeType.Composite) Or TypeUseful(MaterialTypeType.CSection) Or TypeUseful(MaterialTypeType.TSection) Or TypeUseful(MaterialTypeType.LSection) Or TypeUseful(MaterialTypeType.LSectionAxisAligned) Or TypeUseful(MaterialTypeType.ISection) Or TypeUseful(MaterialTypeType.RectangularBar) Or TypeUseful(MaterialTypeType.RectangularTube) Or TypeUseful(MaterialTypeType.CircularBar) Or TypeUseful(MaterialTypeType.CircularTube) Or TypeUseful(MaterialTypeType.UniformGeneralSection) Then Mats.Add(0)
            If TypeUseful(MaterialTypeType.Isotropic) Or TypeUseful(MaterialTypeType.Orthotropic) Or TypeUseful(MaterialTypeType.StiffnessMatrix) Or TypeUseful(MaterialTypeType.ComplianceMatrix) Or TypeUseful(MaterialTypeType.Spring) Or TypeUseful(MaterialTypeType.Damper) Or TypeUseful(MaterialTypeType.TensionOnly) Or TypeUseful(MaterialTypeType.Gap) Or TypeUseful(MaterialTypeType.SixDofSpring) Or TypeUseful(MaterialTypeType.NeoHooke) Or TypeUseful(MaterialTypeType.MooneyRivlin) Then Mats.Add(1)
            If TypeUseful(MaterialTypeType.SimpleDensity) Or TypeUseful(MaterialTypeType.Mass) Then Mats.Add(2)
            If TypeUseful(MaterialTypeType.BilinearIsotropicHardening) Or TypeUseful(MaterialTypeType.BilinearKinematicHardening) Or TypeUseful(MaterialTypeType.IsotropicHardeningCurve) Or TypeUseful(MaterialTypeType.KinematicHardeningCurve) Or TypeUseful(MaterialTypeType.RambergOsgood) Then Mats.Add(3)
            If TypeUseful(MaterialTypeType.IsotropicThermal) Or TypeUseful(MaterialTypeType.OrthotropicThermal) Or TypeUseful(MaterialTypeType.TempDependentThermal) Then Mats.Add(4)
            If TypeUseful(MaterialTypeType.IsotropicEM) Or TypeUseful(MaterialTypeType.OrthotropicEM) Or TypeUseful(MaterialTypeType.PermittivityMatrix) Or TypeUseful(MaterialTypeType.TempDependentEM) Or TypeUseful(MaterialTypeType.Resistor) Then Mats.Add(5)
            If TypeUseful(MaterialTypeType.VonMises) Or TypeUseful(MaterialTypeType.TsaiWu) Then Mats.Add(6)
            If TypeUseful(MaterialTypeType.EMatrix) Or TypeUseful(MaterialTypeType.DMatrix) Then Mats.Add(7)
            If TypeUseful(MaterialTypeType.CcxCustom) Then Mats.Add(8)
            If TypeUseful(MaterialTypeType.RadiossCustom) Then Mats.Add(9)

            'Default to selecting the first tab which assigns any properties.
            'If there are no properties just select the first tab.
            Dim MatsUsed = New Generic.List(Of Integer)
            ' MatsUsed keeps, in the same order, the tabs from Mats whose category the material
            ' actually sets to something other than None.
            For Each tab As Integer In Mats
                Select Case tab
                    Case 0
                        If .GeometricType <> MaterialTypeType.NoGeometricType Then MatsUsed.Add(tab)
                    Case 1
                        If .MechanicalType <> MaterialTypeType.NoMechanicalType Then MatsUsed.Add(tab)
                    Case 2
                        If .DensityType <> MaterialTypeType.NoDensityType Then MatsUsed.Add(tab)
                    Case 3
                        If .PlasticType <> MaterialTypeType.NoPlasticType Then MatsUsed.Add(tab)
                    Case 4
                        If .ThermalType <> MaterialTypeType.NoThermalType Then MatsUsed.Add(tab)
                    Case 5
                        If .EMType <> MaterialTypeType.NoEMType Then MatsUsed.Add(tab)
                    Case 6
                        If .FailureType <> MaterialTypeType.NoFailureType Then MatsUsed.Add(tab)
                    Case 7
                        If .PiezoElectricType <> MaterialTypeType.NoPiezoelectricType Then MatsUsed.Add(tab)
                    Case 8
                        If .CcxType <> MaterialTypeType.NoCcxMaterialType Then MatsUsed.Add(tab)
                    Case 9
                        If .RadiossType <> MaterialTypeType.NoRadiossMaterialType Then MatsUsed.Add(tab)
                End Select
            Next
            ' Example: Mats is 1, 2, 4 and the material has no mechanical type but does have
            ' simple density, so MatsUsed is 2 and tab 2 opens. If every category is None, tab 1,
            ' the first entry of Mats, opens. If Mats is empty, tab 0 opens.
            If MatsUsed.Count > 0 Then
                Tab1.SelectedIndex = MatsUsed(0)
            ElseIf Mats.Count > 0 Then
                Tab1.SelectedIndex = Mats(0)
            Else
                Tab1.SelectedIndex = 0
            End If
        End With
        ' These run after the With block, once every button, editor and tab is set. Setting
        ' Checked to a value it already has raises no CheckedChanged, so these are called
        ' directly. Passing Nothing means the handlers must not depend on sender or e.
        rdoGeometric_CheckedChanged(Nothing, Nothing)
        rdoMechanical_CheckedChanged(Nothing, Nothing)
        rdoDensity_CheckedChanged(Nothing, Nothing)
        rdoPlastic_CheckedChanged(Nothing, Nothing)
        rdoThermal_CheckedChanged(Nothing, Nothing)
        rdoEM_CheckedChanged(Nothing, Nothing)
        rdoFailure_CheckedChanged(Nothing, Nothing)
        rdoPiezo_CheckedChanged(Nothing, Nothing)
        rdoCcx_CheckedChanged(Nothing, Nothing)
        rdoRadioss_CheckedChanged(Nothing, Nothing)

        ' The axis-aligned box and the L dimensions got their values before these handlers were
        ' attached, so these updates are run once directly. UpdateTheta comes before
        ' UpdateSectionProperties, the same order the L-dimension events use.
        ChkLAxisAligned_CheckedChanged(Nothing, Nothing)
        UpdateTheta(Nothing, Nothing)
        UpdateSectionProperties(Nothing, Nothing)
        ' The plastic modulus output is computed here from the loaded hardening curve, since its
        ' handlers were attached only after the curve editor was filled.
        UpdatePlasticYoungsModulus(Nothing, Nothing)
        ' TxtUnitId_TextChanged is run directly because the unit id text is set only when
        ' RadiossUnitId is positive; otherwise loading raises no TextChanged for that box.
        TxtUnitId_TextChanged(Nothing, Nothing)
    End Sub

End Class
