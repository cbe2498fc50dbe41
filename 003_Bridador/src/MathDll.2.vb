' Wraps two native generalized eigen-solvers that take separate sparse mass and stiffness
' matrices, one with complex entries and one with real entries, and both return complex
' eigenvalues and eigenvectors. Each public method first sets the Pardiso memory environment
' variables through SetPardisoRamLimitEnvVars, then calls its private import, so the variables are
' already in the process environment when the native solve starts. The ByRef integers let the
' native side write info, pardisoerrorcode and ncv back to the caller.
Partial Friend Class MathDll
    ''' <summary>
    ''' Each matrix has its own ia/ja pair, so the mass and stiffness patterns are passed
    ''' independently. EValues and EVectors are written into the caller's arrays, so they must be
    ''' allocated at full size before the call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="ArpackComplexHermitianM", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub ArpackComplexHermitianM64(ByRef NumEValues As Integer, ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal ia_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal massVal() As MKL_Complex16, <System.Runtime.InteropServices.In()> ByVal ia_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal stiffVal() As MKL_Complex16, ByRef info As Integer, ByRef pardisoerrorcode As Integer, ByRef ncv As Integer, <System.Runtime.InteropServices.Out()> ByVal EValues() As MKL_Complex16, <System.Runtime.InteropServices.Out()> ByVal EVectors() As MKL_Complex16)
    End Sub

    Public Shared Sub ArpackComplexHermitianM(ByRef NumEValues As Integer, ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal ia_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal massVal() As MKL_Complex16, <System.Runtime.InteropServices.In()> ByVal ia_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal stiffVal() As MKL_Complex16, ByRef info As Integer, ByRef pardisoerrorcode As Integer, ByRef ncv As Integer, <System.Runtime.InteropServices.Out()> ByVal EValues() As MKL_Complex16, <System.Runtime.InteropServices.Out()> ByVal EVectors() As MKL_Complex16)
        'see pardiso's use of ram in the line below
        SetPardisoRamLimitEnvVars()
        ' Neither info nor pardisoerrorcode is checked here; ThrowArpackError and
        ' ThrowPardisoError can turn such codes into exceptions.
        ArpackComplexHermitianM64(NumEValues, n, ia_mass, ja_mass, massVal, ia_stiff, ja_stiff, stiffVal, info, pardisoerrorcode, ncv, EValues, EVectors)
    End Sub


    <System.Runtime.InteropServices.DllImport("mecwayd.dll", EntryPoint:="ArpackComplexHermitianMRealMatrices", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Sub ArpackComplexHermitianMRealMatrices64(ByRef NumEValues As Integer, ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal ia_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal massVal() As Double, <System.Runtime.InteropServices.In()> ByVal ia_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal stiffVal() As Double, ByRef info As Integer, ByRef pardisoerrorcode As Integer, ByRef ncv As Integer, <System.Runtime.InteropServices.Out()> ByVal EValues() As MKL_Complex16, <System.Runtime.InteropServices.Out()> ByVal EVectors() As MKL_Complex16)
    End Sub

    ''' <summary>
    ''' Same sequence as the complex version, but massVal and stiffVal are real Doubles while the
    ''' eigen results stay MKL_Complex16.
    ''' </summary>
    Public Shared Sub ArpackComplexHermitianMRealMatrices(ByRef NumEValues As Integer, ByRef n As Integer, <System.Runtime.InteropServices.In()> ByVal ia_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_mass() As Integer, <System.Runtime.InteropServices.In()> ByVal massVal() As Double, <System.Runtime.InteropServices.In()> ByVal ia_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal ja_stiff() As Integer, <System.Runtime.InteropServices.In()> ByVal stiffVal() As Double, ByRef info As Integer, ByRef pardisoerrorcode As Integer, ByRef ncv As Integer, <System.Runtime.InteropServices.Out()> ByVal EValues() As MKL_Complex16, <System.Runtime.InteropServices.Out()> ByVal EVectors() As MKL_Complex16)
        'see pardiso's use of ram in the line below
        SetPardisoRamLimitEnvVars()
        ArpackComplexHermitianMRealMatrices64(NumEValues, n, ia_mass, ja_mass, massVal, ia_stiff, ja_stiff, stiffVal, info, pardisoerrorcode, ncv, EValues, EVectors)
    End Sub

End Class
