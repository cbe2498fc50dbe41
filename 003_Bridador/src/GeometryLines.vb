Imports ModelDataNS
Imports SlimDX
Imports SlimDXCommon

Class GeometryLines
    'Class for storing entities (points, lines, areas, surfaces, bodies?...)
    Private _GraphicsDirty As Boolean
    Private _MeshDirty As Boolean

    Dim Entities0D As New List(Of IGeomEntity0D)
    Dim Entities1D As New List(Of IGeomEntity1D)
    Dim Entities2D As New List(Of IGeomEntity2D)


    ''' <summary>
    ''' A new list is built on each call in the order points, lines, areas, so changing the stored
    ''' entities does not disturb a caller iterating the result.
    ''' </summary>
    Public Function Entities() As IEnumerable(Of IGeomEntity)
        'Returns a list of all entities

        Dim outputList As New List(Of IGeomEntity)

        For Each e In Entities0D
            outputList.Add(e)
        Next

        For Each e In Entities1D
            outputList.Add(e)
        Next

        For Each e In Entities2D
            outputList.Add(e)
        Next

        Return outputList

    End Function
    Public Function Count() As Integer
        Return Entities0D.Count + Entities1D.Count + Entities2D.Count
    End Function
    Public Function BoundingPoints() As IEnumerable(Of VectorDouble)
        'For calculating bounding box: returns all points with the most extreme coordinates

        Dim outputList As New List(Of VectorDouble)

        For Each e In Entities0D
            outputList.Add(e.GlobalCoordinates)
        Next
        For Each e In Entities1D
            ' Lines and arcs contribute only their midpoint at parameter 0.5, which for an arc
            ' adds its bulge. Areas add nothing, as their extent comes from their boundary lines.
            outputList.Add(e.GlobalCoordinatesAt(0.5))
        Next
        Return outputList

    End Function
    Public Function GenerateMesh(ByVal quadraticElements As Boolean, ByVal model As ModelData) As Boolean
        'Calls the mesh generation routine in 2d entities. (The meshGeneration function is only in 2D entities as currently area entities are the only ones with anything to mesh.)

        For Each e2d In Entities2D
            e2d.GenerateMesh(model, quadraticElements)
        Next

        ' The flag is cleared only after every area has meshed. If one throws, it stays set. The
        ' result is always True.
        _MeshDirty = False
        Return True
    End Function
    Public Function PickByPoint(ByVal displayInfo As ViewSettings, ByVal X As Single, ByVal Y As Single, ByRef distance As Single) As IGeomEntity
        'Returns the entity closest to the camera that lies under a given X,Y point on the screen.
        '0D entities are picked within the pick radius, 1D and 2D entities by the projection of their triangles.

        'list of the distance from the camera to entities whose projection contains the X,Y point.
        Dim entityDictionary As New Dictionary(Of IGeomEntity, Single)

        'Find out the direction from the camera into the screen at the given X,Y point
        Dim vector = displayInfo.UnProjectPoint(X, Y, 0)
        Dim rayDirection = displayInfo.UnProjectNormal(New Vector3(0, 0, 1))

        'a list of all triangle coordinates and normals that we're going to find - we only need the coordinates.
        Dim vertexArray As New List(Of VertexPositionNormalColorTexture2)

        'localdistance is found for each triangle easch entity which the ray passes through.
        'Distance is the closest value of localDistance
        Dim localDistance As Single

        'Check 0d entities
        For Each e0d As IGeomEntity0D In Entities0D
            'Project the point onto the screen plane, and check whether it is inside the pick radius
            Dim screenSpacePoint = displayInfo.ProjectPoint(e0d.GlobalCoordinates.ToVector3)
            ' Squared distances are compared to avoid a square root. A pick radius of 5 means a
            ' screen offset of 3,4 gives 25, which is not less than 25, so the point is not
            ' picked.
            If CSng(((screenSpacePoint.X - X) ^ 2) + ((screenSpacePoint.Y - Y) ^ 2)) < (PointPickRadius ^ 2) Then
                'If so, add it to the dictionary. Notice that we are negating the normal distance so that closer to the camera is a larger number.
                entityDictionary(e0d) = -Vector3.Distance(vector, e0d.GlobalCoordinates.ToVector3)
            End If
        Next

        'Check 1d and 2d entities
        Dim EntitiesList = New List(Of IGeomEntity)
        For Each e In Entities1D
            EntitiesList.Add(e)
        Next
        For Each e In Entities2D
            EntitiesList.Add(e)
        Next
        For Each e As IGeomEntity In EntitiesList
            'Set up the triangle data to find a ray/mesh intersection
            Dim OldVertexArrayLength = vertexArray.Count
            e.MakeTriangles(vertexArray, Nothing, Nothing, Nothing, displayInfo, True)
            ' vertexArray keeps growing across entities, so this turns the vertex count before
            ' this entity into its first triangle index, which assumes three vertices per
            ' triangle. With 12 vertices already present, the test starts at triangle 4 and covers
            ' only this entity's triangles.
            Dim startingVertex = OldVertexArrayLength \ 3
            For i = startingVertex To (vertexArray.Count \ 3) - 1
                'Loop through triangles and find out whether the ray intersects any triangle.
                If RayTriangleIntersect(vector, rayDirection, vertexArray(i * 3 + 0).position, vertexArray(i * 3 + 1).position, vertexArray(i * 3 + 2).position, 0, 0, localDistance) Then
                    'If so, add the triangle's entity to the possible pick list
                    entityDictionary(e) = -localDistance
                    ' Only the first triangle hit is recorded for an entity, so its stored value
                    ' comes from that triangle rather than the nearest one.
                    Exit For
                End If
            Next
        Next

        'We have now checked all possible entities for which entity is closest to the camera. Loop through the possible results and pick the closest.
        distance = Single.MinValue
        Dim closestEntity As IGeomEntity = Nothing
        For Each candidateEntity In entityDictionary.Keys
            If entityDictionary(candidateEntity) > distance Then
                distance = entityDictionary(candidateEntity)
                closestEntity = candidateEntity
            End If
        Next
        Return closestEntity
    End Function
    Public Sub UnHighlightAll()
        ' GraphicsDirty is set inside the loop, so with no entities it keeps its previous value.
        For Each e In Entities()
            e.Highlighted = False
            GraphicsDirty = True
        Next
    End Sub
    Public Sub DeselectAll()
        For Each e In Entities()
            e.Selected = False
            GraphicsDirty = True
        Next
    End Sub
    Public Sub AddEntity(ByVal newEntity As IGeomEntity0D)
        Entities0D.Add(newEntity)
        newEntity.SetParent(Me)
        SetMeshDirty()
        GraphicsDirty = True
    End Sub
    Public Sub AddEntity(ByVal newEntity As IGeomEntity1D)
        Entities1D.Add(newEntity)
        newEntity.SetParent(Me)
        SetMeshDirty()
        GraphicsDirty = True
    End Sub
    Public Sub AddEntity(ByVal newEntity As IGeomEntity2D)
        Entities2D.Add(newEntity)
        newEntity.SetParent(Me)
        SetMeshDirty()
        GraphicsDirty = True
    End Sub
    Public Sub Move(ByVal displacement As VectorDouble)
        'Move all selected entities by a certain amount (displacement)

        'make a list of points to move, this avoids moving the same point twice.
        Dim pointList As New Dictionary(Of GeomPoint, Integer)
        For Each e In Entities()
            If e.Selected Then
                For Each p In e.Points()
                    pointList(p) = 0
                Next
            End If
        Next
        For Each p In pointList.Keys()
            p.Move(displacement)
        Next


        GraphicsDirty = True
    End Sub
    Public Sub SetMeshDirty()
        _MeshDirty = True
    End Sub
    Public ReadOnly Property MeshDirty As Boolean
        Get
            Return _MeshDirty
        End Get
    End Property
    Public Property GraphicsDirty As Boolean
        Get
            Return _GraphicsDirty
        End Get
        Set(ByVal value As Boolean)
            _GraphicsDirty = value
        End Set
    End Property
    Public Sub New()
    End Sub
    Public Sub New(ByVal points(,) As Double, ByVal edges(,) As Integer, ByVal arcAngles() As Double, ByVal areas() As Integer)
        'Construct geometry from matlab style inputs
        'points is a 2d array it has x, y and z columns, one row for each point
        'edges is a 2d array with 4 columns: first point, second point, third point (used for arcs), and meshsize. One row for each edge
        'arcAngles is a 1d array,One value for each edge, if there is no arc, then set to 0
        'areas is a 1d array, One value for each area, It contains the number of edges that form this area, 
        ' which is equivalent to the number of rows in the edges variable. The first value represents the 
        ' first n edges (used to generate the first area), the second value represents the next m edges 
        ' (used to generate the 2 area).

        'First import all the points
        Dim pointList As New List(Of GeomPoint)
        ' Row i becomes point i, and edges refer to points by these zero-based row indices.
        For i As Integer = 0 To points.GetUpperBound(0)
            pointList.Add(New GeomPoint(New VectorDouble(points(i, 0), points(i, 1), points(i, 2))))
        Next
        For Each p As GeomPoint In pointList
            AddEntity(p)
        Next

        'Create the lines
        Dim lineList As New List(Of IGeomEntity1D)

        'Create the lines (lines and arcs) 
        For i As Integer = 0 To edges.GetUpperBound(0)
            ' Only an exact zero makes a straight line, and the third point column is read only
            ' for arcs. arcAngles needs at least one entry per edge row.
            If arcAngles(i) = 0 Then
                lineList.Add(New GeomLine(pointList(edges(i, 0)), pointList(edges(i, 1)), edges(i, 3)))
            Else
                lineList.Add(New GeomArc(pointList(edges(i, 0)), pointList(edges(i, 1)), pointList(edges(i, 2)), arcAngles(i), edges(i, 3)))
            End If
        Next

        'And fix the topologies
        'THIS SHOULD BE DONE AFTER BASIC GEOMETRY HAS BEEN ADDED TO THE PROJECT!
        'DO THIS OUTSIDE OF THE GEOMETRY LINES CLASS

        'Add the lines to the project
        For Each e As IGeomEntity1D In lineList
            AddEntity(e)
        Next

        'Define areas
        Dim curEdge As Integer = 0
        ' Edges are consumed in row order. With areas = {4, 3}, area 0 takes edges 0 to 3 and area
        ' 1 takes edges 4 to 6. The counts must not sum to more than the edge rows, and any edges
        ' left over remain plain lines.
        For Areacounter As Integer = 0 To areas.GetUpperBound(0)
            Dim areaLines As New List(Of IGeomEntity1D)
            For curEdgeInArea As Integer = 0 To areas(Areacounter) - 1
                areaLines.Add(lineList(curEdge))
                curEdge += 1
            Next

            AddEntity(New GeomArea(areaLines))
        Next

    End Sub
End Class
