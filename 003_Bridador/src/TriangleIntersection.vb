''' <summary>
''' Triangle vertices plus barycentric U, V; PointGlobalCoordinates weights the vertices by 1−U−V, U
''' and V, so U=V=0 gives Vertices(0).
''' </summary>
Class TriangleIntersection
    Public Vertices(2) As SlimDX.Vector3

    Public U As Single
    Public V As Single

    Public Function PointGlobalCoordinates() As SlimDX.Vector3
        Return Vertices(0) * (1 - U - V) + Vertices(1) * U + Vertices(2) * V
    End Function

End Class
