''' <summary>
''' Straight segment between two GeomPoint objects that can be drawn, selected and sampled along its
''' length. The line holds references to its end points, not copies, so moving a point with
''' GeomPoint.Move changes where the line is drawn and what GlobalCoordinatesAt returns. SetParent
''' must be called before Highlighted or Selected is set, because both setters flag the parent
''' GeometryLines for a redraw.
''' </summary>
Friend Class GeomLine
    Implements IGeomEntity1D

    Private Parent As GeometryLines
    Private Point1 As GeomPoint
    Private Point2 As GeomPoint

    ''' <summary>
    ''' When meshSubDivisions is omitted it defaults to 0. The value is only stored here and exposed
    ''' through MeshSubDivisions.
    ''' </summary>
    Sub New(point1 As GeomPoint, point2 As GeomPoint, Optional meshSubDivisions As Integer = 0)
        Me.Point1 = point1
        Me.Point2 = point2
        _MeshSubDivisions = meshSubDivisions
    End Sub

    Public Sub SetParent(lines As GeometryLines) Implements IGeomEntity.SetParent
        Parent = lines
    End Sub

    Dim _Highlighted As Boolean
    Public WriteOnly Property Highlighted As Boolean Implements IGeomEntity.Highlighted
        Set
            _Highlighted = Value
            Parent.GraphicsDirty = True
        End Set
    End Property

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


    Public Sub MakeTriangles(coloredVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), pointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), selectedPointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), pointHighlightVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), display As ViewSettings, extraThick As Boolean) Implements IGeomEntity.MakeTriangles
        Dim lineColour As Integer
        ' Selection is checked before highlighting, so a selected line keeps its selection colour
        ' even while it is highlighted.
        If _Selected Then
            lineColour = -16776961
        ElseIf _Highlighted Then
            lineColour = -22016
        Else
            lineColour = -43640
        End If

        ' Only coloredVertices receives geometry. extraThick widens the band from 3 to 10, and
        ' both ends use the same colour.
        If extraThick Then
            ElementFacesForRendering.ThickLine(Point1.Position.ToVector3, Point2.Position.ToVector3, coloredVertices, display, lineColour, lineColour, 10, 1)
        Else
            ElementFacesForRendering.ThickLine(Point1.Position.ToVector3, Point2.Position.ToVector3, coloredVertices, display, lineColour, lineColour, 3, 1)
        End If
    End Sub

    Public ReadOnly Property Points As IEnumerable(Of GeomPoint) Implements IGeomEntity.Points
        Get
            Dim pointArray() As GeomPoint = {
            Point1,
            Point2
        }
            Return pointArray
        End Get
    End Property

    Public Function GlobalCoordinatesAt(r As Double) As VectorDouble Implements IGeomEntity1D.GlobalCoordinatesAt

        ' This is linear interpolation, Point1*(1-r) + Point2*r. With ends (0,0,0) and (10,0,0), r
        ' = 0.3 gives (3,0,0). r = 0 returns Point1 and r = 1 returns Point2. Values of r outside
        ' 0..1 are not clamped, so they extrapolate past the ends.
        Dim coords = Point1.Position
        coords = coords.Times(1 - r)
        coords = coords.Plus(Point2.Position.Times(r))
        Return coords
    End Function

    Dim _MeshSubDivisions As Integer
    Public Property MeshSubDivisions As Integer Implements IGeomEntity1D.MeshSubDivisions
        Get
            Return _MeshSubDivisions
        End Get
        Set(value As Integer)
            _MeshSubDivisions = value
        End Set
    End Property

End Class
