Class EquationsEigenvalue
    Private ColumnLinks() As List(Of Integer)
    Private DofLinks() As List(Of Integer)
    'used to store the matrix in CSR format:
    Private MassSparse() As Double
    Private StiffSparse() As Double
    Private ia() As Integer
    Private ja() As Integer
    'an extra set of arrays used when shrinking the matrix. Used to minimise memory allocation:
    Private ShrunkStiff() As Double
    Private ShrunkMass() As Double
    Private Shrunki() As Integer
    Private Shrunkj() As Integer
    Private ReadOnly Complex As Boolean

    Public EigenvectorsReal(,) As Double
    Public EigenvectorsImag(,) As Double
    Public EigenValues() As Double
    Public TotalDOFs As Integer
    Private HasShrunk As Boolean
    Private ShrunkNumberOfDofs As Integer
    Public NumberOfEigenvectors As Integer, ActualNumberOfEigenVectors As Integer

    Private Absent As Boolean
    Public Property MatrixElementAbsent() As Boolean
        Get
            Return Absent
        End Get
        Set(ByVal value As Boolean)
            Absent = value
        End Set
    End Property

    Private Function MatrixSearch(ByVal row As Integer, ByVal col As Integer) As Integer
        'this returns an integer giving the position in the matrix storage for the specified location
        Dim MiddlePoint As Integer, low As Integer, high As Integer, HalfRange As Integer

        'Overview:
        'The routine starts by considering the whole possible range
        'It then works out the half point, and checks if the required location is lower or higher than this.
        'If it is lower than this, then the process is repeated for the lower half of the range
        'If higher than the half way point, then the process is repeated for the upper half of the range.
        'Thus the routine iteratively goes through the rows finally getting the location
        'If values is absent from the array, then it returns -1

        low = ia(row - 1) - 1
        ' low and high are 1-based positions just outside the row's stored range, so the search
        ' never reaches a neighbouring row. For example, ia(row-1)=4 and ia(row)=7 give low=3 and
        ' high=7, and entries 4 to 6 are searched.
        high = (ia(row) - 1) + 1

        Do
            HalfRange = (high - low) \ 2
            If HalfRange <= 0 Then
                Return -1
            End If 'hasn't been found
            MiddlePoint = low + HalfRange
            ' Relies on ja being ascending within each row, which AllocateMatrix ensures by
            ' sorting each DofLinks list.
            If ja(MiddlePoint - 1) < col Then
                low = MiddlePoint
            ElseIf ja(MiddlePoint - 1) > col Then
                high = MiddlePoint
            Else
                ' Converts the 1-based position to the 0-based index used by StiffSparse,
                ' MassSparse and ja.
                Return MiddlePoint - 1
            End If
        Loop
    End Function


    Default Public Property MassReal(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            Dim loc As Integer, Value As Double
            Dim c As Integer, r As Integer

            'this routine uses the fact that the matrix is symmetric and only stores one triangle
            'it looks up the lower triangle index (swapping columns and rows if necessary)
            If Col < Row Then
                c = Col
                r = Row
            Else
                c = Row
                r = Col
            End If

            ' A row or column of 0 or less skips the lookup and returns 0.
            If c > 0 Then
                loc = MatrixSearch(c, r)
                If loc >= 0 Then
                    Value = MassSparse(loc)
                Else
                    Value = 0.0#
                End If
            End If
            MassReal = Value
        End Get
        Set(ByVal value As Double)
            ' Writes with Col < Row, and writes to positions not allocated by AllocateMatrix, are
            ' dropped without error.
            If Complex Then
                'Check that I am storing the matrix values for the top right only
                If Col >= Row Then
                    'Assume the store is allocated and just put the value in the correct location
                    Dim loc As Integer
                    loc = MatrixSearch(Row, Col) 'real on real
                    If loc >= 0 Then
                        MassSparse(loc) = value
                    End If

                    'put imaginary bit on diagonal
                    loc = MatrixSearch(Row + TotalDOFs, Col + TotalDOFs) ' immag on imag
                    If loc >= 0 Then
                        MassSparse(loc) = value
                    End If
                End If
            Else
                'Check that I am storing the matrix values for the top right only
                If Col >= Row Then
                    'Assume the store is allocated and just put the value in the correct location
                    Dim loc As Integer
                    loc = MatrixSearch(Row, Col) 'real on real
                    If loc >= 0 Then
                        MassSparse(loc) = value
                    End If
                End If
            End If
        End Set
    End Property
    Public Property MassImag(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            Dim loc As Integer, Value As Double
            Dim c As Integer, r As Integer

            'this routine uses the fact that the matrix is symmetric and only stores one triangle
            'it looks up the lower triangle index (swapping columns and rows if necessary)
            If Col < Row Then
                c = Col
                r = Row
            Else
                c = Row
                r = Col
            End If

            If c > 0 Then
                loc = MatrixSearch(c, r + TotalDOFs)
                If loc >= 0 Then
                    Value = -MassSparse(loc)
                Else
                    Value = 0.0#
                End If
            End If

            If Col >= Row Then
                Return Value
            Else
                ' For Col < Row the sign flips because the imaginary part is read as
                ' antisymmetric: Im(j,i) = -Im(i,j).
                Return -Value
            End If
        End Get
        Set(ByVal value As Double)
            'check that i am storing the matrix values for the top right only
            If Col >= Row Then
                Dim loc As Integer

                'real in top right
                loc = MatrixSearch(Row, Col + TotalDOFs)
                If loc >= 0 Then
                    ' Minus the imaginary part goes at (Row, Col+N) and plus it at the mirrored
                    ' (Col, Row+N). This keeps the stored 2N matrix symmetric while the imaginary
                    ' part stays antisymmetric.
                    MassSparse(loc) = -value
                End If

                'real in top right
                loc = MatrixSearch(Col, Row + TotalDOFs)
                If loc >= 0 Then
                    MassSparse(loc) = value
                End If
            End If
        End Set
    End Property
    Public Property StiffnessReal(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            Dim loc As Integer, Value As Double
            Dim c As Integer, r As Integer

            'this routine uses the fact that the matrix is symmetric and only stores one triangle
            'it looks up the lower triangle index (swapping columns and rows if necessary)
            If Col < Row Then
                c = Col
                r = Row
            Else
                c = Row
                r = Col
            End If

            If c > 0 Then
                loc = MatrixSearch(c, r)
                If loc >= 0 Then
                    Value = StiffSparse(loc)
                Else
                    ' Only the stiffness getter flags a missing entry. Absent stays True until it
                    ' is reset through MatrixElementAbsent.
                    Absent = True
                    Value = 0.0#
                End If
            End If
            StiffnessReal = Value
        End Get
        Set(ByVal value As Double)
            If Complex Then
                'check that i am storing the matrix values for the top right only
                If Col >= Row Then
                    'assume the store is allocated and just put the value in the correct location
                    Dim loc As Integer
                    loc = MatrixSearch(Row, Col)
                    If loc >= 0 Then
                        StiffSparse(loc) = value
                    End If

                    'put imaginary bit on diagonal
                    loc = MatrixSearch(Row + TotalDOFs, Col + TotalDOFs)
                    If loc >= 0 Then
                        StiffSparse(loc) = value
                    End If
                End If
            Else
                'check that i am storing the matrix values for the top right only
                If Col >= Row Then
                    'assume the store is allocated and just put the value in the correct location
                    Dim loc As Integer
                    loc = MatrixSearch(Row, Col)
                    If loc >= 0 Then
                        StiffSparse(loc) = value
                    End If
                End If
            End If
        End Set
    End Property
    Public Property StiffnessImag(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            Dim loc As Integer, Value As Double
            Dim c As Integer, r As Integer

            'this routine uses the fact that the matrix is symmetric and only stores one triangle
            'it looks up the lower triangle index (swapping columns and rows if necessary)
            If Col < Row Then
                c = Col
                r = Row
            Else
                c = Row
                r = Col
            End If

            If c > 0 Then
                loc = MatrixSearch(c, r + TotalDOFs)
                If loc >= 0 Then
                    Value = -StiffSparse(loc)
                Else
                    Value = 0.0#
                End If
            End If

            If Col >= Row Then
                Return Value
            Else
                Return -Value
            End If
        End Get
        Set(ByVal value As Double)
            'check that i am storing the matrix values for the top right only
            If Col >= Row Then
                Dim loc As Integer

                'real in top right
                loc = MatrixSearch(Row, Col + TotalDOFs)
                If loc >= 0 Then
                    StiffSparse(loc) = -value
                End If

                'real in top right
                loc = MatrixSearch(Col, Row + TotalDOFs)
                If loc >= 0 Then
                    StiffSparse(loc) = value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Drops every DOF above lastDof. Call it after AllocateMatrix and before Solve. Afterwards
    ''' TotalDOFs is lastDof, so the getters and setters use the new numbering.
    ''' </summary>
    Public Sub ShrinkMatrices(ByVal lastDof As Integer)

        If Not Complex Then
            'The first part of this is to delete values in rows that are going to be deleted.
            'Here they are deleted by adding a value in a temporary array (ia_temp).
            'This shows how many values must be shunted up in the complete ja, mass, stiffness and damping arrays.
            'These arrays are then shunted up.
            'All the code below does this in one go
            'It creates a boolean matrix to show if a value is to be deleted or not
            'Then it creates an array (ia_temp) to show by how much the i values must be subtracted because of rows that have been deleted
            'It then subtracts ia_temp from ia
            'It then does a final loop copying the values down on the ja, mass, stiffness and damping arrays

            'memory efficiency could be improved if we deallocated the matrices here
            'this routine uses the fact that the matrix is symmetric and only stores one triangle

            'this is used to delete the rows and shift the columns in a sparse matrix where the trailing DOFs are shrunk
            Dim delete(UBound(ja)) As Boolean
            Dim ia_temp(TotalDOFs) As Integer
            Dim CurrentI As Integer = 0
            For loopRow = 0 To TotalDOFs - 1
                ' ia_temp(r) counts the deleted entries in rows before r, which is how far the
                ' start of row r moves down. For example, 2 deletions in row 1 and 1 in row 2 give
                ' ia_temp = 0, 2, 3.
                ia_temp(loopRow) = CurrentI
                'go through each row
                For loopDof As Integer = ia(loopRow) - 1 To ia(loopRow + 1) - 2
                    If ja(loopDof) > lastDof Then
                        delete(loopDof) = True
                        CurrentI += 1
                    End If
                Next
            Next
            For i As Integer = 0 To TotalDOFs
                ia(i) -= ia_temp(i)
            Next
            ' Only the upper triangle is stored, so every entry in a row past lastDof has a column
            ' past lastDof and the whole row was deleted. ia(lastDof) therefore still marks the
            ' end of the kept data.
            ReDim Preserve ia(lastDof)

            'then shunt all the values down
            Dim NewIndex As Integer = 0
            ' Compacts in place. The arrays keep their old length; entries past the new end are
            ' stale but are never reached through ia.
            For loop1 As Integer = 0 To UBound(ja)
                If Not delete(loop1) Then
                    StiffSparse(NewIndex) = StiffSparse(loop1)
                    MassSparse(NewIndex) = MassSparse(loop1)
                    ja(NewIndex) = ja(loop1)
                    NewIndex += 1
                End If
            Next
        Else
            'memory efficiency could be improved if we deallocated the matrices here
            'this routine uses the fact that the matrix is symmetric and only stores one triangle

            'this is used to delete the rows and shift the columns in a sparse matrix where the trailing DOFs are shrunk
            Dim NewIndex As Integer = 1, OldIndex As Integer
            Shrunki(0) = NewIndex
            For row = 1 To lastDof
                For dof As Integer = ia(row - 1) To ia(row) - 1
                    'go through each row
                    OldIndex = ja(dof - 1)
                    If OldIndex <= lastDof Then
                        'add the value
                        ShrunkStiff(NewIndex - 1) = StiffSparse(dof - 1)
                        ShrunkMass(NewIndex - 1) = MassSparse(dof - 1)
                        Shrunkj(NewIndex - 1) = OldIndex
                        NewIndex += 1
                    ElseIf OldIndex > TotalDOFs And OldIndex <= TotalDOFs + lastDof Then
                        ShrunkStiff(NewIndex - 1) = StiffSparse(dof - 1)
                        ShrunkMass(NewIndex - 1) = MassSparse(dof - 1)
                        Shrunkj(NewIndex - 1) = OldIndex - (TotalDOFs - lastDof)
                        NewIndex += 1
                    End If
                Next
                Shrunki(row) = NewIndex
            Next
            ' In the lower-right block the upper triangle only has columns above N, so this single
            ' test keeps the first lastDof of that block.
            For row = TotalDOFs + 1 To TotalDOFs + lastDof
                For dof As Integer = ia(row - 1) To ia(row) - 1
                    'go through each row
                    OldIndex = ja(dof - 1)
                    If OldIndex <= TotalDOFs + lastDof Then
                        'add the value
                        ShrunkStiff(NewIndex - 1) = StiffSparse(dof - 1)
                        ShrunkMass(NewIndex - 1) = MassSparse(dof - 1)
                        Shrunkj(NewIndex - 1) = OldIndex - (TotalDOFs - lastDof)
                        NewIndex += 1
                    End If
                Next
                Shrunki(row - (TotalDOFs - lastDof)) = NewIndex
            Next

            Dim tempArray() As Double, tempi() As Integer
            ' Swapping references instead of copying leaves the old arrays in the Shrunk fields,
            ' as scratch space sized for the unshrunk matrix.
            tempArray = StiffSparse : Me.StiffSparse = ShrunkStiff : Me.ShrunkStiff = tempArray
            tempArray = MassSparse : Me.MassSparse = ShrunkMass : Me.ShrunkMass = tempArray
            tempi = ia : Me.ia = Shrunki : Me.Shrunki = tempi
            tempi = ja : Me.ja = Shrunkj : Me.Shrunkj = tempi
        End If
        HasShrunk = True
        Me.TotalDOFs = lastDof
        ShrunkNumberOfDofs = lastDof
    End Sub

    ''' <summary>
    ''' Turns the DofLinks pattern into 1-based CSR (ia, ja) with zeroed values. It must follow
    ''' StartDefiningNonZeros and SetNonZeroInStructure and precede any setter, since setters only
    ''' write into positions allocated here.
    ''' </summary>
    Public Sub AllocateMatrix()
        Dim columns As Integer, stiffValues As Integer, index As Integer

        'Here, DOFLinks(i) tells us what dofs are in column i for any values in row i.
        If Complex Then
            For outer As Integer = 1 To TotalDOFs
                Dim list As New List(Of Integer)
                ' New upper-right entries are gathered in list and appended after the loop,
                ' because adding to DofLinks(outer) while enumerating it throws.
                For Each inner In DofLinks(outer)
                    If inner <= TotalDOFs Then
                        'pad it up
                        list.Add(inner + TotalDOFs)
                        'do bottom left
                        If inner > outer Then DofLinks(inner).Add(outer + TotalDOFs)
                    End If
                Next
                DofLinks(outer).AddRange(list)
            Next
            For outer As Integer = 1 To TotalDOFs
                For Each inner In DofLinks(outer)
                    ' The inner <= N test skips the entries just added, so only the real pattern
                    ' is copied into the lower-right block.
                    If inner <= TotalDOFs Then
                        'pad it up
                        DofLinks(outer + TotalDOFs).Add(inner + TotalDOFs)
                    End If
                Next
            Next
        End If

        'get the numbers of columns ie the number of rows in the vector
        columns = UBound(DofLinks)
        stiffValues = 0
        For loop1 As Integer = 1 To columns
            'sum up the total values
            stiffValues += DofLinks(loop1).Count
        Next
        'allocate the space for the ja and the sparse stiffness matrix values
        ReDim StiffSparse(stiffValues - 1)
        ReDim MassSparse(stiffValues - 1)
        ReDim ja(stiffValues - 1)
        ' The Shrunk arrays are sized now so that ShrinkMatrices can reuse them.
        ReDim ShrunkStiff(stiffValues - 1)
        ReDim ShrunkMass(stiffValues - 1)
        ReDim Shrunkj(stiffValues - 1)
        ' ia holds columns+1 1-based row starts; rows with 2, 1 and 3 entries give ia = 1, 3, 4,
        ' 7.
        ReDim ia(columns)
        ReDim Shrunki(columns)
        'loop though the columns and the DofLinks
        index = 1
        For cols As Integer = 1 To columns
            ' Sorting here is what lets MatrixSearch binary-search each row.
            DofLinks(cols).Sort()
            'setup up the beginning point for the ia vector
            ia(cols - 1) = index
            'loop through each value in the column
            For Each row In DofLinks(cols)
                'copy the row number(ie row number of the vale in the column) into the ja vector.
                ja(index - 1) = row
                index += 1
            Next
        Next
        'setup up the end point for the ia vector
        ia(columns) = stiffValues + 1
    End Sub

    ''' <summary>
    ''' Complex is fixed here and decides the storage layout used by every later call.
    ''' </summary>
    Public Sub New(ByVal numberOfModes As Integer, ByVal complexMatrices As Boolean)
        Me.NumberOfEigenvectors = numberOfModes
        Me.Complex = complexMatrices
    End Sub


    Public Sub WriteStiffnessMatrixToFile(ByVal path As String, exporter As ExportOnSolve)
        Dim get_ As DelegateTwoIntegersToDouble = Function(row As Integer, col As Integer) StiffnessReal(row, col)
        ExportMatrixWriter.WriteMatrixToFile(TotalDOFs, ia, ja, StiffSparse, get_, path, exporter)
    End Sub
    Public Sub WriteMassMatrixToFile(ByVal path As String, exporter As ExportOnSolve)
        Dim get_ As DelegateTwoIntegersToDouble = Function(row As Integer, col As Integer) MassReal(row, col)
        ExportMatrixWriter.WriteMatrixToFile(TotalDOFs, ia, ja, MassSparse, get_, path, exporter)
    End Sub

    ''' <summary>
    ''' EigenvectorsReal, EigenValues, and EigenvectorsImag when complex, must already be sized with
    ''' 1-based indices up to TotalDOFs and the mode count; this method never sizes them. tempFolder
    ''' is joined directly to "Solver_OOC", so it needs a trailing separator.
    ''' </summary>
    Public Sub Solve(ByVal SpectralTranslation As Double, ByVal Buckling As Boolean, ByVal tempFolder As String, Optional ByVal forceArpackSolver As Boolean = False)
        Dim ierror As Integer, perror As Integer, lerror As Integer
        Dim soltemp As Double(), solcomp() As MathDll.MKL_Complex16, temp As Double(), UseDenseSolver As Boolean

        'allow memory to be collected
        GC.Collect()

        ' The dense path is used only below 500 DOFs, and never for buckling or when ARPACK is
        ' forced.
        If Buckling Or forceArpackSolver Then
            UseDenseSolver = False
        ElseIf Me.TotalDOFs < 500 Then
            UseDenseSolver = True
        Else
            UseDenseSolver = False
        End If

        If UseDenseSolver Then
            'solve eigenvalue problem using the dense solver
            'It beats the pants off Arpack on small models (<500 dofs).

            'limit the number of eigenvectors
            ActualNumberOfEigenVectors = Math.Min(NumberOfEigenvectors, TotalDOFs)

            ReDim temp(TotalDOFs - 1)

            If Me.Complex Then

                Dim MassDense(TotalDOFs * (TotalDOFs + 1) \ 2 - 1) As MathDll.MKL_Complex16, StiffDense(TotalDOFs * (TotalDOFs + 1) \ 2 - 1) As MathDll.MKL_Complex16
                Dim row As Integer, col As Integer

                For outer = 1 To TotalDOFs
                    For inner As Integer = ia(outer - 1) To ia(outer) - 1
                        col = ja(inner - 1)
                        If col <= TotalDOFs Then
                            ' In upper packed, column-major storage, (i, j) with i <= j sits at i
                            ' + j(j-1)/2, less 1. For example, (2, 3) lands at 2 + 3 - 1 = 4.
                            MassDense(outer + col * (col - 1) \ 2 - 1).real = MassSparse(inner - 1)
                            StiffDense(outer + col * (col - 1) \ 2 - 1).real = StiffSparse(inner - 1)
                        ElseIf col >= outer + TotalDOFs Then
                            MassDense(outer + (col - TotalDOFs) * (col - TotalDOFs - 1) \ 2 - 1).imag = -MassSparse(inner - 1)
                            StiffDense(outer + (col - TotalDOFs) * (col - TotalDOFs - 1) \ 2 - 1).imag = -StiffSparse(inner - 1)
                        End If
                    Next
                Next

                ReDim solcomp(TotalDOFs * TotalDOFs - 1)

                '***NOTE: The ordering here is reversed to get the correct output
                MathDll.EigenComplex(TotalDOFs, StiffDense, MassDense, 1, ActualNumberOfEigenVectors, temp, solcomp, lerror)

                For row = 1 To TotalDOFs
                    For col = 1 To ActualNumberOfEigenVectors
                        ' Vectors come back column-major, with mode col starting at
                        ' (col-1)*TotalDOFs.
                        EigenvectorsReal(row, col) = solcomp((col - 1) * TotalDOFs + row - 1).real
                        EigenvectorsImag(row, col) = solcomp((col - 1) * TotalDOFs + row - 1).imag
                    Next
                Next

            Else
                Dim MassDense(TotalDOFs * (TotalDOFs + 1) \ 2 - 1) As Double, StiffDense(TotalDOFs * (TotalDOFs + 1) \ 2 - 1) As Double
                Dim col As Integer

                For outer = 1 To TotalDOFs
                    For inner As Integer = ia(outer - 1) To ia(outer) - 1
                        col = ja(inner - 1)
                        MassDense(outer + col * (col - 1) \ 2 - 1) = MassSparse(inner - 1)
                        StiffDense(outer + col * (col - 1) \ 2 - 1) = StiffSparse(inner - 1)
                    Next
                Next

                ReDim soltemp(TotalDOFs * TotalDOFs - 1)

                '***NOTE: The ordering here is reversed to get the correct output
                MathDll.SolveLAPACKReal(TotalDOFs, StiffDense, MassDense, 1, ActualNumberOfEigenVectors, temp, soltemp, lerror)

                For outer = 1 To TotalDOFs
                    For inner = 1 To ActualNumberOfEigenVectors
                        EigenvectorsReal(outer, inner) = soltemp((inner - 1) * TotalDOFs + outer - 1)
                    Next
                Next

            End If
        Else
            'or solve eigenvalue problem using Pardiso

            'set Pardiso out of core path
            System.Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_PATH", tempFolder & "Solver_OOC")

            'must be at least 2 degrees of freedom to solve
            If (Me.TotalDOFs <= 1) Then
                Throw New SolverException("Not enough degrees of freedom. Must be more than 1.")
            End If

            'Must be at least 1 mode for ARPACK to work
            If (Me.NumberOfEigenvectors <= 0) Then
                Throw New SolverException("Not enough modes requested. Must be more than 0.")
            End If

            'ARPACK can only deal with DOFs-1 eigenvectors at most.
            ActualNumberOfEigenVectors = Math.Min(NumberOfEigenvectors, TotalDOFs - 1)
            Dim ncv As Integer

            If Me.Complex Then
                'I can never quite rememeber where we double the number of eigenvectors to store.
                'Instead, I've put it here so I only need to consider the eigenvector count from now on.
                ncv = Math.Min(ActualNumberOfEigenVectors * 2 * 3, TotalDOFs * 2)

                'this is *2 as we have stored real and imaginary numbers for each mode shape
                ReDim soltemp(ActualNumberOfEigenVectors * 2 - 1)
                ReDim temp((TotalDOFs * 2) * (ActualNumberOfEigenVectors * 2) - 1)

                MathDll.SolveARPACKReal(ActualNumberOfEigenVectors * 2, 2 * TotalDOFs, ia, ja, MassSparse, StiffSparse, ierror, perror, ncv, SpectralTranslation, soltemp, temp, Buckling)

                For row = 1 To TotalDOFs
                    For col = 1 To ActualNumberOfEigenVectors
                        ' Only every second of the 2*nev real vectors is read, each 2N long, hence
                        ' the stride of 4N. The first N entries are the real part and the next N
                        ' the imaginary part.
                        EigenvectorsReal(row, col) = temp((col - 1) * 2 * 2 * TotalDOFs + row - 1)
                        EigenvectorsImag(row, col) = temp((col - 1) * 2 * 2 * TotalDOFs + row - 1 + TotalDOFs)
                    Next
                Next
            Else
                ' For example, 4 modes on 100 DOFs gives ncv = 12.
                ncv = Math.Min(ActualNumberOfEigenVectors * 3, TotalDOFs)

                ReDim soltemp(ActualNumberOfEigenVectors - 1)
                ReDim temp((TotalDOFs) * (ActualNumberOfEigenVectors) - 1)

                MathDll.SolveARPACKReal(ActualNumberOfEigenVectors, TotalDOFs, ia, ja, MassSparse, StiffSparse, ierror, perror, ncv, SpectralTranslation, soltemp, temp, Buckling)

                For row = 1 To TotalDOFs
                    For col = 1 To ActualNumberOfEigenVectors
                        EigenvectorsReal(row, col) = temp((col - 1) * TotalDOFs + row - 1)
                    Next
                Next
            End If
        End If

        'complete
        MathDll.ThrowPardisoError(perror)
        MathDll.ThrowArpackError(ierror)
        MathDll.ThrowLapackError(lerror)

        For indexEigen = 1 To ActualNumberOfEigenVectors
            If Not UseDenseSolver And Me.Complex Then
                'the imaginary parts of the values are placed further up the vector, so take the odd indexes only
                EigenValues(indexEigen) = soltemp((indexEigen - 1) * 2)
            Else
                'take all values (the dense solvers return them in temp, ARPACK in soltemp)
                EigenValues(indexEigen) = If(UseDenseSolver, temp, soltemp)(indexEigen - 1)
            End If
        Next

        'block any nans
        For i = 1 To ActualNumberOfEigenVectors
            If Double.IsNaN(EigenValues(i)) Then EigenValues(i) = 0
            ' Negative values are zeroed only for frequency problems; buckling keeps them.
            If EigenValues(i) < 0 And Not Buckling Then EigenValues(i) = 0
        Next

    End Sub

    Public ReadOnly Property EigenVectorReal(ByVal DOF As Integer, ByVal ModeNo As Integer) As Double
        Get
            Return EigenvectorsReal(DOF, ModeNo)
        End Get
    End Property
    Public ReadOnly Property EigenVectorImag(ByVal DOF As Integer, ByVal ModeNo As Integer) As Double
        Get
            Return EigenvectorsImag(DOF, ModeNo)
        End Get
    End Property

    ''' <summary>
    ''' Does nothing for real matrices. Slave DOFs are left out of the norm but scaled with the
    ''' rest; a mode with real parts 3 and 4 and no imaginary part is divided by 5.
    ''' </summary>
    Public Sub NormalizeEigenVectors(ByVal slaveDofs As Dictionary(Of Integer, Integer))
        Dim sum As Double, normalisationValue As Double
        If Me.Complex Then
            For outer As Integer = 1 To Me.NumberOfEigenvectors
                sum = 0
                For loop1 As Integer = 1 To Me.TotalDOFs
                    'do not include the mpc DOFs
                    If Not slaveDofs.ContainsKey(loop1) Then
                        sum += Math.Pow(EigenvectorsReal(loop1, outer), 2)
                        sum += Math.Pow(EigenvectorsImag(loop1, outer), 2)
                    End If
                Next
                normalisationValue = Math.Sqrt(sum)
                'do not normalise if the eigenvector is zero (this can cause problems otherwise and introduce NaN errors)
                If normalisationValue > 0 Then
                    'now normalise the values
                    For loop1 As Integer = 1 To Me.TotalDOFs
                        EigenvectorsReal(loop1, outer) = EigenvectorsReal(loop1, outer) / normalisationValue
                        EigenvectorsImag(loop1, outer) = EigenvectorsImag(loop1, outer) / normalisationValue
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Folds condensedDof into retainedDof with phase psi: the retained row gains the condensed row
    ''' times e^(-i psi) and the retained column gains the condensed column times e^(i psi). The
    ''' condensed row and column are left in place.
    ''' </summary>
    Public Sub CoupleDOFCyclic(ByVal Psi As Double, ByVal retainedDof As Integer, ByVal condensedDof As Integer)
        Dim loop1 As Integer
        Dim cos, sin As Double
        Dim K11r(TotalDOFs), K11i(TotalDOFs), K12r(TotalDOFs), K12i(TotalDOFs), K22r(TotalDOFs), K22i(TotalDOFs) As Double
        Dim M11r(TotalDOFs), M11i(TotalDOFs), M12r(TotalDOFs), M12i(TotalDOFs), M22r(TotalDOFs), M22i(TotalDOFs) As Double

        cos = Math.Cos(Psi)
        sin = Math.Sin(Psi)

        'this sub links up two dofs that have a "cyclic symmetry" condition using the Goldstein Transformation.
        '"retainedDof" is the DOF (node) that is carried over to the main set of equations
        '"condensedDof" is the DOF (node) that is removed from the main set of equations, mainly because the
        'constraint of psi is better done on the first node.

        'create a local form of the matrices
        For loop1 = 1 To TotalDOFs
            K11r(loop1) = StiffnessReal(retainedDof, loop1)
            K11i(loop1) = StiffnessImag(retainedDof, loop1)
            M11r(loop1) = MassReal(retainedDof, loop1)
            M11i(loop1) = MassImag(retainedDof, loop1)

            K12r(loop1) = StiffnessReal(loop1, retainedDof)
            K12i(loop1) = StiffnessImag(loop1, retainedDof)
            M12r(loop1) = MassReal(loop1, retainedDof)
            M12i(loop1) = MassImag(loop1, retainedDof)

            K22r(loop1) = StiffnessReal(loop1, condensedDof)
            K22i(loop1) = StiffnessImag(loop1, condensedDof)
            M22r(loop1) = MassReal(loop1, condensedDof)
            M22i(loop1) = MassImag(loop1, condensedDof)
        Next

        ' Starts at retainedDof because the retained row only holds entries with column >= row.
        For loop1 = retainedDof To TotalDOFs
            'collect the [K_rr] elements into matrix PP
            K11r(loop1) += StiffnessReal(condensedDof, loop1) * cos
            K11r(loop1) += StiffnessImag(condensedDof, loop1) * sin
            K11i(loop1) -= StiffnessReal(condensedDof, loop1) * sin
            K11i(loop1) += StiffnessImag(condensedDof, loop1) * cos

            M11r(loop1) += (MassReal(condensedDof, loop1) * cos) + (MassImag(condensedDof, loop1) * sin)
            M11i(loop1) += (-MassReal(condensedDof, loop1) * sin) + (MassImag(condensedDof, loop1) * cos)
        Next

        'collate the symmetric elements for collecting [K_rc] into matrix NQ and [M_rc] into matrix NR
        K12r(retainedDof) = K11r(retainedDof)
        K12i(retainedDof) = K11i(retainedDof)
        M12r(retainedDof) = M11r(retainedDof)
        M12i(retainedDof) = M11i(retainedDof)

        ' When condensedDof > retainedDof, using the updated (retained, condensed) entry here
        ' makes the diagonal end as K_rr + K_cr e^(-i psi) + K_rc e^(i psi) + K_cc.
        K22r(retainedDof) = K11r(condensedDof)
        K22i(retainedDof) = K11i(condensedDof)
        M22r(retainedDof) = M11r(condensedDof)
        M22i(retainedDof) = M11i(condensedDof)

        For loop1 = 1 To retainedDof
            'form the [K_rc] elements in matrix NN = NQ * cos(psi) - NP * sin(psi)
            K12r(loop1) += K22r(loop1) * cos
            K12r(loop1) -= K22i(loop1) * sin

            'form the [M_rc] elements in matrix NN = NR * cos(psi) - NS * sin(psi)
            K12i(loop1) += K22r(loop1) * sin
            K12i(loop1) += K22i(loop1) * cos

            'form the [K_rc] elements in matrix NR = NQ * cos(psi) - NS * sin(psi)
            M12r(loop1) += (M22r(loop1) * cos) - (M22i(loop1) * sin)

            'form the [M_rc] elements in matrix NS = NQ * sin(psi) + NR * cos(psi)
            M12i(loop1) += (M22r(loop1) * sin) + (M22i(loop1) * cos)
        Next

        ' The setters drop lower-triangle writes. Row writes take effect only for loop1 >=
        ' retainedDof and column writes only for loop1 <= retainedDof; at the diagonal the column
        ' value K12 is written last and wins.
        For loop1 = 1 To TotalDOFs
            StiffnessReal(retainedDof, loop1) = K11r(loop1)
            StiffnessImag(retainedDof, loop1) = K11i(loop1)
            MassReal(retainedDof, loop1) = M11r(loop1)
            MassImag(retainedDof, loop1) = M11i(loop1)

            StiffnessReal(loop1, retainedDof) = K12r(loop1)
            StiffnessImag(loop1, retainedDof) = K12i(loop1)
            MassReal(loop1, retainedDof) = M12r(loop1)
            MassImag(loop1, retainedDof) = M12i(loop1)
        Next
    End Sub

#Region "Use DofLinks to make the structure"
    ''' <summary>
    ''' Index 0 of the lists is unused. Complex models get 2N lists, but only the N real diagonals
    ''' are set here; the other blocks are added in AllocateMatrix.
    ''' </summary>
    Public Sub StartDefiningNonZeros(ByVal numberOfDofs As Integer)
        Me.TotalDOFs = numberOfDofs
        Dim cols As Integer = Me.TotalDOFs
        If Complex Then cols = Me.TotalDOFs * 2


        ReDim DofLinks(cols)
        'allocate the space for the lists in DOFlinks
        For loop1 As Integer = 1 To cols
            DofLinks(loop1) = New List(Of Integer)
        Next
        'allocate the space fot the column links
        ReDim ColumnLinks(cols)
        For loop1 As Integer = 1 To cols
            ColumnLinks(loop1) = New List(Of Integer)
        Next

        'setup the diagonals
        For loop1 As Integer = 1 To numberOfDofs
            SetNonZeroInStructure(loop1, loop1)
        Next

    End Sub


    ''' <summary>
    ''' A pair with col &lt; row is ignored, not swapped, so each off-diagonal pair must be passed
    ''' with row &lt;= col. Repeated pairs are stored once.
    ''' </summary>
    Public Sub SetNonZeroInStructure(ByVal globalDofRow As Integer, ByVal globalDofCol As Integer)
        'used to determine what the structure of the matrix should be.
        'Says that there is an entry at globalDofRow and globalDofCol.

        'add the col value[column number] to the list for "dofrow"
        If globalDofCol >= globalDofRow Then
            If Not DofLinks(globalDofRow).Contains(globalDofCol) Then
                DofLinks(globalDofRow).Add(globalDofCol)
            End If
            'add the row value[dofrow] to the list for "col"
            If Not ColumnLinks(globalDofCol).Contains(globalDofRow) Then
                ColumnLinks(globalDofCol).Add(globalDofRow)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The DOF itself appears twice, once from its diagonal in each list.
    ''' </summary>
    Public Function GetLinkedDofs(globalDof As Integer) As IEnumerable(Of Integer)
        Dim ToReturn As New List(Of Integer)
        ToReturn.AddRange(DofLinks(globalDof))
        ToReturn.AddRange(ColumnLinks(globalDof))
        Return ToReturn
    End Function
#End Region

#Region "MPCs"

    ''' <summary>
    ''' For a_c u_c + sum(a_r u_r) = 0, each retained row gains the condensed row times m =
    ''' -a_r/a_c, and the retained diagonal ends as K_rr + 2 m K_rc + m^2 K_cc. For example, a_r=1
    ''' and a_c=2 give m=-0.5 and K_rr - K_rc + 0.25 K_cc. A condensed DOF numbered 0 or less leaves
    ''' the matrices untouched.
    ''' </summary>
    Public Sub ApplyMpc(mpc As MpcLowLevel, dofMeaningProvider As IDofKnower)
        'assume column is zero
        Dim mult As Double, globalDofRetained As Integer, globalDofCondensed As Integer
        globalDofCondensed = dofMeaningProvider.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
        If globalDofCondensed > 0 Then
            If mpc.Constant <> 0 Then
                Throw New Exception("Nonzero constraint not allowed.")
            End If
            'apply the mpc.
            'loop through the variables to be retained
            For Each var In mpc.RetainedTerms
                'get the multiplier (note that for the retained values, we negate the multiplier as the DOF is shifted to the RHS)
                mult = -var.Value / mpc.CondensedTerm.Value
                'get the global number
                globalDofRetained = dofMeaningProvider.GetGlobalDof(var.NodeId, var.Dof)
                'apply the constraint
                If globalDofRetained > 0 Then

                    'this dof is kept.
                    'Deal with applying the mpc to this dof
                    'The structure of the ML matrix was designed to allow for the application of the mpcs.

                    'this can be easily deduced as the resulting MP values have the same structure as the M.
                    'it is then just a case of adding in the cPi To each component row of M such That
                    'MP( i, j ) = M( i, j ) + ci * Pi( i, j ) for Each slave term i

                    'this allows for polynomial time solving of the matrix coefficients. As such
                    'the reduced stiffness matrix can now be calculated for the retained dofs only.

                    'In this sparse format the stiffness (and later the mass matrix) can be treated in a generic
                    'way as a two dimensional array, and as such the same code can be used to perform the
                    'transformations. For any row, DOFK, PHI and dS can all be varied.

                    'correct the global structure for the extra couplings coming from the mpc
                    For Each Matrix In {StiffSparse, MassSparse}
                        'setup a sparse row object for the retained dof
                        Dim rowRetained As New SparseRow(ia, ja, Matrix, ColumnLinks(globalDofRetained), AddressOf MatrixSearch, globalDofRetained, TotalDOFs)
                        Dim rowCondensed As New SparseRow(ia, ja, Matrix, ColumnLinks(globalDofCondensed), AddressOf MatrixSearch, globalDofCondensed, TotalDOFs)
                        'go through condensed values
                        For loop1 As Integer = 0 To rowCondensed.Count - 1
                            'get the global dof of the condensed
                            Dim globalDofOfCondensedTerm As Integer = rowCondensed.GlobalDofs(loop1)
                            'find the global var in the retained row
                            Dim loc As Integer = rowRetained.Search(globalDofOfCondensedTerm)
                            'add to the retained row
                            rowRetained.Values(loc) += (rowCondensed.Values(loop1) * mult)
                        Next


                        'we also need to deal with the case where the node to be condensed has a link with an node that is deleted.
                        'i.e. 1 is retained, 2 is condensed, 3 is deleted and 2 is linked to 3.
                        'In this case we just add the value
                        'Alternatively, we could have assumed that all values are zero and only added to the ones already there.
                        'If we do not add to those not present then we can throw an error if the value is not present.
                        'that way we can handle things such as MPCs applied to nothing!
                        'this pre-checking also alleviates one of the requirements for the original node also needing to be present.
                        'We can actually use it to make it set the deleted value to zero instead of potentially causing
                        'a crash when subtracting the condensed terms. However I have yet to decide if this is a good
                        'way to behave as it always makes the matrices generated by different different.

                        'set the retained value, this just requires adding in the retained value and not the diagnal.
                        Dim loc1 As Integer = rowCondensed.Search(globalDofRetained)
                        ' The diagonal needs the second-order term: mult times (condensed-row
                        ' value at the retained DOF plus mult times the value at the condensed
                        ' DOF).
                        Dim loc2 As Integer = rowCondensed.Search(globalDofCondensed)
                        Dim tmp1 = rowCondensed.Values(loc1) + (rowCondensed.Values(loc2) * mult)
                        'add to the current retained value
                        Dim loc3 As Integer = rowRetained.Search(globalDofRetained)
                        rowRetained.Values(loc3) += (tmp1 * mult)

                        rowRetained.Store()
                        If Complex Then
                            rowRetained.StoreOffset(TotalDOFs)
                        End If

                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the condensed component as u_c = -sum(a_r u_r)/a_c, which holds because ApplyMpc
    ''' rejects a nonzero constant. For example, a_r=1, u_r=0.4 and a_c=2 give -0.2. Retained DOFs
    ''' numbered 0 or less add nothing.
    ''' </summary>
    Public Sub UnApplyMpc(mpc As MpcLowLevel, dofMeaningProvider As IDofKnower)
        'calculate all the eigenvectors
        For loop1 As Integer = 1 To ActualNumberOfEigenVectors
            Dim condensedReal As Double = 0
            Dim condensedImag As Double = 0
            Dim globalDofRetained As Integer
            'go through all the retained varables calculating the condensed eigenvalue
            For Each var In mpc.RetainedTerms
                'set the global dof from the variable
                globalDofRetained = dofMeaningProvider.GetGlobalDof(var.NodeId, var.Dof)
                'calculate the value of the condensed eigenvectors
                If globalDofRetained > 0 Then
                    condensedReal -= Me.EigenVectorReal(globalDofRetained, loop1) * var.Value
                    If Complex Then
                        condensedImag -= Me.EigenVectorImag(globalDofRetained, loop1) * var.Value
                    End If
                End If
            Next
            'store the value of the condensed eigenvectorq
            Dim globalDofCondensed = dofMeaningProvider.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
            If globalDofCondensed > 0 Then
                Me.EigenvectorsReal(globalDofCondensed, loop1) = condensedReal / mpc.CondensedTerm.Value
                If Complex Then
                    Me.EigenvectorsImag(globalDofCondensed, loop1) = condensedImag / mpc.CondensedTerm.Value
                End If
            End If
        Next

    End Sub


#End Region

    Public ReadOnly Property CurrentNumberOfDofs As Integer
        Get
            If HasShrunk Then
                Return ShrunkNumberOfDofs
            Else
                Return TotalDOFs
            End If
        End Get
    End Property

    ''' <summary>
    ''' vector needs at least CurrentNumberOfDofs entries, since answer is sized from that count.
    ''' </summary>
    Public Function MassMatrixVectorMultiply(ByVal vector As Double()) As Double()
        'the matrix is only defined in one triangle only.
        Dim answer(CurrentNumberOfDofs - 1) As Double
        MathDll.SparseMatrixVectorMultiply(CurrentNumberOfDofs, MassSparse, ia, ja, vector, answer)
        Return answer
    End Function

End Class
