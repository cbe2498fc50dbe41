' Stand-in for SlimDX.Direct3D9.Viewport (the SlimDX library is not to be had here): the
' rectangle of the render panel in pixels and the depth range, which Vector3.Project and
' Unproject map to and from.

Namespace Direct3D9

    ''' <summary>
    ''' Pixel rectangle X, Y, Width, Height and depth range MinZ to MaxZ.
    ''' </summary>
    Public Structure Viewport
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
        Public MinZ As Single
        Public MaxZ As Single

        Public Sub New(x As Integer, y As Integer, width As Integer, height As Integer)
            Me.New(x, y, width, height, 0, 1)
        End Sub

        Public Sub New(x As Integer, y As Integer, width As Integer, height As Integer, minZ As Single, maxZ As Single)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
            Me.MinZ = minZ
            Me.MaxZ = maxZ
        End Sub
    End Structure

End Namespace
