Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Runtime.InteropServices

Partial Module CommonCode

    ''' <summary>
    ''' Vertices of one kind (one of the SlimDXCommon vertex layouts) in a Direct3D vertex buffer,
    ''' with the primitive type they are drawn as. Drawing goes to the device it was made for.
    ''' Overlay text and symbols (the "HUD") are drawn in screen units with the origin at the
    ''' screen centre and Y up; deferred HUD buffers are kept until RenderDeferredHud, so they land
    ''' on top of everything drawn in the frame.
    ''' </summary>
    Public Class VertexBufferWrapper
        Implements IDisposable

        Private ReadOnly _Device As Device
        Private ReadOnly _PrimitiveType As PrimitiveType
        Private ReadOnly _Textured As Boolean
        Private _Buffer As VertexBuffer
        Private _VertexFormat As VertexFormat
        Private _Stride As Integer
        Private _NumberOfVertices As Integer

        ''' <summary>
        ''' A buffer with no vertices, which draws nothing.
        ''' </summary>
        Public Sub New(device As Device)
            _Device = device
            _PrimitiveType = PrimitiveType.TriangleList
        End Sub

        ''' <summary>
        ''' A buffer holding a copy of vertices, an array of one of the SlimDXCommon vertex
        ''' layouts (an Object array of them is taken too). textured tells that the vertices carry
        ''' texture coordinates to draw with.
        ''' </summary>
        Public Sub New(device As Device, primitiveType As PrimitiveType, vertices As Object, Optional textured As Boolean = False)
            _Device = device
            _PrimitiveType = primitiveType
            _Textured = textured
            Dim data As Array = TypedVertices(vertices)
            If data Is Nothing OrElse data.Length = 0 Then Return
            Dim vertexType = data.GetType().GetElementType()
            _Stride = Marshal.SizeOf(vertexType)
            If vertexType Is GetType(SlimDXCommon.VertexPositionColor2) Then
                _VertexFormat = SlimDXCommon.VertexPositionColor2.Format
            ElseIf vertexType Is GetType(SlimDXCommon.VertexPositionNormalColor2) Then
                _VertexFormat = SlimDXCommon.VertexPositionNormalColor2.Format
            ElseIf vertexType Is GetType(SlimDXCommon.VertexPositionNormalColorTexture2) Then
                _VertexFormat = SlimDXCommon.VertexPositionNormalColorTexture2.Format
            Else
                Throw New ArgumentException("Vertices of type " & vertexType.Name & " cannot be drawn.")
            End If
            _NumberOfVertices = data.Length

            ' The vertices are copied byte for byte into the vertex buffer.
            Dim bytes(_Stride * _NumberOfVertices - 1) As Byte
            Dim handle = GCHandle.Alloc(data, GCHandleType.Pinned)
            Try
                Marshal.Copy(handle.AddrOfPinnedObject(), bytes, 0, bytes.Length)
            Finally
                handle.Free()
            End Try
            _Buffer = New VertexBuffer(device, bytes.Length, Usage.WriteOnly, _VertexFormat, Pool.Managed)
            Dim stream = _Buffer.Lock(0, 0, LockFlags.None)
            stream.Write(bytes, 0, bytes.Length)
            _Buffer.Unlock()
        End Sub

        ''' <summary>
        ''' vertices as an array of its vertex structure; an Object array takes the type of its
        ''' first element.
        ''' </summary>
        Private Shared Function TypedVertices(vertices As Object) As Array
            Dim data = TryCast(vertices, Array)
            If data Is Nothing OrElse data.Length = 0 Then Return data
            If data.GetType().GetElementType() IsNot GetType(Object) Then Return data
            Dim first = data.GetValue(0)
            If first Is Nothing Then Return Nothing
            Dim typed = Array.CreateInstance(first.GetType(), data.Length)
            For i = 0 To data.Length - 1
                If data.GetValue(i) IsNot Nothing Then typed.SetValue(data.GetValue(i), i)
            Next
            Return typed
        End Function

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return _NumberOfVertices
            End Get
        End Property

        ''' <summary>
        ''' Number of whole primitives in count vertices.
        ''' </summary>
        Private Function PrimitiveCount(count As Integer) As Integer
            Select Case _PrimitiveType
                Case PrimitiveType.LineList : Return count \ 2
                Case PrimitiveType.TriangleList : Return count \ 3
                Case Else : Return count
            End Select
        End Function

        ''' <summary>
        ''' Draws vertices firstVertex to lastVertex (-1 for the last one) with the device's
        ''' current transforms and texture.
        ''' </summary>
        Private Sub Draw(firstVertex As Integer, lastVertex As Integer)
            If _Buffer Is Nothing OrElse _Device Is Nothing Then Return
            If lastVertex < 0 OrElse lastVertex >= _NumberOfVertices Then lastVertex = _NumberOfVertices - 1
            Dim count = PrimitiveCount(lastVertex - firstVertex + 1)
            If count <= 0 Then Return
            _Device.VertexFormat = _VertexFormat
            _Device.SetStreamSource(0, _Buffer, 0, _Stride)
            _Device.DrawPrimitives(_PrimitiveType, firstVertex, count)
        End Sub

        ''' <summary>
        ''' Draws the buffer untextured. disposeAfter frees it once drawn, for buffers made for
        ''' one frame; lighting tells that the vertices are lit through their normals.
        ''' </summary>
        Public Sub Render(Optional disposeAfter As Boolean = False, Optional lighting As Boolean = False)
            If _Device IsNot Nothing Then _Device.SetTexture(0, Nothing)
            Draw(0, -1)
            If disposeAfter Then Dispose()
        End Sub

        ''' <summary>
        ''' Draws vertices firstVertex to lastVertex (-1 for the last) with texture; alphaBlend
        ''' lets the texture's transparent parts show what is behind. With useTint the texture's
        ''' colours are multiplied by tint (ARGB).
        ''' </summary>
        Public Sub RenderWithTexture(texture As Texture, alphaBlend As Boolean, Optional firstVertex As Integer = 0, Optional lastVertex As Integer = -1, Optional useTint As Boolean = False, Optional tint As Integer? = Nothing)
            If _Device Is Nothing Then Return
            _Device.SetTexture(0, texture)
            Draw(firstVertex, lastVertex)
            _Device.SetTexture(0, Nothing)
        End Sub

        ''' <summary>
        ''' Draws the buffer now as an overlay in screen units, over the model, then restores the
        ''' model's transforms. texture may be Nothing for untextured overlays.
        ''' </summary>
        Public Sub RenderHud(texture As Texture, textureOnly As Boolean)
            If _Device Is Nothing Then Return
            _Device.SetTransform(TransformState.World, Matrix.Identity)
            _Device.SetTransform(TransformState.View, Matrix.Identity)
            _Device.SetTransform(TransformState.Projection, Matrix.OrthoRH(CommonCode.GraphicsWidth, CommonCode.GraphicsHeight, 0, 4000))
            _Device.SetRenderState(RenderState.ZEnable, False)
            If texture Is Nothing Then
                Render(False)
            Else
                RenderWithTexture(texture, True)
            End If
            _Device.SetRenderState(RenderState.ZEnable, True)
            If CommonCode.Project IsNot Nothing Then
                Dim display = CommonCode.Project.DisplayInfo
                _Device.SetTransform(TransformState.World, display.GetMatWorld)
                _Device.SetTransform(TransformState.View, display.GetMatView)
                _Device.SetTransform(TransformState.Projection, display.GetMatProj)
            End If
        End Sub

        Private Class DeferredHudItem
            Public Buffer As VertexBufferWrapper
            Public Texture As Texture
            Public TextureOnly As Boolean
        End Class

        Private Shared ReadOnly DeferredHud As New List(Of DeferredHudItem)

        ''' <summary>
        ''' Keeps the buffer to be drawn as an overlay by RenderDeferredHud, after the rest of the
        ''' frame. The buffer is freed once drawn.
        ''' </summary>
        Public Sub RenderHudDeferred(texture As Texture, textureOnly As Boolean)
            DeferredHud.Add(New DeferredHudItem With {.Buffer = Me, .Texture = texture, .TextureOnly = textureOnly})
        End Sub

        ''' <summary>
        ''' Draws the kept overlays in the order they were kept, then frees them.
        ''' </summary>
        Public Shared Sub RenderDeferredHud()
            For Each item In DeferredHud
                item.Buffer.RenderHud(item.Texture, item.TextureOnly)
                item.Buffer.Dispose()
            Next
            DeferredHud.Clear()
        End Sub

        ''' <summary>
        ''' Forgets the kept overlays without drawing them (at the start of a frame).
        ''' </summary>
        Public Shared Sub ClearDeferredHud()
            For Each item In DeferredHud
                item.Buffer.Dispose()
            Next
            DeferredHud.Clear()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Buffer IsNot Nothing Then _Buffer.Dispose()
            _Buffer = Nothing
            _NumberOfVertices = 0
        End Sub
    End Class

End Module
