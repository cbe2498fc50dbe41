' Turns the model's supports, node-surface couplings and constraint equations into code_aster
' AFFE_CHAR_MECA commands, appending the text to the shared Sb builder and creating the node
' groups they name in Mesh. Each writer returns the MechanicalLoad entries it emitted, or an empty
' list when there is nothing to write, and each entry carries the load name and its time-function
' name. Displacement-type restraints are bucketed by time table and then by identical DOF values
' and transform, so nodes with the same restraint share one node group. Pinned supports, rigid
' couplings and constraint equations become multipoint relations written through
' WriteLinearRelations, while distributing couplings get their own LIAISON_RBE3 block. Invalid
' input raises InvalidOperationException naming the offending item.
Partial Class CommFileBuilder

    ''' <summary>
    ''' Gathers every displacement, rotation, frictionless, symmetry, fixed and single-node pinned
    ''' restraint as node/DOF/value entries, then writes one AFFE_CHAR_MECA per distinct time table.
    ''' The load named cd_1 is the constant one whenever constant restraints exist.
    ''' </summary>
    Private Function WriteDisplacementConstraints() As List(Of MechanicalLoad)
        Dim Result As New List(Of MechanicalLoad)
        ' Runs before the early return, so its checks apply even when no supported constraint kind
        ' is present.
        CheckUnsupportedConstraints()

        ' Single-node pinned supports count here because AddSingleNodePinnedSupports turns them
        ' into fixed translations in this same load, not into relations.
        If Model.SelectionProperties.UnsuppressedItems(Of spDisplacement).Count = 0 AndAlso
        Model.SelectionProperties.UnsuppressedItems(Of spNodeRotation).Count = 0 AndAlso
        Model.SelectionProperties.UnsuppressedItems(Of spFrictionlessSupport).Count = 0 AndAlso
        Model.SelectionProperties.UnsuppressedItems(Of spSymmetry).Count = 0 AndAlso
        Model.SelectionProperties.UnsuppressedItems(Of spFixedSupport).Count = 0 AndAlso
        SingleNodePinnedSupportNodes().Count = 0 Then

            Return Result
        End If

        Dim Constraints As List(Of ModelToInpConverter.ConstraintForExternalSolver) = Nothing
        Dim Transforms As List(Of ModelToInpConverter.TransformAxes) = Nothing
        Dim ConstraintsAndTransforms As Dictionary(Of Integer, Integer) = Nothing
        Dim Ffs As List(Of InterpolationTable) = Nothing

        For Each DispObject As spDisplacement In Model.SelectionProperties.UnsuppressedItems(Of spDisplacement)
            CheckTimeDependence(DispObject.DisplayName, {DispObject.DistanceLoadScalar.Component})
        Next
        For Each NodeRotation As spNodeRotation In Model.SelectionProperties.UnsuppressedItems(Of spNodeRotation)
            CheckTimeDependence(NodeRotation.DisplayName, {NodeRotation.AngleLoadScalar.Component})
        Next
        For Each FrictionlessSupport As spFrictionlessSupport In Model.SelectionProperties.UnsuppressedItems(Of spFrictionlessSupport)
            CheckTimeDependence(FrictionlessSupport.DisplayName, {FrictionlessSupport.DistanceLoadScalar.Component})
        Next

        ' The converter fills the four lists through its ByRef arguments. ConstraintsAndTransforms
        ' maps a node id to an index in Transforms, and each constraint's TimeTableIndex points
        ' into Ffs. A non-empty return string means failure.
        Dim Error1 = ModelToInpConverter.ConstraintsToTransformsAndConstraints(Model, Constraints, Transforms, ConstraintsAndTransforms, Ffs, Poses)
        If Error1 <> "" Then
            Throw New InvalidOperationException(Error1)
        End If

        Dim NumConstraints = Constraints.Count
        ' Keyed by time table, then node, then DOF. Sorted keys keep the output deterministic, and
        ' the constant bucket (-1) comes first.
        Dim ValuesByLoadByNode As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, SortedDictionary(Of PointLoad.PointLoadType, Double)))
        For Each Item In Constraints
            Dim V = Item.Value
            ' LoadIndex -1 marks a constant restraint. A zero value stays constant whatever its
            ' table, since any factor leaves it at zero.
            Dim LoadIndex = -1
            If V <> 0 Then
                Dim FfUnit = Ffs(Item.TimeTableIndex)
                ' A one-point table is folded into the value, so no time function is needed. For
                ' example, V = 2 with a single value 0.5 gives V = 1 in bucket -1. With several
                ' points, V stays unscaled and the bucket is the table index.
                If FfUnit.Count = 1 Then
                    V *= FfUnit.Value(0)
                Else
                    LoadIndex = Item.TimeTableIndex
                End If
            End If

            Dim ValuesByNode As SortedDictionary(Of Integer, SortedDictionary(Of PointLoad.PointLoadType, Double)) = Nothing
            If Not ValuesByLoadByNode.TryGetValue(LoadIndex, ValuesByNode) Then
                ValuesByNode = New SortedDictionary(Of Integer, SortedDictionary(Of PointLoad.PointLoadType, Double))
                ValuesByLoadByNode.Add(LoadIndex, ValuesByNode)
            End If

            Dim ValuesByDof As SortedDictionary(Of PointLoad.PointLoadType, Double) = Nothing
            If Not ValuesByNode.TryGetValue(Item.NodeId, ValuesByDof) Then
                ValuesByDof = New SortedDictionary(Of PointLoad.PointLoadType, Double)
                ValuesByNode.Add(Item.NodeId, ValuesByDof)
            End If

            ' A second entry for the same node and DOF in the same bucket overwrites the first.
            ValuesByDof(Item.Dof) = V
        Next

        ' Adds zero translations for single-node pinned supports to the constant bucket. It throws
        ' if one conflicts with an imposed displacement.
        AddSingleNodePinnedSupports(ValuesByLoadByNode)

        ' Can still be empty when the converter produced no constraints and there are no
        ' single-node pinned nodes.
        If ValuesByLoadByNode.Count = 0 Then
            Return Result
        End If

        Sb.AppendLine("# Displacement constraints, frictionless supports, symmetry, node rotations, fixed supports and pinned supports")
        Sb.AppendLine()

        For Each ValuesByNodeByLoad In ValuesByLoadByNode
            ' Numbering follows the sorted bucket order, so names and functions run cd_1/fd_1,
            ' cd_2/fd_2 and so on without gaps.
            Dim LoadNumber = Result.Count + 1

            Dim Load = New MechanicalLoad With {
                .LoadName = "cd_" & LoadNumber
            }

            ' Only buckets with a real time table get their own function written from that table.
            ' Constant buckets share the constant load function.
            If ValuesByNodeByLoad.Key >= 0 Then
                Load.FunctionName = "fd_" & LoadNumber
                WriteTimeFunction(Load.FunctionName, Ffs(ValuesByNodeByLoad.Key))
            Else
                Load.FunctionName = ConstantLoadFunction()
            End If

            Dim Groups As New List(Of ConstrainedNodeGroup)
            Dim GroupsByName As New Dictionary(Of String, ConstrainedNodeGroup)

            For Each ValuesByNode In ValuesByNodeByLoad.Value
                Dim NodeId = ValuesByNode.Key
                Dim TransformIndex As Integer = -1
                If Not ConstraintsAndTransforms.TryGetValue(NodeId, TransformIndex) Then TransformIndex = -1
                ' The key joins the transform index with the DOF=value list, with values formatted
                ' through AsterNumber. Two nodes with no transform and both holding DisplX=0 and
                ' DisplZ=0 get the same key and land in one group. Nodes that differ in transform
                ' or in any value get separate groups.
                Dim GroupName = TransformIndex & "|" & String.Join(",", ValuesByNode.Value.Select(Function(pair) CInt(pair.Key).ToString & "=" & AsterNumber(pair.Value)))

                Dim GroupStruct As ConstrainedNodeGroup = Nothing
                If Not GroupsByName.TryGetValue(GroupName, GroupStruct) Then
                    ' Groups are named disp_<load>_<k>, with k counting from 1 within this load.
                    ' The name written to the file is read back from Mesh by index.
                    Dim GroupIndex = Mesh.AddNodeGroup("disp_" & LoadNumber & "_" & (Groups.Count + 1))
                    GroupStruct = New ConstrainedNodeGroup() With {
                        .GroupIndex = GroupIndex,
                        .GroupName = Mesh(GroupIndex),
                        .TransformIndex = TransformIndex,
                        .Values = ValuesByNode.Value
                    }
                    Groups.Add(GroupStruct)
                    GroupsByName.Add(GroupName, GroupStruct)
                End If

                Mesh.AddNodeToGroups(NodeId, {GroupStruct.GroupIndex})
            Next
            Sb.AppendLine(Load.LoadName & " = AFFE_CHAR_MECA(")
            Sb.AppendLine("    MODELE=model,")

            ' Nodes without a transform are restrained in global axes through DDL_IMPO. Nodes with
            ' one go to LIAISON_OBLIQUE with the nautical angles of their Transforms entry. Each
            ' block is written only when at least one group needs it.
            If Groups.Exists(Function(candidate) candidate.TransformIndex < 0) Then
                Sb.AppendLine("    DDL_IMPO=(")
                For Each item In Groups
                    If item.TransformIndex < 0 Then
                        Sb.AppendLine("        _F(GROUP_NO='" & item.GroupName & "', " & DofValuesText(item.Values) & "),")
                    End If
                Next
                Sb.AppendLine("    ),")
            End If

            If Groups.Exists(Function(candidate) candidate.TransformIndex >= 0) Then
                Sb.AppendLine("    LIAISON_OBLIQUE=(")
                For Each item In Groups
                    If item.TransformIndex >= 0 Then
                        Sb.AppendLine("        _F(GROUP_NO='" & item.GroupName & "', ANGL_NAUT=" & NauticalAnglesText(Transforms(item.TransformIndex)) & ", " & DofValuesText(item.Values) & "),")
                    End If
                Next
                Sb.AppendLine("    ),")
            End If

            Sb.AppendLine(")")
            Sb.AppendLine()

            Result.Add(Load)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' For each single-node pinned support node, first checks every bucket for an existing
    ''' translational restraint on that node. Then sets DisplX, DisplY and DisplZ to zero in the
    ''' constant bucket, creating the bucket and the node entry when they are missing. Rotational
    ''' entries are left as they are.
    ''' </summary>
    Private Sub AddSingleNodePinnedSupports(valuesByLoad As SortedDictionary(Of Integer, SortedDictionary(Of Integer, SortedDictionary(Of PointLoad.PointLoadType, Double))))
        Dim Dofs As PointLoad.PointLoadType() = {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
        Dim ValueByDofToAdd As SortedDictionary(Of Integer, SortedDictionary(Of PointLoad.PointLoadType, Double)) = Nothing
        Dim ValueByDofToAddForNode As SortedDictionary(Of PointLoad.PointLoadType, Double) = Nothing

        For Each NodeId As Integer In SingleNodePinnedSupportNodes()
            For Each ValueByNodeByLoad As KeyValuePair(Of Integer, SortedDictionary(Of Integer, SortedDictionary(Of PointLoad.PointLoadType, Double))) In valuesByLoad
                Dim ValueByDofForNode As SortedDictionary(Of PointLoad.PointLoadType, Double) = Nothing
                If ValueByNodeByLoad.Value.TryGetValue(NodeId, ValueByDofForNode) Then
                    For Each Dof As PointLoad.PointLoadType In Dofs
                        Dim Value As Double
                        If ValueByDofForNode.TryGetValue(Dof, Value) Then
                            ' Any translational restraint in a time-table bucket conflicts, even a
                            ' zero one. So DisplX = 0 under table 2 throws, while DisplX = 0 in
                            ' bucket -1 is accepted and later rewritten as zero.
                            If ValueByNodeByLoad.Key >= 0 OrElse Value <> 0 Then
                                Throw New InvalidOperationException("Node " & NodeId & " has a " & spPinnedSupport.DefaultNameShared & " and a nonzero displacement.")
                            End If
                        End If
                    Next
                End If
            Next

            ValueByDofToAdd = Nothing
            ' The constant bucket is created lazily, because the converter may have produced only
            ' time-dependent restraints.
            If Not valuesByLoad.TryGetValue(-1, ValueByDofToAdd) Then
                ValueByDofToAdd = New SortedDictionary(Of Integer, SortedDictionary(Of PointLoad.PointLoadType, Double))
                valuesByLoad.Add(-1, ValueByDofToAdd)
            End If

            ValueByDofToAddForNode = Nothing
            If Not ValueByDofToAdd.TryGetValue(NodeId, ValueByDofToAddForNode) Then
                ValueByDofToAddForNode = New SortedDictionary(Of PointLoad.PointLoadType, Double)
                ValueByDofToAdd.Add(NodeId, ValueByDofToAddForNode)
            End If

            For Each Dof In Dofs
                ValueByDofToAddForNode(Dof) = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Only pinned supports whose selection holds at least two nodes produce relations here.
    ''' Single-node ones are written as fixed translations by WriteDisplacementConstraints. All
    ''' relations go into the one load cp_1.
    ''' </summary>
    Private Function WritePinnedSupports() As List(Of MechanicalLoad)
        Dim Result As New List(Of MechanicalLoad)
        Dim Mpcs As New List(Of MpcLowLevel)

        For Each Ps As spPinnedSupport In Model.SelectionProperties.UnsuppressedItems(Of spPinnedSupport)
            Dim Ns = Ps.GetNamedSelection
            If Ns Is Nothing OrElse Ns.Count < 2 Then
                Continue For
            End If
            Mpcs.AddRange(Ps.GenerateMpcs(Model, Poses))
        Next

        If Mpcs.Count = 0 Then
            Return Result
        End If

        Sb.AppendLine("# Pinned supports")
        Sb.AppendLine()

        Dim Load As New MechanicalLoad With {
            .LoadName = "cp_1",
            .FunctionName = ConstantLoadFunction()
        }

        WriteLinearRelations(Load, Mpcs, "pin_")

        Result.Add(Load)

        Return Result
    End Function

    ''' <summary>
    ''' Validates every unsuppressed coupling. Distributing (RBE3) ones are collected for
    ''' WriteRbe3Couplings, and rigid (RBE2) ones are expanded into relations. Any other subtype or
    ''' an invalid coupling aborts the export.
    ''' </summary>
    Private Function WriteNodeSurfaceCouplings() As List(Of MechanicalLoad)
        Dim Result As New List(Of MechanicalLoad)
        Dim Mpcs As New List(Of MpcLowLevel)
        Dim Rbe3Couplings As New List(Of spNodeSurfaceCoupling)

        For Each Item As spNodeSurfaceCoupling In Model.SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)
            If Item.SubType <> spNodeSurfaceCoupling.CouplingType.RBE2 And Item.SubType <> spNodeSurfaceCoupling.CouplingType.RBE3 Then
                Throw New InvalidOperationException(CommonUtilities.Capitalize(Item.DisplayName) & " is " & Item.SubTypeName & ". Only rigid (RBE2) and distributing (RBE3) node-surface coupling can be exported to code_aster.")
            End If
            If Not Item.Valid(Model) Then
                Throw New InvalidOperationException(CommonUtilities.Capitalize(Item.DisplayName) & " is incorrect.")
            End If
            If Item.SubType = spNodeSurfaceCoupling.CouplingType.RBE3 Then
                ' LIAISON_RBE3 below couples only DX-DY-DZ of the surface nodes, so surface
                ' rotations cannot be honoured.
                If Item.CoupleSurfaceRotDofs Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(Item.DisplayName) & " has " & spNodeSurfaceCoupling.CoupleSurfaceRotDofsText & " turned on. It must be off for " & Item.SubTypeName & ".")
                End If
                Rbe3Couplings.Add(Item)
            Else
                Dim TheseMpcs = Item.GenerateMpcs(Model, Poses).ToList
                For Each Mpc In TheseMpcs
                    Dim ReferenceNodeId = Mpc.CondensedTerm.NodeId
                    Dim ReferenceDof = Mpc.CondensedTerm.Dof
                    ' A reference node that has rotations passes with any DOF. Without rotations,
                    ' it must sit on a truss, spring, 6 DOF spring or gap, and only its
                    ' translations may be coupled.
                    If Not NodeHasRotations(ReferenceNodeId) Then
                        If Not IsTrussNode(ReferenceNodeId) AndAlso
                        Not IsSpringNode(ReferenceNodeId) AndAlso
                        Not IsSixDofSpringNode(ReferenceNodeId) AndAlso
                        Not IsGapNode(ReferenceNodeId) Then
                            Throw New InvalidOperationException(CommonUtilities.Capitalize(Item.DisplayName) & " is applied to node " & ReferenceNodeId & ", which isn't on a beam, truss, spring, 6 DOF spring, gap or shell. Only beams, trusses, springs, 6 DOF springs, gaps and shells can be exported to code_aster so far.")
                        End If
                        If ReferenceDof <> PointLoad.PointLoadType.DisplX AndAlso
                        ReferenceDof <> PointLoad.PointLoadType.DisplY AndAlso
                        ReferenceDof <> PointLoad.PointLoadType.DisplZ Then
                            Throw New InvalidOperationException(CommonUtilities.Capitalize(Item.DisplayName) & " couples " & PointLoad.TypeToShortTypeName(ReferenceDof) & " of node " & ReferenceNodeId & ", which is only on trusses, springs, gaps or 6 DOF springs without rotational stiffness, so it has no rotations in code_aster.")
                        End If
                    End If
                Next
                ' Relations are added only after every one of this coupling's relations passed the
                ' checks.
                Mpcs.AddRange(TheseMpcs)
            End If
        Next

        ' Rigid relations from all couplings share load cc_1, and RBE3 couplings share cc_2. The
        ' result therefore holds zero, one or two loads.
        If Mpcs.Count > 0 Then
            Sb.AppendLine("# Node-surface couplings, rigid (RBE2)")
            Sb.AppendLine()

            Dim Load As New MechanicalLoad With {
                .LoadName = "cc_1",
                .FunctionName = ConstantLoadFunction()
            }

            WriteLinearRelations(Load, Mpcs, "rbe_")

            Result.Add(Load)
        End If

        If Rbe3Couplings.Count > 0 Then
            Result.Add(WriteRbe3Couplings(Rbe3Couplings))
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Writes one _F per coupling: the reference node drives all six DOFs, and the surface nodes
    ''' follow in translation with their weights.
    ''' </summary>
    Private Function WriteRbe3Couplings(couplings As List(Of spNodeSurfaceCoupling)) As MechanicalLoad
        ' Shared by every coupling in this call, so a node used by several couplings, or as both
        ' master and slave, gets a single rbe3_<id> group.
        Dim NodeGroupByNode As New Dictionary(Of Integer, String)
        Sb.AppendLine("# Node-surface couplings, distributing (RBE3)")
        Sb.AppendLine()

        Dim Load As New MechanicalLoad With {
            .LoadName = "cc_2",
            .FunctionName = ConstantLoadFunction()
        }
        Sb.AppendLine(Load.LoadName & " = AFFE_CHAR_MECA(")
        Sb.AppendLine("    MODELE=model,")
        Sb.AppendLine("    LIAISON_RBE3=(")

        For Each Item As spNodeSurfaceCoupling In couplings
            Dim Weights = Item.Rbe3MechanicalWeights(Model, Poses)
            ' Weights with a magnitude of at most 1e-15 are dropped, and nodes are sorted so
            ' GROUP_NO_ESCL and COEF_ESCL line up pair by pair. For example, weights {7: 0.5, 3:
            ' 0.5, 9: 0} give nodes [3, 7] with coefficients [0.5, 0.5].
            Dim SortedNonZeroNodes = (From candidate In Weights.Keys
                                      Where Math.Abs(Weights(candidate)) > 1.0E-15
                                      Order By candidate).ToList
            If SortedNonZeroNodes.Count = 0 Then
                Throw New InvalidOperationException(CommonUtilities.Capitalize(Item.DisplayName) & " has no surface nodes with a nonzero weight.")
            End If

            Dim NodeGroupNames As New List(Of String)
            For Each NodeId In SortedNonZeroNodes
                If Not IsBeamNode(NodeId) AndAlso
                    Not IsTrussNode(NodeId) AndAlso
                    Not IsSpringNode(NodeId) AndAlso
                    Not IsSixDofSpringNode(NodeId) AndAlso
                    Not IsGapNode(NodeId) AndAlso
                    Not IsShellNode(NodeId) Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(Item.DisplayName) & " is applied to node " & NodeId & ", which isn't on a beam, truss, spring, 6 DOF spring, gap or shell. Only beams, trusses, springs, 6 DOF springs, gaps and shells can be exported to code_aster so far.")
                End If
                NodeGroupNames.Add("'" & SingleNodeGroup(NodeId, NodeGroupByNode, "rbe3_") & "'")
            Next

            Sb.AppendLine("        _F(")
            Sb.AppendLine("            GROUP_NO_MAIT='" & SingleNodeGroup(Item.TheNodeId.Value, NodeGroupByNode, "rbe3_") & "',")
            Sb.AppendLine("            DDL_MAIT=('DX', 'DY', 'DZ', 'DRX', 'DRY', 'DRZ'),")
            WriteTuple("GROUP_NO_ESCL", NodeGroupNames, 12)
            Sb.AppendLine("            DDL_ESCL='DX-DY-DZ',")
            WriteTuple("COEF_ESCL", SortedNonZeroNodes.Select(Function(nodeId) AsterNumber(Weights(nodeId))), 12)
            Sb.AppendLine("        ),")
        Next

        Sb.AppendLine("    ),")
        Sb.AppendLine(")")
        Sb.AppendLine()

        Return Load
    End Function

    ''' <summary>
    ''' Exports only homogeneous equations. Each term must use one of the six mechanical DOFs, refer
    ''' to an existing node that has that DOF, and not repeat a node/DOF pair. The first term
    ''' becomes the condensed term, and the rest are retained terms. All equations share load ce_1.
    ''' </summary>
    Private Function WriteConstraintEquations() As List(Of MechanicalLoad)
        Dim Result As New List(Of MechanicalLoad)
        Dim Mpcs As New List(Of MpcLowLevel)

        For Each spEq As spConstraintEquation In Model.SelectionProperties.UnsuppressedItems(Of spConstraintEquation)
            If spEq.ConstantValue <> 0 Then
                Throw New InvalidOperationException(CommonUtilities.Capitalize(spEq.DisplayName) & " has a constant of " & spEq.ConstantValue & ". It must be zero for " & ModelData.AnalysisTypeName(Model.AnalysisType) & ".")
            End If

            Dim Terms As List(Of NodeDofValue) = spEq.TermsNative
            Dim UsedDofs As New HashSet(Of NodeAndDof)
            Dim Mpc As New MpcLowLevel(False)

            For Each Term As NodeDofValue In Terms
                Select Case Term.Dof
                    Case PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ,
                         PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ
                    Case Else
                        Throw New InvalidOperationException(CommonUtilities.Capitalize(spEq.DisplayName) & " has a term with " & PointLoad.TypeToShortTypeName(Term.Dof) & ". Only ux, uy, uz, rx, ry and rz can be exported to code_aster.")
                End Select

                If Term.NodeId < 1 OrElse Term.NodeId > Model.NumNodes Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(spEq.DisplayName) & " refers to node " & Term.NodeId & ", which doesn't exist.")
                End If

                If Not NodeHasDof(Term.NodeId, Term.Dof) Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(spEq.DisplayName) & " refers to " & PointLoad.TypeToShortTypeName(Term.Dof) & " of node " & Term.NodeId & ", which doesn't have that degree of freedom in code_aster. Translations need the node to be on a beam, shell, truss, spring, 6 DOF spring or gap, have a point mass or be the reference node of a node-surface coupling, and rotations need it to be on a beam, a shell or a 6 DOF spring with rotational stiffness or be a reference node.")
                End If

                If Not UsedDofs.Add(Term.NodeDof) Then
                    Throw New InvalidOperationException(CommonUtilities.Capitalize(spEq.DisplayName) & " has more than one term on " & PointLoad.TypeToShortTypeName(Term.Dof) & " of node " & Term.NodeId & ".")
                End If

                ' A node id of 0 means the condensed term is still unset. This holds because the
                ' check above only admits ids of 1 or more.
                If Mpc.CondensedTerm.NodeId = 0 Then
                    ' Simple MPC
                    Mpc.CondensedTerm = Term
                Else
                    Mpc.AddRetainedTerm(Term)
                End If
            Next

            ' An equation whose coefficients are all zero passes validation but is not written.
            ' For example, 0·ux(5) + 0·uy(6) = 0 is dropped.
            If Terms.Any(Function(term) term.Value <> 0) Then
                Mpcs.Add(Mpc)
            End If
        Next

        If Mpcs.Count = 0 Then
            Return Result
        End If

        Sb.AppendLine("# Constraint equations")
        Sb.AppendLine()

        Dim Load As New MechanicalLoad With {
            .LoadName = "ce_1",
            .FunctionName = ConstantLoadFunction()
        }

        WriteLinearRelations(Load, Mpcs, "ce_")

        Result.Add(Load)

        Return Result
    End Function

    ''' <summary>
    ''' Nodes with rotations report every DOF as present. Truss, spring, 6 DOF spring, gap and
    ''' point-mass nodes report translations only, and all other nodes report none.
    ''' </summary>
    Private Function NodeHasDof(nodeId As Integer, dof As PointLoad.PointLoadType) As Boolean
        If NodeHasRotations(nodeId) Then
            Return True
        ElseIf IsTrussNode(nodeId) OrElse
        IsSpringNode(nodeId) OrElse
        IsSixDofSpringNode(nodeId) OrElse
        IsGapNode(nodeId) OrElse
        MassNodeIds.Contains(nodeId) Then

            Return dof = PointLoad.PointLoadType.DisplX OrElse dof = PointLoad.PointLoadType.DisplY OrElse dof = PointLoad.PointLoadType.DisplZ
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the group holding just this node, named prefix plus node id. The dictionary caches
    ''' it, so repeated calls with the same dictionary add nothing further to Mesh.
    ''' </summary>
    Private Function SingleNodeGroup(nodeId As Integer, groupNameByNode As Dictionary(Of Integer, String), groupPrefix As String) As String
        Dim GroupName As String = Nothing
        If Not groupNameByNode.TryGetValue(nodeId, GroupName) Then
            Dim GroupIndex = Mesh.AddNodeGroup(groupPrefix & nodeId)
            Mesh.AddNodeToGroups(nodeId, {GroupIndex})
            GroupName = Mesh(GroupIndex)
            groupNameByNode.Add(nodeId, GroupName)
        End If
        Return GroupName
    End Function

    ''' <summary>
    ''' Collects the reference node of every unsuppressed coupling of any subtype and records the
    ''' nodes in ReferenceNodeIds. It then adds a cell over each node alone to the group ref_node
    ''' and returns that group's name, or Nothing when there are none.
    ''' </summary>
    Private Function AddReferenceNodeCells() As String
        ' The sorted set drops duplicates, so a reference node shared by several couplings gets
        ' only one cell.
        Dim NodeIds As New SortedSet(Of Integer)
        For Each Item In Model.SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)
            Dim NodeId = Item.TheNodeId
            If NodeId.HasValue Then
                NodeIds.Add(NodeId.Value)
            End If
        Next
        If NodeIds.Count = 0 Then
            Return Nothing
        End If

        ReferenceNodeIds.UnionWith(NodeIds)

        Dim GroupIndex = Mesh.AddGroup("ref_node")
        For Each NodeId In NodeIds
            Mesh.AddCell(1, {NodeId}, {GroupIndex})
        Next
        Return Mesh(GroupIndex)
    End Function
End Class
