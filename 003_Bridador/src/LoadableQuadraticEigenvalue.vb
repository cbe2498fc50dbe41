''' <summary>
''' Assembles and solves a complex unsymmetric eigenproblem for pressure-only models by giving every
''' node's pressure dof a partner auxiliary dof, keyed by PointLoad.PointLoadType.MaxTypes. Element
''' stiffness enters as an identity coupling from each pressure dof to its node's auxiliary dof plus
''' the negated stiffness in the auxiliary rows. Damping enters as negated complex blocks between
''' auxiliary dofs, and mass as an identity on pressure dofs plus the element mass between auxiliary
''' dofs. Callers register dofs, move MPC-condensed dofs to the end, build the sparsity pattern,
''' allocate, assemble, apply MPCs and call Solve, then read results per node and mode. DofKnower
''' and Equations are the state that every step reads or changes.
''' </summary>
Class LoadableQuadraticEigenvalue : Implements ILoadable
    ''' <summary>
    ''' Holds the stiffness and mass matrices with their sparsity and, after Solve, the eigenvalues
    ''' and eigenvectors; ResetStructure does not replace it.
    ''' </summary>
    Private Equations As EquationsEigenvalueComplexUnsymmetric
    Private _NumberOfNodes As Integer
    Private _NumberOfModes As Integer
    ''' <summary>
    ''' Maps (node, dof type) to global equation numbers; a node's MaxTypes entry is its auxiliary
    ''' equation.
    ''' </summary>
    Private DofKnower As GeneralDofKnower
    Public Sub New(ByVal numberOfNodes As Integer, ByVal numberofModes As Integer, ByVal onlyPressureDof As Boolean)
        ' Only pressure-only models are supported, so any other request fails at construction.
        If Not onlyPressureDof Then Throw New Exception("E308616")
        _NumberOfNodes = numberOfNodes
        _NumberOfModes = numberofModes
        Equations = New EquationsEigenvalueComplexUnsymmetric(numberofModes)
        DofKnower = New GeneralDofKnower(numberOfNodes)
    End Sub
    ''' <summary>
    ''' Discards all dof registrations and MPC reordering by building a new DofKnower, while
    ''' Equations stays as it is, so AddDof and the later structure steps must be run again.
    ''' </summary>
    Public Sub ResetStructure()
        DofKnower = New GeneralDofKnower(_NumberOfNodes)
    End Sub
    ''' <summary>
    ''' The node's auxiliary MaxTypes dof is requested on every call, so every registered pressure
    ''' dof has a partner equation in the first-order system.
    ''' </summary>
    Public Sub AddDof(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType)
        DofKnower.AddDof(nodeId, dof)
        DofKnower.AddDof(nodeId, PointLoad.PointLoadType.MaxTypes)
    End Sub
    ''' <summary>
    ''' Moves each condensed dof and its node's auxiliary dof to the end of the numbering, so both
    ''' lie past LastUnmovedGlobalDof and are cut off by ShrinkMatrices in Solve; the pattern uses
    ''' whatever numbering exists when it is built.
    ''' </summary>
    Public Sub AddMpcsToDofOrdering(ByVal mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc In mpcs
            DofKnower.MoveDOFToEnd(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
            DofKnower.MoveDOFToEnd(mpc.CondensedTerm.NodeId, PointLoad.PointLoadType.MaxTypes)
        Next
    End Sub
    Public Sub ApplyMpcs(ByVal mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc In mpcs
            ' Only MPCs with no retained terms are accepted here; the first one with retained
            ' terms stops the loop with an exception.
            If mpc.NumberOfRetainedTerms > 0 Then Throw New Exception("E116242")
            Equations.ApplyMpc(mpc, DofKnower)
        Next
    End Sub
    Public Sub UnApplyMpcs(ByVal mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc In mpcs
            ' Reverses ApplyMpcs under the same restriction and with the current dof numbering.
            If mpc.NumberOfRetainedTerms > 0 Then Throw New Exception("E116242")
            Equations.UnApplyMpc(mpc, DofKnower)
        Next
    End Sub
    Public Sub AddElementsToStructure(ByVal elements As IEnumerable(Of IElementForSolver))
        For Each element In elements
            AddElementToNonZeroStructure(element)
        Next
    End Sub
    ''' <summary>
    ''' Sizes the pattern to DofKnower.NumberOfDofs, so every AddDof call must come first; element
    ''' and MPC entries follow, then AllocateMatrix.
    ''' </summary>
    Public Sub StartDefiningNonZeros()
        Equations.StartDefiningNonZeros(DofKnower.NumberOfDofs)
    End Sub
    ''' <summary>
    ''' Reserves every entry the Apply methods can write for this element: for each node j and each
    ''' dof d on it, (d, aux_j) in stiffness and (d, d) in mass; for every node pair j, l, (aux_j,
    ''' d_l) and (aux_j, aux_l) in stiffness and (aux_j, aux_l) in mass.
    ''' </summary>
    Private Sub AddElementToNonZeroStructure(ByRef element As IElementForSolver)
        Dim idof As Integer
        Dim jdof As Integer
        Dim kdof As Integer
        Dim ldof As Integer
        ' Indexed 1 to Etype to match element.Links; slot 0 is never filled.
        Dim DOFsOnNode(0 To element.Etype) As List(Of Integer)
        For i = 1 To element.Etype
            DOFsOnNode(i) = New List(Of Integer)
            Dim node = element.Links(i)
            ' Global numbers are looked up once per node here so the nested loops below reuse
            ' them.
            For Each dof In DofKnower.DofsOnNode(node)
                DOFsOnNode(i).Add(DofKnower.GetGlobalDof(node, dof))
            Next
        Next
        Dim globalIDs(0 To element.Etype) As Integer
        For i = 1 To element.Etype
            Dim node = element.Links(i)
            globalIDs(i) = DofKnower.GetGlobalDof(node, PointLoad.PointLoadType.MaxTypes)
        Next
        For j = 1 To element.Etype
            For Each idof In DOFsOnNode(j)
                jdof = globalIDs(j)
                Equations.SetNonZeroInStructureStiffness(idof, jdof)
                Equations.MassMatrix.SetNonZeroInStructure(idof, idof)
                For l = 1 To element.Etype
                    For Each kdof In DOFsOnNode(l)
                        ldof = globalIDs(l)
                        Equations.SetNonZeroInStructureStiffness(jdof, kdof)   '' loads
                        Equations.SetNonZeroInStructureStiffness(jdof, ldof)   '' energy
                        Equations.MassMatrix.SetNonZeroInStructure(jdof, ldof)
                    Next
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Only MPCs with retained terms add entries. Pairs are gathered in a dictionary of
    ''' dictionaries used as a set, so a pair reached from several terms is written once, and each
    ''' pair is then entered both ways in stiffness and mass.
    ''' </summary>
    Public Sub AddMpcToNonZeroStructure(ByVal mpc As MpcLowLevel)
        If mpc.NumberOfRetainedTerms > 0 Then
            Dim nzEqn As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
            ' Every equation already coupled to the condensed dof gains a coupling to each
            ' retained dof.
            For Each link In Equations.GetLinkedDofs(DofKnower.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof))
                For Each retainedTerm In mpc.RetainedTerms
                    If Not nzEqn.ContainsKey(link) Then nzEqn.Item(link) = New Dictionary(Of Integer, Integer)
                    nzEqn.Item(link).Item(DofKnower.GetGlobalDof(retainedTerm.NodeId, retainedTerm.Dof)) = 0
                Next
            Next
            For Each retainedTerm1 In mpc.RetainedTerms
                Dim row As Integer = DofKnower.GetGlobalDof(retainedTerm1.NodeId, retainedTerm1.Dof)
                ' Retained dofs whose global number is not positive are skipped both as rows and
                ' as columns.
                If row > 0 Then
                    If Not nzEqn.ContainsKey(row) Then nzEqn.Item(row) = New Dictionary(Of Integer, Integer)
                    For Each retainedTerm2 In mpc.RetainedTerms
                        Dim col As Integer = DofKnower.GetGlobalDof(retainedTerm2.NodeId, retainedTerm2.Dof)
                        If col > 0 Then
                            nzEqn.Item(row).Item(col) = 0
                        End If
                    Next
                End If
            Next
            For Each nzrow In nzEqn.Keys
                For Each nzcol In nzEqn(nzrow).Keys
                    Equations.SetNonZeroInStructureStiffness(nzrow, nzcol)
                    Equations.SetNonZeroInStructureStiffness(nzcol, nzrow)
                    Equations.MassMatrix.SetNonZeroInStructure(nzrow, nzcol)
                    Equations.MassMatrix.SetNonZeroInStructure(nzcol, nzrow)
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Call after all pattern entries are set; the Apply methods write into this storage.
    ''' </summary>
    Public Sub AllocateMatrix()
        Equations.AllocateMatrix()
    End Sub
    ''' <summary>
    ''' Point loads are ignored; the body does nothing.
    ''' </summary>
    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double) Implements ILoadable.ApplyLoad
    End Sub
    ''' <summary>
    ''' Assigns 1 at (pressure dof, same node's auxiliary dof); because it is an assignment,
    ''' repeating it for each jgln does not add up. Adds the negated element stiffness at (auxiliary
    ''' of node igln, dof of node jgln). For example, a value of 4 between node 1 and node 2 adds -4
    ''' at (a1, p2).
    ''' </summary>
    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix  '' real matrix
        Dim idof As Integer
        Dim jdof As Integer
        Dim kdof As Integer
        Dim ldof As Integer
        Dim mdof As Integer
        Dim k As New MathDll.MKL_Complex16
        k.real = 1
        Dim kij As New MathDll.MKL_Complex16
        For igln = 1 To matrix.NumberOfNodes
            For jgln = 1 To matrix.NumberOfNodes
                For idofoln = 1 To matrix.DofsPerNode
                    ' Local element-matrix index is node-major: with DofsPerNode = 2, node 3 dof 1
                    ' is (3-1)*2+1 = 5.
                    idof = (igln - 1) * matrix.DofsPerNode + idofoln
                    jdof = DofKnower.GetGlobalDof(matrix.GlobalNode(igln), matrix.Dof(idofoln))
                    kdof = DofKnower.GetGlobalDof(matrix.GlobalNode(igln), PointLoad.PointLoadType.MaxTypes)
                    Equations.Stiffness(jdof, kdof) = k
                    For ldofoln = 1 To matrix.DofsPerNode
                        ldof = (jgln - 1) * matrix.DofsPerNode + ldofoln
                        mdof = DofKnower.GetGlobalDof(matrix.GlobalNode(jgln), matrix.Dof(ldofoln))
                        Dim gdof = DofKnower.GetGlobalDof(matrix.GlobalNode(jgln), PointLoad.PointLoadType.MaxTypes)
                        kij.real = -matrix.ValueByIndex(idof, ldof)
                        Equations.Stiffness(kdof, mdof) += kij     '' stiffness
                    Next
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Assigns 1 on each pressure dof's diagonal and accumulates the element mass, without a sign
    ''' change, at (auxiliary of igln, auxiliary of jgln).
    ''' </summary>
    Public Sub ApplyMassMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
        Dim idof As Integer
        Dim jdof As Integer
        Dim kdof As Integer
        Dim ldof As Integer
        Dim mdof As Integer
        Dim k As New MathDll.MKL_Complex16
        k.real = 1
        Dim kij As New MathDll.MKL_Complex16
        For igln = 1 To matrix.NumberOfNodes
            For jgln = 1 To matrix.NumberOfNodes
                For idofoln = 1 To matrix.DofsPerNode
                    idof = (igln - 1) * matrix.DofsPerNode + idofoln
                    jdof = DofKnower.GetGlobalDof(matrix.GlobalNode(igln), matrix.Dof(idofoln))
                    kdof = DofKnower.GetGlobalDof(matrix.GlobalNode(igln), PointLoad.PointLoadType.MaxTypes)
                    Equations.MassMatrix(jdof, jdof) = k
                    For ldofoln = 1 To matrix.DofsPerNode
                        ldof = (jgln - 1) * matrix.DofsPerNode + ldofoln
                        Dim dj = DofKnower.GetGlobalDof(matrix.GlobalNode(jgln), matrix.Dof(ldofoln))
                        mdof = DofKnower.GetGlobalDof(matrix.GlobalNode(jgln), PointLoad.PointLoadType.MaxTypes)
                        kij.real = matrix.ValueByIndex(idof, ldof)
                        Equations.MassMatrix(kdof, mdof) += kij
                    Next
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Adds the negated complex damping to the stiffness between the auxiliary dofs of the two
    ''' nodes. The real part comes from the ElementMatrix and the imaginary part from the
    ''' LittleMatrix at the same node-major local index. Both targets depend only on the nodes, so
    ''' with several dofs per node all their pairs sum into one entry.
    ''' </summary>
    Public Sub ApplyDampingMatrix(ByVal matrixReal As ElementMatrix, ByVal matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix
        Dim idof As Integer
        Dim jdof As Integer
        Dim kdof As Integer
        Dim ldof As Integer
        For igln = 1 To matrixReal.NumberOfNodes
            For jgln = 1 To matrixReal.NumberOfNodes
                For idofoln = 1 To matrixReal.DofsPerNode
                    idof = (igln - 1) * matrixReal.DofsPerNode + idofoln
                    jdof = DofKnower.GetGlobalDof(matrixReal.GlobalNode(igln), PointLoad.PointLoadType.MaxTypes)
                    For ldofoln = 1 To matrixReal.DofsPerNode
                        ldof = (jgln - 1) * matrixReal.DofsPerNode + ldofoln
                        kdof = DofKnower.GetGlobalDof(matrixReal.GlobalNode(jgln), PointLoad.PointLoadType.MaxTypes)
                        Dim k As New MathDll.MKL_Complex16
                        k.real = -matrixReal.ValueByIndex(idof, ldof)      '' real part with a '-'
                        k.imag = -matrixImag(idof, ldof)   '' imag part with a '-'
                        Equations.Stiffness(jdof, kdof) += k
                    Next
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' A negative equation number means the dof has no equation; a fixed large value is then
    ''' returned instead of reading the eigenvector.
    ''' </summary>
    Public Function EigenVectorReal(ByVal nodeID As Integer, ByVal dof As PointLoad.PointLoadType, ByVal mode As Integer) As Double
        Dim eqn = DofKnower.GetGlobalDof(nodeID, dof)
        If eqn >= 0 Then
            Return Equations.EigenVectorReal(eqn, mode)
        Else
            Return 1.0633823966279327E+37
        End If
    End Function
    ''' <summary>
    ''' Same lookup as EigenVectorReal, for the imaginary part.
    ''' </summary>
    Public Function EigenVectorImag(ByVal nodeID As Integer, ByVal dof As PointLoad.PointLoadType, ByVal mode As Integer) As Double
        Dim eqn = DofKnower.GetGlobalDof(nodeID, dof)
        If eqn >= 0 Then
            Return Equations.EigenVectorImag(eqn, mode)
        Else
            Return 1.0633823966279327E+37
        End If
    End Function
    ''' <summary>
    ''' Copies the mode's real eigenvector in global order, from 1 to TotalDOFs. Solve restores
    ''' TotalDOFs afterwards, so the copy also spans the dofs that ShrinkMatrices removed.
    ''' </summary>
    Public Function EigenVectorRealCopy(ByVal mode As Integer) As GlobalVector
        Dim gv = New GlobalVector(DofKnower)
        For i = 1 To Equations.TotalDOFs
            gv.AddValue(Equations.EigenVectorReal(i, mode))
        Next
        Return gv
    End Function
    ''' <summary>
    ''' Imaginary counterpart of EigenVectorRealCopy, with the same 1-to-TotalDOFs range.
    ''' </summary>
    Public Function EigenVectorImagCopy(ByVal mode As Integer) As GlobalVector
        Dim gv = New GlobalVector(DofKnower)
        For i = 1 To Equations.TotalDOFs
            gv.AddValue(Equations.EigenVectorImag(i, mode))
        Next
        Return gv
    End Function
    Public ReadOnly Property ActualNumberOfModes() As Integer
        Get
            ' Count read from Equations, separate from the _NumberOfModes requested at
            ' construction.
            Return Equations.ActualNumberOfEigenVectors
        End Get
    End Property
    Default Public ReadOnly Property EigenValue(ByVal modeNo As Integer) As MathDll.MKL_Complex16
        Get
            ' The arrays are sized 0 to _NumberOfModes in Solve, so a mode number above that
            ' throws.
            If modeNo <= Equations.EigenValuesReal.GetUpperBound(0) Then
                Return New MathDll.MKL_Complex16 With {.real = Equations.EigenValuesReal(modeNo), .imag = Equations.EigenValuesImag(modeNo)}
            End If
            Throw New Exception("E126956")
        End Get
    End Property
    ''' <summary>
    ''' Result arrays are sized on the full TotalDOFs before ShrinkMatrices drops the moved dofs.
    ''' Exports write the shrunk matrices, and TotalDOFs is restored after solving so eigenvector
    ''' reads cover the full numbering.
    ''' </summary>
    Public Sub Solve(ByVal progress As SolverProgressWindow, ByVal tempFolder As String, ByVal selectionProperties As SelectionPropertyCollection, ByVal userPathify As DelegateStringToString)
        Try
            Equations.EigenValuesReal = New Double(0 To _NumberOfModes) {}
            Equations.EigenValuesImag = New Double(0 To _NumberOfModes) {}
            Equations.EigenvectorsReal = New Double(0 To Equations.TotalDOFs, 0 To _NumberOfModes) {}
            Equations.EigenvectorsImag = New Double(0 To Equations.TotalDOFs, 0 To _NumberOfModes) {}
        Catch ex As OutOfMemoryException
            ' A failed allocation becomes a SolverException that reports the mode count.
            Throw New SolverException("Too many modes (" & _NumberOfModes & ").")
        End Try
        Dim totaloriginaldofs = Equations.TotalDOFs
        ' Dofs past LastUnmovedGlobalDof, which AddMpcsToDofOrdering moved, are dropped before
        ' solving.
        Equations.ShrinkMatrices(DofKnower.LastUnmovedGlobalDof)
        For Each exporter In selectionProperties.UnsuppressedItems(Of spExportStiffnessMatrix)()
            Dim f = userPathify.Invoke(exporter.Path)
            progress.AddMessage("Writing stiffness matrix to file " & f)
            ' A failed matrix export is reported and the solve goes on.
            Try
                Equations.WriteStiffnessMatrixToFile(f, exporter)
            Catch ex As Exception
                progress.AddMessage("Error writing to file")
            End Try
        Next
        For Each exporter In selectionProperties.UnsuppressedItems(Of spExportMassMatrix)()
            Dim f = userPathify.Invoke(exporter.Path)
            progress.AddMessage("Writing mass matrix to file " & f)
            Try
                Equations.WriteMassMatrixToFile(f, exporter)
            Catch ex As Exception
                progress.AddMessage("Error writing to file")
            End Try
        Next
        For Each exporter In selectionProperties.UnsuppressedItems(Of spExportDofOrdering)()
            ' Dof-ordering writes are not wrapped in a Try here.
            DofKnower.WriteDofRenumberingToFile(userPathify.Invoke(exporter.Path), progress, exporter.Culture, True)
        Next
        Equations.Solve(tempFolder)
        ' Restores the full count so EigenVectorRealCopy and EigenVectorImagCopy span every dof.
        Equations.TotalDOFs = totaloriginaldofs
    End Sub
    Public Sub ApplyNodeTransform(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean) Implements ILoadable.ApplyNodeTransform
        ' Node transforms are not supported, so every call fails.
        Throw New Exception("E280862")
    End Sub
End Class
