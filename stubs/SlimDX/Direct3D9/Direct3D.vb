' Stand-in for SlimDX.Direct3D9.Direct3D and PresentParameters (the SlimDX library is not to be
' had here). Nothing is rendered: the Direct3D object only exists so that a Device can be made
' from it, and the presentation parameters only give the device its back buffer size.

Namespace Direct3D9

    ''' <summary>
    ''' The object a Device is created from.
    ''' </summary>
    Public Class Direct3D
        Inherits ComObject
    End Class

    ''' <summary>
    ''' How a Device presents. A back buffer width or height of 0 takes the window's client size.
    ''' </summary>
    Public Class PresentParameters
        Public Property BackBufferWidth As Integer
        Public Property BackBufferHeight As Integer
        Public Property Windowed As Boolean = True
        Public Property DeviceWindowHandle As IntPtr
    End Class

End Namespace
