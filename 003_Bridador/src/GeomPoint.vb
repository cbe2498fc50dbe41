''' <summary>
''' Movable vertex holding a position vector, used both on its own and as the shared end point of
''' GeomLine objects. It draws itself as billboards, built from the view settings, into whichever
''' vertex lists the caller supplies. Move, Selected and Highlighted all flag the parent
''' GeometryLines, so SetParent must come first.
''' </summary>
Friend Class GeomPoint
    Implements IGeomEntity0D

    Private Parent As GeometryLines

    Sub New(position As VectorDouble)
        Me._Position = position
    End Sub

    Public Sub SetParent(lines As GeometryLines) Implements IGeomEntity.SetParent
        Parent = lines
    End Sub

    Public Function GlobalCoordinates() As VectorDouble Implements IGeomEntity0D.GlobalCoordinates
        Return _Position
    End Function

    Dim _Highlighted As Boolean
    Public WriteOnly Property Highlighted As Boolean Implements IGeomEntity.Highlighted
        Set
            _Highlighted = Value
            Parent.GraphicsDirty = True
        End Set
    End Property

    Public Sub MakeTriangles(coloredVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), pointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), selectedPointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), pointHighlightVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), display As ViewSettings, extraThick As Boolean) Implements IGeomEntity.MakeTriangles
        ' A null pointVertices skips the size-10 marker. Otherwise a selected point goes into
        ' selectedPointVertices instead, so the marker lands in only one of the two lists.
        If pointVertices IsNot Nothing Then
            If _Selected Then
                For Each v In SlimDXCommon.MakeTriangleBillboard(display, 10, Position)
                    selectedPointVertices.Add(v)
                Next
            Else
                For Each v In SlimDXCommon.MakeTriangleBillboard(display, 10, Position)
                    pointVertices.Add(v)
                Next
            End If
        End If

        ' The larger size-32 highlight billboard is added independently of selection, so a point
        ' that is both selected and highlighted appears in two lists.
        If pointHighlightVertices IsNot Nothing Then
            If _Highlighted Then
                For Each v In SlimDXCommon.MakeTriangleBillboard(display, 32, Position)
                    pointHighlightVertices.Add(v)
                Next
            End If
        End If

    End Sub

    Dim _Position As VectorDouble
    Public ReadOnly Property Position As VectorDouble
        Get
            Return _Position
        End Get
    End Property

    Public Sub Move(displacement As VectorDouble)
        ' The mesh is flagged as well as the graphics because the geometry itself has changed.
        ' Lines sharing this point read Position when drawn, so they follow.
        _Position = _Position.Plus(displacement)
        Parent.SetMeshDirty()
        Parent.GraphicsDirty = True
    End Sub

    Dim _Selected As Boolean
    Public Property Selected As Boolean Implements IGeomEntity.Selected
        Get
            Return _Selected
        End Get
        Set(Value As Boolean)
            _Selected = Value
            Parent.GraphicsDirty = True
        End Set
    End Property

    Public ReadOnly Property Points As IEnumerable(Of GeomPoint) Implements IGeomEntity.Points
        Get
            ' A one-element array lets callers treat points and lines alike through
            ' IGeomEntity.Points.
            Return New GeomPoint() {Me}
        End Get
    End Property
End Class
