''' <summary>
''' Runs a linear static solve and repeats it when the model requires iterations, so that
''' compression-only supports, tension-only or gap line elements and rotated constraints can settle.
''' SolveStatic owns the loop and the state carried between passes: the total displacement, the
''' reaction forces, the previous contact node sets and the gap states. OneIteration assembles and
''' solves one system. ConvergeTestLinear then compares the new result with the one before it to
''' decide whether to stop, using CalcDisplacementMetric for a relative displacement change.
''' Stiffness for the elements that do not depend on contact state is cached and reassembled only
''' when the constraint structure changes.
''' </summary>
Module SolverStatic

    ''' <summary>
    ''' Returns False on cancellation, on a SolverException, or when a non-iterative solve aborts.
    ''' An iterative abort still stores the last result, adds a solution warning and returns True.
    ''' Only the quantities whose generate flag is set are written to Model.FieldVariables.
    ''' </summary>
    Public Function SolveStatic(ByRef Model As ModelData, progress As SolverProgressWindow, generateDisplacement As Boolean, generateRotation As Boolean, generateReactionForce As Boolean, generateReactionMoment As Boolean, generateElectricPotential As Boolean, generateTemperature As Boolean, poses As List(Of ElementPose), userPathify As DelegateStringToString, allowExporters As Boolean) As Boolean
        Dim totalIterationCount As Integer = 0
        Dim Equations As New LoadableKuEqualsF(Model.NumNodes, Model.IsAxisymmetric)
        Equations.AddElements(Model.ElementListForSolver(0))
        For Each dofEntry In Model.DofsForSolver(poses)
            Equations.DofKnower.AddDof(dofEntry.NodeId, dofEntry.Dof)
        Next

        Dim totalDisplacement As New GlobalVector(Equations)

        Dim stepDecimator = New Decimator(Model.TimeStepSettings.TimePeriod, Model.TimeStepSettings.KeepEveryNthTimeStep)
        stepDecimator.UseIt(0, 0)

        Dim previousMpcs As MpcCombiner = Nothing
        ' Holds the stiffness values of every element except tension-only or gap line elements.
        ' OneIteration fills it when the constraint structure changes and restores from it on
        ' every pass.
        Dim constantPartOfK As Double()

        Dim iterative As Boolean
        Dim solved As Boolean
        Dim aborted As Boolean
        Try
            ' The body runs exactly once. A Return inside it leaves before the iteration count is
            ' recorded at the end.
            For runNo As Integer = 1 To 1
                iterative = Model.RequiresIterations
                If progress.AddMessage("+") Then Return False

                ' Kept across passes because OneIteration feeds these forces to the next pass's
                ' rotated constraints and contact updates.
                Dim reactionForces As New GlobalVector(Equations)
                Dim contactConstraints As New List(Of spCompressionOnlySupport)
                Dim prevClosedNodesPerContactConstraint As New List(Of Dictionary(Of Integer, Integer))
                Dim contactConstraintIndex As Integer = 0

                ' Each support gets a dictionary at the same index holding the node ids closed
                ' after initialization. ConvergeTestLinear compares against these sets and then
                ' overwrites them.
                For Each ccs In Model.SelectionProperties.UnsuppressedItems(Of spCompressionOnlySupport)()
                    contactConstraints.Add(ccs)
                    prevClosedNodesPerContactConstraint.Add(New Dictionary(Of Integer, Integer))
                    'prevClosedNodes is a total list over all compression only supports 
                    ccs.InitializeContactStates(Model, poses)
                    For Each nodeId In ccs.ClosedContactNodes
                        'Values arbitary, prevClosedNodes only tracks keys
                        prevClosedNodesPerContactConstraint(contactConstraintIndex)(nodeId) = 0
                    Next
                    contactConstraintIndex += 1
                Next

                Dim gapElements As New List(Of ElementWrapper)
                Dim prevClosedGapElements As New List(Of Boolean)
                For i = 1 To Model.NumElements
                    Dim elem = Model.Element(i)
                    ' Every element with tension-only material or flagged as a gap is tracked,
                    ' whatever its shape. Each starts as closed (True), so one found open after
                    ' the first solve counts as a change and forces another pass.
                    If elem.MaterialNeverNone().MechanicalType = MaterialTypeType.TensionOnly Or elem.IsGap Then
                        gapElements.Add(elem)
                        prevClosedGapElements.Add(True)
                    End If
                Next

                Dim temperatures As Double() = Nothing

                Dim iterationNo As Integer = 0
                ' A non-iterative model makes one pass. Otherwise the loop repeats until
                ' ConvergeTestLinear reports convergence or a pass aborts.
                Do
                    iterationNo += 1
                    totalIterationCount += 1
                    If iterative Then progress.AddMessage("Iteration " & iterationNo)

                    ' The copy is taken before the solve so the change produced by this pass can
                    ' be measured. OneIteration replaces totalDisplacement with a new full
                    ' solution rather than adding an increment.
                    Dim previousStepTotalDisplacement = totalDisplacement.DeepCopy()

                    If Not OneIteration(Model, progress, constantPartOfK, Equations, totalDisplacement, reactionForces, temperatures, iterationNo, iterative, generateReactionForce, generateReactionMoment, generateTemperature, poses, userPathify, allowExporters, previousMpcs) Then
                        aborted = True
                    End If
                    ' A True return from AddMessage is treated as a request to stop, the same as a
                    ' failed iteration.
                    If progress.AddMessage("+") Then aborted = True

                    If iterative And Not aborted Then
                        Dim nextMessage As String = Nothing
                        ' nextMessage stays Nothing on the first pass, because no displacement
                        ' metric is computed there. When the pass has not converged, old messages
                        ' are cleared so the next pass starts fresh.
                        solved = ConvergeTestLinear(progress, totalIterationCount, contactConstraints, prevClosedNodesPerContactConstraint, gapElements, prevClosedGapElements, previousStepTotalDisplacement, totalDisplacement, Model, nextMessage, poses)
                        If Not solved Then progress.ClearMessages()
                        progress.AddMessage(nextMessage)
                    End If
                Loop While iterative And Not solved And Not aborted

                progress.AddMessage("+Storing results")
                If generateDisplacement Then
                    Model.FieldVariables.CopyFromBulk(totalDisplacement, PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.Invalid)
                    Model.FieldVariables.CopyFromBulk(totalDisplacement, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.Invalid)
                    Model.FieldVariables.CopyFromBulk(totalDisplacement, PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.Invalid)
                End If
                If generateRotation Then
                    Model.FieldVariables.CopyFromBulk(totalDisplacement, PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.Invalid)
                    Model.FieldVariables.CopyFromBulk(totalDisplacement, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.Invalid)
                    Model.FieldVariables.CopyFromBulk(totalDisplacement, PointLoad.PointLoadType.RotZ, PointLoad.PointLoadType.Invalid)
                End If

                If generateElectricPotential Then
                    Model.FieldVariables.CopyFromBulk(totalDisplacement, PointLoad.PointLoadType.ElectricPotential, PointLoad.PointLoadType.Invalid)
                End If
                If generateReactionForce Or generateReactionMoment Then
                    Model.StoreReactionForces(reactionForces, -1)
                End If
                ' temperatures is filled only once OneIteration gets past its thermal load step
                ' with generateTemperature set. An early abort on the first pass leaves it
                ' Nothing.
                If generateTemperature And Not temperatures Is Nothing Then
                    For nodeId = 1 To Model.NumNodes
                        Model.FieldVariables.NodeValue(FieldVariableType.Temperature, nodeId) = temperatures(nodeId)
                    Next
                End If

                ' Results are stored before this check, so an aborted iterative solve keeps
                ' whatever displacement and reaction forces the last pass produced.
                If aborted Then
                    If iterative Then
                        progress.AddMessage("Stopping with incomplete solution")
                        Model.SolutionWarnings.Add("Solve incomplete. Solution may be incorrect.")
                        Return True
                    Else
                        Return False
                    End If ' We only complain if iterating
                End If
            Next

            ' Reached only when the loop finishes without an abort.
            Model.SolverInfoIterations = totalIterationCount

        Catch ex As SolverException
            progress.AddMessage("Error: " & ex.Message)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' True only for two-node line elements whose material is tension-only or which are flagged as
    ''' gaps. OneIteration rebuilds the stiffness of these elements on every pass from the current
    ''' displacement.
    ''' </summary>
    Private Function IsTensionOnlyOrGap(elemId As Integer, model As ModelData) As Boolean
        Dim elem = model.Element(elemId)
        Return elem.Shape = ShapeType.LINE2 AndAlso (elem.MaterialNeverNone.MechanicalType = MaterialTypeType.TensionOnly Or elem.IsGap)
    End Function

    ''' <summary>
    ''' Assembles and solves K u = F once and returns the full solution in displacement. Returns
    ''' False when progress asks to stop. constantPartOfK and previousMpcs are carried by reference
    ''' between calls, so the cached stiffness is reused while the constraint structure stays the
    ''' same.
    ''' </summary>
    Private Function OneIteration(ByRef Model As ModelData, progress As SolverProgressWindow, ByRef constantPartOfK As Double(), Equations As LoadableKuEqualsF, ByRef displacement As GlobalVector, ByRef reactionForces As GlobalVector, ByRef temperatures As Double(), iterationNo As Integer, iterative As Boolean, generateReactionForce As Boolean, generateReactionMoment As Boolean, generateTemperature As Boolean, poses As List(Of ElementPose), userPathify As DelegateStringToString, allowExporters As Boolean, ByRef previousMpcs As MpcCombiner) As Boolean

        Dim combinedMpcs = Model.ApplyMpcs
        ' Rotated constraints are built from the previous pass's displacement and reaction forces.
        ' Their MPCs can therefore change between iterations and trigger a full reassembly below.
        Model.SelectionProperties.RotatedConstraints(Model, displacement, reactionForces, poses).ApplyMpcs(combinedMpcs)

        ' constantPartOfK is assigned only in this branch, so the restore below depends on this
        ' branch having run on this call or an earlier one.
        If Not combinedMpcs.SameStructure(previousMpcs, False) Then
            Equations.Reset()

            If progress.AddMessage("Allocating matrix") Then Return False
            Equations.AllocateMatrix(combinedMpcs.MpcsForSolver, progress)
            If progress.Cancelled() Then Return False

            If progress.AddMessage("Assembling matrix") Then Return False
            For elemIndex = 1 To Model.NumElements
                'Element stiffness tension only gets done later
                If Not IsTensionOnlyOrGap(elemIndex, Model) Then
                    ' The current displacement is passed in, so the cached part reflects the
                    ' displacement at the last structure change.
                    Dim ke = ElementMatrices.ElementStiffness(Model.Element(elemIndex), Model.AnalysisType, displacement, poses(elemIndex), Model.IncompatibleModeHex8) ' Adds element geometric stiffness
                    Equations.ApplyStiffnessMatrix(ke)
                    If progress.Cancelled() Then Return False
                End If
            Next

            'save the constant part
            constantPartOfK = CType(Equations.RawMatrixValues.Clone, Double())
        End If

        'restore from saved
        Equations.RawMatrixValues = CType(constantPartOfK.Clone, Double())

        'The per-iteration tension only elements
        For elemIndex = 1 To Model.NumElements
            ' Each pass starts from a fresh copy of the cached values. The tension-only and gap
            ' stiffness added here, from the current displacement, therefore never accumulates
            ' into the cache.
            If IsTensionOnlyOrGap(elemIndex, Model) Then
                Dim ke = ElementMatrices.ElementStiffness(Model.Element(elemIndex), Model.AnalysisType, displacement, poses(elemIndex), Model.IncompatibleModeHex8) ' Adds element geometric stiffness
                Equations.ApplyStiffnessMatrix(ke)
            End If
        Next

        Equations.SaveMatrix()
        ' Recording the structure lets the next call skip reassembly when SameStructure finds the
        ' constraints unchanged.
        previousMpcs = combinedMpcs

        Equations.RestoreMatrix()

        Model.SelectionProperties.ApplyMatrices(Model, Equations, Nothing, Nothing, poses)
        If progress.AddMessage("Applying loads") Then Return False
        Equations.ClearLoads()

        ' Thermal loads go first into a separate LoadableThermalStrain, which Apply turns into
        ' equation loads. The same object supplies the nodal temperatures reported below.
        Dim thermalStrain = New LoadableThermalStrain(Model.NumNodes)
        Model.SelectionProperties.ApplyLoads(Model, thermalStrain, Nothing, Nothing, poses)
        thermalStrain.Apply(Model, Equations, poses)

        If generateTemperature Then
            ' ReDim to NumNodes gives indices 0 to NumNodes; slot 0 stays unused because nodes are
            ' numbered from 1.
            ReDim temperatures(Model.NumNodes)
            For nodeId = 1 To Model.NumNodes
                temperatures(nodeId) = thermalStrain.GetTemperature(nodeId)
            Next
        End If

        Model.SelectionProperties.ApplyLoads(Model, Equations, Nothing, Nothing, poses)
        Equations.SaveLoadVectors()

        If progress.AddMessage("Applying constraints") Then Return False

        Equations.ApplyMpcs(combinedMpcs.MpcsForSolver)

        ' Exports run only for a non-iterative solve and only after the MPCs are applied, so the
        ' written matrix, load vector and DOF ordering are the ones actually solved.
        If Not iterative Then
            If allowExporters Then
                For Each ems In Model.SelectionProperties.UnsuppressedItems(Of spExportStiffnessMatrix)()
                    Equations.WriteMatrixToFile(userPathify(ems.Path), ems.Dense, progress, ems)
                Next
                For Each elv In Model.SelectionProperties.UnsuppressedItems(Of spExportLoadVector)()
                    Equations.WriteLoadVectorToFile(userPathify(elv.Path), progress, elv.Culture, False)
                Next
                For Each edo In Model.SelectionProperties.UnsuppressedItems(Of spExportDofOrdering)()
                    Equations.DofKnower.WriteDofRenumberingToFile(userPathify(edo.Path), progress, edo.Culture, False)
                Next
            End If
        End If

        If progress.AddMessage("Solving matrix") Then Return False

        Equations.SolveScaleV(CommonCode.TempFolder)

        If progress.AddMessage("+") Then Return False
        ' Undoing the MPCs gives the slave DOFs their values before the solution is copied.
        Equations.UnApplyMpcs(combinedMpcs.MpcsForSolver)

        displacement = Equations.SolutionCopy

        ' Reaction forces are always needed when iterating, because the contact updates below and
        ' the next pass's rotated constraints use them.
        If iterative Or generateReactionForce Or generateReactionMoment Then
            reactionForces = Equations.GetReactionForces(Model.IsAxisymmetric, Nothing)
        End If

        For Each ccs In Model.SelectionProperties.UnsuppressedItems(Of spCompressionOnlySupport)()
            ccs.UpdateContactStates(Model, displacement, reactionForces, poses)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Contacts count as converged when the contact sets are stable or the relative displacement
    ''' change is within model.ConvergenceTolerance; in addition, no gap element may have changed
    ''' state. closedContactNodes and closedGapElements are overwritten in place with the current
    ''' states for the next call.
    ''' </summary>
    Private Function ConvergeTestLinear(progress As SolverProgressWindow, totalIteration As Integer, contactConstraints As List(Of spCompressionOnlySupport), closedContactNodes As List(Of Dictionary(Of Integer, Integer)), gapElements As List(Of ElementWrapper), closedGapElements As List(Of Boolean), displacementsBeforeSolve As GlobalVector, displacements As GlobalVector, model As ModelData, ByRef convergenceMessage As String, poses As List(Of ElementPose)) As Boolean

        Dim displacementChange = displacements.Minus(displacementsBeforeSolve)

        Dim maxDisplacementErrorForConvergence As Double? = Nothing
        convergenceMessage = Nothing

        ' No metric is computed on the first iteration. It stays Nothing there, so only unchanged
        ' contact sets can satisfy the contact check.
        If totalIteration > 1 Then
            maxDisplacementErrorForConvergence = CalcDisplacementMetric(displacementChange, displacements, convergenceMessage)
        End If

        Dim changeCount As Integer = 0
        Dim totalCount As Integer = 0

        For pertIndex = 0 To contactConstraints.Count - 1
            Dim currentSpcs = contactConstraints(pertIndex)

            'change in number contact nodes in this constraint
            Dim currentClosedNodes = New Dictionary(Of Integer, Integer)
            For Each name In currentSpcs.ClosedContactNodes
                currentClosedNodes(name) = 0
            Next
            ' changeCount accumulates closed nodes, and later closed gaps, while totalCount counts
            ' state flips. Example: previous {1,2,3} and current {2,3,4} give newlyClosed {4} and
            ' openedNodes {1}, so totalCount rises by 2 and changeCount by 3.
            changeCount += currentClosedNodes.Count
            Dim newlyClosed = currentClosedNodes.Keys.Except(closedContactNodes(pertIndex).Keys).ToList
            Dim openedNodes = closedContactNodes(pertIndex).Keys.Except(currentClosedNodes.Keys).ToList
            totalCount += newlyClosed.Count + openedNodes.Count
            closedContactNodes(pertIndex).Clear()
            For Each node In currentClosedNodes.Keys
                closedContactNodes(pertIndex)(node) = 0
            Next
        Next

        Dim contactsConverged As Boolean = False
        If totalCount = 0 Then contactsConverged = True
        ' A small enough displacement change marks contacts converged even while some nodes still
        ' flip.
        If maxDisplacementErrorForConvergence.HasValue AndAlso maxDisplacementErrorForConvergence.Value <= model.ConvergenceTolerance Then contactsConverged = True

        Dim changedGapCount As Integer = 0
        For gapIndex = 0 To gapElements.Count - 1
            Dim gapElement = gapElements(gapIndex)
            Dim nodeDisplacements = gapElement.NodeDisplacements(displacements)
            Dim isClosedNow = gapElement.GapClosed(nodeDisplacements, poses(gapElement.ElemId))
            If isClosedNow Then changeCount += 1
            ' Any gap flip blocks convergence regardless of the displacement metric.
            If closedGapElements(gapIndex) <> isClosedNow Then changedGapCount += 1
            closedGapElements(gapIndex) = isClosedNow
        Next
        Dim gapsUnchanged As Boolean = changedGapCount = 0


        ' The plot receives the closed count and, separately, the number of contact and gap flips.
        progress.AddConvergencePoint(totalIteration, maxDisplacementErrorForConvergence, Nothing, Nothing, Nothing, changeCount, totalCount + changedGapCount, model.ConvergenceTolerance)

        Return contactsConverged And gapsUnchanged

    End Function

    ''' <summary>
    ''' Returns the larger of the translational and rotational relative changes. Each is the 2-norm
    ''' of the change divided by the 2-norm of the total over those DOFs. Example: a translation
    ''' change norm of 0.01 over a total norm of 1, with no rotation change, gives errD 0.01, errR 0
    ''' and a result of 0.01.
    ''' </summary>
    Private Function CalcDisplacementMetric(deltaDispl As GlobalVector, totalDispl As GlobalVector, ByRef message As String) As Double

        Dim deltaD As Double
        Dim deltaR As Double
        Dim totalD As Double
        Dim totalR As Double

        'calculate norms
        deltaD = deltaDispl.Norm2Restricted(PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ)
        totalD = totalDispl.Norm2Restricted(PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ)
        ' A zero change yields 0 instead of 0/0. A nonzero change over a zero total gives
        ' infinity, which the next line replaces with 1.
        Dim errD As Double = If(deltaD = 0, 0, deltaD / totalD)
        errD = If(CommonUtilities.IsNaNOrInfinity(errD), 1, errD)

        deltaR = deltaDispl.Norm2Restricted(PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ)
        totalR = totalDispl.Norm2Restricted(PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ)
        Dim errR As Double = If(deltaR = 0, 0, deltaR / totalR)
        errR = If(CommonUtilities.IsNaNOrInfinity(errR), 1, errR)


        'find avg/max displacement errors
        Dim maxDNode As Integer
        Dim maxDAbs As Double = deltaDispl.MaxAbsValue(maxDNode, PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ)
        ' The largest single-DOF changes are normalised only to choose whether translation or
        ' rotation is reported; the message shows the raw values.
        Dim maxD As Double = If(maxDAbs = 0, 0, maxDAbs / totalD)

        Dim maxRNode As Integer
        Dim maxRAbs As Double = deltaDispl.MaxAbsValue(maxRNode, PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ)
        Dim maxR As Double = If(maxRAbs = 0, 0, maxRAbs / totalR)

        Dim maxVal As Double
        Dim dispTypeTxt As String
        Dim maxNode As Integer
        If maxD >= maxR Then
            ' Translations are multiplied by 1000 and labelled mm, and rotations are converted
            ' from radians to degrees. Example: a largest change of 0.002 is reported as 2 mm.
            maxVal = maxDAbs * 1000
            dispTypeTxt = " mm"
            maxNode = maxDNode
        Else
            maxVal = maxRAbs * 180 / System.Math.PI
            dispTypeTxt = "°"
            maxNode = maxRNode
        End If

        message = "Largest change " & maxVal.ToString(CommonCode.CompactNumberFormat) & dispTypeTxt & " at node " & maxNode & "."

        Return System.Math.Max(errD, errR)

    End Function

End Module
