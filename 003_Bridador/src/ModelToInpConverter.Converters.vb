Partial Friend Class ModelToInpConverter

    ''' <summary>
    ''' Nodes already reported by TemperatureConflictCheck, so each node is reported once.
    ''' </summary>
    Private TemperatureConflictNodes As New HashSet(Of Integer)

    ''' <summary>
    ''' Records the temperature a node gets at time 0 and/or after it, and adds one fatal message
    ''' per node when it gets two different ones. Nothing stands for a temperature that varies in
    ''' time, which never matches another.
    ''' </summary>
    Private Sub TemperatureConflictCheck(nodeId As Integer, temperature As Double?, atTimeZero As Boolean, afterTimeZero As Boolean)
        ' Either time branch below can set the flag, and the message is only decided once, at the
        ' end. A call that registers both time 0 and after time 0 therefore gives at most one
        ' message.
        Dim conflict As Boolean = False
        If atTimeZero Then
            Dim existing As Double
            ' The first fixed temperature seen at time 0 is stored. A later one conflicts if it is
            ' Nothing or differs: 20.0 then 20.0 passes, 20.0 then 25.0 conflicts. A Nothing that
            ' comes first stores nothing at time 0.
            If NodeTemperatureConflictCheckt0.TryGetValue(nodeId, existing) Then
                conflict = Not temperature.HasValue OrElse existing <> temperature.Value
            ElseIf temperature.HasValue Then
                NodeTemperatureConflictCheckt0(nodeId) = temperature.Value
            End If
        End If
        If afterTimeZero Then
            Dim existing As Double? = Nothing
            ' After time 0, Nothing itself is stored as the node's entry. Once a node has a
            ' time-varying entry, any later entry for it conflicts, even another Nothing.
            If NodeTemperatureConflictChecktPos.TryGetValue(nodeId, existing) Then
                If Not existing.HasValue OrElse Not temperature.HasValue OrElse existing.Value <> temperature.Value Then conflict = True
            Else
                NodeTemperatureConflictChecktPos(nodeId) = temperature
            End If
        End If
        ' HashSet.Add returns False for a node that is already in the set. Later conflicts on a
        ' node that was already reported therefore add no second fatal message.
        If conflict AndAlso TemperatureConflictNodes.Add(nodeId) Then
            ResultingInpModel.AddFatalMessage("Node " & nodeId & " has more than one temperature.")
        End If
    End Sub

    ''' <summary>
    ''' An *AMPLITUDE holding the component's values at its time points over the time period, so a
    ''' load of 1.0 scaled by it gives the component's value, or its square when squared is set.
    ''' </summary>
    Private Function AmplitudeBlockFromLoadComponent(lc As ILoadComponent, namePrefix As String, timePeriod As Double, minCountMult As Integer, Optional squared As Boolean = False) As inpBlockAmplitude
        ' The time points come from this one component alone, over the given period, with
        ' minCountMult passed through. The amplitude gets exactly one pair per time point, in the
        ' order GetAsList returns them.
        Dim times As New TimePoints(New ILoadComponent() {lc}, timePeriod, Nothing, minCountMult)
        ' Spaces in the prefix become underscores, and a unique code is appended. Two amplitudes
        ' built from the same prefix, such as "Film_" for two convections, therefore get different
        ' names.
        Dim amp As New inpBlockAmplitude(namePrefix.Replace(" ", "_") & ResultingInpModel.UniqueCode())
        For Each t As Double In times.GetAsList()
            ' The component is read at each time t. With squared set, a value of 3.0 at t is
            ' stored as 9.0.
            amp.AddPair(t, If(squared, lc.NativeValue(t) ^ 2, lc.NativeValue(t)))
        Next
        Return amp
    End Function

    ''' <summary>
    ''' The name of a surface made of the selection's faces, or of its nodes when it holds no faces.
    ''' One selection gives one surface however often it is asked for.
    ''' </summary>
    Private Function FaceSelectionToSurface(model As ModelData, ns As INamedSelection) As String
        Dim surfaceName As String = Nothing
        ' Surfaces are cached by selection name. A selection used by several contacts, ties or a
        ' cyclic symmetry is turned into a surface only on the first call, and later calls return
        ' the same name.
        If FaceSelectionSurfaces.TryGetValue(ns.Name, surfaceName) Then Return surfaceName
        ' A face selection becomes a face surface named "S_" plus the selection name. Any other
        ' selection type is reduced to its nodes, put in a node set found or created under the
        ' selection's name, and wrapped in a node-set surface.
        If ns.MatchesType(SelectionType.Faces) Then
            surfaceName = ResultingInpModel.CreateSurfaceFromFaceList(model, "S_" & ns.Name, model.NamedSelections.FacesInSelection(ns))
        Else
            Dim nodeSet As String = ResultingInpModel.NodeSets.FindOrCreate(ns.ToNodeSelection(model), ns.Name)
            surfaceName = ResultingInpModel.CreateNodeSetSurface("S_" & ns.Name, nodeSet)
        End If
        ' The name is cached before returning so that the early exit above finds it on the next
        ' call for this selection.
        FaceSelectionSurfaces(ns.Name) = surfaceName
        Return surfaceName
    End Function

    ''' <summary>
    ''' Node temperatures of a thermal analysis are prescribed temperatures.
    ''' </summary>
    Private Sub ThermalNodeTemperatureToInpModel(model As ModelData)
        ' Only the two thermal analysis types prescribe node temperatures here. In every other
        ' analysis type the method writes nothing.
        If Not (model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or model.AnalysisType = AnalysisTypeType.ThermalTransient3D) Then Return
        ' One boundary block collects the temperatures of all node temperature properties, with
        ' one line per node and property.
        Dim bound As New InpBlockBoundary("")
        For Each nodeTemperature As spNodeTemperature In model.SelectionProperties.UnsuppressedItems(Of spNodeTemperature)
            For Each nd As Integer In nodeTemperature.NodeListExisting(model.NumNodes)
                ' The temperature is read at the node itself, so a property whose value depends on
                ' position gives each node its own value.
                Dim temperature As Double = nodeTemperature.NativeValue(nd)
                bound.AddBoundaryCondition(nd, PointLoad.PointLoadType.Temperature, temperature)
                ' A prescribed temperature holds for the whole step, so it is registered both at
                ' time 0 and after it. A node that also gets a different temperature elsewhere is
                ' reported as a conflict.
                TemperatureConflictCheck(nd, temperature, True, True)
            Next
        Next
        ' The block is only added to the step when at least one node got a temperature.
        If bound.Count > 0 Then LoadStepBlocks.Add(bound)
    End Sub

    ''' <summary>
    ''' Initial displacements and rotations, combined per node in global axes. Rotations of nodes
    ''' that have a rotation node go to that node.
    ''' </summary>
    Private Sub DisplacementAndRotationInitialConditionsToInpModel(model As ModelData, refToRotNodes As Dictionary(Of Integer, Integer))
        ' The combiner gathers every unsuppressed initial displacement and rotation, which may be
        ' given in rotated axes. It later evaluates them all at once into global values per node.
        Dim rcc As New RotatedConstraintCombiner()
        Dim any As Boolean = False
        For Each prop As ISelectionProperty In model.InitialConditions.SelectionProperties.UnsuppressedItems
            If TypeOf prop Is spDisplacement Or TypeOf prop Is spNodeRotation Then
                ' Only displacement and rotation properties are applied. Other initial conditions
                ' in the same collection are skipped here and handled by their own methods.
                prop.ApplyRotatedConstraint(model, rcc, Nothing, Nothing, Poses, -1)
                any = True
            End If
        Next
        ' Without any displacement or rotation property, the method returns before building the
        ' DOF table or evaluating anything.
        If Not any Then Return
        ' Every node gets all six DOFs, so EvaluateAll can return a value for any node and DOF
        ' that the loop below reads.
        Dim gd As New GeneralDofKnower(model.NumNodes)
        For n As Integer = 1 To model.NumNodes
            For Each dof In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ,
                             PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
                gd.AddDof(n, dof)
            Next
        Next
        Dim values As GlobalVector = rcc.EvaluateAll(gd, PointLoad.VectorDof.Displ, PointLoad.VectorDof.Rot)
        Dim initCon As New InpBlockInitialConditions(InpBlockInitialConditions.InitialConditionsTypeType.Displacement)
        For n As Integer = 1 To model.NumNodes
            For Each dof In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ,
                             PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ}
                Dim v As Double = values.Value(n, dof)
                ' Only nonzero values are written. A node whose combined initial values are all
                ' zero gets no line at all.
                If v <> 0.0 Then
                    ' For a node listed in refToRotNodes, a rotation DOF is moved to that node's
                    ' rotation node. The solver's DOF number then comes from DofToInp.
                    Dim nad As NodeAndDof = MoveNodeAndDofToRotNodeIfNeeded(n, dof, refToRotNodes)
                    initCon.AddInitialCondition(nad.NodeId, InpBlockBoundary.DofToInp(nad.Dof), v)
                End If
            Next
        Next
        ' Initial conditions go into the model blocks, outside any step, and only when at least
        ' one line was added.
        If initCon.Count > 0 Then ResultingInpModel.ModelBlocks.Add(initCon)
    End Sub

    ''' <summary>
    ''' Initial velocities combined per node in global axes, as the other external solvers do it.
    ''' </summary>
    Private Sub VelocityInitialConditionsToInpModel(model As ModelData)
        ' The list is built once, so it can be both counted for the early return and looped over.
        Dim velocities As List(Of spVelocity) = model.InitialConditions.SelectionProperties.UnsuppressedItems(Of spVelocity).ToList
        If velocities.Count = 0 Then Return
        Dim rcc As New RotatedConstraintCombiner()
        For Each v As spVelocity In velocities
            ' Each velocity property applies itself to the shared combiner, which sums the
            ' contributions per node in global axes when EvaluateAll runs.
            v.ApplyRotatedVelocity(model, rcc)
        Next
        Dim gd As New GeneralDofKnower(model.NumNodes)
        For n As Integer = 1 To model.NumNodes
            gd.AddDof(n, PointLoad.PointLoadType.VelX)
            gd.AddDof(n, PointLoad.PointLoadType.VelY)
            gd.AddDof(n, PointLoad.PointLoadType.VelZ)
        Next
        Dim values As GlobalVector = rcc.EvaluateAll(gd, PointLoad.VectorDof.Vel, PointLoad.VectorDof.AngularVel)
        Dim initCon As New InpBlockInitialConditions(InpBlockInitialConditions.InitialConditionsTypeType.Velocity)
        For n As Integer = 1 To model.NumNodes
            ' The DOF numbers 1, 2 and 3 follow the order of VelX, VelY and VelZ in the array
            ' below. They are written directly instead of going through DofToInp.
            Dim dofNumber As Integer = 1
            For Each dof In {PointLoad.PointLoadType.VelX, PointLoad.PointLoadType.VelY, PointLoad.PointLoadType.VelZ}
                Dim v As Double = values.Value(n, dof)
                ' As with displacements, a zero velocity component writes no line.
                If v <> 0.0 Then initCon.AddInitialCondition(n, dofNumber, v)
                dofNumber += 1
            Next
        Next
        If initCon.Count > 0 Then ResultingInpModel.ModelBlocks.Add(initCon)
    End Sub

    ''' <summary>
    ''' Heat fluxes, heat flows and heat generation become nodal heat loads (*CFLUX), sampled in
    ''' time like the mechanical loads.
    ''' </summary>
    Private Sub HeatFluxToInpModel(model As ModelData)
        ' Heat loads are only written for thermal models.
        If Not model.IsThermal Then Return
        ' One accumulator serves all heat load properties. Loads from different properties on the
        ' same node are combined before StoreToInp writes them.
        Dim loadAccumulator As New CLoadAccumulator(ResultingInpModel)
        For Each item As ISelectionProperty In model.SelectionProperties.UnsuppressedItems
            If TypeOf item Is spHeatFlux Or TypeOf item Is spHeatFlow Or TypeOf item Is spHeatGeneration Or TypeOf item Is spNodeHeatGeneration Then
                ' Every component of the property is collected, so the time points below cover the
                ' time dependence of all of them, not just the first.
                Dim byName = item.ComponentsByName()
                Dim loadComps As New List(Of ILoadComponent)
                For Each label In byName.Labels()
                    loadComps.Add(byName(label))
                Next
                ' The time points span the model's time period with minCountMult 1, which is the
                ' same multiplier the film amplitudes use.
                Dim timePts As New TimePoints(loadComps, model.TimeStepSettings.TimePeriod, New VectorDouble(), minCountMult:=1)
                ' The vector has one slot per time point. SetTimePoint(i) selects slot i before
                ' the property adds its loads at the matching time.
                Dim locLoadable As New LoadableTimeVector(timePts.Count)
                For i = 0 To timePts.Count - 1
                    locLoadable.SetTimePoint(i)
                    item.ApplyLoadsAtTime(model, locLoadable, timePts.ByIndex(i), Nothing, Nothing, Poses)
                Next
                ' The sampled loads are handed over with the same list of times, so each slot is
                ' paired with its own time.
                loadAccumulator.UntransformAndAdd(locLoadable, timePts.GetAsList())
            End If
        Next
        ' Storing happens once, after all properties have been accumulated. ErrorCheck is read
        ' afterwards, and any non-empty text becomes a fatal message.
        loadAccumulator.StoreToInp(LoadStepBlocks)
        Dim accError As String = loadAccumulator.ErrorCheck()
        If Not String.IsNullOrEmpty(accError) Then ResultingInpModel.AddFatalMessage(accError)
    End Sub

    ''' <summary>
    ''' Convection as *FILM face loads. A time dependent ambient temperature or coefficient is
    ''' written through an amplitude; both at once cannot be.
    ''' </summary>
    Private Sub ConvectionToInpModel(model As ModelData)
        If Not model.IsThermal Then Return
        For Each conv As spConvection In model.SelectionProperties.UnsuppressedItems(Of spConvection)
            Dim ns As INamedSelection = conv.GetNamedSelection
            ' A convection without a named selection is skipped with no message.
            If ns Is Nothing Then Continue For
            Dim ambient As ILoadComponent = conv.AmbientTemperatureLoad().Component
            Dim coefficient As ILoadComponent = conv.HeatTransferCoeffLoad().Component
            ' Neither value may vary over the faces. Or evaluates both sides, and either one
            ' depending on position rejects the whole convection.
            If ambient.DependsOnPosition Or coefficient.DependsOnPosition Then
                ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(conv.DefaultName) & " that depends on position is not supported.")
                Continue For
            End If
            ' A film block takes a single amplitude name, so only one of the two values can vary
            ' in time.
            If ambient.DependsOnTime And coefficient.DependsOnTime Then
                ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(conv.DefaultName) & " with both values depending on time is not supported.")
                Continue For
            End If
            Dim ampName As String = ""
            ' Both values start as their constant native values. The one that varies in time is
            ' then set to 1.0, and its amplitude carries the actual numbers. For example, an
            ' ambient temperature going from 20 to 80 gives a sink of 1.0 and amplitude pairs
            ' running from 20 to 80.
            Dim sink As Double = ambient.NativeValue()
            Dim h As Double = coefficient.NativeValue()
            If ambient.DependsOnTime Then
                Dim amp = AmplitudeBlockFromLoadComponent(ambient, "Film_", model.TimeStepSettings.TimePeriod, 1)
                ResultingInpModel.ModelBlocks.Add(amp)
                ampName = amp.Name
                sink = 1.0
            ElseIf coefficient.DependsOnTime Then
                Dim amp = AmplitudeBlockFromLoadComponent(coefficient, "Film_", model.TimeStepSettings.TimePeriod, 1)
                ResultingInpModel.ModelBlocks.Add(amp)
                ampName = amp.Name
                h = 1.0
            End If
            ' ampName stays empty when neither value depends on time, so the block is written
            ' without an amplitude.
            Dim film As New InpBlockDload(InpBlockDload.FaceLoadKeyword.Film, ampName)
            For Each face As AFace In model.NamedSelections.FacesInSelection(ns)
                Dim line As New InpDLoadLine(InpDLoadLine.typeOfLoad.Film, face, model.Element(face.ElemID).Shape, sink, h)
                ' InpDLoadLine reports None for a face and element shape it cannot express, and
                ' such faces are left out of the block.
                If line.LoadType <> InpDLoadLine.typeOfLoad.None Then film.AddLine(line)
            Next
            LoadStepBlocks.Add(film)
        Next
    End Sub

    ''' <summary>
    ''' Radiation as *RADIATE face loads, to an ambient temperature or (cavity) to other faces.
    ''' </summary>
    Private Sub RadiationToInpModel(model As ModelData)
        If Not model.IsThermal Then Return
        For Each rad As spRadiation In model.SelectionProperties.UnsuppressedItems(Of spRadiation)
            Dim ns As INamedSelection = rad.GetNamedSelection
            If ns Is Nothing Then Continue For
            ' Components are sorted by quantity. The one whose quantity is temperature is the
            ' ambient temperature, and any other one is taken as the emissivity. If several labels
            ' share a role, the last one read wins.
            Dim byName = rad.ComponentsByName()
            Dim ambient As ILoadComponent = Nothing
            Dim emissivity As ILoadComponent = Nothing
            For Each label In byName.Labels()
                If byName.Quantity(label) = QuantityType.Temperature Then ambient = byName(label) Else emissivity = byName(label)
            Next
            ' A radiation that lacks either value is skipped with no message.
            If ambient Is Nothing Or emissivity Is Nothing Then Continue For
            ' No amplitude is built for radiation, so any time or position dependence of either
            ' value is rejected with a fatal message.
            If ambient.DependsOnTime Or ambient.DependsOnPosition Or emissivity.DependsOnTime Or emissivity.DependsOnPosition Then
                ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(rad.DefaultName) & " that depends on time or position is not supported.")
                Continue For
            End If
            ' The Cavity flag chooses the cavity form, which radiates to other faces instead of to
            ' the ambient temperature.
            Dim loadType = If(rad.Cavity, InpDLoadLine.typeOfLoad.CavityRadiation, InpDLoadLine.typeOfLoad.Radiation)
            Dim radiate As New InpBlockDload(InpBlockDload.FaceLoadKeyword.Radiate, "")
            For Each face As AFace In model.NamedSelections.FacesInSelection(ns)
                Dim line As New InpDLoadLine(loadType, face, model.Element(face.ElemID).Shape, ambient.NativeValue(), emissivity.NativeValue())
                If line.LoadType <> InpDLoadLine.typeOfLoad.None Then radiate.AddLine(line)
            Next
            LoadStepBlocks.Add(radiate)
        Next
        ' The solver needs absolute zero and the Stefan-Boltzmann constant for radiation.
        If model.SelectionProperties.UnsuppressedItems(Of spRadiation).Count > 0 Then
            ' The constants are added once for the whole model whenever an unsuppressed radiation
            ' property exists, whether or not the loop above wrote any of its faces.
            ResultingInpModel.ModelBlocks.Add(New InpBlockPhysicalConstants(-273.15, 0.0000000567037))
        End If
    End Sub

    ''' <summary>
    ''' Bonded contacts become a *TIE or equations; elastic contacts a *CONTACT PAIR with its surface
    ''' interaction. Conductance goes with the interaction in thermal analyses.
    ''' </summary>
    Private Sub ContactToInpModel(model As ModelData)
        For Each contact As spContact In model.SelectionProperties.UnsuppressedItems(Of spContact)
            Dim master As INamedSelection = model.NamedSelections.GetByName(contact.NsNameMaster)
            Dim slave As INamedSelection = model.NamedSelections.GetByName(contact.NsNameSlave)
            ' Both selections are looked up by name, and the contact is skipped without a message
            ' if either one is not found.
            If master Is Nothing Or slave Is Nothing Then Continue For
            Select Case contact.GetContactType
                Case spContact.ContactTypeType.BondedNormal
                    ' Bonded normal contact needs no surfaces. Its MPCs are written as plain
                    ' *EQUATION blocks.
                    EquationsToInpModel(contact.GenerateMpcs(model, Nothing))
                Case spContact.ContactTypeType.BondedTie
                    Dim tolerance As Double
                    ' Infinite tolerance uses Double.MaxValue, so every slave node is within
                    ' reach. A user-defined tolerance uses its native value.
                    Select Case contact.ToleranceType
                        Case spContact.ToleranceTypeType.Infinite : tolerance = Double.MaxValue
                        Case spContact.ToleranceTypeType.UserDefined : tolerance = contact.PositionToleranceNative
                        ' Worked case of the default: a bounding box volume of 8000 over 1000
                        ' elements gives 8 per element, whose cube root is 2, so the tolerance is
                        ' 0.05. Math.Max(NumElements, 1) keeps an empty mesh from dividing by
                        ' zero.
                        Case Else
                            ' The solver's own default: 2.5% of a typical element size.
                            tolerance = 0.025 * Math.Max(BoundingBox.Volume() / Math.Max(model.NumElements, 1), 0.0) ^ (1.0 / 3.0)
                    End Select
                    ' The slave side is always a node-set surface named "S_" plus the name plus
                    ' "_N". The "_N" suffix keeps it apart from the face surface "S_" plus the
                    ' name that FaceSelectionToSurface may build for the same selection.
                    Dim slaveSurface As String = ResultingInpModel.CreateNodeSetSurface("S_" & slave.Name & "_N", ResultingInpModel.NodeSets.FindOrCreate(slave.ToNodeSelection(model), slave.Name))
                    ' Bonded ties pass False as the last argument, while the cyclic symmetry tie
                    ' passes True.
                    ModelBlocksAddTie(New InpBlockTie("TIE" & ResultingInpModel.UniqueCode(), slaveSurface, FaceSelectionToSurface(model, master), tolerance, False))
                Case Else
                    ' One unique interaction name links the contact pair to the surface
                    ' interaction. The behavior, friction and gap conductance blocks follow that
                    ' interaction in this order.
                    Dim interactionName As String = "SI" & ResultingInpModel.UniqueCode()
                    Dim masterSurface As String = FaceSelectionToSurface(model, master)
                    Dim slaveSurface As String = FaceSelectionToSurface(model, slave)
                    ResultingInpModel.ModelBlocks.Add(New InpBlockContactPair(interactionName, slaveSurface, masterSurface))
                    ResultingInpModel.ModelBlocks.Add(New InpBlockSurfaceInteraction(interactionName))
                    ' Bonded elastic contact is tied in the normal direction. Every other type
                    ' that reaches this branch gets a linear pressure-overclosure with the
                    ' contact's normal stiffness.
                    Dim pressureOverclosure = If(contact.GetContactType = spContact.ContactTypeType.BondedElastic,
                                                 InpBlockSurfaceBehavior.PressureOverClosureType.Tied,
                                                 InpBlockSurfaceBehavior.PressureOverClosureType.Linear)
                    ResultingInpModel.ModelBlocks.Add(New InpBlockSurfaceBehavior(pressureOverclosure, contact.NormalStiffnessNative, 0.0))
                    ' Friction, and with it the tangential stiffness, is only written for a
                    ' nonzero coefficient.
                    If contact.FrictionCoefficientNative <> 0 Then
                        ResultingInpModel.ModelBlocks.Add(New InpBlockFriction(contact.FrictionCoefficientNative, contact.TangentialStiffnessNative))
                    End If
                    ' Gap conductance is only written in thermal models and only for a nonzero
                    ' conductance.
                    If model.IsThermal AndAlso contact.ConductancePerAreaNative <> 0 Then
                        ResultingInpModel.ModelBlocks.Add(New InpBlockGapConductance(contact.ConductancePerAreaNative))
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Bonded tie contacts add their tie through here. The cyclic symmetry tie is added to the
    ''' model blocks directly.
    ''' </summary>
    Private Sub ModelBlocksAddTie(tie As InpBlockTie)
        ResultingInpModel.ModelBlocks.Add(tie)
    End Sub

    ''' <summary>
    ''' Each constraint as an *EQUATION: the condensed term first, then the retained ones.
    ''' </summary>
    Private Sub EquationsToInpModel(mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc In mpcs
            ' A fresh list is built per constraint, so AddRange does not change the MPC's own term
            ' lists.
            Dim terms As New List(Of NodeDofValue) From {mpc.CondensedTerm}
            terms.AddRange(mpc.RetainedTerms)
            ResultingInpModel.ModelBlocks.Add(New InpBlockEquation(terms))
        Next
    End Sub

    ''' <summary>
    ''' A pinned support on one node fixes its translations; on more it ties them with equations.
    ''' </summary>
    Private Sub PinnedSupportToInpModel(model As ModelData)
        For Each pinned As spPinnedSupport In model.SelectionProperties.UnsuppressedItems(Of spPinnedSupport)
            Dim ns As INamedSelection = pinned.GetNamedSelection
            If ns Is Nothing Then Continue For
            ' Only a node selection holding exactly one node is pinned by fixing its translations.
            ' Every other selection, including face selections, goes through MPCs built with
            ' Poses.
            If ns.MatchesType(SelectionType.Nodes) AndAlso ns.Count = 1 Then
                ' The single-node selection is enumerated as node ids to take its only node.
                Dim n = CommonCode.GetFirst(CType(ns, IEnumerable(Of Integer)))
                Dim bound As New InpBlockBoundary("")
                bound.AddBoundaryCondition(n, PointLoad.PointLoadType.DisplX, 0.0)
                bound.AddBoundaryCondition(n, PointLoad.PointLoadType.DisplY, 0.0)
                bound.AddBoundaryCondition(n, PointLoad.PointLoadType.DisplZ, 0.0)
                ' These fixed translations go through AddBoundary, not into the step blocks.
                ResultingInpModel.AddBoundary(bound)
            Else
                EquationsToInpModel(pinned.GenerateMpcs(model, Poses))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Constraint equations. The solver's equations have no constant, so a nonzero constant goes on
    ''' an extra node whose X displacement is fixed to it and which enters with coefficient -1.
    ''' </summary>
    Private Sub ConstraintEquationsToInpModel(model As ModelData)
        ' If the solver does not support constraint equations for this analysis type, the method
        ' returns with no message.
        If Not spConstraintEquation.ValidityAnalysisType(model.AnalysisType, SolverType.CCX) Then Return
        For Each equation As spConstraintEquation In model.SelectionProperties.UnsuppressedItems(Of spConstraintEquation)
            Dim terms As New List(Of NodeDofValue)(equation.TermsNative)
            ' An equation without terms is skipped.
            If terms.Count = 0 Then Continue For
            ' Worked case: u1 + 2 u2 = 5 is written as u1 + 2 u2 - ux = 0, where ux is the X
            ' displacement of a new node fixed at 5. The extra node's Y and Z are fixed at zero.
            If equation.ConstantValue <> 0 Then
                ' Each equation with a nonzero constant gets its own extra node at the origin, so
                ' constants of different equations never share a node.
                Dim extraNode As Integer = ResultingInpModel.AddNode(New VectorDouble(0, 0, 0))
                terms.Add(New NodeDofValue(extraNode, PointLoad.PointLoadType.DisplX, -1.0))
                Dim bound As New InpBlockBoundary("")
                bound.AddBoundaryCondition(extraNode, PointLoad.PointLoadType.DisplX, equation.ConstantValue)
                ' The constant goes into the step blocks, while the zero Y and Z go through
                ' AddBoundary.
                LoadStepBlocks.Add(bound)
                Dim fixOthers As New InpBlockBoundary("")
                fixOthers.AddBoundaryCondition(extraNode, PointLoad.PointLoadType.DisplY, 0.0)
                fixOthers.AddBoundaryCondition(extraNode, PointLoad.PointLoadType.DisplZ, 0.0)
                ResultingInpModel.AddBoundary(fixOthers)
            End If
            ResultingInpModel.ModelBlocks.Add(New InpBlockEquation(terms))
        Next
    End Sub

    ''' <summary>
    ''' Rayleigh damping of the whole model: *DAMPING for direct time integration. Modal dynamics
    ''' takes it in the step (see AnalysisTypeToInpModel).
    ''' </summary>
    Private Sub RayleighDampingToInpModel(model As ModelData)
        ' Only the first unsuppressed Rayleigh damping is used. Any others are ignored.
        Dim damping As spRayleighDamping = CommonCode.GetFirst(Of spRayleighDamping)(model.SelectionProperties.UnsuppressedItems(Of spRayleighDamping))
        If damping Is Nothing Then Return
        ' Unsupported analysis types return silently. Damping on part of the model is rejected
        ' with a fatal message.
        If Not spRayleighDamping.ValidityAnalysisType(model.AnalysisType, SolverType.CCX) Then Return
        If Not damping.ApplyToWholeModel Then
            ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(damping.DefaultName) & " on part of the model is not supported.")
            Return
        End If
        ' Only nonlinear dynamic response writes *DAMPING here. Linear dynamic response gets modal
        ' damping in its step instead, and other valid types get nothing from this method.
        If model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Then
            ResultingInpModel.ModelBlocks.Add(New InpBlockDamping(damping.AlphaNative, damping.BetaNative))
        End If
    End Sub

    ''' <summary>
    ''' Cyclic symmetry: the slave side is tied to the master side and the sector is repeated
    ''' NumSegments times about the axis through the origin.
    ''' </summary>
    Private Sub CyclicSymmetryToInpModel(model As ModelData)
        ' Only the first unsuppressed cyclic symmetry is used.
        Dim cyclic As spCyclicSymmetry = CommonCode.GetFirst(Of spCyclicSymmetry)(model.SelectionProperties.UnsuppressedItems(Of spCyclicSymmetry))
        If cyclic Is Nothing Then Return
        Dim master As INamedSelection = model.NamedSelections.GetByName(cyclic.NsNameMaster)
        Dim slave As INamedSelection = model.NamedSelections.GetByName(cyclic.NsNameSlave)
        If master Is Nothing Or slave Is Nothing Then
            ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(cyclic.DefaultName) & " needs both its selections.")
            Return
        End If
        ' The surfaces are built as for a bonded tie: the slave side as a node-set surface and the
        ' master side through the cached face surface.
        Dim slaveSurface As String = ResultingInpModel.CreateNodeSetSurface("S_" & slave.Name & "_N", ResultingInpModel.NodeSets.FindOrCreate(slave.ToNodeSelection(model), slave.Name))
        Dim masterSurface As String = FaceSelectionToSurface(model, master)
        Dim tieName As String = "CYCLIC" & ResultingInpModel.UniqueCode()
        ' The tie is written with zero tolerance and True as its last argument, and the cyclic
        ' symmetry block below refers to it by name.
        ResultingInpModel.ModelBlocks.Add(New InpBlockTie(tieName, slaveSurface, masterSurface, 0.0, True))
        ' The axis line gives two points: the origin, and the end of
        ' VectorDouble.UnitAxis(cyclic.Axis). N is the number of segments of the full model.
        Dim axisEnd As VectorDouble = VectorDouble.UnitAxis(cyclic.Axis)
        ResultingInpModel.ModelBlocks.Add(New InpBlockAnyText("*CYCLIC SYMMETRY MODEL,N=" & cyclic.NumSegments & ",NGRAPH=1,TIE=" & tieName & vbCrLf &
                                                              "0,0,0," & InpFile.NumStr(axisEnd.X) & "," & InpFile.NumStr(axisEnd.Y) & "," & InpFile.NumStr(axisEnd.Z) & vbCrLf))
    End Sub

    ''' <summary>
    ''' A flexible joint releases DOFs at beam ends. The released end gets its own node at the same
    ''' place, tied to the old one by one equation per DOF that stays connected, in the beam's axes.
    ''' </summary>
    Private Sub FlexibleJointOnBeamToInpModel(model As ModelData)
        Dim joints As List(Of spFlexibleJoint) = model.SelectionProperties.UnsuppressedItems(Of spFlexibleJoint).ToList
        If joints.Count = 0 Then Return
        ' Unlike most methods here, an unsupported analysis type gives a fatal message rather than
        ' a silent return.
        If Not spFlexibleJoint.ValidityAnalysisType(model.AnalysisType, SolverType.CCX) Then
            ResultingInpModel.AddFatalMessage(CommonUtilities.Capitalize(spFlexibleJoint.DefaultNameShared) & " is not supported.")
            Return
        End If
        For Each joint In joints
            ' ApplyReleasedDofs records the releases in Poses, and the loop below reads them back
            ' per beam.
            joint.ApplyReleasedDofs(model, Poses)
        Next
        ' The releases are six per beam end, three translations U, V, W and then three rotations,
        ' so index endIndex * 6 + k picks them. For example, endIndex 1 and k 4 give index 10,
        ' which is Node2RV.
        Dim releases As ElementPose.BeamLocalDofs() = {ElementPose.BeamLocalDofs.Node1TU, ElementPose.BeamLocalDofs.Node1TV, ElementPose.BeamLocalDofs.Node1TW,
                                                       ElementPose.BeamLocalDofs.Node1RU, ElementPose.BeamLocalDofs.Node1RV, ElementPose.BeamLocalDofs.Node1RW,
                                                       ElementPose.BeamLocalDofs.Node2TU, ElementPose.BeamLocalDofs.Node2TV, ElementPose.BeamLocalDofs.Node2TW,
                                                       ElementPose.BeamLocalDofs.Node2RU, ElementPose.BeamLocalDofs.Node2RV, ElementPose.BeamLocalDofs.Node2RW}
        For Each elemId In model.AllRealElementIds()
            Dim el As ElementWrapper = model.Element(elemId)
            If Not el.IsBeam Then Continue For
            Dim pose As ElementPose = Poses(elemId)
            ' The transform rows give each local beam axis in global components, and they are used
            ' for both translations and rotations.
            Dim axes As LittleMatrix = ElementMatrices.OrientationTransformMatrixLineNoOffset(el, True, pose)
            For endIndex As Integer = 0 To 1
                Dim released As New List(Of Integer)
                For k As Integer = 0 To 5
                    If pose.DofRelease(releases(endIndex * 6 + k)) Then released.Add(k)
                Next
                ' An end with no released DOF keeps its node and gets no equations.
                If released.Count = 0 Then Continue For
                ' Node 1 of the beam is its first link, node 2 its second.
                Dim oldNode As Integer = el(endIndex + 1)
                ' The new node sits at the old node's coordinates. Only this element's link is
                ' moved to it, so other elements sharing the old node stay connected there.
                Dim newNode As Integer = ResultingInpModel.AddNode(model.Mesh.Coordinates(oldNode))
                ResultingInpModel.ElementNode(elemId, endIndex + 1) = newNode
                For k As Integer = 0 To 5
                    ' Released DOFs get no equation, so the new node moves freely in them relative
                    ' to the old node.
                    If released.Contains(k) Then Continue For
                    ' k 0 to 2 are translations and 3 to 5 rotations. k Mod 3 picks the same local
                    ' axis U, V or W for both.
                    Dim isRotation As Boolean = k >= 3
                    Dim terms As New List(Of NodeDofValue)
                    For axis As Integer = 1 To 3
                        ' Row (k mod 3) + 1 of the line transform is the local axis in global terms.
                        Dim c As Double = axes(k Mod 3 + 1, axis)
                        ' Zero coefficients are left out. For a local axis along global X, the
                        ' equation is just new X minus old X equal to zero.
                        If c = 0 Then Continue For
                        Dim dof = PointLoad.AxisToDof(CType(axis, AxisType), If(isRotation, PointLoad.VectorDof.Rot, PointLoad.VectorDof.Displ))
                        ' Each global component enters for both nodes with opposite signs. The
                        ' equation therefore makes the local component of the new node equal to
                        ' that of the old node.
                        terms.Add(New NodeDofValue(newNode, dof, c))
                        terms.Add(New NodeDofValue(oldNode, dof, -c))
                    Next
                    ResultingInpModel.ModelBlocks.Add(New InpBlockEquation(terms))
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Output at chosen times: regular steps from a start time, or a list, as a *TIME POINTS block
    ''' that the output requests name.
    ''' </summary>
    Private Sub TimePointsToInpModel(model As ModelData)
        Dim settings = model.TimeStepSettings
        ' Without a time period, no time points are written. HasTimePoints follows the same rule.
        If Not settings.HasTimePeriod Then Return
        Select Case settings.OutputTimes
            Case TimeStepSettingsClass.OutputTimesType.Regular
                Dim start As Double = settings.RegularTimePointsStart.NativeValue
                Dim increment As Double = settings.RegularTimePointsIncrement.NativeValue
                ' A regular series is written as start, time period as end, and increment. A zero
                ' or negative increment writes no block.
                If increment > 0 Then
                    ResultingInpModel.ModelBlocks.Add(New InpBlockTimePoints(TimePointsName, True, {start, settings.TimePeriod, increment}))
                End If
            Case TimeStepSettingsClass.OutputTimesType.List
                Dim times As New List(Of Double)
                For Each t In settings.ListTimePointsUser
                    ' List times are entered in the list's user unit and converted to native
                    ' values one by one.
                    times.Add(settings.ListTimePointsUnit.ConvertToNative(t))
                Next
                If times.Count > 0 Then ResultingInpModel.ModelBlocks.Add(New InpBlockTimePoints(TimePointsName, False, times))
        End Select
    End Sub

    ''' <summary>
    ''' Whether TimePointsToInpModel wrote a *TIME POINTS block.
    ''' </summary>
    Private Function HasTimePoints(model As ModelData) As Boolean
        Dim settings = model.TimeStepSettings
        If Not settings.HasTimePeriod Then Return False
        Select Case settings.OutputTimes
            ' These conditions must match those of TimePointsToInpModel. Otherwise the output
            ' requests would name a *TIME POINTS block that was never written.
            Case TimeStepSettingsClass.OutputTimesType.Regular : Return settings.RegularTimePointsIncrement.NativeValue > 0
            Case TimeStepSettingsClass.OutputTimesType.List : Return settings.ListTimePointsUser.Count > 0
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Keywords to leave out, and parameters to set or leave out, when the file is written.
    ''' </summary>
    Private Sub ModifyKeywordToInpModel(model As ModelData)
        For Each omit As spCCXDontGenerateKeyword In model.SelectionProperties.UnsuppressedItems(Of spCCXDontGenerateKeyword)
            ' Keywords and parameter names are passed in upper case, so entries typed in any case
            ' give the same keyword. Parameter values are passed unchanged.
            If Not String.IsNullOrEmpty(omit.Keyword) Then ResultingInpModel.OmitKeyword(omit.Keyword.ToUpper)
        Next
        For Each modify As spCCXModifyKeyword In model.SelectionProperties.UnsuppressedItems(Of spCCXModifyKeyword)
            ' An empty keyword is skipped, whatever its action.
            If String.IsNullOrEmpty(modify.Keyword) Then Continue For
            Dim keyword As String = modify.Keyword.ToUpper
            Select Case modify.Action
                Case spCCXModifyKeyword.ModifyKeywordAction.Omit
                    ResultingInpModel.OmitKeyword(keyword)
                Case spCCXModifyKeyword.ModifyKeywordAction.SetParameter
                    ResultingInpModel.SetParameter(keyword, modify.SetParameterName.ToUpper, modify.SetParameterValue)
                Case spCCXModifyKeyword.ModifyKeywordAction.OmitParameter
                    ResultingInpModel.OmitParameter(keyword, modify.OmitParameterName.ToUpper)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The model's comments as comment lines near the top of the file.
    ''' </summary>
    Private Sub CommentToInpModel(model As ModelData)
        ' Each comment line starts with "** ", and 80 is passed as the width. The comments go into
        ' the first blocks, ahead of the model blocks.
        Dim comments As String = spComment.GenerateAllComments(model, "** ", 80)
        If Not String.IsNullOrEmpty(comments) Then ResultingInpModel.FirstBlocks.Add(New InpBlockAnyText(comments))
    End Sub

    ''' <summary>
    ''' The analysis step(s) with the collected step blocks and the output requests. Contact models
    ''' get a first step holding only the contact step blocks, unless that step is turned off.
    ''' </summary>
    Private Sub AnalysisTypeToInpModel(model As ModelData, solutionObjects As SolutionObjectCollection)
        Dim settings = model.TimeStepSettings
        Dim period As Double = settings.TimePeriod
        Dim stepSize As Double = settings.TimeStepSizeWithUnit.NativeValue
        ' With a time period but no step size, one step covers the whole period. For example,
        ' period 2 and step 0 give a step of 2.
        If period <> 0 AndAlso stepSize = 0 Then stepSize = period
        ' Missing minimum or maximum step sizes are passed on as 0.0.
        Dim minStep As Double = If(settings.MinTimeStep Is Nothing, 0.0, settings.MinTimeStep.NativeValue)
        Dim maxStep As Double = If(settings.MaxTimeStep Is Nothing, 0.0, settings.MaxTimeStep.NativeValue)
        ' Direct incrementation needs a time period and automatic incrementation turned off.
        Dim direct As Boolean = period <> 0 AndAlso Not settings.AutomaticIncrementation
        ' Writing every nth step is forced to at least 1. When time points exist it is set to 1,
        ' because the *TIME POINTS block then decides the output times.
        Dim frequency As Integer = Math.Max(1, settings.KeepEveryNthTimeStep)
        Dim timePoints As String = If(HasTimePoints(model), TimePointsName, Nothing)
        If timePoints IsNot Nothing Then frequency = 1

        ' The contact step comes first, holding a static block with all zero settings and the
        ' contact step blocks. It is dropped when no contact step blocks exist or a
        ' spCCXNoExtraContactStep property is present.
        If ExtraContactStepBlocks.Count > 0 AndAlso model.SelectionProperties.UnsuppressedItems(Of spCCXNoExtraContactStep)().Count = 0 Then
            Dim contactStep As New InpStep
            contactStep.AddBlock(New InpBlockStatic(0, 0, 0, 0, False))
            contactStep.AddBlocks(ExtraContactStepBlocks)
            ResultingInpModel.AddStep(contactStep)
        End If

        Dim mainStep As New InpStep
        Dim nodeKeys As New List(Of String)
        Dim elementKeys As New List(Of String)
        ' Each analysis type sets the procedure block of the main step and the keys for the node
        ' and element output requests.
        Select Case model.AnalysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D
                mainStep.AddBlock(New InpBlockStatic(stepSize, period, minStep, maxStep, direct))
                nodeKeys.AddRange({"U", "RF"})
                elementKeys.AddRange({"S", "E"})
            Case AnalysisTypeType.Nonlinear3D
                mainStep.NlGeom = True
                mainStep.Inc = 10000
                mainStep.AddBlock(New InpBlockStatic(stepSize, period, minStep, maxStep, direct))
                nodeKeys.AddRange({"U", "RF"})
                elementKeys.AddRange({"S", "E", "PEEQ"})
            Case AnalysisTypeType.Eigen3D
                mainStep.AddBlock(New InpBlockFrequency(model.NumberOfModes))
                nodeKeys.Add("U")
                elementKeys.AddRange({"S", "E"})
            Case AnalysisTypeType.Buckling3D
                mainStep.AddBlock(New InpBlockBuckle(model.NumberOfModes, 0.01))
                nodeKeys.Add("U")
                elementKeys.Add("S")
            Case AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D
                ' Linear dynamic response runs as modal dynamics on the first modes.
                Dim eigenStep As New InpStep
                eigenStep.AddBlock(New InpBlockFrequency(model.NumberOfModes, True))
                ResultingInpModel.AddStep(eigenStep)
                mainStep.AddBlock(New InpBlockModalDynamic(stepSize, period))
                Dim damping As spRayleighDamping = CommonCode.GetFirst(Of spRayleighDamping)(model.SelectionProperties.UnsuppressedItems(Of spRayleighDamping))
                If damping IsNot Nothing Then mainStep.AddBlock(New InpBlockModalDamping(damping.AlphaNative, damping.BetaNative))
                nodeKeys.AddRange({"U", "V"})
                elementKeys.Add("S")
            Case AnalysisTypeType.NonlinearDynResp3D
                mainStep.NlGeom = True
                mainStep.Inc = 100000
                mainStep.AddBlock(New InpBlockDynamic(stepSize, period, minStep, maxStep, direct))
                nodeKeys.AddRange({"U", "V", "RF"})
                elementKeys.AddRange({"S", "E", "PEEQ"})
            Case AnalysisTypeType.ThermalSteady3D
                mainStep.AddBlock(New InpBlockHeatTransfer(True, stepSize, period, minStep, maxStep, direct))
                nodeKeys.AddRange({"NT", "RFL"})
                elementKeys.Add("HFL")
            Case AnalysisTypeType.ThermalTransient3D
                mainStep.Inc = 100000
                mainStep.AddBlock(New InpBlockHeatTransfer(False, stepSize, period, minStep, maxStep, direct))
                nodeKeys.AddRange({"NT", "RFL"})
                elementKeys.Add("HFL")
            Case AnalysisTypeType.DCCurrent3D
                mainStep.AddBlock(New InpBlockHeatTransfer(True, stepSize, period, minStep, maxStep, direct))
                nodeKeys.Add("POT")
                elementKeys.Add("ECD")
            ' An analysis type with no case here ends with a fatal message. No main step is added,
            ' so the collected load step blocks are not written.
            Case Else
                ResultingInpModel.AddFatalMessage(ModelData.AnalysisTypeName(model.AnalysisType) & " analysis cannot be converted.")
                Return
        End Select
        ' Order inside the main step: the procedure block, the load step blocks, the custom
        ' contents in sorted order, and then the two output requests.
        mainStep.AddBlocks(LoadStepBlocks)
        For Each custom As spCCXCustomStepContents In SelectionPropertyCollection.Sort(model.SelectionProperties.UnsuppressedItems(Of spCCXCustomStepContents)())
            mainStep.AddBlock(New InpBlockAnyText(custom.Content))
        Next
        ' The node and element output requests share the same frequency and time points. The
        ' element request also gets a flag that is set for models that are not 3D.
        mainStep.AddBlock(New InpBlockNodeFile(frequency, timePoints, False, nodeKeys))
        mainStep.AddBlock(New InpBlockElFile(Not model.Is3D, False, frequency, timePoints, elementKeys))
        ResultingInpModel.AddStep(mainStep)
    End Sub

End Class
