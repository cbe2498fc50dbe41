''' <summary>
''' Upper triangle of a symmetric complex matrix in three-array CSR form: ia holds one-based term
''' numbers per row, ja holds one-based column dofs, and a holds the values. Dofs run 1..TotalDOFs,
''' and slot 0 of the link arrays is never filled.
''' </summary>
Friend Class SparseMatrixComplexSymmetric
    Public TotalDOFs As Integer
    'Define zero-based arrays in UParaDiSo style
    Private DofLinks() As List(Of Integer)
    Private ColumnLinks() As List(Of Integer)
    Public a() As MathDll.MKL_Complex16   ' the full matrix (better be invertible)
    Public ia() As Integer  ' index of the first value in row i
    Public ja() As Integer  ' col index of values in row i

    Public Sub StartDefiningNonZeros(ByVal numberOfDofs As Integer)
        TotalDOFs = numberOfDofs
        ReDim DofLinks(TotalDOFs)
        For DofIndex = 1 To TotalDOFs
            DofLinks(DofIndex) = New List(Of Integer)
        Next
        ReDim ColumnLinks(TotalDOFs)
        For DofIndex = 1 To TotalDOFs
            ColumnLinks(DofIndex) = New List(Of Integer)
        Next
        'All diagonal terms are non-zero
        For DofIndex As Integer = 1 To numberOfDofs
            SetNonZeroInStructure(DofIndex, DofIndex)
        Next
    End Sub

    Public Sub SetNonZeroInStructure(ByVal globalDofRow As Integer, ByVal globalDofCol As Integer)
        ' Lower-triangle requests are dropped, so only pairs with globalDofCol >= globalDofRow
        ' enter the structure. The Contains checks keep repeated calls from adding a term twice.
        If globalDofCol < globalDofRow Then Exit Sub 'Only allow upper triangular terms, including the diagonal
        If Not DofLinks(globalDofRow).Contains(globalDofCol) Then
            DofLinks(globalDofRow).Add(globalDofCol)
        End If
        If Not ColumnLinks(globalDofCol).Contains(globalDofRow) Then
            ColumnLinks(globalDofCol).Add(globalDofRow)
        End If
    End Sub
    ''' <summary>
    ''' Run this after every SetNonZeroInStructure call; later calls do not reach a, ia or ja. ReDim
    ''' leaves each value at its type's default.
    ''' </summary>
    Public Sub AllocateMatrix()
        Dim UppersInSparseMatrix As Integer
        Dim NonZeros As Integer = UBound(DofLinks)
        UppersInSparseMatrix = 0
        For Index = 1 To NonZeros
            UppersInSparseMatrix += DofLinks(Index).Count
        Next
        ReDim a(UppersInSparseMatrix - 1)
        ReDim ja(UppersInSparseMatrix - 1)
        ReDim ia(NonZeros)
        Dim Term As Integer
        Term = 1
        For Index = 1 To NonZeros
            ' Sorting each row's columns is what lets MatrixSearch bisect and lets SparseRow stop
            ' early at maxDof.
            DofLinks(Index).Sort()
            ia(Index - 1) = Term
            For Each link In DofLinks(Index)
                ja(Term - 1) = link
                Term += 1
            Next
        Next
        ' Example: rows {1,2} and {2} give ia = 1,3,4 and ja = 1,2,2.
        ia(NonZeros) = UppersInSparseMatrix + 1
    End Sub

    ''' <summary>
    ''' Returns the zero-based index into a and ja, or -1 when that column is not stored in the row.
    ''' Row must lie in 1..TotalDOFs.
    ''' </summary>
    Private Function MatrixSearch(ByVal row As Integer, ByVal col As Integer) As Integer
        'Search for this column in the given row
        Dim StartValue As Integer = ia(row - 1) - 1 'Subtract one from VBs array start index
        ' StartValue and EndValue are exclusive one-based term bounds, and a width below 2 leaves
        ' no candidate. Example: with ia = 1,3, row 1 searches terms 1 and 2 between bounds 0 and
        ' 3.
        Dim EndValue As Integer = ia(row) - 1 + 1 'Subtract one from VBs array start index
        'Find the starting value by bisection
        Dim middle As Integer
        Do
            middle = (EndValue - StartValue) \ 2
            If middle <= 0 Then Exit Do
            middle += StartValue
            If ja(middle - 1) < col Then
                StartValue = middle
            ElseIf ja(middle - 1) > col Then
                EndValue = middle
            Else
                Exit Do
            End If
        Loop
        If middle > 0 Then
            MatrixSearch = middle - 1
        Else
            MatrixSearch = -1 'There's no entry in a[] corresponding to this column
        End If
    End Function
    ''' <summary>
    ''' Reads at lower-triangle positions map to the stored upper term. Missing terms and dofs below
    ''' 1 read as the default value.
    ''' </summary>
    Default Public Property Value(ByVal Row As Integer, ByVal Col As Integer) As MathDll.MKL_Complex16
        'Swap row and column if necessary, and find which a[] it is
        Get
            Dim Coefficient As Integer
            Dim Dof1, Dof2 As Integer
            If Col < Row Then
                Dof1 = Col
                Dof2 = Row
            Else
                Dof1 = Row
                Dof2 = Col
            End If
            If Dof1 <= 0 Then Exit Property
            Coefficient = MatrixSearch(Dof1, Dof2)
            If Coefficient >= 0 Then
                Value = a(Coefficient)
            Else
                Value = Nothing
            End If
        End Get
        Set(ByVal value As MathDll.MKL_Complex16)
            ' Writes below the diagonal are ignored rather than mirrored, and writes to unstored
            ' terms are dropped.
            If Col < Row Then Exit Property
            Dim Coefficient As Integer = MatrixSearch(Row, Col)
            If Coefficient >= 0 Then a(Coefficient) = value
        End Set
    End Property
    ''' <summary>
    ''' Only upper terms are stored, so every term in a row past lastDof has a column past lastDof,
    ''' and those rows vanish entirely.
    ''' </summary>
    Public Sub ShrinkMatrices(ByVal lastDof As Integer)
        'Remove all rows and columns with col > lastDof 
        'First build arrays indicating which terms are to be removed.
        Dim shouldRemove(UBound(ja)) As Boolean
        Dim newia(TotalDOFs) As Integer
        Dim Term As Integer = 0
        For Row As Integer = 0 To TotalDOFs - 1
            ' newia(Row) counts the terms removed from earlier rows; subtracting it shifts each
            ' row start down.
            newia(Row) = Term
            For Column = ia(Row) - 1 To ia(Row + 1) - 2
                If ja(Column) > lastDof Then
                    shouldRemove(Column) = True
                    Term += 1
                End If
            Next
        Next
        For Row = 0 To TotalDOFs
            ia(Row) -= newia(Row)
        Next
        ' a and ja keep their length; ia(lastDof) - 1 is the new count of valid terms.
        ReDim Preserve ia(lastDof)
        'Now use the arrays to remove entries in a() and in ja().
        Dim NextTerm As Integer = 0
        ' Compacting in place works because NextTerm never passes Column.
        For Column As Integer = 0 To UBound(ja)
            If shouldRemove(Column) Then
                Continue For
            End If
            a(NextTerm) = a(Column)
            ja(NextTerm) = ja(Column)
            NextTerm += 1
        Next
        TotalDOFs = lastDof
    End Sub

End Class
''' <summary>
''' Collects one full row of a symmetric matrix stored as its upper triangle. Terms left of the
''' diagonal come from the column links and the rest from the row itself, so GlobalDofs ends up
''' ascending, which Search relies on.
''' </summary>
Friend Class SparseRow
    Private MatrixValues() As Double
    Private MatrixSearcher As DelegateTwoIntegersToInteger
    Private RowDof As Integer
    Public GlobalIndices As New List(Of Integer)
    Public GlobalDofs As New List(Of Integer)
    Public Values As New List(Of Double)
    Public Sub New(ByVal ia() As Integer, ByVal ja() As Integer, ByVal a() As Double, ByVal columnLinks As IEnumerable(Of Integer), ByVal matrixSearch As DelegateTwoIntegersToInteger, ByVal dof As Integer, Optional ByVal maxDof As Integer? = Nothing)
        ' Arrays are references, so Store writes back into the caller's a.
        MatrixValues = a
        MatrixSearcher = matrixSearch
        RowDof = dof
        Dim SortedColumnLinks As New List(Of Integer)(columnLinks)
        SortedColumnLinks.Sort()
        For Each ColumnLink In SortedColumnLinks
            ' The diagonal is excluded here because the upper loop below already adds it.
            If ColumnLink < dof Then
                Dim NewIndex As Integer = matrixSearch(ColumnLink, dof)
                GlobalIndices.Add(NewIndex)
                GlobalDofs.Add(ColumnLink)
                Values.Add(a(NewIndex))
            End If
        Next
        'Add upper terms
        For Index As Integer = ia(dof - 1) To ia(dof) - 1
            Dim ColumnLink As Integer = ja(Index - 1)
            If maxDof IsNot Nothing Then
                ' Stopping at the first column past maxDof relies on ja being sorted within the
                ' row.
                If ColumnLink > maxDof Then
                    Exit For
                End If
            End If
            GlobalIndices.Add(Index - 1)
            GlobalDofs.Add(ColumnLink)
            Values.Add(a(Index - 1))
        Next
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return GlobalIndices.Count
        End Get
    End Property
    ''' <summary>
    ''' Writes the edited Values back to the positions they were read from.
    ''' </summary>
    Public Sub Store()
        For Index = 0 To GlobalIndices.Count - 1
            MatrixValues(GlobalIndices(Index)) = Values(Index)
        Next
    End Sub
    ''' <summary>
    ''' Store mirror entries with dofs offset by "offset".
    ''' </summary>
    ''' <param name="offset"></param>
    ''' <remarks></remarks>
    Public Sub StoreOffset(ByVal offset As Integer)
        ' Applies this row to the block shifted by offset while keeping the upper-triangle
        ' orientation. Throws E072252 if a shifted term is not stored.
        For Index = 0 To GlobalDofs.Count - 1
            Dim GlobalDof As Integer = GlobalDofs(Index)
            Dim n As Integer
            If GlobalDof >= RowDof Then
                'Searching in upper term
                n = MatrixSearcher(RowDof + offset, GlobalDof + offset)
            Else
                'Searching in lower term
                n = MatrixSearcher(GlobalDof + offset, RowDof + offset)
            End If
            If n >= 0 Then
                MatrixValues(n) = Values(Index)
            Else
                Throw New Exception("E072252")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a position in GlobalDofs and Values, not a matrix index. Throws E062223 with the row
    ''' and requested dof when the dof is absent.
    ''' </summary>
    Public Function Search(ByVal dof As Integer) As Integer
        'Bisection search from first zero at or to the right of this column and last zero
        Dim StartValue As Integer = -1
        Dim EndValue As Integer = GlobalDofs.Count
        Dim Middle As Integer
        Do
            ' Bounds are exclusive, and Middle ends up as StartValue + (EndValue - StartValue) \
            ' 2; for example, bounds -1 and 5 give 2.
            Middle = (EndValue - StartValue) \ 2 - 1
            If Middle < 0 Then Exit Do
            Middle += StartValue + 1 'Leaves MiddleValue as the array index of the middle of the region between the indices of StartValue and EndValue
            If GlobalDofs(Middle) < dof Then
                StartValue = Middle
            ElseIf GlobalDofs(Middle) > dof Then
                EndValue = Middle
            Else
                Return Middle
            End If
        Loop
        Throw New Exception("E062223 " & RowDof.ToString & ", " & dof.ToString)
    End Function

End Class
