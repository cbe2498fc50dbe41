Imports SlimDX

''' <summary>
''' An element face as drawn (its triangles), for keeping in an Octree.
''' </summary>
Friend Class OctreeGeometricThingFace
    Implements IOctreeGeometricThing

    Public ReadOnly FaceId As AFace
    ''' <summary>
    ''' The face's triangles, three vertices each.
    ''' </summary>
    Public ReadOnly Vertices As SlimDXCommon.VertexPositionNormalColorTexture2()
    Private ReadOnly BoxMin As Vector3
    Private ReadOnly BoxMax As Vector3

    ''' <summary>
    ''' The face made of the first numberOfVertices of vertices (which are copied, so the array
    ''' may be reused).
    ''' </summary>
    Public Sub New(face As AFace, vertices As SlimDXCommon.VertexPositionNormalColorTexture2(), numberOfVertices As Integer)
        FaceId = face
        ReDim Me.Vertices(numberOfVertices - 1)
        Array.Copy(vertices, Me.Vertices, numberOfVertices)
        BoxMin = New Vector3(Single.MaxValue, Single.MaxValue, Single.MaxValue)
        BoxMax = New Vector3(Single.MinValue, Single.MinValue, Single.MinValue)
        For Each v In Me.Vertices
            BoxMin = New Vector3(Math.Min(BoxMin.X, v.Position.X), Math.Min(BoxMin.Y, v.Position.Y), Math.Min(BoxMin.Z, v.Position.Z))
            BoxMax = New Vector3(Math.Max(BoxMax.X, v.Position.X), Math.Max(BoxMax.Y, v.Position.Y), Math.Max(BoxMax.Z, v.Position.Z))
        Next
    End Sub

    ''' <summary>
    ''' Whether the face's bounding box overlaps the cube of the given centre and side width. A
    ''' face with no vertices lies nowhere.
    ''' </summary>
    Public Function ExistsInNode(center As Vector3, width As Single) As Boolean Implements IOctreeGeometricThing.ExistsInNode
        If Vertices.Length = 0 Then Return False
        Dim h = width / 2
        Return BoxMin.X <= center.X + h AndAlso BoxMax.X >= center.X - h AndAlso
               BoxMin.Y <= center.Y + h AndAlso BoxMax.Y >= center.Y - h AndAlso
               BoxMin.Z <= center.Z + h AndAlso BoxMax.Z >= center.Z - h
    End Function

    ''' <summary>
    ''' Whether the face's bounding box lies wholly in the cube of the given centre and side
    ''' width.
    ''' </summary>
    Public Function FullyWithinNode(center As Vector3, width As Single) As Boolean Implements IOctreeGeometricThing.FullyWithinNode
        If Vertices.Length = 0 Then Return False
        Dim h = width / 2
        Return BoxMin.X >= center.X - h AndAlso BoxMax.X <= center.X + h AndAlso
               BoxMin.Y >= center.Y - h AndAlso BoxMax.Y <= center.Y + h AndAlso
               BoxMin.Z >= center.Z - h AndAlso BoxMax.Z <= center.Z + h
    End Function

    ''' <summary>
    ''' Whether the ray from origin along direction meets the face's bounding box, a quick test
    ''' before the triangles are tried.
    ''' </summary>
    Public Function RayAabbIntersection(origin As Vector3, direction As Vector3) As Boolean
        If Vertices.Length = 0 Then Return False
        Return Octree.RayHitsBox(origin, direction, BoxMin, BoxMax)
    End Function

End Class
