' Stand-in for SlimDX.Direct3D9.Device (the SlimDX library is not to be had here). It is a plain
' renderer stand-in: render states, transforms, lights, textures and draw calls are taken and
' nothing is drawn. Its Viewport is real, though: it holds the size of the window the device
' was made for, because picking, zoom and pan project through it.

Namespace Direct3D9

    ''' <summary>
    ''' A device that draws nothing, with the viewport of its window.
    ''' </summary>
    Public Class Device
        Inherits ComObject

        Private _ControlHandle As IntPtr

        ''' <summary>
        ''' The viewport covers the back buffer: the size in presentParameters, or the client
        ''' size of the window at controlHandle where that size is 0.
        ''' </summary>
        Public Sub New(direct3D As Direct3D, adapter As Integer, deviceType As DeviceType, controlHandle As IntPtr, createFlags As CreateFlags, ParamArray presentParameters() As PresentParameters)
            _ControlHandle = controlHandle
            Reset(presentParameters)
        End Sub

        ''' <summary>
        ''' The pixel rectangle and depth range drawn to. Set by the caller, or reset to the whole
        ''' back buffer by Reset.
        ''' </summary>
        Public Property Viewport As Viewport

        Public Property VertexFormat As VertexFormat

        Public Property Material As Material

        ''' <summary>
        ''' Takes new presentation parameters (such as a new back buffer size after the window
        ''' was resized) and sets the viewport to the whole back buffer.
        ''' </summary>
        Public Function Reset(ParamArray presentParameters() As PresentParameters) As Result
            Dim width, height As Integer
            Dim handle = _ControlHandle
            If presentParameters IsNot Nothing AndAlso presentParameters.Length > 0 AndAlso presentParameters(0) IsNot Nothing Then
                width = presentParameters(0).BackBufferWidth
                height = presentParameters(0).BackBufferHeight
                If presentParameters(0).DeviceWindowHandle <> IntPtr.Zero Then handle = presentParameters(0).DeviceWindowHandle
            End If
            If width = 0 OrElse height = 0 Then
                Dim window = System.Windows.Forms.Control.FromHandle(handle)
                If window IsNot Nothing Then
                    If width = 0 Then width = window.ClientSize.Width
                    If height = 0 Then height = window.ClientSize.Height
                End If
            End If
            Viewport = New Viewport(0, 0, width, height, 0, 1)
            Return New Result()
        End Function

        Public Function SetRenderState(state As RenderState, value As Boolean) As Result
            Return New Result()
        End Function

        Public Function SetRenderState(state As RenderState, value As Single) As Result
            Return New Result()
        End Function

        Public Function SetRenderState(Of T As Structure)(state As RenderState, value As T) As Result
            Return New Result()
        End Function

        Public Function SetTransform(state As TransformState, value As Matrix) As Result
            Return New Result()
        End Function

        Public Function SetLight(index As Integer, light As Light) As Result
            Return New Result()
        End Function

        Public Function EnableLight(index As Integer, enable As Boolean) As Result
            Return New Result()
        End Function

        Public Function SetTexture(sampler As Integer, texture As Texture) As Result
            Return New Result()
        End Function

        Public Function SetStreamSource(stream As Integer, streamData As VertexBuffer, offsetInBytes As Integer, stride As Integer) As Result
            Return New Result()
        End Function

        Public Function DrawPrimitives(primitiveType As PrimitiveType, startIndex As Integer, primitiveCount As Integer) As Result
            Return New Result()
        End Function

        Public Function DrawUserPrimitives(Of T As Structure)(primitiveType As PrimitiveType, primitiveCount As Integer, data() As T) As Result
            Return New Result()
        End Function

        Public Function Clear(clearFlags As ClearFlags, color As Color4, zdepth As Single, stencil As Integer) As Result
            Return New Result()
        End Function

        Public Function BeginScene() As Result
            Return New Result()
        End Function

        Public Function EndScene() As Result
            Return New Result()
        End Function

        Public Function Present() As Result
            Return New Result()
        End Function
    End Class

End Namespace
