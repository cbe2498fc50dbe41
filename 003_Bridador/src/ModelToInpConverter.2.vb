' Converts the model's materials and components into blocks of the resulting CalculiX input model
' (ResultingInpModel). MaterialsToInpModel creates one InpMaterial per converted material and
' fills it with elastic or hyperelastic, density, plastic and thermal blocks, reporting
' unsupported or conflicting settings as fatal messages instead of stopping. ComponentsToInpModel
' sorts each component's elements into groups keyed by the ElementCategory that
' FindElementCategory builds (grouping type, up to two orientation directions and a shell
' thickness), writes one element set per group and lets the category write its section. The two
' thermal expansion helpers are shared by several material branches, and the Poses lookup by
' element id supplies every orientation used here.
Partial Friend Class ModelToInpConverter

    ''' <summary>
    ''' Collects every material returned as a key by MaterialToElement.MaterialsHavingElements(True)
    ''' and classifies it in a fixed order: custom text first, then spring, six-DOF spring, damper
    ''' or gap materials, which produce nothing here, then composites in mechanical models, and
    ''' finally the general path that builds blocks from the individual type settings.
    ''' </summary>
    Public Sub MaterialsToInpModel(model As ModelData)
        For Each Material As MaterialProperties In New MaterialToElement(model).MaterialsHavingElements(True).Keys
            ' A custom material is written as its raw text block alone; the structured type
            ' settings are not translated for it.
            If Material.CcxType = MaterialTypeType.CcxCustom Then
                Dim newMaterial As InpMaterial = CreateMaterial(Material.Name)
                Dim newText As New InpBlockAnyText(Material.CcxCustomText)
                newMaterial.AddBlock(newText)
                ' Any structured setting besides the "no type" values, or a composite geometric
                ' type, conflicts with the custom text and is reported as fatal; the material and
                ' its text block are still added. Or is not short-circuiting, so every property is
                ' read.
                If Material.GeometricType = MaterialTypeType.Composite _
                        Or Not (Material.MechanicalType = MaterialTypeType.NoMechanicalType) _
                        Or Not (Material.DensityType = MaterialTypeType.NoDensityType) _
                        Or Not (Material.PlasticType = MaterialTypeType.NoPlasticType) _
                        Or Not (Material.ThermalType = MaterialTypeType.NoThermalType) _
                        Or Not (Material.EMType = MaterialTypeType.NoEMType) _
                        Or Not (Material.PiezoElectricType = MaterialTypeType.NoPiezoelectricType) _
                Then
                    ResultingInpModel.AddFatalMessage("Material """ & Material.Name & """ is invalid.")
                End If

            ElseIf Material.IsSpring6DofSpringDamperGap Then

            ElseIf model.IsMechanical() And Material.GeometricType = MaterialTypeType.Composite Then
                ' Composite materials in a mechanical model get no material block here; only the
                ' laminate flag is raised on the reinterpretations. Materials for which
                ' IsSpring6DofSpringDamperGap is true fall into the empty branch above and create
                ' nothing at all.
                ResultingInpModel.Reinterpretations.HasLaminates = True

            Else
                ' The material is created before any checks, so it exists in the input model even
                ' when every later select adds no block or only reports an error.
                Dim newMaterial As InpMaterial = CreateMaterial(Material.Name)
                ' With Ramberg-Osgood plasticity the whole mechanical select is skipped, because
                ' the deformation plasticity block added further down carries E and Poisson's
                ' ratio itself; writing an elastic block as well would define elasticity twice.
                Select Case Material.PlasticType
                    Case MaterialTypeType.RambergOsgood
                        ' Gets handled below where the elastic block is.

                    Case Else
                        Select Case Material.MechanicalType
                            Case MaterialTypeType.NoMechanicalType
                                ' This is the one case where a missing mechanical material parameters do not trigger a fatal error.

                            Case MaterialTypeType.Isotropic
                                Dim newIsoElastic As InpBlockElastic

                                ' The isotropic elastic block is omitted only when both E and
                                ' Poisson's ratio are zero. Thermal expansion is still checked
                                ' afterwards, so a material can end up with an expansion block but
                                ' no elastic block.
                                If Material.CalcProp(MaterialProp.YoungsModulus, False) <> 0 Or
                            Material.Prop(MaterialProp.PoissonRatio) <> 0 Then

                                    newIsoElastic = New InpBlockElastic(InpBlockElastic.ElasticTypeType.Isotropic)
                                    newIsoElastic.SetData(0, Material.CalcProp(MaterialProp.YoungsModulus, False))
                                    newIsoElastic.SetData(1, Material.Prop(MaterialProp.PoissonRatio))
                                    newMaterial.AddBlock(newIsoElastic)
                                End If

                                AddThermalExpansionIsotropic(newMaterial, Material, model)

                            Case MaterialTypeType.Orthotropic
                                Dim newOrthElastic As InpBlockElastic
                                ' The engineering-constants block takes nine values in the order
                                ' E1, E2, E3, nu12, nu13, nu23, G12, G13, G23, filled here from
                                ' the U, V and W properties.
                                newOrthElastic = New InpBlockElastic(InpBlockElastic.ElasticTypeType.EngineeringConstants)
                                newOrthElastic.SetData(0, Material.Prop(MaterialProp.YoungsModulusU))
                                newOrthElastic.SetData(1, Material.Prop(MaterialProp.YoungsModulusV))
                                newOrthElastic.SetData(2, Material.Prop(MaterialProp.YoungsModulusW))
                                newOrthElastic.SetData(3, Material.Prop(MaterialProp.PoissonRatioUV))
                                ' Slot 4 needs nu13 but the material stores nuWU, so it is
                                ' converted with the reciprocal relation nu13 = nu31 * E1 / E3;
                                ' for example nuWU 0.3, EU 200000 and EW 100000 give 0.6. A zero
                                ' EW would divide by zero, so slot 4 becomes 0 instead.
                                If CommonUtilities.NonZero(Material.Prop(MaterialProp.YoungsModulusW)) Then
                                    newOrthElastic.SetData(4, Material.Prop(MaterialProp.PoissonRatioWU) * Material.Prop(MaterialProp.YoungsModulusU) / Material.Prop(MaterialProp.YoungsModulusW))
                                Else
                                    newOrthElastic.SetData(4, 0)
                                End If
                                newOrthElastic.SetData(5, Material.Prop(MaterialProp.PoissonRatioVW))
                                newOrthElastic.SetData(6, Material.Prop(MaterialProp.ShearModulusUV))
                                newOrthElastic.SetData(7, Material.Prop(MaterialProp.ShearModulusWU))
                                newOrthElastic.SetData(8, Material.Prop(MaterialProp.ShearModulusVW))
                                newMaterial.AddBlock(newOrthElastic)

                                AddThermalExpansionOrthotropic(newMaterial, Material, model)

                            Case MaterialTypeType.StiffnessMatrix, MaterialTypeType.ComplianceMatrix
                                Dim newElasticAniBlock As InpBlockElastic
                                Dim newElasticAniStiffness As LittleMatrix
                                Dim newElasticAniReordered As LittleMatrix
                                ' Both the stiffness and the compliance path end in a full
                                ' symmetric 6x6 stiffness matrix, which is then permuted into
                                ' CalculiX component order and flattened into the 21 anisotropic
                                ' constants.
                                newElasticAniBlock = New InpBlockElastic(InpBlockElastic.ElasticTypeType.Anisotropic)

                                ' Get the 6x6 symmetric stiffness matrix
                                newElasticAniStiffness = New LittleMatrix(6, 6)
                                ' Only the upper triangle is read from the material;
                                ' EnforceSymmetryFromUpperTriangle then copies it to the lower
                                ' triangle, which the reordering below relies on when it reads
                                ' entries such as (6,5) and (6,4).
                                If Material.MechanicalType = MaterialTypeType.StiffnessMatrix Then
                                    newElasticAniStiffness.Data(1, 1) = Material.Prop(MaterialProp.C11)
                                    newElasticAniStiffness.Data(1, 2) = Material.Prop(MaterialProp.C12)
                                    newElasticAniStiffness.Data(1, 3) = Material.Prop(MaterialProp.C13)
                                    newElasticAniStiffness.Data(1, 4) = Material.Prop(MaterialProp.C14)
                                    newElasticAniStiffness.Data(1, 5) = Material.Prop(MaterialProp.C15)
                                    newElasticAniStiffness.Data(1, 6) = Material.Prop(MaterialProp.C16)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    newElasticAniStiffness.Data(2, 2) = Material.Prop(MaterialProp.C22)
                                    newElasticAniStiffness.Data(2, 3) = Material.Prop(MaterialProp.C23)
                                    newElasticAniStiffness.Data(2, 4) = Material.Prop(MaterialProp.C24)
                                    newElasticAniStiffness.Data(2, 5) = Material.Prop(MaterialProp.C25)
                                    newElasticAniStiffness.Data(2, 6) = Material.Prop(MaterialProp.C26)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    newElasticAniStiffness.Data(3, 3) = Material.Prop(MaterialProp.C33)
                                    newElasticAniStiffness.Data(3, 4) = Material.Prop(MaterialProp.C34)
                                    newElasticAniStiffness.Data(3, 5) = Material.Prop(MaterialProp.C35)
                                    newElasticAniStiffness.Data(3, 6) = Material.Prop(MaterialProp.C36)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    newElasticAniStiffness.Data(4, 4) = Material.Prop(MaterialProp.C44)
                                    newElasticAniStiffness.Data(4, 5) = Material.Prop(MaterialProp.C45)
                                    newElasticAniStiffness.Data(4, 6) = Material.Prop(MaterialProp.C46)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    newElasticAniStiffness.Data(5, 5) = Material.Prop(MaterialProp.C55)
                                    newElasticAniStiffness.Data(5, 6) = Material.Prop(MaterialProp.C56)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    newElasticAniStiffness.Data(6, 6) = Material.Prop(MaterialProp.C66)
                                    ' It's a symmetric matrix. Set the lower part.
                                    newElasticAniStiffness.EnforceSymmetryFromUpperTriangle()
                                ElseIf Material.MechanicalType = MaterialTypeType.ComplianceMatrix Then
                                    ' Get the 6x6 symmetric compliance matrix
                                    Dim cMatrix As New LittleMatrix(6, 6)
                                    cMatrix.Data(1, 1) = Material.Prop(MaterialProp.S11)
                                    cMatrix.Data(1, 2) = Material.Prop(MaterialProp.S12)
                                    cMatrix.Data(1, 3) = Material.Prop(MaterialProp.S13)
                                    cMatrix.Data(1, 4) = Material.Prop(MaterialProp.S14)
                                    cMatrix.Data(1, 5) = Material.Prop(MaterialProp.S15)
                                    cMatrix.Data(1, 6) = Material.Prop(MaterialProp.S16)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    cMatrix.Data(2, 2) = Material.Prop(MaterialProp.S22)
                                    cMatrix.Data(2, 3) = Material.Prop(MaterialProp.S23)
                                    cMatrix.Data(2, 4) = Material.Prop(MaterialProp.S24)
                                    cMatrix.Data(2, 5) = Material.Prop(MaterialProp.S25)
                                    cMatrix.Data(2, 6) = Material.Prop(MaterialProp.S26)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    cMatrix.Data(3, 3) = Material.Prop(MaterialProp.S33)
                                    cMatrix.Data(3, 4) = Material.Prop(MaterialProp.S34)
                                    cMatrix.Data(3, 5) = Material.Prop(MaterialProp.S35)
                                    cMatrix.Data(3, 6) = Material.Prop(MaterialProp.S36)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    cMatrix.Data(4, 4) = Material.Prop(MaterialProp.S44)
                                    cMatrix.Data(4, 5) = Material.Prop(MaterialProp.S45)
                                    cMatrix.Data(4, 6) = Material.Prop(MaterialProp.S46)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    cMatrix.Data(5, 5) = Material.Prop(MaterialProp.S55)
                                    cMatrix.Data(5, 6) = Material.Prop(MaterialProp.S56)
                                    ' It's a symmetric matrix. Only define the upper part.
                                    cMatrix.Data(6, 6) = Material.Prop(MaterialProp.S66)
                                    ' It's a symmetric matrix. Set the lower part.
                                    cMatrix.EnforceSymmetryFromUpperTriangle()

                                    ' Invert the compliance matrix
                                    Dim cTensor As Tensor4thOrder = New Tensor4thOrder(cMatrix)
                                    ' Inverse returns Nothing when the compliance matrix is
                                    ' singular. In that case a fatal message is added and a zero
                                    ' 6x6 matrix is used, so the block is still written with 21
                                    ' zeros and the conversion carries on.
                                    Dim sTensor As Tensor4thOrder = cTensor.Inverse()

                                    ' Get the stiffness matrix
                                    If sTensor IsNot Nothing Then
                                        newElasticAniStiffness = sTensor.Matrix
                                    Else
                                        ResultingInpModel.AddFatalMessage("Material compliance matrix cannot be inverted.")
                                        newElasticAniStiffness = New LittleMatrix(6, 6)
                                    End If

                                End If

                                ' Put them in the ccx order
                                newElasticAniReordered = New LittleMatrix(6, 6)

                                'first line
                                newElasticAniReordered.Data(1, 1) = newElasticAniStiffness.Data(1, 1)
                                ' The reordering is Reordered(i,j) = Stiffness(p(i), p(j)) with p
                                ' = 1,2,3,6,5,4, which swaps the fourth and sixth shear
                                ' components. Only the upper triangle of the reordered matrix is
                                ' filled, because the flattening loop reads nothing else.
                                newElasticAniReordered.Data(1, 2) = newElasticAniStiffness.Data(1, 2)
                                newElasticAniReordered.Data(1, 3) = newElasticAniStiffness.Data(1, 3)
                                newElasticAniReordered.Data(1, 4) = newElasticAniStiffness.Data(1, 6)
                                newElasticAniReordered.Data(1, 5) = newElasticAniStiffness.Data(1, 5)
                                newElasticAniReordered.Data(1, 6) = newElasticAniStiffness.Data(1, 4)

                                'second line
                                ' It's a symmetric matrix. Only define the upper part.
                                newElasticAniReordered.Data(2, 2) = newElasticAniStiffness.Data(2, 2)
                                newElasticAniReordered.Data(2, 3) = newElasticAniStiffness.Data(2, 3)
                                newElasticAniReordered.Data(2, 4) = newElasticAniStiffness.Data(2, 6)
                                newElasticAniReordered.Data(2, 5) = newElasticAniStiffness.Data(2, 5)
                                newElasticAniReordered.Data(2, 6) = newElasticAniStiffness.Data(2, 4)

                                'third line
                                ' It's a symmetric matrix. Only define the upper part.
                                newElasticAniReordered.Data(3, 3) = newElasticAniStiffness.Data(3, 3)
                                newElasticAniReordered.Data(3, 4) = newElasticAniStiffness.Data(3, 6)
                                newElasticAniReordered.Data(3, 5) = newElasticAniStiffness.Data(3, 5)
                                newElasticAniReordered.Data(3, 6) = newElasticAniStiffness.Data(3, 4)

                                'fourth line
                                '' It's a symmetric matrix. Only define the upper part.
                                newElasticAniReordered.Data(4, 4) = newElasticAniStiffness.Data(6, 6)
                                ' Entry (4,5) maps to stiffness (6,5), a lower-triangle entry; it
                                ' equals (5,6) only because the stiffness matrix is symmetric.
                                newElasticAniReordered.Data(4, 5) = newElasticAniStiffness.Data(6, 5)
                                newElasticAniReordered.Data(4, 6) = newElasticAniStiffness.Data(6, 4)

                                'fifth line
                                ' It's a symmetric matrix. Only define the upper part.
                                newElasticAniReordered.Data(5, 5) = newElasticAniStiffness.Data(5, 5)
                                newElasticAniReordered.Data(5, 6) = newElasticAniStiffness.Data(5, 4)

                                'sixth line
                                '' It's a symmetric matrix. Only define the upper part.
                                newElasticAniReordered.Data(6, 6) = newElasticAniStiffness.Data(4, 4)

                                ' The constants are written column by column over the upper
                                ' triangle, (1,1), (1,2), (2,2), (1,3), (2,3), (3,3) and so on,
                                ' giving counter values 0 through 20 and 21 values in all.
                                Dim counter As Integer = 0
                                For i As Integer = 1 To 6
                                    For j As Integer = 1 To i
                                        newElasticAniBlock.SetData(counter, newElasticAniReordered.Data(j, i))
                                        counter += 1
                                    Next
                                Next
                                newMaterial.AddBlock(newElasticAniBlock)

                            Case MaterialTypeType.NeoHooke
                                ' Neo-Hooke writes the two values C10 and D1, in that order;
                                ' Mooney-Rivlin below writes C10, C01 and D1. Both then add
                                ' isotropic thermal expansion just as the isotropic elastic case
                                ' does.
                                Dim TempBlock = New inpBlockHyperelastic(inpBlockHyperelastic.MaterialModelType.NeoHooke, 1)
                                TempBlock.AddValue(Material.Prop(MaterialProp.HyperElasticC10))
                                TempBlock.AddValue(Material.Prop(MaterialProp.HyperElasticD1))
                                newMaterial.AddBlock(TempBlock)

                                AddThermalExpansionIsotropic(newMaterial, Material, model)

                            Case MaterialTypeType.MooneyRivlin
                                Dim TempBlock = New inpBlockHyperelastic(inpBlockHyperelastic.MaterialModelType.MooneyRivlin, 1)
                                TempBlock.AddValue(Material.Prop(MaterialProp.HyperElasticC10))
                                TempBlock.AddValue(Material.Prop(MaterialProp.HyperElasticC01))
                                TempBlock.AddValue(Material.Prop(MaterialProp.HyperElasticD1))
                                newMaterial.AddBlock(TempBlock)

                                AddThermalExpansionIsotropic(newMaterial, Material, model)

                            Case Else
                                ' An unsupported mechanical type is fatal only in a mechanical
                                ' model; in other analyses it is ignored and the material simply
                                ' has no elastic block.
                                If model.IsMechanical() Then
                                    ResultingInpModel.AddFatalMessage("""" & Material.GetTypeNameMech() & """ mechanical material type is not supported.")
                                End If
                        End Select
                End Select

                ' Only SimpleDensity produces a density block; every other density type is ignored
                ' without a message.
                Select Case Material.DensityType
                    Case MaterialTypeType.SimpleDensity
                        newMaterial.AddBlock(New InpBlockDensity(Material.Prop(MaterialProp.FirstDensity)))
                End Select

                Select Case Material.PlasticType
                    Case MaterialTypeType.BilinearIsotropicHardening, MaterialTypeType.BilinearKinematicHardening
                        Dim newPlasticBlock As InpBlockPlastic = CreatePlasticBlock(Material.PlasticType)
                        ' The bilinear curve is given as two points of yield stress against
                        ' plastic strain: (yield, 0) and (yield + 1000 * Et, 1000). Their slope is
                        ' therefore the tangent modulus; for example yield 250 and tangent 2 give
                        ' a second point of 2250 at strain 1000.
                        newPlasticBlock.AddPair(Material.Prop(MaterialProp.FirstPlastic), 0) 'Stress=Elastic, Strain=0
                        newPlasticBlock.AddPair(Material.Prop(MaterialProp.FirstPlastic) + 1000 * Material.Prop(MaterialProp.TangentModulus), 1000) 'If you use a large strain multiplier, you avoid a precision problem in CalculiX.
                        newMaterial.AddBlock(newPlasticBlock)

                    Case MaterialTypeType.IsotropicHardeningCurve, MaterialTypeType.KinematicHardeningCurve
                        Dim newPlasticBlock = CreatePlasticBlock(Material.PlasticType)
                        ' The pair at index 0 is skipped. Index 1 becomes the first point and its
                        ' strain is stored as offset, so the plastic strains start at zero; for
                        ' example pairs (0,0), (0.002,250), (0.012,300) are written as (250, 0)
                        ' and (300, 0.01). With fewer than two pairs an empty plastic block is
                        ' still added.
                        Dim pairs As List(Of Double()) = Material.PlasticHardeningCurve.NativeValues
                        Dim offset As Double

                        For dataindex As Integer = 0 To pairs.Count - 1
                            If dataindex >= 1 Then
                                Dim pair = pairs(dataindex)
                                If dataindex = 1 Then
                                    offset = pair(0)
                                End If
                                newPlasticBlock.AddPair(pair(1), pair(0) - offset)
                            End If
                        Next

                        newMaterial.AddBlock(newPlasticBlock)

                    Case MaterialTypeType.RambergOsgood
                        ' Modeled as an elastic-plastic material.
                        If Material.MechanicalType = MaterialTypeType.Isotropic Then
                            ' Deformation plasticity takes E, nu, sigma0, n and epsilon_0 in that
                            ' order. The elastic select was skipped above for this plastic type,
                            ' so expansion has to be added here. A non-isotropic mechanical type
                            ' gets neither this block nor expansion, only a fatal message.
                            newMaterial.AddBlock(New InpBlockDeformationPlasticity(
                                                 Material.Prop(MaterialProp.FirstMechanical), ' E modulus of elasticity
                                                 Material.Prop(MaterialProp.PoissonRatio),
                                                 Material.Prop(MaterialProp.FirstPlastic), ' sigma0
                                                 Material.Prop(MaterialProp.RambergOsgoodExponent), ' n
                                                 Material.Prop(MaterialProp.LastPlastic))) ' epsilon_0

                            AddThermalExpansionIsotropic(newMaterial, Material, model)
                        Else
                            ResultingInpModel.AddFatalMessage("The mechanical material type is " & Material.GetTypeNameMech() & ". The Ramberg-Osgood plastic material type must be used with the Isotropic mechanical type.")
                        End If

                    Case MaterialTypeType.NoPlasticType
                        ' Do nothing.

                    Case Else
                        ' Unlike an unsupported mechanical type, an unsupported plastic type is
                        ' fatal in every analysis type, not only in mechanical models.
                        ResultingInpModel.AddFatalMessage("""" & Material.GetTypeNamePlastic & """ plastic material type is not supported.")
                End Select

                Select Case Material.ThermalType
                    Case MaterialTypeType.NoThermalType
                        ' Do nothing

                    Case MaterialTypeType.IsotropicThermal

                        ' Isotropic thermal blocks are written only for nonzero values. A nonzero
                        ' specific heat adds both a specific heat block and a fluid constants
                        ' block built from the same value and 0.
                        If Material.Prop(MaterialProp.FirstThermal) <> 0 Then
                            newMaterial.AddBlock(New InpBlockConductivity(Material.Prop(MaterialProp.FirstThermal)))
                        End If
                        If Material.Prop(MaterialProp.SpecificHeat) <> 0 Then
                            newMaterial.AddBlock(New InpBlockSpecificHeat(Material.Prop(MaterialProp.SpecificHeat)))
                            newMaterial.AddBlock(New InpBlockFluidConstants(Material.Prop(MaterialProp.SpecificHeat), 0))
                        End If

                    Case MaterialTypeType.OrthotropicThermal
                        ' The orthotropic conductivity block is always written, even when all
                        ' three values are zero. LastThermal supplies the third direction, and
                        ' specific heat adds no fluid constants block here.
                        newMaterial.AddBlock(New InpBlockConductivity(
                                             Material.Prop(MaterialProp.ThermalConductivityU),
                                             Material.Prop(MaterialProp.ThermalConductivityV),
                                             Material.Prop(MaterialProp.LastThermal)))
                        If Material.Prop(MaterialProp.SpecificHeat) <> 0 Then
                            newMaterial.AddBlock(New InpBlockSpecificHeat(Material.Prop(MaterialProp.SpecificHeat)))
                        End If

                    Case MaterialTypeType.TempDependentThermal
                        ' Each temperature-dependent block gets one (value, temperature) pair per
                        ' dictionary entry, in the order the dictionary enumerates its keys. A
                        ' block is added only when at least one value exists, so an empty
                        ' conductivity table does not prevent the specific heat table from being
                        ' written.
                        Dim newBlockThermalConduct = New InpBlockConductivity()
                        Dim tempDependentValues As Dictionary(Of Double, Double) =
                            Material.GetTempDependentValues(MaterialProp.FirstThermal)
                        If tempDependentValues.Count > 0 Then
                            For Each Temperature As Double In tempDependentValues.Keys
                                newBlockThermalConduct.AddConductivityTemperaturePair(tempDependentValues(Temperature), Temperature)
                            Next
                            newMaterial.AddBlock(newBlockThermalConduct)
                        End If

                        Dim newBlockSpecificHeat = New InpBlockSpecificHeat()
                        Dim tempDependentSpecificHeatValues As Dictionary(Of Double, Double) =
                          Material.GetTempDependentValues(MaterialProp.SpecificHeat)
                        If tempDependentSpecificHeatValues.Count > 0 Then
                            For Each Temperature As Double In tempDependentSpecificHeatValues.Keys
                                newBlockSpecificHeat.AddSpecificHeatTemperaturePair(tempDependentSpecificHeatValues(Temperature), Temperature)
                            Next
                            newMaterial.AddBlock(newBlockSpecificHeat)
                        End If

                    Case Else
                        ' Any other thermal type is reported as fatal regardless of the analysis
                        ' type.
                        ResultingInpModel.AddFatalMessage("""" & Material.GetTypeNameTherm() & """ thermal material type is not supported.")
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps the plastic material type onto the hardening kind of the block. It is called only for
    ''' the two bilinear and the two curve types; any other value would leave hardeningtype at its
    ''' enum default.
    ''' </summary>
    Private Shared Function CreatePlasticBlock(plasticType As MaterialTypeType) As InpBlockPlastic
        Dim hardeningtype As InpBlockPlastic.HardeningType
        Select Case plasticType
            Case MaterialTypeType.BilinearIsotropicHardening, MaterialTypeType.IsotropicHardeningCurve
                hardeningtype = InpBlockPlastic.HardeningType.Isotropic
            Case MaterialTypeType.BilinearKinematicHardening, MaterialTypeType.KinematicHardeningCurve
                hardeningtype = InpBlockPlastic.HardeningType.Kinematic
        End Select
        Return New InpBlockPlastic(hardeningtype)
    End Function

    ''' <summary>
    ''' Writes the isotropic expansion block only when the model's selection properties contain an
    ''' spThermalStress entry and the coefficient is nonzero. It is called from the isotropic,
    ''' Neo-Hooke, Mooney-Rivlin and Ramberg-Osgood branches.
    ''' </summary>
    Public Sub AddThermalExpansionIsotropic(newMaterial As InpMaterial, material As MaterialProperties, model As ModelData)
        If model.SelectionProperties.HasType(Of spThermalStress) AndAlso material.Prop(MaterialProp.ThermalExpansionCoeff) <> 0 Then
            Dim newExpansion As New inpBlockExpansion(material.Prop(MaterialProp.ThermalExpansionCoeff))
            newMaterial.AddBlock(newExpansion)
        End If
    End Sub

    Public Sub AddThermalExpansionOrthotropic(newMaterial As InpMaterial, material As MaterialProperties, model As ModelData)
        ' The block is written when at least one of the three directional coefficients is nonzero,
        ' and zero components are still included as they are; like the isotropic helper, it needs
        ' an spThermalStress selection property.
        If model.SelectionProperties.HasType(Of spThermalStress) AndAlso
           (material.Prop(MaterialProp.ThermalExpansionCoeffU) <> 0 Or
           material.Prop(MaterialProp.ThermalExpansionCoeffV) <> 0 Or
           material.Prop(MaterialProp.ThermalExpansionCoeffW) <> 0) Then
            Dim newExpansion As New inpBlockExpansion(
                                 material.Prop(MaterialProp.ThermalExpansionCoeffU),
                                 material.Prop(MaterialProp.ThermalExpansionCoeffV),
                                 material.Prop(MaterialProp.ThermalExpansionCoeffW))
            newMaterial.AddBlock(newExpansion)
        End If
    End Sub

    ''' <summary>
    ''' Components are indexed from 0 and elements from 1. For each component, all elements are
    ''' scanned and those with a matching ComponentId are grouped by category, so the work grows
    ''' with components times elements. Elements whose categories compare equal as dictionary keys
    ''' share one list.
    ''' </summary>
    Public Sub ComponentsToInpModel(model As ModelData)
        Dim has2Dbeams As Boolean = False
        For ComponentId As Integer = 0 To model.Components.Count - 1
            Dim material = model.Components.Item(ComponentId).Material
            Dim elementLists As New Dictionary(Of ElementCategory, List(Of Integer))
            For elem As Integer = 1 To model.NumElements
                Dim thisElement As ElementWrapper = model.Element(elem)
                If thisElement.ComponentId <> ComponentId Then
                    Continue For
                End If
                ' has2Dbeams is passed by reference, so any 2D beam in any component raises the
                ' flag once for the final message.
                Dim category = FindElementCategory(model, thisElement, model.Is3D(), material, has2Dbeams)

                Dim thisList As List(Of Integer)
                If elementLists.ContainsKey(category) Then
                    thisList = elementLists.Item(category)
                Else
                    thisList = New List(Of Integer)
                    elementLists.Item(category) = thisList
                End If
                thisList.Add(elem)
            Next

            For Each thisCategory In elementLists.Keys
                Dim setName As String
                ' When a component has a single category, its set takes the component's name
                ' through FindOrCreate. When it has several, each group gets a new set named "E"
                ' plus a unique code, because the component name can label only one set.
                If elementLists.Count = 1 Then
                    setName = ResultingInpModel.ElemSets.FindOrCreate(elementLists.Item(thisCategory), model.Components.Name(ComponentId))
                Else
                    setName = ResultingInpModel.ElemSets.Create(elementLists.Item(thisCategory), "E" & ResultingInpModel.UniqueCode())
                End If
                ' Without a material the element set is still created, but no section is written
                ' for it.
                If material IsNot Nothing Then
                    thisCategory.ToInpModel(material, model.Is3D(), model.IsAxisymmetric(), ResultingInpModel, setName, model.IsMechanical(), Me)
                End If
            Next
        Next
        ' Reported once after all components have been processed, however many 2D beams were
        ' found.
        If has2Dbeams Then
            ResultingInpModel.AddFatalMessage("2D beam elements are not supported.")
        End If
    End Sub

    ''' <summary>
    ''' Branch order sets the precedence: flat, fluid network, spring material, six-DOF spring,
    ''' damper material, gap material, beam, truss, then solid. A flat element with a spring
    ''' material is therefore grouped as Flat. Directions and thickness that a branch does not set
    ''' keep their default values.
    ''' </summary>
    Private Function FindElementCategory(model As ModelData, thisElement As ElementWrapper, is3d As Boolean, material As MaterialProperties, ByRef has2Dbeams As Boolean) As ElementCategory
        Dim pose As ElementPose = Poses(thisElement.ElemId)
        Dim CalculiXGroupingType As ElementCategory.TypeGroupType
        Dim direction1 As VectorDouble
        Dim direction2 As VectorDouble
        Dim thickness As Double
        If thisElement.IsFlat Then
            CalculiXGroupingType = ElementCategory.TypeGroupType.Flat
            ' Thickness and the local basis are found only for 3D models with a material; 2D flat
            ' elements keep a zero thickness and default directions.
            If is3d And material IsNot Nothing Then
                ' VB binds And and AndAlso tighter than Or, so the basis is computed for a
                ' mechanical model with an orthotropic or composite material, for a thermal model
                ' with orthotropic conductivity, or for a pose oriented by VectorU.
                If model.IsMechanical And (material.MechanicalType = MaterialTypeType.Orthotropic _
                    OrElse material.GeometricType = MaterialTypeType.Composite) Or model.IsThermal And material.ThermalType = MaterialTypeType.OrthotropicThermal _
                    Or pose IsNot Nothing AndAlso pose.Way = OrientationType.VectorU Then
                    ' The inspector is disposed by Using. Basis vectors 1 and 2 become the two
                    ' directions and vector 0 is not used. Every component goes through
                    ' CommonUtilities.TruncateDigits before it is stored in the category.
                    Using inspector As CurvedShell = CurvedShell.Create(thisElement, pose, Nothing)
                        Dim raw As VectorDouble()
                        raw = inspector.CartesianLocalBasisAtMidpoint()
                        direction1.X = CommonUtilities.TruncateDigits(raw(1).X)
                        direction1.Y = CommonUtilities.TruncateDigits(raw(1).Y)
                        direction1.Z = CommonUtilities.TruncateDigits(raw(1).Z)
                        direction2.X = CommonUtilities.TruncateDigits(raw(2).X)
                        direction2.Y = CommonUtilities.TruncateDigits(raw(2).Y)
                        direction2.Z = CommonUtilities.TruncateDigits(raw(2).Z)
                    End Using
                End If
                thickness = pose.OffsetUVW.Z
            End If
        ElseIf thisElement.IsFluidNetwork Then
            CalculiXGroupingType = ElementCategory.TypeGroupType.Network
        ElseIf material?.MechanicalType = MaterialTypeType.Spring Then
            CalculiXGroupingType = ElementCategory.TypeGroupType.Spring
        ElseIf thisElement.IsSixDofSpring Then
            CalculiXGroupingType = ElementCategory.TypeGroupType.SixDofSpring
        ElseIf material?.MechanicalType = MaterialTypeType.Damper Then
            CalculiXGroupingType = ElementCategory.TypeGroupType.Damper
        ElseIf material?.MechanicalType = MaterialTypeType.Gap Then
            CalculiXGroupingType = ElementCategory.TypeGroupType.Gap
            ' The gap direction comes from the pose. Elements with coincident nodes and no usable
            ' orientation add one fatal message each, naming the element id, but are still
            ' categorized as Gap.
            direction1 = thisElement.GapDirection(pose)
            If thisElement.GapZeroDirectionError(pose) Then
                ResultingInpModel.AddFatalMessage("Gap element with coincident nodes has no element orientation defined. Element " & thisElement.ElemId.ToString & ".")
            End If
        ElseIf thisElement.IsBeam Then
            CalculiXGroupingType = ElementCategory.TypeGroupType.Beam
            If is3d Then
                Dim is63d As Boolean = (material IsNot Nothing AndAlso
                                        (material.GeometricType = MaterialTypeType.CSection _
                                         Or material.GeometricType = MaterialTypeType.TSection _
                                         Or material.GeometricType = MaterialTypeType.LSection _
                                         Or material.GeometricType = MaterialTypeType.LSectionAxisAligned _
                                         Or material.GeometricType = MaterialTypeType.ISection))

                ' A VectorV pose with zero angle takes the pose's V vector directly as the local
                ' y, unless the section is one of the types listed above.
                If pose.Way = OrientationType.VectorV AndAlso pose.Angle = 0 AndAlso Not is63d Then
                    ' A special case gives the simple local y.
                    direction1 = pose.V
                ElseIf is63d Then
                    ' Rows 2 and 3 of the line orientation matrix are combined by the section
                    ' angle and negated: an angle of 0 gives minus row 3, and pi/2 gives minus row
                    ' 2.
                    Dim raw As LittleMatrix = ElementMatrices.OrientationTransformMatrixLineNoOffset(thisElement, True, pose)
                    Dim cs As New BeamSection(material)
                    Dim angle As Double = cs.AngleOrthogonalToElement
                    Dim sin As Double = System.Math.Sin(angle)
                    Dim cos As Double = System.Math.Cos(angle)
                    direction1.X = CommonUtilities.TruncateDigits(-(sin * raw.Data(2, 1) + cos * raw.Data(3, 1)))
                    direction1.Y = CommonUtilities.TruncateDigits(-(sin * raw.Data(2, 2) + cos * raw.Data(3, 2)))
                    direction1.Z = CommonUtilities.TruncateDigits(-(sin * raw.Data(2, 3) + cos * raw.Data(3, 3)))
                Else
                    ' For other beams, row 2 of the line orientation matrix, truncated, becomes
                    ' the local y direction.
                    Dim raw As LittleMatrix = ElementMatrices.OrientationTransformMatrixLineNoOffset(thisElement, True, pose)
                    direction1.X = CommonUtilities.TruncateDigits(raw.Data(2, 1))
                    direction1.Y = CommonUtilities.TruncateDigits(raw.Data(2, 2))
                    direction1.Z = CommonUtilities.TruncateDigits(raw.Data(2, 3))
                End If
            Else
                ' A 2D beam still returns a Beam category with default directions; only the flag
                ' records it, and the caller reports it.
                has2Dbeams = True
            End If
        ElseIf thisElement.IsTrussNotTensionOnly Then
            ' Trusses and all remaining elements carry no thickness. Solids may carry orientation
            ' vectors, as the comment below describes.
            CalculiXGroupingType = ElementCategory.TypeGroupType.Truss
        Else
            CalculiXGroupingType = ElementCategory.TypeGroupType.Solid
            ' A UV orientation with zero angle uses the pose vectors directly. Any other
            ' orientation except DefaultWay uses columns 1 and 2 of the solid orientation matrix.
            ' With DefaultWay, both directions stay at their default value.
            If pose.Way = OrientationType.VectorUV AndAlso pose.Angle = 0 Then
                direction1 = pose.U
                direction2 = pose.V
            ElseIf pose.Way <> OrientationType.DefaultWay Then
                ' Get the full orientation matrix
                Dim raw As LittleMatrix = ElementMatrices.OrientationTransformMatrixSolid(pose)

                direction1.X = CommonUtilities.TruncateDigits(raw.Data(1, 1))
                direction1.Y = CommonUtilities.TruncateDigits(raw.Data(2, 1))
                direction1.Z = CommonUtilities.TruncateDigits(raw.Data(3, 1))
                direction2.X = CommonUtilities.TruncateDigits(raw.Data(1, 2))
                direction2.Y = CommonUtilities.TruncateDigits(raw.Data(2, 2))
                direction2.Z = CommonUtilities.TruncateDigits(raw.Data(3, 2))
            End If
        End If
        ' The grouping type, both directions and the thickness together form the category, so
        ' elements that differ in orientation or thickness land in different element sets.
        Return New ElementCategory(CalculiXGroupingType, direction1, direction2, thickness)
    End Function
End Class
