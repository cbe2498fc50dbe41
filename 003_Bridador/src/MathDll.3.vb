' Passes two MKL_Complex16 arrays, ap and bp, to the native EigenComplex routine, which writes
' real values into w and complex vectors into z and reports status in info.
Partial Friend Class MathDll
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="EigenComplex", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub EigenComplex64(ByRef n As Integer, <System.Runtime.InteropServices.[In]()> ByVal ap() As MKL_Complex16, <System.Runtime.InteropServices.[In]()> ByVal bp() As MKL_Complex16, ByRef il As Integer, ByRef iu As Integer, <System.Runtime.InteropServices.Out()> ByVal w() As Double, <System.Runtime.InteropServices.Out()> ByVal z() As MKL_Complex16, ByRef info As Integer)
    End Sub

    Public Shared Sub EigenComplex(ByRef n As Integer, <System.Runtime.InteropServices.[In]()> ByVal ap() As MKL_Complex16, <System.Runtime.InteropServices.[In]()> ByVal bp() As MKL_Complex16, ByRef il As Integer, ByRef iu As Integer, <System.Runtime.InteropServices.Out()> ByVal w() As Double, <System.Runtime.InteropServices.Out()> ByVal z() As MKL_Complex16, ByRef info As Integer)
        ' Unlike the ARPACK wrappers, no Pardiso environment variables are set first, and info
        ' comes back unchecked; ThrowLapackError turns any nonzero code into an exception.
        EigenComplex64(n, ap, bp, il, iu, w, z, info)

    End Sub

End Class
