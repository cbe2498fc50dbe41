''' <summary>
''' Computes the time-history response of a finite-element model in two ways: direct Newmark
''' integration of assembled stiffness, mass and damping matrices, and mode superposition from an
''' eigen solution. Both paths set up in the same order: register DOFs from DofsForSolver, gather
''' multi-point constraints in an MpcCombiner (rotated constraints included), allocate, then
''' assemble element matrices and selection-property contributions. The direct path solves one
''' constrained system per step and carries displacement, velocity and acceleration forward. The
''' modal path integrates each mode exactly for loads that vary linearly within a step, then sums
''' the modes back onto DOFs. Both store only the steps a Decimator accepts, through StoreResults,
''' and return False as soon as a progress call signals stop.
''' </summary>
Module SolverDynamicResponse

    ''' <summary>
    ''' Newmark direct integration. Returns False on cancellation and True after all requested
    ''' steps, with the decimated results written into Model.TimeSteps.
    ''' </summary>
    Public Function SolveDynamicResponse(Model As ModelData, progress As SolverProgressWindow, generateDisplacement As Boolean, generateRotation As Boolean, generateVelocity As Boolean, generateAngularVelocity As Boolean, generateAcceleration As Boolean, poses As List(Of ElementPose), userPathify As DelegateStringToString) As Boolean

        ' Four systems are built over the same nodes and elements. Going by what is assembled into
        ' them, equationsM receives element stiffness, equationsK element mass, equationsC
        ' damping, and equations is the working system rebuilt every time step.
        Dim equationsM As New LoadableKuEqualsF(Model.NumNodes, Model.IsAxisymmetric)
        Dim equationsK As New LoadableKuEqualsF(Model.NumNodes, Model.IsAxisymmetric)
        Dim equationsC As New LoadableKuEqualsF(Model.NumNodes, Model.IsAxisymmetric)
        Dim equations As New LoadableKuEqualsF(Model.NumNodes, Model.IsAxisymmetric)
        equationsM.AddElements(Model.ElementListForSolver(0))
        equationsK.AddElements(Model.ElementListForSolver(0))
        equationsC.AddElements(Model.ElementListForSolver(0))
        equations.AddElements(Model.ElementListForSolver(0))

        ' The identical DOF set is registered on all four systems so their vectors and matrices
        ' line up when they are added together or multiplied across.
        For Each nd As NodeAndDof In Model.DofsForSolver(poses)
            equationsM.DofKnower.AddDof(nd.NodeId, nd.Dof)
            equationsK.DofKnower.AddDof(nd.NodeId, nd.Dof)
            equationsC.DofKnower.AddDof(nd.NodeId, nd.Dof)
            equations.DofKnower.AddDof(nd.NodeId, nd.Dof)
        Next

        Dim combiner As MpcCombiner = Model.ApplyMpcs()

        ' Rotated constraints are merged into the same combiner before MpcsForSolver is read, so
        ' one constraint list serves every system.
        Model.SelectionProperties.RotatedConstraints(Model, Nothing, Nothing, poses).ApplyMpcs(combiner)

        Dim mpcsLowLevel As IEnumerable(Of MpcLowLevel) = combiner.MpcsForSolver()

        ' AddMessage returning True is treated as a stop request, and every such check exits with
        ' False.
        If progress.AddMessage("+") Then Return False
        If progress.AddMessage("Allocating matrices") Then Return False
        ' All four systems are allocated from the same mpcsLowLevel, which gives them one shared
        ' layout before AddMatrix combines them.
        equationsM.AllocateMatrix(mpcsLowLevel, progress)
        If progress.AddMessage("+") Then Return False
        equationsK.AllocateMatrix(mpcsLowLevel, progress)
        If progress.AddMessage("+") Then Return False
        equationsC.AllocateMatrix(mpcsLowLevel, progress)
        If progress.AddMessage("+") Then Return False
        equations.AllocateMatrix(mpcsLowLevel, progress)
        If progress.Cancelled Then Return False

        If progress.AddMessage("Assembling matrices") Then Return False
        For i = 1 To Model.NumElements
            ' Stiffness goes into equationsM and mass into equationsK. Export calls and the
            ' effective-matrix build below follow this same placement.
            equationsM.ApplyStiffnessMatrix(ElementMatrices.ElementStiffness(Model.Element(i), Model.AnalysisType, Nothing, poses(i), Model.IncompatibleModeHex8))
            equationsK.ApplyMassMatrix(ElementMatrices.ElementMass(Model.AnalysisType, Model.Element(i), i, poses(i)))
            ElementMatrices.ApplyElementDamping(Model.AnalysisType, Model.Element(i), Model.Element(i).MaterialNeverNone(), equationsC)
        Next

        If progress.AddMessage("+") Then Return False

        ' Selection properties get the stiffness holder, the mass holder and the damping holder,
        ' in that order.
        Model.SelectionProperties.ApplyMatrices(Model, equationsM, equationsK, equationsC, poses)

        ' Rayleigh damping is applied only after all element and property stiffness and mass have
        ' been assembled.
        For Each prop In Model.SelectionProperties.UnsuppressedItems()
            Dim damping As spRayleighDamping = TryCast(prop, spRayleighDamping)
            If damping IsNot Nothing Then
                damping.ApplyMatrixWholeModel(equationsM, equationsK, equationsC)
            End If
        Next

        ' The exports run before mass and damping are folded into equationsM, so the stiffness
        ' written to file is the assembled matrix alone.
        For Each prop As spExportStiffnessMatrix In Model.SelectionProperties.UnsuppressedItems(Of spExportStiffnessMatrix)()
            equationsM.WriteMatrixToFile(userPathify(prop.Path), prop.Dense, progress, prop)
        Next

        For Each prop As spExportMassMatrix In Model.SelectionProperties.UnsuppressedItems(Of spExportMassMatrix)()
            equationsK.WriteMatrixToFile(userPathify(prop.Path), prop.Dense, progress, prop)
        Next

        For Each prop As spExportDofOrdering In Model.SelectionProperties.UnsuppressedItems(Of spExportDofOrdering)()
            ' DOF ordering is taken from equationsM. It is the same for all four systems because
            ' they share DOF registration and allocation.
            equationsM.DofKnower.WriteDofRenumberingToFile(userPathify(prop.Path), progress, prop.Culture, False)
        Next

        Dim pDisplacementOld As GlobalVector ' displacement at a point in time
        Dim pVelocity As GlobalVector
        Dim pAcceleration As GlobalVector

        pDisplacementOld = New GlobalVector(equations)
        pVelocity = New GlobalVector(equations)

        ' Initial acceleration is solved from the mass system loaded at time zero only. Stiffness
        ' and damping terms play no part here, so this uses only the starting displacement and
        ' velocity vectors created just above.
        Model.SelectionProperties.ApplyLoadsAtTime(Model, equationsK, 0.0R, Nothing, Nothing, poses)
        equationsK.Solve(CommonCode.TempFolder)
        pAcceleration = New GlobalVector(equations)
        pAcceleration = pAcceleration.Plus(equationsK.SolutionCopy())

        ' Step 0 is stored unconditionally, before the decimator exists.
        Model.TimeSteps.NativeTimeValue(0) = 0
        StoreResults(Model, pDisplacementOld, pVelocity, pAcceleration, 0, generateDisplacement, generateRotation, generateVelocity, generateAngularVelocity, generateAcceleration)

        'numerical damping factor by which gamma is above the minimum (1/2).
        'ALPHA_DAMP = 0.5 .. no damping
        'ALPHA_DAMP = 0.9 .. enough dmaping to be stable for dt = 10*DT
        Dim numericalDampingFactor As Double = 0.5#
        ' The factor plays the role of Newmark gamma, and beta is derived from it. With gamma =
        ' 0.5, beta = 0.25. For dt = 0.01 this gives c0 = 40000, c1 = 200, c2 = 400, c3 = 1, c4 =
        ' 1, c5 = 0 and c6 = c7 = 0.005.
        Dim parameterBeta As Double = 1 / 4 * (1 / 2 + numericalDampingFactor) ^ 2
        Dim constantC0 As Double = 1 / (parameterBeta * Model.TimeStepSize ^ 2)
        Dim constantC1 As Double = numericalDampingFactor / (parameterBeta * Model.TimeStepSize)
        Dim constantC2 As Double = 1 / (parameterBeta * Model.TimeStepSize)
        Dim constantC3 As Double = 1 / (2 * parameterBeta) - 1
        Dim constantC4 As Double = numericalDampingFactor / parameterBeta - 1
        Dim constantC5 As Double = Model.TimeStepSize / 2 * (numericalDampingFactor / parameterBeta - 2)
        Dim constantC6 As Double = Model.TimeStepSize * (1 - numericalDampingFactor)
        Dim constantC7 As Double = numericalDampingFactor * Model.TimeStepSize


        ' Step 0 is registered with the decimator so that its every-Nth counting starts from the
        ' already-stored initial state.
        Dim timeDecimator As New Decimator(Model.TimeStepSettings.TimePeriod, Model.TimeStepSettings.KeepEveryNthTimeStep)
        timeDecimator.UseIt(0, 0.0R)

        ' Done once, before the loop: equationsM becomes stiffness + c0·mass + c1·damping. From
        ' here on it no longer holds pure stiffness.
        equationsM.AddMatrix(equationsK, constantC0)
        equationsM.AddMatrix(equationsC, constantC1)

        For [step] = 1 To Model.NumberOfTimeStepsRequested
            progress.ClearMessages()
            If progress.AddMessage("Time step " & [step]) Then Return False
            ' The working system is cleared and refilled from equationsM on every step. equationsM
            ' itself never goes through ApplyMpcs or Solve, so it stays the unconstrained
            ' effective matrix.
            equations.ClearMatrix()
            equations.AddMatrix(equationsM, 1)
            If progress.AddMessage("+") Then Return False
            equations.ClearLoads()
            ' External loads are evaluated at the end of the step, time = step·dt. With dt = 0.01,
            ' step 3 uses t = 0.03.
            Model.SelectionProperties.ApplyLoadsAtTime(Model, equations, [step] * Model.TimeStepSize, Nothing, Nothing, poses)
            If progress.AddMessage("+") Then Return False
            Dim forcef As GlobalVector
            Dim forceg As GlobalVector
            ' Mass contribution to the effective load: mass·(c0·u + c2·v + c3·a), using the
            ' previous step's state.
            Dim effectiveVector As GlobalVector = pDisplacementOld.Times(constantC0).Plus(pVelocity.Times(constantC2)).Plus(pAcceleration.Times(constantC3))
            effectiveVector.SetDofMeaningProvider(Nothing)
            forcef = equationsK.MultiplyByVector(effectiveVector)
            effectiveVector.SetDofMeaningProvider(Nothing)
            ' Damping contribution: damping·(c1·u + c4·v + c5·a). With gamma = 0.5, c5 is 0, so
            ' the acceleration term drops out.
            effectiveVector = pDisplacementOld.Times(constantC1).Plus(pVelocity.Times(constantC4)).Plus(pAcceleration.Times(constantC5))
            forceg = equationsC.MultiplyByVector(effectiveVector)

            ' Right-hand side = external loads at the new time + mass history term + damping
            ' history term.
            equations.AddLoadVector(forcef.Plus(forceg))
            If progress.AddMessage("+") Then Return False
            equations.SaveLoadVectors()
            equations.SaveMatrix()

            If progress.AddMessage("Applying constraints") Then Return False
            ' Constraints are applied to the working system just before solving and removed just
            ' after, so SolutionCopy returns values in the full DOF space.
            equations.ApplyMpcs(mpcsLowLevel)

            If progress.AddMessage("Solving matrix") Then Return False
            equations.Solve(CommonCode.TempFolder)

            If progress.AddMessage("+") Then Return False
            equations.UnApplyMpcs(mpcsLowLevel)
            If progress.AddMessage("+") Then Return False
            Dim pDisplacement As GlobalVector
            pDisplacement = equations.SolutionCopy()
            Dim pAcceleration_T0 As GlobalVector
            ' New acceleration a1 = c0·(u1 − u0) − c2·v0 − c3·a0. The Newmark relation is solved
            ' for the end-of-step acceleration.
            pAcceleration_T0 = pDisplacement.Times(constantC0).Minus(pDisplacementOld.Times(constantC0)).Minus(pVelocity.Times(constantC2)).Minus(pAcceleration.Times(constantC3))
            ' New velocity v1 = v0 + c6·a0 + c7·a1. This is the trapezoidal blend of the old and
            ' new accelerations, weighted by (1 − gamma) and gamma.
            Dim pVelocity_T0 = pVelocity.Plus(pAcceleration.Times(constantC6)).Plus(pAcceleration_T0.Times(constantC7))


            pDisplacementOld = pDisplacement
            pVelocity = pVelocity_T0
            pAcceleration = pAcceleration_T0

            ' The state is still advanced on every step; only storage is decimated.
            If timeDecimator.UseIt([step], [step] * Model.TimeStepSize) Then
                progress.AddMessage("+Storing results")
                Model.TimeSteps.NativeTimeValue([step]) = [step] * Model.TimeStepSize
                StoreResults(Model, pDisplacementOld, pVelocity, pAcceleration, [step], generateDisplacement, generateRotation, generateVelocity, generateAngularVelocity, generateAcceleration)
            End If
        Next


        Return True
    End Function

    ''' <summary>
    ''' Displacement and rotation pass Invalid as the second type. Velocity and acceleration read
    ''' the displacement-type and rotation-type DOFs of their own vectors and file them under their
    ''' own result types. acceleration may be Nothing when generateAcceleration is False.
    ''' </summary>
    Private Sub StoreResults(model As ModelData, displacement As GlobalVector, velocity As GlobalVector, acceleration As GlobalVector, timeStep As Integer, generateDisplacement As Boolean, generateRotation As Boolean, generateVelocity As Boolean, generateAngularVelocity As Boolean, generateAcceleration As Boolean)

        If generateDisplacement Then
            model.TimeSteps.CopyFromBulk(timeStep, displacement, PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.Invalid)
            model.TimeSteps.CopyFromBulk(timeStep, displacement, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.Invalid)
            model.TimeSteps.CopyFromBulk(timeStep, displacement, PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.Invalid)
        End If

        If generateRotation Then
            model.TimeSteps.CopyFromBulk(timeStep, displacement, PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.Invalid)
            model.TimeSteps.CopyFromBulk(timeStep, displacement, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.Invalid)
            model.TimeSteps.CopyFromBulk(timeStep, displacement, PointLoad.PointLoadType.RotZ, PointLoad.PointLoadType.Invalid)
        End If

        If generateVelocity Then
            model.TimeSteps.CopyFromBulk(timeStep, velocity, PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.VelX)
            model.TimeSteps.CopyFromBulk(timeStep, velocity, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.VelY)
            model.TimeSteps.CopyFromBulk(timeStep, velocity, PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.VelZ)
        End If

        If generateAngularVelocity Then
            model.TimeSteps.CopyFromBulk(timeStep, velocity, PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.AngularVelX)
            model.TimeSteps.CopyFromBulk(timeStep, velocity, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.AngularVelY)
            model.TimeSteps.CopyFromBulk(timeStep, velocity, PointLoad.PointLoadType.RotZ, PointLoad.PointLoadType.AngularVelZ)
        End If

        If generateAcceleration Then
            model.TimeSteps.CopyFromBulk(timeStep, acceleration, PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.AccX)
            model.TimeSteps.CopyFromBulk(timeStep, acceleration, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.AccY)
            model.TimeSteps.CopyFromBulk(timeStep, acceleration, PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.AccZ)
        End If
    End Sub

    ''' <summary>
    ''' Mode-superposition response. It builds one eigenvalue system holding both stiffness and
    ''' mass, solves for the modes, and hands them to ModeSuperposition.
    ''' </summary>
    Public Function SolveModalResponse(Model As ModelData, progress As SolverProgressWindow, generateDisplacement As Boolean, generateRotation As Boolean, generateVelocity As Boolean, generateAngularVelocity As Boolean, poses As List(Of ElementPose), userPathify As DelegateStringToString) As Boolean

        Dim equations As New LoadableEigenValue(Model.NumNodes, Model.NumberOfModes, False)

        For Each nd As NodeAndDof In Model.DofsForSolver(poses)
            equations.AddDof(nd.NodeId, nd.Dof)
        Next

        Dim combiner As MpcCombiner = Model.ApplyMpcs()

        Model.SelectionProperties.RotatedConstraints(Model, Nothing, Nothing, poses).ApplyMpcs(combiner)

        ' The MPCs must be added to the DOF ordering before the non-zero structure is defined.
        ' That structure must be complete, elements plus each MPC, before AllocateMatrix.
        equations.AddMpcsToDofOrdering(combiner.MpcsForSolver())

        equations.StartDefiningNonZeros()
        equations.AddElementsToStructure(Model.ElementListForSolver(0))
        For Each mpcX In combiner.MpcsForSolver()
            equations.AddMpcToNonZeroStructure(mpcX)
        Next

        equations.AllocateMatrix()

        If progress.AddMessage("Assembling matrices") Then Return False
        For i = 1 To Model.NumElements()
            equations.ApplyStiffnessMatrix(ElementMatrices.ElementStiffness(Model.Element(i), Model.AnalysisType, Nothing, poses(i), Model.IncompatibleModeHex8))
            equations.ApplyMassMatrix(ElementMatrices.ElementMass(Model.AnalysisType, Model.Element(i), i, poses(i)))
        Next

        If progress.AddMessage("+") Then Return False

        ' The same system is passed as both stiffness and mass holder, with Nothing for damping.
        ' In this path damping enters only as modal ratios.
        Model.SelectionProperties.ApplyMatrices(Model, equations, equations, Nothing, poses)

        equations.ApplyMpcs(combiner.MpcsForSolver())

        If progress.AddMessage("Solving matrices") Then Return False
        equations.Solve(0.0, progress, False, CommonCode.TempFolder, Model.SelectionProperties, userPathify)
        If progress.AddMessage(".") Then Return False

        ' Constraints are removed after the eigen solve, so the eigenvectors are read over the
        ' full DOF set.
        equations.UnApplyMpcs(combiner.MpcsForSolver())

        Return ModeSuperposition(Model, equations, progress, generateDisplacement, generateRotation, generateVelocity, generateAngularVelocity, poses)

    End Function

    ''' <summary>
    ''' Result displacements are u(i,t) = Σ over modes of φ(i,mode)·q(mode,t). q is found per mode
    ''' by exact piecewise-linear-load integration. Returns False on a zero frequency or a total
    ''' damping ratio of 1 or more.
    ''' </summary>
    Private Function ModeSuperposition(Model As ModelData, equations As LoadableEigenValue, progress As SolverProgressWindow, generateDisplacement As Boolean, generateRotation As Boolean, generateVelocity As Boolean, generateAngularVelocity As Boolean, poses As List(Of ElementPose)) As Boolean
        ' [u] = [x]*[y]  u(i,t) = x(i,j) * y(j,t)

        Dim numberOfModes As Integer = equations.ActualNumberOfModes()


        Dim modalY(numberOfModes, Model.NumberOfTimeStepsRequested) As Double  ' y,  size numberOfModes+1 x maxStep+1
        Dim modalDt(Model.NumberOfTimeStepsRequested) As Double
        Dim eigenVectors(numberOfModes) As GlobalVector  ' x,  size nEquations x (numberOfModes+1)

        ' Mode and time indices start at 1 and 0 respectively. Index 0 of eigenVectors and of
        ' modalY's mode dimension is left unused.
        For i = 1 To numberOfModes
            eigenVectors(i) = equations.EigenVectorRealCopy(i)
        Next

        ' LoadableModalResponse writes each step's modal loads into modalY(mode, step) as
        ' ApplyLoadsAtTime is called with that step selected.
        Dim modes As New LoadableModalResponse(equations, modalY, eigenVectors, numberOfModes)
        ' Loads are collected for steps 0 to N, because integrating step t uses the loads at both
        ' t − 1 and t.
        For [step] = 0 To Model.NumberOfTimeStepsRequested
            modes.SetTimeStep([step])
            Model.SelectionProperties.ApplyLoadsAtTime(Model, modes, [step] * Model.TimeStepSize, Nothing, Nothing, poses)
        Next

        Dim constU0(numberOfModes, Model.NumberOfTimeStepsRequested) As Double

        ' Fills constU0(mode, 0) from the initial displacements. Initial modal velocities
        ' constU0dot(mode, 0) keep the language default of 0.
        ModalInitialDisplacements(Model, equations, eigenVectors, numberOfModes, constU0, poses)

        For [step] = 1 To Model.NumberOfTimeStepsRequested
            modalDt([step]) = Model.TimeStepSize
        Next

        Dim constU0dot(numberOfModes, Model.NumberOfTimeStepsRequested) As Double
        For j = 1 To numberOfModes
            ' The eigenvalue is omega squared. A zero omega (rigid body mode) is rejected because
            ' the formulas below divide by omega² and omega⁴.
            Dim omega As Double = Math.Sqrt(equations(j))
            If Not CommonUtilities.NonZero(omega) Then
                progress.AddMessage("Error: Rigid body mode found. Model may be underconstrained.")
                Return False
            End If

            ' Damping ratios from every unsuppressed Rayleigh damping property are summed for this
            ' mode's frequency.
            Dim zeta As Double = 0.0
            For Each prop In Model.SelectionProperties.UnsuppressedItems()
                Dim damping As spRayleighDamping = TryCast(prop, spRayleighDamping)
                If damping IsNot Nothing Then
                    zeta += damping.ModalDampingRatio(omega)
                End If
            Next
            If zeta >= 1.0R Then
                progress.AddMessage("Error: Rayleigh damping coefficients are too large. Damping ratio for mode " & j & " = " & CSng(zeta))
                Return False
            End If

            For t = 1 To Model.NumberOfTimeStepsRequested

                Dim tempT0 As Double = constU0(j, t - 1)
                Dim tempT0Dot As Double = constU0dot(j, t - 1)

                ' The modal load is taken as linear within the step: value y0 at the start and
                ' slope (y1 − y0)/dt.
                Dim tempY_T0Dot = (modalY(j, t) - modalY(j, t - 1)) / modalDt(t)
                Dim tempY_T0 = modalY(j, t - 1)

                ' zetaOmega is −omega·zeta, the exponential decay rate. omegaD simplifies to the
                ' damped frequency omega·√(1 − zeta²).
                Dim zetaOmega As Double = -2 * omega * zeta / 2
                Dim omegaD As Double = Math.Sqrt(4 * omega ^ 2 - (2 * omega * zeta) ^ 2) / 2

                ' Homogeneous cosine coefficient: start displacement minus the particular solution
                ' at the step start, which is y0/omega² − 2·zeta·omega·slope/omega⁴.
                Dim tempStatic As Double = tempT0 - tempY_T0 / omega ^ 2 + 2 * (omega * zeta) * tempY_T0Dot / omega ^ 4

                ' Homogeneous sine coefficient, chosen so the total velocity at the step start
                ' equals the previous modal velocity.
                Dim tempStaticDot As Double = (tempT0Dot - tempStatic * zetaOmega - tempY_T0Dot / omega ^ 2) / omegaD
                Dim c1 As Double
                Dim c2 As Double

                Dim csub = Math.Exp(zetaOmega * modalDt(t)) * Math.Cos(omegaD * modalDt(t))
                Dim ssub = Math.Exp(zetaOmega * modalDt(t)) * Math.Sin(omegaD * modalDt(t))
                ' Particular solution for the linear load, evaluated at the step end.
                Dim temp1 = tempY_T0Dot * modalDt(t) / omega ^ 2 + tempY_T0 / omega ^ 2 - 2 * (omega * zeta) * tempY_T0Dot / omega ^ 4


                ' c1 and c2 are the time derivatives of exp·cos and exp·sin at the step end, so
                ' velocity follows from the same coefficients.
                c1 = zetaOmega * Math.Exp(zetaOmega * modalDt(t)) * Math.Cos(omegaD * modalDt(t)) - omegaD * Math.Sin(omegaD * modalDt(t)) * Math.Exp(zetaOmega * modalDt(t))
                c2 = zetaOmega * Math.Exp(zetaOmega * modalDt(t)) * Math.Sin(omegaD * modalDt(t)) + omegaD * Math.Cos(omegaD * modalDt(t)) * Math.Exp(zetaOmega * modalDt(t))
                Dim temp1Dot = tempY_T0Dot / omega ^ 2


                ' Example: omega = 2, zeta = 0, constant load 4, starting from rest. The cosine
                ' coefficient is −1 and the sine coefficient is 0, giving q(dt) = 1 − cos(2·dt),
                ' which oscillates about the static value 4/omega² = 1.
                constU0(j, t) = tempStatic * csub + tempStaticDot * ssub + temp1
                constU0dot(j, t) = tempStatic * c1 + tempStaticDot * c2 + temp1Dot
            Next
        Next


        Dim timeDecimator As New Decimator(Model.TimeStepSettings.TimePeriod, Model.TimeStepSettings.KeepEveryNthTimeStep)
        ' Modes are combined back onto DOFs only for steps the decimator keeps.
        For [step] = 0 To Model.NumberOfTimeStepsRequested
            If timeDecimator.UseIt([step], [step] * Model.TimeStepSize) Then
                Dim pDisplacement As New GlobalVector(equations)
                Dim pVelocity As New GlobalVector(equations)
                For j = 1 To equations.NumberOfDofs()
                    Dim pd As Double = 0.0
                    Dim pv As Double = 0.0
                    For mode = 1 To numberOfModes
                        pd += eigenVectors(mode).ValueByGlobalDof(j) * constU0(mode, [step])
                        pv += eigenVectors(mode).ValueByGlobalDof(j) * constU0dot(mode, [step])
                    Next
                    ' AddValue is called once per DOF in order 1..NumberOfDofs, filling the fresh
                    ' vectors sequentially.
                    pDisplacement.AddValue(pd)
                    pVelocity.AddValue(pv)

                Next
                Model.TimeSteps.NativeTimeValue([step]) = [step] * Model.TimeStepSize

                ' No acceleration is produced in the modal path, so Nothing is passed and
                ' acceleration storage is switched off.
                StoreResults(Model, pDisplacement, pVelocity, Nothing, [step], generateDisplacement, generateRotation, generateVelocity, generateAngularVelocity, False)
            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Converts the initial displacements into starting modal amplitudes at time step 0. It does
    ''' this by passing the mass-weighted initial displacements, DOF by DOF, into
    ''' LoadableModalResponse, which writes into generalizedU.
    ''' </summary>
    Private Sub ModalInitialDisplacements(model As ModelData, equations As LoadableEigenValue, eigenVectors() As GlobalVector, numberOfModes As Integer, generalizedU(,) As Double, poses As List(Of ElementPose))
        ' Initial displacement and rotation values are evaluated from the rotated-constraint
        ' initial conditions over the eigen system's DOFs.
        Dim pUInit As GlobalVector = model.RotatedConstraintsInitialConditions(poses).EvaluateAll(equations, PointLoad.VectorDof.Displ, PointLoad.VectorDof.Rot)

        ' Multiplying by the mass matrix supplies the mass weighting that the modal projection
        ' uses.
        Dim pInitialForce As GlobalVector = equations.MultiplyMassMatrixByVector(pUInit)
        Dim modes As New LoadableModalResponse(equations, generalizedU, eigenVectors, numberOfModes)
        ' Time step 0 is selected so the results land in column 0 of generalizedU.
        modes.SetTimeStep(0)
        For dof = 1 To equations.NumberOfDofs
            Dim n = equations.GetNodeId(dof)
            Dim d = equations.GetDof(dof)
            modes.ApplyConstraint(n, d, pInitialForce.Value(n, d))
        Next
    End Sub
End Module
