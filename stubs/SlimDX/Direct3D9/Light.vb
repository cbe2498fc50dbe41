' Stand-in for SlimDX.Direct3D9.Light and Material (the SlimDX library is not to be had here).
' The stand-in device keeps them but draws nothing, so they only carry their values.

Namespace Direct3D9

    ''' <summary>
    ''' A light: its kind, colours, and direction (directional) or position (point).
    ''' </summary>
    Public Structure Light
        Public Type As LightType
        Public Diffuse As Color4
        Public Ambient As Color4
        Public Position As Vector3
        Public Direction As Vector3
    End Structure

    ''' <summary>
    ''' How surfaces reflect light.
    ''' </summary>
    Public Structure Material
        Public Diffuse As Color4
        Public Ambient As Color4
    End Structure

End Namespace
