' Converts the model's supports, couplings, springs, masses and pretension sections into nodes,
' elements, sets and blocks of the CalculiX input model held in ResultingInpModel.
' ConstraintsToTransformsAndConstraints is shared and only fills its ByRef outputs: it turns
' displacement, rotation and support constraints into per-node rectangular frames plus boundary
' entries tied to interpolation time tables. It returns an error text when a node's directions are
' not mutually orthogonal. Each instance method scans one kind of unsuppressed selection property
' and appends to ResultingInpModel, recording generated nodes and elements in its
' Reinterpretations. PretensionSectionExtrude runs as a separate pass that only reports extrusion
' messages; PretensionSectionToInpModel writes sections and puts their loads into LoadStepBlocks.
#Region " Imports "

Imports Bridador.CommonInterface
Imports System.Math
Imports Namespace_Bridador_CaeInterior
Imports Namespace_Bridador_CaeInterface
Imports Namespace_Bridador_CommonInterface

#End Region ' Imports

Partial Friend Class ModelToInpConverter

#Region " Vars - Converter "

    'private variables

    'public variables

#End Region ' Vars - Converter

    ''' <summary>
    ''' Returns an empty string on success or a message naming the first node whose directions fail
    ''' the orthogonality check. It throws only when a constraint matches none of its node's frame
    ''' axes.
    ''' </summary>
    Public Shared Function ConstraintsToTransformsAndConstraints(model As ModelData, ByRef bcs As List(Of ConstraintForExternalSolver), ByRef transforms As List(Of TransformAxes), ByRef nodeToTransformIndex As Dictionary(Of Integer, Integer), ByRef timeTables As List(Of InterpolationTable), poses As List(Of ElementPose)) As String
        ' All four ByRef outputs are replaced with new collections, so anything the caller passed
        ' in is discarded; poses is only handed on to ApplyRotatedConstraint.
        bcs = New List(Of ConstraintForExternalSolver)()
        transforms = New List(Of TransformAxes)()
        nodeToTransformIndex = New Dictionary(Of Integer, Integer)()
        timeTables = New List(Of InterpolationTable)()
        Dim errorString As String = ""

        ' Constant constraints share time tables: every non-zero constant uses one table holding
        ' the single pair (0, 1), and every zero constant uses one holding (0, 0), each created on
        ' first need. With only constants 5, 0, 3 in that order, 5 and 3 get table 0 and 0 gets
        ' table 1.
        Dim constTimeTableIndex As Integer? = Nothing
        Dim zeroTimeTableIndex As Integer? = Nothing

        Dim combinator As New RotatedConstraintCombiner()
        For Each prop As ISelectionProperty In model.SelectionProperties.UnsuppressedItems
            ' Only these five property types are gathered into the combiner; every other property
            ' type is skipped here.
            If TypeOf prop Is spFixedSupport Or TypeOf prop Is spFrictionlessSupport Or TypeOf prop Is spNodeRotation Or TypeOf prop Is spDisplacement Or TypeOf prop Is spSymmetry Then
                Dim namedSel As INamedSelection = CommonCode.GetFirst(prop.NamedSelections())

                Dim lc As ILoadComponent = Nothing
                If TypeOf prop Is spDisplacement Then
                    lc = CType(prop, spDisplacement).DistanceLoadScalar.Component
                ElseIf TypeOf prop Is spFrictionlessSupport Then
                    lc = CType(prop, spFrictionlessSupport).DistanceLoadScalar.Component
                ElseIf TypeOf prop Is spNodeRotation Then
                    lc = CType(prop, spNodeRotation).AngleLoadScalar.Component
                Else
                    ' Fixed supports and symmetry read no load scalar here, so a new formula
                    ' component is built for them and goes through the same time-table choice as
                    ' the others.
                    lc = New LoadComponentFormula(QuantityType.ElectricFluxDensity)
                End If

                If lc.DependsOnPosition() Then
                    'ignoring.
                    'conversion happens elsewhere
                Else
                    Dim ttIndex As Integer = -1
                    If lc.DependsOnTime() Then
                        ' Each time-dependent component gets its own table, sampled at the time
                        ' points over the time period, and is never shared with another
                        ' constraint.
                        Dim times As New TimePoints(New ILoadComponent() {lc}, model.TimeStepSettings.TimePeriod, Nothing, 1)
                        Dim tt As New InterpolationTable(times.Count)
                        For Each t As Double In times.GetAsList()
                            tt.AddNextPair(t, lc.NativeValue(t))
                        Next
                        timeTables.Add(tt)
                        ttIndex = timeTables.Count - 1
                    ElseIf lc.NativeValue() <> 0.0 Then
                        If Not constTimeTableIndex.HasValue Then
                            Dim tt As New InterpolationTable(1)
                            tt.AddNextPair(0.0, 1.0)
                            timeTables.Add(tt)
                            constTimeTableIndex = timeTables.Count - 1
                        End If
                        ttIndex = constTimeTableIndex.Value
                    Else
                        If Not zeroTimeTableIndex.HasValue Then
                            Dim tt As New InterpolationTable(1)
                            tt.AddNextPair(0.0, 0.0)
                            timeTables.Add(tt)
                            zeroTimeTableIndex = timeTables.Count - 1
                        End If
                        ttIndex = zeroTimeTableIndex.Value
                    End If

                    ' The property registers its constraint directions into the combiner along
                    ' with the chosen table index, which later comes back on each
                    ' OneNodeConstraint.
                    prop.ApplyRotatedConstraint(model, combinator, Nothing, Nothing, poses, ttIndex)
                End If
            End If
        Next

        ' Nodes with no constraint get neither a transform nor boundary entries.
        For nodeId As Integer = 1 To model.NumNodes
            Dim cons As List(Of RotatedConstraintCombiner.OneNodeConstraint) = combinator.GetRotatedConstraints(nodeId, timeTables)

            If cons.Count > 0 Then
                ' Directions that are parallel or antiparallel are collapsed into one entry, e.g.
                ' (1,0,0) and (-1,0,0) have |dot| = 1 and keep only the first.
                Dim conListDirs As New List(Of VectorDouble)
                For Each con In cons
                    Dim found As Boolean = False
                    For Each previous In conListDirs
                        If Abs(con.Direction.Dot(previous)) > 1 - 0.0000000000001 Then
                            found = True
                        End If
                    Next
                    If Not found Then
                        conListDirs.Add(con.Direction)
                    End If
                Next


                'now do something similar to Femaster CoordinateSystems
                'validity check so they are the same cs

                Dim validSame As Boolean = True
                ' Every pair of distinct directions must be orthogonal within 1e-13, otherwise no
                ' single rectangular frame can hold all of them.
                For iA As Integer = 0 To conListDirs.Count - 1
                    For iB As Integer = iA + 1 To conListDirs.Count - 1
                        If Abs(conListDirs(iA).Dot(conListDirs(iB))) > 0.0000000000001 Then
                            validSame = False
                        End If
                    Next
                Next
                ' On this early return the outputs keep what was built so far, and
                ' nodeToTransformIndex still points into the uncompacted transform list.
                If Not validSame Then
                    errorString = "Displacement and rotation constraints can not be converted to the same rectangular coordinate system on node " & nodeId & "."
                    Return errorString
                End If

                ' One direction is completed with an arbitrary orthogonal vector and then, like
                ' two directions, with their cross product, giving a full set of three axes.
                If conListDirs.Count = 1 Then
                    conListDirs.Add(CommonUtilities.ArbitraryOrthogonalVector(conListDirs(0)))
                End If
                If conListDirs.Count = 2 Then
                    conListDirs.Add(conListDirs(0).Cross(conListDirs(1)))
                End If

                ' Greedy assignment: X takes the vector with the largest |dot| with global X, Y
                ' the best of the rest, Z the best of what remains; ties keep the earlier vector
                ' because the test is strictly greater. For (0,1,0), (0,0,1), (1,0,0), X gets
                ' index 2, Y index 0 and Z index 1.
                Dim dirToIndex As New Dictionary(Of AxisType, Integer)
                For Each currentDir As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                    Dim maxDot As Double = 0.0
                    For vi As Integer = 0 To conListDirs.Count - 1
                        Dim valid As Boolean
                        If currentDir = AxisType.X Then
                            valid = True
                        ElseIf currentDir = AxisType.Y Then
                            valid = vi <> dirToIndex(AxisType.X)
                        ElseIf currentDir = AxisType.Z Then
                            valid = vi <> dirToIndex(AxisType.X) And vi <> dirToIndex(AxisType.Y)
                        End If
                        If valid Then
                            Dim absDot As Double = Abs(conListDirs(vi).Dot(VectorDouble.UnitAxis(currentDir)))
                            If absDot > maxDot Then
                                maxDot = absDot
                                dirToIndex(currentDir) = vi
                            End If
                        End If
                    Next
                    'flipping so reference is correct
                    If conListDirs(dirToIndex(currentDir)).Dot(VectorDouble.UnitAxis(currentDir)) < 0 Then
                        ' The chosen vector is negated so its component along its global axis is
                        ' positive, e.g. (0,-1,0) assigned to Y becomes (0,1,0).
                        conListDirs(dirToIndex(currentDir)) = conListDirs(dirToIndex(currentDir)).Times(-1)
                    End If
                Next


                'now dirtoindex is the minimal rectangular rotation axes but indexX, indexY, indexZ might not be a right hand system

                Dim dirToVec As New Dictionary(Of AxisType, VectorDouble)
                ' The loop above yields the axes closest to the global ones, but they can still
                ' form a left-handed set.
                For Each dir As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                    dirToVec(dir) = conListDirs(dirToIndex(dir))
                Next
                'if tripleproduct is negative need to flip one component.. will choose Z dir.
                If (dirToVec(AxisType.X).Cross(dirToVec(AxisType.Y))).Dot(dirToVec(AxisType.Z)) < 0 Then
                    ' The transform is built from X and Y only, so flipping Z leaves the transform
                    ' itself unchanged; it only changes the sign used below for constraints along
                    ' Z.
                    dirToVec(AxisType.Z) = dirToVec(AxisType.Z).Times(-1)
                End If

                ' Each constrained node first gets its own transform; the index stored here is
                ' replaced during the compaction pass further down.
                Dim newTransform As New TransformAxes(dirToVec(AxisType.X), dirToVec(AxisType.Y))
                transforms.Add(newTransform)
                nodeToTransformIndex(nodeId) = transforms.Count - 1

                ' Each constraint is expressed in the node's local frame as a DOF along one local
                ' axis.
                For Each constraint In cons
                    'probably have to identify which global direction this constraint is most aligned to
                    Dim directionOut As AxisType = AxisType.None
                    Dim offset As Double

                    For Each checkDirectionOut As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                        Dim found As VectorDouble = dirToVec(checkDirectionOut)
                        Dim dot As Double = found.Dot(constraint.Direction)
                        ' Because the three axes are orthonormal, at most one can pass the 0.9
                        ' threshold. Negative alignment negates the constant, e.g. direction
                        ' (0,0,-1) with constant 2 against Z axis (0,0,1) gives Z with offset -2.
                        If dot > 1 - 0.1 Then
                            directionOut = checkDirectionOut
                            offset = constraint.Constant
                        ElseIf dot < -(1 - 0.1) Then
                            directionOut = checkDirectionOut
                            offset = -constraint.Constant
                        End If
                    Next
                    If directionOut = 0 Then
                        Throw New Exception("E909774") 'timeTableIndex version is not implemented for this constraint type
                    End If
                    ' The matched axis and the rotation flag together select a displacement or
                    ' rotation DOF on that axis.
                    Dim pt As PointLoad.PointLoadType = PointLoad.AxisToDof(directionOut, If(constraint.IsRotation, PointLoad.VectorDof.Rot, PointLoad.VectorDof.Displ))
                    Dim newConstraint As New ConstraintForExternalSolver
                    newConstraint.NodeId = nodeId
                    newConstraint.Dof = pt
                    newConstraint.Value = offset
                    ' The table index chosen in the first loop travels through the combiner
                    ' unchanged into the solver constraint.
                    newConstraint.TimeTableIndex = constraint.TimeTableIndex
                    bcs.Add(newConstraint)
                Next
            End If
        Next

        ' Compaction pass: drop identity frames and merge equal frames so the returned transform
        ' list has no duplicates.
        Dim oldTransformToNew As New Dictionary(Of TransformAxes, Integer)
        Dim oldNodeToNewTransformIndex As New Dictionary(Of Integer, Integer)
        Dim newTransforms As New List(Of TransformAxes)
        For Each oldNodeId As Integer In nodeToTransformIndex.Keys
            ' Rounding below writes into the TransformAxes objects that are already in the
            ' transforms list.
            Dim trans As TransformAxes = transforms(nodeToTransformIndex(oldNodeId)) 'clone not needed
            'round components near 1
            For Each dir As AxisType In {AxisType.X, AxisType.Y, AxisType.Z}
                ' Components are snapped to 13 decimals, e.g. 0.99999999999998 times 1e13 rounds
                ' to 1e13 and gives 1.0, so near-axis frames compare exactly equal. Unit
                ' components stay far inside the Long range.
                trans.A(dir, 0) = CLng(trans.A(dir, 0) * 10000000000000.0) * 0.0000000000001
                trans.B(dir, 0) = CLng(trans.B(dir, 0) * 10000000000000.0) * 0.0000000000001
            Next
            ' The identity test uses exact Equals, which is why rounding comes first; nodes with
            ' an identity frame drop out of the returned map entirely.
            If Not (trans.A.Equals(VectorDouble.UnitAxis(AxisType.X)) And trans.B.Equals(VectorDouble.UnitAxis(AxisType.Y))) Then
                'A,B equals unit x,y then dont add identity transform to model
                Dim newId As Integer
                ' Equal transforms share one new index, as judged by the dictionary's key
                ' comparison for TransformAxes. Two nodes with the same rotated frame both map to
                ' a single entry.
                If Not oldTransformToNew.TryGetValue(trans, newId) Then
                    newTransforms.Add(trans)
                    newId = newTransforms.Count - 1
                    oldTransformToNew(trans) = newId
                End If
                oldNodeToNewTransformIndex(oldNodeId) = newId
            End If
        Next
        ' Both outputs are swapped for the compacted versions only on the successful path.
        nodeToTransformIndex = oldNodeToNewTransformIndex
        transforms = newTransforms
        Return errorString
    End Function

    ''' <summary>
    ''' Turns each mass property into point mass elements, one per node it applies to.
    ''' </summary>
    Private Sub MassToInpModel(model As ModelData)
        ' Nothing is written unless spMass is valid for the model's analysis type with the CCX
        ' solver.
        If spMass.ValidityAnalysisType(model.AnalysisType, SolverType.CCX) Then

            For Each mass As spMass In model.SelectionProperties.UnsuppressedItems(Of spMass)
                Dim elIds As New List(Of Integer)
                For Each nodeId As Integer In mass.NodesToApplyTo()
                    Dim newEl As New InpElement(InpElementType.MASS)
                    newEl.Links = {0, nodeId}
                    elIds.Add(ResultingInpModel.AddElement(newEl))
                Next
                ' All elements of one mass property share one uniquely named element set and a
                ' single mass block carrying MassPerNode.
                Dim elSet As String = ResultingInpModel.ElemSets.Create(elIds, "Mass_" & ResultingInpModel.UniqueCode)
                ResultingInpModel.ModelBlocks.Add(New InpBlockMass(elSet, mass.MassPerNode))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each node of an elastic support gets its own orientation and up to three grounded springs
    ''' along the local normal and the two tangent directions.
    ''' </summary>
    Private Sub ElasticSupportToInpModel(model As ModelData)
        If spElasticSupport.ValidityAnalysisType(model.AnalysisType, SolverType.CCX) Then
            For Each support As spElasticSupport In model.SelectionProperties.UnsuppressedItems(Of spElasticSupport)

                Dim nodeIds As List(Of Integer)
                Dim knList As List(Of Double)
                Dim stList As List(Of Double)
                Dim nList As List(Of VectorDouble)
                Dim tList As List(Of VectorDouble)
                ' NodeStiffnesses fills parallel lists indexed like nodeIds: normal stiffness,
                ' tangent stiffness, normal vector and tangent vector for each node.
                support.NodeStiffnesses(model, nodeIds, Poses, knList, stList, nList, tList, Nothing)

                For si As Integer = 0 To nodeIds.Count - 1
                    Dim oName As String = "Support_" & ResultingInpModel.UniqueCode
                    'unlike boundary, elastic support defines a local orientation
                    Dim orName As String = oName
                    ' The orientation is built from this node's normal and tangent vectors, so
                    ' spring direction 1 follows the normal.
                    Dim inpOri As New InpBlockOrientation(orName, nList(si), tList(si), 0)
                    inpOri.AddToInpModel(ResultingInpModel, Nothing, 0)
                    ' A zero normal stiffness produces no element. Otherwise one SPRING1 element
                    ' in its own set gets a spring block for local direction 1.
                    If knList(si) <> 0.0 Then
                        'choose not to get this to respect isoOnly.
                        Dim newEl As New InpElement(InpElementType.SPRING1)
                        newEl.Links = {0, nodeIds(si)}
                        Dim elId As Integer = ResultingInpModel.AddElement(newEl)

                        Dim setName As String = ResultingInpModel.ElemSets.Create({elId}, oName & "_Normal")
                        Dim newSpring As New InpBlockSpring(setName, knList(si), 1, 0, orName)
                        ResultingInpModel.ModelBlocks.Add(newSpring)
                    End If
                    ' Tangent stiffness produces two springs with the same stiffness, for local
                    ' directions 2 and 3. Stiffnesses kn = 100 and st = 20 give one orientation
                    ' and three elements, sets and spring blocks for the node.
                    If stList(si) <> 0.0 Then
                        For dir As Integer = 2 To 3
                            Dim newEl As New InpElement(InpElementType.SPRING1)
                            newEl.Links = {0, nodeIds(si)}
                            Dim elId As Integer = ResultingInpModel.AddElement(newEl)

                            Dim setName As String = ResultingInpModel.ElemSets.Create({elId}, oName & "_Tangent" & dir)
                            Dim newSpring As New InpBlockSpring(setName, stList(si), dir, 0, orName)
                            ResultingInpModel.ModelBlocks.Add(newSpring)
                        Next
                    End If
                Next

            Next
        End If
    End Sub

    ''' <summary>
    ''' Each node of a compression-only support is tied by a unidirectional gap element to a new
    ''' node at the same place, and the new nodes are then fixed.
    ''' </summary>
    Private Sub CompressionOnlySupportToInpModel(model As ModelData)
        If spCompressionOnlySupport.ValidityAnalysisType(model.AnalysisType, SolverType.CCX) Then
            For Each support As spCompressionOnlySupport In model.SelectionProperties.UnsuppressedItems(Of spCompressionOnlySupport)

                ' A non-elastic support records a fatal message, yet the loop still goes on to
                ' write its gap elements.
                If support.Elastic = False Then
                    'if it is not elastic, then in Bridador not implemented (actaully not yet checked)
                    ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(support.DefaultName) & " failed.")
                End If

                Dim nodeIds As List(Of Integer)
                Dim knList As List(Of Double)
                Dim stList As List(Of Double)
                Dim nList As List(Of VectorDouble)
                support.NodeStiffnesses(model, Poses, nodeIds, knList, stList, nList, Nothing)

                Dim inpNodeIds As New List(Of Integer)
                For si As Integer = 0 To nodeIds.Count - 1
                    Dim gapElSet As String = "CompressionOnly_" & ResultingInpModel.UniqueCode
                    ' The new node shares the mesh node's coordinates, but no mesh element uses
                    ' it.
                    Dim feNotConnected As Integer = ResultingInpModel.AddNode(model.Mesh.Coordinates(nodeIds(si)))
                    inpNodeIds.Add(feNotConnected)

                    Dim newEl As New InpElement(InpElementType.GAPUNI)
                    ' The gap runs from the mesh node to the new node, with the per-node normal
                    ' and stiffnesses set on its gap block below.
                    newEl.Links = {0, nodeIds(si), feNotConnected}
                    Dim id As Integer = ResultingInpModel.AddElement(newEl)

                    Dim gapSetName As String = ResultingInpModel.ElemSets.Create({id}, gapElSet)

                    Dim gapNormal As VectorDouble = nList(si)
                    Dim gapKn As Double = knList(si)
                    Dim gapKt As Double = stList(si)
                    Dim gap As New InpBlockGap(gapSetName, 0.0, gapNormal, gapKn, gapKt)
                    ResultingInpModel.ModelBlocks.Add(gap)
                    ' The gap element is recorded together with both of its end nodes.
                    ResultingInpModel.Reinterpretations.AddGapUniElement(id, feNotConnected, nodeIds(si))

                    'need to ensure these arent broken and tested
                    For Each eId As Integer In model.ElementsConnectedToNode(nodeIds(si))
                        If model.Element(eId).IsShell Or model.Element(eId).IsBeam() Or model.Element(eId).Truss Then
                            ResultingInpModel.Reinterpretations.AddNoRFNodeId(nodeIds(si))
                        End If

                    Next
                Next
                ' All new nodes of this support go into one node set, and every one of them is
                ' held in X, Y and Z, which grounds the far end of each gap.
                Dim eName As String = ResultingInpModel.NodeSets.FindOrCreate(inpNodeIds, "CompressionOnly")
                Dim boundaryForGap As New InpBlockBoundary("")
                boundaryForGap.AddBoundaryCondition(eName, PointLoad.PointLoadType.DisplX, 0.0)
                boundaryForGap.AddBoundaryCondition(eName, PointLoad.PointLoadType.DisplY, 0.0)
                boundaryForGap.AddBoundaryCondition(eName, PointLoad.PointLoadType.DisplZ, 0.0)
                ResultingInpModel.AddBoundary(boundaryForGap)

            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns, for non-Femaster RBE2 couplings, a map from each coupling node to the extra node
    ''' added at its coordinates.
    ''' </summary>
    Private Function NodeSurfaceCouplingToInpModel(model As ModelData) As Dictionary(Of Integer, Integer)
        Dim rotToRefNodes As New Dictionary(Of Integer, Integer)
        For Each rbe2 As spNodeSurfaceCoupling In model.SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)
            If rbe2.Valid(model) Then
                Select Case rbe2.SubType
                    Case spNodeSurfaceCoupling.CouplingType.RBE2
                        ' Coupled rotational surface DOFs record a fatal message, but the rigid
                        ' body is still written.
                        If rbe2.CoupleSurfaceRotDofs Then
                            ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(spNodeSurfaceCoupling.DefaultNameShared) & " has " & spNodeSurfaceCoupling.CoupleSurfaceRotDofsText & " turned on.")
                        End If
                        Dim nodeId As Integer = rbe2.TheNodeId()
                        Dim surfelset As String = ResultingInpModel.NodeSets.FindOrCreate(rbe2.SurfaceNamedSelection.ToNodeSelection(model), rbe2.SurfaceNamedSelection.Name)

                        ' With Femaster the rigid body gets no extra node; otherwise the extra
                        ' node is passed as the third argument.
                        If Femaster Then
                            ResultingInpModel.ModelBlocks.Add(New InpBlockRigidBody(surfelset, nodeId, Nothing))
                        Else
                            ' Couplings that share the same coupling node reuse one extra node.
                            If Not rotToRefNodes.ContainsKey(nodeId) Then
                                rotToRefNodes(nodeId) = ResultingInpModel.AddNode(model.Mesh.Coordinates(nodeId)) 'ok to add even if unused
                            End If

                            ' Reinterpretations keeps the reverse map, from the extra node back to
                            ' the coupling node.
                            ResultingInpModel.Reinterpretations.RotToRefNodes(rotToRefNodes(nodeId)) = nodeId 'and the reverse
                            ResultingInpModel.ModelBlocks.Add(New InpBlockRigidBody(surfelset, nodeId, rotToRefNodes(nodeId)))
                        End If
                    Case spNodeSurfaceCoupling.CouplingType.Kinematic
                        Dim elset As String = FaceSelectionToSurface(model, rbe2.SurfaceNamedSelection)
                        ResultingInpModel.ModelBlocks.Add(New InpBlockCoupling(rbe2.TheNodeId(), elset, "Coupling_" & ResultingInpModel.UniqueCode, ""))
                        ' The kinematic block is added right after its coupling block, as CalculiX
                        ' expects the *KINEMATIC card to follow *COUPLING.
                        ResultingInpModel.ModelBlocks.Add(New InpBlockKinematic(True, True, True))
                        ' The coupling node is entered in SkipRotTransforms; the distributing case
                        ' below does the same.
                        ResultingInpModel.SkipRotTransforms(rbe2.TheNodeId()) = 0
                    Case spNodeSurfaceCoupling.CouplingType.Distributing
                        Dim nodeselSet As String = FaceSelectionToSurface(model, rbe2.SurfaceNamedSelection)
                        ResultingInpModel.ModelBlocks.Add(New InpBlockCoupling(rbe2.TheNodeId(), nodeselSet, "Coupling_" & ResultingInpModel.UniqueCode, ""))
                        ResultingInpModel.ModelBlocks.Add(New InpBlockDistributing(True, True, True))
                        ResultingInpModel.SkipRotTransforms(rbe2.TheNodeId()) = 0
                End Select
            Else
                ' Invalid RBE3 couplings get a specific message; any other invalid coupling gets a
                ' generic "is not valid" message.
                If rbe2.SubType = spNodeSurfaceCoupling.CouplingType.RBE3 Then
                    ResultingInpModel.AddFatalMessage(spNodeSurfaceCoupling.DefaultNameShared & " with " & rbe2.Rbe3Name & " is not supported.")
                Else
                    ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(rbe2.DefaultName) & " is not valid.")
                End If
            End If
        Next
        Return rotToRefNodes
    End Function

    ''' <summary>
    ''' Each six-DOF spring element becomes three SPRING2 elements on the same nodes, one each for
    ''' the KU, KV and KW stiffnesses.
    ''' </summary>
    Private Sub SixDofSpringsToInpModel(model As ModelData)
        For Each elId In model.AllRealElementIds

            Dim el As ElementWrapper = model.Element(elId)
            If el.IsSixDofSpring Then
                Dim mat As MaterialProperties = el.MaterialNeverNone

                Dim name As String = "SixDofSpring" & elId.ToString
                Dim oriName As String = name & "_O"
                ' The orientation uses the global X and Y axes, so directions 1 to 3 are the
                ' global X, Y and Z.
                Dim o As New InpBlockOrientation(oriName, VectorDouble.UnitAxis(AxisType.X), VectorDouble.UnitAxis(AxisType.Y), 0)
                o.AddToInpModel(ResultingInpModel, Nothing, 0)
                For dir As Integer = 1 To 3
                    Dim unit As String
                    Dim matp As MaterialProp
                    Select Case dir
                        Case 1 : unit = "U" : matp = MaterialProp.KU
                        Case 2 : unit = "V" : matp = MaterialProp.KV
                        Case 3 : unit = "W" : matp = MaterialProp.KW
                    End Select

                    Dim el2 As New InpElement(InpElementType.SPRING2)
                    ' Each generated element uses the original element's links, and every one of
                    ' them is recorded as generated.
                    el2.Links = el.Links
                    Dim inpId As Integer = ResultingInpModel.AddElement(el2)
                    ResultingInpModel.Reinterpretations.AddSixDofSpringGeneratedElement(inpId)

                    Dim setName As String = ResultingInpModel.ElemSets.Create({inpId}, name & "_" & unit)
                    ' The stiffness comes from the element's material, and the same direction
                    ' number is passed for both DOF arguments, e.g. direction 2 uses KV.
                    Dim s As New InpBlockSpring(setName, mat.Prop(matp), dir, dir, oriName)
                    ResultingInpModel.ModelBlocks.Add(s)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Extrudes each pretension section's layer and turns its messages into model messages,
    ''' prefixed with the capitalized default name.
    ''' </summary>
    Private Sub PretensionSectionExtrude(model As ModelData)
        For Each pre As spPretensionSection In model.SelectionProperties.UnsuppressedItems(Of spPretensionSection)
            Dim warnings As New List(Of String)
            Dim errors As New List(Of String)
            pre.ExtrudeLayer(model, warnings, errors)
            'they generally are reported both w and e here but different warnings
            For Each err As String In errors
                ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(pre.DefaultName) & ". " & err)
            Next
            For Each warn In warnings
                ResultingInpModel.AddWarningMessage(CommonUtilities.Capitalize(pre.DefaultName) & ". " & warn)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A section is written only when its final face list is non-empty; otherwise a fatal message
    ''' is recorded.
    ''' </summary>
    Private Sub PretensionSectionToInpModel(model As ModelData)
        For Each pre As spPretensionSection In model.SelectionProperties.UnsuppressedItems(Of spPretensionSection)
            If pre.FinalSectionFaceIds IsNot Nothing AndAlso pre.FinalSectionFaceIds.Count > 0 Then

                Dim lc As ILoadComponent
                Select Case pre.LoadType
                    Case spPretensionSection.LoadOptions.Force
                        lc = pre.ForceLoadScalar.Component
                    Case spPretensionSection.LoadOptions.Adjustment
                        lc = pre.DisplacementLoadScalar.Component
                End Select
                Dim tableName As String = ""
                Dim scale As Double
                ' A time-dependent load puts its values in an amplitude block with scale 1. A
                ' constant load uses its value as the scale with no amplitude, e.g. a constant
                ' force of 5000 writes 5000 directly.
                If lc.DependsOnTime() Then
                    Dim amp As inpBlockAmplitude = AmplitudeBlockFromLoadComponent(lc, spPretensionSection.TypeName, model.TimeStepSettings.TimePeriod, 1)
                    ResultingInpModel.ModelBlocks.Add(amp)
                    tableName = amp.Name
                    scale = 1.0
                Else
                    scale = lc.NativeValue
                End If


                Dim surfSet As String = ResultingInpModel.CreateSurfaceFromFaceList(model, spPretensionSection.TypeName, pre.FinalSectionFaceIds)
                ' A new node at the origin serves as the section's reference node, and it carries
                ' the load.
                Dim idZero As Integer = ResultingInpModel.AddNode(New VectorDouble(0, 0, 0))
                ResultingInpModel.ModelBlocks.Add(New InpBlockPretensionSection(surfSet, idZero, pre.FinalOrientation))

                ' The section definition goes into ModelBlocks, while its force or adjustment goes
                ' into LoadStepBlocks, acting on the reference node's first DOF.
                Select Case pre.LoadType
                    Case spPretensionSection.LoadOptions.Force
                        Dim cf As New InpBlockCloadCflux(False, tableName)
                        cf.AddLine(idZero, PointLoad.PointLoadType.ForceX, scale)
                        LoadStepBlocks.Add(cf)
                    Case spPretensionSection.LoadOptions.Adjustment
                        Dim cf As New InpBlockBoundary(tableName)
                        cf.AddBoundaryCondition(idZero, PointLoad.PointLoadType.DisplX, scale)
                        LoadStepBlocks.Add(cf)
                End Select
            Else
                ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(pre.DefaultName) & " failed.")
            End If
        Next
    End Sub
End Class
