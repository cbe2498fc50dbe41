''' <summary>
''' Assembles and solves a sparse symmetric linear system K·u = F for a finite element model,
''' mapping each node and dof type to a global equation number through a GeneralDofKnower. The
''' nested equations class stores only the upper triangle in 1-based compressed-row arrays.
''' AllocateMatrix fixes that pattern from the elements' node links and the MPC couplings, so it
''' must run before any matrix or load is applied. Element matrices and point loads are then added,
''' the matrix and loads can be saved, MPCs are folded in, and Solve overwrites the load vector with
''' the solution. UnApplyMpcs then recovers the condensed dofs, and GetReactionForces multiplies the
''' saved matrix by the displacements and subtracts the saved loads.
''' </summary>
Friend Class LoadableKuEqualsF
    Implements ILoadable, IDofKnower

    ''' <summary>
    ''' Owns the CSR matrix and the load/solution vector. Reset replaces it with an unallocated
    ''' instance, so AllocateMatrix must run again before any assembly.
    ''' </summary>
    Private _Equations As EquationsKuEqualsF
    ''' <summary>
    ''' Used as a set of node ids whose values are always 0. Only these nodes keep computed values
    ''' in GetReactionForces.
    ''' </summary>
    Private NodesWithReactionForces As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Load vector captured by SaveLoadVectors. While it is Nothing, GetReactionForces returns a
    ''' new vector instead of computing reactions.
    ''' </summary>
    Private LoadVectorReaction As GlobalVector
    ''' <summary>
    ''' Copy of the matrix value array taken by SaveMatrix. It is only meaningful with the same
    ''' ia/ja pattern, so the structure must not be reallocated between saving and use.
    ''' </summary>
    Private KaReaction() As Double
    Private _NumberOfNodes As Integer
    ''' <summary>
    ''' Holds the node/dof to global equation numbering that every lookup here delegates to.
    ''' </summary>
    Public ReadOnly DofKnower As GeneralDofKnower
    Private Axisymmetric As Boolean
    ''' <summary>
    ''' Maps a 1-based global dof to a scale factor for MultiplyByDiagonalMatrixLandR.
    ''' </summary>
    Private Delegate Function IndexedDouble(ByVal index As Integer) As Double
    ''' <summary>
    ''' Nothing until the first stiffness or mass matrix is applied. That first call fixes which
    ''' kind this system accepts from then on.
    ''' </summary>
    Private IsMassMatrix As Boolean?

    ''' <summary>
    ''' numberOfNodes sizes the dof numbering, and axisymmetric makes ApplyLoad divide every load by
    ''' 2π.
    ''' </summary>
    Public Sub New(ByVal numberOfNodes As Integer, ByVal axisymmetric As Boolean)
        _NumberOfNodes = numberOfNodes
        DofKnower = New GeneralDofKnower(numberOfNodes)
        _Equations = New EquationsKuEqualsF
        Me.Axisymmetric = axisymmetric
    End Sub

    ''' <summary>
    ''' Connectivity source for AllocateMatrix; it must be set through AddElements before
    ''' AllocateMatrix runs.
    ''' </summary>
    Private Elements As IList(Of IElementForSolver)
    Public Sub AddElements(ByVal elements As IList(Of IElementForSolver))
        Me.Elements = elements
    End Sub

    ''' <summary>
    ''' Drops the assembled matrix, loads and sparsity pattern. IsMassMatrix and the saved reaction
    ''' data are kept.
    ''' </summary>
    Public Sub Reset()
        _Equations = New EquationsKuEqualsF
    End Sub

    Public ReadOnly Property NumberOfDofs() As Integer Implements IDofKnower.NumberOfDofs
        Get
            Return DofKnower.NumberOfDofs
        End Get
    End Property

    Private Function GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType) As Integer Implements IDofKnower.GetGlobalDof
        Return DofKnower.GetGlobalDof(nodeId, dof)
    End Function

    ''' <summary>
    ''' Translates a load type into the unknown it acts on, because global dofs are numbered by
    ''' displacement/constraint types. Point charge and current both map to electric potential, and
    ''' any other type gives Invalid.
    ''' </summary>
    Private Function LoadDofToConstraintDof(ByVal dof As PointLoad.PointLoadType) As PointLoad.PointLoadType
        Select Case dof
            Case PointLoad.PointLoadType.ForceX
                Return PointLoad.PointLoadType.DisplX
            Case PointLoad.PointLoadType.ForceY
                Return PointLoad.PointLoadType.DisplY
            Case PointLoad.PointLoadType.ForceZ
                Return PointLoad.PointLoadType.DisplZ
            Case PointLoad.PointLoadType.MomX
                Return PointLoad.PointLoadType.RotX
            Case PointLoad.PointLoadType.MomY
                Return PointLoad.PointLoadType.RotY
            Case PointLoad.PointLoadType.MomZ
                Return PointLoad.PointLoadType.RotZ
            Case PointLoad.PointLoadType.HeatFlux
                Return PointLoad.PointLoadType.Temperature
            Case PointLoad.PointLoadType.PointCharge
                Return PointLoad.PointLoadType.ElectricPotential
            Case PointLoad.PointLoadType.Current
                Return PointLoad.PointLoadType.ElectricPotential
            Case Else
                Return PointLoad.PointLoadType.Invalid
        End Select
    End Function

    Public Function GetDof(ByVal globaldof As Integer) As PointLoad.PointLoadType Implements IDofKnower.GetDof
        Return DofKnower.GetDof(globaldof)
    End Function

    Public Function GetNodeId(ByVal globaldof As Integer) As Integer Implements IDofKnower.GetNodeId
        Return DofKnower.GetNodeId(globaldof)
    End Function

    ''' <summary>
    ''' The load is added to the row of the matching unknown and is dropped when that node has no
    ''' such dof (negative global dof). In axisymmetric mode the value is divided by 2π, so 10
    ''' becomes about 1.5915; GetReactionForces multiplies by 2π again.
    ''' </summary>
    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double) Implements ILoadable.ApplyLoad
        Dim globaldof = GetGlobalDof(nodeId, LoadDofToConstraintDof(dof))
        If (globaldof >= 0) Then
            If Axisymmetric Then
                _Equations.AddLoad(globaldof, value / (2 * Math.PI))
            Else
                _Equations.AddLoad(globaldof, value)
            End If
        End If
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
        ' Whichever of ApplyStiffnessMatrix or ApplyMassMatrix runs first locks the mode. A
        ' stiffness matrix applied after a mass matrix raises an exception.
        If (Not IsMassMatrix.HasValue) Then
            'first time we've applied something, so set whether we're using stiffness or mass matrix
            IsMassMatrix = False
        End If
        If (Not (IsMassMatrix)) Then
            ApplyElementMatrix(matrix)
        Else
            Throw New Exception("E975231")
        End If
    End Sub

    Public Sub ApplyMassMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
        ' Mirror of ApplyStiffnessMatrix: once stiffness matrices have been applied, a mass matrix
        ' throws.
        If (Not IsMassMatrix.HasValue) Then
            'first time we've applied something, so set whether we're using stiffness or mass matrix
            IsMassMatrix = True
        End If
        If (IsMassMatrix) Then
            ApplyElementMatrix(matrix)
        Else
            Throw New Exception("E982434")
        End If
    End Sub

    Public Sub ApplyDampingMatrix(ByVal matrixReal As ElementMatrix, ByVal matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix

    End Sub

    ''' <summary>
    ''' Scatters every (node, dof) × (node, dof) entry of the element matrix into the global matrix,
    ''' skipping local dofs with no global number. AllocateMatrix must already have marked these
    ''' pairs, because a pair missing from the pattern is silently not written.
    ''' </summary>
    Public Sub ApplyElementMatrix(ByVal matrix As ElementMatrix)
        Dim globaldofRow, globaldofCol As Integer

        For i = 1 To matrix.NumberOfNodes
            For j = 1 To matrix.NumberOfNodes
                For Each doftypeRow In matrix.Dofs
                    globaldofRow = GetGlobalDof(matrix.GlobalNode(i), doftypeRow)
                    If globaldofRow > -1 Then
                        For Each doftypeCol In matrix.Dofs
                            globaldofCol = GetGlobalDof(matrix.GlobalNode(j), doftypeCol)
                            If globaldofCol > -1 Then
                                ' For row > col the getter reads the mirrored upper entry, but the
                                ' setter finds no stored slot. So only pairs with row <= col
                                ' accumulate, and the lower half is implied by symmetry.
                                _Equations(globaldofRow, globaldofCol) += matrix.Value(i, doftypeRow, j, doftypeCol)
                            End If
                        Next
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Call after all loads are applied and before ApplyMpcs or Solve, since both overwrite the
    ''' load vector.
    ''' </summary>
    Public Sub SaveLoadVectors()
        LoadVectorReaction = LoadVectorCopy()
    End Sub

    ''' <summary>
    ''' Clone copies the value array, so later MPC edits and the solver's changes leave the saved
    ''' matrix used for reactions untouched.
    ''' </summary>
    Public Sub SaveMatrix()
        KaReaction = DirectCast(_Equations.a.Clone, Double())
    End Sub

    ''' <summary>
    ''' Requires SaveMatrix to have run first. Cloning again keeps KaReaction intact for the next
    ''' restore.
    ''' </summary>
    Public Sub RestoreMatrix()
        'The solver changes the matrix and es the solution so solving twice actually changes the matrix again
        'so each time we solve we need to change it back using the saved one
        _Equations.a = DirectCast(KaReaction.Clone, Double())
    End Sub

    ''' <summary>
    ''' Computes R = K·u − F with the matrix and loads saved before MPCs and solving; displacements,
    ''' if given, replace the current solution. Example: saved K = [[2, −1], [−1, 1]], u = (1, 2)
    ''' and F = (0, 0.5) give K·u = (0, 1), so R = (0, 0.5).
    ''' </summary>
    Public Function GetReactionForces(ByVal isAxi As Boolean, ByVal displacements As GlobalVector) As GlobalVector
        If (LoadVectorReaction IsNot Nothing) Then
            'calculate the original KaOriginal times u - LoadVectorReaction

            Dim saveKa = _Equations.a
            ' MultiplyByVector always uses _Equations.a, so the saved matrix is swapped in
            ' temporarily and the current array is put back right after.
            _Equations.a = KaReaction
            Dim displ As GlobalVector
            If (displacements IsNot Nothing) Then
                displ = displacements
            Else
                ' Without explicit displacements the load/solution array is read, and it holds the
                ' solution only after Solve.
                displ = SolutionCopy()
            End If
            Dim reactions = MultiplyByVector(displ).Minus(LoadVectorReaction)
            If (isAxi) Then
                ' Undoes the 2π division that ApplyLoad performs for axisymmetric models.
                reactions = reactions.Times(2 * Math.PI)
            End If
            _Equations.a = saveKa

            Dim dofs = _Equations.TotalDofs
            ' Dofs on nodes never registered through AddReactionForceNode get the fixed constant
            ' below instead of a computed reaction.
            For i = 1 To dofs
                If (Not NodesWithReactionForces.ContainsKey(GetNodeId(i))) Then
                    reactions.Value(GetNodeId(i), GetDof(i)) = 1.0633823966279327E+37
                End If
            Next
            Return reactions
        Else
            Return New GlobalVector(Me)
        End If
    End Function

    ''' <summary>
    ''' Registers a node for reaction output; a duplicate registration is ignored.
    ''' </summary>
    Public Sub AddReactionForceNode(ByVal nodeId As Integer)
        If (Not NodesWithReactionForces.ContainsKey(nodeId)) Then
            NodesWithReactionForces(nodeId) = 0
        End If
    End Sub

    ''' <summary>
    ''' Folds each MPC into the matrix and loads in turn, and registers every node it touches for
    ''' reaction output.
    ''' </summary>
    Public Sub ApplyMpcs(ByVal mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc In mpcs
            _Equations.ApplyMpc(mpc, Me)
            For Each term In mpc.RetainedTerms
                AddReactionForceNode(term.NodeId)
            Next
            AddReactionForceNode(mpc.CondensedTerm.NodeId)
        Next
    End Sub

    ''' <summary>
    ''' Run after Solve. It rebuilds each condensed dof from the solved retained dofs, because the
    ''' solve yields only the constant part for them.
    ''' </summary>
    Public Sub UnApplyMpcs(ByVal mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc In mpcs
            _Equations.UnApplyMpc(mpc, Me)
        Next
    End Sub

    ''' <summary>
    ''' Solves with symmetric diagonal scaling D, which is 1 everywhere except 1e9 on electric
    ''' potential dofs. It solves (D·K·D)·y = D·F and then sets u = D·y, which satisfies K·u = F.
    ''' Example: K = 1e-18 and F = 2e-9 on a potential dof give the scaled equation 1·y = 2, so u =
    ''' 2e9, and 1e-18·2e9 = 2e-9.
    ''' </summary>
    Public Sub SolveScaleV(ByVal tempFolder As String)
        ' Starts with a factor of 1 for each global dof, appended in order.
        Dim scaleFactors As GlobalVector = New GlobalVector(Me)
        For i = 1 To NumberOfDofs
            scaleFactors.AddValue(1)
        Next

        For i = 1 To NumberOfNodes
            scaleFactors.Value(i, PointLoad.PointLoadType.ElectricPotential) = 1000000000
        Next

        ' Every stored entry a(i, j) is multiplied by d(i)·d(j).
        _Equations.MultiplyByDiagonalMatrixLandR(Function(index) scaleFactors.ValueByGlobalDof(index))

        For i = 1 To NumberOfDofs
            _Equations.LoadOrDispl(i) *= scaleFactors.ValueByGlobalDof(i)
        Next

        _Equations.Solve(tempFolder)

        ' Solve left y in the load array, and multiplying by D again gives u.
        For i = 1 To NumberOfDofs
            _Equations.LoadOrDispl(i) *= scaleFactors.ValueByGlobalDof(i)
        Next
    End Sub
    ''' <summary>
    ''' Unscaled solve; the solution replaces the load vector in place.
    ''' </summary>
    Public Sub Solve(ByVal tempFolder As String)
        _Equations.Solve(tempFolder)
    End Sub

    ''' <summary>
    ''' Adds constantMultiple times the other system's stored values, entry by entry. Both systems
    ''' must share the same sparsity pattern because positions are matched by index.
    ''' </summary>
    Public Sub AddMatrix(ByVal otherMatrix As Bridador.LoadableKuEqualsF, ByVal constantMultiple As Double)
        _Equations.AddMatrix(otherMatrix._Equations, constantMultiple)
    End Sub

    ''' <summary>
    ''' Adds the entrywise product (not the matrix product) of the other two systems' stored values.
    ''' All three systems need the same pattern.
    ''' </summary>
    Public Sub AddMatrixTimesOtherMatrix(ByVal otherMatrix As LoadableKuEqualsF, ByVal factors As LoadableKuEqualsF)
        _Equations.AddMatrixTimesOtherMatrix(otherMatrix._Equations, factors._Equations)
    End Sub

    ''' <summary>
    ''' Copies the 1-based global vector into a 0-based array and multiplies it by the current
    ''' stored matrix through MathDll. The results are appended in dof order 1..N. VB sizing leaves
    ''' one spare trailing slot.
    ''' </summary>
    Public Function MultiplyByVector(ByRef multiplicand As GlobalVector) As GlobalVector
        Dim vector(DofKnower.NumberOfDofs) As Double
        For i = 1 To DofKnower.NumberOfDofs
            vector(i - 1) = multiplicand.ValueByGlobalDof(i)
        Next
        vector = _Equations.MatrixVectorMultiply(vector)
        Dim returnvector As New GlobalVector(DofKnower)
        For i = 1 To DofKnower.NumberOfDofs
            returnvector.AddValue(vector(i - 1))
        Next
        Return returnvector
    End Function

    ''' <summary>
    ''' Adds addend into the current load vector, one dof at a time.
    ''' </summary>
    Public Sub AddLoadVector(ByVal addend As GlobalVector)
        For i = 1 To _Equations.TotalDofs
            _Equations.LoadOrDispl(i) += addend.ValueByGlobalDof(i)
        Next
    End Sub

    ''' <summary>
    ''' Snapshot of the load/solution array. Whether it holds loads or displacements depends on
    ''' whether Solve has already run.
    ''' </summary>
    Public Function LoadVectorCopy() As GlobalVector
        Dim result As New GlobalVector(DofKnower)
        For i = 1 To _Equations.TotalDofs
            result.AddValue(_Equations.LoadOrDispl(i))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same copy as LoadVectorCopy; the array holds the solution only after Solve.
    ''' </summary>
    Public Function SolutionCopy() As GlobalVector
        Dim result As New GlobalVector(DofKnower)
        For i = 1 To _Equations.TotalDofs
            result.AddValue(_Equations.LoadOrDispl(i))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Marks every pair of global dofs across the element's Etype linked nodes, including pairs
    ''' within one node and the diagonal. The pair loop runs in both orders because
    ''' SetNonZeroInStructure keeps only the upper-triangle order.
    ''' </summary>
    Private Sub AddElementToNonZeroStructure(ByRef element As IElementForSolver)
        Dim globaldof2, globaldof1, node As Integer
        Dim globaldofs(element.Etype) As List(Of Integer)

        'get a list of global dofs for the element
        For i = 1 To element.Etype
            globaldofs(i) = New List(Of Integer)
            node = element.Links(i)
            For Each thedof In DofKnower.DofsOnNode(node)
                globaldofs(i).Add(GetGlobalDof(node, thedof))
            Next
        Next

        'loop round marking all the entries that are needed in the stiffness matrix
        For i = 1 To element.Etype
            For Each globaldof1 In globaldofs(i)
                For j = 1 To element.Etype
                    For Each globaldof2 In globaldofs(j)
                        _Equations.SetNonZeroInStructure(globaldof1, globaldof2)
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reserves the slots ApplyMpc will write. Substituting the condensed dof couples every dof
    ''' linked to it with every retained dof, and couples the retained dofs with each other. Only
    ''' positive global dofs are used, and each pair is marked in both orders. It reads the links
    ''' built so far, so elements must be added first.
    ''' </summary>
    Private Sub AddMpcToNonZeroStructure(ByVal mpc As MpcLowLevel)
        If (mpc.NumberOfRetainedTerms > 0) Then
            'Set product of the mpcs terms as nonzero - we need to do that even if one of the terms is zero because later we'll change
            'terms to non-zero as we use the mpc to get rid of other terms
            Dim terms As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
            'Get all the terms in retained terms and terms multiplied by condensed term
            For Each col In _Equations.GetLinkedDofs(DofKnower.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof))
                For Each term In mpc.RetainedTerms
                    If (Not terms.ContainsKey(col)) Then
                        terms(col) = New Dictionary(Of Integer, Integer)
                    End If
                    Dim retainedCol = DofKnower.GetGlobalDof(term.NodeId, term.Dof)
                    If (retainedCol > 0) Then
                        terms(col)(retainedCol) = 0
                    End If
                Next
            Next
            'Get all the terms multiplied by terms in retained terms
            For Each term In mpc.RetainedTerms
                Dim retainedDof = DofKnower.GetGlobalDof(term.NodeId, term.Dof)
                If (retainedDof > 0) Then
                    If (Not terms.ContainsKey(retainedDof)) Then
                        terms(retainedDof) = New Dictionary(Of Integer, Integer)
                    End If
                    For Each term2 In mpc.RetainedTerms
                        Dim col = DofKnower.GetGlobalDof(term2.NodeId, term2.Dof)
                        If (col > 0) Then
                            terms(retainedDof)(col) = 0
                        End If
                    Next
                End If
            Next
            'Add stuff calculated above into non-zero structure
            For Each rowKey In terms.Keys
                For Each colKey In terms(rowKey).Keys
                    _Equations.SetNonZeroInStructure(rowKey, colKey)
                    _Equations.SetNonZeroInStructure(colKey, rowKey)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the sparsity pattern from the elements first, then the MPC couplings that read those
    ''' links, then the CSR arrays. When the progress window is cancelled, the method returns before
    ''' the CSR arrays exist, so nothing may be assembled afterwards.
    ''' </summary>
    Public Sub AllocateMatrix(ByVal Optional mpcs As IEnumerable(Of MpcLowLevel) = Nothing, ByVal Optional progress As SolverProgressWindow = Nothing)

        ' Also allocates a zeroed load vector, which ApplyLoad and ClearLoads rely on.
        _Equations.StartDefiningNonZeros(DofKnower.NumberOfDofs)

        For Each element In Elements
            AddElementToNonZeroStructure(element)
            If progress IsNot Nothing AndAlso progress.Cancelled() Then
                Return
            End If
        Next

        If (mpcs IsNot Nothing) Then
            For Each mpc In mpcs
                AddMpcToNonZeroStructure(mpc)
            Next
        End If

        _Equations.AllocateMatrix()

    End Sub

    ''' <summary>
    ''' Zeros the loads but keeps the pattern and the matrix.
    ''' </summary>
    Public Sub ClearLoads()
        _Equations.ClearLoads()
    End Sub

    ''' <summary>
    ''' Zeros the matrix values while keeping ia/ja, so the system can be reassembled without
    ''' reallocating.
    ''' </summary>
    Public Sub ClearMatrix()
        _Equations.ClearMatrix()
    End Sub

    ''' <summary>
    ''' Looks up an entry by node and dof. Lower-triangle requests are mirrored onto the stored
    ''' upper entry, and pairs missing from the pattern read 0.
    ''' </summary>
    Public Function Value(ByVal rowNode As Integer, ByVal rowDof As PointLoad.PointLoadType, _
                          ByVal colNode As Integer, ByVal colDof As PointLoad.PointLoadType) As Double
        Dim rowGlobalDof = GetGlobalDof(rowNode, rowDof)
        Dim colGlobalDof = GetGlobalDof(colNode, colDof)
        If (rowGlobalDof >= 0) And (colGlobalDof >= 0) Then
            Return _Equations(rowGlobalDof, colGlobalDof)
        End If
    End Function

    ''' <summary>
    ''' Writes only pairs whose global row &lt;= column and which exist in the pattern; any other
    ''' pair is left unchanged.
    ''' </summary>
    Public Sub SetValue(ByVal rowNode As Integer, ByVal rowDof As PointLoad.PointLoadType, _
                        ByVal colNode As Integer, ByVal colDof As PointLoad.PointLoadType, ByVal value As Double)
        Dim rowGlobalDof = GetGlobalDof(rowNode, rowDof)
        Dim colGlobalDof = GetGlobalDof(colNode, colDof)
        If (rowGlobalDof >= 0) And (colGlobalDof >= 0) Then
            _Equations(rowGlobalDof, colGlobalDof) = value
        End If
    End Sub

    Public Sub ApplyNodeTransform(ByVal nodeId As Integer, ByVal trans As LittleMatrix, ByVal displacements As Boolean) Implements ILoadable.ApplyNodeTransform
        Throw New Exception("E235082")
    End Sub

    ''' <summary>
    ''' Exceptions are reported through the progress window and not rethrown, so a failed export
    ''' does not stop the caller.
    ''' </summary>
    Public Sub WriteMatrixToFile(ByVal stiffnessFile As String, ByVal dense As Boolean, ByVal progress As SolverProgressWindow, ByVal exporter As ExportOnSolve)
        progress.AddMessage("Writing matrix to file " & stiffnessFile)

        Try
            _Equations.WriteMatrixToFile(stiffnessFile, exporter)
        Catch ex As Exception
            progress.AddMessage("Error writing to file")
        End Try

    End Sub

    ''' <summary>
    ''' Errors are handled as in WriteMatrixToFile: they are reported and swallowed.
    ''' </summary>
    Public Sub WriteLoadVectorToFile(ByVal loadVectorFile As String, ByVal progress As SolverProgressWindow, ByVal culture As System.Globalization.CultureInfo, ByVal append As Boolean)
        progress.AddMessage("Writing load vector to file " & loadVectorFile)

        Try
            _Equations.WriteVectorToFile(loadVectorFile, culture, append)
        Catch ex As Exception
            progress.AddMessage("Error writing to file")
        End Try

    End Sub

    Public ReadOnly Property NumberOfNodes() As Integer Implements IDofKnower.NumberOfNodes
        Get
            Return _NumberOfNodes
        End Get
    End Property

    ''' <summary>
    ''' Exposes the live value array rather than a copy, so changes made through it alter the
    ''' system. Any replacement must match the ia/ja pattern.
    ''' </summary>
    Public Property RawMatrixValues() As Double()
        Get
            Return _Equations.a
        End Get
        Set(ByVal value As Double())
            _Equations.a = value
        End Set
    End Property


    ''' <summary>
    ''' Stores the upper triangle (col &gt;= row) in compressed-row form with 1-based indices. Row r
    ''' occupies positions ia(r−1)..ia(r)−1, and position p holds column ja(p−1) and value a(p−1).
    ''' </summary>
    Private Class EquationsKuEqualsF
        ' Sparse representation of a symmetric matrix

        Private DofLinks2() As SortedList(Of Integer, Integer)
        ''' <summary>
        ''' Pattern builders used between StartDefiningNonZeros and AllocateMatrix, and later by
        ''' ApplyMpc. DofLinks2(r) holds the columns &gt;= r in row r, ColumnLinks2(c) holds the
        ''' rows marked in column c, and the sorted-list values are unused.
        ''' </summary>
        Private ColumnLinks2() As SortedList(Of Integer, Integer)
        ''' <summary>
        ''' Indexed 1..TotalDofs with slot 0 unused. It holds loads before Solve and the solution
        ''' after.
        ''' </summary>
        Public LoadOrDispl() As Double
        Public TotalDofs As Integer
        Public a() As Double
        Private ia() As Integer
        Private ja() As Integer

        Public Sub ClearLoads()
            Array.Clear(LoadOrDispl, 0, LoadOrDispl.Length)
        End Sub

        Public Sub ClearMatrix()
            'just add zeros to matrix to forget about all additions at the last setting of zeros
            ReDim Me.a(UBound(Me.a))
        End Sub

        ''' <summary>
        ''' Binary search of a row's stored columns for col, returning the 0-based index into a/ja,
        ''' or -1 if absent. The open interval (iStart, iStop) runs over 1-based positions. Example:
        ''' ia(0)=1, ia(1)=4 and ja = 1, 2, 5. Searching col 5 tries position 2 (column 2, too
        ''' small), then position 3, and returns 2. Searching col 3 ends with an empty interval and
        ''' returns -1.
        ''' </summary>
        Private Function MatrixSearch(ByVal row As Integer, ByVal col As Integer) As Integer
            Dim iStart As Integer
            Dim iStop As Integer
            Dim count As Integer
            Dim newCount As Integer

            If (row > 0) Then
                iStart = ia(row - 1) - 1
                iStop = ia(row) - 1 + 1
                Do
                    newCount = (iStop - iStart) \ 2
                    If newCount <= 0 Then
                        ' value absent
                        Return -1
                    End If
                    count = iStart + newCount
                    If ja(count - 1) < col Then
                        iStart = count
                    ElseIf ja(count - 1) > col Then
                        iStop = count
                    Else
                        Exit Do
                    End If
                Loop
                Return count - 1
            End If
        End Function

        ''' <summary>
        ''' Reads are symmetric because the indices are swapped into the upper triangle, and absent
        ''' entries read 0. Writes do not swap, and are dropped when no slot exists.
        ''' </summary>
        Default Property Matrix(ByVal row As Integer, ByVal col As Integer) As Double
            Get
                Dim rowSearchIndex As Integer
                Dim colSearchIndex As Integer
                Dim resultIndex As Integer
                If col < row Then
                    rowSearchIndex = col
                    colSearchIndex = row
                Else
                    rowSearchIndex = row
                    colSearchIndex = col
                End If
                resultIndex = MatrixSearch(rowSearchIndex, colSearchIndex)
                If resultIndex >= 0 Then
                    Return a(resultIndex)
                Else
                    Return 0
                End If
            End Get
            Set(ByVal Value As Double)
                Dim resultIndex As Integer

                resultIndex = MatrixSearch(row, col)
                If resultIndex >= 0 Then
                    a(resultIndex) = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Forms D·K·D in place: each stored entry in row i, column ja gets d(i)·d(ja). Because
        ''' only the upper triangle is stored, this scales the whole symmetric matrix.
        ''' </summary>
        Public Sub MultiplyByDiagonalMatrixLandR(ByVal diagonal As IndexedDouble)
            For i = 1 To TotalDofs
                For elementIndex = ia(i - 1) To ia(i) - 1
                    a(elementIndex - 1) = a(elementIndex - 1) * diagonal(i) * diagonal(ja(elementIndex - 1))
                Next
            Next
        End Sub

        Public Sub WriteMatrixToFile(ByVal FileName As String, ByVal exporter As ExportOnSolve)
            ' Passes the raw CSR arrays, plus a symmetric entry lookup, to the shared writer.
            ExportMatrixWriter.WriteMatrixToFile(TotalDofs, ia, ja, a, Function(row, col) Me(row, col), FileName, exporter)
        End Sub

        ''' <summary>
        ''' Writes each load/solution value on its own line, formatted with culture. With append
        ''' set, earlier file contents are kept.
        ''' </summary>
        Public Sub WriteVectorToFile(ByVal FileName As String, ByVal culture As System.Globalization.CultureInfo, ByVal append As Boolean)
            Dim FileNumber As Integer
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, If(append, OpenMode.Append, OpenMode.Output))
            For i = 1 To TotalDofs
                PrintLine(FileNumber, LoadOrDispl(i).ToString(culture))
            Next
            FileClose(FileNumber)
        End Sub

        ''' <summary>
        ''' Copies the loads into a one-row array (a single right-hand side) and runs MathDll's
        ''' symmetric PARDISO solve, then raises any reported error. The solution is written back
        ''' over the loads. Systems with more than 30000 dofs force a garbage collection first.
        ''' </summary>
        Public Sub Solve(ByVal tempFolder As String)
            If TotalDofs > 30000 Then
                GC.Collect()
            End If
            Dim Ierror As Integer
            Dim solutions(0, TotalDofs - 1) As Double
            Dim loads(0, TotalDofs - 1) As Double
            For idof = 1 To TotalDofs
                loads(0, idof - 1) = LoadOrDispl(idof)
            Next
            ' tempFolder is concatenated directly, so it needs its own trailing separator.
            Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_PATH", tempFolder & "Solver_OOC")
            MathDll.PardisoSymmetric(TotalDofs, a, ia, ja, 1, loads, solutions, Ierror)
            MathDll.ThrowPardisoError(Ierror)
            For idof = 1 To TotalDofs
                LoadOrDispl(idof) = solutions(0, idof - 1)
            Next
        End Sub

        ''' <summary>
        ''' Substitutes the constraint Cc·u_c + Σ Ct·u_t = b, that is u_c = b/Cc + Σ s_t·u_t with
        ''' s_t = −Ct/Cc. Each retained row gains s_t times the condensed row and load. The constant
        ''' b/Cc then moves to the right-hand side, and the condensed row and column are replaced by
        ''' 1·u_c = b/Cc. Example: u_c − 2·u_t = 3 gives s_t = 2, and the solve returns u_c = 3.
        ''' </summary>
        Public Sub ApplyMpc(ByVal mpc As MpcLowLevel, ByVal dofMeaningProvider As IDofKnower)

            Dim condensed = dofMeaningProvider.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
            If (condensed > 0) Then
                For Each term In mpc.RetainedTerms
                    Dim scaleTerm As Double
                    Dim termDoF As Integer
                    'get out the term scale multiplier and the global dof associated with it
                    scaleTerm = -term.Value / mpc.CondensedTerm.Value
                    termDoF = dofMeaningProvider.GetGlobalDof(term.NodeId, term.Dof)
                    If termDoF > 0 Then
                        ' sparseRow1 addresses the retained dof's row and sparseRow2 the condensed
                        ' row, both over the shared CSR arrays.
                        Dim sparseRow1 As SparseRow = New SparseRow(ia, ja, a, ColumnLinks2(termDoF).Keys, AddressOf MatrixSearch, termDoF)
                        Dim sparseRow2 As SparseRow = New SparseRow(ia, ja, a, ColumnLinks2(condensed).Keys, AddressOf MatrixSearch, condensed)
                        For i As Integer = 0 To sparseRow2.Count - 1
                            Dim oneCol As Integer = sparseRow2.GlobalDofs(i)
                            Dim locs As Integer = sparseRow1.Search(oneCol)
                            ' Row t gains s_t times row c, column by column. The slots reserved by
                            ' AddMpcToNonZeroStructure are what Search relies on to find each
                            ' column.
                            sparseRow1.Values(locs) += sparseRow2.Values(i) * scaleTerm
                        Next

                        Dim locCol As Integer = sparseRow2.Search(termDoF)
                        Dim locCon As Integer = sparseRow2.Search(condensed)
                        'just do the terms involving condensed terms once as that appears many times
                        Dim sameCols As Double = sparseRow2.Values(locCol) + sparseRow2.Values(locCon) * scaleTerm
                        Dim locRetain As Integer = sparseRow1.Search(termDoF)
                        ' Together with the loop above, this adds 2·s_t·K(c,t) + s_t²·K(c,c) to
                        ' the diagonal K(t,t), which accounts for substituting the column as well
                        ' as the row.
                        sparseRow1.Values(locRetain) += sameCols * scaleTerm
                        sparseRow1.Store()

                        'now do the stuff with the right hand side of MPC
                        LoadOrDispl(termDoF) += LoadOrDispl(condensed) * scaleTerm
                    End If
                Next
                ' b/Cc is the part of u_c fixed by the constant, and its effect on every other
                ' equation moves to the right-hand side.
                Dim scaleColumn = mpc.Constant / mpc.CondensedTerm.Value
                'subtract the column multiplied by the rhs of the mpc from the load vector
                For i As Integer = ia(condensed - 1) To ia(condensed) - 1
                    LoadOrDispl(ja(i - 1)) -= a(i - 1) * scaleColumn
                Next
                'then zero the column
                For i As Integer = ia(condensed - 1) To ia(condensed) - 1
                    a(i - 1) = 0
                Next
                'also zero the row
                For Each c In ColumnLinks2(condensed).Keys
                    ' Rows above the condensed dof are reached through ColumnLinks2, because their
                    ' entries lie in those rows' own ranges.
                    LoadOrDispl(c) -= Me(c, condensed) * scaleColumn
                    Me(c, condensed) = 0
                Next
                'then set up the last equation for the condensed dof
                LoadOrDispl(condensed) = scaleColumn
                'finally, change the diagonal of the matrix to 1 for the condensed term so
                'we solve for it.
                Me(condensed, condensed) = 1
            End If
        End Sub

        ''' <summary>
        ''' Recovers u_c = (b − Σ Ct·u_t)/Cc from the solved retained values, so it is only
        ''' meaningful after Solve.
        ''' </summary>
        Public Sub UnApplyMpc(ByVal mpc As MpcLowLevel, ByVal dofMeaningProvider As IDofKnower)
            Dim value As Double
            Dim col As Integer
            'first get the original value of the condensed term
            value = mpc.Constant
            For Each term In mpc.RetainedTerms
                col = dofMeaningProvider.GetGlobalDof(term.NodeId, term.Dof)
                If (col > 0) Then
                    value -= LoadOrDispl(col) * term.Value
                End If
            Next
            col = dofMeaningProvider.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
            If (col > 0) Then
                LoadOrDispl(col) = value / mpc.CondensedTerm.Value
            End If
        End Sub

        ''' <summary>
        ''' globalDof must lie in 1..TotalDofs.
        ''' </summary>
        Public Sub AddLoad(ByVal globalDof As Integer, ByVal value As Double)
            LoadOrDispl(globalDof) += value
        End Sub

        Public Function MatrixVectorMultiply(ByVal vector() As Double) As Double()
            ' result has the same bounds as vector, including its spare trailing slot.
            Dim result(UBound(vector)) As Double
            MathDll.SparseMatrixVectorMultiply(TotalDofs, a, ia, ja, vector, result)
            Return result
        End Function

        Public Sub AddMatrix(ByVal otherMatrix As EquationsKuEqualsF, ByVal constantMultiple As Double)
            For i = 1 To TotalDofs
                For j = ia(i - 1) To ia(i) - 1
                    a(j - 1) += otherMatrix.a(j - 1) * constantMultiple
                Next
            Next
        End Sub

        Public Sub AddMatrixTimesOtherMatrix(ByVal otherMatrix As EquationsKuEqualsF, ByVal factors As EquationsKuEqualsF)
            For i = 1 To TotalDofs
                For j = ia(i - 1) To ia(i) - 1
                    a(j - 1) += otherMatrix.a(j - 1) * factors.a(j - 1)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Sizes the load vector and link lists for numberOfDofs, with index 0 unused, and seeds
        ''' every diagonal. As a result each row keeps at least one stored entry, and ApplyMpc can
        ''' always set the condensed diagonal to 1.
        ''' </summary>
        Public Sub StartDefiningNonZeros(ByVal numberOfDofs As Integer)
            TotalDofs = numberOfDofs
            ReDim LoadOrDispl(TotalDofs)
            ReDim DofLinks2(TotalDofs)
            For i = 1 To TotalDofs
                DofLinks2(i) = New SortedList(Of Integer, Integer)
            Next
            'put the diagonals on the matrix
            For i = 1 To TotalDofs
                DofLinks2(i)(i) = 0
            Next

            ReDim ColumnLinks2(TotalDofs)
            For i = 1 To TotalDofs
                ColumnLinks2(i) = New SortedList(Of Integer, Integer)
            Next
        End Sub

        ''' <summary>
        ''' Only the upper-triangle order is recorded; a call with col &lt; row does nothing, so
        ''' callers mark both orders.
        ''' </summary>
        Public Sub SetNonZeroInStructure(ByVal globalDofRow As Integer, ByVal globalDofCol As Integer)
            If (globalDofCol >= globalDofRow) Then
                DofLinks2(globalDofRow)(globalDofCol) = 0
                ColumnLinks2(globalDofCol)(globalDofRow) = 0
            End If
        End Sub

        ''' <summary>
        ''' Returns every dof coupled to globalDof: the columns of its upper row plus the rows
        ''' linking into its column. The dof itself can appear twice, and non-positive input gives
        ''' an empty list.
        ''' </summary>
        Public Function GetLinkedDofs(ByVal globalDof As Integer) As IEnumerable(Of Integer)
            Dim list As New List(Of Integer)
            If (globalDof > 0) Then
                list.AddRange(DofLinks2(globalDof).Keys)
                list.AddRange(ColumnLinks2(globalDof).Keys)
            End If
            Return list
        End Function

        ''' <summary>
        ''' Turns the sorted links into CSR arrays, with columns ascending within each row as the
        ''' binary search needs, and a starts zeroed. Example: row 1 links {1, 2} and row 2 links
        ''' {2} give ia = 1, 3, 4 and ja = 1, 2, 2.
        ''' </summary>
        Public Sub AllocateMatrix()
            Dim startDof As Integer
            Dim sizeval As Integer
            Dim i As Integer
            Dim j As Integer
            ' Get total number of colum entries in the
            ' matrix to be built
            sizeval = 0
            For i = 1 To TotalDofs
                sizeval += DofLinks2(i).Count
            Next i
            ReDim a(sizeval - 1)
            ReDim ja(sizeval - 1)
            ReDim ia(TotalDofs)
            'loop over the node numbers number all the
            'dofs consecutively in ascending order
            startDof = 1
            For j = 1 To TotalDofs
                ia(j - 1) = startDof
                For Each keyCol In DofLinks2(j).Keys
                    ja(startDof - 1) = keyCol
                    startDof += 1
                Next
            Next j
            ' End marker, so that the last row's range ia(TotalDofs−1)..ia(TotalDofs)−1 is
            ' defined.
            ia(TotalDofs) = sizeval + 1
        End Sub

    End Class
End Class
