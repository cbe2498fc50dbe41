''' <summary>
''' Merging nearby nodes, copying part of the mesh, inserting a node between others, raising
''' elements to second order, refining a selection and moving nodes by a solution's displacements.
''' </summary>
Partial Class MeshTools

    ''' <summary>
    ''' Joins nodes closer than tolerance into one node: the lowest id of each group is kept and
    ''' the elements are relinked to it, then collapsed elements are corrected. Only groups with
    ''' one of nodeIds take part; with mergeWithAllNodes a node of nodeIds may also join any other
    ''' node of the model, otherwise only the given nodes join each other. dontMove keeps the
    ''' kept node where it is; otherwise it moves to the middle of its group.
    ''' </summary>
    Public Shared Sub MergeNearbyNodes(model As ModelData, tolerance As Double, nodeIds As IEnumerable(Of Integer), dontMove As Boolean, mergeWithAllNodes As Boolean, bgw As SlowThreadBgw)
        Dim selected As New HashSet(Of Integer)(nodeIds)
        If selected.Count = 0 Then Return
        tolerance = Math.Max(0, tolerance)
        Dim cellSize = If(tolerance > 0, tolerance * 2, 1.0)
        Dim grid As New Dictionary(Of Tuple(Of Long, Long, Long), List(Of Integer))
        Dim groups As New Dictionary(Of Integer, List(Of Integer))
        For nodeId = 1 To model.NumNodes
            Dim isSelected = selected.Contains(nodeId)
            If Not isSelected AndAlso Not mergeWithAllNodes Then Continue For
            Dim c = model.Mesh.Coordinates(nodeId)
            Dim cx = CLng(Math.Floor(c.X / cellSize))
            Dim cy = CLng(Math.Floor(c.Y / cellSize))
            Dim cz = CLng(Math.Floor(c.Z / cellSize))
            Dim partner As Integer = 0
            For dx = -1 To 1
                For dy = -1 To 1
                    For dz = -1 To 1
                        Dim cell As List(Of Integer) = Nothing
                        If grid.TryGetValue(Tuple.Create(cx + dx, cy + dy, cz + dz), cell) Then
                            For Each other In cell
                                ' Two unselected nodes are never joined.
                                If Not isSelected AndAlso Not selected.Contains(other) Then Continue For
                                If (partner = 0 OrElse other < partner) AndAlso model.Mesh.Coordinates(other).DistanceFrom(c) <= tolerance Then partner = other
                            Next
                        End If
                    Next
                Next
            Next
            If partner > 0 Then
                If Not groups.ContainsKey(partner) Then groups(partner) = New List(Of Integer) From {partner}
                groups(partner).Add(nodeId)
            Else
                Dim key = Tuple.Create(cx, cy, cz)
                If Not grid.ContainsKey(key) Then grid(key) = New List(Of Integer)
                grid(key).Add(nodeId)
            End If
        Next
        If groups.Count = 0 Then Return

        Dim joined As New List(Of Integer)
        Dim touchedElements As New HashSet(Of Integer)
        For Each pair In groups
            Dim keep = pair.Key
            If Not dontMove Then
                Dim sum As New VectorDouble(0, 0, 0)
                For Each n In pair.Value
                    sum = sum.Plus(model.Mesh.Coordinates(n))
                Next
                model.Mesh.Coordinates(keep) = sum.Times(1.0 / pair.Value.Count)
            End If
            For Each n In pair.Value
                If n = keep Then Continue For
                model.Mesh.RelinkAllANodesElements(n, keep)
                joined.Add(n)
            Next
            touchedElements.UnionWith(model.Mesh.ElementsConnectedToNode(keep))
        Next
        DeleteUnusedNodes(model, joined)
        ' Deleting nodes keeps element ids, so the elements on kept nodes are still those ids.
        CorrectCollapsed(model, touchedElements.Where(Function(e) e <= model.NumElements).ToList())
    End Sub

    ''' <summary>
    ''' Copies the nodes and the elements that lie wholly on them, and gives the new nodes in the
    ''' order of nodeIds, e.g. to move or rotate the copy. The copies keep their elements'
    ''' components. nodeMap, when given, receives each original node id with its copy.
    ''' </summary>
    Public Shared Function CopyMesh(model As ModelData, nodeIds As IEnumerable(Of Integer), nodeMap As Dictionary(Of Integer, Integer)) As List(Of Integer)
        Dim map = If(nodeMap, New Dictionary(Of Integer, Integer))
        Dim newNodes As New List(Of Integer)
        For Each nodeId In nodeIds
            If map.ContainsKey(nodeId) Then Continue For
            Dim copy = model.AddNode(model.Mesh.Coordinates(nodeId))
            map(nodeId) = copy
            newNodes.Add(copy)
        Next
        Dim elements As New SortedSet(Of Integer)
        For Each nodeId In map.Keys
            elements.UnionWith(model.Mesh.ElementsConnectedToNode(nodeId))
        Next
        For Each elemId In elements
            Dim source = model.Mesh.Element(elemId)
            Dim links(source.EType - 1) As Integer
            Dim whole = True
            For localNode = 1 To source.EType
                Dim copy As Integer
                If Not map.TryGetValue(source(localNode), copy) Then
                    whole = False
                    Exit For
                End If
                links(localNode - 1) = copy
            Next
            If Not whole Then Continue For
            model.Mesh.AddElement(source.Shape, links)
            model.Mesh.Element(model.NumElements).ComponentId = source.ComponentId
        Next
        Return newNodes
    End Function

    ''' <summary>
    ''' Adds a node at the middle of the nodes, e.g. halfway between two.
    ''' </summary>
    Public Shared Function InsertNodeBetween(model As ModelData, nodeIds As IEnumerable(Of Integer)) As Integer
        Dim sum As New VectorDouble(0, 0, 0)
        Dim count = 0
        For Each nodeId In nodeIds
            sum = sum.Plus(model.Mesh.Coordinates(nodeId))
            count += 1
        Next
        If count = 0 Then Return 0
        Return model.AddNode(sum.Times(1.0 / count))
    End Function

    ''' <summary>
    ''' The second-order shape of a first-order shape, or None for shapes that are already second
    ''' order.
    ''' </summary>
    Private Shared Function QuadraticShape(shape As ShapeType) As ShapeType
        Select Case shape
            Case ShapeType.LINE2 : Return ShapeType.LINE3
            Case ShapeType.TRI3 : Return ShapeType.TRI6
            Case ShapeType.QUAD4 : Return ShapeType.QUAD8
            Case ShapeType.TET4 : Return ShapeType.TET10
            Case ShapeType.PYR5 : Return ShapeType.PYR13
            Case ShapeType.WEDGE6 : Return ShapeType.WEDGE15
            Case ShapeType.HEX8 : Return ShapeType.MaxShape
            Case Else : Return ShapeType.None
        End Select
    End Function

    ''' <summary>
    ''' With quadratic, gives first-order elements midside nodes halfway along their straight
    ''' edges; an edge shared by several elements gets one node, and with shareExistingMidsideNodes
    ''' the midside node a second-order neighbour already has on that edge is used. Without
    ''' quadratic the elements lose their midside nodes (ReduceElementOrder).
    ''' </summary>
    Public Shared Sub ChangeElementOrder(model As ModelData, elements As IEnumerable(Of Integer), quadratic As Boolean, shareExistingMidsideNodes As Boolean, bgw As SlowThreadBgw)
        Dim elementIds As New List(Of Integer)(elements)
        If Not quadratic Then
            For Each elemId In elementIds
                ReduceElementOrder(model, elemId)
            Next
            Return
        End If

        ' Edge (lower node id, higher node id) -> midside node.
        Dim midsides As New Dictionary(Of Tuple(Of Integer, Integer), Integer)
        Dim edgesOf As New Dictionary(Of ShapeType, List(Of Tuple(Of Integer, Integer, Integer)))
        Dim edges = Function(shape As ShapeType) As List(Of Tuple(Of Integer, Integer, Integer))
                        If Not edgesOf.ContainsKey(shape) Then edgesOf(shape) = MidsideCorners(shape)
                        Return edgesOf(shape)
                    End Function
        If shareExistingMidsideNodes Then
            For elemId = 1 To model.NumElements
                Dim shape = model.Mesh.Element(elemId).Shape
                If QuadraticShape(shape) <> ShapeType.None OrElse shape = ShapeType.None Then Continue For
                For Each edge In edges(shape)
                    Dim element = model.Mesh.Element(elemId)
                    Dim a = element(edge.Item2), b = element(edge.Item3)
                    midsides(Tuple.Create(Math.Min(a, b), Math.Max(a, b))) = element(edge.Item1)
                Next
            Next
        End If

        For Each elemId In elementIds
            Dim element = model.Mesh.Element(elemId)
            Dim linearShape = element.Shape
            Dim newShape = QuadraticShape(linearShape)
            If newShape = ShapeType.None Then Continue For
            Dim cornerOf = CornerMap(linearShape, newShape)
            Dim links(ElementImplementation.EType(newShape)) As Integer
            For localNode = 1 To ElementImplementation.EType(newShape)
                links(localNode) = If(cornerOf(localNode) > 0, element(cornerOf(localNode)), 0)
            Next
            For Each edge In edges(newShape)
                Dim a = links(edge.Item2), b = links(edge.Item3)
                Dim key = Tuple.Create(Math.Min(a, b), Math.Max(a, b))
                Dim midside As Integer
                If Not midsides.TryGetValue(key, midside) Then
                    midside = model.AddNode(model.Mesh.Coordinates(a).Plus(model.Mesh.Coordinates(b)).Times(0.5))
                    midsides(key) = midside
                End If
                links(edge.Item1) = midside
            Next
            model.Mesh.ElementShape(elemId) = newShape
            For localNode = 1 To ElementImplementation.EType(newShape)
                model.Mesh(elemId, localNode) = links(localNode)
            Next
        Next
        model.DisplayInvalidator.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' For each local node of the second-order shape, the local node of the first-order shape at
    ''' the same parent coordinates, or 0 for a midside node.
    ''' </summary>
    Private Shared Function CornerMap(linearShape As ShapeType, quadraticShape As ShapeType) As Integer()
        Dim count = ElementImplementation.EType(quadraticShape)
        Dim result(count) As Integer
        For q = 1 To count
            For l = 1 To ElementImplementation.EType(linearShape)
                If SameParentPoint(quadraticShape, q, linearShape, l) Then
                    result(q) = l
                    Exit For
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' The midside nodes of a second-order shape, each with the two corner local nodes whose
    ''' middle it sits at in parent coordinates.
    ''' </summary>
    Private Shared Function MidsideCorners(quadraticShape As ShapeType) As List(Of Tuple(Of Integer, Integer, Integer))
        Dim result As New List(Of Tuple(Of Integer, Integer, Integer))
        Dim count = ElementImplementation.EType(quadraticShape)
        For m = 1 To count
            If ElementWrapper.IsCorner(quadraticShape, m) Then Continue For
            Dim found = False
            For a = 1 To count
                If found Then Exit For
                If Not ElementWrapper.IsCorner(quadraticShape, a) Then Continue For
                For b = a + 1 To count
                    If Not ElementWrapper.IsCorner(quadraticShape, b) Then Continue For
                    If Math.Abs((ElementWrapper.Node_R(quadraticShape, a) + ElementWrapper.Node_R(quadraticShape, b)) / 2 - ElementWrapper.Node_R(quadraticShape, m)) < 0.000001 AndAlso
                       Math.Abs((ElementWrapper.Node_S(quadraticShape, a) + ElementWrapper.Node_S(quadraticShape, b)) / 2 - ElementWrapper.Node_S(quadraticShape, m)) < 0.000001 AndAlso
                       Math.Abs((ElementWrapper.Node_T(quadraticShape, a) + ElementWrapper.Node_T(quadraticShape, b)) / 2 - ElementWrapper.Node_T(quadraticShape, m)) < 0.000001 Then
                        result.Add(Tuple.Create(m, a, b))
                        found = True
                        Exit For
                    End If
                Next
            Next
        Next
        Return result
    End Function

    Private Shared Function SameParentPoint(shape1 As ShapeType, node1 As Integer, shape2 As ShapeType, node2 As Integer) As Boolean
        Return Math.Abs(ElementWrapper.Node_R(shape1, node1) - ElementWrapper.Node_R(shape2, node2)) < 0.000001 AndAlso
               Math.Abs(ElementWrapper.Node_S(shape1, node1) - ElementWrapper.Node_S(shape2, node2)) < 0.000001 AndAlso
               Math.Abs(ElementWrapper.Node_T(shape1, node1) - ElementWrapper.Node_T(shape2, node2)) < 0.000001
    End Function

    ''' <summary>
    ''' Refines by 2 the elements of a named selection: its elements, or for nodes and faces the
    ''' elements they belong to (RefineX2Simple).
    ''' </summary>
    Public Shared Function RefineX2Smart(model As ModelData, selection As INamedSelection, bgw As SlowThreadBgw, silent As Boolean) As IEnumerable(Of Integer)
        Dim elements As New List(Of Integer)(model.NamedSelections.ElementsInSelection(model, True, selection))
        Return RefineX2Simple(model, elements, bgw, silent)
    End Function

    ''' <summary>
    ''' Moves the modeler's nodes by the displacements of a solution times scale, e.g. to mesh the
    ''' deformed shape. Only nodes both models have and that have a displacement move. With
    ''' useDeformFactor the displacements are first scaled as the solution is drawn.
    ''' </summary>
    Public Shared Sub TransferDisplacementsFromSolution(modeler As ModelData, solution As ModelData, nodeIds As IEnumerable(Of Integer), scale As Double, useDeformFactor As Boolean)
        If solution Is Nothing Then Return
        Dim factor = If(useDeformFactor, scale * solution.DeformFactor, scale)
        Dim results = solution.FieldVariableGroup.ActiveFieldVariables()
        For Each nodeId In nodeIds
            If nodeId < 1 OrElse nodeId > modeler.NumNodes OrElse nodeId > solution.NumNodes Then Continue For
            Dim ux = results.NodeValueNullable(FieldVariableType.DisplacementX, nodeId)
            Dim uy = results.NodeValueNullable(FieldVariableType.DisplacementY, nodeId)
            Dim uz = results.NodeValueNullable(FieldVariableType.DisplacementZ, nodeId)
            If Not (ux.HasValue Or uy.HasValue Or uz.HasValue) Then Continue For
            Dim displacement As New VectorDouble(ux.GetValueOrDefault(), uy.GetValueOrDefault(), uz.GetValueOrDefault())
            modeler.Mesh.Coordinates(nodeId) = modeler.Mesh.Coordinates(nodeId).Plus(displacement.Times(factor))
        Next
        modeler.DisplayInvalidator.InvalidatePoses()
    End Sub

End Class
