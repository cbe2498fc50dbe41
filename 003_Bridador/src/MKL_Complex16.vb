' Defines a complex double laid out as two consecutive 8-byte fields, real then imaginary, so
' arrays of it can be passed to the native routines in MathDll as they are. It adds componentwise,
' scales by a real number, and formats itself as text in a given culture.
Imports System.Globalization
Imports System.Runtime.InteropServices

Partial Friend Class MathDll
    <StructLayout(LayoutKind.Sequential)>
    Public Structure MKL_Complex16
        <MarshalAs(UnmanagedType.R8)>
        Public real As Double
        <MarshalAs(UnmanagedType.R8)>
        Public imag As Double

        Public Shared Operator +(left As MKL_Complex16, right As MKL_Complex16) As MKL_Complex16
            Dim MyReturn As MKL_Complex16
            MyReturn.real = left.real + right.real
            MyReturn.imag = left.imag + right.imag
            Return MyReturn
        End Operator

        Public Shared Operator *(left As MKL_Complex16, right As Double) As MKL_Complex16
            Dim MyReturn As MKL_Complex16
            MyReturn.real = left.real * right
            MyReturn.imag = left.imag * right
            Return MyReturn
        End Operator

        ''' <summary>
        ''' For real 1.5 and imag -2 this gives "1.5-2i"; for imag 2 the sign is added, giving
        ''' "1.5+2i".
        ''' </summary>
        Public Overloads Function ToString(culture As CultureInfo) As String
            'make sure its negated instead of minus here
            Dim imagstring As String = imag.ToString(culture)
            If Not imagstring.StartsWith("-") Then imagstring = "+" & imagstring
            Return real.ToString(culture) & imagstring & "i"
        End Function
    End Structure
End Class
