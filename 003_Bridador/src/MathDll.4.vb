' Exposes the native unsymmetric Pardiso solve directly, with no wrapper: unlike PardisoSymmetric
' it sets no memory environment variables and checks no result, so callers must handle error1
' themselves.
Partial Friend Class MathDll
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="PardisoUnsym", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Public Shared Sub PardisoUnsym(ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal a() As Double, <System.Runtime.InteropServices.In()> ByVal ia() As Integer, <System.Runtime.InteropServices.In()> ByVal ja() As Integer, ByRef nrhs As Integer, <System.Runtime.InteropServices.In()> ByVal b(,) As Double, <System.Runtime.InteropServices.Out()> ByVal x(,) As Double, ByRef error1 As Integer)
    End Sub

End Class
