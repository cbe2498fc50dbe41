''' <summary>
''' Deleting, joining and subdividing nodes and elements, and the warning before refining trusses.
''' </summary>
Partial Class MeshTools

    ''' <summary>
    ''' Deletes the nodes and the elements on them. Deleting a node moves the highest node into its
    ''' id, so they are deleted from the highest id down; ids repeated or out of range are skipped.
    ''' </summary>
    Public Shared Sub DeleteNodes(model As ModelData, nodeIds As IEnumerable(Of Integer))
        Dim sorted As New SortedSet(Of Integer)(nodeIds)
        For Each nodeId In sorted.Reverse()
            If nodeId >= 1 AndAlso nodeId <= model.NumNodes Then model.DeleteNode(nodeId)
        Next
    End Sub

    ''' <summary>
    ''' Deletes those of the nodes that no element uses.
    ''' </summary>
    Public Shared Sub DeleteUnusedNodes(model As ModelData, nodeIds As IEnumerable(Of Integer))
        Dim unused As New List(Of Integer)
        For Each nodeId In nodeIds
            If nodeId >= 1 AndAlso nodeId <= model.NumNodes AndAlso model.Mesh.ElementsConnectedToNode(nodeId).Count = 0 Then unused.Add(nodeId)
        Next
        DeleteNodes(model, unused)
    End Sub

    ''' <summary>
    ''' Replaces elements by those added after oldNumElements (e.g. their subdivisions, or a newly
    ''' generated mesh when elements is empty): every node of the new elements that lies on an
    ''' older node (within a millionth of the new elements' size) is joined to it, so the new
    ''' elements connect to the rest of the mesh and to each other; then the replaced elements and
    ''' the nodes left unused are deleted. Coincident nodes of the older mesh are left apart.
    ''' </summary>
    Public Shared Sub MergeByElements(model As ModelData, elements As IEnumerable(Of Integer), oldNumElements As Integer, bgw As SlowThreadBgw)
        Dim replaced As New List(Of Integer)(elements)
        Dim newNodes As New HashSet(Of Integer)
        For elemId = oldNumElements + 1 To model.NumElements
            Dim element = model.Mesh.Element(elemId)
            For localNode = 1 To element.EType
                If element(localNode) > 0 Then newNodes.Add(element(localNode))
            Next
        Next
        If newNodes.Count > 0 Then
            Dim minCorner = model.Mesh.Coordinates(newNodes.First())
            Dim maxCorner = minCorner
            For Each n In newNodes
                Dim c = model.Mesh.Coordinates(n)
                minCorner = New VectorDouble(Math.Min(minCorner.X, c.X), Math.Min(minCorner.Y, c.Y), Math.Min(minCorner.Z, c.Z))
                maxCorner = New VectorDouble(Math.Max(maxCorner.X, c.X), Math.Max(maxCorner.Y, c.Y), Math.Max(maxCorner.Z, c.Z))
            Next
            Dim tolerance = 0.000001 * minCorner.DistanceFrom(maxCorner)
            Dim cellSize = If(tolerance > 0, tolerance * 2, 1.0)

            ' Nodes are visited in id order and kept in a grid of cells twice the tolerance wide, so
            ' a node's partners lie in its own or a neighbouring cell. Older nodes are always kept;
            ' a new node joins the lowest kept node within the tolerance.
            Dim grid As New Dictionary(Of Tuple(Of Long, Long, Long), List(Of Integer))
            Dim joined As New List(Of Integer)
            For nodeId = 1 To model.NumNodes
                Dim c = model.Mesh.Coordinates(nodeId)
                Dim cx = CLng(Math.Floor(c.X / cellSize))
                Dim cy = CLng(Math.Floor(c.Y / cellSize))
                Dim cz = CLng(Math.Floor(c.Z / cellSize))
                Dim partner As Integer = 0
                If newNodes.Contains(nodeId) Then
                    For dx = -1 To 1
                        For dy = -1 To 1
                            For dz = -1 To 1
                                Dim cell As List(Of Integer) = Nothing
                                If grid.TryGetValue(Tuple.Create(cx + dx, cy + dy, cz + dz), cell) Then
                                    For Each other In cell
                                        If (partner = 0 OrElse other < partner) AndAlso model.Mesh.Coordinates(other).DistanceFrom(c) <= tolerance Then partner = other
                                    Next
                                End If
                            Next
                        Next
                    Next
                End If
                If partner > 0 Then
                    model.Mesh.RelinkAllANodesElements(nodeId, partner)
                    joined.Add(nodeId)
                Else
                    Dim key = Tuple.Create(cx, cy, cz)
                    If Not grid.ContainsKey(key) Then grid(key) = New List(Of Integer)
                    grid(key).Add(nodeId)
                End If
            Next
            DeleteUnusedNodes(model, joined)
        End If
        If replaced.Count > 0 Then model.DeleteElements(replaced, True)
    End Sub

    ''' <summary>
    ''' Adds nr × ns × nt elements of the same shape that fill the element, spaced evenly in its
    ''' parent coordinates and placed through its shape functions, so curved edges stay curved.
    ''' Each gets its own nodes, to be joined by MergeByElements, and the element's component. Only
    ''' lines, quads and hexes split this way; other shapes get an unchanged copy, so replacing the
    ''' element leaves it as it was.
    ''' </summary>
    Public Shared Sub SubdivideOneElement(model As ModelData, elemId As Integer, nr As Integer, ns As Integer, nt As Integer)
        Dim element As ElementWrapper = model.Element(elemId)
        Dim shape As ShapeType = element.Shape
        Select Case shape
            Case ShapeType.LINE2, ShapeType.LINE3, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.HEX8, ShapeType.MaxShape
            Case Else
                model.AddDuplicateElement(elemId)
                Return
        End Select
        Dim coordinates = element.GetAllCoordinatesNonDeformed(Nothing)
        Dim numNodes = element.EType
        Dim componentId = model.Mesh.Element(elemId).ComponentId
        ' Parent coordinates of the nodes and the range they span along R, S and T.
        Dim parent(numNodes, 2) As Double
        Dim low() As Double = {Double.MaxValue, Double.MaxValue, Double.MaxValue}
        Dim high() As Double = {Double.MinValue, Double.MinValue, Double.MinValue}
        For localNode = 1 To numNodes
            parent(localNode, 0) = ElementWrapper.Node_R(shape, localNode)
            parent(localNode, 1) = ElementWrapper.Node_S(shape, localNode)
            parent(localNode, 2) = ElementWrapper.Node_T(shape, localNode)
            For axis = 0 To 2
                low(axis) = Math.Min(low(axis), parent(localNode, axis))
                high(axis) = Math.Max(high(axis), parent(localNode, axis))
            Next
        Next
        ' An axis the shape does not span (S and T of a line, T of a quad) is not divided.
        Dim counts() As Integer = {Math.Max(1, nr), Math.Max(1, ns), Math.Max(1, nt)}
        For axis = 0 To 2
            If high(axis) - low(axis) <= 0 Then counts(axis) = 1
        Next
        For i = 0 To counts(0) - 1
            For j = 0 To counts(1) - 1
                For k = 0 To counts(2) - 1
                    Dim index() As Integer = {i, j, k}
                    Dim links(numNodes - 1) As Integer
                    For localNode = 1 To numNodes
                        Dim rst(2) As Double
                        For axis = 0 To 2
                            Dim span = high(axis) - low(axis)
                            If span <= 0 Then
                                rst(axis) = parent(localNode, axis)
                            Else
                                rst(axis) = low(axis) + (index(axis) + (parent(localNode, axis) - low(axis)) / span) * span / counts(axis)
                            End If
                        Next
                        links(localNode - 1) = model.AddNode(element.TransformRSTtoXYZ(New VectorDouble(rst(0), rst(1), rst(2)), coordinates))
                    Next
                    model.Mesh.AddElement(shape, links)
                    model.Mesh.Element(model.NumElements).ComponentId = componentId
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Refining a truss puts a node in its middle that nothing but two trusses holds, so the
    ''' structure becomes a mechanism there. Tells the user when the elements to refine include
    ''' trusses.
    ''' </summary>
    Public Shared Sub WarnTrussyElements(model As ModelData, candidates As SortedList(Of Integer, Integer))
        Dim trusses As New List(Of Integer)
        For Each elemId In candidates.Keys
            If model.Element(elemId).IsTrussInclTensionOnly Then trusses.Add(elemId)
        Next
        If trusses.Count > 0 Then
            CommonCode.ShowMsgBox("Refining " & CommonUtilities.Pluralify("truss element", trusses.Count) & " (" & CommonUtilities.GenerateCompactList(trusses, 100) & ") leaves each new middle node free to move sideways, which makes a mechanism. Use beams, or keep those elements unrefined.", MsgBoxStyle.Exclamation)
        End If
    End Sub

End Class
