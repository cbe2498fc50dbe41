' Forwards a sparse matrix-vector product to the native library: the matrix arrives as a, ia and
' ja, vector is only read, and the product is written to result.
Partial Friend Class MathDll
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="SparseMatrixVectorMultiply", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub SparseMatrixVectorMultiply64(ByRef m As Integer, <System.Runtime.InteropServices.[In]()> ByVal a() As Double, <System.Runtime.InteropServices.[In]()> ByVal ia() As Integer, <System.Runtime.InteropServices.[In]()> ByVal ja() As Integer, <System.Runtime.InteropServices.[In]()> ByVal vector() As Double, <System.Runtime.InteropServices.Out()> ByVal result() As Double)
    End Sub

    Public Shared Sub SparseMatrixVectorMultiply(ByRef m As Integer, <System.Runtime.InteropServices.[In]()> ByVal a() As Double, <System.Runtime.InteropServices.[In]()> ByVal ia() As Integer, <System.Runtime.InteropServices.[In]()> ByVal ja() As Integer, <System.Runtime.InteropServices.[In]()> ByVal vector() As Double, <System.Runtime.InteropServices.Out()> ByVal result() As Double)
        ' result is written into the caller's array, so it must already be allocated at the needed
        ' length; m goes by reference because the import declares it ByRef.
        SparseMatrixVectorMultiply64(m, a, ia, ja, vector, result)

    End Sub

End Class
