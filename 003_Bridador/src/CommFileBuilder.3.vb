' Turns the model's element, spring, gap and 6 DOF spring groups into the code_aster material
' section: one DEFI_MATERIAU definition per distinct material or spring pretension strain, one per
' gap group, then a single AFFE_MATERIAU block that maps mesh groups to those names. Beam, truss
' and shell groups are first merged into MaterialAssignment records and checked for tension-only
' and plastic rules before any text is appended to Sb. Names chosen while writing the definitions
' are kept in dictionaries and looked up again when writing the AFFE entries, so the definitions
' must come first. PlasticMaterial is called once per distinct material to add hardening keywords.
' Optional AFFE_VARC entries attach temperature fields for thermal loads and spring pretension.
Imports Bridador.code_aster

Partial Class CommFileBuilder

    ''' <summary>
    ''' Write the AFFE_MATERIAU block.
    ''' </summary>
    ''' <param name="beamGroups">List of beam groups to adjust.</param>
    ''' <param name="temperatures">Reference temperature for thermal expansion. Pass Nothing if you don't want a step to have temperature.</param>
    ''' <param name="pretensionTemperature">Reference temperature for pretension. Pass Nothing if you don't want a step to have pretension.</param>
    Private Sub WriteMaterials(beamGroups As List(Of BeamSectionGroup), trussGroups As List(Of TrussSectionGroup),
                               springGroups As List(Of SpringSectionGroup), sixDofSpringGroups As List(Of SixDofSpringGroup),
                               shellGroups As List(Of ShellGroup), temperatures As TemperatureVariable,
                               pretensionTemperature As TemperatureVariable)

        ' Assignments are gathered in beam, truss, shell order; this order fixes both the mat_N
        ' numbering and the order of the AFFE entries.
        Dim assignments As New List(Of MaterialAssignment)
        For Each group As BeamSectionGroup In beamGroups
            assignments.Add(New MaterialAssignment() With {.GroupName = group.GroupName, .Material = group.Material, .FirstElementId = group.FirstElementId, .ElementKind = "Beam"})
        Next
        For Each group As TrussSectionGroup In trussGroups
            assignments.Add(New MaterialAssignment() With {.GroupName = group.GroupName, .Material = group.Material, .FirstElementId = group.FirstElementId, .ElementKind = "Truss"})
        Next
        For Each group As ShellGroup In shellGroups
            assignments.Add(New MaterialAssignment() With {.GroupName = group.GroupName, .Material = group.Material, .FirstElementId = group.FirstElementId, .ElementKind = "Shell"})
        Next

        ' Every material used by at least one truss group gets a CABLE keyword later, even if the
        ' same material is also used on beams or shells.
        Dim cableMaterials As New HashSet(Of MaterialProperties)
        For Each group In trussGroups
            cableMaterials.Add(group.Material)
        Next

        ' These checks run before anything is appended, so a rejected model leaves Sb untouched by
        ' this method.
        For Each group In beamGroups
            If group.Material.MechanicalType = MaterialTypeType.TensionOnly Then Throw New InvalidOperationException($"Beam element {group.FirstElementId} has a tension only material. It's only allowed on truss elements. Turn on Element properties -> Truss for all elements using this material.")
        Next
        For Each group In shellGroups
            If group.Material.MechanicalType = MaterialTypeType.TensionOnly Then Throw New InvalidOperationException($"Shell element {group.FirstElementId} has a tension only material. It's only allowed on truss elements.")
        Next

        ' Check plastic materials.
        For Each assignment In assignments
            Dim mat As MaterialProperties = assignment.Material
            ' Materials without plasticity are accepted on any element kind, the two bilinear
            ' kinds only on shells, and every other plastic kind is rejected.
            Select Case mat.PlasticType
                Case MaterialTypeType.NoPlasticType
                Case MaterialTypeType.BilinearIsotropicHardening, MaterialTypeType.BilinearKinematicHardening
                    If assignment.ElementKind <> "Shell" Then Throw New InvalidOperationException($"{assignment.ElementKind} element {assignment.FirstElementId} has a plastic material. Only shells can be plastic in code_aster.")
                Case Else
                    Throw New InvalidOperationException($"{assignment.ElementKind} element {assignment.FirstElementId} has a plastic material type that can't be exported to code_aster. Only bilinear isotropic hardening and bilinear kinematic hardening are supported.")
            End Select
        Next

        ' Write common and unique materials.
        Dim uniqueMaterials As New Dictionary(Of MaterialProperties, String)
        For Each assignment In assignments
            Dim mat As MaterialProperties = assignment.Material
            ' Materials are deduplicated by the dictionary's key equality on MaterialProperties; a
            ' shared material is written once, and any error below names the first assignment that
            ' used it.
            If uniqueMaterials.ContainsKey(mat) Then Continue For
            ' Tension-only materials reaching this point can only come from truss groups, since
            ' beam and shell ones were rejected above.
            Dim isTrussTensionOnly As Boolean = mat.MechanicalType = MaterialTypeType.TensionOnly
            If mat.MechanicalType <> MaterialTypeType.Isotropic AndAlso Not isTrussTensionOnly Then
                Throw New InvalidOperationException($"{assignment.ElementKind} element {assignment.FirstElementId} doesn't have an isotropic elastic material. Only isotropic beam, truss and shell materials and tension only truss materials can be exported to code_aster.")
            End If
            Dim hasYoungsModulus As Boolean
            ' CalcProp reports through hasYoungsModulus whether a value exists; both a missing
            ' value and a value of zero or less are rejected.
            Dim youngsModulus As Double = mat.CalcProp(MaterialProp.FirstMechanical, hasYoungsModulus)
            If Not hasYoungsModulus OrElse youngsModulus <= 0 Then
                Throw New InvalidOperationException($"{assignment.ElementKind} element {assignment.FirstElementId} has no Young's modulus. Set it in its material.")
            End If
            Dim youngsModulus2 As Double = 0
            ' Despite its name, youngsModulus2 holds the Poisson ratio written as NU; tension-only
            ' trusses keep NU at 0.
            If Not isTrussTensionOnly Then youngsModulus2 = mat.Prop(MaterialProp.PoissonRatio)
            Dim tensileModulusRatio As Double = 1
            If isTrussTensionOnly Then
                ' For tension-only trusses the LastMechanical property becomes EC_SUR_E; other
                ' truss materials keep the ratio of 1.
                tensileModulusRatio = mat.Prop(MaterialProp.LastMechanical)
                If Double.IsNaN(tensileModulusRatio) OrElse Double.IsInfinity(tensileModulusRatio) OrElse tensileModulusRatio < 0 Then Throw New InvalidOperationException($"Truss element {assignment.FirstElementId} has an invalid compressive-to-tensile modulus ratio. It must be zero or more.")
            End If
            Dim density As Double = 0
            If mat.DensityType = MaterialTypeType.SimpleDensity Then density = mat.Prop(MaterialProp.FirstDensity)

            Dim ctext As String = "E=" + AsterNumber(youngsModulus) + ", NU=" + AsterNumber(youngsModulus2) + ", RHO=" + AsterNumber(density)
            ' ALPHA is written only when thermal or pretension temperatures exist, with 0.0 when
            ' there is only pretension; tension-only materials never get ALPHA, matching their
            ' exclusion from the thermal AFFE_VARC entry.
            If temperatures IsNot Nothing AndAlso Not isTrussTensionOnly Then
                ctext += ", ALPHA=" + AsterNumber(mat.Prop(MaterialProp.ThermalExpansionCoeff))
            ElseIf pretensionTemperature IsNot Nothing AndAlso Not isTrussTensionOnly Then
                ctext += ", ALPHA=0.0"
            End If

            ' The number is taken before adding, so names run mat_1, mat_2 and so on in first-use
            ' order.
            Dim name As String = "mat_" & uniqueMaterials.Count + 1
            uniqueMaterials.Add(mat, name)
            Sb.AppendLine("# " & CommentText(mat.Name))
            Dim cableText As String = ""
            If cableMaterials.Contains(mat) Then
                cableText = ", CABLE=_F(EC_SUR_E=" + AsterNumber(tensileModulusRatio) + ")"
            End If
            ' Plasticity and cable text follow ELAS inside the same DEFI_MATERIAU call.
            Sb.AppendLine(name & " = DEFI_MATERIAU(ELAS=_F(" + ctext + ")" & PlasticMaterial(assignment, youngsModulus) & cableText + ")")
            Sb.AppendLine()
        Next

        ' Write spring materials.
        Dim springMaterials As New Dictionary(Of Double, String)
        For Each group In springGroups
            If springMaterials.ContainsKey(group.PretensionStrain) Then Continue For
            Dim materialName As String = SpringMaterialName
            Dim alphaText As String = ""
            ' The comparison is exact, so only a strain of exactly zero uses the plain spring
            ' material.
            If group.PretensionStrain = 0.0 Then
                Sb.AppendLine("# Springs")
            Else
                materialName = PretensionMaterialPrefix & springMaterials.Count + 1
                alphaText = ", ALPHA=" & AsterNumber(group.PretensionStrain)
                Sb.AppendLine("# Springs with pre-tension, which is the thermal strain ALPHA with a temperature of 1")
            End If
            springMaterials.Add(group.PretensionStrain, materialName)
            ' Every spring material has E=1 and EC_SUR_E=1; only ALPHA differs between them.
            Sb.AppendLine(materialName & " = DEFI_MATERIAU(ELAS=_F(E=" + AsterNumber(1) + ", NU=0.0, RHO=0.0" & alphaText & "), CABLE=_F(EC_SUR_E=1.0))")
            Sb.AppendLine()
        Next

        ' Write gap materials.
        For Each group In GapGroups
            ' GapGroups is a class member rather than a parameter; each gap group gets its own
            ' definition under the name it already carries, even when stiffness and distance
            ' repeat.
            Sb.AppendLine("# " & CommentText(group.Material.Name))
            Sb.AppendLine(group.MaterialName + " = DEFI_MATERIAU(ELAS=_F(E=1.0, NU=0.0, RHO=0.0), DIS_CONTACT=_F(RIGI_NOR=" + AsterNumber(group.Stiffness) + ", DIST_1=" + AsterNumber(group.Distance) + ", DIST_2=0.0))")
            Sb.AppendLine()
        Next

        ' The placeholder is only written when no other material exists; otherwise the 6 DOF
        ' spring groups get no AFFE entry at all.
        Dim is6DofSpringModel As Boolean = assignments.Count = 0 AndAlso springGroups.Count = 0 AndAlso GapGroups.Count = 0 AndAlso sixDofSpringGroups.Count > 0
        If is6DofSpringModel Then
            Sb.AppendLine("# 6 DOF springs, which only need a material because AFFE_MATERIAU can't be empty. Their stiffness is in AFFE_CARA_ELEM.")
            Sb.AppendLine("mat_dis = DEFI_MATERIAU(ELAS=_F(E=1.0, NU=0.0, RHO=0.0))")
            Sb.AppendLine()
        End If

        ' Write the block.
        Sb.AppendLine("material = AFFE_MATERIAU(")
        Sb.AppendLine("    MODELE=model,")
        Sb.AppendLine("    AFFE=(")
        For Each assignment In assignments
            ' Every assignment name is present in uniqueMaterials because the writing loop above
            ' adds each material once.
            Sb.AppendLine("        _F(GROUP_MA='" & assignment.GroupName & "', MATER=" & uniqueMaterials(assignment.Material) & "),")
        Next
        For Each group In springMaterials
            ' Each distinct strain produces one entry listing all spring groups with that strain,
            ' in the order strains were first seen.
            Dim groupsWithStrain = (From e In springGroups Where e.PretensionStrain = group.Key).ToList
            Sb.AppendLine("        _F(GROUP_MA=" & NameTuple(groupsWithStrain.Select(Function(g) g.GroupName)) & ", MATER=" & group.Value & "),")
        Next
        For Each group In GapGroups
            Sb.AppendLine("        _F(GROUP_MA='" & group.GroupName & "', MATER=" & group.MaterialName & "),")
        Next
        If is6DofSpringModel Then
            Sb.AppendLine("        _F(GROUP_MA=" & NameTuple(sixDofSpringGroups.Select(Function(group) group.GroupName)) + ", MATER=mat_dis),")
        End If
        Sb.AppendLine("    ),")

        Dim avarc As New List(Of String)
        ' Tension-only truss groups are left out of the thermal field, since their materials carry
        ' no ALPHA.
        Dim assignmentsOrdinarilyAffected = (From assignment In assignments Where assignment.Material.MechanicalType <> MaterialTypeType.TensionOnly).ToList
        If temperatures IsNot Nothing AndAlso assignmentsOrdinarilyAffected.Count > 0 Then
            ' The trailing comma keeps a single name a Python tuple, for example ('beams',).
            Dim gma = "(" & String.Join(", ", From assignment In assignmentsOrdinarilyAffected Select "'" & assignment.GroupName & "'") & ",)"
            avarc.Add("_F(GROUP_MA=" & gma & ", NOM_VARC='TEMP', " & temperatures.Operands & ", VALE_REF=" & AsterNumber(temperatures.ReferenceTemperature) & ")")
        End If
        If pretensionTemperature IsNot Nothing Then
            ' The pretension field covers only springs with nonzero strain, the ones whose
            ' material has ALPHA.
            Dim pretensionSpringGroups = (From group In springGroups Where group.PretensionStrain <> 0.0).ToList
            avarc.Add("_F(GROUP_MA=" + NameTuple(pretensionSpringGroups.Select(Function(group) group.GroupName)) + ", NOM_VARC='TEMP', " & pretensionTemperature.Operands & ", VALE_REF=" & AsterNumber(pretensionTemperature.ReferenceTemperature) & ")")
        End If
        ' AFFE_VARC is omitted entirely when neither temperature applies.
        If avarc.Count > 0 Then
            Sb.AppendLine("    AFFE_VARC=(")
            For Each entry In avarc
                Sb.AppendLine("        " & entry & ",")
            Next
            Sb.AppendLine("    ),")
        End If

        Sb.AppendLine(")")
        Sb.AppendLine()
    End Sub

    ''' <summary>Get the code_aster text for adding plasticity to a material.</summary>
    Private Shared Function PlasticMaterial(assignment As MaterialAssignment, youngsModulus As Double) As String
        ' Only called once per distinct material while its DEFI_MATERIAU line is written.
        Dim mat As MaterialProperties = assignment.Material

        Select Case mat.PlasticType
            Case MaterialTypeType.NoPlasticType
                Return ""

            Case Else
                Dim yieldStrength As Double = mat.Prop(MaterialProp.FirstPlastic)
                ' The yield strength must be finite and positive, otherwise export stops.
                If Double.IsNaN(yieldStrength) OrElse Double.IsInfinity(yieldStrength) OrElse yieldStrength <= 0 Then
                    Throw New InvalidOperationException($"{assignment.ElementKind} element {assignment.FirstElementId} has a plastic material with no yield strength. Set it to a positive value in its material.")
                End If

                Dim tangentModulus As Double = mat.Prop(MaterialProp.TangentModulus)
                If Double.IsNaN(tangentModulus) OrElse Double.IsInfinity(tangentModulus) OrElse tangentModulus <= 0 Then
                    Throw New InvalidOperationException($"{assignment.ElementKind} element {assignment.FirstElementId} has a plastic material with no tangent modulus. Set it to a positive value in its material.")
                End If

                ' The slope is E times the tangent modulus over their sum; for E=200000 and 2000
                ' this gives 400000000/202000, about 1980.2.
                Dim dsde As Double = youngsModulus * tangentModulus / (youngsModulus + tangentModulus)
                Dim an As String = ", ECRO_LINE=_F(D_SIGM_EPSI=" & AsterNumber(dsde) & ", SY=" & AsterNumber(yieldStrength) & ")"
                If mat.PlasticType = MaterialTypeType.BilinearKinematicHardening Then
                    ' Code_aster needs _C, which is C_armstrong_frederick in the manual, also known as (2 / 3) C in Abaqus.
                    Dim c = (2 / 3) * youngsModulus * dsde / (youngsModulus - dsde)
                    an += ", PRAGER=_F(C=" & AsterNumber(c) & ")"
                End If
                Return an
        End Select
    End Function

End Class
