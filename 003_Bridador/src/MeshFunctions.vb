''' <summary>
''' Node and element operations that forms and file writers call by bare name: fitting nodes to
''' analytic surfaces, mirroring, and reducing a mesh to three-node triangles.
''' </summary>
Friend Module MeshFunctions

#Region "Surface fitting"

    ''' <summary>Moves the node along the line from the centre until it lies on the sphere. A node at the centre stays.</summary>
    Sub FitToSphereRadial(model As ModelData, nodeId As Integer, radius As Double, center As VectorDouble)
        Dim fromCenter As VectorDouble = model.Mesh.Coordinates(nodeId).Minus(center)
        Dim distance As Double = fromCenter.Magnitude
        If distance = 0 Then Return
        model.Mesh.Coordinates(nodeId) = center.Plus(fromCenter.Times(radius / distance))
    End Sub

    ''' <summary>
    ''' Moves the node in Z onto the sphere, on the half (above or below the centre) where it is.
    ''' A node outside the sphere's outline goes to the centre's height.
    ''' </summary>
    Sub FitToSphere(model As ModelData, nodeId As Integer, radius As Double, center As VectorDouble)
        Dim p As VectorDouble = model.Mesh.Coordinates(nodeId)
        Dim dx As Double = p.X - center.X
        Dim dy As Double = p.Y - center.Y
        Dim height As Double = Math.Sqrt(Math.Max(0, radius * radius - dx * dx - dy * dy))
        p.Z = center.Z + If(p.Z < center.Z, -height, height)
        model.Mesh.Coordinates(nodeId) = p
    End Sub

    ''' <summary>
    ''' Moves the node in Z onto a torispherical dome standing on the plane Z = centre Z: a crown
    ''' sphere meets a knuckle torus, which meets the cylinder of the given radius at the base.
    ''' Nodes outside the cylinder go to the base height.
    ''' </summary>
    Sub FitToTorisphericalDome(model As ModelData, nodeId As Integer, crownRadius As Double, knuckleRadius As Double, radius As Double, center As VectorDouble)
        Dim p As VectorDouble = model.Mesh.Coordinates(nodeId)
        Dim rho As Double = Math.Sqrt((p.X - center.X) ^ 2 + (p.Y - center.Y) ^ 2)
        ' The knuckle's circle of centres lies in the base plane; the crown's centre is on the
        ' axis, below the base by drop, at distance crown - knuckle from that circle.
        Dim knuckleCenter As Double = radius - knuckleRadius
        Dim drop As Double = Math.Sqrt(Math.Max(0, (crownRadius - knuckleRadius) ^ 2 - knuckleCenter ^ 2))
        ' The crown and the knuckle meet on the line from the crown centre through the knuckle centre.
        Dim junction As Double = knuckleCenter * crownRadius / (crownRadius - knuckleRadius)
        Dim height As Double
        If rho <= junction Then
            height = Math.Sqrt(Math.Max(0, crownRadius ^ 2 - rho ^ 2)) - drop
        ElseIf rho <= radius Then
            height = Math.Sqrt(Math.Max(0, knuckleRadius ^ 2 - (rho - knuckleCenter) ^ 2))
        Else
            height = 0
        End If
        p.Z = center.Z + height
        model.Mesh.Coordinates(nodeId) = p
    End Sub

    ''' <summary>Moves the node square to the axis until it is the radius from the axis line through the centre.</summary>
    Sub FitToCylinderRadial(model As ModelData, nodeId As Integer, radius As Double, axis As VectorDouble, center As VectorDouble)
        Dim unitAxis As VectorDouble = axis.Normalized
        Dim fromCenter As VectorDouble = model.Mesh.Coordinates(nodeId).Minus(center)
        Dim along As VectorDouble = unitAxis.Times(fromCenter.Dot(unitAxis))
        Dim radial As VectorDouble = fromCenter.Minus(along)
        Dim distance As Double = radial.Magnitude
        If distance = 0 Then Return
        model.Mesh.Coordinates(nodeId) = center.Plus(along).Plus(radial.Times(radius / distance))
    End Sub

    ''' <summary>
    ''' Moves the node in Z onto a cylinder whose axis is X or Y through the centre, on the side
    ''' of the centre where it is. A node beyond the cylinder's outline goes to the centre's height.
    ''' </summary>
    Sub FitToCylinder(model As ModelData, nodeId As Integer, radius As Double, axis As AxisType, center As VectorDouble)
        Dim p As VectorDouble = model.Mesh.Coordinates(nodeId)
        Dim across As Double
        Select Case axis
            Case AxisType.X : across = p.Y - center.Y
            Case AxisType.Y : across = p.X - center.X
            Case Else : Return
        End Select
        Dim height As Double = Math.Sqrt(Math.Max(0, radius * radius - across * across))
        p.Z = center.Z + If(p.Z < center.Z, -height, height)
        model.Mesh.Coordinates(nodeId) = p
    End Sub

    ''' <summary>
    ''' Moves the node in Z onto a cone about the Z axis with its vertex at the given point; the
    ''' angle is the half angle between the axis and the cone's side. Nodes below the vertex go to
    ''' the lower nappe.
    ''' </summary>
    Sub FitToCone(model As ModelData, nodeId As Integer, angle As Double, vertex As VectorDouble)
        Dim p As VectorDouble = model.Mesh.Coordinates(nodeId)
        Dim rho As Double = Math.Sqrt((p.X - vertex.X) ^ 2 + (p.Y - vertex.Y) ^ 2)
        Dim height As Double = rho / Math.Tan(angle)
        p.Z = vertex.Z + If(p.Z < vertex.Z, -height, height)
        model.Mesh.Coordinates(nodeId) = p
    End Sub

#End Region

    ''' <summary>
    ''' Reflects the nodes in the plane square to the axis through origin. Elements made only of
    ''' those nodes are inverted so that they keep their outward orientation. With copy, the
    ''' nodes and their elements are first copied and the copy is reflected; with merge, the
    ''' reflected nodes are then merged with coincident nodes.
    ''' </summary>
    Sub MirrorAboutPlane(model As ModelData, axis As AxisType, nodeIds As IEnumerable(Of Integer), origin As VectorDouble, copy As Boolean, merge As Boolean)
        Dim mirrored As New List(Of Integer)
        If copy Then
            Dim nodeMap As New Dictionary(Of Integer, Integer)
            MeshTools.CopyMesh(model, nodeIds, nodeMap)
            mirrored.AddRange(nodeMap.Values)
        Else
            mirrored.AddRange(nodeIds.Distinct)
        End If

        For Each nodeId In mirrored
            Dim p As VectorDouble = model.Mesh.Coordinates(nodeId)
            p(axis) = 2 * origin(axis) - p(axis)
            model.Mesh.Coordinates(nodeId) = p
        Next

        Dim mirroredSet As New HashSet(Of Integer)(mirrored)
        Dim elements As New SortedSet(Of Integer)
        For Each nodeId In mirrored
            elements.UnionWith(model.Mesh.ElementsConnectedToNode(nodeId))
        Next
        For Each elemId In elements
            Dim whole = True
            For localNode = 1 To model.Element(elemId).EType
                If Not mirroredSet.Contains(model.Element(elemId).Node(localNode)) Then whole = False
            Next
            If whole Then MeshTools.Invert(model, elemId)
        Next

        If merge Then
            MeshTools.MergeNearbyNodes(model, model.AutoMergeTolerance, mirrored, False, True, New SlowThreadBgw)
        End If
    End Sub

    ''' <summary>
    ''' Replaces every element with three-node triangles of its surface: flat elements by their
    ''' own face, solids by their faces that no other element shares, with the outward winding.
    ''' Quadratic faces use their corners. Line elements are dropped.
    ''' </summary>
    Sub ConvertAllToTri3(model As ModelData)
        Dim oldElements As List(Of Integer) = model.AllRealElementIds()
        Dim triangles As New List(Of Integer())
        Dim components As New List(Of Integer)
        For Each elemId In oldElements
            Dim elem As ElementWrapper = model.Element(elemId)
            Dim faces As New List(Of Integer)
            If elem.IsFlat Then
                faces.Add(5)
            ElseIf elem.IsVolume Then
                For Each faceId In elem.FaceIDs
                    If model.Mesh.AdjacentFaces(New AFace(elemId, faceId)).Count = 0 Then faces.Add(faceId)
                Next
            End If
            For Each faceId In faces
                Dim corners As Integer = elem.NumFaceCornerNodes(faceId)
                ' A fan from the first corner: a triangle gives one, a quad two.
                For k = 2 To corners - 1
                    triangles.Add({elem.Node(elem.FaceCornerNode(1, faceId)), elem.Node(elem.FaceCornerNode(k, faceId)), elem.Node(elem.FaceCornerNode(k + 1, faceId))})
                    components.Add(elem.ComponentId)
                Next
            Next
        Next

        For i = 0 To triangles.Count - 1
            Dim newElem = model.AddElement(ShapeType.TRI3, triangles(i))
            model.Element(newElem).ComponentId = components(i)
        Next
        model.DeleteElements(oldElements, False)
    End Sub

End Module
