' Exposes one surface of a CAD geometry as a selectable, highlightable entity. Its highlight and
' selection state live in the shared geometry, keyed by the surface id.
Imports SlimDXCommon

Friend Class GeomCADSurface
	Implements IGeomEntity
	Private ReadOnly Geometry As GeometryCad
	''' <summary>
	''' Key for every read and write of this surface's state in the geometry.
	''' </summary>
	Public ReadOnly SurfaceId As ASurfaceId
	Public Sub New(cadGeometry As GeometryCad, id As ASurfaceId)
		Me.Geometry = cadGeometry
		Me.SurfaceId = id
	End Sub

	WriteOnly Property Highlighted As Boolean Implements IGeomEntity.Highlighted
		Set(highlight As Boolean)
			Geometry.Highlighted(SurfaceId) = highlight
		End Set
	End Property

	Public Sub MakeTriangles(coloredVertices As IList(Of VertexPositionNormalColorTexture2), pointVertices As IList(Of VertexPositionNormalColorTexture2), selectedPointVertices As IList(Of VertexPositionNormalColorTexture2), pointHighlightVertices As IList(Of VertexPositionNormalColorTexture2), display As ViewSettings, extraThick As Boolean) Implements IGeomEntity.MakeTriangles
	End Sub

	Public Sub SetParent(lines As GeometryLines) Implements IGeomEntity.SetParent
	End Sub

	Property Selected As Boolean Implements IGeomEntity.Selected
		Get
			' The geometry's default indexer holds selection, so any wrapper with the same id sees
			' the same value.
			Return Geometry(SurfaceId)
		End Get
		Set(value As Boolean)
			Geometry(SurfaceId) = value
		End Set
	End Property

	ReadOnly Property Points As IEnumerable(Of GeomPoint) Implements IGeomEntity.Points
		Get
			' Returns a new empty list on each call, so this entity yields no points.
			Return New List(Of GeomPoint)()
		End Get
	End Property
End Class
