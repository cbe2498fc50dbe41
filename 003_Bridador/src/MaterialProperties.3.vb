' Validates one material's settings against the model that uses it and returns a list of warning
' and fatal messages. ErrorCheck first walks every element reached through the material's
' components, and, for a ply material, through the composites that contain it. From that walk it
' records which elements use the material, how many elements have each shape, which
' shape/truss/ply combinations occur, and whether beams, trusses or LINE3 elements are present.
' Each combination is tested with MaterialTypeValidity, and failing categories are marked as
' already fatal. Detailed value checks then run only for categories that are unmarked and useful
' for at least one combination, so a disallowed type is not reported a second time as missing
' properties.
Imports System.Math

Partial Friend Class MaterialProperties

    ''' <summary>
    ''' Reads this material's type fields and Prop values together with model state, and sets
    ''' MaterialStiffness to Nothing for orthotropic and stiffness-matrix materials. Messages are
    ''' appended in a fixed order: category errors first, then geometric, mechanical, density,
    ''' plastic, thermal, EM and failure criteria. An unused material returns an empty list.
    ''' </summary>
    Public Function ErrorCheck(ByVal model As ModelData, ByVal componentLookup As MaterialToElement) As IEnumerable(Of ErrorMessageWithSeverity)
        Dim errList As New List(Of ErrorMessageWithSeverity)
        Dim isBeam As Boolean = False
        Dim isTruss As Boolean = False
        Dim isShell3D As Boolean = False
        ' Indexed by element id and sized by the model's element count; read only by the
        ' temperature-dependent EM check, so that it visits only the elements carrying this
        ' material.
        Dim elemsWithMaterial As New ArrayDictionary(Of Boolean)(model.NumElements)
        ' Element counts keyed by shape value; later code reads shape codes 3 to 6, which the
        ' shell-thickness message counts as shell elements.
        Dim shapeCount As New ArrayDictionary(Of Integer)(14)
        ' Used as a set: the stored 0 is never read, so repeated combinations collapse to one key
        ' and each distinct combination is validated once.
        Dim shapesAndTrussOrPlyWithMaterial As New Dictionary(Of ShapeAndTrussOrPly, Integer)
        ' Histogram by element shape, truss flag and ply
        For Each comp In componentLookup.ComponentIdsOfMaterial(Me)
            For Each j In componentLookup.ElemIdsOfComponent(comp)
                ' Shape and truss flag come from the mesh element, while the beam test below asks
                ' the model's element, so both views of element j are consulted.
                Dim shape = model.Mesh.Element(j).Shape
                Dim truss = model.Mesh.Element(j).Truss
                ' A line element counts as a beam only when its element property says beam; any
                ' other element with the truss flag, including a non-line one, sets isTruss
                ' instead.
                If ElementWrapper.IsLine(shape) AndAlso model.Element(j).IsBeam() Then
                    isBeam = True
                ElseIf truss Then
                    isTruss = True
                End If
                ' One LINE3 element is enough to set isShell3D, which is then passed to every
                ' MaterialPropertyValidity call below.
                If shape = ShapeType.LINE3 Then
                    isShell3D = True
                End If
                elemsWithMaterial(j) = True ' Element has this material
                ' Example: two components with 3 and 2 elements of the same shape give
                ' shapeCount(shape) = 5, but only one key in the combination set if their truss
                ' flags match.
                shapeCount(shape) += 1
                shapesAndTrussOrPlyWithMaterial(New ShapeAndTrussOrPly(shape, truss)) = 0 ' An element with this material has this shape and truss flag
            Next
        Next
        ' Clearing these flags disables every later beam/truss check (general-section beam checks,
        ' tension-only on beams, missing geometric type, beam/truss density) for non-mechanical
        ' models and for spring, damper and gap materials.
        If (Not model.IsMechanical() Or IsSpring6DofSpringDamperGap) Then
            isBeam = False ' No checks on beam/truss because they only matter for mechanical analyses
            isTruss = False
        End If
        ' Composite propeties aren't associated with a component, but composites can only be component shells
        Dim isComposite As Boolean = False ' Thermal stress not allowed on composites
        ' For a ply material, CompositesOfPly yields the composite materials that contain it; a
        ' single element in any component of any such composite is enough to mark the ply as used.
        For Each c In componentLookup.CompositesOfPly(Me)
            For Each comp In componentLookup.ComponentIdsOfMaterial(c)
                Dim elemsWithComp = componentLookup.ElemIdsOfComponent(comp)
                If elemsWithComp.Count > 0 Then
                    isComposite = True
                End If
            Next
        Next
        If isComposite Then
            ' The ply entry lets a material used only as a ply be checked even though no component
            ' points to it directly; its Ply flag flips the ShapeAllowed test in the loop below.
            shapesAndTrussOrPlyWithMaterial(New ShapeAndTrussOrPly(True)) = 0 ' Composite material is assigned to ply and it doesn't matter with which shape
        End If

        ' An empty set means no element reaches this material directly or through a composite, so
        ' an unused material yields no messages.
        If shapesAndTrussOrPlyWithMaterial.Count = 0 Then
            Return errList ' no error
        End If
        ' Used as a set of categories; the stored 0 is ignored, and once any combination marks a
        ' category, it stays marked for the rest of the method.
        Dim categoriesWithFatalErrors As New Dictionary(Of CategoryType, Integer) ' Category (not material property, but the high-level categories thermal, mechanical, etc.) with fatal error shouldn't be checked
        For Each shapeAndTruss In shapesAndTrussOrPlyWithMaterial.Keys
            ' Not (A Xor P) skips the entry when A equals P: a non-ply entry is checked only when
            ' its shape is allowed in the model, and a ply entry only when ShapeAllowed returns
            ' False for its shape.
            If Not (model.ShapeAllowed(shapeAndTruss.Shape) Xor shapeAndTruss.Ply) Then Continue For
            ' The geometric test is the only Allowed call here that receives the model itself;
            ' every other call passes Nothing.
            If Not MaterialTypeValidity.Allowed(_GeometricType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, model) Then categoriesWithFatalErrors(CategoryType.geometric) = 0
            ' When the geometric type is Composite, validity is not consulted for the other
            ' categories: any category set to something other than its "No" type is marked fatal
            ' outright.
            If _GeometricType = MaterialTypeType.Composite Then ' Composite material is allowed to have no geometric material, but the others must have the same type
                If _MechanicalType <> MaterialTypeType.NoMechanicalType Then categoriesWithFatalErrors(CategoryType.mechanical) = 0
                If _DensityType <> MaterialTypeType.NoDensityType Then categoriesWithFatalErrors(CategoryType.Density) = 0
                If _PlasticType <> MaterialTypeType.NoPlasticType Then categoriesWithFatalErrors(CategoryType.Plastic) = 0
                If _ThermalType <> MaterialTypeType.NoThermalType Then categoriesWithFatalErrors(CategoryType.thermal) = 0
                If _EMType <> MaterialTypeType.NoEMType Then categoriesWithFatalErrors(CategoryType.EM) = 0
                If _FailureType <> MaterialTypeType.NoFailureType Then categoriesWithFatalErrors(CategoryType.FailureCriteria) = 0
                If _PiezoElectricType <> MaterialTypeType.NoPiezoelectricType Then categoriesWithFatalErrors(CategoryType.Piezoelectric) = 0
                If _CcxType <> MaterialTypeType.NoCcxMaterialType Then categoriesWithFatalErrors(CategoryType.Ccx) = 0
                If _RadiossType <> MaterialTypeType.NoRadiossMaterialType Then categoriesWithFatalErrors(CategoryType.Radioss) = 0
            ElseIf _CcxType = MaterialTypeType.CcxCustom Then
                ' CCX custom will not be checked
                If _MechanicalType <> MaterialTypeType.NoMechanicalType Then categoriesWithFatalErrors(CategoryType.mechanical) = 0
                ' Together with the mechanical line above, this applies the same rule as the
                ' Composite branch to a CcxCustom material, except that the Ccx category is exempt
                ' here; the Ccx type still faces the Allowed test after this block.
                If _DensityType <> MaterialTypeType.NoDensityType Then categoriesWithFatalErrors(CategoryType.Density) = 0
                If _PlasticType <> MaterialTypeType.NoPlasticType Then categoriesWithFatalErrors(CategoryType.Plastic) = 0
                If _ThermalType <> MaterialTypeType.NoThermalType Then categoriesWithFatalErrors(CategoryType.thermal) = 0
                If _EMType <> MaterialTypeType.NoEMType Then categoriesWithFatalErrors(CategoryType.EM) = 0
                If _FailureType <> MaterialTypeType.NoFailureType Then categoriesWithFatalErrors(CategoryType.FailureCriteria) = 0
                If _PiezoElectricType <> MaterialTypeType.NoPiezoelectricType Then categoriesWithFatalErrors(CategoryType.Piezoelectric) = 0
                If _RadiossType <> MaterialTypeType.NoRadiossMaterialType Then categoriesWithFatalErrors(CategoryType.Radioss) = 0
            ElseIf _RadiossType = MaterialTypeType.RadiossCustom Then
                ' Radioss custom will not be checked
                If _MechanicalType <> MaterialTypeType.NoMechanicalType Then categoriesWithFatalErrors(CategoryType.mechanical) = 0
                ' Same rule for a RadiossCustom material, with the Radioss category exempt; the
                ' Radioss type is still tested with Allowed after this block.
                If _DensityType <> MaterialTypeType.NoDensityType Then categoriesWithFatalErrors(CategoryType.Density) = 0
                If _PlasticType <> MaterialTypeType.NoPlasticType Then categoriesWithFatalErrors(CategoryType.Plastic) = 0
                If _ThermalType <> MaterialTypeType.NoThermalType Then categoriesWithFatalErrors(CategoryType.thermal) = 0
                If _EMType <> MaterialTypeType.NoEMType Then categoriesWithFatalErrors(CategoryType.EM) = 0
                If _FailureType <> MaterialTypeType.NoFailureType Then categoriesWithFatalErrors(CategoryType.FailureCriteria) = 0
                If _PiezoElectricType <> MaterialTypeType.NoPiezoelectricType Then categoriesWithFatalErrors(CategoryType.Piezoelectric) = 0
                If _CcxType <> MaterialTypeType.NoCcxMaterialType Then categoriesWithFatalErrors(CategoryType.Ccx) = 0
            Else
                ' Ordinary materials: each category's type is tested on its own for this
                ' shape/truss/ply combination, so one failing combination is enough to mark the
                ' category.
                If Not MaterialTypeValidity.Allowed(_MechanicalType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.mechanical) = 0
                If Not MaterialTypeValidity.Allowed(_DensityType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.Density) = 0
                If Not MaterialTypeValidity.Allowed(_PlasticType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.Plastic) = 0
                If Not MaterialTypeValidity.Allowed(_ThermalType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.thermal) = 0
                If Not MaterialTypeValidity.Allowed(_EMType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.EM) = 0
                If Not MaterialTypeValidity.Allowed(_FailureType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.FailureCriteria) = 0
                If Not MaterialTypeValidity.Allowed(_PiezoElectricType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.Piezoelectric) = 0
            End If
            ' Ccx and Radioss types are tested for every combination, whichever branch above ran,
            ' including the Composite and custom branches.
            If Not MaterialTypeValidity.Allowed(_CcxType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.Ccx) = 0
            If Not MaterialTypeValidity.Allowed(_RadiossType, model.AnalysisType, model.Solver, shapeAndTruss.Shape, shapeAndTruss.Truss, shapeAndTruss.Ply, Nothing) Then categoriesWithFatalErrors(CategoryType.Radioss) = 0
            ' Applies when the solver is internal, or when it is CCX with no Ccx material type;
            ' under these solvers a spring, 6 DOF spring, damper or gap material must have neither
            ' a density type nor a geometric type.
            If model.Solver = SolverType.Internal Or (model.Solver = SolverType.CCX And _CcxType = MaterialTypeType.NoCcxMaterialType) Then
                If IsSpring6DofSpringDamperGap Then
                    If _DensityType <> MaterialTypeType.NoDensityType Then categoriesWithFatalErrors(CategoryType.Density) = 0
                    If _GeometricType <> MaterialTypeType.NoGeometricType Then categoriesWithFatalErrors(CategoryType.geometric) = 0
                End If
            End If
            ' Radioss without a Radioss material type and without Composite geometry: spring-like
            ' materials need Mass density and no geometric type, while others need a mechanical
            ' type and SimpleDensity. For example, an isotropic material with NoDensityType marks
            ' Density fatal.
            If model.Solver = SolverType.Radioss And (_RadiossType = MaterialTypeType.NoRadiossMaterialType And Not (GeometricType = MaterialTypeType.Composite)) Then
                If IsSpring6DofSpringDamperGap Then
                    If _DensityType <> MaterialTypeType.Mass Then categoriesWithFatalErrors(CategoryType.Density) = 0
                    If _GeometricType <> MaterialTypeType.NoGeometricType Then categoriesWithFatalErrors(CategoryType.geometric) = 0
                Else
                    If _MechanicalType = MaterialTypeType.NoMechanicalType Then categoriesWithFatalErrors(CategoryType.mechanical) = 0
                    If _DensityType <> MaterialTypeType.SimpleDensity Then categoriesWithFatalErrors(CategoryType.Density) = 0
                End If
            End If
        Next
        ' GenerateCategoryError turns the marked categories into messages, using shapeCount as
        ' well; each message is copied into errList as a new object with the same text and
        ' severity.
        For Each err As ErrorMessageWithSeverity In GenerateCategoryError(categoriesWithFatalErrors, model, shapeCount)
            errList.Add(New ErrorMessageWithSeverity(err.Message, err.Severity))
        Next

        ' Geometric 
        If Not categoriesWithFatalErrors.ContainsKey(CategoryType.geometric) And MaterialTypeValidity.UsefulForAny(GeometricType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then ' don't report an error because an error was already reported by checking the allowed type combinations.
            ' Shell thickness check (< 10e-6)
            If GeometricType = MaterialTypeType.Plate AndAlso model.Solver = SolverType.Internal And model.Is3D Then
                ' Applies only to Plate geometry with the internal solver in a 3D model. It
                ' compares the value returned by CalcProp, not the raw Prop, against 0.00001, and
                ' produces a warning only. Like every geometric check, it runs only when the
                ' geometric category is unmarked and the type is useful for some combination.
                If CalcProp(MaterialProp.FirstGeometric, False) <= 0.00001 Then
                    errList.Add(New ErrorMessageWithSeverity("Shell thickness is less than 10μm which may cause numerical error.", ErrorSeverity.Warning))
                End If
            End If

            ' Equal diameters are fatal too; for example, OD 10 with ID 10 fails.
            If GeometricType = MaterialTypeType.CircularTube AndAlso Prop(MaterialProp.RoundOD) <= Prop(MaterialProp.RoundID) Then
                errList.Add(New ErrorMessageWithSeverity("Circular tube OD is less than or equal to ID.", ErrorSeverity.Fatal))
            End If

            ' General section
            If GeometricType = MaterialTypeType.UniformGeneralSection Then
                ' A nonzero ShearFlexibility means the option is on. If it is not useful, only a
                ' warning is given; otherwise each shear factor must lie in (0, 1]: 0 or less is
                ' fatal, above 1 is a warning. For example, 1.2 gives a warning and 0 is fatal.
                If Prop(MaterialProp.ShearFlexibility) <> 0.0 Then
                    If Not MaterialPropertyValidity.Useful(MaterialProp.ShearFlexibility, model.AnalysisType, model.Solver, isShell3D) Then
                        errList.Add(New ErrorMessageWithSeverity("Shear flexibility is turned on but is ignored for this analysis type and solver.", ErrorSeverity.Warning))
                    Else
                        For Each propId In {MaterialProp.ShearFactorV, MaterialProp.ShearFactorW}
                            If Prop(propId) <= 0.0 Or Prop(propId) > 1.0 Then
                                Dim err = ErrorSeverity.Warning
                                If Prop(propId) <= 0.0 Then err = ErrorSeverity.Fatal
                                errList.Add(New ErrorMessageWithSeverity("The geometric material property """ & PropDisplayName(propId) & """ is " & Prop(propId) & ". It should be greater than 0 and no more than 1.", err))
                            End If
                        Next
                    End If
                End If
                ' Uses isBeam, so these checks disappear for non-mechanical models and spring-type
                ' materials; a zero value counts as unspecified, and Iyy is required only in 3D
                ' models.
                If isBeam Then
                    If model.Is3D AndAlso Prop(MaterialProp.Iyy) = 0.0 Then
                        errList.Add(New ErrorMessageWithSeverity("The geometric material property """ & PropDisplayName(MaterialProp.Iyy) & """ is not specified.", ErrorSeverity.Warning))
                    End If
                    If Prop(MaterialProp.Izz) = 0.0 Then
                        errList.Add(New ErrorMessageWithSeverity("The geometric material property """ & PropDisplayName(MaterialProp.Izz) & """ is not specified.", ErrorSeverity.Warning))
                    End If
                    If Prop(MaterialProp.Perimeter) = 0.0 AndAlso MaterialPropertyValidity.Useful(MaterialProp.Perimeter, model.AnalysisType, model.Solver, isShell3D) Then
                        errList.Add(New ErrorMessageWithSeverity("The geometric material property """ & PropDisplayName(MaterialProp.Perimeter) & """ is not specified.", ErrorSeverity.Warning))
                    End If
                    ' Either offset component being nonzero triggers this check. At most one of
                    ' the two warnings is added: the ignored warning unless the solver is
                    ' internal, the model is 3D and the offset is useful, otherwise the Wagner
                    ' warning when stress stiffening applies.
                    If Prop(MaterialProp.ShearCenterV) <> 0 Or Prop(MaterialProp.LastGeometric) <> 0 Then ' Shear center offset is currently only applied to 3D beams in the internal solver. Warn in all other cases.
                        If model.Solver <> SolverType.Internal OrElse Not model.Is3D OrElse Not MaterialPropertyValidity.Useful(MaterialProp.ShearCenterV, model.AnalysisType, model.Solver, isShell3D) Then
                            errList.Add(New ErrorMessageWithSeverity("The shear center offset from the centroid is ignored for beams in this analysis type and solver.", ErrorSeverity.Warning))
                        ElseIf model.StressStiffnessApply Then
                            errList.Add(New ErrorMessageWithSeverity(WagnerEffectMessage, ErrorSeverity.Warning)) ' Warn user about the Wagner effect when stress stiffening is active
                        End If
                    End If
                End If
            End If

            ' Composite
            If GeometricType = MaterialTypeType.Composite Then
                ' Zero plies and more than 40 plies are both fatal; with zero plies the per-ply
                ' loop below does not run.
                If NumberOfPlies = 0 Then
                    errList.Add(New ErrorMessageWithSeverity("Composite has no plies.", ErrorSeverity.Fatal))
                End If
                If NumberOfPlies > 40 Then
                    errList.Add(New ErrorMessageWithSeverity("Too many plies. Is " + NumberOfPlies.ToString + ". The maximum allowed is " + (40).ToString + ".", ErrorSeverity.Fatal))
                End If
                ' Plies are numbered from 1. A single ply can get both a fatal missing-material
                ' message and a zero-thickness warning.
                For ple = 1 To NumberOfPlies
                    If PlyMaterial(ple) Is Nothing Then
                        errList.Add(New ErrorMessageWithSeverity("Ply " + ple.ToString + " has no material specified.", ErrorSeverity.Fatal))
                    End If
                    If ThickNessPlyOrNot(ple) = 0 Then
                        errList.Add(New ErrorMessageWithSeverity("Ply " + ple.ToString + " has zero thickness.", ErrorSeverity.Warning))
                    End If
                Next
            End If

            ' This combination is fatal only with the internal solver; for other solvers it is not
            ' reported here.
            If model.Solver = SolverType.Internal AndAlso GeometricType = MaterialTypeType.Composite AndAlso model.StressStiffening Then
                errList.Add(New ErrorMessageWithSeverity("The geometric material type ""Composite"" is not allowed together with stress stiffening.", ErrorSeverity.Fatal))
            End If

            ' VB gives And higher precedence than Or, so the trailing CodeAster test applies only
            ' to Nonlinear3D; the other listed 3D analysis types qualify with any solver.
            If Not IsSpring6DofSpringDamperGap And (GeometricType = MaterialTypeType.CSection Or GeometricType = MaterialTypeType.TSection Or GeometricType = MaterialTypeType.LSection Or GeometricType = MaterialTypeType.LSectionAxisAligned) And (model.AnalysisType = AnalysisTypeType.Static3D Or model.AnalysisType = AnalysisTypeType.Eigen3D Or model.AnalysisType = AnalysisTypeType.Buckling3D Or model.AnalysisType = AnalysisTypeType.DynResp3D Or model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Or model.AnalysisType = AnalysisTypeType.Nonlinear3D And model.Solver = SolverType.CodeAster) Then
                ' A beam with a non-internal solver gets the coupling caution; a beam with the
                ' internal solver gets the Wagner warning only when stress stiffening applies;
                ' non-beams get neither.
                If isBeam AndAlso model.Solver <> SolverType.Internal Then
                    errList.Add(New ErrorMessageWithSeverity("Caution: Non-symmetric beam shapes (C, T, L) do not model bending-twisting coupling due to offset of shear center from centroid.", ErrorSeverity.Warning)) ' Warn user about inaccuracy due to not considering the bending-twist coupling
                ElseIf isBeam AndAlso model.StressStiffnessApply Then
                    errList.Add(New ErrorMessageWithSeverity(WagnerEffectMessage, ErrorSeverity.Warning)) ' Warn user about the Wagner effect when stress stiffening is active
                End If
            End If

            ' Check all properties that are required by the solver etc.
            For propId = MaterialProp.FirstGeometric To MaterialProp.LastGeometric
                ' A zero value counts as not specified, and Required decides whether that matters
                ' for this analysis, solver and type. ShearFlexibility is reported only when beams
                ' use the material, and it gets its own message.
                If Prop(propId) = 0 AndAlso MaterialPropertyValidity.Required(propId, model.AnalysisType, model.Solver, GeometricType, MechanicalType, PlasticType, isShell3D) Then
                    If propId <> MaterialProp.ShearFlexibility OrElse isBeam Then ' Shear flexibility must be specified only for beams.
                        Dim noteOnShellThickness As String = ""
                        ' For the first geometric property in 3D models, the message adds the
                        ' count of elements with shape codes 3 to 6; for example, 4 such elements
                        ' produce the NThings text for 4 shell elements.
                        If propId = MaterialProp.FirstGeometric And model.Is3D Then
                            Dim countElementsWithShellMaterial = shapeCount(3) + shapeCount(4) + shapeCount(5) + shapeCount(6)
                            If countElementsWithShellMaterial > 0 Then
                                noteOnShellThickness = " It is required because this material is used by " & CommonUtilities.NThings(countElementsWithShellMaterial, "shell element") & "."
                            End If
                        End If
                        If propId = MaterialProp.ShearFlexibility Then
                            errList.Add(New ErrorMessageWithSeverity("Shear flexibility must be turned on for this solver.", ErrorSeverity.Fatal))
                        Else
                            errList.Add(New ErrorMessageWithSeverity("The geometric material property """ & PropDisplayName(propId) & """ is not specified." & noteOnShellThickness, ErrorSeverity.Fatal))
                        End If
                    End If
                End If
            Next
        End If


        ' Mechanical
        If Not categoriesWithFatalErrors.ContainsKey(CategoryType.mechanical) And MaterialTypeValidity.UsefulForAny(MechanicalType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then ' don't report an error because an error was already reported by checking the allowed type combinations.
            ' Poisson's ratio must lie in the open interval (-1, 0.5): 0.3 passes, while exactly
            ' 0.5 or exactly -1 is fatal. This check also runs only when the mechanical category
            ' is unmarked and useful for some combination.
            If MechanicalType = MaterialTypeType.Isotropic AndAlso (Prop(MaterialProp.PoissonRatio) <= -1.0 Or Prop(MaterialProp.PoissonRatio) >= 0.5) Then
                errList.Add(New ErrorMessageWithSeverity("Poisson's ratio is " & Prop(MaterialProp.PoissonRatio) & ". It must be greater than -1 and less than 0.5.", ErrorSeverity.Fatal))
            End If
            ' For a composite ply, the isotropic check tests only the single expansion
            ' coefficient; the orthotropic check further down tests the U, V and W coefficients.
            If isComposite AndAlso MechanicalType = MaterialTypeType.Isotropic AndAlso Prop(MaterialProp.ThermalExpansionCoeff) <> 0.0 Then
                errList.Add(New ErrorMessageWithSeverity("Thermal expansion coefficient is nonzero on a composite ply material. Thermal stress is not allowed on composites.", ErrorSeverity.Fatal))
            End If

            If MechanicalType = MaterialTypeType.Orthotropic Then
                ' MaterialStiffness is set to Nothing before ElasticityTensorSolid is evaluated; a
                ' failed positive-definiteness test is only a warning.
                MaterialStiffness = Nothing
                If Not ElasticityTensorSolid().Matrix.PositiveDefinite() Then
                    errList.Add(New ErrorMessageWithSeverity("Material stiffness matrix is not positive definite. Poisson's ratios may be too large.", ErrorSeverity.Warning))
                End If
            End If
            If model.Solver = SolverType.CCX Then
                ' Applies only to ply materials under CCX; a zero E3 is a warning, not fatal.
                If isComposite AndAlso MechanicalType = MaterialTypeType.Orthotropic AndAlso Prop(MaterialProp.YoungsModulusW) = 0 Then
                    errList.Add(New ErrorMessageWithSeverity("Composite ply material has E3 = 0. The CCX solver may fail with a small value of E3.", ErrorSeverity.Warning))
                End If
            End If
            ' Requires the internal solver, a 2D model and at least one element of shape codes 3
            ' to 6; a nonzero U or V expansion coefficient then gives a warning.
            If model.Solver = SolverType.Internal And model.Is2D AndAlso (shapeCount(3) > 0 Or shapeCount(4) > 0 Or shapeCount(5) > 0 Or shapeCount(6) > 0) AndAlso (Prop(MaterialProp.ThermalExpansionCoeffU) <> 0.0 Or Prop(MaterialProp.ThermalExpansionCoeffV) <> 0.0) Then
                errList.Add(New ErrorMessageWithSeverity("Thermal expansion coefficients can not be used with orthotropic material on 2D membrane elements with the internal solver.", ErrorSeverity.Warning))
            End If
            ' A nonzero PlaneStrain value is treated as the option being on; combined with
            ' orthotropic material on shapes 3 to 6, this is fatal in any model dimension.
            If Prop(MaterialProp.PlaneStrain) <> 0.0 AndAlso (shapeCount(3) > 0 Or shapeCount(4) > 0 Or shapeCount(5) > 0 Or shapeCount(6) > 0) AndAlso MechanicalType = MaterialTypeType.Orthotropic Then
                errList.Add(New ErrorMessageWithSeverity("Orthotropic materials can not be used with plane strain membrane elements.", ErrorSeverity.Fatal))
            End If
            If isComposite AndAlso MechanicalType = MaterialTypeType.Orthotropic AndAlso (Prop(MaterialProp.ThermalExpansionCoeffU) <> 0.0 Or Prop(MaterialProp.ThermalExpansionCoeffV) <> 0.0 Or Prop(MaterialProp.ThermalExpansionCoeffW) <> 0.0) Then
                errList.Add(New ErrorMessageWithSeverity("Thermal expansion coefficient is nonzero on a composite ply material. Thermal stress is not allowed on composites.", ErrorSeverity.Fatal))
            End If
            ' Handled like the orthotropic case: MaterialStiffness is cleared first, and a failure
            ' is only a warning.
            If MechanicalType = MaterialTypeType.StiffnessMatrix Then
                MaterialStiffness = Nothing
                If Not ElasticityTensorSolid().Matrix.PositiveDefinite() Then
                    errList.Add(New ErrorMessageWithSeverity("Material stiffness matrix is not positive definite.", ErrorSeverity.Warning))
                End If
            End If
            ' The compliance matrix is tested directly through ComplianceMatrix, with no stiffness
            ' reset.
            If MechanicalType = MaterialTypeType.ComplianceMatrix AndAlso Not ComplianceMatrix().PositiveDefinite() Then
                errList.Add(New ErrorMessageWithSeverity("Compliance matrix is not positive definite.", ErrorSeverity.Warning))
            End If
            ' Mode superposition rules out dampers entirely, whatever the solver.
            If MechanicalType = MaterialTypeType.Damper AndAlso model.ModalResponse Then
                errList.Add(New ErrorMessageWithSeverity("Damper is not allowed with the mode superposition method.", ErrorSeverity.Fatal))
            End If
            If MechanicalType = MaterialTypeType.Damper AndAlso Not MaterialTypeValidity.UsefulForAny(MechanicalType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then
                errList.Add(New ErrorMessageWithSeverity("The mechanical material type ""Damper"" has no effect with this analysis type.", ErrorSeverity.Warning))
            End If
            ' Tension-only material on a beam is fatal. The compressive-to-tensile ratio may be
            ' any value of 0 or more under code_aster, but must be exactly 0 elsewhere; for
            ' example, 0.5 passes under code_aster and is fatal with other solvers.
            If MechanicalType = MaterialTypeType.TensionOnly Then
                If isBeam Then
                    errList.Add(New ErrorMessageWithSeverity("Tension only material is applied to a beam element. It is only allowed on truss elements. Turn on Element properties -> Truss for all elements using this material.", ErrorSeverity.Fatal))
                End If
                If model.Solver = SolverType.CodeAster Then
                    If Prop(MaterialProp.LastMechanical) < 0.0 Then
                        errList.Add(New ErrorMessageWithSeverity("Compressive-to-tensile modulus ratio is " & Prop(MaterialProp.LastMechanical) & ". It must not be negative.", ErrorSeverity.Fatal))
                    End If
                Else
                    If Prop(MaterialProp.LastMechanical) <> 0.0 Then
                        errList.Add(New ErrorMessageWithSeverity("Compressive-to-tensile modulus ratio is " & Prop(MaterialProp.LastMechanical) & ". It must be 0.", ErrorSeverity.Fatal))
                    End If
                End If
            End If
            ' Beam and truss elements with isotropic or tension-only mechanics need a geometric
            ' type; since isBeam and isTruss were cleared earlier, this never fires for
            ' non-mechanical models.
            If (isBeam Or isTruss) AndAlso (MechanicalType = MaterialTypeType.Isotropic Or MechanicalType = MaterialTypeType.TensionOnly) AndAlso GeometricType = MaterialTypeType.NoGeometricType Then
                errList.Add(New ErrorMessageWithSeverity("The mechanical material type is " & GetTypeNameMech() & " which must be used with a geometric material type.", ErrorSeverity.Fatal))
            End If
            ' Gap rules depend on the solver. The internal solver needs a non-negative closed
            ' stiffness plus zero clearance and zero open force. code_aster needs the same
            ' stiffness and force but allows clearance. Other solvers are not checked here.
            If MechanicalType = MaterialTypeType.Gap Then
                If model.Solver = SolverType.Internal Then
                    If Prop(MaterialProp.GapStiffness) < 0 Then
                        errList.Add(New ErrorMessageWithSeverity("Stiffness of closed gap is negative. It must be positive with the internal solver.", ErrorSeverity.Fatal))
                    End If
                    If Prop(MaterialProp.InitialClearance) <> 0 Then
                        errList.Add(New ErrorMessageWithSeverity("Gap initial clearance is " & Me(MaterialProp.InitialClearance).ToString & ". It must be 0 with the internal solver.", ErrorSeverity.Fatal))
                    End If
                    If Prop(MaterialProp.GapForce) <> 0 Then
                        errList.Add(New ErrorMessageWithSeverity("Force of open gap is " & Me(MaterialProp.GapForce).ToString & ". It must be 0 with the internal solver.", ErrorSeverity.Fatal))
                    End If
                End If
                If model.Solver = SolverType.CodeAster Then
                    If Prop(MaterialProp.GapStiffness) < 0 Then
                        errList.Add(New ErrorMessageWithSeverity("Stiffness of closed gap is negative. It must be positive with the code_aster solver.", ErrorSeverity.Fatal))
                    End If
                    If Prop(MaterialProp.GapForce) <> 0 Then
                        errList.Add(New ErrorMessageWithSeverity("Force of open gap is " & Me(MaterialProp.GapForce).ToString & ". It must be 0 with the code_aster solver.", ErrorSeverity.Fatal))
                    End If
                End If
            End If
            ' This warning applies only to plain springs under code_aster in a nonlinear 3D
            ' analysis.
            If MechanicalType = MaterialTypeType.Spring AndAlso model.Solver = SolverType.CodeAster AndAlso model.AnalysisType = AnalysisTypeType.Nonlinear3D Then
                errList.Add(New ErrorMessageWithSeverity("For small strains because the relationship between force and displacement may be nonlinear.", ErrorSeverity.Warning))
            End If
            ' Under CCX, any nonzero rotational stiffness on a 6 DOF spring is fatal;
            ' translational stiffnesses are not checked here.
            If MechanicalType = MaterialTypeType.SixDofSpring AndAlso model.Solver = SolverType.CCX AndAlso (HasProp(MaterialProp.KRU) Or HasProp(MaterialProp.KRV) Or HasProp(MaterialProp.KRW)) Then
                errList.Add(New ErrorMessageWithSeverity("Rotational stiffness on 6 DOF spring is non-zero. They must be zero with the CCX solver.", ErrorSeverity.Fatal))
            End If

            ' This is the general missing-value sweep over the mechanical property range; a zero
            ' value is flagged only where Required says the property is needed.
            For propId = MaterialProp.FirstMechanical To MaterialProp.LastMechanical
                If Prop(propId) = 0 AndAlso MaterialPropertyValidity.Required(propId, model.AnalysisType, model.Solver, MechanicalType, MechanicalType, PlasticType, isShell3D) Then
                    errList.Add(New ErrorMessageWithSeverity("The mechanical material property """ & PropDisplayName(propId) & """ is not specified.", ErrorSeverity.Fatal))
                End If
            Next
        End If

        ' Density
        If Not categoriesWithFatalErrors.ContainsKey(CategoryType.Density) And MaterialTypeValidity.UsefulForAny(DensityType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then ' don't report an error because an error was already reported by checking the allowed type combinations.
            ' Only eigen and dynamic-response analyses with beam or truss elements warn on zero
            ' density, because isBeam and isTruss may have been cleared above.
            If (model.AnalysisType = AnalysisTypeType.Eigen3D Or model.AnalysisType = AnalysisTypeType.DynResp2D Or model.AnalysisType = AnalysisTypeType.DynResp3D Or model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D) AndAlso (isBeam Or isTruss) AndAlso Prop(MaterialProp.FirstDensity) = 0.0 Then
                errList.Add(New ErrorMessageWithSeverity(CommonUtilities.Capitalize(PropDisplayName(MaterialProp.FirstDensity)) & " is not specified.", ErrorSeverity.Warning))
            End If
            ' For complex acoustic models, zero density is a warning rather than fatal.
            If model.IsComplexAcoustic AndAlso Prop(MaterialProp.FirstDensity) = 0 Then
                errList.Add(New ErrorMessageWithSeverity(CommonUtilities.Capitalize(PropDisplayName(MaterialProp.FirstDensity)) & " is not specified. It must be non-zero for impedance to be effective.", ErrorSeverity.Warning))
            End If
            ' Under Radioss with Mass density, a spring or damper with zero mass is fatal. A 6 DOF
            ' spring gets a warning when all six stiffnesses are zero; the text depends on whether
            ' any mass or inertia is set. If any stiffness is set, no message is given.
            If (model.Solver = SolverType.Radioss) AndAlso DensityType = MaterialTypeType.Mass Then
                Select Case MechanicalType
                    Case MaterialTypeType.Spring, MaterialTypeType.Damper
                        If Prop(MaterialProp.Mass) = 0.0 Then
                            errList.Add(New ErrorMessageWithSeverity("The density material property """ & PropDisplayName(MaterialProp.Mass) & """ is zero.", ErrorSeverity.Fatal)) ' Radioss: The imported model may fail if it uses any of these elements with zero mass
                        End If
                    Case MaterialTypeType.SixDofSpring
                        Dim hasAnyStiffness = HasProp(MaterialProp.KU) Or HasProp(MaterialProp.KV) Or HasProp(MaterialProp.KW) Or HasProp(MaterialProp.KRU) Or HasProp(MaterialProp.KRV) Or HasProp(MaterialProp.KRW)
                        Dim hasAnyInertia = HasProp(MaterialProp.Mass) Or HasProp(MaterialProp.LastDensity)
                        If Not hasAnyStiffness And Not hasAnyInertia Then
                            errList.Add(New ErrorMessageWithSeverity("All stiffnesses are zero. At least one should be non-zero along with its corresponding mass or rotational inertia.", ErrorSeverity.Warning))
                        ElseIf Not hasAnyStiffness And hasAnyInertia Then
                            errList.Add(New ErrorMessageWithSeverity("All stiffnesses are zero. At least one should be non-zero.", ErrorSeverity.Warning))
                        End If
                End Select
            End If

            ' This is the general missing-value sweep for density properties, using DensityType as
            ' the type.
            For propId = MaterialProp.FirstDensity To MaterialProp.LastDensity
                If Prop(propId) = 0 AndAlso MaterialPropertyValidity.Required(propId, model.AnalysisType, model.Solver, DensityType, MechanicalType, PlasticType, isShell3D) Then
                    errList.Add(New ErrorMessageWithSeverity("The density material property """ & PropDisplayName(propId) & """ is not specified.", ErrorSeverity.Fatal))
                End If
            Next
        End If

        ' Plastic
        If Not categoriesWithFatalErrors.ContainsKey(CategoryType.Plastic) And MaterialTypeValidity.UsefulForAny(PlasticType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then ' don't report an error because an error was already reported by checking the allowed type combinations.
            ' The Ramberg-Osgood exponent must be strictly above 1; n = 1 already triggers the
            ' warning.
            If PlasticType = MaterialTypeType.RambergOsgood AndAlso Prop(MaterialProp.RambergOsgoodExponent) <= 1.0 Then
                errList.Add(New ErrorMessageWithSeverity("Ramberg-Osgood exponent n is less than or equal to 1. It must be greater than 1.", ErrorSeverity.Warning))
            End If
            ' Any plastic type other than none is fatal unless the mechanical type is Isotropic.
            If PlasticType <> MaterialTypeType.NoPlasticType AndAlso MechanicalType <> MaterialTypeType.Isotropic Then
                errList.Add(New ErrorMessageWithSeverity("The mechanical material type is " & GetTypeNameMech() & ". Plastic material types must be used with the Isotropic mechanical type.", ErrorSeverity.Fatal))
            End If
            If model.Solver = SolverType.CodeAster Then
                ' Only negative values are flagged here; a zero value is left to the
                ' required-property sweep below.
                For Each propId In {MaterialProp.FirstPlastic, MaterialProp.TangentModulus}
                    If Prop(propId) < 0 Then
                        errList.Add(New ErrorMessageWithSeverity("The plastic material property """ & PropDisplayName(propId) & """ is negative. It must be positive with the code_aster solver.", ErrorSeverity.Fatal))
                    End If
                Next
            End If
            ' The hardening curve's stress at zero strain must be exactly 0 in native units, or
            ' the error is fatal.
            If (PlasticType = MaterialTypeType.IsotropicHardeningCurve Or PlasticType = MaterialTypeType.KinematicHardeningCurve) AndAlso PlasticHardeningCurve.StressAtZero().NativeValue <> 0.0 Then
                errList.Add(New ErrorMessageWithSeverity("Plastic stress at 0 strain is " & PlasticHardeningCurve.StressAtZero().ToString & ". It must be 0.", ErrorSeverity.Fatal))
            End If
            For propId = MaterialProp.FirstPlastic To MaterialProp.LastPlastic
                If Prop(propId) = 0 AndAlso MaterialPropertyValidity.Required(propId, model.AnalysisType, model.Solver, PlasticType, MechanicalType, PlasticType, isShell3D) Then
                    errList.Add(New ErrorMessageWithSeverity("The plastic material property """ & PropDisplayName(propId) & """ is not specified.", ErrorSeverity.Fatal))
                End If
            Next
        End If

        ' Thermal
        If Not categoriesWithFatalErrors.ContainsKey(CategoryType.thermal) And MaterialTypeValidity.UsefulForAny(ThermalType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then ' don't report an error because an error was already reported by checking the allowed type combinations.
            ' Thermal has no special checks, only the required-property sweep for its type.
            For propId = MaterialProp.FirstThermal To MaterialProp.LastThermal
                If Prop(propId) = 0 AndAlso MaterialPropertyValidity.Required(propId, model.AnalysisType, model.Solver, ThermalType, MechanicalType, PlasticType, isShell3D) Then
                    errList.Add(New ErrorMessageWithSeverity("The thermal material property """ & PropDisplayName(propId) & """ is not specified.", ErrorSeverity.Fatal))
                End If
            Next
        End If

        ' EM
        If Not categoriesWithFatalErrors.ContainsKey(CategoryType.EM) And MaterialTypeValidity.UsefulForAny(EMType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then ' don't report an error because an error was already reported by checking the allowed type combinations.
            ' Temperature-dependent EM needs a temperature on every node of each element using
            ' this material. Nodes lacking one are collected from all such elements, with
            ' elemsWithMaterial as the filter.
            If EMType = MaterialTypeType.TempDependentEM Then
                ' Temperature dependent electrical materials need a temperature on every node of their elements
                Dim nodesWithPrescribedTemp = model.SelectionProperties.NodesWithTemperatures(model, model.DisplayCache.Poses())
                ' Find all nodes with no temperatures
                Dim nodesWithNoTempButElemNeedsTemp As New Dictionary(Of Integer, Integer)
                For j = 1 To model.NumElements
                    If elemsWithMaterial(j) Then
                        ' Etype is used as the number of nodes to visit for element j; node ids
                        ' are collected in a dictionary used as a set, so a node shared by several
                        ' elements is listed only once.
                        For e As Integer = 1 To model.Element(j).Etype
                            If Not nodesWithPrescribedTemp.ContainsKey(model.ElementNode(j, e)) Then
                                nodesWithNoTempButElemNeedsTemp(model.ElementNode(j, e)) = 0
                            End If
                        Next
                    End If
                Next
                If nodesWithNoTempButElemNeedsTemp.Count > 0 Then
                    ' A single fatal message carries the missing node ids in compact form, built
                    ' by GenerateCompactList with a limit argument of 100.
                    errList.Add(New ErrorMessageWithSeverity("Temperature dependent electrical material type is used with elements that don't have temperatures defined on all their nodes. Assign temperature or node temperature to these nodes: " & CommonUtilities.GenerateCompactList(nodesWithNoTempButElemNeedsTemp.Keys, 100), ErrorSeverity.Fatal))
                End If
            End If
            For propId = MaterialProp.FirstEM To MaterialProp.LastEM
                If Prop(propId) = 0 AndAlso MaterialPropertyValidity.Required(propId, model.AnalysisType, model.Solver, EMType, MechanicalType, PlasticType, isShell3D) Then
                    errList.Add(New ErrorMessageWithSeverity("The electric material property """ & PropDisplayName(propId) & """ is not specified.", ErrorSeverity.Fatal))
                End If
            Next
        End If

        ' Failure criteria
        If Not categoriesWithFatalErrors.ContainsKey(CategoryType.FailureCriteria) And MaterialTypeValidity.UsefulForAny(FailureType, model.AnalysisType, model.Solver, shapesAndTrussOrPlyWithMaterial) Then ' don't report an error because an error was already reported by checking the allowed type combinations.
            ' Tsai-Wu needs all five strengths strictly positive, or the error is fatal. The
            ' interaction coefficient must lie in [-1, 1], or a warning is given; for example, -1
            ' passes and -1.5 warns.
            If FailureType = MaterialTypeType.TsaiWu Then
                If Prop(MaterialProp.TensileStrength1) <= 0.0 Or Prop(MaterialProp.CompressiveStrength1) <= 0.0 Or Prop(MaterialProp.TensileStrength2) <= 0.0 Or Prop(MaterialProp.CompressiveStrength2) <= 0.0 Or Prop(MaterialProp.ShearStrength12) <= 0.0 Then
                    errList.Add(New ErrorMessageWithSeverity("A Tsai-Wu material strength value is 0 or negative. They must be greater than 0.", ErrorSeverity.Fatal))
                End If
                If Prop(MaterialProp.LastFailure) < -1.0 Or Prop(MaterialProp.LastFailure) > 1.0 Then
                    errList.Add(New ErrorMessageWithSeverity("Tsai-Wu interaction coefficient is " & Prop(MaterialProp.LastFailure) & ". It must be between -1 and 1 inclusive.", ErrorSeverity.Warning))
                End If
            End If
            ' This is the general missing-value sweep for failure-criteria properties.
            For propId = MaterialProp.FirstFailure To MaterialProp.LastFailure
                If Prop(propId) = 0 AndAlso MaterialPropertyValidity.Required(propId, model.AnalysisType, model.Solver, FailureType, MechanicalType, PlasticType, isShell3D) Then
                    errList.Add(New ErrorMessageWithSeverity("The failure criteria material property """ & PropDisplayName(propId) & """ is not specified.", ErrorSeverity.Fatal))
                End If
            Next
        End If
        ' Holds every message in the order added; an empty list means no problems were found for
        ' this material.
        Return errList
    End Function
End Class
