''' <summary>
''' Generalized eigenvalue problem Stiffness·x = λ·MassMatrix·x with complex, unsymmetric matrices
''' and 1-based dof numbers. Declare the nonzeros with StartDefiningNonZeros and
''' SetNonZeroInStructure*, call AllocateMatrix, then fill in values. Solve keeps the eigenvalues of
''' smallest magnitude, ordered by imaginary part, so conjugate pairs λ = −d ± iω come out with the
''' negative frequencies first.
''' The solve is dense, so its time grows with the cube of the number of dofs.
''' </summary>
Friend Class EquationsEigenvalueComplexUnsymmetric

    ''' <summary>
    ''' A square complex matrix stored row by row; only entries that were declared or written are
    ''' held, and the others read as zero.
    ''' </summary>
    Friend Class ComplexSparseMatrix
        Private Rows() As Dictionary(Of Integer, MathDll.MKL_Complex16)
        Private NumRows As Integer

        Public Sub StartDefiningNonZeros(ByVal numberOfDofs As Integer)
            NumRows = numberOfDofs
            ReDim Rows(numberOfDofs)
            For row = 1 To numberOfDofs
                Rows(row) = New Dictionary(Of Integer, MathDll.MKL_Complex16)
                ' The diagonal is always in the structure.
                Rows(row)(row) = New MathDll.MKL_Complex16
            Next
        End Sub

        Public Sub SetNonZeroInStructure(ByVal row As Integer, ByVal col As Integer)
            If row < 1 Or col < 1 Then Exit Sub
            If Not Rows(row).ContainsKey(col) Then Rows(row)(col) = New MathDll.MKL_Complex16
        End Sub

        Default Public Property Value(ByVal row As Integer, ByVal col As Integer) As MathDll.MKL_Complex16
            Get
                Dim result As MathDll.MKL_Complex16
                If row >= 1 And row <= NumRows Then Rows(row).TryGetValue(col, result)
                Return result
            End Get
            Set(ByVal value As MathDll.MKL_Complex16)
                ' Dofs that are not positive have no equation; writes to them are dropped.
                If row < 1 Or col < 1 Or row > NumRows Or col > NumRows Then Exit Property
                Rows(row)(col) = value
            End Set
        End Property

        ''' <summary>Column numbers held in a row, in no particular order.</summary>
        Public Function ColumnsInRow(ByVal row As Integer) As IEnumerable(Of Integer)
            Return Rows(row).Keys
        End Function

        Public ReadOnly Property Size As Integer
            Get
                Return NumRows
            End Get
        End Property

        ''' <summary>Drops every row and column above lastDof.</summary>
        Public Sub Shrink(ByVal lastDof As Integer)
            Dim kept(lastDof) As Dictionary(Of Integer, MathDll.MKL_Complex16)
            For row = 1 To lastDof
                kept(row) = New Dictionary(Of Integer, MathDll.MKL_Complex16)
                For Each entry In Rows(row)
                    If entry.Key <= lastDof Then kept(row)(entry.Key) = entry.Value
                Next
            Next
            Rows = kept
            NumRows = lastDof
        End Sub

        ''' <summary>Compressed rows, 1-based, as the matrix writers take them; values are real parts.</summary>
        Public Sub ToCsr(ByRef ia() As Integer, ByRef ja() As Integer, ByRef a() As Double)
            Dim count As Integer = 0
            For row = 1 To NumRows
                count += Rows(row).Count
            Next
            ReDim ia(NumRows), ja(count - 1), a(count - 1)
            Dim index As Integer = 1
            For row = 1 To NumRows
                ia(row - 1) = index
                Dim columns As New List(Of Integer)(Rows(row).Keys)
                columns.Sort()
                For Each col In columns
                    ja(index - 1) = col
                    a(index - 1) = Rows(row)(col).real
                    index += 1
                Next
            Next
            ia(NumRows) = count + 1
        End Sub
    End Class

    Private ReadOnly StiffnessMatrix As New ComplexSparseMatrix
    Public ReadOnly MassMatrix As New ComplexSparseMatrix

    Public EigenvectorsReal(,) As Double
    Public EigenvectorsImag(,) As Double
    Public EigenValuesReal() As Double
    Public EigenValuesImag() As Double
    Public TotalDOFs As Integer
    Public NumberOfEigenvectors As Integer, ActualNumberOfEigenVectors As Integer

    ' Column links of the stiffness structure, kept so GetLinkedDofs can give the rows that refer
    ' to a dof.
    Private ColumnLinks() As List(Of Integer)

    Public Sub New(ByVal numberOfModes As Integer)
        Me.NumberOfEigenvectors = numberOfModes
    End Sub

    Public Sub StartDefiningNonZeros(ByVal numberOfDofs As Integer)
        TotalDOFs = numberOfDofs
        StiffnessMatrix.StartDefiningNonZeros(numberOfDofs)
        MassMatrix.StartDefiningNonZeros(numberOfDofs)
        ReDim ColumnLinks(numberOfDofs)
        For dof = 1 To numberOfDofs
            ColumnLinks(dof) = New List(Of Integer) From {dof}
        Next
    End Sub

    Public Sub SetNonZeroInStructureStiffness(ByVal row As Integer, ByVal col As Integer)
        If row < 1 Or col < 1 Then Exit Sub
        StiffnessMatrix.SetNonZeroInStructure(row, col)
        If Not ColumnLinks(col).Contains(row) Then ColumnLinks(col).Add(row)
    End Sub

    ''' <summary>
    ''' Every dof that shares a stiffness entry with globalDof, in its row or in its column.
    ''' </summary>
    Public Function GetLinkedDofs(ByVal globalDof As Integer) As IEnumerable(Of Integer)
        Dim result As New List(Of Integer)(StiffnessMatrix.ColumnsInRow(globalDof))
        For Each row In ColumnLinks(globalDof)
            If Not result.Contains(row) Then result.Add(row)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The structure is held as it is declared, so nothing needs to be allocated; this only marks
    ''' the end of the structure phase.
    ''' </summary>
    Public Sub AllocateMatrix()
    End Sub

    Public Property Stiffness(ByVal row As Integer, ByVal col As Integer) As MathDll.MKL_Complex16
        Get
            Return StiffnessMatrix(row, col)
        End Get
        Set(ByVal value As MathDll.MKL_Complex16)
            StiffnessMatrix(row, col) = value
        End Set
    End Property

    Public Sub ShrinkMatrices(ByVal lastDof As Integer)
        StiffnessMatrix.Shrink(lastDof)
        MassMatrix.Shrink(lastDof)
        TotalDOFs = lastDof
    End Sub

#Region "MPCs"
    ''' <summary>
    ''' Eliminates the condensed dof u_c = Σ m_k·u_k from both matrices: its row and column are
    ''' added, times m_k, to those of each retained dof. The condensed dof itself is dropped later
    ''' by ShrinkMatrices.
    ''' </summary>
    Public Sub ApplyMpc(ByVal mpc As MpcLowLevel, ByVal dofMeaningProvider As IDofKnower)
        Dim globalDofCondensed = dofMeaningProvider.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
        If globalDofCondensed <= 0 Then Exit Sub
        If mpc.Constant <> 0 Then
            Throw New Exception("Nonzero constraint not allowed.")
        End If
        For Each matrix In {StiffnessMatrix, MassMatrix}
            Dim condensedRow As New Dictionary(Of Integer, MathDll.MKL_Complex16)
            Dim condensedColumn As New Dictionary(Of Integer, MathDll.MKL_Complex16)
            For row = 1 To matrix.Size
                For Each col In matrix.ColumnsInRow(row)
                    If row = globalDofCondensed Then condensedRow(col) = matrix(row, col)
                    If col = globalDofCondensed Then condensedColumn(row) = matrix(row, col)
                Next
            Next
            Dim diagonal As MathDll.MKL_Complex16 = matrix(globalDofCondensed, globalDofCondensed)
            For Each var In mpc.RetainedTerms
                Dim mult As Double = -var.Value / mpc.CondensedTerm.Value
                Dim globalDofRetained = dofMeaningProvider.GetGlobalDof(var.NodeId, var.Dof)
                If globalDofRetained <= 0 Then Continue For
                For Each entry In condensedRow
                    If entry.Key <> globalDofCondensed Then matrix(globalDofRetained, entry.Key) += entry.Value * mult
                Next
                For Each entry In condensedColumn
                    If entry.Key <> globalDofCondensed Then matrix(entry.Key, globalDofRetained) += entry.Value * mult
                Next
                For Each var2 In mpc.RetainedTerms
                    Dim mult2 As Double = -var2.Value / mpc.CondensedTerm.Value
                    Dim globalDofRetained2 = dofMeaningProvider.GetGlobalDof(var2.NodeId, var2.Dof)
                    If globalDofRetained2 > 0 Then matrix(globalDofRetained, globalDofRetained2) += diagonal * (mult * mult2)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Recovers the condensed dof of each eigenvector from its retained dofs.
    ''' </summary>
    Public Sub UnApplyMpc(ByVal mpc As MpcLowLevel, ByVal dofMeaningProvider As IDofKnower)
        Dim globalDofCondensed = dofMeaningProvider.GetGlobalDof(mpc.CondensedTerm.NodeId, mpc.CondensedTerm.Dof)
        If globalDofCondensed <= 0 Then Exit Sub
        For mode As Integer = 1 To ActualNumberOfEigenVectors
            Dim real As Double = 0, imag As Double = 0
            For Each var In mpc.RetainedTerms
                Dim globalDofRetained = dofMeaningProvider.GetGlobalDof(var.NodeId, var.Dof)
                If globalDofRetained > 0 Then
                    real -= EigenvectorsReal(globalDofRetained, mode) * var.Value
                    imag -= EigenvectorsImag(globalDofRetained, mode) * var.Value
                End If
            Next
            EigenvectorsReal(globalDofCondensed, mode) = real / mpc.CondensedTerm.Value
            EigenvectorsImag(globalDofCondensed, mode) = imag / mpc.CondensedTerm.Value
        Next
    End Sub
#End Region

    Public Sub WriteStiffnessMatrixToFile(ByVal path As String, ByVal exporter As ExportOnSolve)
        Dim ia(), ja() As Integer, a() As Double
        StiffnessMatrix.ToCsr(ia, ja, a)
        Dim get_ As DelegateTwoIntegersToDouble = Function(row As Integer, col As Integer) StiffnessMatrix(row, col).real
        ExportMatrixWriter.WriteMatrixToFile(TotalDOFs, ia, ja, a, get_, path, exporter)
    End Sub
    Public Sub WriteMassMatrixToFile(ByVal path As String, ByVal exporter As ExportOnSolve)
        Dim ia(), ja() As Integer, a() As Double
        MassMatrix.ToCsr(ia, ja, a)
        Dim get_ As DelegateTwoIntegersToDouble = Function(row As Integer, col As Integer) MassMatrix(row, col).real
        ExportMatrixWriter.WriteMatrixToFile(TotalDOFs, ia, ja, a, get_, path, exporter)
    End Sub

    Public ReadOnly Property EigenVectorReal(ByVal dof As Integer, ByVal modeNo As Integer) As Double
        Get
            Return EigenvectorsReal(dof, modeNo)
        End Get
    End Property
    Public ReadOnly Property EigenVectorImag(ByVal dof As Integer, ByVal modeNo As Integer) As Double
        Get
            Return EigenvectorsImag(dof, modeNo)
        End Get
    End Property

    ''' <summary>
    ''' Solves the dense problem. The caller sizes the eigenvalue and eigenvector arrays first.
    ''' tempFolder is not needed by the dense solve.
    ''' </summary>
    Public Sub Solve(ByVal tempFolder As String)
        Dim n As Integer = TotalDOFs
        If n < 1 Then Throw New SolverException("Not enough degrees of freedom. Must be more than 0.")
        If NumberOfEigenvectors <= 0 Then Throw New SolverException("Not enough modes requested. Must be more than 0.")

        ' Dense copies, 0-based.
        Dim a(n - 1, n - 1), b(n - 1, n - 1) As System.Numerics.Complex
        For row = 1 To n
            For Each col In StiffnessMatrix.ColumnsInRow(row)
                Dim v = StiffnessMatrix(row, col)
                a(row - 1, col - 1) = New System.Numerics.Complex(v.real, v.imag)
            Next
            For Each col In MassMatrix.ColumnsInRow(row)
                Dim v = MassMatrix(row, col)
                b(row - 1, col - 1) = New System.Numerics.Complex(v.real, v.imag)
            Next
        Next

        ' The standard problem C·x = λ·x with C = B⁻¹·A.
        If Not SolveInPlace(b, a, n) Then
            Throw New SolverException("Mass matrix is singular. Material properties may be zero.")
        End If
        Dim values() As System.Numerics.Complex = Nothing
        Dim schurVectors(,) As System.Numerics.Complex = Nothing
        DenseEigen(a, n, values, schurVectors)

        ' Keep the eigenvalues of smallest magnitude, then order them by imaginary part.
        Dim order As New List(Of Integer)(Enumerable.Range(0, n))
        order.Sort(Function(i, j) values(i).Magnitude.CompareTo(values(j).Magnitude))
        ActualNumberOfEigenVectors = Math.Min(NumberOfEigenvectors, n)
        Dim chosen As List(Of Integer) = order.GetRange(0, ActualNumberOfEigenVectors)
        chosen.Sort(Function(i, j)
                        Dim c As Integer = values(i).Imaginary.CompareTo(values(j).Imaginary)
                        If c = 0 Then c = values(i).Real.CompareTo(values(j).Real)
                        Return c
                    End Function)

        For mode = 1 To ActualNumberOfEigenVectors
            Dim k As Integer = chosen(mode - 1)
            EigenValuesReal(mode) = values(k).Real
            EigenValuesImag(mode) = values(k).Imaginary
            Dim vector() As System.Numerics.Complex = EigenvectorFromSchur(a, schurVectors, n, k)
            ' Unit length, with the largest component made real and positive.
            Dim norm As Double = 0, largest As System.Numerics.Complex = System.Numerics.Complex.Zero
            For row = 0 To n - 1
                norm += vector(row).Magnitude ^ 2
                If vector(row).Magnitude > largest.Magnitude Then largest = vector(row)
            Next
            norm = Math.Sqrt(norm)
            Dim scale As System.Numerics.Complex = System.Numerics.Complex.One
            If norm > 0 Then scale = System.Numerics.Complex.Conjugate(largest) / (largest.Magnitude * norm)
            For row = 1 To n
                Dim v As System.Numerics.Complex = vector(row - 1) * scale
                EigenvectorsReal(row, mode) = v.Real
                EigenvectorsImag(row, mode) = v.Imaginary
            Next
        Next
    End Sub

    ''' <summary>
    ''' Overwrites rhs with matrix⁻¹·rhs by Gaussian elimination with partial pivoting. matrix is
    ''' destroyed. Returns False when matrix is singular.
    ''' </summary>
    Private Shared Function SolveInPlace(ByVal matrix(,) As System.Numerics.Complex, ByVal rhs(,) As System.Numerics.Complex, ByVal n As Integer) As Boolean
        Dim scale As Double = 0
        For i = 0 To n - 1
            For j = 0 To n - 1
                scale = Math.Max(scale, matrix(i, j).Magnitude)
            Next
        Next
        If scale = 0 Then Return False
        For col = 0 To n - 1
            Dim pivot As Integer = col
            For row = col + 1 To n - 1
                If matrix(row, col).Magnitude > matrix(pivot, col).Magnitude Then pivot = row
            Next
            If matrix(pivot, col).Magnitude <= scale * 0.000000000000001 Then Return False
            If pivot <> col Then
                For j = 0 To n - 1
                    Dim t = matrix(col, j) : matrix(col, j) = matrix(pivot, j) : matrix(pivot, j) = t
                    t = rhs(col, j) : rhs(col, j) = rhs(pivot, j) : rhs(pivot, j) = t
                Next
            End If
            For row = col + 1 To n - 1
                Dim factor As System.Numerics.Complex = matrix(row, col) / matrix(col, col)
                If factor = System.Numerics.Complex.Zero Then Continue For
                For j = col To n - 1
                    matrix(row, j) -= factor * matrix(col, j)
                Next
                For j = 0 To n - 1
                    rhs(row, j) -= factor * rhs(col, j)
                Next
            Next
        Next
        For col = n - 1 To 0 Step -1
            For j = 0 To n - 1
                Dim sum As System.Numerics.Complex = rhs(col, j)
                For k = col + 1 To n - 1
                    sum -= matrix(col, k) * rhs(k, j)
                Next
                rhs(col, j) = sum / matrix(col, col)
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Eigenvalues of a general complex matrix: Householder reduction to Hessenberg form, then
    ''' shifted QR to the Schur form h = z* · (original h) · z, which is left in h with the unitary
    ''' z. values(k) is h(k, k); EigenvectorFromSchur gives its eigenvector.
    ''' </summary>
    Private Shared Sub DenseEigen(ByVal h(,) As System.Numerics.Complex, ByVal n As Integer, ByRef values() As System.Numerics.Complex, ByRef z(,) As System.Numerics.Complex)
        ReDim z(n - 1, n - 1)
        For i = 0 To n - 1
            z(i, i) = System.Numerics.Complex.One
        Next

        ' Householder reduction to upper Hessenberg form, accumulated in z.
        For k = 0 To n - 3
            Dim alpha As Double = 0
            For i = k + 1 To n - 1
                alpha += h(i, k).Magnitude ^ 2
            Next
            alpha = Math.Sqrt(alpha)
            If alpha = 0 Then Continue For
            Dim v(n - 1) As System.Numerics.Complex
            Dim x0 As System.Numerics.Complex = h(k + 1, k)
            Dim phase As System.Numerics.Complex = If(x0.Magnitude = 0, System.Numerics.Complex.One, x0 / x0.Magnitude)
            v(k + 1) = x0 + phase * alpha
            For i = k + 2 To n - 1
                v(i) = h(i, k)
            Next
            Dim vNorm As Double = 0
            For i = k + 1 To n - 1
                vNorm += v(i).Magnitude ^ 2
            Next
            If vNorm = 0 Then Continue For
            Dim beta As Double = 2 / vNorm
            ' h = (I - β v v*) h
            For j = 0 To n - 1
                Dim s As System.Numerics.Complex = System.Numerics.Complex.Zero
                For i = k + 1 To n - 1
                    s += System.Numerics.Complex.Conjugate(v(i)) * h(i, j)
                Next
                s *= beta
                For i = k + 1 To n - 1
                    h(i, j) -= v(i) * s
                Next
            Next
            ' h = h (I - β v v*), z = z (I - β v v*)
            For Each m In {h, z}
                For i = 0 To n - 1
                    Dim s As System.Numerics.Complex = System.Numerics.Complex.Zero
                    For j = k + 1 To n - 1
                        s += m(i, j) * v(j)
                    Next
                    s *= beta
                    For j = k + 1 To n - 1
                        m(i, j) -= s * System.Numerics.Complex.Conjugate(v(j))
                    Next
                Next
            Next
            For i = k + 2 To n - 1
                h(i, k) = System.Numerics.Complex.Zero
            Next
        Next

        ' Shifted QR iteration to upper triangular (Schur) form.
        Dim eps As Double = 0.0000000000000002220446
        Dim hi As Integer = n - 1
        Dim iteration As Integer = 0, totalIterations As Integer = 0
        Dim cs(n - 1), sn(n - 1) As System.Numerics.Complex
        Do While hi > 0
            Dim lo As Integer = hi
            Do While lo > 0
                Dim size As Double = h(lo - 1, lo - 1).Magnitude + h(lo, lo).Magnitude
                If size = 0 Then size = 1
                If h(lo, lo - 1).Magnitude <= eps * size Then Exit Do
                lo -= 1
            Loop
            If lo > 0 Then h(lo, lo - 1) = System.Numerics.Complex.Zero
            If lo = hi Then
                hi -= 1
                iteration = 0
                Continue Do
            End If
            iteration += 1
            totalIterations += 1
            If totalIterations > 60 * n Then Throw New SolverException("Eigenvalue solver did not converge.")

            ' Wilkinson shift from the trailing 2x2 block, with an exceptional shift now and then.
            Dim mu As System.Numerics.Complex
            If iteration Mod 11 = 10 Then
                mu = h(hi, hi) + h(hi, hi - 1).Magnitude * 0.75
            Else
                Dim a11 = h(hi - 1, hi - 1), a12 = h(hi - 1, hi), a21 = h(hi, hi - 1), a22 = h(hi, hi)
                Dim halfTrace = (a11 + a22) / 2
                Dim disc = System.Numerics.Complex.Sqrt((a11 - a22) * (a11 - a22) / 4 + a12 * a21)
                Dim mu1 = halfTrace + disc, mu2 = halfTrace - disc
                mu = If((mu1 - a22).Magnitude < (mu2 - a22).Magnitude, mu1, mu2)
            End If

            For k = lo To hi
                h(k, k) -= mu
            Next
            ' Rotations from the left make the block upper triangular.
            For k = lo To hi - 1
                Dim a = h(k, k), b = h(k + 1, k)
                Dim r As Double = Math.Sqrt(a.Magnitude ^ 2 + b.Magnitude ^ 2)
                If r = 0 Then
                    cs(k) = System.Numerics.Complex.One : sn(k) = System.Numerics.Complex.Zero
                Else
                    cs(k) = a / r : sn(k) = b / r
                End If
                Dim cc = System.Numerics.Complex.Conjugate(cs(k)), sc = System.Numerics.Complex.Conjugate(sn(k))
                For j = k To n - 1
                    Dim top = h(k, j), bottom = h(k + 1, j)
                    h(k, j) = cc * top + sc * bottom
                    h(k + 1, j) = -sn(k) * top + cs(k) * bottom
                Next
            Next
            ' The same rotations from the right complete the step; z accumulates them.
            For k = lo To hi - 1
                Dim cc = System.Numerics.Complex.Conjugate(cs(k)), sc = System.Numerics.Complex.Conjugate(sn(k))
                For i = 0 To Math.Min(k + 2, hi)
                    Dim left = h(i, k), right = h(i, k + 1)
                    h(i, k) = left * cs(k) + right * sn(k)
                    h(i, k + 1) = -left * sc + right * cc
                Next
                For i = 0 To n - 1
                    Dim left = z(i, k), right = z(i, k + 1)
                    z(i, k) = left * cs(k) + right * sn(k)
                    z(i, k + 1) = -left * sc + right * cc
                Next
            Next
            For k = lo To hi
                h(k, k) += mu
            Next
        Loop

        ReDim values(n - 1)
        For i = 0 To n - 1
            values(i) = h(i, i)
        Next
    End Sub

    ''' <summary>
    ''' Eigenvector k of the original matrix from its Schur form h and unitary z: back substitution
    ''' in the triangle, then back to the original basis.
    ''' </summary>
    Private Shared Function EigenvectorFromSchur(ByVal h(,) As System.Numerics.Complex, ByVal z(,) As System.Numerics.Complex, ByVal n As Integer, ByVal k As Integer) As System.Numerics.Complex()
        Dim norm As Double = 0
        For i = 0 To n - 1
            For j = i To n - 1
                norm = Math.Max(norm, h(i, j).Magnitude)
            Next
        Next
        Dim small As Double = Math.Max(norm, 1.0E-300) * 0.0000000000000002220446
        Dim y(n - 1) As System.Numerics.Complex
        y(k) = System.Numerics.Complex.One
        For i = k - 1 To 0 Step -1
            Dim sum As System.Numerics.Complex = System.Numerics.Complex.Zero
            For j = i + 1 To k
                sum += h(i, j) * y(j)
            Next
            Dim denominator As System.Numerics.Complex = h(i, i) - h(k, k)
            If denominator.Magnitude < small Then denominator = small
            y(i) = -sum / denominator
        Next
        Dim vector(n - 1) As System.Numerics.Complex
        For i = 0 To n - 1
            Dim sum As System.Numerics.Complex = System.Numerics.Complex.Zero
            For j = 0 To k
                sum += z(i, j) * y(j)
            Next
            vector(i) = sum
        Next
        Return vector
    End Function
End Class
