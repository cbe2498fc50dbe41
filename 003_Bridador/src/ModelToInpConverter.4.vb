Partial Friend Class ModelToInpConverter

    ''' <summary>A warning if rotational constraints at shell nodes with 2 or fewer rotational constraints are not aligned with the shell normal or tangents.</summary>
    Private Sub ShellRotationDirectionWarning(ByVal model As ModelData, ByVal bcs As List(Of ConstraintForExternalSolver), ByVal transforms As List(Of TransformAxes), ByVal nodeToTransformIndex As Dictionary(Of Integer, Integer))
        ' Only rotational constraints matter for the alignment check, so translations and other
        ' DOFs are dropped here before counting.
        Dim rotBcs As New List(Of NodeAndDof)
        For Each bc As ConstraintForExternalSolver In bcs
            If bc.Dof = PointLoad.PointLoadType.RotX Or bc.Dof = PointLoad.PointLoadType.RotY Or bc.Dof = PointLoad.PointLoadType.RotZ Then
                rotBcs.Add(New NodeAndDof(bc.NodeId, bc.Dof))
            End If
        Next
        ' Counts rotational constraints per node; TryGetValue leaves v at 0 for a node not seen
        ' yet, so the first hit stores 1. Example: node 7 with RotX and RotZ ends at 2.
        Dim numRotBcsAtNode As New Dictionary(Of Integer, Integer)
        For Each nd As NodeAndDof In rotBcs
            Dim v As Integer
            numRotBcsAtNode.TryGetValue(nd.NodeId, v)
            numRotBcsAtNode(nd.NodeId) = v + 1
        Next
        ' Nodes with three rotations fixed are skipped because all rotations being held leaves no
        ' direction to misalign; only nodes with one or two counted rotations reach the normal
        ' lookup.
        Dim nodesToCheck As New List(Of Integer)
        For Each nd As Integer In numRotBcsAtNode.Keys
            If numRotBcsAtNode(nd) <= 2 Then
                nodesToCheck.Add(nd)
            End If
        Next

        ' Only nodes for which AverageShellNormals returns an entry are checked below; rotational
        ' constraints at other nodes are passed over by the ContainsKey test.
        Dim shellNormals As Dictionary(Of Integer, VectorDouble) = ElementMatrices.AverageShellNormals(nodesToCheck, model, Poses)
        Dim rotBadAngles As New Dictionary(Of Integer, Integer)
        For Each nd As NodeAndDof In rotBcs
            If shellNormals.ContainsKey(nd.NodeId) Then
                Dim shellNormal As VectorDouble = shellNormals(nd.NodeId).Normalized
                Dim xtan, yta, zta As VectorDouble
                ' The constraint axes come from the node's transform, with A as local x, B as
                ' local y and z as their cross product; a node without a transform uses the global
                ' axes.
                If nodeToTransformIndex.ContainsKey(nd.NodeId) Then
                    With transforms(nodeToTransformIndex(nd.NodeId))
                        xtan = .A.Normalized
                    End With
                    With transforms(nodeToTransformIndex(nd.NodeId))
                        yta = .B.Normalized
                    End With
                    zta = xtan.Cross(yta)
                Else
                    xtan = VectorDouble.UnitAxis(AxisType.X)
                    yta = VectorDouble.UnitAxis(AxisType.Y)
                    zta = VectorDouble.UnitAxis(AxisType.Z)
                End If

                Dim rotVector As VectorDouble
                Select Case nd.Dof
                    Case PointLoad.PointLoadType.RotX
                        rotVector = xtan
                    Case PointLoad.PointLoadType.RotY
                        rotVector = yta
                    Case PointLoad.PointLoadType.RotZ
                        rotVector = zta
                End Select
                ' Abs folds the angle into 0 to 90 degrees, so an axis along the normal (0) and
                ' one in the tangent plane (90) both pass. A 2 degree tolerance applies at each
                ' end: 1.5 degrees passes, 3 or 45 degrees is flagged.
                Dim angle As Double = Math.Acos(Math.Abs(rotVector.Dot(shellNormal))) * 180 / Math.PI
                If angle > 2 And angle < 88 Then
                    ' The dictionary serves as a set of node ids; a node with two misaligned
                    ' rotations is listed once and the stored 0 is not read.
                    rotBadAngles(nd.NodeId) = 0
                End If
            End If
        Next

        If rotBadAngles.Count > 0 Then
            ResultingInpModel.AddWarningMessage("Rotational DOF constraints are not aligned with shell normals or tangents. Constraints may not work correctly. " &
                                                "Nodes " & CommonUtilities.GenerateCompactList(rotBadAngles.Keys, 100) & ".")
        End If
    End Sub

    ''' <summary>
    ''' Writes transforms, fixed boundaries in the model, and time-scaled prescribed boundaries in
    ''' the load step, redirecting rotational DOFs of reference nodes through refToRotNodes.
    ''' </summary>
    Private Sub MechanicalConstraintsToInpModel(ByVal model As ModelData, ByVal refToRotNodes As Dictionary(Of Integer, Integer))
        Dim bcs As List(Of ConstraintForExternalSolver)
        Dim transforms As List(Of TransformAxes)
        Dim nodeToTransformIndex As Dictionary(Of Integer, Integer)
        Dim amps As List(Of InterpolationTable)

        ' bcs, transforms, nodeToTransformIndex and amps start unassigned and are used below, so
        ' this call must fill them; a non-empty message stops all mechanical constraint output
        ' with a fatal message.
        Dim errorMessage As String = ConstraintsToTransformsAndConstraints(model, bcs, transforms, nodeToTransformIndex, amps, Poses)
        If errorMessage <> "" Then
            ResultingInpModel.AddFatalMessage(errorMessage)
            Return
        End If

        ' The alignment check runs before the remapping below, so it sees the original node ids,
        ' whose shell normals exist.
        ShellRotationDirectionWarning(model, bcs, transforms, nodeToTransformIndex)

        'Move references to rotational nodes.
        For Each nd As Integer In New List(Of Integer)(nodeToTransformIndex.Keys)
            If refToRotNodes.ContainsKey(nd) Then
                nodeToTransformIndex.Item(refToRotNodes.Item(nd)) = nodeToTransformIndex.Item(nd)
            End If
        Next
        'Find all transforms.
        Dim transformsToNodes As New Dictionary(Of TransformAxes, List(Of Integer))
        For Each nd As Integer In nodeToTransformIndex.Keys
            Dim axes As TransformAxes = transforms(nodeToTransformIndex.Item(nd))
            If Not transformsToNodes.ContainsKey(axes) Then
                transformsToNodes(axes) = New List(Of Integer)
            End If
            transformsToNodes(axes).Add(nd)
        Next
        'Make all transforms
        For Each axes As TransformAxes In transformsToNodes.Keys
            ' Each transform gets a fresh node set name built from "T" and UniqueCode, so two
            ' transforms never share a set.
            Dim nodeSetName As String = "T" & ResultingInpModel.UniqueCode
            For Each nd As Integer In transformsToNodes(axes)
                ResultingInpModel.AddToNodeSet(nodeSetName, nd)
            Next
            ResultingInpModel.AddTransform(New InpBlockTransform(nodeSetName, axes.A, axes.B))
        Next

        'Make BCs.
        Dim constBound As New InpBlockBoundary("")
        For Each bc As ConstraintForExternalSolver In bcs
            If bc.Value = 0.0 Then
                ' A rotation at a reference node becomes a displacement at its paired node, so the
                ' fixed DOF is written where the rotation is carried.
                Dim nad As NodeAndDof = MoveNodeAndDofToRotNodeIfNeeded(bc.NodeId, bc.Dof, refToRotNodes)
                constBound.AddBoundaryCondition(nad.NodeId, nad.Dof, 0)
            End If
        Next
        If constBound.Count > 0 Then
            ResultingInpModel.AddBoundary(constBound)
        End If


        ' ampsBlock runs parallel to amps: entry i holds the amplitude block name for amps(i), or
        ' "" for a single-entry table. This lets bc.TimeTableIndex index both lists below.
        Dim ampsBlock As New List(Of String)
        For Each amp As InterpolationTable In amps
            ' A table with one entry is a constant factor, so no amplitude block is made and the
            ' factor is applied to the value directly further down.
            If amp.Count > 1 Then
                Dim ampBlock As New inpBlockAmplitude("A_" & ResultingInpModel.UniqueCode)
                ' Each row of the table is a (time, value) pair.
                For Each t_y() As Double In amp
                    ampBlock.AddPair(t_y(0), t_y(1))
                Next
                ResultingInpModel.ModelBlocks.Add(ampBlock)
                ampsBlock.Add(ampBlock.Name)
            Else
                ampsBlock.Add("")
            End If
        Next

        Dim loadedBoundCondsContact As New InpBlockBoundary("")
        For Each bc As ConstraintForExternalSolver In bcs
            ' Each nonzero constraint gets its own boundary block in the load step, because the
            ' amplitude name is a property of the whole block.
            If bc.Value <> 0.0 Then
                Dim value As Double = bc.Value
                Dim ampIndex As Integer = bc.TimeTableIndex
                Dim amp As InterpolationTable = amps(ampIndex)
                ' Example: value 2.0 with a single-entry table holding 0.5 is written as 1.0 with
                ' no amplitude. With a multi-entry table it stays 2.0 and the named amplitude
                ' scales it over time.
                If amp.Count = 1 Then
                    value *= amp.Value(0)
                End If

                Dim timeAmpName As String = ampsBlock(ampIndex)
                Dim prescribedCondition As New InpBlockBoundary(timeAmpName)
                Dim nad As NodeAndDof = MoveNodeAndDofToRotNodeIfNeeded(bc.NodeId, bc.Dof, refToRotNodes)
                prescribedCondition.AddBoundaryCondition(nad.NodeId, nad.Dof, value)

                LoadStepBlocks.Add(prescribedCondition)
            End If
        Next
        If loadedBoundCondsContact.Count > 0 Then
            ExtraContactStepBlocks.Add(loadedBoundCondsContact)
        End If
    End Sub

    ''' <summary>If the node is not in the ref to rot nodes, does nothing. Else,
    ''' new nodeId is rotational node pair index of ref node,
    ''' and rotational dofs and moments are converted to the corresponding displacements and forces.</summary>
    Public Shared Function MoveNodeAndDofToRotNodeIfNeeded(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal rotNodes As Dictionary(Of Integer, Integer)) As NodeAndDof
        ' Example with 10 paired to 501: (10, RotY) returns (501, DisplY) and (10, MomZ) returns
        ' (501, ForceZ). (10, DisplX) and any node missing from rotNodes come back unchanged.
        If rotNodes.ContainsKey(nodeId) Then
            If dof = PointLoad.PointLoadType.RotX OrElse dof = PointLoad.PointLoadType.RotY OrElse dof = PointLoad.PointLoadType.RotZ _
                                OrElse dof = PointLoad.PointLoadType.MomX OrElse dof = PointLoad.PointLoadType.MomY OrElse dof = PointLoad.PointLoadType.MomZ Then
                nodeId = rotNodes(nodeId)
                Select Case dof
                    Case PointLoad.PointLoadType.RotX
                        dof = PointLoad.PointLoadType.DisplX
                    Case PointLoad.PointLoadType.RotY
                        dof = PointLoad.PointLoadType.DisplY
                    Case PointLoad.PointLoadType.RotZ
                        dof = PointLoad.PointLoadType.DisplZ
                    Case PointLoad.PointLoadType.MomX
                        dof = PointLoad.PointLoadType.ForceX
                    Case PointLoad.PointLoadType.MomY
                        dof = PointLoad.PointLoadType.ForceY
                    Case PointLoad.PointLoadType.MomZ
                        dof = PointLoad.PointLoadType.ForceZ
                    Case Else
                        ' The outer test admits only the six rotation and moment DOFs, all handled
                        ' above, so this branch is not reached with the current cases.
                        Throw New Exception("E314345")
                End Select

            End If
        End If
        Return New NodeAndDof(nodeId, dof)
    End Function

    ''' <summary>
    ''' Writes temperature loads for mechanical analyses only. For each node it writes a constant,
    ''' position-dependent or time-dependent temperature, or failing those the thermal-stress
    ''' reference temperature.
    ''' </summary>
    Private Sub MechanicalTemperatureToInpModel(ByVal model As ModelData)
        If model.IsMechanical Then
            'Mechanical analysis
            For Each temperatureConstraint As spTemperature In model.SelectionProperties.UnsuppressedItems(Of spTemperature)
                If temperatureConstraint.GetNamedSelection IsNot Nothing Then
                    ' A temperature limited to an interval is rejected with a fatal message rather
                    ' than written.
                    If temperatureConstraint.UseInterval = False Then
                        ' A constant uniform value gives every node of the selection the same
                        ' temperature, read once without time.
                        If temperatureConstraint.TemperatureLoad.Component.IsConstantUniform() Then
                            Dim nodesToUse As List(Of Integer) = temperatureConstraint.NodesToUse(model)
                            Dim temperature As Double = temperatureConstraint.TemperatureLoad.NativeValueTimeless
                            For Each nd As Integer In nodesToUse
                                TemperatureConflictCheck(nd, temperature, False, True)
                            Next
                            ' Femaster gets one line per node; otherwise a single line on a node
                            ' set obtained from FindOrCreate carries the temperature.
                            If Femaster Then
                                Dim tempBlock As New InpBlockTemperature
                                For Each nd As Integer In nodesToUse
                                    tempBlock.AddLine(nd, temperature)
                                    TemperatureConflictCheck(nd, temperature, False, True)
                                Next
                                LoadStepBlocks.Add(tempBlock)
                            Else
                                Dim nsTemp As String = ResultingInpModel.NodeSets.FindOrCreate(nodesToUse, temperatureConstraint.NsName)
                                LoadStepBlocks.Add(New InpBlockTemperature(nsTemp, temperature, ""))
                            End If
                        Else
                            ' A value that varies only with position is evaluated per node at its
                            ' position from Poses and written line by line.
                            If temperatureConstraint.TemperatureLoad.Component.DependsOnTime = False Then
                                'Value doesn't depend on time
                                Dim tempBlock As New InpBlockTemperature
                                For Each nodeAndPosition As spTemperature.NodeAndPosition In temperatureConstraint.NodesAndPositionsToUse(model, Poses)
                                    Dim temperatureAtPos As Double = temperatureConstraint.TemperatureLoad.Component.NativeValue(nodeAndPosition.Position)
                                    tempBlock.AddLine(nodeAndPosition.NodeId, temperatureAtPos)
                                    TemperatureConflictCheck(nodeAndPosition.NodeId, temperatureAtPos, False, True)
                                Next
                                LoadStepBlocks.Add(tempBlock)
                                ' In nonlinear analyses the position used is the modeled one, so
                                ' the warning tells the user deformation does not move the
                                ' temperature field.
                                If model.AnalysisType = AnalysisTypeType.Nonlinear3D Or model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Then
                                    'Write warning
                                    ResultingInpModel.AddWarningMessage("Temperature as a function of position is determined by the initial modeled positions of the nodes, not their deformed positions.")
                                End If
                            ElseIf temperatureConstraint.TemperatureLoad.Component.DependsOnPosition = False Then
                                'Value depends on time but not position
                                Dim temperatureAmp As inpBlockAmplitude = AmplitudeBlockFromLoadComponent(temperatureConstraint.TemperatureLoad.Component, "T_", model.TimeStepSettings.TimePeriod, 1)
                                ResultingInpModel.ModelBlocks.Add(temperatureAmp)
                                Dim nodesToUse As List(Of Integer) = temperatureConstraint.NodesToUse(model)
                                Dim nodeSetIdentifierWithS As String = ResultingInpModel.NodeSets.FindOrCreate(nodesToUse, temperatureConstraint.NsName)
                                LoadStepBlocks.Add(New InpBlockTemperature(nodeSetIdentifierWithS, 1.0, temperatureAmp.Name))
                                For Each nd As Integer In nodesToUse
                                    TemperatureConflictCheck(nd, Nothing, False, True)
                                Next
                            Else ' if T(t, x)
                                ' Temperature depending on both position and time has no block
                                ' form here and is rejected.
                                ResultingInpModel.AddFatalMessage("Temperature function of both position and time is not supported")
                            End If
                        End If
                    Else
                        ResultingInpModel.AddFatalMessage("Temperature that's not applied at all times is not supported.")
                    End If
                End If
            Next
            'Node temperatures
            For Each nodeTemperature As spNodeTemperature In model.SelectionProperties.UnsuppressedItems(Of spNodeTemperature)
                ' Node temperature properties give each existing node its own value, so they are
                ' written line by line.
                Dim tempBlock As New InpBlockTemperature
                For Each nd As Integer In nodeTemperature.NodeListExisting(model.NumNodes)
                    Dim temperature As Double = nodeTemperature.NativeValue(nd)
                    tempBlock.AddLine(nd, temperature)
                    TemperatureConflictCheck(nd, temperature, False, True)
                Next
                LoadStepBlocks.Add(tempBlock)
            Next


            'Thermal Stress
            Dim thermalStress As spThermalStress = CommonCode.GetFirst(Of spThermalStress)(model.SelectionProperties.UnsuppressedItems(Of spThermalStress))
            If thermalStress IsNot Nothing Then
                Dim initBlock As New InpBlockTemperature
                Dim temperature As Double = thermalStress.ReferenceTemperature.NativeValueTimeless
                Dim shouldWrite As Boolean = False
                ' Nodes already keys of NodeTemperatureConflictChecktPos keep their temperature;
                ' every other node gets the reference temperature. shouldWrite keeps an empty
                ' block out of the load step.
                For Each nd As Integer In ResultingInpModel.NodeNumbers
                    If Not NodeTemperatureConflictChecktPos.ContainsKey(nd) Then
                        shouldWrite = True
                        Dim temp As Double = temperature
                        initBlock.AddLine(nd, temp)
                        TemperatureConflictCheck(nd, temp, False, True)
                    End If
                Next
                If shouldWrite Then
                    LoadStepBlocks.Add(initBlock)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For thermal analyses, writes each mass flow rate on the midside nodes of its fluid network
    ''' elements, then warns if any fluid element has no rate.
    ''' </summary>
    Private Sub MassFlowRateToInpModel(ByVal model As ModelData)
        If (model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or model.AnalysisType = AnalysisTypeType.ThermalTransient3D) Then
            ' Used as a set of midside nodes already given a rate; a second rate on the same node
            ' gives a fatal message and overwrites the entry.
            Dim mfrNodesUseOrder As New Dictionary(Of Integer, Integer)
            Dim mfrBlock As New InpBlockBoundary("")
            Dim mfrWritten As Boolean = False
            For Each mfr As spMassFlowRate In model.SelectionProperties.UnsuppressedItems(Of spMassFlowRate)
                If mfr.GetNamedSelection IsNot Nothing Then
                    Dim rate As Double = mfr.MassFlowRateValue.NativeValueTimeless
                    Dim fluidNetworkElements As List(Of Integer) = mfr.GetNamedSelection.ElementsOrdered
                    Dim ducts As New List(Of Integer)
                    For Each c As Integer In fluidNetworkElements
                        If model.Element(c).IsFluidNetwork Then
                            ' The node at index 2 of a fluid network element is treated as its
                            ' midside node, the same node the checks below look at.
                            ducts.Add(model.Element(c)(2))
                        Else
                            ' A non-fluid element is reported and left out; the loop goes on, so
                            ' the node set holds only midside nodes of fluid elements.
                            ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(spMassFlowRate.DefaultNameShared) & " is applied to an element which is not a fluid network element.")
                        End If
                    Next
                    Dim nodeSetName As String = ResultingInpModel.NodeSets.FindOrCreate(ducts, mfr.NsName)
                    For Each nd As Integer In ducts
                        If mfrNodesUseOrder.ContainsKey(nd) Then
                            ResultingInpModel.AddFatalMessage("Multiple " & spMassFlowRate.DefaultNameShared & " constraints on node " & nd & ".")
                        End If
                        mfrNodesUseOrder(nd) = 0
                    Next
                    ' The rate is written on the DisplX slot, the first DOF, of the midside node
                    ' set, with no amplitude.
                    mfrBlock.AddBoundaryCondition(nodeSetName, PointLoad.PointLoadType.DisplX, rate)
                    mfrWritten = True
                End If
            Next
            ' Elements are numbered 1 to NumElements. The loop stops at the first fluid element
            ' without a rate, so the warning appears at most once.
            For n As Integer = 1 To model.NumElements
                If model.Element(n).IsFluidNetwork Then
                    Dim midsideNode As Integer = model.Element(n)(2)
                    If Not mfrNodesUseOrder.ContainsKey(midsideNode) Then
                        ResultingInpModel.AddWarningMessage("A fluid network element has no mass flow rate.")
                        Exit For
                    End If
                End If
            Next
            If mfrWritten Then
                LoadStepBlocks.Add(mfrBlock)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the first node in temperatureNodeIds that is the midside node (index 2) of a connected
    ''' fluid network element, and reports only that one. 0 stands for none found, which relies on
    ''' node ids being positive.
    ''' </summary>
    Private Sub ErrorCheckFluidNetworkMidsideNodeTemperature(ByVal temperatureNodeIds As IEnumerable(Of Integer), ByVal model As ModelData)
        Dim midsideNodeId As Integer = 0
        For Each n As Integer In temperatureNodeIds
            For Each e As Integer In model.Mesh.ElementsConnectedToNode(n)
                If model.Element(e).IsFluidNetwork AndAlso model.Element(e)(2) = n Then
                    midsideNodeId = n
                    Exit For
                End If
            Next
            If midsideNodeId > 0 Then
                Exit For
            End If
        Next
        If midsideNodeId > 0 Then
            ResultingInpModel.AddFatalMessage("A temperature constraint is applied to a fluid network element's midside node at node " & midsideNodeId & ".")
        End If
    End Sub

    ''' <summary>
    ''' Writes temperature boundary conditions for thermal analyses. Time-dependent ones get their
    ''' own amplitude block, while constant and position-dependent ones share constBound.
    ''' </summary>
    Private Sub ThermalTemperatureToInpModel(ByVal model As ModelData)
        If (model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or model.AnalysisType = AnalysisTypeType.ThermalTransient3D) Then
            Dim constBound As New InpBlockBoundary("")
            Dim constraintWritten As Boolean = False
            For Each temperatureConstraint As spTemperature In model.SelectionProperties.UnsuppressedItems(Of spTemperature)
                If temperatureConstraint.GetNamedSelection IsNot Nothing Then
                    If temperatureConstraint.UseInterval = False Then
                        ' The midside check runs only for selections of nodes.
                        If temperatureConstraint.GetNamedSelection.MatchesType(SelectionType.Nodes) Then
                            ErrorCheckFluidNetworkMidsideNodeTemperature(temperatureConstraint.NodesToUse(model), model)
                        End If
                        Dim temperatureTable As ILoadComponent = temperatureConstraint.TemperatureLoad.Component
                        ' And evaluates both flags, so this case is caught before the
                        ' single-dependency branches.
                        If temperatureTable.DependsOnTime And temperatureTable.DependsOnPosition Then
                            ResultingInpModel.AddFatalMessage("Temperature that depends on both time and position is not supported.")
                        ElseIf temperatureTable.DependsOnTime Then
                            ' The boundary magnitude is 1.0, so the amplitude built from the table
                            ' supplies the temperatures over the time period.
                            Dim temperatureAmp As inpBlockAmplitude = AmplitudeBlockFromLoadComponent(temperatureTable, "A_", model.TimeStepSettings.TimePeriod, 1)
                            ResultingInpModel.ModelBlocks.Add(temperatureAmp)
                            Dim nodesToUse As List(Of Integer) = temperatureConstraint.NodesToUse(model)
                            Dim nodeSetIdentifierWithS As String = ResultingInpModel.NodeSets.FindOrCreate(nodesToUse, temperatureConstraint.NsName)
                            Dim tempBound As New InpBlockBoundary(temperatureAmp.Name)
                            tempBound.AddBoundaryCondition(nodeSetIdentifierWithS, PointLoad.PointLoadType.Temperature, 1.0)
                            LoadStepBlocks.Add(tempBound)
                            ' Each node is recorded twice: with no fixed value under flags (False,
                            ' True), and with the value at time 0.0 under (True, False).
                            For Each nd As Integer In nodesToUse
                                TemperatureConflictCheck(nd, Nothing, False, True)
                                TemperatureConflictCheck(nd, temperatureTable.NativeValue(0.0), True, False)
                            Next
                        Else
                            ' Position-dependent values are written per node into the shared
                            ' block, evaluated at each node's position from Poses.
                            If temperatureTable.DependsOnPosition = True Then
                                'Depends on position but not time
                                For Each nodeAndPosition As spTemperature.NodeAndPosition In temperatureConstraint.NodesAndPositionsToUse(model, Poses)
                                    Dim temp As Double = temperatureTable.NativeValue(nodeAndPosition.Position)
                                    constBound.AddBoundaryCondition(nodeAndPosition.NodeId, PointLoad.PointLoadType.Temperature, temp)
                                    TemperatureConflictCheck(nodeAndPosition.NodeId, temp, True, True)
                                    constraintWritten = True
                                Next
                            Else
                                'Depends on neither time or position
                                Dim nodesToUse As List(Of Integer) = temperatureConstraint.NodesToUse(model)
                                Dim nodeSetIdentifierWithS As String = ResultingInpModel.NodeSets.FindOrCreate(nodesToUse, temperatureConstraint.NsName)
                                ' A constant value is written once on the node set instead of per
                                ' node.
                                Dim temp As Double = temperatureTable.NativeValue
                                For Each nd As Integer In nodesToUse
                                    TemperatureConflictCheck(nd, temp, True, True)
                                Next
                                constBound.AddBoundaryCondition(nodeSetIdentifierWithS, PointLoad.PointLoadType.Temperature, temp)
                                constraintWritten = True
                            End If
                        End If
                    Else
                        ResultingInpModel.AddFatalMessage("Temperature constraint that's not applied at all times is not supported.")
                    End If
                End If
            Next
            ' constBound collects every constant and position-dependent constraint and is added to
            ' the load step once, only when something was written.
            If constraintWritten Then
                LoadStepBlocks.Add(constBound)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one temperature initial-conditions block from the initial-condition temperatures,
    ''' then for transient analyses gives 0 to every node not yet in NodeTemperatureConflictCheckt0.
    ''' </summary>
    Private Sub ThermalTemperatureICsToInpModel(ByVal model As ModelData)
        Dim initCon As New InpBlockInitialConditions(InpBlockInitialConditions.InitialConditionsTypeType.Temperature)
        For Each temperatureConstraint As spTemperature In model.InitialConditions.SelectionProperties.UnsuppressedItems(Of spTemperature)
            If temperatureConstraint.GetNamedSelection IsNot Nothing Then
                Dim temperatureTable As ILoadComponent = temperatureConstraint.TemperatureLoad.Component
                ' Position-dependent initial temperatures are evaluated per node; constant ones
                ' are written once on a node set.
                If temperatureTable.DependsOnPosition = True Then
                    'Depends on position
                    For Each nodeAndPosition As spTemperature.NodeAndPosition In temperatureConstraint.NodesAndPositionsToUse(model, Poses)
                        Dim temperature As Double = temperatureTable.NativeValue(nodeAndPosition.Position)
                        initCon.AddInitialCondition(nodeAndPosition.NodeId, temperature)
                        TemperatureConflictCheck(nodeAndPosition.NodeId, temperature, True, False)
                    Next
                Else
                    'Doesn't depend on position
                    Dim nodesToUse As List(Of Integer) = temperatureConstraint.NodesToUse(model)
                    Dim nodeSetIdentifierWithS As String = ResultingInpModel.NodeSets.FindOrCreate(nodesToUse, temperatureConstraint.NsName)
                    Dim temperature As Double = temperatureTable.NativeValue
                    initCon.AddInitialCondition(nodeSetIdentifierWithS, temperature)
                    For Each nd As Integer In nodesToUse
                        TemperatureConflictCheck(nd, temperature, True, False)
                    Next
                End If
            End If
        Next
        ' Node temperature initial conditions carry their own value per node, so each is written
        ' as its own line.
        For Each temperatureConstraint As spNodeTemperature In model.InitialConditions.SelectionProperties.UnsuppressedItems(Of spNodeTemperature)
            Dim nodesAndValues As Dictionary(Of Integer, Double) = temperatureConstraint.NodesAndValuesNative
            For Each nd As Integer In nodesAndValues.Keys
                Dim tmp As Double = nodesAndValues(nd)
                initCon.AddInitialCondition(nd, tmp)
                TemperatureConflictCheck(nd, tmp, True, False)
            Next
        Next
        ' Only transient analyses need a start temperature at every node. Example: nodes 1 to 5
        ' with 1 to 3 already keys of NodeTemperatureConflictCheckt0 gives 4 and 5 an initial
        ' value of 0.
        If model.AnalysisType = AnalysisTypeType.ThermalTransient3D Then
            For Each n As Integer In ResultingInpModel.NodeNumbers
                If Not NodeTemperatureConflictCheckt0.ContainsKey(n) Then
                    Dim v As Double = 0
                    initCon.AddInitialCondition(n, v)
                    TemperatureConflictCheck(n, v, True, False)
                End If
            Next
        End If
        ' With no initial conditions, for example a steady analysis without any, the block is not
        ' added.
        If initCon.Count > 0 Then
            ResultingInpModel.ModelBlocks.Add(initCon)
        End If
    End Sub


    ''' <summary>
    ''' Writes the first thermal stress item's reference temperature as an initial temperature of
    ''' all nodes, in the model data rather than the load step.
    ''' </summary>
    Private Sub ThermalStressToInpModel(ByVal model As ModelData)
        Dim initBlock As New InpBlockInitialConditions(InpBlockInitialConditions.InitialConditionsTypeType.Temperature)

        Dim thermalStress As spThermalStress = CommonCode.GetFirst(Of spThermalStress)(model.SelectionProperties.UnsuppressedItems(Of spThermalStress))
        If thermalStress IsNot Nothing Then
            ' Femaster gets one line per node; otherwise one line on a node set of all node
            ' numbers, obtained under the name NAll.
            If Femaster Then
                For Each nd As Integer In ResultingInpModel.NodeNumbers
                    initBlock.AddInitialCondition(nd, 0, thermalStress.ReferenceTemperature.NativeValueTimeless)
                Next
            Else
                Dim nodeSet As String = ResultingInpModel.NodeSets.FindOrCreate(ResultingInpModel.NodeNumbers, "NAll")
                initBlock.AddInitialCondition(nodeSet, thermalStress.ReferenceTemperature.NativeValueTimeless)
            End If
        End If
        If initBlock.Count > 0 Then
            ResultingInpModel.ModelBlocks.Add(initBlock)
        End If
    End Sub

End Class
