' Stand-in for SlimDX.ComObject (the SlimDX library is not to be had here). In SlimDX it is the
' base of every wrapped Direct3D object; the stand-in objects hold no native resource, so
' Dispose only lets go of the memory they keep.

''' <summary>
''' Base class of the Direct3D9 stand-in objects (Direct3D, device, textures, buffers).
''' </summary>
Public MustInherit Class ComObject
    Implements IDisposable

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
