Imports SlimDX

''' <summary>
''' The solid arrow drawn for a force: a shaft with a cone at one end, pointing at the point the
''' force acts on.
''' </summary>
Friend Class ForceArrow

    ''' <summary>
    ''' Length of the arrow in symbol units (before scaling to the screen).
    ''' </summary>
    Public Const Length As Single = 20.0F
    Private Const ShaftRadius As Single = 0.5F
    Private Const HeadLength As Single = 6.0F
    Private Const HeadRadius As Single = 2.0F
    Private Const Segments As Integer = 8
    Private Const ScreenFactor As Single = 1.5F
    Private Shared ReadOnly ArrowColor As Integer = Color.Aqua.ToArgb()

    ''' <summary>
    ''' Vertices in one arrow: head cone and base, shaft side and end, each 8 triangles but the
    ''' shaft side with 16.
    ''' </summary>
    Public Const NumVertices As Integer = (Segments * 2 + Segments * 2 + Segments) * 3

    ''' <summary>
    ''' Writes one arrow to vertices(vertexIndex) on and advances vertexIndex by NumVertices. The
    ''' arrow lies along direction from position: its tip is offset (symbol units) from position
    ''' and its tail Length further, so it points back at position. It keeps its size on screen.
    ''' </summary>
    Public Shared Sub MakeArrow(ByRef vertices() As SlimDXCommon.VertexPositionNormalColor2, ByRef vertexIndex As Integer, display As ViewSettings, direction As VectorDouble, position As VectorDouble, offset As Single)
        Dim shape As New List(Of SlimDXCommon.VertexPositionNormalColor2)
        Dim tip As New Vector3(0, 0, 0)
        Dim headBase As New Vector3(HeadLength, 0, 0)
        Dim tail As New Vector3(Length, 0, 0)
        For i = 0 To Segments - 1
            Dim h1 = Ring(HeadLength, HeadRadius, i), h2 = Ring(HeadLength, HeadRadius, i + 1)
            Dim s1 = Ring(HeadLength, ShaftRadius, i), s2 = Ring(HeadLength, ShaftRadius, i + 1)
            Dim t1 = Ring(Length, ShaftRadius, i), t2 = Ring(Length, ShaftRadius, i + 1)
            shape.AddRange(Triangle(h2, h1, tip))
            shape.AddRange(Triangle(h1, h2, headBase))
            shape.AddRange(Triangle(s1, s2, t2))
            shape.AddRange(Triangle(s1, t2, t1))
            shape.AddRange(Triangle(t1, t2, tail))
        Next

        Dim rotation = SlimDXCommon.RotationMatrix(direction.ToVector3)
        Dim place = position.ToVector3
        For Each v In shape
            v.Position.X += offset
            display.ScaleSymbolToScreen(v.Position, ScreenFactor)
            v.Position = Vector3.TransformCoordinate(v.Position, rotation) + place
            v.Normal = Vector3.TransformNormal(v.Normal, rotation)
            vertices(vertexIndex) = v
            vertexIndex += 1
        Next
    End Sub

    Private Shared Function Ring(x As Single, radius As Single, segment As Integer) As Vector3
        Dim angle = 2 * Math.PI * segment / Segments
        Return New Vector3(x, CSng(radius * Math.Cos(angle)), CSng(radius * Math.Sin(angle)))
    End Function

    Private Shared Function Triangle(a As Vector3, b As Vector3, c As Vector3) As SlimDXCommon.VertexPositionNormalColor2()
        Dim normal = Vector3.Cross(b - a, c - a)
        If normal.LengthSquared > 0 Then normal.Normalize()
        Dim result(2) As SlimDXCommon.VertexPositionNormalColor2
        result(0).Position = a
        result(1).Position = b
        result(2).Position = c
        For i = 0 To 2
            result(i).Normal = normal
            result(i).Color = ArrowColor
        Next
        Return result
    End Function

End Class
