''' <summary>
''' The native maths libraries (libmecwayd.so and libmecwayh.so from stubs/) through the program's
''' own wrappers: MathDll, EquationsUnsymmetric and CurvedShellDll.
''' </summary>
<Collection("Program")>
Public Class NativeMathTests

    ''' <summary>
    ''' [[4,1,0],[1,3,1],[0,1,2]] x = (6,10,8), upper triangle in 1-based CSR as the static solver
    ''' passes it, gives x = (1,2,3).
    ''' </summary>
    <Fact>
    Public Sub SymmetricSystemSolvesToKnownAnswer()
        Dim ia = {1, 3, 5, 6}
        Dim ja = {1, 2, 2, 3, 3}
        Dim a = {4.0, 1.0, 3.0, 1.0, 2.0}
        Dim loads(0, 2), solutions(0, 2) As Double
        loads(0, 0) = 6 : loads(0, 1) = 10 : loads(0, 2) = 8
        Dim ierror As Integer = -1
        MathDll.PardisoSymmetric(3, a, ia, ja, 1, loads, solutions, ierror)
        Assert.Equal(0, ierror)
        Assert.Equal(1.0, solutions(0, 0), 10)
        Assert.Equal(2.0, solutions(0, 1), 10)
        Assert.Equal(3.0, solutions(0, 2), 10)
    End Sub

    ''' <summary>
    ''' [[2,1,0],[0,3,1],[1,0,4]] x = (1,-1,9) gives x = (1,-1,2).
    ''' </summary>
    <Fact>
    Public Sub UnsymmetricSystemSolvesToKnownAnswer()
        Dim equations As New EquationsUnsymmetric(3, 1)
        equations.SetNonZeroInStructure(1, 2)
        equations.SetNonZeroInStructure(2, 3)
        equations.SetNonZeroInStructure(3, 1)
        equations.AllocateMatrix()
        equations(1, 1) = 2 : equations(1, 2) = 1
        equations(2, 2) = 3 : equations(2, 3) = 1
        equations(3, 1) = 1 : equations(3, 3) = 4
        equations.SetRhs(1, 1, 1)
        equations.SetRhs(1, 2, -1)
        equations.SetRhs(1, 3, 9)
        Assert.Equal(0, equations.Solve())
        Assert.Equal(1.0, equations.GetSolution(1, 1), 10)
        Assert.Equal(-1.0, equations.GetSolution(1, 2), 10)
        Assert.Equal(2.0, equations.GetSolution(1, 3), 10)
    End Sub

    ''' <summary>
    ''' [[1,1],[1,1]] is singular: the solver reports a zero pivot, which the static solver turns
    ''' into the "underconstrained" message.
    ''' </summary>
    <Fact>
    Public Sub SingularMatrixGivesZeroPivotError()
        Dim ia = {1, 3, 4}
        Dim ja = {1, 2, 2}
        Dim a = {1.0, 1.0, 1.0}
        Dim loads(0, 1), solutions(0, 1) As Double
        loads(0, 0) = 1 : loads(0, 1) = 1
        Dim ierror As Integer
        Dim ex = Assert.Throws(Of Exception)(Sub() MathDll.PardisoSymmetric(2, a, ia, ja, 1, loads, solutions, ierror))
        Assert.StartsWith("P-4 May be underconstrained", ex.Message)
    End Sub

    ''' <summary>
    ''' Spring chain K = tridiag(-1, 2, -1) with mass M = 2I, 10 dofs: λk = 1 - cos(kπ/11).
    ''' </summary>
    Private Shared Function ChainEigenvalue(k As Integer) As Double
        Return 1 - Math.Cos(k * Math.PI / 11)
    End Function

    <Fact>
    Public Sub SparseEigenvaluesOfKnownPencil()
        Dim n As Integer = 10
        Dim ia(n) As Integer
        Dim ja As New List(Of Integer), stiff As New List(Of Double), mass As New List(Of Double)
        For row = 1 To n
            ia(row - 1) = ja.Count + 1
            ja.Add(row) : stiff.Add(2) : mass.Add(2)
            If row < n Then ja.Add(row + 1) : stiff.Add(-1) : mass.Add(0)
        Next
        ia(n) = ja.Count + 1
        Dim values(2), vectors(3 * n - 1) As Double
        Dim info, factorError As Integer
        MathDll.SolveARPACKReal(3, n, ia, ja.ToArray, mass.ToArray, stiff.ToArray, info, factorError, 9, 0.0, values, vectors, False)
        Assert.Equal(0, info)
        Assert.Equal(0, factorError)
        For k = 1 To 3
            Assert.Equal(ChainEigenvalue(k), values(k - 1), 10)
        Next
    End Sub

    <Fact>
    Public Sub DenseEigenvaluesOfKnownPencil()
        Dim n As Integer = 10
        ' Upper packed, column-major: (i, j) with i <= j at i + j(j-1)/2 - 1.
        Dim stiff(n * (n + 1) \ 2 - 1), mass(n * (n + 1) \ 2 - 1) As Double
        For j = 1 To n
            stiff(j + j * (j - 1) \ 2 - 1) = 2
            mass(j + j * (j - 1) \ 2 - 1) = 2
            If j > 1 Then stiff(j - 1 + j * (j - 1) \ 2 - 1) = -1
        Next
        Dim values(n - 1), vectors(n * n - 1) As Double
        Dim info As Integer = -1
        MathDll.SolveLAPACKReal(n, stiff, mass, 1, 3, values, vectors, info)
        Assert.Equal(0, info)
        For k = 1 To 3
            Assert.Equal(ChainEigenvalue(k), values(k - 1), 10)
        Next
    End Sub

    ''' <summary>
    ''' Flat 2 x 1 rectangle in z = 0, directors +z, effective thickness 0.2. The managed twins in
    ''' CurvedShell give the normal ∂x/∂r × ∂x/∂s normalized, and g1 = ∂x/∂r = (1,0,0),
    ''' g2 = ∂x/∂s = (0,0.5,0), g3 = h/2·d = (0,0,0.1) at any (r, s, t).
    ''' </summary>
    <Fact>
    Public Sub FlatShellNormalAndCovariantBasisMatchManagedTwin()
        Dim nodes(4), directors(4) As VectorDouble
        nodes(1) = New VectorDouble(0, 0, 0)
        nodes(2) = New VectorDouble(2, 0, 0)
        nodes(3) = New VectorDouble(2, 1, 0)
        nodes(4) = New VectorDouble(0, 1, 0)
        For node = 1 To 4
            directors(node) = New VectorDouble(0, 0, 1)
        Next
        Using shell As New CurvedShellDll(4, nodes, directors)
            Dim normal = shell.MidsurfaceNormal(0.3, -0.2)
            Assert.Equal(0.0, normal.X, 12)
            Assert.Equal(0.0, normal.Y, 12)
            Assert.Equal(1.0, normal.Z, 12)
            Dim g = shell.CovariantBasis(0.3, -0.2, 0.5, 0.2)
            Dim expected = {New VectorDouble(1, 0, 0), New VectorDouble(0, 0.5, 0), New VectorDouble(0, 0, 0.1)}
            For i = 1 To 3
                Assert.Equal(expected(i - 1).X, g(i).X, 12)
                Assert.Equal(expected(i - 1).Y, g(i).Y, 12)
                Assert.Equal(expected(i - 1).Z, g(i).Z, 12)
            Next
        End Using
    End Sub

End Class
