''' <summary>
''' A circular arc: it starts at a point, turns about a centre point by an angle, and bends
''' towards a third point, which fixes the plane of the arc. It draws as a thick polyline, and
''' callers can ask for coordinates along its length.
''' </summary>
Friend Class GeomArc
    Implements IGeomEntity1D

    Private Parent As GeometryLines
    Private Center As GeomPoint
    Private StartPoint As GeomPoint
    Private PlanePoint As GeomPoint
    Private Angle As Double

    ''' <summary>Straight pieces used to draw the arc.</summary>
    Private Const DrawSegments As Integer = 24

    Sub New(center As GeomPoint, startPoint As GeomPoint, planePoint As GeomPoint, angle As Double, Optional meshSubDivisions As Integer = 0)
        Me.Center = center
        Me.StartPoint = startPoint
        Me.PlanePoint = planePoint
        Me.Angle = angle
        _MeshSubDivisions = meshSubDivisions
    End Sub

    Public Sub SetParent(lines As GeometryLines) Implements IGeomEntity.SetParent
        Parent = lines
    End Sub

    Dim _Highlighted As Boolean
    ''' <summary>
    ''' SetParent must be called first, because this setter marks the parent's graphics dirty.
    ''' </summary>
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
        If _Selected Then
            lineColour = -16776961
        ElseIf _Highlighted Then
            lineColour = -22016
        Else
            lineColour = -43640
        End If

        Dim thickness As Integer = If(extraThick, 10, 3)
        Dim previous As VectorDouble = GlobalCoordinatesAt(0)
        For i As Integer = 1 To DrawSegments
            Dim current As VectorDouble = GlobalCoordinatesAt(i / DrawSegments)
            ElementFacesForRendering.ThickLine(previous.ToVector3, current.ToVector3, coloredVertices, display, lineColour, lineColour, thickness, 1)
            previous = current
        Next
    End Sub

    ''' <summary>The three defining points; moving them all moves the arc.</summary>
    Public ReadOnly Property Points As IEnumerable(Of GeomPoint) Implements IGeomEntity.Points
        Get
            Dim pointArray() As GeomPoint = {
            Center,
            StartPoint,
            PlanePoint
        }
            Return pointArray
        End Get
    End Property

    ''' <summary>
    ''' The point at fraction r of the arc: r = 0 is the start point, r = 1 the start point turned
    ''' by the whole angle about the centre, towards the side of the plane point.
    ''' </summary>
    Public Function GlobalCoordinatesAt(r As Double) As VectorDouble Implements IGeomEntity1D.GlobalCoordinatesAt
        Dim radial As VectorDouble = StartPoint.Position.Minus(Center.Position)
        Dim radius As Double = radial.Magnitude
        Dim toPlanePoint As VectorDouble = PlanePoint.Position.Minus(Center.Position)
        ' The part of the plane-point direction square to the start radius, scaled to the radius.
        Dim across As VectorDouble = toPlanePoint.Minus(radial.Times(toPlanePoint.Dot(radial) / (radius * radius)))
        across = across.Times(radius / across.Magnitude)
        Dim theta As Double = r * Angle
        Return Center.Position.Plus(radial.Times(Math.Cos(theta))).Plus(across.Times(Math.Sin(theta)))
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
