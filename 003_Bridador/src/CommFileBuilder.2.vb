' Turns the model's line elements into named mesh cell groups for a code_aster export, and appends
' the result-output commands of the command file to the shared Sb builder. Each Add…Groups
' function walks every element id from 1 to Model.NumElements. It throws InvalidOperationException
' for elements the export can't represent, and adds each accepted cell to a group made through
' Mesh.AddGroup, reusing a group whose material, section values or stiffnesses match exactly.
' AddSpringGroups first gathers pre-tension length adjustments so they can be folded into each
' spring's section and initial strain. WriteResults then takes the beam, cable and shell groups,
' checks them against RequestedMacros, and appends CALC_CHAMP, POST_CHAMP and IMPR_RESU blocks
' that read and extend a results concept named result defined earlier in the script.
Partial Class CommFileBuilder

    ''' <summary>
    ''' Each requested macro is turned into code_aster component names only when the model has
    ''' elements that carry them, so a rotation macro on a model without rotational DOFs adds
    ''' nothing. If every list ends up empty, the method returns before writing anything and
    ''' _WritesResults keeps its previous value. Otherwise the CALC_CHAMP blocks are written first,
    ''' because POST_CHAMP and IMPR_RESU read the fields they add to result.
    ''' </summary>
    Private Sub WriteResults(beamGroups As List(Of BeamSectionGroup), cableGroupNames As List(Of String), hasRotationalSixDofSprings As Boolean, shellGroups As List(Of ShellGroup))
        Dim hasShells = shellGroups.Count > 0
        ' Rotational DOFs exist only with beams, shells, rotational 6 DOF springs or reference
        ' nodes; this flag gates the DRX/DRY/DRZ components for both displacement and reaction
        ' output.
        Dim hasBeamsRotationsOrReferenceNodes = beamGroups.Count > 0 OrElse hasRotationalSixDofSprings OrElse ReferenceNodeIds.Count > 0 OrElse hasShells
        ' Build lists of field variables to request.
        Dim rotationFields As New List(Of String)
        ' rotationFields gathers every DEPL component to print: translations when displacement is
        ' requested, then rotations when they exist, e.g. both macros give DX, DY, DZ, DRX, DRY,
        ' DRZ.
        If RequestedMacros.Contains(FieldVariableType.DisplacementMag) Then
            rotationFields.AddRange({"DX", "DY", "DZ"})
        End If
        If hasBeamsRotationsOrReferenceNodes AndAlso RequestedMacros.Contains(FieldVariableType.RotationX) Then
            rotationFields.AddRange({"DRX", "DRY", "DRZ"})
        End If
        Dim beamForceFields As New List(Of String)
        ' Beam section forces are SIEF_ELNO components, and each macro adds its local directions,
        ' e.g. SectionForceV plus BendingMomentV gives VY, VZ, MFY, MFZ.
        If beamGroups.Count > 0 Then
            If RequestedMacros.Contains(FieldVariableType.SectionForceU) Then
                beamForceFields.Add("N")
            End If
            If RequestedMacros.Contains(FieldVariableType.SectionForceV) Then
                beamForceFields.AddRange({"VY", "VZ"})
            End If
            If RequestedMacros.Contains(FieldVariableType.Torsion) Then
                beamForceFields.Add("MT")
            End If
            If RequestedMacros.Contains(FieldVariableType.BendingMomentV) Then
                beamForceFields.AddRange({"MFY", "MFZ"})
            End If
        End If
        ' Cables carry only the axial force N, so SectionForceU alone decides whether their forces
        ' are computed.
        Dim hasCableForce = cableGroupNames.Count > 0 AndAlso RequestedMacros.Contains(FieldVariableType.SectionForceU)
        ' Cable displacements are written separately when node displacements aren't requested.
        Dim hasCableSeparateDisplacement = hasCableForce AndAlso Not RequestedMacros.Contains(FieldVariableType.DisplacementMag)
        Dim shellLoadForceFields As New List(Of String)
        ' Shell resultants come from EFGE_ELNO: ForcePerLengthU adds the membrane and transverse
        ' shear resultants, and MomentPerLengthU adds the bending moments.
        If hasShells Then
            If RequestedMacros.Contains(FieldVariableType.ForcePerLengthU) Then
                shellLoadForceFields.AddRange({"NXX", "NYY", "NXY", "QX", "QY"})
            End If
            If RequestedMacros.Contains(FieldVariableType.MomentPerLengthU) Then
                shellLoadForceFields.AddRange({"MXX", "MYY", "MXY"})
            End If
        End If
        ' StressUU on shells triggers SIGM_ELNO, whose layered values are extracted by POST_CHAMP
        ' further down.
        Dim hasShellUU = hasShells AndAlso RequestedMacros.Contains(FieldVariableType.StressUU)
        Dim reactionFields As New List(Of String)
        If RequestedMacros.Contains(FieldVariableType.ReactionForceMag) Then
            reactionFields.AddRange({"DX", "DY", "DZ"})
        End If
        If hasBeamsRotationsOrReferenceNodes AndAlso RequestedMacros.Contains(FieldVariableType.ReactionMomentMag) Then
            reactionFields.AddRange({"DRX", "DRY", "DRZ"})
        End If
        ' Is there anything to write?
        If rotationFields.Count = 0 And beamForceFields.Count = 0 And Not hasCableForce And shellLoadForceFields.Count = 0 And Not hasShellUU And reactionFields.Count = 0 Then Exit Sub
        ' --- reaction forces and moments ---
        If reactionFields.Count > 0 Then
            ' REAC_NODA is computed over the whole model, so no GROUP_MA is written; reuse=result
            ' adds the field to the existing concept instead of creating a new one.
            Sb.AppendLine("result = CALC_CHAMP(")
            Sb.AppendLine("    reuse=result,")
            Sb.AppendLine("    RESULTAT=result,")
            Sb.AppendLine("    FORCE=('REAC_NODA',),")
            Sb.AppendLine(")")
            Sb.AppendLine()
        End If
        ' --- forces and moments at beam elements and cables ---
        If beamForceFields.Count > 0 Or hasCableForce Then
            ' Beam groups are listed only when beam components are requested, so cables can be
            ' computed on their own. The trailing comma after the joined names keeps a single name
            ' a Python tuple, e.g. ('beam_A',).
            Dim beamGroupNames As New List(Of String)
            If beamForceFields.Count > 0 Then
                beamGroupNames.AddRange(beamGroups.Select(Function(group) group.GroupName))
            End If
            If hasCableForce Then beamGroupNames.AddRange(cableGroupNames)
            Sb.AppendLine("result = CALC_CHAMP(")
            Sb.AppendLine("    reuse=result,")
            Sb.AppendLine("    RESULTAT=result,")
            Sb.AppendLine($"    GROUP_MA=({String.Join(", ", beamGroupNames.Select(Function(name) $"'{name}'"))},),")
            Sb.AppendLine($"    CONTRAINTE=('SIEF_ELNO',),")
            Sb.AppendLine(")")
            Sb.AppendLine()
        End If
        ' --- forces and moments at shells ---
        If shellLoadForceFields.Count > 0 Or hasShellUU Then
            ' One CALC_CHAMP on all shell groups requests EFGE_ELNO, SIGM_ELNO or both, depending
            ' on which shell macros are present.
            Dim shellStressFieldNames As New List(Of String)
            If shellLoadForceFields.Count > 0 Then
                shellStressFieldNames.Add("EFGE_ELNO")
            End If
            If hasShellUU Then
                shellStressFieldNames.Add("SIGM_ELNO")
            End If
            Sb.AppendLine("result = CALC_CHAMP(")
            Sb.AppendLine("    reuse=result,")
            Sb.AppendLine("    RESULTAT=result,")
            Sb.AppendLine($"    GROUP_MA={NameTuple(shellGroups.Select(Function(group) group.GroupName))},")
            Sb.AppendLine($"    CONTRAINTE={NameTuple(shellStressFieldNames)},")
            Sb.AppendLine(")")
            Sb.AppendLine()
        End If
        ' --- stress in shells and in plastic shells, extracted at three layers ---
        Dim stressSets As New List(Of ShellStressSet)
        ' Shell groups are split by IsPlasticShell, and each non-empty part becomes one
        ' ShellStressSet, so there are zero, one or two sets.
        If hasShellUU Then
            Dim shellSigGroups = shellGroups.Where(Function(group) Not IsPlasticShell(group.Material)).ToList
            Dim plasticSigpGroups = shellGroups.Where(Function(group) IsPlasticShell(group.Material)).ToList
            If shellSigGroups.Count > 0 Then stressSets.Add(New ShellStressSet() With {.Groups = shellSigGroups, .Layers = 1, .ConceptPrefix = "sig_", .FieldNames = CodeAsterStudyFiles.ShellStressFieldNames})
            If plasticSigpGroups.Count > 0 Then stressSets.Add(New ShellStressSet() With {.Groups = plasticSigpGroups, .Layers = 3, .ConceptPrefix = "sigp_", .FieldNames = CodeAsterStudyFiles.PlasticShellStressFieldNames})
            For Each stressSet In stressSets
                ' Picks the bottom, middle and top layer numbers: Layers=3 gives {1, 2, 3}, while
                ' Layers=1 gives {1, 1, 1}, so a single layer is sampled at all three ShellLevels.
                Dim layerIndex() As Integer = {1, (stressSet.Layers + 1) \ 2, stressSet.Layers}
                For index = 0 To 2
                    ' Each of the three extractions becomes its own concept, so IMPR_RESU can
                    ' print it under a distinct MED field name.
                    Sb.AppendLine($"{stressSet.ConceptName(index)} = POST_CHAMP(")
                    Sb.AppendLine("    RESULTAT=result,")
                    ' A single set holds every shell group, so the group restriction is written
                    ' only when elastic and plastic groups must be told apart.
                    If stressSets.Count > 1 Then
                        Sb.AppendLine($"    GROUP_MA={NameTuple(stressSet.Groups.Select(Function(group) group.GroupName))},")
                    End If
                    Sb.AppendLine($"    EXTR_COQUE=_F(NOM_CHAM='SIGM_ELNO', NUME_COUCHE={layerIndex(index)}, NIVE_COUCHE='{CodeAsterStudyFiles.ShellLevels(index)}'),")
                    Sb.AppendLine(")")
                    Sb.AppendLine()
                Next
            Next
        End If
        ' --- result exporting ---
        Sb.AppendLine("IMPR_RESU(")
        Sb.AppendLine("    FORMAT='MED',")
        Sb.AppendLine($"    UNITE={80},")
        ' Every _F block below is conditional, but the early exit guarantees at least one: each
        ' condition that let the method continue emits a block here.
        Sb.AppendLine("    RESU=(")
        ' Translations and rotations share one DEPL block whose NOM_CMP lists whatever
        ' rotationFields gathered.
        If rotationFields.Count > 0 Then
            Sb.AppendLine("        _F(")
            Sb.AppendLine("            RESULTAT=result,")
            Sb.AppendLine("            NOM_CHAM='DEPL',")
            Sb.AppendLine("            NOM_CHAM_MED='DEPL',")
            Sb.AppendLine($"            NOM_CMP=({String.Join(", ", rotationFields.Select(Function(component) $"'{component}'"))}),")
            Sb.AppendLine("        ),")
        End If
        If beamForceFields.Count > 0 Then
            Sb.AppendLine("        _F(")
            Sb.AppendLine("            RESULTAT=result,")
            Sb.AppendLine("            NOM_CHAM='SIEF_ELNO',")
            Sb.AppendLine("            NOM_CHAM_MED='SIEF_ELNO',")
            Sb.AppendLine($"            GROUP_MA={GroupNameTuple(beamGroups)},")
            Sb.AppendLine($"            NOM_CMP=({String.Join(", ", beamForceFields.Select(Function(component) $"'{component}'"))}),")
            Sb.AppendLine("        ),")
        End If
        ' Cable forces go to their own MED field, SIEF_ELNO_TRUSS, so they stay apart from the
        ' beam SIEF_ELNO block and its different component list.
        If hasCableForce Then
            Sb.AppendLine("        _F(")
            Sb.AppendLine("            RESULTAT=result,")
            Sb.AppendLine("            NOM_CHAM='SIEF_ELNO',")
            Sb.AppendLine("            NOM_CHAM_MED='SIEF_ELNO_TRUSS',")
            Sb.AppendLine($"            GROUP_MA={NameTuple(cableGroupNames)},")
            Sb.AppendLine("            NOM_CMP=('N',),")
            Sb.AppendLine("        ),")
        End If
        ' When cable forces are printed but DisplacementMag isn't requested, translations are
        ' still printed as DEPL_TRUSS, with no group restriction.
        If hasCableSeparateDisplacement Then
            Sb.AppendLine("        _F(")
            Sb.AppendLine("            RESULTAT=result,")
            Sb.AppendLine("            NOM_CHAM='DEPL',")
            Sb.AppendLine("            NOM_CHAM_MED='DEPL_TRUSS',")
            Sb.AppendLine("            NOM_CMP=('DX', 'DY', 'DZ'),")
            Sb.AppendLine("        ),")
        End If
        If shellLoadForceFields.Count > 0 Then
            Sb.AppendLine("        _F(")
            Sb.AppendLine("            RESULTAT=result,")
            Sb.AppendLine("            NOM_CHAM='EFGE_ELNO',")
            Sb.AppendLine("            NOM_CHAM_MED='EFGE_ELNO',")
            Sb.AppendLine($"            GROUP_MA={NameTuple(shellGroups.Select(Function(group) group.GroupName))},")
            Sb.AppendLine($"            NOM_CMP=({String.Join(", ", shellLoadForceFields.Select(Function(component) $"'{component}'"))}),")
            Sb.AppendLine("        ),")
        End If
        ' Writes three blocks per stress set, reading the POST_CHAMP concepts made above;
        ' FieldNames(index) gives each layer its MED field name.
        For Each stressSet In stressSets
            For index = 0 To 2
                Sb.AppendLine("        _F(")
                Sb.AppendLine($"            RESULTAT={stressSet.ConceptName(index)},")
                Sb.AppendLine("            NOM_CHAM='SIGM_ELNO',")
                Sb.AppendLine($"            NOM_CHAM_MED='{stressSet.FieldNames(index)}',")
                If stressSets.Count > 1 Then
                    Sb.AppendLine($"            GROUP_MA={NameTuple(stressSet.Groups.Select(Function(group) group.GroupName))},")
                End If
                Sb.AppendLine("        ),")
            Next
        Next
        If reactionFields.Count > 0 Then
            Sb.AppendLine("        _F(")
            Sb.AppendLine("            RESULTAT=result,")
            Sb.AppendLine("            NOM_CHAM='REAC_NODA',")
            Sb.AppendLine("            NOM_CHAM_MED='REAC_NODA',")
            Sb.AppendLine($"            NOM_CMP=({String.Join(", ", reactionFields.Select(Function(component) $"'{component}'"))}),")
            Sb.AppendLine("        ),")
        End If
        Sb.AppendLine("    ),")
        Sb.AppendLine(")")
        Sb.AppendLine()
        ' Set only after IMPR_RESU is appended, so it records that the command file prints
        ' results.
        _WritesResults = True
    End Sub

    ''' <summary>
    ''' Fills the two lists passed in rather than returning new ones, and reuses any section group
    ''' already in sectionGroups when its material matches. Each beam cell joins exactly one section
    ''' group and one orientation group, and each group is created on the first element that needs
    ''' it.
    ''' </summary>
    Private Sub AddBeamGroups(sectionGroups As List(Of BeamSectionGroup), orientationGroups As List(Of BeamOrientationGroup))
        ' Divide beam elements into section and orientation groups.
        Dim orientationGroupByKey As New Dictionary(Of String, BeamOrientationGroup)
        Dim memberCount = Model.NumElements
        For memberId = 1 To memberCount
            Dim member = Model.Element(memberId)
            If Not member.IsBeam Then Continue For
            ' Only LINE2 beams pass; the message names the POU_D_T_GD element the export uses.
            If member.Shape <> ShapeType.LINE2 Then Throw New InvalidOperationException($"Element {memberId} is a 3-node beam. code_aster's large rotation Timoshenko beam (POU_D_T_GD) only supports 2-node beams.")
            Dim material = member.MaterialNeverNone
            ' Get the section group of the element.
            Dim sectionGroup = sectionGroups.Find(Function(group) group.Material Is material)
            ' The Find above matches by material object identity (Is), not by equal property
            ' values, so two separate but identical materials give two groups.
            If sectionGroup Is Nothing Then
                Dim newGroupName = "beam"
                ' The component name is used only when ComponentId is a valid index into
                ' Model.Components; otherwise the group is plain "beam". The stored GroupName is
                ' read back from Mesh at the new index.
                If member.ComponentId >= 0 And member.ComponentId < Model.Components.Count Then newGroupName = "beam_" & Model.Components.Name(member.ComponentId)
                Dim newGroupIndex = Mesh.AddGroup(newGroupName)
                sectionGroup = New BeamSectionGroup With {.GroupIndex = newGroupIndex, .GroupName = Mesh(newGroupIndex), .Material = material, .FirstElementId = memberId}
                sectionGroups.Add(sectionGroup)
            End If
            Mesh.AddCellToGroups(memberId, sectionGroup.GroupIndex)
            ' Calculate vector_y and get or create the corresponding orientation group.
            Dim pose = Poses(memberId)
            ' The orientation is checked before vector_y is computed from the element, its pose
            ' and its material; elements whose vector_y yields the same OrientationKey share one
            ' group.
            CheckBeamOrientation(memberId, pose)
            Dim orientationY = BeamVectorY(member, pose, material)
            Dim key = OrientationKey(orientationY)
            Dim orientationGroup As BeamOrientationGroup = Nothing
            If Not orientationGroupByKey.TryGetValue(key, orientationGroup) Then
                ' Names are numbered from the list size, e.g. ori_1 for the first group when the
                ' list starts empty.
                Dim newGroupIndex = Mesh.AddGroup($"ori_{orientationGroups.Count + 1}")
                orientationGroup = New BeamOrientationGroup With {.GroupIndex = newGroupIndex, .GroupName = Mesh(newGroupIndex), .VectorY = orientationY}
                orientationGroups.Add(orientationGroup)
                orientationGroupByKey.Add(key, orientationGroup)
            End If
            Mesh.AddCellToGroups(memberId, orientationGroup.GroupIndex)
        Next
    End Sub

    ''' <summary>
    ''' Works like the section grouping in AddBeamGroups, but for trusses exported as cables. It
    ''' makes one group per material object, named truss or truss_ plus the component name, and
    ''' returns a new list.
    ''' </summary>
    Private Function AddTrussGroups() As List(Of TrussSectionGroup)
        Dim groups As New List(Of TrussSectionGroup)
        Dim memberCount = Model.NumElements
        For memberId = 1 To memberCount
            Dim member = Model.Element(memberId)
            If Not IsExportedTruss(member) Then Continue For
            If member.Shape <> ShapeType.LINE2 Then Throw New InvalidOperationException($"Element {memberId} is a 3-node truss. Trusses are exported as code_aster's cable element (CABLE), which only supports 2-node elements.")
            Dim material = member.MaterialNeverNone
            ' Get the section group of the element.
            Dim group = groups.Find(Function(gp) gp.Material Is material)
            If group Is Nothing Then
                Dim newGroupName = "truss"
                If member.ComponentId >= 0 And member.ComponentId < Model.Components.Count Then newGroupName = "truss_" & Model.Components.Name(member.ComponentId)
                Dim newGroupIndex = Mesh.AddGroup(newGroupName)
                group = New TrussSectionGroup With {.GroupIndex = newGroupIndex, .GroupName = Mesh(newGroupIndex), .Material = material, .FirstElementId = memberId}
                groups.Add(group)
            End If
            Mesh.AddCellToGroups(memberId, group.GroupIndex)
        Next
        Return groups
    End Function

    ''' <summary>
    ''' Truss line elements whose material is a 6 DOF spring/damper/gap are left out here.
    ''' </summary>
    Private Shared Function IsExportedTruss(element As ElementWrapper) As Boolean
        Return element.IsLine AndAlso element.Truss AndAlso Not element.MaterialNeverNone.IsSpring6DofSpringDamperGap
    End Function

    ''' <summary>
    ''' Maps each spring to a cable section that encodes its axial stiffness and any pre-tension
    ''' length adjustment; springs with equal section and pre-tension strain share a spring_N group.
    ''' </summary>
    Private Function AddSpringGroups() As List(Of SpringSectionGroup)
        Dim groups As New List(Of SpringSectionGroup)
        Dim lengthAdjustments = SpringLengthAdjustments()
        Dim memberCount = Model.NumElements
        For memberId = 1 To memberCount
            Dim member = Model.Element(memberId)
            If Not IsExportedSpring(member) Then Continue For
            If member.Shape <> ShapeType.LINE2 Then Throw New InvalidOperationException($"Element {memberId} is a 3-node spring. Springs are exported as code_aster's cable element (CABLE), which only supports 2-node elements.")
            Dim isDefined As Boolean
            ' CalcProp reports through isDefined whether the constant exists; a missing, zero or
            ' negative constant stops the export.
            Dim stiffnessL = member.MaterialNeverNone.CalcProp(MaterialProp.SpringConstant, isDefined)
            If Not isDefined OrElse stiffnessL <= 0 Then Throw New InvalidOperationException($"Spring element {memberId} has no spring constant. Set it to a positive value in its material.")
            Dim memberLength = member.Length(member.GetAllCoordinatesNonDeformed(Nothing))
            If memberLength <= 0 Then Throw New InvalidOperationException($"Spring element {memberId} has zero length. Springs between coincident nodes can't be exported to code_aster.")
            Dim adjustment As Double = 0
            ' Springs without a pre-tension section get adjustment 0, so newLength equals
            ' memberLength.
            If Not lengthAdjustments.TryGetValue(memberId, adjustment) Then adjustment = 0
            Dim newLength = memberLength - adjustment
            If newLength <= 0 Then Throw New InvalidOperationException($"Spring element {memberId} has a pre-tension section length adjustment that isn't less than its length.")
            ' Example: k=1000, L=2 and adjustment 0.5 give newLength 1.5 and section
            ' 1000*2*(4/3.5) ≈ 2285.71; with no adjustment the last factor is 1 and the section is
            ' k*L, here 2000.
            Dim section = stiffnessL * memberLength / 1 * (2 * memberLength / (memberLength + newLength))
            Dim pretensionStrain As Double = 0
            ' Same example: strain = -0.5*3.5/(2*4) = -0.21875, so a positive adjustment gives a
            ' negative initial strain, and zero adjustment leaves it at 0.
            If adjustment <> 0 Then pretensionStrain = -adjustment * (memberLength + newLength) / (2 * memberLength * memberLength)
            ' Get or create a SpringSectionGroup with the corresponding section and pre-tension strain.
            Dim group = groups.Find(Function(gp) gp.Section = section And gp.PretensionStrain = pretensionStrain)
            ' The Find above uses exact floating-point equality on Section and PretensionStrain,
            ' so springs whose computed values differ even slightly get separate groups.
            If group Is Nothing Then
                Dim newGroupIndex = Mesh.AddGroup("spring_" & (groups.Count + 1))
                group = New SpringSectionGroup With {.GroupIndex = newGroupIndex, .GroupName = Mesh(newGroupIndex), .Section = section, .PretensionStrain = pretensionStrain}
                groups.Add(group)
            End If
            Mesh.AddCellToGroups(memberId, group.GroupIndex)
        Next
        Return groups
    End Function

    ''' <summary>
    ''' Maps element id to length adjustment for each unsuppressed pre-tension section, and throws
    ''' for any section that can't be expressed as a fixed length change on one exported spring.
    ''' </summary>
    Private Function SpringLengthAdjustments() As Dictionary(Of Integer, Double)
        ' Which spring elements are affected by pre-tension sections?
        Dim adjustmentByMemberId As New Dictionary(Of Integer, Double)
        For Each m_selprop In Model.SelectionProperties.UnsuppressedItems(Of spPretensionSection)()
            Dim ns = m_selprop.GetNamedSelection
            ' Sections with an empty named selection are skipped rather than rejected.
            If ns Is Nothing OrElse ns.Count = 0 Then Continue For
            Dim displayName = CommonUtilities.Capitalize(m_selprop.DisplayName)
            Dim face As AFace
            ' OrElse stops before face is read when AppliedToLine fails, so face.ElemID is only
            ' used after AppliedToLine has set it.
            If Not m_selprop.AppliedToLine(Model, face) OrElse ns.Count > 1 OrElse Not IsExportedSpring(Model.Element(face.ElemID)) Then Throw New InvalidOperationException(displayName & " isn't applied to a single face of a spring element. Only pre-tension sections on springs can be exported to code_aster.")
            If m_selprop.LoadType <> spPretensionSection.LoadOptions.Adjustment Then Throw New InvalidOperationException(displayName & " has a force. Only a length adjustment can be exported to code_aster.")
            If m_selprop.DisplacementLoadScalar.Component.DependsOnTime Then Throw New InvalidOperationException(displayName & " depends on time, which can't be exported to code_aster.")
            Dim adjustment = m_selprop.DisplacementLoadScalar.NativeValueTimeless
            If Double.IsNaN(adjustment) OrElse Double.IsInfinity(adjustment) Then Throw New InvalidOperationException(displayName & " has an invalid length adjustment.")
            ' A second section on the same spring is rejected instead of being summed with the
            ' first.
            If adjustmentByMemberId.ContainsKey(face.ElemID) Then Throw New InvalidOperationException($"Spring element {face.ElemID} has more than one pre-tension section.")
            adjustmentByMemberId.Add(face.ElemID, adjustment)
        Next
        Return adjustmentByMemberId
    End Function

    Private Shared Function IsExportedSpring(element As ElementWrapper) As Boolean
        Return element.IsLine AndAlso element.MaterialNeverNone.MechanicalType = MaterialTypeType.Spring
    End Function

    ''' <summary>
    ''' Groups 6 DOF spring lines by their six stiffnesses KU, KV, KW, KRU, KRV, KRW, so elements
    ''' with an identical sequence share an sdof_N group.
    ''' </summary>
    Private Function AddSixDofSpringGroups() As List(Of SixDofSpringGroup)
        Dim groups As New List(Of SixDofSpringGroup)
        Dim memberCount = Model.NumElements
        For memberId = 1 To memberCount
            Dim member = Model.Element(memberId)
            If Not member.IsLine OrElse member.MaterialNeverNone.MechanicalType <> MaterialTypeType.SixDofSpring Then Continue For
            If member.Shape <> ShapeType.LINE2 Then Throw New InvalidOperationException($"Element {memberId} is a 3-node 6 DOF spring. Only 2-node 6 DOF springs can be exported to code_aster.")
            ' Spring stiffnesses should exist and be valid.
            Dim material = member.MaterialNeverNone
            Dim stiffnesses = {material.Prop(MaterialProp.KU), material.Prop(MaterialProp.KV), material.Prop(MaterialProp.KW), material.Prop(MaterialProp.KRU), material.Prop(MaterialProp.KRV), material.Prop(MaterialProp.KRW)}
            ' Only NaN and infinite values are rejected; zero or negative stiffnesses pass.
            If stiffnesses.Any(Function(stiffness) Double.IsNaN(stiffness) OrElse Double.IsInfinity(stiffness)) Then Throw New InvalidOperationException($"6 DOF spring element {memberId} has an invalid stiffness. Check its material.")
            ' Get or create a SixDofSpringGroup with the corresponding stiffnesses.
            Dim group = groups.Find(Function(gp) gp.Stiffnesses.SequenceEqual(stiffnesses))
            ' The Find above compares all six values in order with exact equality through
            ' SequenceEqual.
            If group Is Nothing Then
                Dim newGroupIndex = Mesh.AddGroup("sdof_" & (groups.Count + 1))
                group = New SixDofSpringGroup With {.GroupIndex = newGroupIndex, .GroupName = Mesh(newGroupIndex), .Stiffnesses = stiffnesses}
                groups.Add(group)
            End If
            Mesh.AddCellToGroups(memberId, group.GroupIndex)
        Next
        Return groups
    End Function

    ''' <summary>
    ''' Defers entirely to the element's IsSixDofSpring flag, whereas AddSixDofSpringGroups tests
    ''' line shape and material type directly.
    ''' </summary>
    Private Shared Function IsExportedSixDofSpring(element As ElementWrapper) As Boolean
        Return element.IsSixDofSpring
    End Function

End Class
