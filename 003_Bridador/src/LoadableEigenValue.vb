''' <summary>
''' Assembles and solves an eigenvalue problem through the loadable and dof-numbering interfaces. It
''' owns an EquationsEigenvalue, which holds the stiffness, mass and eigen results, and a
''' GeneralDofKnower, which maps node/dof pairs to global equation numbers. The work runs in stages:
''' the dofs are numbered, StartDefiningNonZeros sizes the system from that count, and the non-zero
''' pattern is filled from elements, MPCs and cyclic pairs. The matrix is then allocated, and
''' element stiffness and mass blocks are added by global dof. Solve trims and optionally exports
''' the matrices, then runs the solver, and the results are read per node and dof or copied into
''' GlobalVectors. Loads and damping are ignored.
''' </summary>
Friend Class LoadableEigenValue
    Implements ILoadable
    Implements IDofKnower
    ''' <summary>
    ''' Holds the sparse stiffness and mass matrices, the non-zero structure and the eigenvalues and
    ''' eigenvectors after Solve.
    ''' </summary>
    Private Equations As EquationsEigenvalue
    Private _NumberOfNodes As Integer
    ''' <summary>
    ''' When True, the imaginary stiffness and mass parts are transformed and imaginary eigenvectors
    ''' are allocated; otherwise only the real parts are touched.
    ''' </summary>
    Private Complex As Boolean
    Private _NumberOfModes As Integer
    ''' <summary>
    ''' Shared by every lookup in this class and passed into the MPC and GlobalVector calls, so
    ''' replacing it in ResetStructure discards all numbering done so far.
    ''' </summary>
    Private DofKnower As GeneralDofKnower
    Public Sub New(numberOfNodes As Integer, numberofModes As Integer, complex As Boolean)
        _NumberOfNodes = numberOfNodes
        Me.Complex = complex
        _NumberOfModes = numberofModes
        ' The node count is given only to the dof knower, while the equations object gets the mode
        ' count and the complex flag.
        Equations = New EquationsEigenvalue(numberofModes, complex)
        DofKnower = New GeneralDofKnower(numberOfNodes)
    End Sub
    Private Function GetGlobalDof(nodeId As Integer, dof As PointLoad.PointLoadType) As Integer Implements IDofKnower.GetGlobalDof
        Return DofKnower.GetGlobalDof(nodeId, dof)
    End Function
    Public Function GetDof(globaldof As Integer) As PointLoad.PointLoadType Implements IDofKnower.GetDof
        Return DofKnower.GetDof(globaldof)
    End Function
    Public Function GetNodeId(globaldof As Integer) As Integer Implements IDofKnower.GetNodeId
        Return DofKnower.GetNodeId(globaldof)
    End Function
    Public Sub ResetStructure()
        ' Starts a fresh numbering with no dofs. AddDof has to be called again before
        ' StartDefiningNonZeros, or the system is sized from an empty count.
        DofKnower = New GeneralDofKnower(_NumberOfNodes)
    End Sub
    Public Sub AddDof(nodeId As Integer, dof As PointLoad.PointLoadType)
        DofKnower.AddDof(nodeId, dof)
    End Sub
    Public Sub MoveDOFToEnd(nodeId As Integer, dof As PointLoad.PointLoadType)
        DofKnower.MoveDOFToEnd(nodeId, dof)
    End Sub

    ''' <summary>
    ''' Each MPC's condensed dof is sent to the end of the numbering; Solve later shrinks the
    ''' matrices to DofKnower.LastUnmovedGlobalDof.
    ''' </summary>
    Public Sub AddMpcsToDofOrdering(mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc As MpcLowLevel In mpcs
            MoveDOFToEnd(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
        Next
    End Sub
    Public Sub ApplyMpcs(mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc As MpcLowLevel In mpcs
            ' Each MPC is applied in the order given, using the current numbering to find its
            ' global rows.
            Equations.ApplyMpc(mpc, DofKnower)
        Next
    End Sub
    Public Sub UnApplyMpcs(mpcs As IEnumerable(Of MpcLowLevel))
        For Each mpc As MpcLowLevel In mpcs
            Equations.UnApplyMpc(mpc, DofKnower)
        Next
    End Sub
    ''' <summary>
    ''' Reserves structure for a cyclic link without adding coefficients. Every dof on the slave
    ''' node becomes a condensed term whose retained terms are all dofs on the master node, each
    ''' with value 0. Only the sparsity pattern is affected.
    ''' </summary>
    Public Sub AddCyclicPairToNonZeroStructure(masterNode As Integer, masterDof As PointLoad.PointLoadType, slaveNode As Integer, slaveDof As PointLoad.PointLoadType)
        For Each slaveDof In DofKnower.DofsOnNode(slaveNode)
            Dim extendedMpc As New MpcLowLevel(False)
            extendedMpc.CondensedTerm = New NodeDofValue(slaveNode, slaveDof, 0)
            For Each masterDof In DofKnower.DofsOnNode(masterNode)
                extendedMpc.AddRetainedTerm(New NodeDofValue(masterNode, masterDof, 0))
            Next
            ' The zero-valued MPC is used only to widen the non-zero pattern and is not kept or
            ' applied.
            AddMpcToNonZeroStructure(extendedMpc)
        Next
    End Sub
    Public Sub AddElementsToStructure(elements As IEnumerable(Of IElementForSolver))
        For Each element In elements
            AddElementToNonZeroStructure(element)
        Next
    End Sub
    Public Sub StartDefiningNonZeros()
        ' The system size is taken from the dof knower at this moment, so dofs added afterwards
        ' are not counted.
        Equations.StartDefiningNonZeros(DofKnower.NumberOfDofs)
    End Sub
    ''' <summary>
    ''' Marks a full dense block for the element. The global dofs of each linked node are gathered,
    ''' and then every pair among all of them is set. For example, a 2-node element with 3 dofs per
    ''' node gives 6 global dofs and 36 marked entries.
    ''' </summary>
    Private Sub AddElementToNonZeroStructure(ByRef element As IElementForSolver)
        Dim i, j As Integer
        ' Sized by element.Etype and indexed from 1, with one list of global dofs per linked node.
        Dim mdofs(element.Etype) As List(Of Integer)
        For elpart = 1 To element.Etype
            mdofs(elpart) = New List(Of Integer)
            Dim node As Integer = element.Links(elpart)
            For Each dof In DofKnower.DofsOnNode(node)
                mdofs(elpart).Add(GetGlobalDof(node, dof))
            Next
        Next
        For elpart1 = 1 To element.Etype
            For Each i In mdofs(elpart1)
                For elpart2 = 1 To element.Etype
                    For Each j In mdofs(elpart2)
                        Equations.SetNonZeroInStructure(i, j)
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds the fill-in that condensing an MPC creates. Rows already linked to the condensed dof
    ''' get every retained column, and the retained dofs get each other. With linked rows {4,7} and
    ''' retained columns {10,11}, entries for 4, 7, 10 and 11 against 10 and 11 are set both ways.
    ''' The nested dictionaries serve as sets, so repeated pairs are set once per key.
    ''' </summary>
    Public Sub AddMpcToNonZeroStructure(mpc As MpcLowLevel)
        ' An MPC with no retained terms adds no structure.
        If mpc.NumberOfRetainedTerms > 0 Then
            Dim nz As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
            For Each slave In Equations.GetLinkedDofs(DofKnower.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof))
                For Each mt In mpc.RetainedTerms
                    If Not nz.ContainsKey(slave) Then nz(slave) = New Dictionary(Of Integer, Integer)
                    Dim retainedCol As Integer = DofKnower.GetGlobalDof(mt.NodeId, mt.Dof)
                    ' Only retained dofs with a positive global number are entered.
                    If retainedCol > 0 Then nz(slave)(retainedCol) = 0
                Next
            Next

            For Each mt In mpc.RetainedTerms
                Dim col1 As Integer = DofKnower.GetGlobalDof(mt.NodeId, mt.Dof)
                If col1 > 0 Then
                    If Not nz.ContainsKey(col1) Then nz(col1) = New Dictionary(Of Integer, Integer)
                    For Each mt2 In mpc.RetainedTerms
                        Dim col2 As Integer = DofKnower.GetGlobalDof(mt2.NodeId, mt2.Dof)
                        If col2 > 0 Then nz(col1)(col2) = 0
                    Next
                End If
            Next

            ' Every collected pair is written in both orientations so the pattern stays symmetric.
            For Each col In nz.Keys
                For Each row In nz(col).Keys
                    Equations.SetNonZeroInStructure(col, row)
                    Equations.SetNonZeroInStructure(row, col)
                Next
            Next

        End If
    End Sub

    Public Sub AllocateMatrix()
        Equations.AllocateMatrix()
    End Sub
    ''' <summary>
    ''' Couples a slave dof to a master dof with the factor Psi, but only when both have a global
    ''' number; otherwise the call does nothing.
    ''' </summary>
    Public Sub CoupleDof(Psi As Double, masterNode As Integer, masterDof As PointLoad.PointLoadType, slaveNode As Integer, slaveDof As PointLoad.PointLoadType)
        Dim globalDofMaster As Integer = GetGlobalDof(masterNode, masterDof)
        Dim globalDofSlave As Integer = GetGlobalDof(slaveNode, slaveDof)
        If globalDofMaster > -1 And globalDofSlave > -1 Then
            Equations.CoupleDOFCyclic(Psi, globalDofMaster, globalDofSlave)
        End If
    End Sub
    Public Sub ApplyLoad(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double) Implements ILoadable.ApplyLoad
        'No action for eigenvalue problems
    End Sub
    ''' <summary>
    ''' Adds an element stiffness block into the global real stiffness. The local index is
    ''' (node-1)*DofsPerNode+dof, so with 3 dofs per node, node 2 dof 1 maps to local 4. Entries
    ''' whose row or column has a negative global number are dropped.
    ''' </summary>
    Public Sub ApplyStiffnessMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
        Dim lelDof1 As Integer
        Dim lelDof2 As Integer
        Dim gblDof1 As Integer
        Dim gblDof2 As Integer
        For litNode1 = 1 To matrix.NumberOfNodes
            For litNode2 = 1 To matrix.NumberOfNodes
                For litDof1 = 1 To matrix.DofsPerNode
                    lelDof1 = (litNode1 - 1) * matrix.DofsPerNode + litDof1
                    gblDof1 = GetGlobalDof(matrix.GlobalNode(litNode1), matrix.Dof(litDof1))
                    For litDof2 = 1 To matrix.DofsPerNode
                        lelDof2 = (litNode2 - 1) * matrix.DofsPerNode + litDof2
                        gblDof2 = GetGlobalDof(matrix.GlobalNode(litNode2), matrix.Dof(litDof2))
                        If gblDof1 >= 0 And gblDof2 >= 0 Then Equations.StiffnessReal(gblDof1, gblDof2) += matrix.ValueByIndex(lelDof1, lelDof2)
                    Next
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same scatter as ApplyStiffnessMatrix but into the real mass. The inner loop is skipped as
    ''' soon as the row dof has no global number.
    ''' </summary>
    Public Sub ApplyMassMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
        Dim lelDof1 As Integer
        Dim lelDof2 As Integer
        Dim gblDof1 As Integer
        Dim gblDof2 As Integer
        For litNode1 = 1 To matrix.NumberOfNodes
            For litNode2 = 1 To matrix.NumberOfNodes
                For litDof1 = 1 To matrix.DofsPerNode
                    lelDof1 = (litNode1 - 1) * matrix.DofsPerNode + litDof1
                    gblDof1 = GetGlobalDof(matrix.GlobalNode(litNode1), matrix.Dof(litDof1))
                    If gblDof1 >= 0 Then
                        For litDof2 = 1 To matrix.DofsPerNode
                            lelDof2 = (litNode2 - 1) * matrix.DofsPerNode + litDof2
                            gblDof2 = GetGlobalDof(matrix.GlobalNode(litNode2), matrix.Dof(litDof2))
                            If gblDof2 >= 0 Then Equations.MassReal(gblDof1, gblDof2) += matrix.ValueByIndex(lelDof1, lelDof2)
                        Next
                    End If
                Next
            Next
        Next
    End Sub
    Public Sub ApplyDampingMatrix(matrixReal As ElementMatrix, matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix
        'No action for eigenvalue problems
    End Sub
    ''' <summary>
    ''' Reads the real eigenvector component for one node dof and mode. A dof without a global
    ''' number returns the fixed constant instead of a value.
    ''' </summary>
    Public Function EigenVectorReal(nodeID As Integer, dof As PointLoad.PointLoadType, mode As Integer) As Double
        Dim gdof As Integer = GetGlobalDof(nodeID, dof)
        If gdof >= 0 Then Return Equations.EigenVectorReal(gdof, mode) Else Return 1.0633823966279327E+37
    End Function
    Public Function EigenVectorImag(nodeID As Integer, dof As PointLoad.PointLoadType, mode As Integer) As Double
        Dim gdof As Integer = GetGlobalDof(nodeID, dof)
        If gdof >= 0 Then Return Equations.EigenVectorImag(gdof, mode) Else Return 1.0633823966279327E+37
    End Function
    ''' <summary>
    ''' Copies mode 'mode' for global dofs 1 to TotalDOFs, in order, into a new vector tied to the
    ''' current numbering.
    ''' </summary>
    Public Function EigenVectorRealCopy(mode As Integer) As GlobalVector
        Dim returnvalue As New GlobalVector(DofKnower)
        For i = 1 To Equations.TotalDOFs
            returnvalue.AddValue(Equations.EigenVectorReal(i, mode))
        Next
        Return returnvalue
    End Function
    Public Function EigenVectorImagCopy(mode As Integer) As GlobalVector
        Dim returnvalue As New GlobalVector(DofKnower)
        For i = 1 To Equations.TotalDOFs
            returnvalue.AddValue(Equations.EigenVectorImag(i, mode))
        Next
        Return returnvalue
    End Function
    ''' <summary>
    ''' Reports the equations' dof count, which Solve restores after shrinking, rather than the dof
    ''' knower's own count.
    ''' </summary>
    Public ReadOnly Property NumberOfDofs As Integer Implements IDofKnower.NumberOfDofs
        Get
            Return Equations.TotalDOFs
        End Get
    End Property
    Public ReadOnly Property NumberOfModes As Integer
        Get
            Return _NumberOfModes
        End Get
    End Property
    ''' <summary>
    ''' The count the solver actually produced, which can differ from the requested NumberOfModes.
    ''' </summary>
    Public ReadOnly Property ActualNumberOfModes As Integer
        Get
            Return Equations.ActualNumberOfEigenVectors
        End Get
    End Property
    ''' <summary>
    '''  Valid mode numbers are from 1 to <see cref="NumberOfModes"/>
    ''' </summary>
    Default Public ReadOnly Property [EigenValue](modeNo As Integer) As Double
        Get
            ' Only the upper bound is checked. Any modeNo beyond the eigenvalue array throws the
            ' coded exception, and index 0 exists because the array is sized NumberOfModes + 1.
            If modeNo <= Equations.EigenValues.GetUpperBound(0) Then Return Equations.EigenValues(modeNo) Else Throw New Exception("E126956")
        End Get
    End Property
    ''' <summary>
    ''' Collects the global dofs of every coupled slave as dictionary keys; the values are unused,
    ''' and duplicates collapse into one key. That set is then passed to the equations'
    ''' normalisation.
    ''' </summary>
    Public Sub NormalizeEigenVectors(coupledDofs As CoupledDofCollection)
        Dim retainedDofs As New Dictionary(Of Integer, Integer)
        For count = 1 To coupledDofs.Count
            retainedDofs(GetGlobalDof(coupledDofs.SlaveNode(count), coupledDofs.SlaveDof(count))) = 0
        Next
        Equations.NormalizeEigenVectors(retainedDofs)
    End Sub
    Public Sub Solve(SpectralTranslation As Double, progress As SolverProgressWindow, Buckling As Boolean, tempFolder As String, selectionProperties As SelectionPropertyCollection, userPathify As DelegateStringToString)
        Try
            ' The result arrays are declared with upper bounds TotalDOFs and NumberOfModes,
            ' matching the 1-based dof and mode indices used elsewhere. An allocation that runs
            ' out of memory becomes a SolverException naming the mode count.
            Equations.EigenvectorsReal = New Double(Equations.TotalDOFs, NumberOfModes) {}
            Equations.EigenValues = New Double(NumberOfModes) {}
            If Complex Then Equations.EigenvectorsImag = New Double(Equations.TotalDOFs, NumberOfModes) {}
        Catch oe As System.OutOfMemoryException
            Throw New SolverException("Too many modes (" & NumberOfModes & ").")
        End Try

        ' The full dof count is saved because ShrinkMatrices reduces it; it is put back after
        ' solving so NumberOfDofs and the copy methods see the full size again.
        Dim tdofs As Integer = Equations.TotalDOFs
        ' Cuts the system down to the dofs up to LastUnmovedGlobalDof, which leaves out the dofs
        ' moved to the end by AddMpcsToDofOrdering.
        Equations.ShrinkMatrices(DofKnower.LastUnmovedGlobalDof)
        ' Every unsuppressed export request writes the stiffness matrix after shrinking. A write
        ' failure is only reported to the progress window and does not stop the solve.
        For Each iincluded In selectionProperties.UnsuppressedItems(Of spExportStiffnessMatrix)()
            Dim filePath As String = userPathify(iincluded.Path)
            progress.AddMessage("Writing stiffness matrix to file " & filePath)
            Try
                Equations.WriteStiffnessMatrixToFile(filePath, iincluded)
            Catch excep As Exception
                progress.AddMessage("Error writing to file")
            End Try
        Next
        For Each iincluded In selectionProperties.UnsuppressedItems(Of spExportMassMatrix)()
            Dim filePath As String = userPathify(iincluded.Path)
            progress.AddMessage("Writing mass matrix to file " & filePath)
            Try
                Equations.WriteMassMatrixToFile(filePath, iincluded)
            Catch excep As Exception
                progress.AddMessage("Error writing to file")
            End Try
        Next
        ' The dof renumbering is written for each unsuppressed ordering request, with the path
        ' passed through userPathify like the matrix exports.
        For Each spDofOrdering In selectionProperties.UnsuppressedItems(Of spExportDofOrdering)()
            DofKnower.WriteDofRenumberingToFile(userPathify(spDofOrdering.Path), progress, spDofOrdering.Culture, True)
        Next
        ' SpectralTranslation and the buckling flag go straight to the solver.
        Equations.Solve(SpectralTranslation, Buckling, tempFolder, False)
        Equations.TotalDOFs = tdofs
    End Sub
    'Translate selected dofs on a node according to rigid coupling matrix
    Public Sub ApplyNodeTransform(nodeId As Integer, matrix As LittleMatrix, displacements As Boolean) Implements ILoadable.ApplyNodeTransform
        ' The local work arrays are dimensioned 0 to 6 and used from 1, so at most six dofs per
        ' node fit.
        Dim stiffReal(6, 6) As Double
        Dim stiffImag(6, 6) As Double
        Dim massReal(6, 6) As Double
        Dim massImag(6, 6) As Double
        Dim oldDofs(6) As Integer
        Dim newDofs(6) As Integer
        Dim newNrDofs As Integer

        Dim sum As Double
        ' Picks the target dofs on this node that the transform acts on: X, Y and Z, or only X and
        ' Y, for displacements, and all three rotations for rotations. If the needed set is
        ' incomplete, newNrDofs is 0 and the coupling step transforms nothing.
        If displacements Then
            If GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplX) >= 0 And
                GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplY) >= 0 And
                GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplZ) >= 0 Then
                newDofs(1) = GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplX)
                newDofs(2) = GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplY)
                newDofs(3) = GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplZ)
                newNrDofs = 3
            ElseIf GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplX) >= 0 And
                GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplY) >= 0 Then
                newDofs(1) = GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplX)
                newDofs(2) = GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplY)
                newNrDofs = 2
            Else
                newNrDofs = 0
            End If
        Else
            If GetGlobalDof(nodeId, PointLoad.PointLoadType.RotX) >= 0 And
                GetGlobalDof(nodeId, PointLoad.PointLoadType.RotY) >= 0 And
                GetGlobalDof(nodeId, PointLoad.PointLoadType.RotZ) >= 0 Then
                newDofs(1) = GetGlobalDof(nodeId, PointLoad.PointLoadType.RotX)
                newDofs(2) = GetGlobalDof(nodeId, PointLoad.PointLoadType.RotY)
                newDofs(3) = GetGlobalDof(nodeId, PointLoad.PointLoadType.RotZ)
                newNrDofs = 3
            Else
                newNrDofs = 0
            End If
        End If

        ' For every other node, the block coupling its dofs to the node's target dofs is
        ' multiplied on the right by matrix.
        For checkNode = 1 To _NumberOfNodes
            If checkNode <> nodeId Then
                Dim nrolddofs As Integer = 0
                ' The presence of DisplX is taken to mean DisplY is present too, and likewise RotX
                ' implies RotY; the dofs are gathered in the order X, Y, Z, RX, RY, RZ.
                If DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.DisplX) > -1 Then
                    oldDofs(1) = DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.DisplX)
                    oldDofs(2) = DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.DisplY)
                    nrolddofs += 2
                End If
                If DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.DisplZ) > -1 Then
                    nrolddofs += 1 : oldDofs(nrolddofs) = DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.DisplZ)
                End If
                If DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.RotX) > -1 Then
                    nrolddofs += 1 : oldDofs(nrolddofs) = DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.RotX)
                    nrolddofs += 1 : oldDofs(nrolddofs) = DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.RotY)
                End If
                If DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.RotZ) > -1 Then
                    nrolddofs += 1 : oldDofs(nrolddofs) = DofKnower.GetGlobalDof(checkNode, PointLoad.PointLoadType.RotZ)
                End If

                ' The flag is cleared before reading, so a read outside the non-zero structure
                ' during Step 1 stops the reads. In that case the node's block is left unchanged.
                Equations.MatrixElementAbsent = False

                'Step 1
                For i2 = 1 To nrolddofs
                    For j2 = 1 To newNrDofs
                        stiffReal(i2, j2) = Equations.StiffnessReal(oldDofs(i2), newDofs(j2))
                        massReal(i2, j2) = Equations.MassReal(oldDofs(i2), newDofs(j2))
                        If Complex Then
                            stiffImag(i2, j2) = Equations.StiffnessImag(oldDofs(i2), newDofs(j2))
                            massImag(i2, j2) = Equations.MassImag(oldDofs(i2), newDofs(j2))
                        End If
                        If Equations.MatrixElementAbsent Then Exit For
                    Next
                    If Equations.MatrixElementAbsent Then Exit For
                Next

                If Not Equations.MatrixElementAbsent Then
                    'Step 2
                    For i2 = 1 To nrolddofs
                        For j2 = 1 To newNrDofs
                            sum = 0
                            For i3 = 1 To newNrDofs
                                sum += stiffReal(i2, i3) * matrix(i3, j2)
                            Next
                            ' The result is written to both orientations so the real parts remain
                            ' symmetric.
                            Equations.StiffnessReal(oldDofs(i2), newDofs(j2)) = sum
                            Equations.StiffnessReal(newDofs(j2), oldDofs(i2)) = sum

                            sum = 0
                            For i3 = 1 To newNrDofs
                                sum += massReal(i2, i3) * matrix(i3, j2)
                            Next
                            Equations.MassReal(oldDofs(i2), newDofs(j2)) = sum
                            Equations.MassReal(newDofs(j2), oldDofs(i2)) = sum

                            If Complex Then
                                sum = 0
                                For i3 = 1 To newNrDofs
                                    sum += stiffImag(i2, i3) * matrix(i3, j2)
                                Next
                                Equations.StiffnessImag(oldDofs(i2), newDofs(j2)) = sum
                                ' The imaginary part is written with the opposite sign in the
                                ' transposed slot, so the stored block stays Hermitian.
                                Equations.StiffnessImag(newDofs(j2), oldDofs(i2)) = -sum

                                sum = 0
                                For i3 = 1 To newNrDofs
                                    sum += massImag(i2, i3) * matrix(i3, j2)
                                Next
                                Equations.MassImag(oldDofs(i2), newDofs(j2)) = sum
                                Equations.MassImag(newDofs(j2), oldDofs(i2)) = -sum
                            End If
                        Next
                    Next
                End If
            End If
        Next checkNode

        ' Gathers all of this node's own dofs, in the same order as above, to transform its
        ' diagonal block.
        Dim nrolddofs2 As Integer = 0
        If DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplX) > -1 Then
            newDofs(1) = DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplX)
            newDofs(2) = DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplY)
            nrolddofs2 += 2
        End If
        If DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplZ) > -1 Then
            nrolddofs2 += 1 : newDofs(nrolddofs2) = DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.DisplZ)
        End If
        If DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.RotX) > -1 Then
            nrolddofs2 += 1 : newDofs(nrolddofs2) = DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.RotX)
            nrolddofs2 += 1 : newDofs(nrolddofs2) = DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.RotY)
        End If
        If DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.RotZ) > -1 Then
            nrolddofs2 += 1 : newDofs(nrolddofs2) = DofKnower.GetGlobalDof(nodeId, PointLoad.PointLoadType.RotZ)
        End If

        Dim start As Integer
        ' The offset places matrix in the extended matrix: from position 1 for displacements, or
        ' from position 4 for rotations, behind three displacement dofs.
        If displacements Then start = 0 Else start = 3


        ' An identity of the node's dof count with matrix written into its diagonal block. For a
        ' node with six dofs and a rotation transform, rows and columns 4 to 6 hold matrix. If the
        ' node has fewer dofs than newNrDofs, it stays the identity.
        Dim extMat As New LittleMatrix(nrolddofs2, nrolddofs2)
        For ix = 1 To nrolddofs2 : extMat(ix, ix) = 1 : Next
        If nrolddofs2 >= newNrDofs Then
            For ix = 1 To newNrDofs
                For iy = 1 To newNrDofs
                    extMat(ix + start, iy + start) = matrix(ix, iy)
                Next
            Next
        End If
        ' First half of the product transpose(extMat) * block * extMat for the node's own block,
        ' kept in the local arrays.
        For i2 = 1 To nrolddofs2
            For j2 = 1 To nrolddofs2
                sum = 0
                For i3 = 1 To nrolddofs2
                    sum += extMat(i3, i2) * Equations.StiffnessReal(newDofs(i3), newDofs(j2))
                Next
                stiffReal(i2, j2) = sum

                sum = 0
                For i3 = 1 To nrolddofs2
                    sum += extMat(i3, i2) * Equations(newDofs(i3), newDofs(j2))
                Next
                massReal(i2, j2) = sum

                If Complex Then
                    sum = 0
                    For i3 = 1 To nrolddofs2
                        sum += extMat(i3, i2) * Equations.StiffnessImag(newDofs(i3), newDofs(j2))
                    Next
                    stiffImag(i2, j2) = sum

                    sum = 0
                    For i3 = 1 To nrolddofs2
                        sum += extMat(i3, i2) * Equations.MassImag(newDofs(i3), newDofs(j2))
                    Next
                    massImag(i2, j2) = sum

                End If


            Next
        Next
        ' Second half, which multiplies by extMat on the right and writes the transformed block
        ' back into the equations.
        For i2 = 1 To nrolddofs2
            For j2 = 1 To nrolddofs2
                sum = 0
                For i3 = 1 To nrolddofs2
                    sum += stiffReal(i2, i3) * extMat(i3, j2)
                Next
                Equations.StiffnessReal(newDofs(i2), newDofs(j2)) = sum

                sum = 0
                For i3 = 1 To nrolddofs2
                    sum += massReal(i2, i3) * extMat(i3, j2)
                Next
                Equations(newDofs(i2), newDofs(j2)) = sum

                If Complex Then
                    sum = 0
                    For i3 = 1 To nrolddofs2
                        sum += stiffImag(i2, i3) * extMat(i3, j2)
                    Next
                    Equations.StiffnessImag(newDofs(i2), newDofs(j2)) = sum

                    sum = 0
                    For i3 = 1 To nrolddofs2
                        sum += massImag(i2, i3) * extMat(i3, j2)
                    Next
                    Equations.MassImag(newDofs(i2), newDofs(j2)) = sum
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Multiplies by the mass matrix over only the CurrentNumberOfDofs dofs. Global dofs 1 to n are
    ''' copied into a 0-based array, multiplied, and appended in the same order to a new vector on
    ''' the current numbering.
    ''' </summary>
    Public Function MultiplyMassMatrixByVector(ByRef multiplicand As GlobalVector) As GlobalVector
        Dim x(Equations.CurrentNumberOfDofs - 1) As Double

        For i = 1 To Equations.CurrentNumberOfDofs
            x(i - 1) = multiplicand.ValueByGlobalDof(i)
        Next
        x = Equations.MassMatrixVectorMultiply(x)
        Dim result As New GlobalVector(DofKnower)
        For y = 1 To Equations.CurrentNumberOfDofs
            result.AddValue(x(y - 1))
        Next
        Return result
    End Function
    Public ReadOnly Property NumberOfNodes As Integer Implements IDofKnower.NumberOfNodes
        Get
            Return _NumberOfNodes
        End Get
    End Property
End Class
