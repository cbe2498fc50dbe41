' Stand-in for SlimDX.Direct3D9.VertexBuffer (the SlimDX library is not to be had here). Nothing
' is drawn from it, but the vertex data is real: Lock gives a stream over the bytes it keeps.

Namespace Direct3D9

    ''' <summary>
    ''' A buffer of sizeInBytes bytes of vertices in the layout format.
    ''' </summary>
    Public Class VertexBuffer
        Inherits ComObject

        Private _Data As Byte()

        Public Sub New(device As Device, sizeInBytes As Integer, usage As Usage, format As VertexFormat, pool As Pool)
            _Data = New Byte(sizeInBytes - 1) {}
        End Sub

        ''' <summary>
        ''' A stream over size bytes from offset; size 0 means to the end of the buffer.
        ''' </summary>
        Public Function Lock(offset As Integer, size As Integer, flags As LockFlags) As DataStream
            If size = 0 Then size = _Data.Length - offset
            Return New DataStream(_Data, offset, size)
        End Function

        Public Function Unlock() As Result
            Return New Result()
        End Function

        Public Overrides Sub Dispose()
            _Data = Nothing
        End Sub
    End Class

End Namespace
