''' <summary>
''' The vertex buffers RenderGraphics draws from the mesh: element edges, line elements, node
''' dots, node and element numbers, and element local axes.
''' </summary>
Partial Friend Class ModelData

    ''' <summary>
    ''' The edges of the outside faces of the shown elements as thin lines of one colour, each edge
    ''' once; a quadratic edge runs through its midside node. Line elements are left to
    ''' WireFrameLineElements. undeformed draws the mesh at its node coordinates, otherwise at the
    ''' coordinates as displayed.
    ''' </summary>
    Private Function MakeElementEdges(slimDXDevice As SlimDX.Direct3D9.Device, color As Integer, undeformed As Boolean) As VertexBufferWrapper
        Dim point = Function(nodeId As Integer) If(undeformed, Mesh.Coordinates(nodeId), NodeCoordinatesDisplay(nodeId)).ToVector3()
        Dim vertices As New List(Of SlimDXCommon.VertexPositionColor2)
        Dim edgesDone As New HashSet(Of Long)
        Dim elem As ElementWrapper = Nothing
        For Each face In OutsideFacesConsideringHidden()
            If elem Is Nothing OrElse elem.ElemId <> face.ElemID Then elem = Element(face.ElemID)
            If elem.IsLine Then Continue For
            Select Case elem.FaceShape(face.FaceID)
                Case FaceShapeType.Point, FaceShapeType.Line2, FaceShapeType.Line3 : Continue For
            End Select
            Dim corners = elem.NumFaceCornerNodes(face.FaceID)
            Dim hasMidNodes = elem.NumFaceMidNodes(face.FaceID) > 0
            For cornerNo = 1 To corners
                ' After the last corner the edge closes back to corner 1.
                Dim node1 = elem(elem.FaceCornerNode(cornerNo, face.FaceID))
                Dim node2 = elem(elem.FaceCornerNode(If(cornerNo = corners, 1, cornerNo + 1), face.FaceID))
                ' An edge shared by several faces is drawn once.
                If Not edgesDone.Add(CLng(Math.Min(node1, node2)) << 32 Or CLng(Math.Max(node1, node2))) Then Continue For
                If hasMidNodes Then
                    Dim midNode = elem(elem.FaceMidsideNode(cornerNo, face.FaceID))
                    AddLine(vertices, point(node1), point(midNode), color)
                    AddLine(vertices, point(midNode), point(node2), color)
                Else
                    AddLine(vertices, point(node1), point(node2), color)
                End If
            Next
        Next
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, vertices.ToArray())
    End Function

    ''' <summary>
    ''' The shown line elements in one colour as thick lines with their symbols (springs, dampers,
    ''' gaps, trusses), as the contour plot draws them in colour. With hidden, the line elements
    ''' that are not shown are drawn instead, thin, as hidden model edges are.
    ''' </summary>
    Private Function WireFrameLineElements(displayInfo As ViewSettings, slimDXDevice As SlimDX.Direct3D9.Device, color As Integer, hidden As Boolean) As VertexBufferWrapper
        Dim vertices As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)
        Dim thickness As Double? = Nothing
        If hidden Then thickness = 0.5
        For Each elemId In AllRealElementIds()
            Dim elem As ElementWrapper = Element(elemId)
            If Not elem.IsLine OrElse elem.Visible = hidden Then Continue For
            ElementFacesForRendering.MakeElementEdgeWithThickLine(Me, displayInfo, vertices, New AFace(elemId, 1), Function(value As Double) color, 0, 0, 0, thickness)
        Next
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertices.ToArray(), True)
    End Function

    ''' <summary>
    ''' Builds the node dots in the mesh colour: VB_NodeDots holds the nodes of shown elements,
    ''' VB_NodeDotsUnused the nodes of no element. Also sets NodeDotsMaxModelArea, the largest side
    ''' of the box around the dots, from which RenderNodeDots sizes them.
    ''' </summary>
    Private Shared Sub MakeNodeDots(displayInfo As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device)
        Dim coordinates = model.AllNodeCoordinatesSingle()
        Dim color = My.Settings.MeshColor.ToArgb()
        Dim used As New List(Of SlimDXCommon.VertexPositionColor2)
        Dim unused As New List(Of SlimDXCommon.VertexPositionColor2)
        Dim box As New AxisAlignedBoundingBox
        For nodeId = 1 To model.NumNodes
            Dim isUnused As Boolean
            If Not NodeShown(model, nodeId, isUnused) Then Continue For
            Dim dot As New SlimDXCommon.VertexPositionColor2 With {.Position = coordinates(nodeId), .Color = color}
            If isUnused Then unused.Add(dot) Else used.Add(dot)
            box.AddPoint(New VectorDouble(dot.Position))
        Next

        Dim area As Double = 0
        If box.Exists Then
            Dim size = box.Size()
            area = Math.Max(size.X * size.Y, Math.Max(size.Y * size.Z, size.Z * size.X))
        End If
        Dim resources = SlimDXResources.GetInstance()
        resources.NodeDotsMaxModelArea = area
        resources.VB_NodeDots = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.PointList, used.ToArray())
        resources.VB_NodeDotsUnused = New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.PointList, unused.ToArray())
    End Sub

    ''' <summary>
    ''' A node is shown when one of its elements is shown, or, belonging to no element, when it is
    ''' not clipped; isUnused tells the second case.
    ''' </summary>
    Private Shared Function NodeShown(model As ModelData, nodeId As Integer, ByRef isUnused As Boolean) As Boolean
        Dim elemIds = model.Mesh.ElementsConnectedToNode(nodeId)
        isUnused = elemIds.Count = 0
        If isUnused Then Return Not model.Mesh.Clipped(nodeId)
        Return elemIds.Any(Function(elemId) model.Element(elemId).Visible)
    End Function

    ''' <summary>
    ''' Numbers for the font texture, beside the model, facing the viewer and of fixed size on
    ''' screen: with what 1, the ids of the shown nodes at the nodes; with 3, the ids of the shown
    ''' elements at their centres.
    ''' </summary>
    Private Shared Function MakeNumbers(displayInfo As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device, what As Integer) As VertexBufferWrapper
        Dim positions As New List(Of SlimDX.Vector3)
        Dim labels As New List(Of String)
        Select Case what
            Case 1
                Dim coordinates = model.AllNodeCoordinatesSingle()
                For nodeId = 1 To model.NumNodes
                    If NodeShown(model, nodeId, Nothing) Then
                        positions.Add(coordinates(nodeId))
                        labels.Add(nodeId.ToString())
                    End If
                Next
            Case 3
                For Each elemId In model.AllRealElementIds()
                    Dim elem As ElementWrapper = model.Element(elemId)
                    If elem.Visible Then
                        positions.Add(elem.ElementCenterApproxForDisplay(model.DisplayCache.Pose(elemId)).ToVector3())
                        labels.Add(elemId.ToString())
                    End If
                Next
        End Select

        Dim vertices As New List(Of SlimDXCommon.VertexPositionNormalColorTexture2)
        Dim slot(SlimDXCommon.TextSlotVertices - 1) As SlimDXCommon.VertexPositionNormalColorTexture2
        For i = 0 To positions.Count - 1
            Dim screen = displayInfo.ProjectPoint(positions(i))
            Array.Clear(slot, 0, slot.Length)
            ' Written in pixels (Y down) 4 pixels right of the point, then taken back into the
            ' model at the point's depth.
            SlimDXCommon.MakeScreenText(labels(i), 0, 0, slot, 0)
            For k = 0 To Math.Min(labels(i).Length, SlimDXCommon.TextSlotVertices \ 6) * 6 - 1
                Dim v = slot(k)
                v.Position = displayInfo.UnProjectPoint(New SlimDX.Vector3(screen.X + 4 + v.Position.X, screen.Y - v.Position.Y, screen.Z))
                vertices.Add(v)
            Next
        Next
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertices.ToArray(), True)
    End Function

    ''' <summary>
    ''' The local axes of the shown elements as lines from their centres, x red, y green, z blue,
    ''' 30 pixels long at the normal symbol size.
    ''' </summary>
    Private Shared Function MakeElementLocalAxes(displayInfo As ViewSettings, model As ModelData, slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
        Dim length = CSng(30 * displayInfo.WorldUnitsPerPixel * displayInfo.CommonScaleFactor * displayInfo.GraphicsSymbolSizeFactor)
        Dim colors = {&HFFFF0000, &HFF00A000, &HFF0000FF}
        Dim vertices As New List(Of SlimDXCommon.VertexPositionColor2)
        For Each elemId In model.AllRealElementIds()
            Dim elem As ElementWrapper = model.Element(elemId)
            If Not elem.Visible Then Continue For
            Dim pose = model.DisplayCache.Pose(elemId)
            Dim axes = LocalAxes(model, elem, pose)
            Dim center = elem.ElementCenterApproxForDisplay(pose).ToVector3()
            For axis = 1 To 3
                ' An orientation that gives no axes (a zero vector) draws nothing.
                If axes(axis).IsZero Then Continue For
                AddLine(vertices, center, center + axes(axis).Normalized().ToVector3() * length, colors(axis - 1))
            Next
        Next
        Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.LineList, vertices.ToArray())
    End Function

    ''' <summary>
    ''' Local x, y and z of an element at 1 to 3: a line element's from its orientation, a
    ''' shell's at its mid-surface centre, and a plane or solid element's from its material
    ''' orientation.
    ''' </summary>
    Private Shared Function LocalAxes(model As ModelData, elem As ElementWrapper, pose As ElementPose) As VectorDouble()
        If elem.IsShell() Then
            Using shell As CurvedShell = CurvedShell.Create(elem, pose)
                Return shell.CartesianLocalBasisAtMidpoint()
            End Using
        End If
        Dim axes(3) As VectorDouble
        If elem.IsLine() Then
            ' The rows of the line transform are the local axes.
            Dim transform = ElementMatrices.OrientationTransformMatrixLine(elem, model.Is3D(), pose)
            For axis = 1 To 3
                axes(axis) = New VectorDouble(transform(axis, 1), transform(axis, 2), transform(axis, 3))
            Next
        Else
            ' The columns of the solid transform are the local axes.
            Dim transform = ElementMatrices.OrientationTransformMatrixSolid(pose)
            For axis = 1 To 3
                axes(axis) = transform.ColumnVector(axis)
            Next
        End If
        Return axes
    End Function

    Private Shared Sub AddLine(vertices As List(Of SlimDXCommon.VertexPositionColor2), end1 As SlimDX.Vector3, end2 As SlimDX.Vector3, color As Integer)
        vertices.Add(New SlimDXCommon.VertexPositionColor2 With {.Position = end1, .Color = color})
        vertices.Add(New SlimDXCommon.VertexPositionColor2 With {.Position = end2, .Color = color})
    End Sub

End Class
