' Forwards a, m and n to the native qrdecompose routine. Because a is marshalled both in and out,
' its contents are overwritten by the native result. r is written out and must be preallocated.
Partial Friend Class MathDll
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="qrdecompose", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub QRDecompose64(ByRef m As Integer, ByRef n As Integer, <System.Runtime.InteropServices.[In](), System.Runtime.InteropServices.Out()> ByVal a() As Double, <System.Runtime.InteropServices.Out()> ByVal r() As Double)
    End Sub
    Public Shared Sub QRDecompose(ByRef m As Integer, ByRef n As Integer, <System.Runtime.InteropServices.[In](), System.Runtime.InteropServices.Out()> ByVal a() As Double, <System.Runtime.InteropServices.Out()> ByVal r() As Double)
        QRDecompose64(m, n, a, r)

    End Sub

End Class
