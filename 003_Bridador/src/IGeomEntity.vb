''' <summary>
''' A geometry entity that appends its render vertices to caller-owned lists, takes a parent
''' GeometryLines, and carries highlight and selection state.
''' </summary>
Friend Interface IGeomEntity

  Sub MakeTriangles(coloredVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2),
                    pointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2),
                    selectedPointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2),
                    pointHighlightVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2),
                    display As ViewSettings, extraThick As Boolean)

  Sub SetParent(lines As GeometryLines)

  ''' <summary>
  ''' Highlighted can be set but not read back through this interface.
  ''' </summary>
  WriteOnly Property Highlighted As Boolean
  Property Selected As Boolean
  ReadOnly Property Points As IEnumerable(Of GeomPoint)

End Interface
