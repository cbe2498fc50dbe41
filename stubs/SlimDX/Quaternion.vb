' Stand-in for SlimDX.Quaternion (the SlimDX library is not to be had here). Holds the rotation
' part that Matrix.Decompose finds, and gives it back as an axis and an angle.

''' <summary>
''' A rotation as the unit quaternion (X, Y, Z, W) = (axis·sin(angle/2), cos(angle/2)).
''' </summary>
Public Structure Quaternion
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

    ''' <summary>
    ''' The unit rotation axis. With no rotation the axis is undefined and UnitX is given.
    ''' </summary>
    Public ReadOnly Property Axis As Vector3
        Get
            Dim v As New Vector3(X, Y, Z)
            If v.LengthSquared() = 0 Then Return Vector3.UnitX
            v.Normalize()
            Return v
        End Get
    End Property

    ''' <summary>
    ''' The rotation angle in radians, 2·acos(W), 0 when there is no rotation.
    ''' </summary>
    Public ReadOnly Property Angle As Single
        Get
            If X * X + Y * Y + Z * Z = 0 Then Return 0
            Return CSng(2 * Math.Acos(Math.Max(-1.0, Math.Min(1.0, CDbl(W)))))
        End Get
    End Property
End Structure
