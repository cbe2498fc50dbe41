Option Explicit On
Option Strict On
Imports System.IO

Module CommonUtilities

#Region "Global constants"

    ''' <summary>
    ''' Used by procedures which convert 4th order material and constitutive tensors
    ''' that use Bathe's index notation to the doubly indexed (Voigt format)
    ''' that's used by this software.
    ''' </summary>
    ''' <remarks>Bathe's format has the first index (0=3D, 1=D1, 2=D2, 3=D3).
    ''' The second index also has (0=3D, 1=D1, 2=D2, 3=D3).</remarks>
    Private VoigtTensorIndexContractionMap(,) As Integer = _
    {{0, 0, 0, 0}, _
     {0, 1, 6, 5}, _
     {0, 6, 2, 4}, _
     {0, 5, 4, 3}}

    ''' <summary>
    ''' Same layout as the map above, but with Bathe's shear order: pair (1,2) contracts to 4, (2,3)
    ''' to 5 and (1,3) to 6, where the map above gives 6, 4 and 5. Row and column 0 are unused and
    ''' hold 0.
    ''' </summary>
    Private BatheTensorIndexContractionMap(,) As Integer = _
    {{0, 0, 0, 0}, _
     {0, 1, 4, 6}, _
     {0, 4, 2, 5}, _
     {0, 6, 5, 3}}

#End Region

    ''' <summary>
    ''' Matching ignores case and leading or trailing spaces. Any other name gives Invalid rather
    ''' than an error, so callers must check for Invalid.
    ''' </summary>
    Public Function DOFType(ByVal DOFName As String) As PointLoad.PointLoadType
        Select Case LTrim(RTrim(UCase(DOFName)))
            Case "TEMPERATURE", "NODETEMPERATURE"
                Return PointLoad.PointLoadType.Temperature
            Case "DISPLX"
                Return PointLoad.PointLoadType.DisplX
            Case "DISPLY"
                Return PointLoad.PointLoadType.DisplY
            Case "DISPLZ"
                Return PointLoad.PointLoadType.DisplZ
            Case "ROTX"
                Return PointLoad.PointLoadType.RotX
            Case "ROTY"
                Return PointLoad.PointLoadType.RotY
            Case "ROTZ"
                Return PointLoad.PointLoadType.RotZ
            Case "ELECTRICPOTENTIAL"
                Return PointLoad.PointLoadType.Voltage
            Case "MAGNETICPOTENTIAL"
                Return PointLoad.PointLoadType.MagneticPotential
            Case Else
                Return PointLoad.PointLoadType.Invalid
        End Select
    End Function

    ''' <summary>
    ''' A failed parse of empty, non-numeric or out-of-range text returns 0, which cannot be told
    ''' apart from a real zero. Parsing uses the current culture's decimal separator.
    ''' </summary>
    Public Function ValDbl(ByVal Input As String) As Double
        Dim d As Double
        Double.TryParse(Input, d)
        Return d
    End Function

    ''' <summary>
    ''' Text that is not an integer, has a fraction or overflows Int32 also returns 0.
    ''' </summary>
    Public Function ValInt(ByVal Input As String) As Integer
        Dim i As Integer
        Integer.TryParse(Input, i)
        Return i
    End Function

    ''' <summary>
    ''' Determinant and inverse of a 3x3 matrix (invert method: Cramer's rule)
    ''' </summary>
    Public Function InvertAndDet3x3(ByVal A(,) As Double, ByVal B(,) As Double) As Double
        ' Both arrays are used 1-based, indices 1 to 3, and index 0 is ignored. B is written only
        ' when NonZero(Det) holds; otherwise B keeps its old contents, so callers must test the
        ' returned determinant before using B.
        Dim Det As Double

        ' Evaluate the Determinant & invert the matrix.
        ' Inversion method: Cramer's rule
        Det = A(1, 1) * (A(2, 2) * A(3, 3) - A(3, 2) * A(2, 3)) - A(1, 2) * (A(2, 1) * A(3, 3) - A(3, 1) * A(2, 3)) + A(1, 3) * (A(2, 1) * A(3, 2) - A(3, 1) * A(2, 2))
        If NonZero(Det) = True Then
            B(1, 1) = (A(2, 2) * A(3, 3) - A(3, 2) * A(2, 3)) / Det
            B(1, 2) = (A(1, 3) * A(3, 2) - A(3, 3) * A(1, 2)) / Det
            B(1, 3) = (A(1, 2) * A(2, 3) - A(2, 2) * A(1, 3)) / Det
            B(2, 1) = (A(2, 3) * A(3, 1) - A(3, 3) * A(2, 1)) / Det
            B(2, 2) = (A(1, 1) * A(3, 3) - A(3, 1) * A(1, 3)) / Det
            B(2, 3) = (A(1, 3) * A(2, 1) - A(2, 3) * A(1, 1)) / Det
            B(3, 1) = (A(2, 1) * A(3, 2) - A(3, 1) * A(2, 2)) / Det
            B(3, 2) = (A(1, 2) * A(3, 1) - A(3, 2) * A(1, 1)) / Det
            B(3, 3) = (A(1, 1) * A(2, 2) - A(2, 1) * A(1, 2)) / Det
        End If
        Return Det
    End Function

    ''' <summary>
    ''' Determinant of a 4x4 matrix
    ''' </summary>
    ''' <remarks>A is destroyed in process</remarks>
    Public Function Determinant4x4(ByRef A(,) As Double) As Double

        ' Column 1 is overwritten with ones, so only columns 2 to 4 of the caller's matrix matter.
        ' Because A is ByRef, the caller sees the ones afterwards.
        A(1, 1) = CDbl(1)
        A(2, 1) = CDbl(1)
        A(3, 1) = CDbl(1)
        A(4, 1) = CDbl(1)

        Dim m1, m2, m3, m4 As Double

        m1 = A(2, 2) * (A(3, 3) * A(4, 4) - A(4, 3) * A(3, 4)) - A(2, 3) * (A(3, 2) * A(4, 4) - A(4, 2) * A(3, 4)) + A(2, 4) * (A(3, 2) * A(4, 3) - A(4, 2) * A(3, 3))
        m2 = A(2, 1) * (A(3, 3) * A(4, 4) - A(4, 3) * A(3, 4)) - A(2, 3) * (A(3, 1) * A(4, 4) - A(4, 1) * A(3, 4)) + A(2, 4) * (A(3, 1) * A(4, 3) - A(4, 1) * A(3, 3))
        m3 = A(2, 1) * (A(3, 2) * A(4, 4) - A(4, 2) * A(3, 4)) - A(2, 2) * (A(3, 1) * A(4, 4) - A(4, 1) * A(3, 4)) + A(2, 4) * (A(3, 1) * A(4, 2) - A(4, 1) * A(3, 2))
        m4 = A(2, 1) * (A(3, 2) * A(4, 3) - A(4, 2) * A(3, 3)) - A(2, 2) * (A(3, 1) * A(4, 3) - A(4, 1) * A(3, 3)) + A(2, 3) * (A(3, 1) * A(4, 2) - A(4, 1) * A(3, 2))

        ' Cofactor expansion along row 1, with m1 to m4 as the minors of that row and signs
        ' alternating +, -, +, -.
        Return A(1, 1) * m1 - A(1, 2) * m2 + A(1, 3) * m3 - A(1, 4) * m4
    End Function

    Public Sub CrossProduct(ByVal v1x As Double, ByVal v1y As Double, ByVal v1z As Double, ByVal v2x As Double, ByVal v2y As Double, ByVal v2z As Double, ByRef ResultX As Double, ByRef ResultY As Double, ByRef ResultZ As Double)
        'Calculates the cross product between the 2 vectors.
        Dim xy, xz, yx, yz, zx, zy As Double

        xy = v1x * v2y
        xz = v1x * v2z
        yx = v1y * v2x
        yz = v1y * v2z
        zx = v1z * v2x
        zy = v1z * v2y

        ' Result is v1 x v2. For example (1,0,0) x (0,1,0) gives (0,0,1), and swapping the
        ' arguments negates the result.
        ResultX = yz - zy
        ResultY = zx - xz
        ResultZ = xy - yx
    End Sub

    Public Function NonZero(ByVal TestVal As Double) As Boolean
        'Evaluate whether a double value is non-zero (zero or tolerably close
        'to zero return False; any other value returns True).
        If Math.Abs(TestVal) > 1.0E-300 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only elements 1 to 3 are read, so an array with an upper bound below 3 throws. The array is
    ''' not modified.
    ''' </summary>
    Public Function VectorMagnitude(ByRef VECTOR() As Double) As Double
        'The input array should have range 1 to 3, with x,y,z values in array indices 1,2,3.
        'Return the magnitude of a vector.
        Dim Sum As Double
        Dim i As Integer

        Sum = 0
        For i = 1 To 3
            Sum = Sum + Math.Pow(VECTOR(i), 2)
        Next

        VectorMagnitude = Math.Sqrt(Sum)
    End Function

#Region "Death of the elset names"

    ''' <summary>
    ''' The comparison is exact and case-sensitive. Example: "Beam" when taken becomes "Beam(2)",
    ''' then "Beam(3)". A taken name ending in a non-numeric bracket, such as "Part(A)", becomes
    ''' "Part(1)" because Val reads 0. A blank request becomes "Unnamed".
    ''' </summary>
    Public Function UniqueName(ByVal RequestedName As String, ByVal ExistingNames As IEnumerable(Of String)) As String

        Dim NewlyCreatedNameIsNotUnique As Boolean
        Dim nStringEnd, n, ParenthStart As Integer
        Dim str As String
        Dim BaseName As String = RequestedName.Trim
        If BaseName = "" Then BaseName = "Unnamed"
        ' After these replacements the result never contains <, >, double quotes, spaces or
        ' commas.
        BaseName = BaseName.Replace("<", "(")
        BaseName = BaseName.Replace(">", ")")
        BaseName = BaseName.Replace("""", "_")
        BaseName = BaseName.Replace(" ", "_")
        BaseName = BaseName.Replace(",", "_")

        Do
            NewlyCreatedNameIsNotUnique = False
            For Each str In ExistingNames
                If str = BaseName Then NewlyCreatedNameIsNotUnique = True
            Next

            If NewlyCreatedNameIsNotUnique = True Then
                If Right(BaseName, 1) = ")" Then
                    ParenthStart = 0
                    For n = 1 To Len(BaseName)
                        ' The loop does not stop early, so the last "(" wins. For "A(1)(4)" that
                        ' makes the counter 4.
                        If Mid(BaseName, n, 1) = "(" Then ParenthStart = n
                    Next

                    If ParenthStart = 0 Then ' this should never happen
                        BaseName = BaseName & "(2)" ' so just append "(2)"
                    Else
                        nStringEnd = CInt(Val(Mid(BaseName, ParenthStart + 1, Len(BaseName) - 1)))
                        BaseName = Left(BaseName, ParenthStart) & CStr(nStringEnd + 1) & ")"
                    End If
                Else ' the string doesn't end with ")"
                    BaseName = BaseName & "(2)"
                End If
            End If
        Loop While NewlyCreatedNameIsNotUnique = True

        Return BaseName
    End Function
#End Region

    Public Function BoolToWord(ByVal bool As Boolean) As String
        'TrueString & FalseString are not used here because
        'they are "True" & "False" rather than lowercase
        If bool = True Then
            Return "true"
        Else
            Return "false"
        End If
    End Function

    Public Function WordToBool(ByVal word As String) As Boolean
        ' Only "true", ignoring case and surrounding spaces, gives True. "1", "yes" and empty text
        ' give False.
        Return word.Trim.ToLower = BoolToWord(True)
    End Function

    Public Function RelativizePath(absolutePathFileName As String, referenceDirectory As String) As String
        ' Exit Function returns Nothing here and for an unrooted path. Callers must handle
        ' Nothing.
        If String.IsNullOrEmpty(referenceDirectory) Then Exit Function
        If Not Path.IsPathRooted(absolutePathFileName) Then Exit Function
        'Remove leading characters common to both input strings,
        'i.e. remove the common root directory, then prepend relative pathing characters.
        If Not referenceDirectory.EndsWith(Path.DirectorySeparatorChar) And Not referenceDirectory.EndsWith(Path.AltDirectorySeparatorChar) Then
            referenceDirectory &= Path.DirectorySeparatorChar
        End If

        Dim absDir As String = Path.GetDirectoryName(absolutePathFileName) & Path.DirectorySeparatorChar
        ' StartsWith here is case-sensitive. Example: "C:\m\sub\a.xml" against "C:\m" gives
        ' "sub\a.xml". A file outside the reference directory keeps its full directory, so the
        ' absolute path comes back.
        If absDir.StartsWith(referenceDirectory) Then
            absDir = absDir.Remove(0, referenceDirectory.Length)
        End If

        Return Path.Combine(absDir, Path.GetFileName(absolutePathFileName))
    End Function

End Module
