' Declares the native matrixmatrix routine for callers to use directly. c is marshalled both ways,
' so its existing contents reach the native code and the results come back in the same array.
Partial Friend Class MathDll
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="matrixmatrix", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Public Shared Sub MatrixMatrix64(ByRef transa As Integer, ByRef transb As Integer, ByRef m As Integer, ByRef n As Integer, ByRef k As Integer, ByRef alpha As Double, <System.Runtime.InteropServices.[In]()> ByVal a() As Double, <System.Runtime.InteropServices.[In]()> ByVal b() As Double, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()> ByVal c() As Double)
    End Sub

End Class
