''' <summary>
''' Area bounded by 3 or 4 edges; any other edge count meshes nothing. Call SetParent before setting
''' Selected or Highlighted.
''' </summary>
Friend Class GeomArea
    Implements IGeomEntity2D
    Private Edges As New List(Of IGeomEntity1D)
    Private Parent As GeometryLines
    ''' <summary>
    ''' Edge order is kept: side n in SideMap is the nth edge. Each edge should end where the next
    ''' starts, or the blends below will not reproduce the edges.
    ''' </summary>
    Public Sub New(areaEdges As IEnumerable(Of IGeomEntity1D))
        For Each e In areaEdges
            Me.Edges.Add(e)
        Next
    End Sub
    Private _Highlighted As Boolean
    Public WriteOnly Property Highlighted As Boolean Implements IGeomEntity2D.Highlighted
        Set(value As Boolean)
            _Highlighted = value
            Parent.GraphicsDirty = True
        End Set
    End Property

    Public Sub MakeTriangles(coloredVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), pointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), selectedPointVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), pointHighlightVertices As IList(Of SlimDXCommon.VertexPositionNormalColorTexture2), display As ViewSettings, extraThick As Boolean) Implements IGeomEntity2D.MakeTriangles
    End Sub

    ''' <summary>
    ''' Edge point lists are joined without removing duplicates, so a corner listed by two edges
    ''' appears twice.
    ''' </summary>
    Public ReadOnly Property Points As IEnumerable(Of GeomPoint) Implements IGeomEntity2D.Points
        Get
            Dim result As New List(Of GeomPoint)
            For Each Edge In Me.Edges
                result.AddRange(Edge.Points)
            Next
            Return result
        End Get
    End Property

    Private _Selected As Boolean
    Public Property Selected As Boolean Implements IGeomEntity2D.Selected
        Get
            Return _Selected
        End Get
        Set(value As Boolean)
            _Selected = value
            Parent.GraphicsDirty = True
        End Set
    End Property

    Public Sub SetParent(lines As GeometryLines) Implements IGeomEntity2D.SetParent
        Parent = lines
    End Sub
    Public Sub GenerateMesh(ByVal model As ModelData, ByVal quadraticElements As Boolean) Implements IGeomEntity2D.GenerateMesh
        Select Case Me.Edges.Count
            Case 3
                Generate3SideMesh(model, quadraticElements)
            Case 4
                Generate4SideMesh(model, quadraticElements)
        End Select
    End Sub

    ''' <summary>
    ''' Bilinear blend with a fourth side shrunk to the point SideMap(1, 0). Row u = 0 collapses to
    ''' that apex, so the apex is added once and the loop starts at row 1. Within each row, nodes
    ''' run along v.
    ''' </summary>
    Public Sub Generate3SideMesh(ByVal model As ModelData, ByVal quadraticElements As Boolean)
        '     Create a parametrization of a triangle based on the shape functions of a TRI6 element.
        '
        '         S3 = SF2            Shape function 2 (TRI6)
        '          |\
        '          | \
        '         N5  N4
        '          |    \
        '          |     \
        '         S1--N6--S2
        '         SF3    SF1
        '
        '     We call N1..N6 the side reference edges
        '     We call S1..S3 the side mapped edges.
        '
        '     For a quad with both mapped and reference edges similarly defined

        Dim segstartU, segstartV As Integer
        Dim segmentsU, segmentsV As Integer
        Dim u, v As Double
        Dim uNodes As Integer
        Dim prevV As VectorDouble


        ' Element indices below assume the next added node is numbered baseNode + 1, the apex.
        Dim baseNode As Integer = model.NumNodes
        '      Only generate mid-side nodes for a quadratic mesh.
        If quadraticElements Then
            ' In quadratic mode the odd rows are mid-side rows.
            segmentsU = Me.SubdivisionsU * 2
        Else
            segmentsU = Me.SubdivisionsU
        End If

        ' SideMap is called for an edge with its index, and a parameter ranging 0-1.  We call this an edge local coordinate,
        ' c.f. segment global coordinate.

        prevV = Me.SideMap(1, 0)
        model.AddNode(prevV.X, prevV.Y, prevV.Z)

        ' Nodes
        ' =====

        ' Loop over U nodes skipping the first U
        For segstartU = 1 To segmentsU
            ' If quadratic elements are used only include mid-side nodes in every second row.
            ' The first Us second subdivision becomes a TRI6 with nodes all corners.  On the next
            ' U the second sub-division has two sub-segments so we need a mid-side node.

            If quadraticElements AndAlso (segstartU Mod 2) = 0 Then
                ' Odd rows get SubdivisionsV + 1 nodes and even rows get 2 * SubdivisionsV + 1.
                ' For example, SubdivisionsU = 2 and SubdivisionsV = 3 give 1 + 4 + 7 + 4 + 7 = 23
                ' nodes.
                segmentsV = Me.SubdivisionsV * 2
            Else
                segmentsV = Me.SubdivisionsV
            End If
            For segstartV = 0 To segmentsV
                ' / is floating division, so u and v cover 0 to 1 without truncation.
                u = segstartU / segmentsU
                v = segstartV / segmentsV


                prevV = New VectorDouble
                ' Side 1
                prevV = prevV.Plus(Me.SideMap(1, u).Times(1 - v))
                ' Side 2
                prevV = prevV.Plus(Me.SideMap(2, v).Times(u))
                ' Side 3
                prevV = prevV.Plus(Me.SideMap(3, 1 - u).Times(v))
                ' Side 1
                prevV = prevV.Plus(Me.SideMap(1, 0).Times(1 - u))
                ' With chained edges the sum reduces to SideMap(1, u) at v = 0, SideMap(2, v) at u
                ' = 1 and SideMap(3, 1 - u) at v = 1.
                prevV = prevV.Plus(Me.SideMap(1, 0).Times(-(1 - u) * (1 - v)))
                ' Side 2
                prevV = prevV.Plus(Me.SideMap(2, 0).Times(-u * (1 - v)))
                ' Side 3
                prevV = prevV.Plus(Me.SideMap(3, 0).Times(-u * v))
                ' Side 1
                prevV = prevV.Plus(Me.SideMap(1, 0).Times(-(1 - u) * v))


                model.AddNode(prevV.X, prevV.Y, prevV.Z)

            Next segstartV
        Next segstartU


        ' Elements
        ' ========

        ' The first row is TRI3 elements, other rows are QUAD4, QUAD8 elements
        ' On the +Y side of the first U for quadratic elements we have SubdivisionsV TRI6 elements.
        ' After that they QUAD8.  These lie above the mid-side row.

        ' Loop over V elements in first U segment.
        uNodes = SubdivisionsV + 1
        ' TRI6 order is corner, mid, corner, mid, corner, mid: the apex, row-1 node segstartV - 1,
        ' row-2 nodes 2 * segstartV - 2 to 2 * segstartV, then row-1 node segstartV.
        For segstartV = 1 To SubdivisionsV
            If quadraticElements Then
                model.AddElement(ShapeType.TRI6, {baseNode + 1,
                                                baseNode + 1 + segstartV,
                                                baseNode + uNodes + 1 + 2 * segstartV - 1,
                                                baseNode + uNodes + 1 + 2 * segstartV,
                                                baseNode + uNodes + 1 + 2 * segstartV + 1,
                                                baseNode + 1 + segstartV + 1})
            Else
                ' The apex plus two neighbouring row-1 nodes.
                model.AddElement(ShapeType.TRI3, {baseNode + 1,
                                                baseNode + 1 + segstartV,
                                                baseNode + 1 + segstartV + 1})
            End If
        Next segstartV


        ' The first element row is triangles, so quads fill the remaining SubdivisionsU - 1 rows,
        ' and none when SubdivisionsU is 1. The quadratic offset skips the apex and the row-1
        ' mid-side nodes.
        If quadraticElements Then
            MakeQuadElements(SubdivisionsU - 1, SubdivisionsV, quadraticElements, baseNode + 2 + SubdivisionsV, model)
        Else
            MakeQuadElements(SubdivisionsU - 1, SubdivisionsV, quadraticElements, baseNode + 1, model)
        End If
    End Sub

    ''' <summary>
    ''' offset is the node number just before the first node of the starting row. Quadratic rows
    ''' repeat every 3 * nV + 2 nodes (2 * nV + 1 corner-row nodes, then nV + 1 mid-row nodes), e.g.
    ''' 8 for nV = 2. Both element types share one winding, and QUAD8 alternates corners and
    ''' mid-sides.
    ''' </summary>
    Private Sub MakeQuadElements(nU As Integer, nV As Integer, quadraticElements As Boolean, offset As Integer, model As ModelData)
        ' Elements in the rest of the mesh
        ' Starting with element number nU+1
        For segstartU = 1 To nU
            For segstartV = 1 To nV
                If quadraticElements Then
                    model.AddElement(ShapeType.QUAD8, {offset + (segstartU - 1) * (nV * 3 + 2) + segstartV * 2 - 1,
                                                     offset + (segstartU - 1) * (nV * 3 + 2) + (nV * 2 + 1) + segstartV,
                                                     offset + segstartU * (nV * 3 + 2) + 2 * segstartV - 1,
                                                     offset + segstartU * (nV * 3 + 2) + segstartV * 2,
                                                     offset + segstartU * (nV * 3 + 2) + 2 * segstartV + 1,
                                                     offset + (segstartU - 1) * (nV * 3 + 2) + (nV * 2 + 1) + segstartV + 1,
                                                     offset + (segstartU - 1) * (nV * 3 + 2) + segstartV * 2 + 1,
                                                     offset + (segstartU - 1) * (nV * 3 + 2) + segstartV * 2})
                Else
                    model.AddElement(ShapeType.QUAD4, {offset + (segstartU - 1) * (nV + 1) + segstartV,
                                                     offset + segstartU * (nV + 1) + segstartV,
                                                     offset + segstartU * (nV + 1) + segstartV + 1,
                                                     offset + (segstartU - 1) * (nV + 1) + segstartV + 1})
                End If
            Next segstartV
        Next segstartU
    End Sub

    Public Sub Generate4SideMesh(ByVal model As ModelData, ByVal quadraticElements As Boolean)
        Dim baseNode As Integer

        Dim segstartU, segstartV As Integer
        Dim segmentsU, segmentsV As Integer
        Dim u, v, p As Double
        Dim ue(), ve(), un(), vn() As Double
        Dim realNode As VectorDouble


        ' Record the base node number (in the current simulation) for this surface
        baseNode = model.NumNodes

        ' Only generate mid-side nodes for a quadratic mesh.
        If quadraticElements Then
            ' Both directions are doubled; odd-odd positions are skipped below.
            segmentsU = Me.SubdivisionsU * 2
            segmentsV = Me.SubdivisionsV * 2
        Else
            segmentsU = Me.SubdivisionsU
            segmentsV = Me.SubdivisionsV
        End If

        '      Get global coordinates of edges

        '   SideMap is called for an edge with its index, and a parameter ranging 0-1.  We call this an edge local coordinate,
        '   c.f. segment global coordinate.

        '   The segmentation of each edge is defined in its own edge local coordinate system that matches the parametrization
        '   used in SideMap.  i.e. a uniform segmentation of the edge is just a set of evenly spaced u or v locations.


        ReDim ue(segmentsU)   'East U
        ReDim ve(segmentsV)   'East V
        ReDim un(segmentsU)   'North U
        ReDim vn(segmentsV)   'North V


        ' un and ue are u stations on side 1 (v = 0) and side 3 (v = 1); vn and ve are v stations
        ' on side 4 (u = 0) and side 2 (u = 1). Uniform spacing makes each pair equal.
        For segstartU = 0 To segmentsU
            un(segstartU) = segstartU / CDbl(segmentsU)
            ue(segstartU) = segstartU / CDbl(segmentsU)
        Next
        For segstartV = 0 To segmentsV
            vn(segstartV) = segstartV / CDbl(segmentsV)
            ve(segstartV) = segstartV / CDbl(segmentsV)
        Next

        '     Use a graded parametrization based on the smallest segment.
        '     This calculates the sum of all the points after the first and
        '     distributes them along each edge.

        If CommonCode.ExtraPlateMeshes Then
            ' Triangular number n(n + 1) / 2, so un(k) = k(k + 1) / 2 / p and segment lengths grow
            ' 1, 2, 3 and so on. For n = 4, p = 10 and un = 0, 0.1, 0.3, 0.6, 1.
            p = segmentsU / 2 * (segmentsU + 1)

            Dim i As Integer
            Dim j As Integer
            j = 0
            For segstartU = 0 To segmentsU
                un(segstartU) = j / p
                i += 1
                j += i
            Next segstartU

            For segstartU = 0 To segmentsU
                ' Mirror of un, fine at the far end: for n = 4, ue = 0, 0.4, 0.7, 0.9, 1.
                ue(segstartU) = 1 - un(segmentsU - segstartU)
            Next segstartU
            p = segmentsV / 2 * (segmentsV + 1)
            For segstartV = 0 To segmentsV
                vn(segstartV) = segstartV * (segstartV + 1) / 2 / p
                ve(segstartV) = 1 - (segmentsV - segstartV) * (segmentsV - segstartV + 1) / 2 / p
            Next
        End If

        ' Nodes
        ' =====
        For segstartU = 0 To segmentsU
            For segstartV = 0 To segmentsV
                ' Skipping odd-odd positions leaves SubdivisionsV + 1 nodes in each mid row, the
                ' stride MakeQuadElements expects.
                If Not (quadraticElements And (segstartU Mod 2 = 1) And (segstartV Mod 2 = 1)) Then


                    Dim Aij, Bij, Cij, Dij As Double

                    ' Shortened notation

                    Aij = vn(segstartV)
                    Bij = ve(segstartV) - vn(segstartV)
                    Cij = un(segstartU)
                    Dij = ue(segstartU) - un(segstartU)

                    ' Intersection of u = C + D * v with v = A + B * u, so u moves from un on side
                    ' 1 to ue on side 3. Ungraded, B = D = 0 gives u = un and v = vn. Graded with
                    ' n = 4 and k = 1, u runs from 0.1 to 0.4.
                    u = (Dij * Aij + Cij) / (1 - Dij * Bij)

                    v = (Bij * Cij + Aij) / (1 - Bij * Dij)


                    realNode = New VectorDouble

                    realNode = realNode.Plus(Me.SideMap(1, u).Times(1 - v))
                    '      Interior point using the standard bilinear mapping.
                    realNode = realNode.Plus(Me.SideMap(2, v).Times(u))
                    realNode = realNode.Plus(Me.SideMap(3, 1 - u).Times(v))
                    realNode = realNode.Plus(Me.SideMap(4, 1 - v).Times(1 - u))
                    '      Subtract mapped edges at the surface ends of the other edges
                    '      to restore linear edge sides.

                    realNode = realNode.Plus(Me.SideMap(1, 0).Times(-(1 - u) * (1 - v)))
                    realNode = realNode.Plus(Me.SideMap(2, 0).Times(-u * (1 - v)))
                    realNode = realNode.Plus(Me.SideMap(3, 0).Times(-u * v))
                    realNode = realNode.Plus(Me.SideMap(4, 0).Times(-(1 - u) * v))

                    model.AddNode(realNode.X, realNode.Y, realNode.Z)
                End If
            Next segstartV
        Next segstartU

        ' Nodes start at baseNode + 1, so baseNode is the offset.
        MakeQuadElements(SubdivisionsU, SubdivisionsV, quadraticElements, baseNode, model)

    End Sub
    ''' <summary>
    ''' sideId is 1-based; fraction runs from 0 to 1 along that edge.
    ''' </summary>
    Private Function SideMap(ByVal sideId As Integer, ByVal fraction As Double) As VectorDouble

        Return Me.Edges(sideId - 1).GlobalCoordinatesAt(fraction)

    End Function

    ''' <summary>
    ''' One count serves both U edges, taking the larger and at least 1.
    ''' </summary>
    Private Function SubdivisionsU() As Integer
        ' The minimum sensible nodes is 2.  One at each end!
        Return Math.Max(Math.Max(Me.Edges.Item(0).MeshSubDivisions, Me.Edges.Item(2).MeshSubDivisions), 1)
    End Function

    ''' <summary>
    ''' A triangle has one V edge; a quad takes the larger of its two.
    ''' </summary>
    Private Function SubdivisionsV() As Integer
        ' The minimum sensible nodes is 2.  One at each end!
        Select Case Me.Edges.Count
            Case 3
                Return Math.Max(Me.Edges.Item(1).MeshSubDivisions, 1)
            Case 4
                Return Math.Max(Math.Max(Me.Edges.Item(1).MeshSubDivisions, Me.Edges.Item(3).MeshSubDivisions), 1)

        End Select
    End Function
End Class
