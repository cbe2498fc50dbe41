' Stand-in for SlimDX.Vector4 (the SlimDX library is not to be had here): a plain four-component
' vector, used to read and write whole rows or columns of a Matrix.

''' <summary>
''' Four Single components X, Y, Z, W.
''' </summary>
Public Structure Vector4
    Public X As Single
    Public Y As Single
    Public Z As Single
    Public W As Single

    Public Sub New(x As Single, y As Single, z As Single, w As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
        Me.W = w
    End Sub

    Public Sub New(value As Vector3, w As Single)
        Me.New(value.X, value.Y, value.Z, w)
    End Sub
End Structure
