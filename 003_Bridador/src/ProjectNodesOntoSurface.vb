''' <summary>
''' Finds where points land on a surface made of element faces: contact and bonded contact tie
''' slave nodes to the master face below them, mesh smoothing keeps surface nodes on their
''' surface, and Project nodes onto surface moves nodes there. Each face is split into small
''' triangles in its (R, S) parameters (FaceTriangle), so curved faces are followed closely.
''' </summary>
Friend NotInheritable Class ProjectNodesOntoSurface

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Points further outside a triangle than this fraction of its size still count as on it, so
    ''' a point on an edge between two faces is not missed by rounding.
    ''' </summary>
    Private Const EdgeMargin As Double = 0.000001

    ''' <summary>
    ''' A tree of the nodes for nearest-node searches; Nothing when there are none.
    ''' </summary>
    Public Shared Function KDTreeOfNodes(mesh As MeshClass, nodeIds As IEnumerable(Of Integer)) As KDTree
        Dim points As New List(Of IKDTreePoint)
        For Each nodeId In New HashSet(Of Integer)(nodeIds)
            points.Add(New KDTreePointNode(nodeId, mesh.Coordinates(nodeId)))
        Next
        If points.Count = 0 Then Return Nothing
        Return New KDTree(points, 0)
    End Function

    ''' <summary>
    ''' The faces of the named selection, and a tree of their nodes.
    ''' </summary>
    Public Shared Sub PrepareForFindMasterFace(model As ModelData, namedSelection As INamedSelection, ByRef faces As IDictionary(Of AFace, FaceWrapper), ByRef tree As KDTree)
        faces = New Dictionary(Of AFace, FaceWrapper)
        For Each face In namedSelection.FacesOrdered()
            faces(face) = New FaceWrapper(model, face)
        Next
        tree = KDTreeOfNodes(model.Mesh, model.Mesh.NodesOfFaces(faces.Keys))
    End Sub

    ''' <summary>
    ''' Triangles covering a 2D face: one for a linear triangle, two for a linear quad, and four
    ''' or eight for quadratic faces, whose edges bend. Line and point faces have none.
    ''' </summary>
    Public Shared Function Triangulate(face As FaceWrapper) As IList(Of FaceTriangle)
        Dim result As New List(Of FaceTriangle)
        Dim shape = face.Shape()
        Dim divisions As Integer
        Select Case shape
            Case FaceShapeType.Tri3, FaceShapeType.Quad4 : divisions = 1
            Case FaceShapeType.Tri6, FaceShapeType.Quad8 : divisions = 2
            Case Else : Return result
        End Select
        Dim isTri = shape = FaceShapeType.Tri3 Or shape = FaceShapeType.Tri6
        Dim corners = If(isTri, 3, 4)
        Dim r(corners - 1), s(corners - 1) As Double
        For i = 0 To corners - 1
            r(i) = face.Node_R(i + 1)
            s(i) = face.Node_S(i + 1)
        Next
        ' (u, v) in [0, 1] across the face's corners, mapped linearly (triangle) or bilinearly
        ' (quad) into its parameters.
        Dim vertex = Function(u As Double, v As Double) As FaceTriangleVertex
                         Dim p As New FaceTriangleVertex
                         If isTri Then
                             p.R = r(0) + (r(1) - r(0)) * u + (r(2) - r(0)) * v
                             p.S = s(0) + (s(1) - s(0)) * u + (s(2) - s(0)) * v
                         Else
                             p.R = r(0) * (1 - u) * (1 - v) + r(1) * u * (1 - v) + r(2) * u * v + r(3) * (1 - u) * v
                             p.S = s(0) * (1 - u) * (1 - v) + s(1) * u * (1 - v) + s(2) * u * v + s(3) * (1 - u) * v
                         End If
                         Return p
                     End Function
        Dim h = 1.0 / divisions
        For i = 0 To divisions - 1
            For j = 0 To divisions - 1
                If isTri Then
                    If i + j > divisions - 1 Then Continue For
                    result.Add(New FaceTriangle(face, vertex(i * h, j * h), vertex((i + 1) * h, j * h), vertex(i * h, (j + 1) * h)))
                    If i + j < divisions - 1 Then
                        result.Add(New FaceTriangle(face, vertex((i + 1) * h, j * h), vertex((i + 1) * h, (j + 1) * h), vertex(i * h, (j + 1) * h)))
                    End If
                Else
                    result.Add(New FaceTriangle(face, vertex(i * h, j * h), vertex((i + 1) * h, j * h), vertex((i + 1) * h, (j + 1) * h)))
                    result.Add(New FaceTriangle(face, vertex(i * h, j * h), vertex((i + 1) * h, (j + 1) * h), vertex(i * h, (j + 1) * h)))
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' The face a point projects onto, along the triangles' normals or along direction: first
    ''' among the faces around the nearest surface node (from tree), then among all faces. Of
    ''' several, the one whose projected point is closest wins, and none further than maxDistance
    ''' when given. triangle and areaCoords give the spot (weights of the triangle's three
    ''' vertices). Triangulations are kept in triangulations when it is given. Nothing when the
    ''' point projects onto no face.
    ''' </summary>
    Public Shared Function ProjectOntoFace(mesh As MeshClass, point As VectorDouble, faces As IDictionary(Of AFace, FaceWrapper),
                                           ByRef triangle As FaceTriangle, ByRef areaCoords As Double(), tree As KDTree,
                                           Optional triangulations As Dictionary(Of AFace, IList(Of FaceTriangle)) = Nothing,
                                           Optional direction As VectorDouble? = Nothing, Optional maxDistance As Double? = Nothing) As FaceWrapper
        triangle = Nothing
        areaCoords = Nothing
        If faces Is Nothing OrElse faces.Count = 0 Then Return Nothing

        Dim near As New List(Of AFace)
        If tree IsNot Nothing Then
            Dim nearestNode = DirectCast(tree.NearestNeighbor(point), KDTreePointNode).NodeId
            For Each pair In faces
                If pair.Value.FaceNodeFromGlobal(nearestNode) > 0 Then near.Add(pair.Key)
            Next
        End If

        Dim bestDistance = Double.MaxValue
        Dim bestTriangle As FaceTriangle = Nothing
        Dim bestCoords As Double() = Nothing
        Dim passes As New List(Of IEnumerable(Of AFace)) From {near, faces.Keys}
        For Each candidates In passes
            For Each faceId In candidates
                Dim triangles As IList(Of FaceTriangle) = Nothing
                If triangulations Is Nothing OrElse Not triangulations.TryGetValue(faceId, triangles) Then
                    triangles = Triangulate(faces(faceId))
                    If triangulations IsNot Nothing Then triangulations(faceId) = triangles
                End If
                For Each t In triangles
                    Dim weights = t.HitTest(point, direction, EdgeMargin)
                    If weights Is Nothing Then Continue For
                    Dim distance = point.DistanceFrom(t.LocalToGlobalCoordinates(weights))
                    If maxDistance.HasValue AndAlso distance > maxDistance.Value Then Continue For
                    If distance < bestDistance Then
                        bestDistance = distance
                        bestTriangle = t
                        bestCoords = weights
                    End If
                Next
            Next
            If bestTriangle IsNot Nothing Then Exit For
        Next
        If bestTriangle Is Nothing Then Return Nothing
        triangle = bestTriangle
        areaCoords = bestCoords
        Return bestTriangle.ElementFace
    End Function

    ''' <summary>
    ''' Moves each node onto the surface of the target selection's faces, to the point it projects
    ''' onto. Gives the number of nodes that project onto no face and so stay where they are.
    ''' </summary>
    Public Shared Function DoIt(model As ModelData, nodeIds As IEnumerable(Of Integer), target As INamedSelection) As Integer
        Dim faces As IDictionary(Of AFace, FaceWrapper) = Nothing
        Dim tree As KDTree = Nothing
        PrepareForFindMasterFace(model, target, faces, tree)
        Dim triangulations As New Dictionary(Of AFace, IList(Of FaceTriangle))
        Dim moved As New Dictionary(Of Integer, VectorDouble)
        Dim missed = 0
        For Each nodeId In nodeIds
            Dim triangle As FaceTriangle = Nothing
            Dim areaCoords As Double() = Nothing
            If ProjectOntoFace(model.Mesh, model.Mesh.Coordinates(nodeId), faces, triangle, areaCoords, tree, triangulations) Is Nothing Then
                missed += 1
            Else
                moved(nodeId) = triangle.LocalToGlobalCoordinates(areaCoords)
            End If
        Next
        ' Nodes move only after all are projected, so moving one does not change the surface the
        ' next is projected onto.
        For Each pair In moved
            model.Mesh.Coordinates(pair.Key) = pair.Value
        Next
        Return missed
    End Function

End Class
