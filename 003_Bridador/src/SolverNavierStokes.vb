''' <summary>
''' Solves steady incompressible Navier–Stokes flow on six-node triangles and eight-node
''' quadrilaterals by repeated linearisation. Corner nodes carry two velocity components and a
''' pressure, while midside nodes carry only velocities. Each pass of SolveNavierStokes rebuilds and
''' fills a sparse unsymmetric system from the previous iterate, solves it, and passes the old and
''' new vectors to ConvergeTest. When the loop ends, StoreSolution writes velocities and pressures
''' onto the model's nodes, filling midside pressures by averaging the neighbouring nodes.
''' </summary>
Module SolverNavierStokes
    Public Function SolveNavierStokes(ByVal Model As ModelData, ByVal progress As ISolverProgress, ByVal generateVelocity As Boolean, ByVal generatePressure As Boolean) As Boolean
        Dim maxNonLinearIterations As Integer = 10000
        Dim relaxation As Double
        Dim totalIterations As Integer
        Dim abstractEquations As EquationsUnsymmetric = New EquationsUnsymmetric
        Dim loadableAbstractEquations As LoadableUnsymmetric = New LoadableUnsymmetric(abstractEquations, Model.NumNodes)

        ' Marks each node with its extra DOF count: 1 for a corner (pressure) and 0 for a midside
        ' node; a node in several elements keeps the value from the last element visited.
        For nel As Integer = 1 To Model.NumElements
            For anodes As Integer = 1 To Model.Element(nel).Etype
                If Model.Element(nel).IsCorner(anodes) Then
                    loadableAbstractEquations(Model.Element(nel)(anodes)) = 1
                Else
                    loadableAbstractEquations(Model.Element(nel)(anodes)) = 0
                End If
            Next
        Next
        ' Adds the two velocity DOFs, so a corner ends with 3 and a midside node with 2;
        ' StoreSolution later tests for 3 to find nodes with a pressure unknown.
        For node As Integer = 1 To Model.NumNodes
            loadableAbstractEquations(node) += 2
        Next
        ' The numbering must be fixed here, before GlobalVector and GetGlobalDof depend on it.
        loadableAbstractEquations.Initialize()
        Dim solutionGlobal As GlobalVector = New GlobalVector(loadableAbstractEquations)
        Dim solutionLocal As LoadableVector = New LoadableVector(loadableAbstractEquations, Model.IsAxisymmetric, False)
        solutionLocal.ApplyMpcs(Model.ApplyMpcs.MpcsForSolver, False)
        ' This is the starting iterate for the first linearisation, and it carries the MPC values
        ' applied to solutionLocal.
        Dim totalSolution As GlobalVector = solutionLocal.Vector
        Dim NonConvergedYet As Boolean
        totalIterations = 0
        ' Each pass evaluates the element matrices at totalSolution and solves the resulting
        ' system outright.
        Do
            totalIterations += 1
            progress.ClearMessages()
            progress.AddMessage("Increment " & totalIterations)
            ' The system is cleared and reallocated on every pass because its values depend on the
            ' current iterate.
            abstractEquations.Initialize(loadableAbstractEquations.NumberOfDofs)
            ' Each element gets one row, with the DOF count in column 0 and then the global DOFs
            ' in element node order; TRI6 needs 3×3+3×2 = 15 and QUAD8 needs 4×3+4×2 = 20 of the
            ' 48 columns.
            Dim mesh(Model.NumElements, 48) As Integer
            Dim len As Integer
            For nel As Integer = 1 To Model.NumElements
                Select Case Model.Element(nel).Shape
                    Case ShapeType.TRI6 : mesh(nel, 0) = 15
                    Case ShapeType.QUAD8 : mesh(nel, 0) = 20
                End Select
                len = 1
                For k As Integer = 1 To Model.Element(nel).Etype
                    ' Corner DOFs are listed as VelX, Pressure, VelY, and midside ones as VelX,
                    ' VelY; AllocateMatrix receives the mesh rows in this order.
                    If Model.Element(nel).IsCorner(k) Then
                        mesh(nel, len + 0) = loadableAbstractEquations.GetGlobalDof(Model.Element(nel)(k), PointLoad.PointLoadType.VelX)
                        mesh(nel, len + 1) = loadableAbstractEquations.GetGlobalDof(Model.Element(nel)(k), PointLoad.PointLoadType.Pressure)
                        mesh(nel, len + 2) = loadableAbstractEquations.GetGlobalDof(Model.Element(nel)(k), PointLoad.PointLoadType.VelY)
                        len += 3
                    Else
                        mesh(nel, len + 0) = loadableAbstractEquations.GetGlobalDof(Model.Element(nel)(k), PointLoad.PointLoadType.VelX)
                        mesh(nel, len + 1) = loadableAbstractEquations.GetGlobalDof(Model.Element(nel)(k), PointLoad.PointLoadType.VelY)
                        len += 2
                    End If
                Next
            Next
            ' For each global DOF, this holds the elements touching its node, indexed from 1; all
            ' DOFs of one node share the same list instance, and the lists go to AllocateMatrix
            ' together with mesh.
            Dim connected(loadableAbstractEquations.NumberOfDofs) As List(Of Integer)
            Dim ne As List(Of Integer)
            For i As Integer = 1 To loadableAbstractEquations.NumberOfDofs
                connected(i) = New List(Of Integer)
            Next
            For i As Integer = 1 To Model.NumNodes
                ne = Model.ElementsConnectedToNode(i)
                connected(loadableAbstractEquations.GetGlobalDof(i, PointLoad.PointLoadType.VelX)) = ne
                If Model.IsMidSide(i) Then
                    connected(loadableAbstractEquations.GetGlobalDof(i, PointLoad.PointLoadType.VelY)) = ne
                Else
                    connected(loadableAbstractEquations.GetGlobalDof(i, PointLoad.PointLoadType.Pressure)) = ne
                    connected(loadableAbstractEquations.GetGlobalDof(i, PointLoad.PointLoadType.VelY)) = ne
                End If
            Next
            abstractEquations.AllocateMatrix(connected, mesh)
            For i As Integer = 1 To Model.NumElements
                ' Each element adds its linearised contribution, using totalSolution as the known
                ' velocity field.
                ElementMatrices.ApplyElementNavierStokes(abstractEquations, loadableAbstractEquations.FirstGlobalDofOfNode, loadableAbstractEquations, totalSolution, Model.Element(i), Model.IsAxisymmetric)
            Next
            loadableAbstractEquations.ApplyMpcs(Model.ApplyMpcs.MpcsForSolver)
            progress.AddMessage("Solving Matrix")
            ' A failed solve ends the run with False and stores nothing on the model.
            If abstractEquations.Solve(progress) = False Then Return False

            solutionGlobal = loadableAbstractEquations.SolutionCopy
            ' A True return from AddMessage is treated as a stop request and aborts without
            ' storing results.
            If progress.AddMessage("+") Then Return False
            ' Despite its name, NonConvergedYet is True once the change falls within tolerance.
            NonConvergedYet = ConvergeTest(progress, totalIterations, solutionGlobal, totalSolution, Model)

            ' On the first pass the new vector simply replaces the starting one.
            If totalIterations = 1 Then
                totalSolution = solutionGlobal.DeepCopy
            Else
                ' With relaxation 1.0, the update total + (new − total)·1 equals the new solution;
                ' a smaller value would blend the two.
                relaxation = 1.0
                totalSolution = totalSolution.Plus(solutionGlobal.Minus(totalSolution).Times(relaxation))
            End If
        Loop While NonConvergedYet = False And totalIterations < maxNonLinearIterations
        ' Results are stored whether or not convergence was reached, so the model holds the last
        ' iterate even on a False return.
        StoreSolution(Model, solutionGlobal, loadableAbstractEquations, generateVelocity, generatePressure)
        If NonConvergedYet = False Then
            progress.AddMessage("Failed to converge")
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True when the larger of the relative pressure change and the relative velocity
    ''' change, each computed as ‖new − previous‖₂ / ‖new‖₂ over its DOF types, is at or below
    ''' Model.ConvergenceTolerance; for example, 0.002 and 0.0005 give 0.002, which passes a
    ''' tolerance of 0.005. The value is also reported as a convergence point.
    ''' </summary>
    Private Function ConvergeTest(ByVal progress As ISolverProgress, ByVal totalIteration As Integer, ByRef newSolution As GlobalVector, ByRef previousSolution As GlobalVector, ByVal Model As ModelData) As Boolean
        Dim pressureRelNorm As Double = newSolution.Minus(previousSolution).Norm2Restricted(PointLoad.PointLoadType.Pressure, PointLoad.PointLoadType.Invalid, PointLoad.PointLoadType.Invalid) / newSolution.Norm2Restricted(PointLoad.PointLoadType.Pressure, PointLoad.PointLoadType.Invalid, PointLoad.PointLoadType.Invalid)
        Dim SolRelNorm As Double = newSolution.Minus(previousSolution).Norm2Restricted(PointLoad.PointLoadType.VelX, PointLoad.PointLoadType.VelY, PointLoad.PointLoadType.Invalid) / newSolution.Norm2Restricted(PointLoad.PointLoadType.VelX, PointLoad.PointLoadType.VelY, PointLoad.PointLoadType.Invalid)
        Dim maxTolerance As Double = Math.Max(pressureRelNorm, SolRelNorm)
        progress.AddConvergencePoint(totalIteration, 0, 0, 0, 0, maxTolerance, 0, Model.ConvergenceTolerance)
        Return maxTolerance <= Model.ConvergenceTolerance
    End Function
    ''' <summary>
    ''' Copies the requested fields from the solution vector into the model's node field variables.
    ''' </summary>
    Private Sub StoreSolution(ByVal Model As ModelData, ByRef solution As GlobalVector, ByVal abstractEquations As LoadableUnsymmetric, ByVal generateVelocity As Boolean, ByVal generatePressure As Boolean)
        For node As Integer = 1 To Model.NumNodes
            If generateVelocity Then
                Model.NodeFieldVariable(FieldVariableType.VelocityX, node) = solution.Value(node, PointLoad.PointLoadType.VelX)
                Model.NodeFieldVariable(FieldVariableType.VelocityY, node) = solution.Value(node, PointLoad.PointLoadType.VelY)
            End If
            If generatePressure Then
                ' Only nodes with three DOFs hold a pressure unknown; the others receive theirs in
                ' the loop below.
                If abstractEquations(node) = 3 Then
                    Model.NodeFieldVariable(FieldVariableType.Pressure, node) = solution.Value(node, PointLoad.PointLoadType.Pressure)
                End If
            End If
        Next
        Dim midsideNode, previous, nextNode As Integer

        If generatePressure Then
            For e As Integer = 1 To Model.NumElements
                For i As Integer = 1 To Model.Element(e).Etype
                    If Model.Element(e).IsCorner(i) = False Then
                        midsideNode = Model.Element(e)(i)
                        ' The neighbours of a midside node are the nodes just before and after it
                        ' in element order, wrapping past the last position to node 1; for
                        ' example, QUAD8 position 8 uses positions 7 and 1.
                        previous = Model.Element(e)(i - 1)
                        nextNode = i + 1
                        If nextNode > Model.Element(e).Etype Then nextNode = 1
                        nextNode = Model.Element(e)(nextNode)

                        ' The midside value is the mean of its two neighbours, so 2.0 and 4.0 give
                        ' 3.0; a node shared by two elements is written once per element.
                        Model.NodeFieldVariable(FieldVariableType.Pressure, midsideNode) = (solution.Value(previous, PointLoad.PointLoadType.Pressure) + solution.Value(nextNode, PointLoad.PointLoadType.Pressure)) * 0.5
                    End If
                Next
            Next
        End If
    End Sub
End Module
