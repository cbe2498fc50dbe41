' Wraps two dense native routines. SolveLAPACKReal takes real arrays ap and bp and writes values
' to w and vectors to z. SolveGeneralLinear computes solution from a and rhs. Both report status
' by reference, as info and error1. Neither wrapper checks that status or sets the Pardiso
' environment variables.
Partial Friend Class MathDll
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="SolveLAPACKReal", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub SolveLAPACKReal64(ByRef n As Integer, <System.Runtime.InteropServices.[In]()> ByVal ap() As Double, <System.Runtime.InteropServices.[In]()> ByVal bp() As Double, ByRef il As Integer, ByRef iu As Integer, <System.Runtime.InteropServices.Out()> ByVal w() As Double, <System.Runtime.InteropServices.Out()> ByVal z() As Double, ByRef info As Integer)
    End Sub
    Public Shared Sub SolveLAPACKReal(ByRef n As Integer, <System.Runtime.InteropServices.[In]()> ByVal ap() As Double, <System.Runtime.InteropServices.[In]()> ByVal bp() As Double, ByRef il As Integer, ByRef iu As Integer, <System.Runtime.InteropServices.Out()> ByVal w() As Double, <System.Runtime.InteropServices.Out()> ByVal z() As Double, ByRef info As Integer)
        ' Plain pass-through; w and z must be allocated by the caller beforehand because the
        ' native code writes into them.
        SolveLAPACKReal64(n, ap, bp, il, iu, w, z, info)
    End Sub

    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="SolveGeneralLinear", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub SolveGeneralLinear64(ByVal i As Byte, ByRef n As Integer, <System.Runtime.InteropServices.[In]()> ByVal a() As Double, <System.Runtime.InteropServices.[In]()> ByVal rhs() As Double, <System.Runtime.InteropServices.Out()> ByVal solution() As Double, ByRef error1 As Integer)
    End Sub
    Public Shared Sub SolveGeneralLinear(ByRef n As Integer, <System.Runtime.InteropServices.[In]()> ByVal a() As Double, <System.Runtime.InteropServices.[In]()> ByVal rhs() As Double, <System.Runtime.InteropServices.Out()> ByVal solution() As Double, ByRef error1 As Integer)
        ' The leading Byte is always passed as 1, so callers of the public method cannot choose
        ' any other value for it.
        SolveGeneralLinear64(1, n, a, rhs, solution, error1)

    End Sub

End Class
