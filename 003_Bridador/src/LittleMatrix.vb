''' <summary>
''' A small dense matrix of doubles with 1-based row and column indexing over one flat array stored
''' column by column, so element (r, c) lives at (c - 1) * NumRows + r - 1 and the column count is
''' derived from the array length. Static factories build 3x3 matrices from vectors, axes, angles
''' and skew forms. Instance methods cover arithmetic, transposes, closed-form inverses and
''' determinants, and conversion to text or a SlimDX matrix. Multiplication, QR and linear solves
''' are handed to the MathDll routines. Many methods that take or return Double() use a 1-based
''' convention in which element 0 is ignored or left zero.
''' </summary>
Friend Class LittleMatrix
    ''' <summary>
    ''' Column-major storage; its length divided by NumRows gives NumColumns, so both must stay
    ''' consistent when either is replaced.
    ''' </summary>
    Public Matrix1D As Double()

    Public NumRows As Integer

    Public Sub New(ByVal newRows As Integer, ByVal newCols As Integer)
        ' A new array starts at zero, which several factories rely on for the entries they never
        ' set.
        ReDim Matrix1D(newRows * newCols - 1)
        NumRows = newRows
    End Sub

    Public Sub New(ByVal newRows As Integer, ByVal matrix1D As Double())
        ' The given array is kept by reference, not copied, so later writes through either
        ' reference are seen by both.
        Me.Matrix1D = matrix1D
        NumRows = newRows
    End Sub

    Public Shared Function FromVector6ToTensor(ByVal fromVector6 As Vector6) As LittleMatrix
        Dim outMatrix As New LittleMatrix(3, 3)
        For i = 1 To 3
            For j = 1 To 3
                ' Each entry (i, j) is read from the Vector6 at the index
                ' CommonUtilities.ContractTensorIndices gives for that pair.
                outMatrix(i, j) = fromVector6(CommonUtilities.ContractTensorIndices(i, j))
            Next
        Next
        Return outMatrix
    End Function

    Public Shared Function Skew(ByVal fromVector As VectorDouble) As LittleMatrix
        ' Skew(v) times w equals the cross product v × w; for example, row 1 gives -vz*wy + vy*wz.
        ' The diagonal stays zero from construction.
        Dim outMatrix As New LittleMatrix(3, 3)
        outMatrix(1, 2) = -fromVector.Z
        outMatrix(1, 3) = fromVector.Y
        outMatrix(2, 3) = -fromVector.X
        outMatrix(2, 1) = fromVector.Z
        outMatrix(3, 1) = -fromVector.Y
        outMatrix(3, 2) = fromVector.X
        Return outMatrix
    End Function

    Public Sub New(ByVal fromArray0 As Double(,))
        ' The 0-based two-dimensional array is copied into this 1-based matrix, so fromArray0(0,
        ' 0) becomes Value(1, 1).
        NumRows = fromArray0.GetUpperBound(0) + 1
        Dim j As Integer
        j = fromArray0.GetUpperBound(1) + 1
        ReDim Matrix1D(NumRows * j - 1)
        For i = 1 To NumRows
            For k = 1 To j
                Me.Value(i, k) = fromArray0(i - 1, k - 1)
            Next
        Next
    End Sub

    Public Sub New(ByVal fromColumnArray As Double())
        ' The upper bound is taken as the row count because element 0 is skipped: a 7-element
        ' array (bounds 0..6) gives a 6x1 column built from elements 1..6.
        NumRows = fromColumnArray.GetUpperBound(0)
        ReDim Matrix1D(NumRows - 1)
        For row = 1 To NumRows
            Value(row, 1) = fromColumnArray(row)
        Next
    End Sub

    Public Sub New(ByVal fromVector6 As Vector6)
        ' Chains to the column-array constructor, so the Vector6 array is read with the same
        ' 1-based convention.
        Me.New(fromVector6.ToArray)
    End Sub

    Function Clone() As LittleMatrix
        Dim outMatrix As New LittleMatrix(NumRows, NumColumns)
        ' The values are copied into the clone's own fresh array, so the clone and this matrix can
        ' change independently.
        Array.Copy(Matrix1D, outMatrix.Matrix1D, Matrix1D.Length)
        Return outMatrix
    End Function

    ReadOnly Property NumColumns() As Integer
        Get
            ' Integer division of the element count by the row count; for example, 12 elements
            ' with 3 rows give 4 columns.
            Return (UBound(Matrix1D) + 1) \ NumRows
        End Get
    End Property

    Default Public Property Value(ByVal row As Integer, ByVal col As Integer) As Double
        Get
            ' Column-major offset; in a 3x3 matrix, Value(2, 3) maps to (3 - 1) * 3 + 2 - 1 = 7.
            Return Matrix1D((col - 1) * NumRows + row - 1)
        End Get
        Set(ByVal Value As Double)
            Matrix1D((col - 1) * NumRows + row - 1) = Value
        End Set
    End Property

    Public Sub EnforceSymmetryFromUpperTriangle()
        If NumRows <> NumColumns Then
            Throw New Exception("E987422")
        End If
        For row = 1 To NumRows
            ' Only entries below the diagonal are overwritten, each from its mirror above it, so
            ' the upper triangle and diagonal are the source of truth.
            For column As Integer = 1 To row - 1
                Value(row, column) = Value(column, row)
            Next
        Next
    End Sub

    Public Shared Function FromColumnVectors(ByVal xAxis As VectorDouble, ByVal yAxis As VectorDouble, ByVal zAxis As VectorDouble) As LittleMatrix
        Dim outMatrix As New LittleMatrix(3, 3)
        outMatrix(1, 1) = xAxis.X
        outMatrix(2, 1) = xAxis.Y
        outMatrix(3, 1) = xAxis.Z
        outMatrix(1, 2) = yAxis.X
        outMatrix(2, 2) = yAxis.Y
        outMatrix(3, 2) = yAxis.Z
        outMatrix(1, 3) = zAxis.X
        outMatrix(2, 3) = zAxis.Y
        outMatrix(3, 3) = zAxis.Z
        Return outMatrix
    End Function

    Public Shared Function FromColumnVectors(ByVal columns As VectorDouble()) As LittleMatrix
        ' Element 0 of the array is skipped, so an array of length 4 yields a 3x3 matrix built
        ' from columns(1) to columns(3).
        Dim numColumns As Integer = columns.Length - 1
        Dim outMatrix As New LittleMatrix(3, numColumns)
        For column As Integer = 1 To numColumns
            outMatrix(1, column) = columns(column).X
            outMatrix(2, column) = columns(column).Y
            outMatrix(3, column) = columns(column).Z
        Next
        Return outMatrix
    End Function

    Public Shared Function FromRowVectors(ByVal xAxis As VectorDouble, ByVal yAxis As VectorDouble, ByVal zAxis As VectorDouble) As LittleMatrix
        Dim outMatrix As New LittleMatrix(3, 3)
        outMatrix(1, 1) = xAxis.X
        outMatrix(1, 2) = xAxis.Y
        outMatrix(1, 3) = xAxis.Z
        outMatrix(2, 1) = yAxis.X
        outMatrix(2, 2) = yAxis.Y
        outMatrix(2, 3) = yAxis.Z
        outMatrix(3, 1) = zAxis.X
        outMatrix(3, 2) = zAxis.Y
        outMatrix(3, 3) = zAxis.Z
        Return outMatrix
    End Function

    Public Shared Function RotationMatrixAxisAngle(ByVal axis As VectorDouble, ByVal angle As Double) As LittleMatrix
        Dim outMatrix As New LittleMatrix(3, 3)
        Dim c As Double, s As Double, omc As Double
        ' The angle is in radians, since it goes to Math.Cos and Math.Sin. The entries follow the
        ' axis-angle rotation formula, which yields a rotation only when the axis has unit length.
        ' With angle 0, c = 1 and omc = 0, so the result is the identity.
        c = Math.Cos(angle)
        s = Math.Sin(angle)
        omc = 1 - c
        outMatrix.Value(1, 1) = axis.X * axis.X * omc + c
        outMatrix.Value(2, 1) = axis.Y * axis.X * omc + axis.Z * s
        outMatrix.Value(3, 1) = axis.Z * axis.X * omc - axis.Y * s
        outMatrix.Value(1, 2) = axis.X * axis.Y * omc - axis.Z * s
        outMatrix.Value(2, 2) = axis.Y * axis.Y * omc + c
        outMatrix.Value(3, 2) = axis.Z * axis.Y * omc + axis.X * s
        outMatrix.Value(1, 3) = axis.X * axis.Z * omc + axis.Y * s
        outMatrix.Value(2, 3) = axis.Y * axis.Z * omc - axis.X * s
        outMatrix.Value(3, 3) = axis.Z * axis.Z * omc + c
        Return outMatrix
    End Function

    Public Shared Function Identity(ByVal rows As Integer) As LittleMatrix
        Dim outIdentity As New LittleMatrix(rows, rows)
        For i = 1 To rows
            outIdentity.Value(i, i) = 1
        Next
        Return outIdentity
    End Function

    Public Sub MatrixMatrixMultiply(ByVal left As LittleMatrix, ByVal right As LittleMatrix, Optional ByVal factor As Double = 1, Optional ByVal transLeft As Boolean = False, Optional ByVal transRight As Boolean = False)
        ' The transpose flags go to the library as 0 or 1. This matrix is the output and supplies
        ' the row and column counts of the result, and the inner dimension is taken from right:
        ' its column count when it is transposed, otherwise its row count.
        Dim nTransLeft As Integer = If(transLeft, 1, 0)
        Dim nTransRight As Integer = If(transRight, 1, 0)
        If transRight Then
            MathDll.MatrixMatrix64(nTransLeft, nTransRight, NumRows, NumColumns, right.NumColumns, factor, left.Matrix1D, right.Matrix1D, Matrix1D)
        Else
            MathDll.MatrixMatrix64(nTransLeft, nTransRight, NumRows, NumColumns, right.NumRows, factor, left.Matrix1D, right.Matrix1D, Matrix1D)
        End If
    End Sub

    Private Sub MatrixMatrixMultiplyManaged(ByVal left As LittleMatrix, ByVal right As LittleMatrix, Optional ByVal factor As Double = 1, Optional ByVal transLeft As Boolean = False, Optional ByVal transRight As Boolean = False)
        Throw New Exception("E052135")
    End Sub

    Public Property ColumnVector(ByVal column As Integer) As VectorDouble
        Get
            ' Only the row count is checked, so this works for any number of columns.
            If NumRows = 3 Then
                Return New VectorDouble(Value(1, column), Value(2, column), Value(3, column))
            Else
                Throw New Exception("E112324")
            End If
        End Get
        Set(ByVal Value2 As VectorDouble)
            If NumRows = 3 Then
                Value(1, column) = Value2.X
                Value(2, column) = Value2.Y
                Value(3, column) = Value2.Z
            Else
                Throw New Exception("E112325")
            End If
        End Set
    End Property

    Public Property RowVector(ByVal row As Integer) As VectorDouble
        Get
            If NumColumns = 3 Then
                Return New VectorDouble(Value(row, 1), Value(row, 2), Value(row, 3))
            Else
                Throw New Exception("E292326")
            End If
        End Get
        Set(ByVal Value2 As VectorDouble)
            If NumColumns = 3 Then
                Value(row, 1) = Value2.X
                Value(row, 2) = Value2.Y
                Value(row, 3) = Value2.Z
            Else
                Throw New Exception("E292327")
            End If
        End Set
    End Property

    Public Function Column(ByVal col As Integer) As Double()
        ' The array has NumRows + 1 elements; index 0 stays zero and the column fills indices
        ' 1..NumRows.
        Dim result(NumRows) As Double
        For i = 1 To NumRows
            result(i) = Value(i, col)
        Next
        Return result
    End Function

    Public Function QR() As Double()
        Dim b(NumRows - 1) As Double
        ' The library overwrites the matrix it is given with the factors, so it gets a copy and
        ' this matrix keeps its values.
        MathDll.QRDecompose(NumRows, NumColumns, Clone().Matrix1D, b)
        Return b
    End Function

    Public Sub Solve(ByVal rHS As Double(), ByRef solution As Double())
        ' The copy is laid out row by row (i * NumRows + j), unlike the column-major Matrix1D that
        ' SolveColumnEquations passes directly. The two methods therefore give the same routine
        ' differently ordered data and are not interchangeable. The returned status in retval is
        ' not examined.
        Dim a(NumRows * NumRows - 1) As Double
        For i = 0 To NumRows - 1
            For j = 0 To NumRows - 1
                a(i * NumRows + j) = Value(i + 1, j + 1)
            Next
        Next
        Dim retval As Integer
        MathDll.SolveGeneralLinear(NumRows, a, rHS, solution, retval)
    End Sub

    Public Sub SolveColumnEquations(ByVal rHS As Double(), ByRef solution As Double())
        Dim retval As Integer
        MathDll.SolveGeneralLinear(NumRows, Matrix1D, rHS, solution, retval)
    End Sub

    Public Function Times(ByVal vector As VectorDouble) As VectorDouble
        Times = New VectorDouble
        TimesVector(vector.X, vector.Y, vector.Z, Times.X, Times.Y, Times.Z)
    End Function

    Public Function TransposeTimes(ByVal vector As VectorDouble) As VectorDouble
        TransposeTimes = New VectorDouble
        TransposeTimes(vector.X, vector.Y, vector.Z, TransposeTimes.X, TransposeTimes.Y, TransposeTimes.Z)
    End Function

    Public Function TimesVector(ByVal vector As Double()) As Double()
        Dim result(NumRows) As Double
        For i = 1 To NumRows
            For j = 1 To NumColumns
                result(i) += Value(i, j) * vector(j)
            Next
        Next
        Return result
    End Function

    Public Sub TimesVector(ByRef vecX As Double, ByRef vecY As Double, ByRef vecZ As Double)
        ' This in-place form is valid because the inner overload takes its inputs ByVal: all three
        ' are copied before any output is written, so writing outX cannot change the vecY that is
        ' used next.
        TimesVector(vecX, vecY, vecZ, vecX, vecY, vecZ)
    End Sub

    Public Sub TimesVector(ByVal vecX As Double, ByVal vecY As Double, ByVal vecZ As Double, ByRef outX As Double, ByRef outY As Double, ByRef outZ As Double)
        ' Only the row count is checked; entries in columns 1 to 3 must exist.
        If (NumRows = 3) Then
            outX = Value(1, 1) * vecX + Value(1, 2) * vecY + Value(1, 3) * vecZ
            outY = Value(2, 1) * vecX + Value(2, 2) * vecY + Value(2, 3) * vecZ
            outZ = Value(3, 1) * vecX + Value(3, 2) * vecY + Value(3, 3) * vecZ
        Else
            Throw New Exception("E819833")
        End If
    End Sub

    Public Sub TransposeTimes(ByVal vecX As Double, ByVal vecY As Double, ByVal vecZ As Double, ByRef outX As Double, ByRef outY As Double, ByRef outZ As Double)
        If (NumRows = 3) Then
            ' Uses column i of this matrix as row i, giving the transpose times the vector without
            ' building the transpose.
            outX = Value(1, 1) * vecX + Value(2, 1) * vecY + Value(3, 1) * vecZ
            outY = Value(1, 2) * vecX + Value(2, 2) * vecY + Value(3, 2) * vecZ
            outZ = Value(1, 3) * vecX + Value(2, 3) * vecY + Value(3, 3) * vecZ
        Else
            Throw New Exception("E819834")
        End If
    End Sub

    Public Function Transpose() As LittleMatrix
        ' The result has the row and column counts swapped.
        Transpose = New LittleMatrix(NumColumns, NumRows)
        For i = 1 To NumRows
            For j = 1 To NumColumns
                Transpose.Value(j, i) = Value(i, j)
            Next
        Next
    End Function

    Public Shared Function OuterProduct(ByVal left As VectorDouble, ByVal right As VectorDouble) As LittleMatrix
        OuterProduct = New LittleMatrix(3, 3)
        For i = 1 To 3
            For j = 1 To 3
                ' Uses the VectorDouble indexer with indices 1 to 3.
                OuterProduct.Value(i, j) = left(i) * right(j)
            Next
        Next
    End Function

    Public Function Inverse(Optional ByVal bigSymmetric As Boolean = False, Optional ByVal transformLT As Boolean = False) As LittleMatrix
        If NumRows <> NumColumns Then Throw New Exception("E232323")
        Inverse = Nothing
        If NumRows = 1 Then
            Dim det As Double = Determinant()
            ' When CommonUtilities.NonZero rejects the determinant, Inverse stays Nothing, so
            ' callers must handle a Nothing result for singular 1x1, 2x2 and 3x3 matrices.
            If CommonUtilities.NonZero(det) Then
                Inverse = New LittleMatrix(1, 1)
                Inverse.Value(1, 1) = 1.0 / det
            End If
        ElseIf NumRows = 2 Then
            Dim det As Double = Determinant()
            If CommonUtilities.NonZero(det) Then
                Inverse = New LittleMatrix(2, 2)
                Inverse.Value(1, 1) = Value(2, 2) / det
                Inverse.Value(1, 2) = -Value(1, 2) / det
                Inverse.Value(2, 1) = -Value(2, 1) / det
                Inverse.Value(2, 2) = Value(1, 1) / det
            End If
        ElseIf NumRows = 3 Then
            Dim det As Double = Determinant()
            If CommonUtilities.NonZero(det) Then
                Inverse = New LittleMatrix(3, 3)
                ' Each entry is a cofactor of the transposed matrix divided by the determinant
                ' (adjugate over determinant).
                Inverse.Value(1, 1) = (Value(2, 2) * Value(3, 3) - Value(3, 2) * Value(2, 3)) / det
                Inverse.Value(1, 2) = (Value(1, 3) * Value(3, 2) - Value(3, 3) * Value(1, 2)) / det
                Inverse.Value(1, 3) = (Value(1, 2) * Value(2, 3) - Value(2, 2) * Value(1, 3)) / det
                Inverse.Value(2, 1) = (Value(2, 3) * Value(3, 1) - Value(3, 3) * Value(2, 1)) / det
                Inverse.Value(2, 2) = (Value(1, 1) * Value(3, 3) - Value(3, 1) * Value(1, 3)) / det
                Inverse.Value(2, 3) = (Value(1, 3) * Value(2, 1) - Value(2, 3) * Value(1, 1)) / det
                Inverse.Value(3, 1) = (Value(2, 1) * Value(3, 2) - Value(3, 1) * Value(2, 2)) / det
                Inverse.Value(3, 2) = (Value(1, 2) * Value(3, 1) - Value(3, 2) * Value(1, 1)) / det
                Inverse.Value(3, 3) = (Value(1, 1) * Value(2, 2) - Value(2, 1) * Value(1, 2)) / det
            End If
        ElseIf bigSymmetric Then
            Dim info As Integer
            ' Packed upper-triangle storage: (i, j) with i <= j goes to index i + j(j-1)/2 - 1, so
            ' (1,1)→0, (1,2)→1, (2,2)→2, (1,3)→3. aP holds the identity in that layout, and only
            ' the upper triangle of this matrix is read.
            Dim aP(NumRows * (NumRows + 1) \ 2 - 1) As Double
            For i = 1 To NumRows
                Dim c As Integer = i
                aP(i + c * (c - 1) \ 2 - 1) = 1.0
            Next
            Dim diagM((NumRows * (NumRows + 1)) \ 2 - 1) As Double
            For i = 1 To NumRows
                For j = i To NumRows
                    diagM(i + j * (j - 1) \ 2 - 1) = Value(i, j)
                Next
            Next
            Dim w2(NumRows) As Double
            Dim work As Double() = New Double(NumRows * NumRows - 1) {}
            ' On return, w2 is read as one value per column and work as an NxN column-major
            ' matrix. Any nonzero info makes the method return Nothing.
            MathDll.SolveLAPACKReal(NumRows, diagM, aP, 1, NumRows, w2, work, info)
            If info <> 0 Then
                Inverse = Nothing
                Exit Function
            End If
            Dim diagMatrix As New LittleMatrix(NumRows, NumRows)
            For i = 1 To NumRows
                ' A zero value in w2 gives an infinite reciprocal, which the check below turns
                ' into a Nothing result.
                diagMatrix.Value(i, i) = 1.0 / w2(i - 1)
            Next
            For k = 1 To NumRows
                If CommonUtilities.IsNaNOrInfinity(diagMatrix.Value(k, k)) Then
                    Inverse = Nothing
                    Exit Function
                End If
            Next
            Dim eigenMatrix As New LittleMatrix(NumRows, NumRows) With {
                .Matrix1D = work
            }
            ' The result is E·diag(1/w)·Eᵀ. This equals the inverse when E holds orthonormal
            ' eigenvectors and w the matching eigenvalues. Copying the upper triangle down
            ' afterwards removes rounding differences between mirrored entries.
            Inverse = eigenMatrix.Times(diagMatrix).Times(eigenMatrix.Transpose)
            Inverse.EnforceSymmetryFromUpperTriangle()
        ElseIf transformLT Then
            ' Treats this as a 4x4 transform in which the upper-left 3x3 block is C and row 4,
            ' columns 1 to 3, is d. The result is C⁻¹ in the upper block, -dC⁻¹ in row 4 and 1 at
            ' (4, 4). Column 4 above the diagonal stays zero, and this matrix's own column 4 is
            ' not read. Example: with C the identity and d = (1, 2, 3), row 4 becomes (-1, -2,
            ' -3).
            Dim C As New LittleMatrix(3, 3)
            For i = 1 To 3
                For j = 1 To 3
                    C.Value(i, j) = Value(i, j)
                Next
            Next
            Dim d As New VectorDouble(Me.Value(4, 1), Me.Value(4, 2), Me.Value(4, 3))
            Dim invC As LittleMatrix = C.Inverse()
            Dim CTD As VectorDouble = invC.TransposeTimes(d)
            Dim DC As VectorDouble = CTD.Times(-1.0)
            Inverse = New LittleMatrix(4, 4)
            For i = 1 To 3
                For j = 1 To 3
                    Inverse.Value(i, j) = invC.Value(i, j)
                    Inverse.Value(4, j) = DC(j)
                Next
            Next
            Inverse.Value(4, 4) = 1.0
        Else
            ' A square matrix larger than 3x3 with neither flag set has no inverse path.
            Throw New Exception("E024978")
        End If
    End Function

    Public Sub Clear()
        Array.Clear(Matrix1D, 0, Matrix1D.Length)
    End Sub

    Public Sub NormalizeColumns()
        Dim total As Double
        For col = 1 To NumColumns
            total = 0
            For row = 1 To NumRows
                ' Each column is divided by its Euclidean length, so a column of all zeros becomes
                ' NaN (0/0).
                total += Value(row, col) ^ 2
            Next
            For row = 1 To NumRows
                Value(row, col) = Value(row, col) / Math.Sqrt(total)
            Next
        Next
    End Sub

    Public Sub MultiplyByScalar(ByVal scalar As Double)
        ' The upper bound simplifies to NumRows * NumColumns - 1, the last index; for 3x4 that is
        ' (4-1)*3 + 3 - 1 = 11.
        For i = 0 To (NumColumns - 1) * NumRows + NumRows - 1
            Matrix1D(i) *= scalar
        Next
    End Sub

    Public Function Times(ByVal factor As Double) As LittleMatrix
        Times = New LittleMatrix(NumRows, NumColumns)
        For i = 0 To (NumColumns - 1) * NumRows + NumRows - 1
            Times.Matrix1D(i) = Matrix1D(i) * factor
        Next
    End Function

    Public Function Times(ByVal rightHandMatrix As LittleMatrix) As LittleMatrix
        ' The result starts at zero, so the += below accumulates each dot product. The inner loop
        ' runs over this matrix's columns and assumes rightHandMatrix has that many rows.
        Times = New LittleMatrix(NumRows, rightHandMatrix.NumColumns)
        For i = 1 To Times.NumRows
            For j = 1 To Times.NumColumns
                For k = 1 To Me.NumColumns
                    Times.Value(i, j) += Me.Value(i, k) * rightHandMatrix.Value(k, j)
                Next
            Next
        Next
    End Function

    Public Sub AddMatrixTimesScalar(ByVal otherMatrix As LittleMatrix, ByVal scalar As Double)
        CurvedShellDll.AddMatrixTimesScalar(Me, otherMatrix, scalar)
    End Sub

    Public Function Minor(ByVal row As Integer, ByVal col As Integer) As LittleMatrix
        ' Drops the given row and column; for example, Minor(1, 2) of a 3x3 keeps rows 2 and 3 and
        ' columns 1 and 3.
        Dim outMatrix As New LittleMatrix(NumRows - 1, NumColumns - 1)
        Dim i2 As Integer = 1
        Dim j2 As Integer
        For i = 1 To NumRows
            If i = row Then Continue For
            j2 = 1
            For j = 1 To NumColumns
                If j = col Then Continue For
                outMatrix.Value(i2, j2) = Value(i, j)
                j2 += 1
            Next
            i2 += 1
        Next
        Return outMatrix
    End Function

    Public Function Determinant() As Double
        If NumRows = 1 AndAlso NumColumns = 1 Then
            Return Value(1, 1)
        ElseIf NumRows = 2 AndAlso NumColumns = 2 Then
            Return Value(1, 1) * Value(2, 2) - Value(1, 2) * Value(2, 1)
        ElseIf NumRows = 3 AndAlso NumColumns = 3 Then
            Return Value(1, 1) * (Value(2, 2) * Value(3, 3) - Value(3, 2) * Value(2, 3)) -
                Value(1, 2) * (Value(2, 1) * Value(3, 3) - Value(3, 1) * Value(2, 3)) +
                Value(1, 3) * (Value(2, 1) * Value(3, 2) - Value(3, 1) * Value(2, 2))
        ElseIf NumRows <= 6 AndAlso NumColumns = NumRows Then
            Dim row As Integer = 1
            Dim total As Double = 0
            For col = 1 To NumColumns
                total += (-1) ^ (row + col) *
                    Value(row, col) * Minor(row, col).Determinant
            Next
            Return total
        Else
            Throw New Exception("E235356")
        End If
    End Function

    Public Sub Add(ByVal otherMatrix As LittleMatrix, Optional ByVal row As Integer = 0)
        If otherMatrix.NumRows = NumRows And otherMatrix.NumColumns = NumColumns Then
            ' Row 0 means the whole matrix; any other value adds only that row, but the sizes must
            ' still match in full.
            If row = 0 Then
                For i = 0 To Matrix1D.Length - 1
                    Matrix1D(i) += otherMatrix.Matrix1D(i)
                Next
            Else
                For column As Integer = 1 To NumColumns
                    Value(row, column) += otherMatrix.Value(row, column)
                Next
            End If
        Else
            Throw New Exception("E972545")
        End If
    End Sub


    Public Function Plus(ByVal otherMatrix As LittleMatrix) As LittleMatrix
        ' Adds to a clone, so neither operand is changed.
        Plus = Clone()
        Plus.Add(otherMatrix)
    End Function

    Public Function PositiveDefinite() As Boolean
        If NumRows <> NumColumns Then
            Return False
        End If
        ' Checks that every leading principal minor has a positive determinant, which matches
        ' positive definiteness for symmetric matrices. Because Determinant throws above 6x6,
        ' larger matrices raise an exception instead of returning a result.
        For i = 1 To NumRows
            Dim lM As New LittleMatrix(i, i)
            For row = 1 To i
                For column As Integer = 1 To i
                    lM.Value(row, column) = Value(row, column)
                Next
            Next
            If lM.Determinant <= 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function ToD3DMatrix() As SlimDX.Matrix
        If NumRows <> 3 Or NumColumns <> 3 Then
            Throw New Exception("E293443")
        End If
        ' Only the upper-left 3x3 block and M44 are set; the other entries keep their default of
        ' zero, giving an affine matrix with no translation.
        Dim outMat As New SlimDX.Matrix
        outMat.M11 = Value(1, 1)
        outMat.M12 = Value(1, 2)
        outMat.M13 = Value(1, 3)
        outMat.M21 = Value(2, 1)
        outMat.M22 = Value(2, 2)
        outMat.M23 = Value(2, 3)
        outMat.M31 = Value(3, 1)
        outMat.M32 = Value(3, 2)
        outMat.M33 = Value(3, 3)
        outMat.M44 = 1
        Return outMat
    End Function

    Public Overloads Function ToString(Optional ByVal simpler As Boolean = False) As String
        Dim MyString As New System.Text.StringBuilder
        For i = 1 To NumRows
            For j = 1 To NumColumns
                If simpler Then
                    ' In the simpler form, magnitudes below 1e-15 print as a bare 0 and everything
                    ' else prints in scientific notation with six decimals. Each row ends with
                    ' CrLf.
                    If Math.Abs(Value(i, j)) < 0.000000000000001 Then
                        MyString.Append("0")
                    Else
                        MyString.Append(Value(i, j).ToString("0.000000E+00"))
                    End If
                Else
                    MyString.Append(Value(i, j))
                End If
                If j < NumColumns Then MyString.Append(", ")
            Next
            MyString.Append("" + ControlChars.CrLf)
        Next
        Return MyString.ToString
    End Function

    Public Function ToStringStructure() As String
        Dim MyString As New System.Text.StringBuilder
        For i = 1 To NumRows
            MyString.Append("[")
            For j = 1 To NumColumns
                ' Shows the sparsity pattern: '.' only for an exact zero and '#' for anything
                ' else, however small.
                If Value(i, j) = 0.0 Then
                    MyString.Append(".")
                Else
                    MyString.Append("#")
                End If
            Next
            MyString.Append("]" + ControlChars.CrLf)
        Next
        Return MyString.ToString
    End Function

    Public Function IsIdentity() As Boolean
        For row = 1 To NumRows
            For column As Integer = 1 To NumColumns
                If row = column Then
                    ' Comparisons are exact with no tolerance. The matrix is not required to be
                    ' square, so a non-square matrix with ones on its diagonal and zeros elsewhere
                    ' also returns True.
                    If Value(row, column) = 1.0 Then
                        Continue For
                    Else
                        Return False
                    End If
                Else
                    If Value(row, column) = 0.0 Then
                        Continue For
                    Else
                        Return False
                    End If
                End If
            Next
        Next
        Return True
    End Function

End Class
