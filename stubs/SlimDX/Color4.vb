' Stand-in for SlimDX.Color4 (the SlimDX library is not to be had here): a colour with Single
' components in the 0 to 1 range, as Direct3D takes it.

''' <summary>
''' Red, green, blue and alpha, each from 0 to 1.
''' </summary>
Public Structure Color4
    Public Alpha As Single
    Public Red As Single
    Public Green As Single
    Public Blue As Single

    Public Sub New(alpha As Single, red As Single, green As Single, blue As Single)
        Me.Alpha = alpha
        Me.Red = red
        Me.Green = green
        Me.Blue = blue
    End Sub

    Public Sub New(color As System.Drawing.Color)
        Me.New(color.A / 255.0F, color.R / 255.0F, color.G / 255.0F, color.B / 255.0F)
    End Sub

    ''' <summary>
    ''' Packed as 32-bit ARGB, each component rounded to 0..255.
    ''' </summary>
    Public Function ToArgb() As Integer
        Return System.Drawing.Color.FromArgb(ToByte(Alpha), ToByte(Red), ToByte(Green), ToByte(Blue)).ToArgb()
    End Function

    Private Shared Function ToByte(component As Single) As Integer
        Return CInt(Math.Round(Math.Max(0.0F, Math.Min(1.0F, component)) * 255.0F))
    End Function
End Structure
