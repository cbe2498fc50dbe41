' Holds a colour in CIE L*a*b* coordinates and converts it to and from System.Drawing colours
' through CIE XYZ, using the D65 reference white (95.047, 100, 108.883). ToRGB and FromRGB each
' chain two private steps, and the sRGB gamma curve is applied or removed on the RGB side.
' RandomValid draws random coordinates until one lands inside the RGB range. PerceptualDistance
' gives the straight-line distance between two colours in Lab space.
Option Strict On
Option Explicit On
Public Structure LABColor
    Public L, A, B As Double

    Public Sub New(ByVal lightness As Double, ByVal aComponent As Double, ByVal bComponent As Double)
        L = lightness
        A = aComponent
        B = bComponent
    End Sub

    ''' <summary>
    ''' Draws L in [0, 100) and a and b in [-128, 128). After 21 draws it returns the last one, even
    ''' if that one was clamped.
    ''' </summary>
    Public Shared Function RandomValid() As LABColor
        Dim clamped As Boolean
        Dim candidate As LABColor
        Dim attempts As Integer = 0
        Do
            candidate = New LABColor(CommonCode.Randomizer.NextDouble * 100, CommonCode.Randomizer.NextDouble * 256 - 128, CommonCode.Randomizer.NextDouble * 256 - 128)
            candidate.ToRGB(clamped)
            attempts += 1
            ' attempts is 1 after the first draw, so this test ends the loop by the 21st draw at
            ' the latest.
            If Not clamped Or attempts > 20 Then
                Exit Do
            End If
        Loop

        Return candidate
    End Function

    Public Function ToRGB(ByRef clamped As Boolean) As Color
        Dim xyz() As Double = ToXYZ()

        Return XYZToRGB(xyz, clamped)
    End Function

    ''' <summary>
    ''' Inverts the Lab formulas. For L=100, a=0, b=0 all three terms equal 1, which gives XYZ
    ''' (95.047, 100, 108.883). The linear branch handles small values below the cube threshold
    ''' 0.008856.
    ''' </summary>
    Private Function ToXYZ() As Double()
        Dim temp As Double = (L + 16) / 116
        Dim temp1 As Double = (A / 500) + temp
        Dim temp2 As Double = temp - (B / 200)

        Dim xr As Double
        If temp1 ^ 3 > 0.008856 Then
            xr = temp1 ^ 3
        Else
            xr = (temp1 - 16 / 116) / 7.787
        End If

        Dim yr As Double
        If temp ^ 3 > 0.008856 Then
            yr = temp ^ 3
        Else
            yr = (temp - 16 / 116) / 7.787
        End If

        Dim zr As Double
        If temp2 ^ 3 > 0.008856 Then
            zr = temp2 ^ 3
        Else
            zr = (temp2 - 16 / 116) / 7.787
        End If

        Dim x As Double = xr * 95.047
        Dim y As Double = yr * 100.0
        Dim z As Double = zr * 108.883

        Return {x, y, z}
    End Function

    Private Function XYZToRGB(ByVal xyz() As Double, ByRef clamped As Boolean) As Color
        Dim x As Double = xyz(0) / 100
        Dim y As Double = xyz(1) / 100
        Dim z As Double = xyz(2) / 100

        ' A linear transform from XYZ to linear sRGB; the next lines apply the sRGB gamma curve.
        Dim r As Double = x * 3.2406 + y * -1.5372 + z * -0.4986
        Dim g As Double = x * -0.9689 + y * 1.8758 + z * 0.0415
        Dim blue As Double = x * 0.0557 + y * -0.204 + z * 1.057

        r = If(r > 0.0031308, 1.055 * r ^ (1 / 2.4) - 0.055, 12.92 * r)
        g = If(g > 0.0031308, 1.055 * g ^ (1 / 2.4) - 0.055, 12.92 * g)
        blue = If(blue > 0.0031308, 1.055 * blue ^ (1 / 2.4) - 0.055, 12.92 * blue)

        ' Reset here because Clamp only ever sets the flag, so any single channel out of range
        ' leaves it True.
        clamped = False
        Dim iR As Integer = Clamp(r, clamped)
        Dim iG As Integer = Clamp(g, clamped)
        Dim iB As Integer = Clamp(blue, clamped)

        Return Color.FromArgb(iR, iG, iB)
    End Function

    Private Function Clamp(ByVal input As Double, ByRef clamped As Boolean) As Integer
        ' CInt rounds to the nearest integer with ties to even, so an input of 0.5 gives 127.5 and
        ' then 128.
        Dim unconstrained As Integer = CInt(input * 255)

        If unconstrained < 0 Then
            clamped = True
            Return 0
        ElseIf unconstrained > 255 Then
            clamped = True
            Return 255
        End If

        Return unconstrained
    End Function

    Public Shared Function FromRGB(ByVal rgbColor As Color) As LABColor
        Return XYZToLAB(RGBToXYZ(rgbColor))
    End Function

    Private Shared Function RGBToXYZ(ByVal rgbColor As Color) As Double()
        ' For example, white (255, 255, 255) becomes 1 in each channel and gives XYZ of about
        ' (95.05, 100, 108.9). In XYZToLAB the ratios are then near 1, so L is about 100 with a
        ' and b near 0.
        Dim r As Double = rgbColor.R / 255.0
        Dim g As Double = rgbColor.G / 255.0
        Dim blue As Double = rgbColor.B / 255.0

        ' Removes the sRGB gamma so the matrix below works on linear light.
        r = If(r > 0.04045, ((r + 0.055) / 1.055) ^ 2.4, r / 12.92)
        g = If(g > 0.04045, ((g + 0.055) / 1.055) ^ 2.4, g / 12.92)
        blue = If(blue > 0.04045, ((blue + 0.055) / 1.055) ^ 2.4, blue / 12.92)

        Dim x As Double = r * 0.4124564 + g * 0.3575761 + blue * 0.1804375
        Dim y As Double = r * 0.2126729 + g * 0.7151522 + blue * 0.072175
        Dim z As Double = r * 0.0193339 + g * 0.119192 + blue * 0.9503041

        Return {x * 100, y * 100, z * 100}
    End Function

    Private Shared Function XYZToLAB(ByVal xyz() As Double) As LABColor
        Dim x As Double = xyz(0) / 95.047
        Dim y As Double = xyz(1) / 100.0
        Dim z As Double = xyz(2) / 108.883

        Dim fx As Double = If(x > 0.008856, x ^ (1 / 3), 7.787 * x + 16 / 116)
        Dim fy As Double = If(y > 0.008856, y ^ (1 / 3), 7.787 * y + 16 / 116)
        Dim fz As Double = If(z > 0.008856, z ^ (1 / 3), 7.787 * z + 16 / 116)

        Dim lightness As Double = 116 * fy - 16
        Dim aValue As Double = 500 * (fx - fy)
        Dim bValue As Double = 200 * (fy - fz)

        Return New LABColor(lightness, aValue, bValue)
    End Function

    Public Function PerceptualDistance(ByVal other As LABColor) As Double
        ' Euclidean distance in Lab space; for example, (50, 0, 0) against (53, 4, 0) gives 5.
        Return Math.Sqrt((L - other.L) ^ 2 + (A - other.A) ^ 2 + (B - other.B) ^ 2)
    End Function
End Structure
