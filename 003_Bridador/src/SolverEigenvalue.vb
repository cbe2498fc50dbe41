' Solves the generalized eigenvalue problem for modal, acoustic and buckling analyses and writes
' eigenvalues and mode shapes into model.Modes. SolveEigenvalue makes one pass per nodal diameter,
' or a single pass without cyclic symmetry. Each pass defines the DOF ordering and sparsity of a
' LoadableEigenValue, allocates it, and assembles element stiffness and mass plus
' ApplyStressStiffness. It then condenses MPCs, couples cyclic master/slave DOFs with the phase
' angle, solves, unapplies the MPCs and normalizes. EffectiveMass has to run between Solve and
' UnApplyMpcs. For cyclic models, GenerateDisplacementForOtherSegment rotates the one-segment
' solution into each output segment and ConnectSegments copies boundary values between
' neighbouring segments.
Imports System.Xml.XPath
Module SolverEigenvalue


    ''' <param name="userPathify">Converts a filename where users want it to the actual location this program must write to.</param> 
    Public Function SolveEigenvalue(model As ModelData, progress As SolverProgressWindow, stressStiffnessData As StressStiffness, generateDisplacement As Boolean, generateRotation As Boolean, generatePressure As Boolean, generateModalEffectiveMass As Boolean, generateModalEffectiveMassFraction As Boolean, poses As List(Of ElementPose), userPathify As DelegateStringToString) As Boolean

        ' Returns False when cyclic symmetry meets beams or shells, or when progress.AddMessage
        ' returns True at one of the checked steps; returns True after every nodal diameter has
        ' been solved and stored. Invalid acoustic materials or stress-stiffness setups throw
        ' SolverException instead.
        Dim nodesPerSegment As Integer
        Dim elementsPerSegment As Integer
        Dim equations As LoadableEigenValue
        ' Left at 0 without cyclic symmetry, so the nodal-diameter loop below runs exactly once.
        Dim nodalDiametersToSolve As Integer = 0
        Dim psi As Double
        Dim segment1Eigenvector As GlobalVector
        Dim includeCyclicSym As Boolean
        Dim cyclicCoupledDofs As CoupledDofCollection
        Dim numOutputSegments As Integer

        ' Helmholtz models accept only one used material; HasMultipleUsedMaterials returns a
        ' non-empty message when that rule is broken.
        If (model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D OrElse model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic3D) Then
            Dim errString As String
            errString = model.Components.HasMultipleUsedMaterials(New MaterialToElement(model))
            If (Not String.IsNullOrEmpty(errString)) Then
                Throw New SolverException(errString)
            End If

        End If

        ' Cyclic symmetry is honoured only for Eigen3D; for any other analysis type the model's
        ' cyclic setting is ignored and a single pass is solved.
        includeCyclicSym = model.HasCyclicSymmetry AndAlso model.AnalysisType = AnalysisTypeType.Eigen3D 'and Mode is eigen3d
        If includeCyclicSym Then
            Dim errorBeamsEtc As Boolean
            errorBeamsEtc = False
            If model.Is3D Then
                ' Any flat or beam element makes cyclic symmetry unusable; the scan runs only when
                ' model.Is3D.
                For i = 1 To model.NumElements
                    If model.Element(i).IsFlat OrElse model.Element(i).IsBeam Then
                        errorBeamsEtc = True
                    End If
                Next
            End If
            If errorBeamsEtc Then
                progress.AddMessage("Error: Cyclic symmetry cannot be used with beams or shells in " & ModelData.AnalysisTypeName(AnalysisTypeType.Eigen3D) & ".")
                Return False
            Else
                ' The result of this call is discarded and only MaxNodalDiameter is read
                ' afterwards. The collection actually used is generated again inside the loop,
                ' after NodalDiameters has been set.
                model.CyclicSymmetry.GenerateCyclicSymmetryConstraints(model)
                nodalDiametersToSolve = model.CyclicSymmetry.MaxNodalDiameter
            End If
        End If
        ' These counts are read before BuildUnconnectedStructureFromCyclicSymmetry, so they
        ' describe the model as it was before that call. They later offset node numbers per
        ' segment: with 100 nodes per segment, node 7 of segment 3 becomes node 207.
        numOutputSegments = model.CyclicNumOutputSegments
        nodesPerSegment = model.NumNodes
        elementsPerSegment = model.NumElements
        ' One equation object is reused for every nodal diameter; ResetStructure clears its
        ' structure at the start of each pass.
        equations = New LoadableEigenValue(model.NumNodes, model.NumberOfModes, includeCyclicSym)

        ' The solver DOF list is computed once and re-added to the equations on every pass.
        Dim nodeList As IEnumerable(Of NodeAndDof) = model.DofsForSolver(poses)
        model.BuildUnconnectedStructureFromCyclicSymmetry(numOutputSegments)
        ' Solves nodal diameters 0 through MaxNodalDiameter. Every nodal diameter gets its own
        ' solve and its own block of mode numbers in model.Modes.
        For nodalDiameter = 0 To nodalDiametersToSolve
            If includeCyclicSym Then
                progress.AddMessage($"{nodalDiameter} nodal diameters")
            End If
            If progress.AddMessage("Allocating matrices") Then
                Return False
            End If

            If includeCyclicSym Then
                ' Must be set before the cyclic constraints are regenerated below, so that they
                ' match this nodal diameter.
                model.CyclicSymmetry.NodalDiameters = nodalDiameter
            End If

            ' Rotated constraints and MPCs are rebuilt on every pass; the rotated constraints are
            ' merged into the MPC combiner before the solver uses it.
            Dim rotatedConstraints = model.SelectionProperties.RotatedConstraints(model, Nothing, Nothing, poses)
            Dim mpcs = model.ApplyMpcs()
            rotatedConstraints.ApplyMpcs(mpcs)
            If includeCyclicSym Then
                cyclicCoupledDofs = model.CyclicSymmetry.GenerateCyclicSymmetryConstraints(model)
                ' Coupled pairs that clash with MPCs are removed, so a DOF is not both condensed
                ' and cyclically coupled.
                cyclicCoupledDofs.RemoveCoupledDofWithConstraints(mpcs, model.CyclicSymmetry.Axis)
            Else
                cyclicCoupledDofs = New CoupledDofCollection
            End If

            Dim unreducedMpcs As MpcCombiner = Nothing
            ' Copied before the solver condenses the MPCs, so that EffectiveMass can test
            ' rigid-body vectors against the full constraint set. It stays Nothing under cyclic
            ' symmetry, where EffectiveMass returns before using it.
            If (generateModalEffectiveMass OrElse generateModalEffectiveMassFraction) AndAlso Not includeCyclicSym Then
                unreducedMpcs = mpcs.DeepCopy
            End If


            ' Structure definition has a fixed order: add DOFs, reorder them (coupled slaves, then
            ' MPCs), StartDefiningNonZeros, declare the non-zeros of elements, cyclic pairs and
            ' MPCs, then AllocateMatrix. Matrices may be applied only after allocation.
            equations.ResetStructure()

            For Each x In nodeList
                equations.AddDof(x.NodeId, x.Dof)
            Next

            ' Only pairs where both master and slave are translations have the slave DOF moved to
            ' the end of the ordering; pairs involving rotations or pressure keep their place.
            For i = 1 To cyclicCoupledDofs.Count
                If (cyclicCoupledDofs.MasterDOF(i) = PointLoad.PointLoadType.DisplX OrElse cyclicCoupledDofs.MasterDOF(i) = PointLoad.PointLoadType.DisplY OrElse cyclicCoupledDofs.MasterDOF(i) = PointLoad.PointLoadType.DisplZ) AndAlso
                    (cyclicCoupledDofs.SlaveDOF(i) = PointLoad.PointLoadType.DisplX OrElse cyclicCoupledDofs.SlaveDOF(i) = PointLoad.PointLoadType.DisplY OrElse cyclicCoupledDofs.SlaveDOF(i) = PointLoad.PointLoadType.DisplZ) Then
                    equations.MoveDOFToEnd(cyclicCoupledDofs.SlaveNode(i), cyclicCoupledDofs.SlaveDOF(i))
                End If
            Next

            equations.AddMpcsToDofOrdering(mpcs.MpcsForSolver)

            equations.StartDefiningNonZeros()

            equations.AddElementsToStructure(model.ElementListForSolver(elementsPerSegment))

            ' Each coupled pair needs its master/slave cross terms declared as non-zeros, or
            ' CoupleDof would have no storage to write into.
            For i = 1 To cyclicCoupledDofs.Count
                equations.AddCyclicPairToNonZeroStructure(cyclicCoupledDofs.MasterNode(i), cyclicCoupledDofs.MasterDOF(i), cyclicCoupledDofs.SlaveNode(i), cyclicCoupledDofs.SlaveDOF(i))
            Next

            For Each mpc In mpcs.MpcsForSolver()
                equations.AddMpcToNonZeroStructure(mpc)
            Next

            equations.AllocateMatrix()

            If progress.AddMessage("Assembling matrices") Then
                Return False
            End If

            ' Element matrices come from the first elementsPerSegment elements only. poses is
            ' indexed by the 1-based element number, so the list must hold an entry at index
            ' elementsPerSegment.
            For i = 1 To elementsPerSegment
                equations.ApplyStiffnessMatrix(ElementMatrices.ElementStiffness(model.Element(i), model.AnalysisType, Nothing, poses(i), model.IncompatibleModeHex8))
                equations.ApplyMassMatrix(ElementMatrices.ElementMass(model.AnalysisType, model.Element(i), i, poses(i)))
            Next

            If progress.AddMessage("+") Then 'because mass and stiffness are both within the previous loop
                Return False
            End If

            ' Stress stiffening is added after the element matrices and before the
            ' selection-property matrices and the MPC condensation.
            ApplyStressStiffness(model, elementsPerSegment, nodesPerSegment, equations, stressStiffnessData, poses)

            model.SelectionProperties.ApplyMatrices(model, equations, equations, Nothing, poses)

            equations.ApplyMpcs(mpcs.MpcsForSolver) ' Need to loop over elements to apply each constraint from condensed mpc , all the retained values 

            ' Coupled DOFs are rotated into the cyclic axis frame only for the coupling step and
            ' rotated back right after it. The coupling has to sit between these two calls.
            cyclicCoupledDofs.ApplyRotations(equations, model.Is3D)

            If includeCyclicSym Then
                progress.AddMessage("Coupling interface nodes")
                ' Inter-segment phase angle: with 12 segments and nodal diameter 3, psi = 2π·3/12
                ' = π/2.
                psi = 2 * Math.PI * nodalDiameter / model.CyclicSymmetry.NumSegments
                For i = 1 To cyclicCoupledDofs.Count
                    equations.CoupleDof(psi, cyclicCoupledDofs.MasterNode(i), cyclicCoupledDofs.MasterDOF(i), cyclicCoupledDofs.SlaveNode(i), cyclicCoupledDofs.SlaveDOF(i))
                Next
            Else
                psi = 0.0
            End If

            cyclicCoupledDofs.UnApplyRotations(equations, model.Is3D)


            Dim ArePositiveEigenvalues As Boolean
            Dim PointShift As Double

            ' Buckling passes the model's shift point and sets the eigenvalue-sign flag to True;
            ' every other type uses shift 0 and False.
            If model.AnalysisType = AnalysisTypeType.Buckling3D Then ' Eigenvalues need to be negative
                ArePositiveEigenvalues = True
                PointShift = model.EigenShiftPoint
            Else
                ArePositiveEigenvalues = False
                PointShift = 0.0
            End If
            progress.AddMessage("Solving matrices")
            equations.Solve(PointShift, progress, ArePositiveEigenvalues, CommonCode.TempFolder, model.SelectionProperties, userPathify)
            ' Runs while the MPCs are still applied, because it multiplies by the mass matrix and
            ' reads eigenvectors of the condensed system.
            If generateModalEffectiveMass OrElse generateModalEffectiveMassFraction Then
                EffectiveMass(model, equations, progress, includeCyclicSym, rotatedConstraints, unreducedMpcs, generateModalEffectiveMass, generateModalEffectiveMassFraction)
            End If
            ' Eigenvectors are expanded back to condensed DOFs before normalization, so
            ' NormalizeEigenvectors and the storage below see every DOF.
            equations.UnApplyMpcs(mpcs.MpcsForSolver) ' Unapply the condensated mpc only


            equations.NormalizeEigenVectors(cyclicCoupledDofs)

            ' Mode slot = nodalDiameter·ActualNumberOfModes + modeNumber; with 5 modes, nodal
            ' diameter 2 and mode 3 this is slot 13. Frequency is √λ/2π, so λ ≈ 3947.8 gives 10
            ' Hz. Buckling stores λ itself as the factor.
            For modeNumber = 1 To equations.ActualNumberOfModes
                Select Case model.AnalysisType
                    Case AnalysisTypeType.Modal2D, AnalysisTypeType.Eigen3D
                        model.Modes.NativeFrequency(nodalDiameter * equations.ActualNumberOfModes + modeNumber) = Math.Sqrt(equations.Eigenvalue(modeNumber)) / (2 * Math.PI)
                    Case AnalysisTypeType.Buckling3D
                        model.Modes.BucklingFactor(nodalDiameter * equations.ActualNumberOfModes + modeNumber) = equations.Eigenvalue(modeNumber)
                    Case Else
                        model.Modes.NativeFrequency(nodalDiameter * equations.ActualNumberOfModes + modeNumber) = Math.Sqrt(equations.Eigenvalue(modeNumber)) / (2 * Math.PI)
                End Select
            Next

            ' A fresh vector per nodal diameter. Under cyclic symmetry it is filled node by node
            ' for each segment; otherwise it is replaced by a copy of the eigenvector for each
            ' mode.
            segment1Eigenvector = New GlobalVector(equations)
            If generateDisplacement OrElse generateRotation OrElse generatePressure Then
                For modeNumber = 1 To equations.ActualNumberOfModes
                    Dim modeNu As Integer
                    modeNu = nodalDiameter * equations.ActualNumberOfModes + modeNumber
                    For segment = 1 To numOutputSegments
                        If includeCyclicSym Then
                            For node = 1 To nodesPerSegment
                                ' Only nodes that carry an X displacement in this mode are rotated
                                ' into the segment; the others keep whatever the vector already
                                ' holds.
                                If equations.EigenVectorReal(node, PointLoad.PointLoadType.DisplX, modeNumber) <> NoValue Then
                                    GenerateDisplacementForOtherSegment(model, segment, psi, equations, node, node, modeNumber, segment1Eigenvector, cyclicCoupledDofs)
                                End If
                            Next
                            ' When only part of the ring is output, the slave side of the open
                            ' boundary still needs values. Clockwise slaves get them on the first
                            ' segment pass, using the last cyclic segment's angle. Otherwise they
                            ' get them on the last pass, using the angle of the segment after the
                            ' last output one. Pairs whose master and slave are the same node are
                            ' skipped.
                            If numOutputSegments < model.CyclicSymmetry.NumSegments Then
                                If model.AreCyclicSymmetrySlavesClockwise(cyclicCoupledDofs) Then
                                    If segment = 1 Then
                                        For masterIndex = 1 To model.NumberOfCyclicMasters()
                                            If model.CyclicMasterSlavePair(0, masterIndex) <> model.CyclicMasterSlavePair(1, masterIndex) Then
                                                GenerateDisplacementForOtherSegment(model, model.NumberOfCyclicSegments, psi, equations, model.CyclicMasterSlavePair(0, masterIndex), model.CyclicMasterSlavePair(1, masterIndex), modeNumber, segment1Eigenvector, cyclicCoupledDofs)
                                            End If
                                        Next
                                    End If
                                Else
                                    If segment = numOutputSegments Then
                                        For masterIndex = 1 To model.NumberOfCyclicMasters()
                                            If model.CyclicMasterSlavePair(0, masterIndex) <> model.CyclicMasterSlavePair(1, masterIndex) Then
                                                GenerateDisplacementForOtherSegment(model, numOutputSegments + 1, psi, equations, model.CyclicMasterSlavePair(0, masterIndex), model.CyclicMasterSlavePair(1, masterIndex), modeNumber, segment1Eigenvector, cyclicCoupledDofs)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            segment1Eigenvector = equations.EigenVectorRealCopy(modeNumber) 'assigns a new object two GlobalVector objects share  
                        End If
                        If generateDisplacement Then
                            For Each x In segment1Eigenvector.GetAll()
                                If x.Dof = PointLoad.PointLoadType.DisplX OrElse
                                            x.Dof = PointLoad.PointLoadType.DisplY OrElse
                                            x.Dof = PointLoad.PointLoadType.DisplZ Then
                                    ' Written at the node's number offset by the segment, so each
                                    ' segment fills its own block of nodes in the unconnected
                                    ' structure.
                                    model.Modes(modeNu, FieldVariableFromDof(x.Dof), x.NodeId + (segment - 1) * nodesPerSegment) = x.Value
                                End If
                            Next
                        End If
                        If generateRotation Then
                            For Each x In segment1Eigenvector.GetAll()
                                If x.Dof = PointLoad.PointLoadType.RotX OrElse
                                            x.Dof = PointLoad.PointLoadType.RotY OrElse
                                            x.Dof = PointLoad.PointLoadType.RotZ Then
                                    model.Modes(modeNu, FieldVariableFromDof(x.Dof), x.NodeId + (segment - 1) * nodesPerSegment) = x.Value
                                End If
                            Next
                        End If
                        If generatePressure Then
                            For Each x In segment1Eigenvector.GetAll()
                                If x.Dof = PointLoad.PointLoadType.Pressure Then
                                    ' Pressure is stored at the unshifted node id, so every
                                    ' segment pass writes to the same first-segment nodes.
                                    model.Modes(modeNu, FieldVariableFromDof(x.Dof), x.NodeId) = x.Value
                                End If
                            Next
                        End If

                    Next segment
                    ' After all segments are stored, boundary displacements are copied across
                    ' segment joins. Clockwise slaves take values from the previous segment;
                    ' otherwise they take them from the next one. The wrap-around join is added
                    ' only when the whole ring is output.
                    If includeCyclicSym Then
                        If model.AreCyclicSymmetrySlavesClockwise(cyclicCoupledDofs) Then
                            If numOutputSegments = model.CyclicSymmetry.NumSegments Then
                                ConnectSegments(nodesPerSegment, model, modeNu, model.CyclicSymmetry.NumSegments, 1)
                            End If
                            For segment = 2 To numOutputSegments
                                ConnectSegments(nodesPerSegment, model, modeNu, segment - 1, segment)
                            Next
                        Else
                            For segment = 1 To numOutputSegments - 1
                                ConnectSegments(nodesPerSegment, model, modeNu, segment + 1, segment)
                            Next
                            If numOutputSegments = model.CyclicSymmetry.NumSegments Then
                                ' need to do connect model.numsegments to segment 1 also 
                                ConnectSegments(nodesPerSegment, model, modeNu, 1, model.CyclicSymmetry.NumSegments)
                            End If
                        End If
                    End If
                Next
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Computes modal effective mass and its fraction for six rigid-body motions, only for Eigen3D
    ''' and only without cyclic symmetry or constraint equations. Each rigid-body vector r is built
    ''' from node coordinates, its constrained components are removed, and it is checked against the
    ''' unreduced MPCs; any violation stops the whole computation with a message. The total is rᵀMr,
    ''' each mode's effective mass is (φᵀMr)², and the fraction is their quotient. Mode slots use
    ''' modeNumber directly, which matches the single pass of a non-cyclic solve.
    ''' </summary>
    Private Sub EffectiveMass(model As ModelData, equations As LoadableEigenValue, progress As SolverProgressWindow, useCyclicSym As Boolean, rotatedConstraints As RotatedConstraintCombiner, unreducedMpcs As MpcCombiner, generateModalEffectiveMass As Boolean, generateModalEffectiveMassFraction As Boolean)
        If model.AnalysisType = AnalysisTypeType.Eigen3D Then
            If useCyclicSym Then
                progress.AddMessage("Effective mass not available with cyclic symmetry.")
                Return
            End If
            If model.SelectionProperties.UnsuppressedItems(Of spConstraintEquation)().Count > 0 Then
                progress.AddMessage("Effective mass not available with " & spConstraintEquation.DefaultNameShared & ".")
                Return
            End If
            ' Declared with bounds 0..6; only indexes 1 to 6 are filled, one per rigid-body
            ' direction.
            Dim rigidBodyModes(6) As GlobalVector
            For type = 1 To 6
                Dim rigidBody As New GlobalVector(equations)
                For node = 1 To equations.NumberOfNodes
                    Dim c = model.Mesh.Coordinates(node) 'node global coords
                    Select Case type
                        Case 1
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplX) = 1
                        Case 2
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplY) = 1
                        Case 3
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplZ) = 1
                        ' Rotations use translation = ω × position about the global origin.
                        ' Rotating about X, a node at (0, 2, 3) gets DisplY = −3 and DisplZ = 2.
                        Case 4
                            rigidBody.Value(node, PointLoad.PointLoadType.RotX) = 1
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplY) = -c.Z
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplZ) = c.Y
                        Case 5
                            rigidBody.Value(node, PointLoad.PointLoadType.RotY) = 1
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplZ) = -c.X
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplX) = c.Z
                        Case 6
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplX) = -c.Y
                            rigidBody.Value(node, PointLoad.PointLoadType.DisplY) = c.X
                            rigidBody.Value(node, PointLoad.PointLoadType.RotZ) = 1
                    End Select
                Next
                ' Components at constrained DOFs are removed, so the rigid-body vector matches the
                ' motion the supports allow.
                rotatedConstraints.RemoveConstrainedComponents(rigidBody, PointLoad.VectorDof.Displ, PointLoad.VectorDof.Rot)
                Dim violatedConstrainNode = FindMpcViolatedByVector(unreducedMpcs, rigidBody)
                ' A non-zero result is the node of the first MPC the vector breaks; effective mass
                ' is then skipped for every direction, not only this one.
                If violatedConstrainNode > 0 Then
                    progress.AddMessage("Effective mass not available because a constraint isn't compatible with rigid body motion. Node " & violatedConstrainNode & ".")
                    Return
                End If
                rigidBodyModes(type) = rigidBody
            Next
            For rigidBodyCount = 1 To 6
                Dim rigidBodyModeShape As GlobalVector
                rigidBodyModeShape = rigidBodyModes(rigidBodyCount)
                Dim eigenVectorTimesMass As GlobalVector
                eigenVectorTimesMass = equations.MultiplyMassMatrixByVector(rigidBodyModeShape)
                Dim rigidBodyMass As Double
                ' Total rigid-body mass: for a translation this is the model's total mass in that
                ' direction, and for a rotation its moment of inertia about the global axis
                ' through the origin.
                rigidBodyMass = rigidBodyModeShape.TransposeTimes(eigenVectorTimesMass)
                DebugLog.GetInstance.AppendLine("Total effective mass for rigid body DOF " + CStr(rigidBodyCount) + " = " + CStr(rigidBodyMass) + " kg", DebugLog.LogLevel.Info)
                Dim fv = FieldVariableType.ModalEffectiveMassTx
                Dim fvFrac = FieldVariableType.ModalEffectiveMassFractionTx
                Select Case rigidBodyCount
                    Case 1
                        fv = FieldVariableType.ModalEffectiveMassTx
                        fvFrac = FieldVariableType.ModalEffectiveMassFractionTx
                    Case 2
                        fv = FieldVariableType.ModalEffectiveMassTy
                        fvFrac = FieldVariableType.ModalEffectiveMassFractionTy
                    Case 3
                        fv = FieldVariableType.ModalEffectiveMassTz
                        fvFrac = FieldVariableType.ModalEffectiveMassFractionTz
                    Case 4
                        fv = FieldVariableType.ModalEffectiveMassRx
                        fvFrac = FieldVariableType.ModalEffectiveMassFractionRx
                    Case 5
                        fv = FieldVariableType.ModalEffectiveMassRy
                        fvFrac = FieldVariableType.ModalEffectiveMassFractionRy
                    Case 6
                        fv = FieldVariableType.ModalEffectiveMassRz
                        fvFrac = FieldVariableType.ModalEffectiveMassFractionRz
                End Select
                For modeNumber = 1 To equations.ActualNumberOfModes
                    ' Reuses M·r from above, so each mode costs one eigenvector copy and one dot
                    ' product.
                    Dim effectiveMass = Math.Pow(equations.EigenVectorRealCopy(modeNumber).TransposeTimes(eigenVectorTimesMass), 2)
                    If generateModalEffectiveMass Then
                        model.Modes.GlobalValue(modeNumber, fv) = effectiveMass
                    End If
                    If generateModalEffectiveMassFraction Then
                        Dim effectiveMassFraction As Double? = effectiveMass / rigidBodyMass
                        ' A zero total mass (for example 0/0) gives NaN or infinity, which is
                        ' stored as Nothing instead of a number.
                        If IsNaNOrInfinity(effectiveMassFraction.Value) Then effectiveMassFraction = Nothing
                        model.Modes.GlobalValue(modeNumber, fvFrac) = effectiveMassFraction
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the condensed-term node of the first unreduced MPC that the vector fails to satisfy,
    ''' or 0 when all hold. MPCs without retained terms, or whose condensed DOF is absent from the
    ''' vector, are skipped. The residual Σcoef·value is compared with 1e-8 × (Σ|coef|)·max|value|.
    ''' For example, uX1 − uX2 = 0 with values −3 and −2 gives residual −1 against scale 2·3 = 6, so
    ''' it is reported. Each failure is logged with every term's value.
    ''' </summary>
    Private Function FindMpcViolatedByVector(mpcs As MpcCombiner, vector As GlobalVector) As Integer
        For Each mpc In mpcs.UnreducedMpcs
            If mpc.NumberOfRetainedTerms > 0 AndAlso vector.HasValue(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof) Then
                Dim condensedVal = vector.Value(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
                Dim sum = mpc.CondensedTerm.Value * condensedVal
                Dim sumAbsVals = Math.Abs(mpc.CondensedTerm.Value)
                Dim maxVectorVal = Math.Abs(condensedVal)
                For Each retTerm In mpc.RetainedTerms
                    Dim retVal = vector.Value(retTerm.NodeId, retTerm.Dof)
                    sum += retTerm.Value * retVal
                    sumAbsVals += Math.Abs(retTerm.Value)
                    maxVectorVal = Math.Max(maxVectorVal, Math.Abs(retVal))
                Next
                Dim maxSum = sumAbsVals * maxVectorVal
                If Math.Abs(sum) > 0.00000001 * maxSum Then
                    Dim logLine = "MPC not satisfied by rigid body mode: " + mpc.ToString + ". Residual " + CStr(sum) + ", scale " + CStr(maxSum) + ". Values:"
                    logLine = logLine + " " + PointLoad.TypeToShortTypeName(mpc.CondensedTerm.Dof) + "_" + CStr(mpc.CondensedTerm.NodeId) + "=" + CStr(vector.Value(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof))
                    For Each retTerm In mpc.RetainedTerms
                        logLine = logLine + " " + PointLoad.TypeToShortTypeName(retTerm.Dof) + "_" + CStr(retTerm.NodeId) + "=" + CStr(vector.Value(retTerm.NodeId, retTerm.Dof)) + If(vector.HasValue(retTerm.NodeId, retTerm.Dof), "", "(no DOF)")
                    Next
                    DebugLog.GetInstance.AppendLine(logLine, DebugLog.LogLevel.Info)
                    Return mpc.CondensedTerm.NodeId
                End If
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Adds stress-stiffness matrices for the first elementsPerSegment elements when
    ''' model.StressStiffnessApply is set. At most one unsuppressed centrifugal item is allowed, and
    ''' when present its spin softening is folded into each element matrix, with point masses added
    ''' afterwards. Eigen3D adds the result to stiffness. Buckling3D negates it and adds it to the
    ''' mass side, so that λ multiplies the stress stiffness. Other types compute the matrices but
    ''' apply none. For buckling, beams with unsupported end releases throw.
    ''' </summary>
    Private Sub ApplyStressStiffness(model As ModelData, elementsPerSegment As Integer, nodesPerSegment As Integer, equations As ILoadable, stressStiffnessData As StressStiffness, poses As List(Of ElementPose))

        If model.StressStiffnessApply Then
            Dim matrix As ElementMatrix
            Dim cent = GetFirst(Of spCentrifugal)(model.SelectionProperties.UnsuppressedItems(Of spCentrifugal)())
            If cent IsNot Nothing AndAlso cent.OtherCentrifugal(model.SelectionProperties) IsNot Nothing Then
                Throw New SolverException("More than one " & spCentrifugal.DefaultNameShared & ".")
            End If
            For i = 1 To elementsPerSegment
                Dim elemen As ElementWrapper
                elemen = model.Element(i)
                If model.AnalysisType = AnalysisTypeType.Buckling3D AndAlso elemen.IsBeam Then
                    Dim releaseError = spFlexibleJoint.BucklingUnsupportedReleases(poses(i).ReleasedDofs)
                    If releaseError IsNot Nothing Then Throw New SolverException("Element " & i & " has " & releaseError & ", which buckling can't model.")
                End If
                ' Elements for which no stress-stiffness matrix exists return Nothing and are
                ' skipped entirely, including spin softening.
                matrix = stressStiffnessData.StressStiffnessMatrix(model.Element(i), model.IncompatibleModeHex8)
                If matrix IsNot Nothing Then
                    If cent IsNot Nothing Then
                        cent.AddSpinSofteningElement(model, elemen, matrix, poses(i))
                    End If
                    If model.AnalysisType = AnalysisTypeType.Eigen3D Then
                        equations.ApplyStiffnessMatrix(matrix)
                    ElseIf model.AnalysisType = AnalysisTypeType.Buckling3D Then
                        matrix.InternalMatrix.MultiplyByScalar(-1.0)
                        equations.ApplyMassMatrix(matrix)
                    End If
                End If
            Next
            If cent IsNot Nothing Then
                cent.AddSpinSofteningMatrixPointMass(model, equations, nodesPerSegment, poses)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies X, Y and Z displacement of each distinct master/slave pair from the master node in
    ''' masterSegment to the slave node in slaveSegment. Missing (NoValue) masters leave the slave
    ''' untouched. With 100 nodes per segment and pair (5, 40), masterSegment 2 and slaveSegment 3
    ''' copy node 105 into node 240.
    ''' </summary>
    Private Sub ConnectSegments(nodesPerSegment As Integer, model As ModelData, modeNo As Integer, masterSegment As Integer, slaveSegment As Integer)
        Dim vec = {FieldVariableType.DisplacementX, FieldVariableType.DisplacementY, FieldVariableType.DisplacementZ}
        Dim masterNode As Integer
        Dim slaveNode As Integer
        For masterIndex = 1 To model.NumberOfCyclicMasters()
            If model.CyclicMasterSlavePair(0, masterIndex) <> model.CyclicMasterSlavePair(1, masterIndex) Then
                masterNode = nodesPerSegment * (masterSegment - 1) + model.CyclicMasterSlavePair(0, masterIndex)
                slaveNode = nodesPerSegment * (slaveSegment - 1) + model.CyclicMasterSlavePair(1, masterIndex)
                For Each fv As FieldVariableType In vec
                    If model.Modes(modeNo, fv, masterNode) <> NoValue Then
                        model.Modes(modeNo, fv, slaveNode) = model.Modes(modeNo, fv, masterNode)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one segment's real displacement at nodeTo from the complex eigenvector at nodeFrom.
    ''' Real and imaginary parts are mixed with cos and sin of (Segment−1)·Psi, with the sign set by
    ''' slave direction, and the result is turned by the geometric angle (Segment−1)/N·2π about the
    ''' cyclic axis. With 12 segments and Psi = π/2, segment 2 takes the phase π/2, so the result is
    ''' ± the imaginary part, turned by π/6. Only translations are written.
    ''' </summary>
    Private Sub GenerateDisplacementForOtherSegment(model As ModelData, Segment As Integer, Psi As Double, equations As LoadableEigenValue, nodeFrom As Integer, nodeTo As Integer, modeNo As Integer, segmentEigenVector As GlobalVector, cyclicCoupledDofs As CoupledDofCollection)
        Dim Ux_cos_psi As Double
        Dim Uz_cos_psi As Double
        Dim Uy_cos_psi As Double

        Dim Ux_sin As Double
        Dim Uy_sin As Double
        Dim Uz_sin As Double
        Dim Ux_cos As Double
        Dim Uy_cos As Double
        Dim Uz_cos As Double

        'Converts into cylindrical coordinates and rotates for a given circumferential angle (Segment). The angle is assume Psi = 2 PI * integer/ NUMSEG, where integer is Segment -1 
        'NB: sin(segment*segment) if you use this you will end up with sin(0) = 0 cos(0) = 1 for every segment
        Ux_cos = equations.EigenVectorReal(nodeFrom, PointLoad.PointLoadType.DisplX, modeNo)
        Uy_cos = equations.EigenVectorReal(nodeFrom, PointLoad.PointLoadType.DisplY, modeNo)
        Uz_cos = equations.EigenVectorReal(nodeFrom, PointLoad.PointLoadType.DisplZ, modeNo)

        Ux_sin = equations.EigenVectorImag(nodeFrom, PointLoad.PointLoadType.DisplX, modeNo)
        Uy_sin = equations.EigenVectorImag(nodeFrom, PointLoad.PointLoadType.DisplY, modeNo)
        Uz_sin = equations.EigenVectorImag(nodeFrom, PointLoad.PointLoadType.DisplZ, modeNo)

        If model.AreCyclicSymmetrySlavesClockwise(cyclicCoupledDofs) Then
            'Treat + imageinary part of displacement as -i and rotates accordingly
            Ux_cos_psi = Math.Cos((Segment - 1) * Psi) * Ux_cos + Math.Sin((Segment - 1) * Psi) * Ux_sin
            Uy_cos_psi = Math.Cos((Segment - 1) * Psi) * Uy_cos + Math.Sin((Segment - 1) * Psi) * Uy_sin
            Uz_cos_psi = Math.Cos((Segment - 1) * Psi) * Uz_cos + Math.Sin((Segment - 1) * Psi) * Uz_sin
        Else
            'Treat + image real part of displacement as +i and rotates accordingly
            Ux_cos_psi = Math.Cos((Segment - 1) * Psi) * Ux_cos - Math.Sin((Segment - 1) * Psi) * Ux_sin
            Uy_cos_psi = Math.Cos((Segment - 1) * Psi) * Uy_cos - Math.Sin((Segment - 1) * Psi) * Uy_sin
            Uz_cos_psi = Math.Cos((Segment - 1) * Psi) * Uz_cos - Math.Sin((Segment - 1) * Psi) * Uz_sin
        End If

        'Convert back to Cartesians.  Treat cylindrical coordinates as point rather than vectors, so we may need to deal with a issue here is the when radial = 0
        '  & would result in sqrt(0/0)
        Dim theta_last As Double
        Dim Ux_New As Double
        Dim Uy_New As Double
        Dim Uz_New As Double
        ' Geometric angle of this segment around the axis, independent of the nodal diameter;
        ' segment 1 gets 0 and is left unrotated.
        theta_last = (Segment - 1) / CDbl((model.NumberOfCyclicSegments)) * 2 * Math.PI

        ' Only the two components perpendicular to the axis are rotated; the axial component
        ' passes through. If the axis is none of X, Y or Z, all three results stay 0.
        If model.CyclicSymmetry.Axis = AxisType.X Then
            Uy_New = Uy_cos_psi * Math.Cos(theta_last) - Uz_cos_psi * Math.Sin(theta_last)
            Uz_New = Uy_cos_psi * Math.Sin(theta_last) + Uz_cos_psi * Math.Cos(theta_last)
            Ux_New = Ux_cos_psi
        End If

        If model.CyclicSymmetry.Axis = AxisType.Y Then
            Uz_New = Uz_cos_psi * Math.Cos(theta_last) - Ux_cos_psi * Math.Sin(theta_last)
            Ux_New = Uz_cos_psi * Math.Sin(theta_last) + Ux_cos_psi * Math.Cos(theta_last)
            Uy_New = Uy_cos_psi
        End If
        If model.CyclicSymmetry.Axis = AxisType.Z Then
            Ux_New = Ux_cos_psi * Math.Cos(theta_last) - Uy_cos_psi * Math.Sin(theta_last)
            Uy_New = Ux_cos_psi * Math.Sin(theta_last) + Uy_cos_psi * Math.Cos(theta_last)
            Uz_New = Uz_cos_psi
        End If

        segmentEigenVector.Value(nodeTo, PointLoad.PointLoadType.DisplX) = Ux_New
        segmentEigenVector.Value(nodeTo, PointLoad.PointLoadType.DisplY) = Uy_New
        segmentEigenVector.Value(nodeTo, PointLoad.PointLoadType.DisplZ) = Uz_New

    End Sub

End Module
