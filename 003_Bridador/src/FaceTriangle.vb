Option Explicit On
Option Strict On
''' <summary>
''' A triangle defined by three points in a face's (R,S) coordinates, with their positions in space
''' cached.
''' </summary>
Friend Class FaceTriangle

    Private Vertices(2) As FaceTriangleVertex
    Private _ElementFace As FaceWrapper

    Public Sub New(elementFace As FaceWrapper, vertex1 As FaceTriangleVertex, vertex2 As FaceTriangleVertex, vertex3 As FaceTriangleVertex)
        _ElementFace = elementFace
        Vertices(0) = vertex1
        Vertices(1) = vertex2
        Vertices(2) = vertex3
        FindPositionsFromRS()
    End Sub

    ''' <summary>
    ''' Positions are cached here, so they reflect TransformRStoXYZ only as of the last call.
    ''' </summary>
    Public Sub FindPositionsFromRS()
        For i = 0 To 2
            Vertices(i).Position = _ElementFace.TransformRStoXYZ(Vertices(i).R, Vertices(i).S, False)
        Next
    End Sub
    ''' <summary>
    ''' areaCoords is 0-based with one weight per vertex. For example, {1,0,0} returns vertex 0;
    ''' weights that sum to 1 give a point in the triangle's plane.
    ''' </summary>
    Public Function LocalToGlobalCoordinates(areaCoords() As Double) As VectorDouble
        Dim GlobalCoords As New VectorDouble
        For i = 0 To 2
            GlobalCoords = GlobalCoords.Plus(VertexPosition(i).Times(areaCoords(i)))
        Next
        Return GlobalCoords
    End Function

    Default Public ReadOnly Property FaceR(vertexNo As Integer) As Double
        Get
            Return Vertices(vertexNo).R
        End Get
    End Property
    Public ReadOnly Property FaceS(vertexNo As Integer) As Double
        Get
            Return Vertices(vertexNo).S
        End Get
    End Property

    Public ReadOnly Property VertexPosition(vertexNo As Integer) As VectorDouble
        Get
            Return Vertices(vertexNo).Position
        End Get
    End Property
    ''' <summary>
    ''' Not unit length: its magnitude is twice the triangle's area.
    ''' </summary>
    Private Function Normal() As VectorDouble
        Return (Vertices(1).Position.Minus(Vertices(0).Position)).Cross(Vertices(2).Position.Minus(Vertices(0).Position))
    End Function

    ''' <summary>
    ''' Returns weights {r, s, t} for vertices 0, 1, 2 in the order LocalToGlobalCoordinates takes
    ''' them, or Nothing when the point is outside.
    ''' </summary>
    Public Function HitTest(point As VectorDouble, direction As VectorDouble?, margin As Double) As Double()
        If direction Is Nothing Then
            direction = Normal() 'Do a hit test in the face parallel direction (projected)
        Else
            Dim unitDirection = direction.Value
            unitDirection.Normalize() 'projecting the direction onto the face and normalize
            direction = unitDirection.Times(unitDirection.Dot(Normal()))
        End If
        Dim directionMagnitudeSquared = direction.Value.Magnitude() ^ 2
        ' Each weight is a sub-triangle area over the whole area, found with triple products. With
        ' the normal as direction, a point off the plane is projected onto it, and a point on
        ' vertex 0 gives r = 1.
        Dim r = direction.Value.Dot(point.Minus(Vertices(1).Position).Cross(point.Minus(Vertices(2).Position))) / directionMagnitudeSquared
        Dim s = direction.Value.Dot(point.Minus(Vertices(2).Position).Cross(point.Minus(Vertices(0).Position))) / directionMagnitudeSquared
        Dim t As Double
        ' A zero-area triangle, or a direction perpendicular to the normal, divides by zero here.
        If CommonUtilities.IsNaNOrInfinity(r) Or CommonUtilities.IsNaNOrInfinity(s) Or CommonUtilities.IsNaNOrInfinity(t) Then Return Nothing
        t = 1 - s - r
        ' margin lets points slightly past an edge count as hits; with margin 0, points on an edge
        ' are included.
        If r >= -margin And s >= -margin And t >= -margin Then 'could return RST and make regional triangles

            Return {r, s, t}
        End If
        Return Nothing
    End Function

    Public ReadOnly Property ElementFace() As FaceWrapper
        Get
            Return Me._ElementFace
        End Get
    End Property
End Class
