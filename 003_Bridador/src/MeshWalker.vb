''' <summary>
''' Walks over the corners of a mesh, one element at a time, for the block search of UnrefineX2.
''' The walker stands at a corner of an element and faces one of the element's faces at that
''' corner, the current face. Its heading is the edge from the corner that does not lie in the
''' current face: on a solid, the third edge; on a triangle or quad, the other edge at the
''' corner; on a line, the line itself. The two remaining faces at the corner are on its left
''' and right. Left and right follow the right hand: on a solid, heading, left edge and right
''' edge form a left-handed set; on a flat element the side face 5 is on the left when the
''' heading runs along face 5's node order. A move that finds no single element to go to sets
''' Failed, and the walker then stays where it is.
''' </summary>
Friend Class MeshWalker

    Private ReadOnly model As ModelData
    Private elemId As Integer
    Private localNode As Integer
    Private faceId As Integer
    Private _Failed As Boolean

    ''' <summary>
    ''' Starts at a corner of an element. A line starts facing the end at that corner; a flat
    ''' element faces the edge that arrives at the corner along face 5, so it heads on along face 5;
    ''' a solid faces the first of its faces at the corner.
    ''' </summary>
    Sub New(model As ModelData, startElement As Integer, startLocalNode As Integer)
        Me.model = model
        elemId = startElement
        localNode = startLocalNode
        If IsLine() Then
            faceId = CandidateFaces().First(Function(f) FaceCorners(f).Contains(localNode))
        ElseIf IsFlat() Then
            Dim cycle = FaceCorners(5)
            Dim previous = cycle((cycle.IndexOf(localNode) + cycle.Count - 1) Mod cycle.Count)
            faceId = EdgeFaceOf(localNode, previous)
        Else
            faceId = CandidateFaces().First(Function(f) FaceCorners(f).Contains(localNode))
        End If
    End Sub

#Region "Position"

    Public ReadOnly Property Failed As Boolean
        Get
            Return _Failed
        End Get
    End Property

    Public ReadOnly Property CurrentElementId As Integer
        Get
            Return elemId
        End Get
    End Property

    ''' <summary>The global node the walker stands on.</summary>
    Public ReadOnly Property CurrentNodeId As Integer
        Get
            Return model.Element(elemId).Node(localNode)
        End Get
    End Property

    Public ReadOnly Property CurrentFaceId As AFace
        Get
            Return New AFace(elemId, faceId)
        End Get
    End Property

    ''' <summary>On a flat element, the edge along the heading; on a solid, the face on the right.</summary>
    Public ReadOnly Property OtherFaceId As AFace
        Get
            If IsFlat() Then Return New AFace(elemId, EdgeFaceOf(localNode, HeadingCorner()))
            Return FaceIdRight
        End Get
    End Property

    Public ReadOnly Property FaceIdLeft As AFace
        Get
            Return New AFace(elemId, SideFace(True))
        End Get
    End Property

    Public ReadOnly Property FaceIdRight As AFace
        Get
            Return New AFace(elemId, SideFace(False))
        End Get
    End Property

#End Region

#Region "Moves"

    ''' <summary>Goes along the heading to the next corner of the same element.</summary>
    Public Sub GoForward()
        If _Failed Then Return
        MoveTo(HeadingCorner())
    End Sub

    ''' <summary>On a flat element, goes along the current edge to its other corner.</summary>
    Public Sub FollowEdge()
        If _Failed Then Return
        MoveTo(FaceCorners(faceId).First(Function(c) c <> localNode))
    End Sub

    ''' <summary>On a solid, goes along the edge between the current face and the left face.</summary>
    Public Sub TurnLeft()
        If _Failed Then Return
        MoveTo(SideCorner(True))
    End Sub

    ''' <summary>On a solid, goes along the edge between the current face and the right face.</summary>
    Public Sub TurnRight()
        If _Failed Then Return
        MoveTo(SideCorner(False))
    End Sub

    ''' <summary>Turns about the corner, so that the face on the right becomes the current face.</summary>
    Public Sub RotateFace()
        If _Failed Then Return
        If IsFlat() Then
            faceId = EdgeFaceOf(localNode, HeadingCorner())
        ElseIf Not IsLine() Then
            faceId = SideFace(False)
        End If
    End Sub

    ''' <summary>
    ''' Crosses the current face into the element on its other side and keeps standing on the same
    ''' node, facing the same face. Fails when no element, or more than one of this shape, is there.
    ''' </summary>
    Public Sub GoToNextElement()
        If _Failed Then Return
        Dim shape = model.Element(elemId).Shape
        ' Adjacent faces hold every face with the face's nodes, e.g. the sides of a neighbouring
        ' shell for an edge, so only faces of the same kind are taken.
        Dim kind = model.Element(elemId).FaceShape(faceId)
        Dim others = model.Mesh.AdjacentFaces(New AFace(elemId, faceId)).Where(Function(f) f.ElemID <> elemId AndAlso model.Element(f.ElemID).FaceShape(f.FaceID) = kind).ToList
        If others.Count > 1 Then others = others.Where(Function(f) model.Element(f.ElemID).Shape = shape).ToList
        If others.Count <> 1 Then
            _Failed = True
            Return
        End If
        Dim nodeId = CurrentNodeId
        elemId = others(0).ElemID
        faceId = others(0).FaceID
        localNode = model.Element(elemId).LocalNodeFromGlobal(nodeId)
        If localNode = 0 OrElse Not FaceCorners(faceId).Contains(localNode) Then _Failed = True
    End Sub

#End Region

#Region "Element topology"

    Private Function IsLine() As Boolean
        Dim shape = model.Element(elemId).Shape
        Return shape = ShapeType.LINE2 OrElse shape = ShapeType.LINE3
    End Function

    Private Function IsFlat() As Boolean
        Return model.Element(elemId).IsFlat
    End Function

    ''' <summary>The corner local nodes of a face, in the face's order.</summary>
    Private Function FaceCorners(face As Integer) As List(Of Integer)
        Dim elem = model.Element(elemId)
        Dim result As New List(Of Integer)
        For c = 1 To elem.NumFaceCornerNodes(face)
            result.Add(elem.FaceCornerNode(c, face))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Faces the walker can face: the ends of a line, the edges of a flat element, every face of
    ''' a solid.
    ''' </summary>
    Private Function CandidateFaces() As IEnumerable(Of Integer)
        Dim elem = model.Element(elemId)
        If IsLine() Then Return elem.FaceIDs.Where(Function(f) elem.NumFaceCornerNodes(f) = 1)
        If IsFlat() Then Return elem.FaceIDs.Where(Function(f) elem.NumFaceCornerNodes(f) = 2)
        Return elem.FaceIDs
    End Function

    Private Function EdgeFaceOf(corner1 As Integer, corner2 As Integer) As Integer
        Return CandidateFaces().First(Function(f) FaceCorners(f).Contains(corner1) AndAlso FaceCorners(f).Contains(corner2))
    End Function

    ''' <summary>The corners joined to a corner by an edge of the element.</summary>
    Private Function NeighborCorners(corner As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        For Each f In model.Element(elemId).FaceIDs
            Dim cycle = FaceCorners(f)
            If cycle.Count < 2 Then Continue For
            Dim k = cycle.IndexOf(corner)
            If k < 0 Then Continue For
            Dim nextCorner = cycle((k + 1) Mod cycle.Count)
            Dim previousCorner = cycle((k + cycle.Count - 1) Mod cycle.Count)
            If Not result.Contains(nextCorner) Then result.Add(nextCorner)
            If Not result.Contains(previousCorner) Then result.Add(previousCorner)
        Next
        Return result
    End Function

    ''' <summary>The corner at the other end of the heading edge.</summary>
    Private Function HeadingCorner() As Integer
        If IsLine() Then Return FaceCorners(1).First(Function(c) c <> localNode)
        If IsFlat() Then
            Dim otherEdge = CandidateFaces().First(Function(f) f <> faceId AndAlso FaceCorners(f).Contains(localNode))
            Return FaceCorners(otherEdge).First(Function(c) c <> localNode)
        End If
        Dim inFace = FaceCorners(faceId)
        Return NeighborCorners(localNode).First(Function(c) Not inFace.Contains(c))
    End Function

    ''' <summary>On a solid, the corner along the edge shared by the current face and the left (or right) face.</summary>
    Private Function SideCorner(left As Boolean) As Integer
        Dim inFace = NeighborCorners(localNode).Where(Function(c) FaceCorners(faceId).Contains(c)).ToList
        Dim here = model.Mesh.Coordinates(CurrentNodeId)
        Dim heading = Position(HeadingCorner()).Minus(here)
        Dim edge0 = Position(inFace(0)).Minus(here)
        Dim edge1 = Position(inFace(1)).Minus(here)
        ' With (heading, edge0, edge1) left-handed, edge0 is on the left.
        Dim edge0IsLeft = heading.Dot(edge0.Cross(edge1)) < 0
        Return If(edge0IsLeft = left, inFace(0), inFace(1))
    End Function

    Private Function Position(corner As Integer) As VectorDouble
        Return model.Mesh.Coordinates(model.Element(elemId).Node(corner))
    End Function

    ''' <summary>The face on the left (or right) at the walker's corner.</summary>
    Private Function SideFace(left As Boolean) As Integer
        If IsLine() Then Return 1
        Dim heading = HeadingCorner()
        If IsFlat() Then
            Dim cycle = FaceCorners(5)
            Dim alongFace5 = cycle((cycle.IndexOf(localNode) + 1) Mod cycle.Count) = heading
            Return If(alongFace5 = left, 5, 6)
        End If
        Dim side = SideCorner(left)
        Return model.Element(elemId).FaceIDs.First(Function(f) f <> faceId AndAlso FaceCorners(f).Contains(localNode) AndAlso FaceCorners(f).Contains(heading) AndAlso FaceCorners(f).Contains(side))
    End Function

    ''' <summary>
    ''' Steps to a neighbouring corner, and faces the face there that the step arrives through:
    ''' the one at the new corner that does not hold the corner just left.
    ''' </summary>
    Private Sub MoveTo(corner As Integer)
        Dim previousCorner = localNode
        localNode = corner
        faceId = CandidateFaces().First(Function(f) FaceCorners(f).Contains(corner) AndAlso Not FaceCorners(f).Contains(previousCorner))
    End Sub

#End Region

End Class
