Module Solver1DOF

    Public Function Solve1DOFSteadyState(Model As ModelData, progress As SolverProgressWindow, generateTemperature As Boolean, generateElectricPotential As Boolean, poses As List(Of ElementPose), userPathify As DelegateStringToString) As Boolean

        'Create the matrix
        Dim Equations As New LoadableKuEqualsF(Model.NumNodes, Model.IsAxisymmetric)
        Equations.AddElements(Model.ElementListForSolver(0))
        For Each dofEntry In Model.DofsForSolver(poses)
            Equations.DofKnower.AddDof(dofEntry.NodeId, dofEntry.Dof)
        Next

        'NOTE: Currents currently cannot produce temperature, unlike in 3dof
        ' So all temperature solved above on first step

        Dim runCount = 1

        If Model.RequiresIterations Then
            ' Iterative solves stop at this cap and report failure if they have not converged by
            ' then.
            runCount = 1000
        End If

        ' The MPCs are built once, so the matrix is allocated once and reused by every run.
        Dim combinedMpcs = Model.ApplyMpcs
        If progress.AddMessage("Allocating matrix") Then Return False
        Equations.AllocateMatrix(combinedMpcs.MpcsForSolver, progress) 'memory allocated early to test if matrix too large
        ' Starts at zero and serves as the previous iterate for solution-dependent element terms
        ' and loads.
        Dim solution = New GlobalVector(Equations)
        Dim newSolution As GlobalVector = Nothing


        For runNo = 1 To runCount
            Equations.ClearLoads()
            ' Cleared on each run because assembly and loads depend on the current solution.
            Equations.ClearMatrix()


            If runCount > 1 Then
                progress.ClearMessages()
                progress.AddMessage("Iteration " & runNo)
            End If


            'Solve thermal if present
            If Model.AnalysisType = AnalysisTypeType.DCCurrent3D Then
                'We run DC-current before the first solve, with just the MPCs, to get a temperature field
                Dim thermalSolver = New LoadableVector(New GeneralDofKnower(Model.NumNodes, PointLoad.PointLoadType.Temperature), Model.IsAxisymmetric, False)
                thermalSolver.ApplyMpcs(combinedMpcs.MpcsForSolver(), True) 'make sure no solver variables are illegally used as master nodes
                solution = thermalSolver.Vector
            End If


            If progress.AddMessage("Assembling matrix") Then Return False

            For elemIndex = 1 To Model.NumElements
                ' The third argument is 0, so no time-dependent term is assembled. The transient
                ' solver passes ±2/dt in that position.
                ElementMatrices.ApplyElement1dof(solution, 1, 0, Model.AnalysisType, Model.Element(elemIndex), Model.Element(elemIndex).MaterialNeverNone, Equations, poses(elemIndex))
                If progress.Cancelled() Then Return False
            Next

            If progress.AddMessage("Applying loads") Then Return False

            Model.SelectionProperties.ApplyLoads(Model, Equations, solution.GetAll1Dof, Nothing, poses)

            If progress.AddMessage("Applying constraints") Then Return False

            Equations.ApplyMpcs(combinedMpcs.MpcsForSolver)

            ' Exports run on every iteration, so an iterative solve writes them once per run.
            For Each ems In Model.SelectionProperties.UnsuppressedItems(Of spExportStiffnessMatrix)()
                Equations.WriteMatrixToFile(userPathify(ems.Path), ems.Dense, progress, ems)
            Next
            For Each elv In Model.SelectionProperties.UnsuppressedItems(Of spExportLoadVector)()
                Equations.WriteLoadVectorToFile(userPathify(elv.Path), progress, elv.Culture, False)
            Next
            For Each edo In Model.SelectionProperties.UnsuppressedItems(Of spExportDofOrdering)()
                Equations.DofKnower.WriteDofRenumberingToFile(userPathify(edo.Path), progress, edo.Culture, False)
            Next

            If progress.AddMessage("Solving matrix") Then Return False

            Equations.Solve(CommonCode.TempFolder)

            If progress.AddMessage("+") Then Return False

            Equations.UnApplyMpcs(combinedMpcs.MpcsForSolver)
            newSolution = Equations.SolutionCopy

            If runCount > 1 Then
                ' On convergence, solution keeps the previous iterate. Storage below then uses
                ' newSolution, except for the DC temperature.
                If ConvergeTest(progress, runNo, newSolution, solution, Model) Then Exit For
                ' A factor of 0.4 damps the update when there are no single-point constraints. For
                ' example, solution 10 and new 20 give 14.
                Dim relaxation As Double = If(combinedMpcs.FindSpcs.Count = 0, 0.4, 1)

                solution = newSolution.Minus(solution).Times(relaxation).Plus(solution)
                ' Checked after the update, so failure is reported only on the last allowed run.
                If runNo = runCount Then
                    progress.AddMessage("Failed to converge")
                    Return False
                End If
            End If

        Next

        progress.AddMessage("+Storing results")

        ' Only the two listed analysis types store anything. Any other type returns True with no
        ' stored results.
        If Model.AnalysisType = AnalysisTypeType.ThermalSteady3D Then
            If generateTemperature Then
                Model.FieldVariables.CopyFromBulk(newSolution, PointLoad.PointLoadType.Temperature, PointLoad.PointLoadType.Invalid)
            End If
        ElseIf Model.AnalysisType = AnalysisTypeType.DCCurrent3D Then
            If generateElectricPotential Then
                Model.FieldVariables.CopyFromBulk(newSolution, PointLoad.PointLoadType.ElectricPotential, PointLoad.PointLoadType.Invalid)
            End If
            If generateTemperature Then
                Model.FieldVariables.CopyFromBulk(solution, PointLoad.PointLoadType.Temperature, PointLoad.PointLoadType.Invalid)
            End If
        End If


        Return True

    End Function

    ' Returns True on Success, False if error exit
    Function SolveThermalTransient(Model As ModelData, progress As SolverProgressWindow, generateTemperature As Boolean, poses As List(Of ElementPose), userPathify As DelegateStringToString) As Boolean

        ' We need one new solution vector and 2 temporary ones for the intermediate
        ' calculations.  By reusing the vectors using pointers, we can save some memory
        ' and time recreating vectors each time step
        Dim Equations As New LoadableKuEqualsF(Model.NumNodes, Model.IsAxisymmetric)
        Equations.AddElements(Model.ElementListForSolver(0))
        For Each dofEntry In Model.DofsForSolver(poses)
            Equations.DofKnower.AddDof(dofEntry.NodeId, dofEntry.Dof)
        Next

        If progress.AddMessage("+") Then Return False

        ' One for k, f, one for M, C, second last, last, and for the iteration solution
        Dim solution0, solution1 As GlobalVector
        ' Both are replaced by the initial-condition vector below.
        solution0 = New GlobalVector(Equations)
        solution1 = New GlobalVector(Equations)

        ' Get solver variable values from initial condition and use for temp
        Dim loadVector = New LoadableVector(Equations, False, False)

        ' Contrived to be compatible with steady 1dof- needs init cond
        Dim combinedMpcs As MpcCombiner
        combinedMpcs = Model.ApplyMpcsAtTime(0)
        Dim slaves = combinedMpcs.SlaveDofs

        For nodeId = 1 To Model.NumNodes
            ' Every temperature dof that is not already a slave gets a zero-valued MPC. The load
            ' vector then holds the t = 0 prescribed values and zero everywhere else.
            If Not (slaves.ContainsKey(New NodeAndDof(nodeId, PointLoad.PointLoadType.Temperature))) Then
                combinedMpcs.AddMpc(New MpcLowLevel(nodeId, PointLoad.PointLoadType.Temperature, 0))
            End If
        Next

        loadVector.ApplyMpcs(combinedMpcs.MpcsForSolver, True) ' Make sure no solver variables are illegally used as master nodes
        solution0 = loadVector.Vector
        ' solution1 holds the previous time step's result and changes only at the end of each
        ' step.
        solution1 = solution0.DeepCopy

        ' The loop tests this at the end, so at least one step runs even when zero steps are
        ' requested.
        Dim totalFrames As Integer = Model.NumberOfTimeStepsRequested
        Dim timeStepDecimator = New Decimator(Model.TimeStepSettings.TimePeriod, Model.TimeStepSettings.KeepEveryNthTimeStep)
        timeStepDecimator.UseIt(0, 0)

        ' Step 0 stores the initial condition at time 0.
        Model.TimeSteps.NativeTimeValue(0) = 0

        ' Store results
        If generateTemperature Then
            For nodeId = 1 To Model.NumNodes
                Model.TimeSteps(0, FieldVariableType.Temperature, nodeId) = solution0.Value(nodeId, PointLoad.PointLoadType.Temperature)
            Next
        End If

        ' 11 Get material properties, create matrices

        Dim iterationCount As Integer = 0
        Dim iterationRunCount As Integer

        If Model.RequiresIterations Then
            iterationRunCount = 1000 ' If we have T0, dT/dn terms, we need to iterate
        Else
            iterationRunCount = 1 ' If solving a conventional equation, don't iterate unless explicitly asked to
        End If

        '-------------------------------------------

        ' 12 Calculate [K1]+[C1]=[[K0]+(2/dt)*[C0]]{T1}-{f1}-{f0}+2*([C0]/dt){T0}
        ' 13 Solve for {T1}

        Dim previousMpcs As MpcCombiner = Nothing
        Dim newSolution As GlobalVector = Nothing

        Dim timeStepNo As Integer = 0
        Do
            timeStepNo += 1
            ' For example, step 3 with a step size of 0.5 gives ts = 1.5.
            Dim ts = timeStepNo * Model.TimeStepSize

            Dim oldPrevious = previousMpcs
            ' Prescribed values can vary with time, so the MPCs are rebuilt every step. The matrix
            ' is reallocated only when their structure changes.
            previousMpcs = Model.ApplyMpcsAtTime(ts)

            If Not previousMpcs.SameStructure(oldPrevious, False) Then
                If progress.AddMessage("Allocating matrix") Then Return False
                Equations.AllocateMatrix(previousMpcs.MpcsForSolver, progress) 'memory allocated early to test if matrix too large
                If progress.Cancelled() Then Return False
            End If

            For runNo = 1 To iterationRunCount
                iterationCount += 1

                Equations.ClearLoads()
                Equations.ClearMatrix()

                progress.ClearMessages()
                progress.AddMessage("Time step " & timeStepNo)

                If iterationRunCount > 1 Then
                    progress.AddMessage("Iteration " & runNo)
                End If

                If progress.AddMessage("Assembling matrix") Then Return False

                ' - {f1}
                For elemIndex = 1 To Model.NumElements
                    ' This matrix is used only to form the load from solution1 and is cleared
                    ' before the system matrix is built.
                    ElementMatrices.ApplyElement1dof(solution0, 1, -2 / Model.TimeStepSize, Model.AnalysisType, Model.Element(elemIndex), Model.Element(elemIndex).MaterialNeverNone, Equations, poses(elemIndex))
                    If progress.Cancelled() Then Return False
                Next

                If progress.AddMessage("Applying loads") Then Return False

                Model.SelectionProperties.ApplyLoadsAtTime(Model, Equations, (timeStepNo - 1) * Model.TimeStepSize, solution1.GetAll1Dof, Nothing, poses)


                ' +2*([C0]/dt){T0}
                Equations.AddLoadVector(Equations.MultiplyByVector(solution1).Times(-1))
                ' 14 Set up matrix for next time step
                Equations.ClearMatrix()

                ' [K0]+(2/dt)*[C0]
                If progress.AddMessage("+") Then Return False
                For elemIndex = 1 To Model.NumElements
                    ' Builds the system matrix [K]+(2/dt)[C]. For example, dt = 0.1 weights [C] by
                    ' 20.
                    ElementMatrices.ApplyElement1dof(solution0, 1, +2 / Model.TimeStepSize, Model.AnalysisType, Model.Element(elemIndex), Model.Element(elemIndex).MaterialNeverNone, Equations, poses(elemIndex))
                Next

                If progress.AddMessage("+") Then Return False

                Model.SelectionProperties.ApplyLoadsAtTime(Model, Equations, ts, solution0.GetAll1Dof, Nothing, poses)

                If progress.AddMessage("Applying constraints") Then Return False

                Equations.ApplyMpcs(previousMpcs.MpcsForSolver)

                If progress.AddMessage("Solving matrix") Then Return False

                Equations.Solve(CommonCode.TempFolder)

                If progress.AddMessage("+") Then Return False

                Equations.UnApplyMpcs(previousMpcs.MpcsForSolver)

                newSolution = Equations.SolutionCopy

                If iterationRunCount > 1 Then
                    ' Convergence compares against the current iterate solution0, while solution1
                    ' keeps the previous step's value for the whole step.
                    If ConvergeTest(progress, iterationCount, newSolution, solution0, Model) Then Exit For

                    ' Acceleration possible here, but IMO should be done as error-compensating feedback
                    Dim relaxation As Double = 1 'Good underrelaxation: 0.8, 
                    ' With relaxation 1 this sets solution0 to newSolution.
                    solution0 = newSolution.Minus(solution0).Times(relaxation).Plus(solution0)

                    If runNo = iterationRunCount Then
                        progress.AddMessage("Failed to converge")
                        Return False
                    End If
                End If
            Next

            ' Every step is solved, but results are stored only for the steps the decimator keeps.
            If timeStepDecimator.UseIt(timeStepNo, ts) Then
                ' Store results
                progress.AddMessage("+Storing results")
                Model.TimeSteps.NativeTimeValue(timeStepNo) = ts

                If generateTemperature Then
                    Model.TimeSteps.CopyFromBulk(timeStepNo, newSolution, PointLoad.PointLoadType.Temperature, PointLoad.PointLoadType.Invalid)
                End If
            End If

            ' Save solution for use in next step; save a step
            solution1 = newSolution.DeepCopy
            ' Separate copies, so later relaxation updates to solution0 leave solution1 unchanged.
            solution0 = solution1.DeepCopy


        Loop While timeStepNo < totalFrames

        Return True
    End Function

    ''' <summary>
    ''' The metric is the change norm divided by the new solution norm. For example, 0.01 against
    ''' 100 gives 1e-4.
    ''' </summary>
    Private Function ConvergeTest(progress As SolverProgressWindow, totalIteration As Integer, ByRef newSolution As GlobalVector, ByRef previousSolution As GlobalVector, Model As ModelData) As Boolean
        'Only used if there is iteration
        'Calculate convergence test 
        Dim f1, nInf1 As Double

        f1 = newSolution.Minus(previousSolution).Norm2
        nInf1 = newSolution.Norm2

        ' A zero solution with zero change gives NaN, which never passes the comparison below, so
        ' iteration continues to the cap.
        Dim finalConvergenceMetric = f1 / nInf1 'Roughly, relative error, hopefully distributed. Good enough for comparison.

        ' Converge when the error is decreased by at least the scaled tolerance
        progress.AddConvergencePoint(totalIteration, Nothing, Nothing, Nothing, finalConvergenceMetric, Nothing, Nothing, Model.ConvergenceTolerance)

        ' IMO metric 0.4 (underrelaxed for iterative solvers), 1e-6.
        Return finalConvergenceMetric <= Model.ConvergenceTolerance
    End Function

End Module
