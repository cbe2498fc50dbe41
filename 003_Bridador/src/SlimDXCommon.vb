Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Runtime.InteropServices

''' <summary>
''' Vertex layouts and symbol shapes shared by everything that draws in the 3D view. The shapes
''' are built in symbol units about the origin, with the symbol's axis along +X; callers scale
''' them to the screen (ViewSettings.ScaleSymbolToScreen), turn them (RotationMatrix) and move
''' them into place.
''' </summary>
Module SlimDXCommon

#Region "Vertex layouts"
    ''' <summary>
    ''' A coloured point or line end, lit by nothing.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure VertexPositionColor2
        Public Position As Vector3
        Public Color As Integer

        Public Shared ReadOnly Format As VertexFormat = VertexFormat.Position Or VertexFormat.Diffuse
        Public Shared ReadOnly SizeInBytes As Integer = Marshal.SizeOf(GetType(VertexPositionColor2))
    End Structure

    ''' <summary>
    ''' A coloured vertex with a normal, for lit triangles.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure VertexPositionNormalColor2
        Public Position As Vector3
        Public Normal As Vector3
        Public Color As Integer

        Public Shared ReadOnly Format As VertexFormat = VertexFormat.Position Or VertexFormat.Normal Or VertexFormat.Diffuse
        Public Shared ReadOnly SizeInBytes As Integer = Marshal.SizeOf(GetType(VertexPositionNormalColor2))
    End Structure

    ''' <summary>
    ''' A coloured, textured vertex with a normal. tu runs left to right and tv top to bottom
    ''' over the texture, both from 0 to 1.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure VertexPositionNormalColorTexture2
        Public Position As Vector3
        Public Normal As Vector3
        Public Color As Integer
        Public Tu As Single
        Public Tv As Single

        Public Shared ReadOnly Format As VertexFormat = VertexFormat.Position Or VertexFormat.Normal Or VertexFormat.Diffuse Or VertexFormat.Texture1
        Public Shared ReadOnly SizeInBytes As Integer = Marshal.SizeOf(GetType(VertexPositionNormalColorTexture2))
    End Structure
#End Region

    ''' <summary>
    ''' A dim light grey, used for things drawn in a subdued colour.
    ''' </summary>
    Public Const DimLightARGB As Integer = &HFFB4B4B4

    Private Const WhiteARGB As Integer = &HFFFFFFFF
    Private Const BlackARGB As Integer = &HFF000000

#Region "Cached buffers and textures"
    ''' <summary>
    ''' Frees the contour plot textures of faces and beams. They are rebuilt on the next draw.
    ''' </summary>
    Public Sub DisposeContourPlotTextures()
        Dim resources = SlimDXResources.GetInstance()
        If resources.ContourPlotTextures IsNot Nothing Then
            For Each tex As Texture In resources.ContourPlotTextures
                If tex IsNot Nothing Then tex.Dispose()
            Next
            resources.ContourPlotTextures = Nothing
        End If
        If resources.ContourPlotTexturesBeams IsNot Nothing Then
            For Each tex As Texture In resources.ContourPlotTexturesBeams
                If tex IsNot Nothing Then tex.Dispose()
            Next
            resources.ContourPlotTexturesBeams = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Marks the contour plot out of date: the textures are dropped, so the next draw builds
    ''' them again (and, with them, the surface buffers).
    ''' </summary>
    Public Sub InvalidateContourPlotTextures()
        DisposeContourPlotTextures()
    End Sub

    ''' <summary>
    ''' Drops every cached buffer built from the mesh (edges, surfaces, node dots, selected 2D
    ''' surfaces), so the next draw builds them from the model as it now is.
    ''' </summary>
    Public Sub InvalidateMeshGeometry()
        Dim resources = SlimDXResources.GetInstance()
        resources.VB_Mesh = Nothing
        resources.VB_UndeformedMesh = Nothing
        resources.VB_Surfaces = Nothing
        resources.VB_SurfacesBeams = Nothing
        resources.VB_NodeDots = Nothing
        resources.VB_NodeDotsUnused = Nothing
        resources.VB_Selected2DSurfaces = Nothing
    End Sub
#End Region

#Region "Symbol shapes"
    ''' <summary>
    ''' Copies three vertices to vertices(vertexIndex) onwards and advances vertexIndex by 3.
    ''' </summary>
    Public Sub MakeLittleTriangle(Of T)(ByRef vertices() As T, ByRef vertexIndex As Integer, ByVal vertex1 As T, ByVal vertex2 As T, ByVal vertex3 As T)
        vertices(vertexIndex + 0) = vertex1
        vertices(vertexIndex + 1) = vertex2
        vertices(vertexIndex + 2) = vertex3
        vertexIndex += 3
    End Sub

    ''' <summary>
    ''' A lit triangle with the normal of its winding (vertex1 → vertex2 → vertex3).
    ''' </summary>
    Private Function FlatTriangle(vertex1 As Vector3, vertex2 As Vector3, vertex3 As Vector3, color As Integer) As VertexPositionNormalColor2()
        Dim normal = Vector3.Cross(vertex2 - vertex1, vertex3 - vertex1)
        If normal.LengthSquared > 0 Then normal.Normalize()
        Dim result(2) As VertexPositionNormalColor2
        result(0).Position = vertex1
        result(1).Position = vertex2
        result(2).Position = vertex3
        For i = 0 To 2
            result(i).Normal = normal
            result(i).Color = color
        Next
        Return result
    End Function

    ''' <summary>
    ''' A point on a circle of the given radius about the X axis, at x.
    ''' </summary>
    Private Function RingPoint(x As Single, radius As Single, segment As Integer, segments As Integer) As Vector3
        Dim angle = 2 * Math.PI * segment / segments
        Return New Vector3(x, CSng(radius * Math.Cos(angle)), CSng(radius * Math.Sin(angle)))
    End Function

    Private Const ArrowHeadLength As Single = 4.0F
    Private Const ArrowHeadRadius As Single = 1.5F
    Private Const ArrowHeadSegments As Integer = 8

    ''' <summary>
    ''' A closed cone along X, 4 units long and 1.5 in radius, as 16 lit triangles (48
    ''' vertices). With toTip the base is at the origin and the tip at x = 4, so the head points
    ''' away from the origin; otherwise the tip is at the origin and the base at x = 4, so the
    ''' head points at the origin.
    ''' </summary>
    Public Function MakeArrowHead(toTip As Boolean) As VertexPositionNormalColor2()
        Dim tipX, baseX As Single
        If toTip Then
            tipX = ArrowHeadLength : baseX = 0
        Else
            tipX = 0 : baseX = ArrowHeadLength
        End If
        Dim tip As New Vector3(tipX, 0, 0)
        Dim baseCenter As New Vector3(baseX, 0, 0)
        Dim result As New List(Of VertexPositionNormalColor2)
        For i = 0 To ArrowHeadSegments - 1
            Dim p1 = RingPoint(baseX, ArrowHeadRadius, i, ArrowHeadSegments)
            Dim p2 = RingPoint(baseX, ArrowHeadRadius, i + 1, ArrowHeadSegments)
            ' Windings are chosen so the normals point out of the cone.
            If toTip Then
                result.AddRange(FlatTriangle(p1, p2, tip, WhiteARGB))
                result.AddRange(FlatTriangle(p2, p1, baseCenter, WhiteARGB))
            Else
                result.AddRange(FlatTriangle(p2, p1, tip, WhiteARGB))
                result.AddRange(FlatTriangle(p1, p2, baseCenter, WhiteARGB))
            End If
        Next
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' The symbol of a rotation: two cones one behind the other along X, both pointing at the
    ''' origin (the usual double arrowhead), 96 vertices.
    ''' </summary>
    Public Function MakeRotationConstraintSymbol() As VertexPositionNormalColor2()
        Dim first = MakeArrowHead(False)
        Dim second = MakeArrowHead(False)
        For i = 0 To second.Length - 1
            second(i).Position.X += ArrowHeadLength
        Next
        Dim result(first.Length + second.Length - 1) As VertexPositionNormalColor2
        first.CopyTo(result, 0)
        second.CopyTo(result, first.Length)
        Return result
    End Function

    ''' <summary>
    ''' A flat round slab facing along X: radius 3, from x = 0 to x = 0.4, 16 segments, as lit
    ''' triangles of the given colour (192 vertices).
    ''' </summary>
    Public Function MakeDisk(color As Integer) As VertexPositionNormalColor2()
        Const segments As Integer = 16
        Const radius As Single = 3.0F
        Const thickness As Single = 0.4F
        Dim front As New Vector3(0, 0, 0)
        Dim back As New Vector3(thickness, 0, 0)
        Dim result As New List(Of VertexPositionNormalColor2)
        For i = 0 To segments - 1
            Dim f1 = RingPoint(0, radius, i, segments)
            Dim f2 = RingPoint(0, radius, i + 1, segments)
            Dim b1 = RingPoint(thickness, radius, i, segments)
            Dim b2 = RingPoint(thickness, radius, i + 1, segments)
            result.AddRange(FlatTriangle(front, f2, f1, color))
            result.AddRange(FlatTriangle(back, b1, b2, color))
            result.AddRange(FlatTriangle(f1, f2, b2, color))
            result.AddRange(FlatTriangle(f1, b2, b1, color))
        Next
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' A unit sphere about the origin: an octahedron with each face split in four and pushed
    ''' out to the sphere, 32 triangles (96 vertices) with outward normals. Written from
    ''' vertices(vertexIndex) on; vertexIndex is advanced and the number written (96) returned.
    ''' </summary>
    Public Function MakeSphere(ByRef vertices() As VertexPositionNormalColor2, ByRef vertexIndex As Integer) As Integer
        Dim px As New Vector3(1, 0, 0), nx As New Vector3(-1, 0, 0)
        Dim py As New Vector3(0, 1, 0), ny As New Vector3(0, -1, 0)
        Dim pz As New Vector3(0, 0, 1), nz As New Vector3(0, 0, -1)
        ' The eight faces of the octahedron, each wound outwards.
        Dim faces As Vector3()() = {
            New Vector3() {px, py, pz}, New Vector3() {py, nx, pz}, New Vector3() {nx, ny, pz}, New Vector3() {ny, px, pz},
            New Vector3() {py, px, nz}, New Vector3() {nx, py, nz}, New Vector3() {ny, nx, nz}, New Vector3() {px, ny, nz}}
        Dim start = vertexIndex
        For Each face In faces
            Dim a = face(0), b = face(1), c = face(2)
            Dim ab = Vector3.Normalize(a + b), bc = Vector3.Normalize(b + c), ca = Vector3.Normalize(c + a)
            For Each tri As Vector3() In {New Vector3() {a, ab, ca}, New Vector3() {ab, b, bc}, New Vector3() {ca, bc, c}, New Vector3() {ab, bc, ca}}
                For Each p In tri
                    vertices(vertexIndex).Position = p
                    vertices(vertexIndex).Normal = p
                    vertexIndex += 1
                Next
            Next
        Next
        Return vertexIndex - start
    End Function

    Private Const CircleSegments As Integer = 16

    ''' <summary>
    ''' A circle of the given radius about the origin in the screen (X, Y) plane, as 16 line
    ''' segments (32 line-list vertices, black). Written from vertices(vertexIndex) on;
    ''' vertexIndex is advanced and the number written returned.
    ''' </summary>
    Public Function MakeCircle(ByRef vertices() As VertexPositionColor2, ByRef vertexIndex As Integer, radius As Single) As Integer
        Dim start = vertexIndex
        For i = 0 To CircleSegments - 1
            For Each segment In {i, i + 1}
                Dim angle = 2 * Math.PI * segment / CircleSegments
                vertices(vertexIndex).Position = New Vector3(CSng(radius * Math.Cos(angle)), CSng(radius * Math.Sin(angle)), 0)
                vertices(vertexIndex).Color = BlackARGB
                vertexIndex += 1
            Next
        Next
        Return vertexIndex - start
    End Function

    ''' <summary>
    ''' Adds to circle a circle of the given radius about center in the screen (X, Y) plane, at
    ''' center's depth, as 16 line segments of the given colour.
    ''' </summary>
    Public Sub MakeCircle(circle As List(Of VertexPositionColor2), center As Vector3, radius As Single, color As Integer)
        Dim vertices(2 * CircleSegments - 1) As VertexPositionColor2
        MakeCircle(vertices, 0, radius)
        For Each v In vertices
            v.Position = New Vector3(v.Position.X + center.X, v.Position.Y + center.Y, center.Z)
            v.Color = color
            circle.Add(v)
        Next
    End Sub

    ''' <summary>
    ''' A circle about (x, y, z) in the screen plane as the given number of line segments (two
    ''' line-list vertices each). Written from vertices(vertexIndex) on; vertexIndex is advanced
    ''' and the number of vertices written returned.
    ''' </summary>
    Public Function MakeBigCircle(ByRef vertices() As VertexPositionColor2, ByRef vertexIndex As Integer, x As Single, y As Single, z As Single, radius As Single, segments As Integer) As Integer
        Dim start = vertexIndex
        For i = 0 To segments - 1
            For Each segment In {i, i + 1}
                Dim angle = 2 * Math.PI * segment / segments
                vertices(vertexIndex).Position = New Vector3(CSng(x + radius * Math.Cos(angle)), CSng(y + radius * Math.Sin(angle)), z)
                vertices(vertexIndex).Color = BlackARGB
                vertexIndex += 1
            Next
        Next
        Return vertexIndex - start
    End Function

    ''' <summary>
    ''' A wireframe arrow along X with its tip at the origin and its tail at x = 18: the shaft
    ''' and three barbs, as 4 line segments (8 line-list vertices, black). Written from
    ''' vertices(vertexIndex) on; vertexIndex is advanced and the number written returned.
    ''' </summary>
    Public Function MakeFaceLoadArrow(ByRef vertices() As VertexPositionColor2, ByRef vertexIndex As Integer) As Integer
        Dim tip As New Vector3(0, 0, 0)
        Dim ends As Vector3() = {New Vector3(18, 0, 0), RingPoint(5, 2, 0, 3), RingPoint(5, 2, 1, 3), RingPoint(5, 2, 2, 3)}
        Dim start = vertexIndex
        For Each e In ends
            vertices(vertexIndex).Position = tip
            vertices(vertexIndex).Color = BlackARGB
            vertices(vertexIndex + 1).Position = e
            vertices(vertexIndex + 1).Color = BlackARGB
            vertexIndex += 2
        Next
        Return vertexIndex - start
    End Function

    ''' <summary>
    ''' The rotation that turns +X onto direction (which need not be of unit length), so that
    ''' symbols built along X point along it. A zero direction gives the identity.
    ''' </summary>
    Public Function RotationMatrix(direction As Vector3) As Matrix
        If direction.LengthSquared = 0 Then Return Matrix.Identity
        Dim xAxis = Vector3.Normalize(direction)
        ' Any axis not parallel to xAxis completes the frame; the one least aligned with it is
        ' taken.
        Dim helper As Vector3
        If Math.Abs(xAxis.X) <= Math.Abs(xAxis.Y) AndAlso Math.Abs(xAxis.X) <= Math.Abs(xAxis.Z) Then
            helper = New Vector3(1, 0, 0)
        ElseIf Math.Abs(xAxis.Y) <= Math.Abs(xAxis.Z) Then
            helper = New Vector3(0, 1, 0)
        Else
            helper = New Vector3(0, 0, 1)
        End If
        Dim zAxis = Vector3.Normalize(Vector3.Cross(xAxis, helper))
        Dim yAxis = Vector3.Cross(zAxis, xAxis)
        ' Row vectors: the rows are the images of X, Y and Z.
        Dim result = Matrix.Identity
        result.M11 = xAxis.X : result.M12 = xAxis.Y : result.M13 = xAxis.Z
        result.M21 = yAxis.X : result.M22 = yAxis.Y : result.M23 = yAxis.Z
        result.M31 = zAxis.X : result.M32 = zAxis.Y : result.M33 = zAxis.Z
        Return result
    End Function

    ''' <summary>
    ''' Wireframe load arrows pointing at faces (at their display centres) or elements (at their
    ''' display centres), one per entry of faces or elements, directions(i) giving the load
    ''' direction of entry i. With scaleByLength an arrow's length follows the length of its
    ''' direction (1 gives the full length), otherwise every arrow has the full length. When
    ''' commonDirection is given it is used for every arrow. Arrows keep their size on screen
    ''' whatever the zoom. Hidden elements and zero directions get no arrow.
    ''' </summary>
    Public Function CreateWireframeArrows(ByRef display As ViewSettings, model As ModelData, slimDXDevice As Device, faces As IList(Of AFace), elements As IList(Of Integer), directions As IList(Of Vector3), scaleByLength As Boolean, commonDirection As Vector3?) As VertexBufferWrapper
        Dim template(7) As VertexPositionColor2
        Dim count = MakeFaceLoadArrow(template, 0)
        Dim scale = CSng(2.0 * display.GraphicsSymbolSizeFactor / display.ZoomFactor)

        Dim targets As New List(Of Vector3)
        Dim targetDirections As New List(Of Vector3)
        If faces IsNot Nothing Then
            For i = 0 To faces.Count - 1
                Dim face = faces(i)
                If model.Element(face.ElemID).Visible Then
                    targets.Add(model.Element(face.ElemID).FaceCenterApproxForDisplay(face.FaceID, model.DisplayCache.Pose(face.ElemID)).ToVector3)
                    targetDirections.Add(directions(i))
                End If
            Next
        End If
        If elements IsNot Nothing Then
            For i = 0 To elements.Count - 1
                Dim elemId = elements(i)
                If model.Element(elemId).Visible Then
                    targets.Add(model.Element(elemId).ElementCenterApproxForDisplay(model.DisplayCache.Pose(elemId)).ToVector3)
                    targetDirections.Add(directions(i))
                End If
            Next
        End If

        Dim vertices As New List(Of VertexPositionColor2)
        For i = 0 To targets.Count - 1
            Dim direction = If(commonDirection.HasValue, commonDirection.Value, targetDirections(i))
            If direction.LengthSquared = 0 Then Continue For
            Dim length = If(scaleByLength, targetDirections(i).Length, 1.0F)
            ' The tail is turned to lie against the load direction, so the tip is at the target
            ' and the arrow points along the load.
            Dim rotation = RotationMatrix(-direction)
            For j = 0 To count - 1
                Dim v = template(j)
                v.Position = Vector3.TransformCoordinate(v.Position * (scale * length), rotation) + targets(i)
                vertices.Add(v)
            Next
        Next
        Return New VertexBufferWrapper(slimDXDevice, PrimitiveType.LineList, vertices.ToArray(), False)
    End Function
#End Region

#Region "Billboards and text"
    ''' <summary>
    ''' A textured square of side size, centred on center in screen units (as used with an
    ''' orthographic projection of the screen), at depth z: two triangles, texture 0 to 1.
    ''' </summary>
    Public Function MakeBillBoardVertices(size As Single, z As Single, center As Vector3) As VertexPositionNormalColorTexture2()
        Dim h = size / 2
        Dim corners As Vector3() = {New Vector3(center.X - h, center.Y + h, z), New Vector3(center.X + h, center.Y + h, z),
                                    New Vector3(center.X + h, center.Y - h, z), New Vector3(center.X - h, center.Y - h, z)}
        Dim uv As Single(,) = {{0, 0}, {1, 0}, {1, 1}, {0, 1}}
        Dim result(5) As VertexPositionNormalColorTexture2
        Dim order = {0, 1, 2, 0, 2, 3}
        For i = 0 To 5
            result(i).Position = corners(order(i))
            result(i).Normal = New Vector3(0, 0, -1)
            result(i).Color = WhiteARGB
            result(i).Tu = uv(order(i), 0)
            result(i).Tv = uv(order(i), 1)
        Next
        Return result
    End Function

    ''' <summary>
    ''' One triangle facing the viewer at a model position, holding a textured square of size
    ''' pixels centred on the position (texture 0 to 1 over the square, the rest of the triangle
    ''' outside it). It keeps its size on screen whatever the zoom.
    ''' </summary>
    Public Function MakeTriangleBillboard(display As ViewSettings, size As Single, position As VectorDouble) As VertexPositionNormalColorTexture2()
        Dim right = Vector3.Normalize(display.UnProjectNormal(New Vector3(1, 0, 0)))
        Dim up = Vector3.Normalize(display.UnProjectNormal(New Vector3(0, 1, 0)))
        Dim toViewer = Vector3.Normalize(display.UnProjectNormal(New Vector3(0, 0, 1)))
        Dim h = size / 2 * display.WorldUnitsPerPixel
        Dim center = position.ToVector3
        ' The square spans -h to h on both screen axes. The right-angled triangle with corners
        ' (-h, -h), (3h, -h) and (-h, 3h) just contains it.
        Dim corner As Single(,) = {{-1, -1}, {3, -1}, {-1, 3}}
        Dim result(2) As VertexPositionNormalColorTexture2
        For i = 0 To 2
            result(i).Position = center + right * (corner(i, 0) * h) + up * (corner(i, 1) * h)
            result(i).Normal = -toViewer
            result(i).Color = WhiteARGB
            result(i).Tu = (corner(i, 0) + 1) / 2
            result(i).Tv = (1 - corner(i, 1)) / 2
        Next
        Return result
    End Function

    ''' <summary>
    ''' Characters held in the font textures, one per cell, row by row from the top left. Other
    ''' characters are shown as "?".
    ''' </summary>
    Public Const FontCharacters As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~°±²³µ·×÷ΔΣθπσεφωΩαβγλν√∞≤≥≈"
    Public Const FontTextureSize As Integer = 256
    Public Const FontCellSize As Integer = 16
    ''' <summary>
    ''' Width and height on screen of one character, in pixels.
    ''' </summary>
    Public Const CharacterWidth As Integer = 9
    Public Const CharacterHeight As Integer = 13
    ''' <summary>
    ''' Text is written in slots of this many vertices (40 characters of six vertices).
    ''' </summary>
    Public Const TextSlotVertices As Integer = 240

    ''' <summary>
    ''' The texture cell holding character c.
    ''' </summary>
    Public Function FontCell(c As Char) As Integer
        Dim cell = FontCharacters.IndexOf(c)
        If cell < 0 Then cell = FontCharacters.IndexOf("?"c)
        Return cell
    End Function

    ''' <summary>
    ''' Writes text in screen units (origin at the screen centre, Y up) from the top left corner
    ''' (x, y), one textured square of 9 × 13 per character, into vertices from slot × 240 on.
    ''' At most 40 characters fit in a slot; the rest of the slot is left as it is.
    ''' </summary>
    Public Sub MakeScreenText(text As String, x As Single, y As Single, ByRef vertices() As VertexPositionNormalColorTexture2, slot As Integer)
        If text Is Nothing Then Return
        Dim index = slot * TextSlotVertices
        Dim cellsPerRow = FontTextureSize \ FontCellSize
        For i = 0 To Math.Min(text.Length, TextSlotVertices \ 6) - 1
            Dim cell = FontCell(text(i))
            Dim u0 = CSng((cell Mod cellsPerRow) * FontCellSize / FontTextureSize)
            Dim v0 = CSng((cell \ cellsPerRow) * FontCellSize / FontTextureSize)
            Dim u1 = u0 + CSng(CharacterWidth / FontTextureSize)
            Dim v1 = v0 + CSng(CharacterHeight / FontTextureSize)
            Dim left = x + i * CharacterWidth
            Dim quad = MakeBillBoardVertices(1, -0.1F, New Vector3(0, 0, 0))
            Dim corners As Vector3() = {New Vector3(left, y, -0.1F), New Vector3(left + CharacterWidth, y, -0.1F),
                                        New Vector3(left + CharacterWidth, y - CharacterHeight, -0.1F), New Vector3(left, y - CharacterHeight, -0.1F)}
            Dim order = {0, 1, 2, 0, 2, 3}
            For k = 0 To 5
                quad(k).Position = corners(order(k))
                quad(k).Tu = If(quad(k).Tu = 0, u0, u1)
                quad(k).Tv = If(quad(k).Tv = 0, v0, v1)
                vertices(index) = quad(k)
                index += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' A label "value unit" beside each position (in model units), facing the viewer and of
    ''' fixed size on screen, for drawing with the font texture.
    ''' </summary>
    Public Function VertexBufferTemperatures(display As ViewSettings, slimDXDevice As Device, positions As IList(Of Vector3), values As IList(Of Double), unitString As String) As VertexBufferWrapper
        Dim result As New List(Of VertexPositionNormalColorTexture2)
        Dim slot(TextSlotVertices - 1) As VertexPositionNormalColorTexture2
        For i = 0 To positions.Count - 1
            Dim text = values(i).ToString(CommonCode.CompactNumberFormat) & " " & unitString
            Dim screen = display.ProjectPoint(positions(i))
            Array.Clear(slot, 0, slot.Length)
            ' Written in pixels (Y down) 8 pixels right of the point, then taken back into the
            ' model at the point's depth.
            MakeScreenText(text, 0, 0, slot, 0)
            For k = 0 To Math.Min(text.Length, TextSlotVertices \ 6) * 6 - 1
                Dim v = slot(k)
                Dim pixel As New Vector3(screen.X + 8 + v.Position.X, screen.Y - v.Position.Y, screen.Z)
                v.Position = display.UnProjectPoint(pixel)
                result.Add(v)
            Next
        Next
        Return New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, result.ToArray(), True)
    End Function

    ''' <summary>
    ''' Draws a screen-space sprite (vertices in screen units about the screen centre) over
    ''' everything else with the given texture, optionally tinted, then puts back the model's
    ''' transforms and depth test.
    ''' </summary>
    Public Sub RenderForegroundSprite(slimDXDevice As Device, display As ViewSettings, sprite As VertexBufferWrapper, texture As Texture, tint As Integer?)
        Dim width As Single = CommonCode.GraphicsWidth
        Dim height As Single = CommonCode.GraphicsHeight
        If CommonCode.UIState IsNot Nothing Then
            width = CommonCode.UIState.GraphicsWidthScaled()
            height = CommonCode.UIState.GraphicsHeightScaled()
        End If
        slimDXDevice.SetTransform(TransformState.World, Matrix.Identity)
        slimDXDevice.SetTransform(TransformState.View, Matrix.Identity)
        slimDXDevice.SetTransform(TransformState.Projection, Matrix.OrthoRH(width, height, 0, 4000))
        slimDXDevice.SetRenderState(RenderState.ZEnable, False)
        sprite.RenderWithTexture(texture, True, 0, -1, tint.HasValue, tint)
        slimDXDevice.SetRenderState(RenderState.ZEnable, True)
        slimDXDevice.SetTransform(TransformState.World, display.GetMatWorld)
        slimDXDevice.SetTransform(TransformState.View, display.GetMatView)
        slimDXDevice.SetTransform(TransformState.Projection, display.GetMatProj)
    End Sub
#End Region

End Module
