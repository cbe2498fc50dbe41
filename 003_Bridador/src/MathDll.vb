' Wraps the native real eigen-solver. The public method converts the buckling flag to an integer,
' sets the Pardiso memory environment variables, then calls the import. The import writes
' eigenvalues and eigenvectors into caller-allocated arrays and returns status through info and
' dsserrorcode.
Partial Friend Class MathDll
    ''' <summary>
    ''' Unlike the complex ARPACK imports, one ia/ja pair is shared by massVal and stiffVal, so both
    ''' value arrays must follow the same pattern.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="ArpackReal", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub SolveARPACKReal64(ByRef NumEValues As Integer, ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal ia() As Integer, <System.Runtime.InteropServices.In()> ByVal ja() As Integer, <System.Runtime.InteropServices.In()> ByVal massVal() As Double, <System.Runtime.InteropServices.In()> ByVal stiffVal() As Double, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByRef sigma As Double, <System.Runtime.InteropServices.Out()> ByVal EValues() As Double, <System.Runtime.InteropServices.Out()> ByVal EVectors() As Double, ByRef buckling As Integer)
    End Sub

    Public Shared Sub SolveARPACKReal(ByRef NumEValues As Integer, ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal ia() As Integer, <System.Runtime.InteropServices.In()> ByVal ja() As Integer, <System.Runtime.InteropServices.In()> ByVal massVal() As Double, <System.Runtime.InteropServices.In()> ByVal stiffVal() As Double, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByRef sigma As Double, <System.Runtime.InteropServices.Out()> ByVal EValues() As Double, <System.Runtime.InteropServices.Out()> ByVal EVectors() As Double, ByVal buckling As Boolean)
        Dim buckling_int As Integer
        ' The native side takes a plain integer, so True becomes 1 and False 0.
        If buckling Then
            buckling_int = 1
        Else
            buckling_int = 0
        End If
        'see pardiso's use of ram in the line below
        SetPardisoRamLimitEnvVars()
        SolveARPACKReal64(NumEValues, n, ia, ja, massVal, stiffVal, info, dsserrorcode, ncv, sigma, EValues, EVectors, buckling_int)
    End Sub

End Class
