''' <summary>
''' Smooths a set of mesh elements by repeatedly moving nodes halfway toward the average of their
''' neighbours. SmoothElements drops line elements and lets FindSurfaces group the remaining faces
''' into surfaces. Surface nodes are smoothed first, and each moved point is projected back onto its
''' own surface. Nodes on no surface face are then smoothed without constraint. Nodes shared by two
''' surfaces are taken out of both passes, so they stay fixed. Every pass computes all new positions
''' before writing any, so moves within a pass are based on the previous coordinates.
''' </summary>
Friend Class MeshSmooth

  Public Shared Sub SmoothElements(ByVal model As ModelData, ByVal elemIds As IEnumerable(Of Integer), ByVal bgw As SlowThreadBgw)

    'find the volume elements only
    Dim volumeElemIds As New List(Of Integer)
    For Each elemId In elemIds
      ' Line elements have no faces to form surfaces, so only the other elements take part.
      If ElementWrapper.IsLine(model.Mesh.Element(elemId).Shape) Then
        Continue For
      End If
      volumeElemIds.Add(elemId)
    Next

    ' Both the surface pass and the interior pass use this count, and each pass moves a node
    ' halfway toward its neighbours' midpoint.
    Dim numIterations As Integer = 20

    'find the surfaces
    Dim surfaces As List(Of List(Of AFace)) = FindSurfaces(model, volumeElemIds)

    'smooth the surface faces
    SmoothSurfaceFaces(model, surfaces, numIterations, bgw)

    'smooth the interior nodes
    Dim interiorNodes As New Dictionary(Of Integer, Integer)
    For Each id In volumeElemIds
      Dim elem As ElementWrapper = model.Element(id)
      ' The element's Etype value is used as the number of nodes to visit, and every such node
      ' starts as an interior candidate.
      Dim numNodes As Integer = elem.Etype
      For i As Integer = 1 To numNodes
        interiorNodes(elem(i)) = 0
      Next
    Next
    ' Any node on a face of a found surface is removed here, including the fixed corner nodes, so
    ' the unconstrained interior pass never moves it.
    For Each surface As List(Of AFace) In surfaces
      For Each face As AFace In surface
        Dim faceW As FaceWrapper = model.Element(face.ElemID).Face(face.FaceID)
        For j As Integer = 1 To faceW.NumFaceNodes
          interiorNodes.Remove(faceW.NodeId(j))
        Next
      Next
    Next
    SmoothInteriorNodes(model, interiorNodes.Keys, numIterations)
  End Sub

  ''' <summary>
  ''' Each 2D face that touches no other selected volume element seeds a surface grown by
  ''' SelectFacesByAngle with an angle of 20. Faces of non-volume elements that are not 2D and touch
  ''' no other selected element are added as one extra surface at the end.
  ''' </summary>
  Private Shared Function FindSurfaces(model As ModelData, elemIds As IEnumerable(Of Integer)) As List(Of List(Of AFace))

    'make dictionary to see if face has already been added
    Dim surfaceMembers As New Dictionary(Of AFace, Integer)

    Dim surfaces As New List(Of List(Of AFace))

    'find the volume elements connected to the surface
    Dim connectedVolElemIds As New Dictionary(Of Integer, Integer)
    For Each elemId In elemIds
      connectedVolElemIds(elemId) = 0
    Next

    ''Find the unconnected faces in elemIds
    Dim facesOnBoundary As New List(Of AFace)
    'Find the 2D faces that are connected to another element in elemIds, e.g. the ends of a tube or cylinder
    Dim faces2D As New List(Of AFace)
    For Each elemId In elemIds
      Dim elem As ElementWrapper = model.Element(elemId)
      For Each faceId In elem.FaceIDs()
        Dim face As New AFace(elemId, faceId)

        Dim isFound As Boolean = True

        Dim isVolume As Boolean = elem.IsVolume
        ' On a volume element, a face with an adjacent face in a selected element lies inside the
        ' selection, so it cannot seed a surface.
        If isVolume Then
          For Each adjacentFace In model.Mesh.AdjacentFaces(face, False)
            If connectedVolElemIds.ContainsKey(adjacentFace.ElemID) Then
              isFound = False
            End If
          Next
        ElseIf Not elem.Face(faceId).Is2D Then
          Dim unconnected As Boolean = True
          For Each adjacent In model.Mesh.AdjacentFaces(face, False)
            If adjacent.ElemID <> elemId AndAlso connectedVolElemIds.ContainsKey(adjacent.ElemID) Then
              unconnected = False
            End If
          Next
          If unconnected Then
            facesOnBoundary.Add(face)
          End If
        End If
        ' isFound stays True for non-volume elements, so their 2D faces are always candidates.
        If isFound AndAlso elem.Face(faceId).Is2D Then
          faces2D.Add(face)
        End If
      Next
    Next

    Dim selectFacesByAngle As New SelectFacesByAngle(model, faces2D)

    For Each face In faces2D
      Dim alreadyFound As Boolean = False

      ' For flat elements, faces 5 and 6 are treated as opposite sides. If one side already
      ' belongs to a surface, the other is skipped instead of starting a second surface for the
      ' same sheet.
      If model.Element(face.ElemID).IsFlat Then
        If face.FaceID = 5 Then
          Dim oppFace As New AFace(face.ElemID, 6)
          If surfaceMembers.ContainsKey(oppFace) Then
            alreadyFound = True
          End If
        ElseIf face.FaceID = 6 Then
          Dim oppFace As New AFace(face.ElemID, 5)
          If surfaceMembers.ContainsKey(oppFace) Then
            alreadyFound = True
          End If
        End If
      End If

      If surfaceMembers.ContainsKey(face) Then
        alreadyFound = True
      End If

      If alreadyFound Then
        Continue For
      End If

      ' Faces already placed in a surface are never used as seeds, so each group connected within
      ' the angle yields one surface.
      Dim surface As List(Of AFace) = selectFacesByAngle.SelectFaces(face, 20, 0)
      surfaces.Add(surface)
      For Each member In selectFacesByAngle.SelectFaces(face, 20, 0)
        surfaceMembers(member) = 0
      Next

    Next

    'if we found additional faces in the preliminary selection that only borders one volume element, then make these selected.  
    'Also, the boundary surface along elemIds is found
    If facesOnBoundary.Count > 0 Then
      surfaces.Add(facesOnBoundary)
    End If


    Return surfaces

  End Function


  Public Shared Sub SmoothSurfaceFaces(model As ModelData, surfaces As IList(Of List(Of AFace)), numIterations As Integer, bgw As SlowThreadBgw)
    'find the corner points (these are nodes that are in 2 separate surfaces).
    Dim nodes(surfaces.Count) As Dictionary(Of Integer, Integer)

    Dim i As Integer
    For i = 0 To surfaces.Count - 1
      nodes(i) = New Dictionary(Of Integer, Integer)
      For Each nid As Integer In model.Mesh.NodesOfFaces(surfaces(i))
        nodes(i)(nid) = 0
      Next
    Next

    ' A node found in two or more surfaces' node sets lies where those surfaces meet. For example,
    ' a node in surfaces 0 and 2 is recorded here and later removed from both sets, so it never
    ' moves.
    Dim surfaceBoundaries As New Dictionary(Of Integer, Integer)
    For i = 0 To surfaces.Count - 1
      For Each nid As Integer In nodes(i).Keys
        For j As Integer = 0 To surfaces.Count - 1
          If j <> i AndAlso nodes(j).ContainsKey(nid) Then
            surfaceBoundaries(nid) = 0
          End If
        Next
      Next
    Next

    For i = 0 To surfaces.Count - 1
      For Each nid As Integer In surfaceBoundaries.Keys
        nodes(i).Remove(nid)
      Next
    Next

    'dictionary of nodes to smooth and which surface they occur in
    Dim allSurfaceNodes As New Dictionary(Of Integer, Integer)
    ' Since shared nodes were removed, each remaining node maps to the single surface it is
    ' constrained to.
    For i = 0 To surfaces.Count - 1
      For Each nid As Integer In nodes(i).Keys
        allSurfaceNodes(nid) = i
      Next
    Next

    SmoothSurfaceNodes(model, allSurfaceNodes, surfaces, numIterations, bgw)
  End Sub

  Private Shared Sub SmoothSurfaceNodes(model As ModelData, surfaceNodes As Dictionary(Of Integer, Integer), surfaces As IList(Of List(Of AFace)),
                                        numIterations As Integer, bgw As SlowThreadBgw)
    ' The face wrappers and KD trees for each surface are built once, from the coordinates before
    ' smoothing, and reused in every pass.
    Dim masterFaces(surfaces.Count - 1) As IDictionary(Of AFace, FaceWrapper)

    'KD trees for each surface
    Dim surfaceKDTree(surfaces.Count - 1) As KDTree
    For surfaceNumber As Integer = 0 To surfaces.Count - 1
      masterFaces(surfaceNumber) = New Dictionary(Of AFace, FaceWrapper)
      For Each face As AFace In surfaces(surfaceNumber)
        masterFaces(surfaceNumber)(face) = New FaceWrapper(model, face)
      Next

      surfaceKDTree(surfaceNumber) = ProjectNodesOntoSurface.KDTreeOfNodes(model.Mesh, model.Mesh.NodesOfFaces(surfaces(surfaceNumber)))

    Next

    ' This dictionary is passed to every projection call across all nodes and passes, so whatever
    ' ProjectOntoFace stores in it persists between calls.
    Dim surfaceTriangulations As New Dictionary(Of AFace, IList(Of FaceTriangle))

    'nodes in all the surfaces
    Dim allNodesInSurfaces As New Dictionary(Of Integer, Integer)
    For Each surface In surfaces
      For Each face In surface
        Dim nodes As FaceWrapper = model.Element(face.ElemID).Face(face.FaceID)
        For j As Integer = 1 To nodes.NumFaceNodes
          allNodesInSurfaces(nodes.NodeId(j)) = 0
        Next
      Next
    Next

    ' Projection is done against meshCopy, made once before the passes, while the moves are
    ' written to model.Mesh.
    Dim meshCopy As MeshClass = model.Mesh.DeepCopy(New NullDisplayDataInvalidator())
    For iteration As Integer = 1 To numIterations
      ' Passes iteration / numIterations; for example, pass 5 of 20 gives 0.25.
      bgw.ReportProgress(iteration / numIterations)
      Dim newCoordinates As New Dictionary(Of Integer, VectorDouble)
      For Each masterNode In surfaceNodes.Keys
        Dim midPoint As VectorDouble = ToMidPointOfNeighbors(model, masterNode, allNodesInSurfaces)

        Dim surfaceNumber As Integer = surfaceNodes(masterNode) 'this is the surface this node is constrained to.

        ' If a surface has no KD tree or the projection finds nothing, the node keeps its current
        ' position for this pass.
        Dim newCoordinate As VectorDouble? = Nothing
        If surfaceKDTree(surfaceNumber) IsNot Nothing Then
          newCoordinate = FindPointOnSurface(meshCopy, midPoint, masterFaces(surfaceNumber), surfaceKDTree(surfaceNumber), surfaceTriangulations)
        End If
        If newCoordinate.HasValue Then
          newCoordinates(masterNode) = newCoordinate.Value
        Else
          newCoordinates(masterNode) = model.Mesh.Coordinates(masterNode)
        End If

      Next
      ' Writing only after every node is computed keeps one node's move in this pass from
      ' affecting another node's midpoint.
      For Each nodeId In newCoordinates.Keys
        model.Mesh.Coordinates(nodeId) = newCoordinates(nodeId)
      Next
    Next
  End Sub

  ''' <summary>
  ''' Unconstrained: neighbours come from all connected elements, with no projection, and positions
  ''' are written once per pass.
  ''' </summary>
  Public Shared Sub SmoothInteriorNodes(model As ModelData, interiorNodes As IEnumerable(Of Integer), numIterations As Integer)
    For iteration As Integer = 1 To numIterations
      Dim newCoordinates As New Dictionary(Of Integer, VectorDouble)
      For Each nodeId In interiorNodes
        newCoordinates(nodeId) = ToMidPointOfNeighbors(model, nodeId)
      Next
      For Each nodeId In newCoordinates.Keys
        model.Mesh.Coordinates(nodeId) = newCoordinates(nodeId)
      Next
    Next
  End Sub

  ''' <summary>
  ''' triangle and localCoordinates start as Nothing and are read only when ProjectOntoFace returns
  ''' a non-Nothing result. The returned point is the triangle's global position at those local
  ''' coordinates.
  ''' </summary>
  Private Shared Function FindPointOnSurface(mesh As MeshClass, coordinates As VectorDouble, masterFaces As IDictionary(Of AFace, FaceWrapper),
                                             closestMasterNodes As KDTree, triangulations As Dictionary(Of AFace, IList(Of FaceTriangle))) As VectorDouble?
    Dim triangle As FaceTriangle = Nothing
    Dim localCoordinates() As Double = Nothing
    'project onto existing FaceTriangle
    Dim newCoordinatesBasedOnExistingTriangulation =
      ProjectNodesOntoSurface.ProjectOntoFace(mesh, coordinates, masterFaces, triangle, localCoordinates, closestMasterNodes, triangulations, Nothing, Nothing)

    If newCoordinatesBasedOnExistingTriangulation IsNot Nothing Then
      Return triangle.LocalToGlobalCoordinates(localCoordinates)
    Else
      Return Nothing
    End If

  End Function

  ''' <summary>
  ''' Gathers neighbour nodes through each connected element's shape-specific neighbour table. The
  ''' dictionary collapses neighbours shared by several elements. When nodesToLookAt is given, only
  ''' the neighbours it contains count.
  ''' </summary>
  Private Shared Function ToMidPointOfNeighbors(model As ModelData, nodeId As Integer, Optional nodesToLookAt As Dictionary(Of Integer, Integer) = Nothing) As VectorDouble
    Dim neighborIds As New Dictionary(Of Integer, Integer)
    For Each elemId In model.Mesh.ElementsConnectedToNode(nodeId)
      Dim elem As ElementWrapper = model.Element(elemId)
      Dim localId As Integer = elem.LocalNodeFromGlobal(nodeId)
      Dim neighborNodeIdxs As Integer() = ElementWrapper.NeighborNodes(elem.Shape, localId)
      For Each localNeighborId In neighborNodeIdxs
        Dim globalNeighborId As Integer = elem(localNeighborId)
        If nodesToLookAt Is Nothing OrElse nodesToLookAt.ContainsKey(globalNeighborId) Then
          neighborIds(globalNeighborId) = 0
        End If
      Next
    Next

    'Midpoint of neighbors
    Dim midPoint As VectorDouble = Nothing
    For Each id In neighborIds.Keys
      midPoint = midPoint.Plus(model.Mesh.Coordinates(id))
    Next
    If neighborIds.Count > 0 Then
      midPoint = midPoint.Times(1 / neighborIds.Count)
    Else
      ' A node whose neighbours were all filtered out, or that has none, cannot be averaged, so it
      ' raises an error instead of dividing by zero.
      Throw New Exception("E182323")
    End If

    ' For example, a node at x=0 with a midpoint at x=2 moves to 0 + (2 - 0) * 0.5 = 1.
    Dim percentToMove As Double = 0.5
    Dim coordinates As VectorDouble = model.Mesh.Coordinates(nodeId)
    'The new coordinates are a percentage of the way towards the mid point.  e.g. 0.1 implies 10% of the way towards the mid point.
    Return coordinates.Plus((midPoint.Minus(coordinates)).Times(percentToMove))
  End Function

End Class
