''' <summary>
''' Selects connected outside faces by walking a mesh whose elements are those faces, so neighbors
''' are found through shared face-element edges and nodes.
''' </summary>
Friend Class SelectFacesByAngle
   Private FaceMesh As New MeshClass(New NullDisplayDataInvalidator)
   Private NewElemIdsToOriginalFaces As New Dictionary(Of Integer, AFace)
   Public Sub New(ByVal model As ModelData)
      ' Find all external faces.
      Dim outsideFaceIds As New List(Of AFace)
      For Each face In model.OutsideFacesConsideringHidden
         ' Faces flagged by InternalEdgeFace are left out and can never be selected.
         If Not model.InternalEdgeFace(face) Then outsideFaceIds.Add(face)
      Next
      Initialize(model, outsideFaceIds)
   End Sub
   Public Sub New(ByVal model As ModelData, ByVal outsideFaceIds As IList(Of AFace))
      Initialize(model, outsideFaceIds)
   End Sub

   Private Sub Initialize(ByVal model As ModelData, ByVal outsideFaceIds As IList(Of AFace))
      'Create a 2D mesh whose elements are the outside face of the Model.
      For nodeId As Integer = 1 To model.NumNodes
         FaceMesh.AddNode(model.Mesh.Coordinates(nodeId))
      Next
      For Each face In outsideFaceIds
         Dim fw As New FaceWrapper(model.Element(face.ElemID), face.FaceID)
         ' Only 1D and 2D faces become elements; any other start face is returned alone by
         ' SelectFaces.
         If fw.Is1D OrElse fw.Is2D Then
            Dim nodeIds(fw.NumFaceNodes - 1) As Integer
            For n As Integer = 1 To fw.NumFaceNodes
               nodeIds(n - 1) = fw.NodeId(n)
            Next
            FaceMesh.AddElement(fw.FaceShapeAsElementShape, nodeIds)
            ' The key is the element count read right after AddElement, taken as the new element's
            ' id.
            NewElemIdsToOriginalFaces(FaceMesh.NumberOfElements) = face
         End If
      Next
   End Sub

   ''' <summary>
   ''' maxAngle is in degrees. A maxRadius of zero or less means no radius limit.
   ''' </summary>
   Public Function SelectFaces(ByVal startFace As AFace, ByVal maxAngle As Double, Optional ByVal maxRadius As Double = 0) As List(Of AFace)
      'We create a new mesh with just the outside faces as elements.  We need to convert the start face
      'to an element, which is a bit hacky, but we only need the starting element id.
      Dim startElementId As Integer
      For Each elemId In NewElemIdsToOriginalFaces.Keys
         ' AFace compares by element and face id, so any face equal to startFace is found.
         If NewElemIdsToOriginalFaces(elemId) = startFace Then
            startElementId = elemId
         End If
      Next
      ' Zero is never a key here, so this means the start face has no element.
      If startElementId = 0 Then
         Return New List(Of AFace)({startFace})
      End If

      Dim foundElementIds As Dictionary(Of Integer, Integer)
      ' Clamped to 1e-6 radians so that a zero or negative input still admits neighbors at angle
      ' 0. For example, 30 degrees becomes 0.5236.
      maxAngle = Math.Max(maxAngle * Math.PI / 180, 0.000001)   'in radians
      ' Used as a set; the values are never read.
      foundElementIds = New Dictionary(Of Integer, Integer)()
      If ElementWrapper.IsFlat(FaceMesh.ElementShape(startElementId)) Then      'is a 2D face
         PropagateToNeighbors2D(startElementId, maxAngle, maxRadius, foundElementIds)
      ElseIf ElementWrapper.IsLine(FaceMesh.ElementShape(startElementId)) Then      'is a 1D face
         PropagateToNeighbors1D(startElementId, maxAngle, maxRadius, foundElementIds)
      End If

      ' Convert element IDs back to AFaces.
      Dim result As New List(Of AFace)
      For Each elemId In foundElementIds.Keys
         result.Add(NewElemIdsToOriginalFaces(elemId))
      Next
      Return result
   End Function

   ''' <summary>
   ''' Breadth-first walk over line elements. Each angle is checked only against the element it came
   ''' from, so gentle curvature can add up to more than maxAngle over several steps.
   ''' </summary>
   Private Sub PropagateToNeighbors1D(ByVal startElemId As Integer,
                                       ByVal maxAngle As Double, ByVal maxRadius As Double, ByVal foundElementIds As Dictionary(Of Integer, Integer))

      Dim components As New ComponentCollection(True)
      ' The radius is measured from the start element's node midpoint, not from the current
      ' element.
      Dim center As VectorDouble = (New ElementWrapper(FaceMesh, startElemId, components)).MidpointOfNodesNonDeformed()
      Dim queue As Queue(Of Integer) = New Queue(Of Integer)()
      ' Elements are marked found before they are queued, so each one is queued at most once.
      foundElementIds(startElemId) = 0
      queue.Enqueue(startElemId)
      While (queue.Count > 0)
         Dim currentElem As ElementWrapper = New ElementWrapper(FaceMesh, queue.Dequeue(), components)
         For Each currentFaceId As Integer In currentElem.FaceIDs()
            ' Faces with id below 2 are not followed.
            If currentFaceId >= 2 Then
               Dim currentFace As FaceWrapper = New FaceWrapper(currentElem, currentFaceId)
               If Me.InSphere(currentFace, center, maxRadius) Then
                  Dim neighborElementIds As IList(Of Integer) = Me.FindAdjacentElements1D(currentFace)
                  For Each neighborElementId As Integer In neighborElementIds
                     If (neighborElementId > 0) AndAlso Not foundElementIds.ContainsKey(neighborElementId) Then
                        Dim neighborElement As ElementWrapper = New ElementWrapper(FaceMesh, neighborElementId, components)
                        Dim angle As Double = Me.AngleBetween1D(currentElem, currentFace, neighborElement)
                        If (Math.Abs(angle) <= maxAngle) Then
                           foundElementIds(neighborElementId) = 0
                           queue.Enqueue(neighborElementId)
                        End If
                     End If
                  Next
               End If
            End If
         Next
      End While
   End Sub

   ''' <summary>
   ''' Returns the line elements that share the given end face.
   ''' </summary>
   Private Function FindAdjacentElements1D(ByVal currentFace As FaceWrapper) As IList(Of Integer)
      Dim adjacentElementIds As New List(Of Integer)
      For Each adjacentFace In FaceMesh.AdjacentFaces(New AFace(currentFace.Element.ElemId, currentFace.FaceId), False)
         If adjacentFace.FaceID >= 2 AndAlso ElementWrapper.IsLine(FaceMesh.ElementShape(adjacentFace.ElemID)) Then
            adjacentElementIds.Add(adjacentFace.ElemID)
         End If
      Next
      Return adjacentElementIds
   End Function

   Private Function AngleBetween1D(ByVal startElement As ElementWrapper, ByVal startFace As FaceWrapper, ByVal nextElement As ElementWrapper) As Double
      Dim startNormal = startFace.NormalAtPoint(0, 0)
      Dim nodeId1 As Integer = startFace.NodeId(1)    'this is the "head" of the startFace
      Dim examFace As FaceWrapper
      ' Uses the end of the neighbor whose first node is the shared node. If neither end matches,
      ' examFace is left at face 3.
      For Each faceId As Integer In {2, 3}
         examFace = nextElement.Face(faceId)
         If examFace.NodeId(1) = nodeId1 Then Exit For
      Next
      ' Negated because the touching ends of two collinear lines point opposite ways. A straight
      ' continuation then gives a dot of 1 and an angle of 0.
      Dim examNormal As VectorDouble = examFace.NormalAtPoint(0, 0).Times(-1)
      Dim angle As Double = Math.Acos(startNormal.Dot(examNormal))
      ' Rounding can push the dot product just past 1, which makes Acos NaN. That case is treated
      ' as no bend.
      If CommonUtilities.IsNaNOrInfinity(angle) Then angle = 0.0
      Return angle
   End Function

   ''' <summary>
   ''' Faces 1 to 4 are the element edges that are followed. Face 5 is the surface whose normal
   ''' AngleBetween2D compares.
   ''' </summary>
   Private Sub PropagateToNeighbors2D(ByVal startElemId As Integer,
                                       ByVal maxAngle As Double, ByVal maxRadius As Double, ByVal foundElementIds As Dictionary(Of Integer, Integer))
      'Add all elements that have a face on the "outside".
      'return faces on the other side of each of it's faces that are 
      Dim components As New ComponentCollection(True)
      Dim center As VectorDouble = (New ElementWrapper(FaceMesh, startElemId, components)).MidpointOfNodesNonDeformed()
      Dim queue As Queue(Of Integer) = New Queue(Of Integer)()
      foundElementIds(startElemId) = 0
      queue.Enqueue(startElemId)

      Dim neighborElementId As Integer
      While (queue.Count > 0)
         'Step 1 - follow the the current element
         Dim currentElem As ElementWrapper = New ElementWrapper(FaceMesh, queue.Dequeue, components)
         For Each currentFaceId As Integer In currentElem.FaceIDs
            If currentFaceId <= 4 Then
               'Step 2 - check if the current Family is within the cone
               Dim currentFace As FaceWrapper = New FaceWrapper(currentElem, currentFaceId)
               If Me.InSphere(currentFace, center, maxRadius) Then
                  'Step 3 - go to the other side of the face 
                  Dim neighborElementIds As IList(Of Integer) = Me.FindAdjacentElements2D(currentFace)
                  ' With several candidates across one edge, only the one with the smallest signed
                  ' angle is taken. Acos gives at most pi, so the first candidate always beats the
                  ' pi + 1 start value.
                  If neighborElementIds.Count > 1 Then
                     Dim minAngle = Math.PI + 1 ' > pi 
                     For Each semiNeighborElementId As Integer In neighborElementIds
                        Dim newAngle As Double = Me.AngleBetween2D(currentElem, currentFace, New ElementWrapper(FaceMesh, semiNeighborElementId, components))
                        If (newAngle < minAngle) Then
                           minAngle = newAngle
                           neighborElementId = semiNeighborElementId
                        End If
                     Next
                  ElseIf neighborElementIds.Count = 1 Then
                     neighborElementId = neighborElementIds.Item(0)
                  Else
                     neighborElementId = 0
                  End If

                  'check if the next element is close enough
                  If (neighborElementId > 0) AndAlso (Not foundElementIds.ContainsKey(neighborElementId)) Then
                     Dim neighborElement As ElementWrapper = New ElementWrapper(FaceMesh, neighborElementId, components)
                     Dim angle As Double = Me.AngleBetween2D(currentElem, currentFace, neighborElement)
                     ' The absolute value admits bends in either direction.
                     If (Math.Abs(angle) <= maxAngle) Then
                        foundElementIds(neighborElementId) = 0
                        queue.Enqueue(neighborElementId)
                     End If
                  End If
               End If
            End If
         Next
      End While
   End Sub

   ''' <summary>
   ''' Returns flat elements across this edge whose node order runs opposite to currentFace, and
   ''' that share no other node checked below.
   ''' </summary>
   Private Function FindAdjacentElements2D(ByVal currentFace As FaceWrapper) As IList(Of Integer)
      Dim adjacentElementIds As New List(Of Integer)
      For Each adjacentFace In FaceMesh.AdjacentFaces(New AFace(currentFace.Element.ElemId, currentFace.FaceId), False)
         If adjacentFace.FaceID <= 4 AndAlso ElementWrapper.IsFlat(FaceMesh.ElementShape(adjacentFace.ElemID)) Then
            Dim coveredElementBack As ElementImplementation = FaceMesh.Element(adjacentFace.ElemID)
            'ID of the first node of the face
            Dim indexNode1 As Integer, indexNode2 As Integer
            For n As Integer = 1 To coveredElementBack.EType
               If coveredElementBack(n) = currentFace.NodeId(1) Then indexNode1 = n
               If coveredElementBack(n) = currentFace.NodeId(2) Then indexNode2 = n
            Next
            ' True when node 1 directly follows node 2 in the neighbor, including the wrap-around
            ' from the last node (a midside node on six- and eight-node faces) to the first.
            If indexNode1 = indexNode2 + 1 Or (indexNode1 = 1 And indexNode2 = Math.Min(coveredElementBack.EType, 8)) Then
               Dim newFace As Integer
               Select Case (adjacentFace.FaceID)
                  Case 1
                     newFace = 2
                  Case 2
                     newFace = 3
                  Case 3
                     newFace = 1
                  Case 4
                     newFace = 1
               End Select
               'find node that coincides with node 2 of the middle face
               Dim coincide As Integer = coveredElementBack(coveredElementBack.FaceAnyNode(2, newFace))
               'if the two elements do not have another face
               If Not FaceMesh.ElementsConnectedToNode(coincide).Contains(currentFace.Element.ElemId) Then
                  adjacentElementIds.Add(adjacentFace.ElemID)
               End If
            End If
         End If
      Next
      Return adjacentElementIds
   End Function

   ''' <summary>
   ''' Signed angle in radians between the two surface normals. The sign comes from the shared edge
   ''' direction.
   ''' </summary>
   Private Function AngleBetween2D(ByVal startElement As ElementWrapper, ByVal startFace As FaceWrapper, ByVal nextElement As ElementWrapper) As Double
      'these vectors point away from the elemenet
      Dim startNormal As VectorDouble, nextNormal As VectorDouble

      Select Case startElement.Shape
         Case ShapeType.TRI3, ShapeType.QUAD4
            startNormal = startElement.Face(5).NormalAtMiddle()
         Case ShapeType.TRI6, ShapeType.QUAD8
            'find corners of the next element that coincide with cornerNodes of the current element(startElement)
            'coincide indicates if its the node 2 of the face of the same element
            Dim startR As Double = startElement.Node_R(startFace.LocalNode(2))
            Dim startS As Double = startElement.Node_S(startFace.LocalNode(2))
            startNormal = startElement.Face(5).NormalAtPoint(startR, startS)
      End Select

      Select Case nextElement.Shape
         Case ShapeType.TRI3, ShapeType.QUAD4
            nextNormal = nextElement.Face(5).NormalAtMiddle()
         Case ShapeType.TRI6, ShapeType.QUAD8
            Dim startNodeId As Integer = startFace.NodeId(2)
            Dim corner As Double
            Dim cornerFace As FaceWrapper
            For i As Integer = 1 To nextElement.NumFaceCornerNodes(5)
               'find corners of the next element that coincide with cornerNodes of the current element(startElement)
               'coincide indicates if its the node 2 of the face of the same element
               cornerFace = nextElement.Face(i)
               If cornerFace.NodeId(2) = startNodeId Then
                  Exit For
               End If
            Next
            corner = nextElement.Node_R(cornerFace.LocalNode(2))
            Dim theta As Double = nextElement.Node_S(cornerFace.LocalNode(2))
            nextNormal = nextElement.Face(5).NormalAtPoint(corner, theta)
      End Select

      Dim angle As Double = Math.Acos(startNormal.Dot(nextNormal))
      If CommonUtilities.IsNaNOrInfinity(angle) Then angle = 0.0
      'Compute sign of angle
      Dim w As VectorDouble = startNormal.Cross(nextNormal)
      w.Normalize()
      If CommonUtilities.IsNaNOrInfinity(w.X) Or CommonUtilities.IsNaNOrInfinity(w.Y) _
            Or CommonUtilities.IsNaNOrInfinity(w.Z) Or w.Magnitude = 0 Then
         w = VectorDouble.UnitAxis(AxisType.X)
      End If
      Dim relVector As VectorDouble = startFace.Coordinates(2).Minus(startFace.Coordinates(1))
      ' Math.Sign returns 0 when w is perpendicular to the edge, which makes the angle 0.
      angle *= Math.Sign(w.Dot(relVector))
      Return angle
   End Function

   ''' <summary>
   ''' True if any face node is strictly closer than maxRadius. Always true when maxRadius is zero
   ''' or less.
   ''' </summary>
   Private Function InSphere(ByVal currentFace As FaceWrapper, ByVal sphereCenter As VectorDouble, ByVal maxRadius As Double) As Boolean
      If maxRadius > 0 Then
         For i = 1 To currentFace.NumFaceNodes
            If currentFace.Coordinates(i).DistanceFrom(sphereCenter) < maxRadius Then
               Return True
            End If
         Next
         Return False
      End If
      Return True
   End Function
End Class
