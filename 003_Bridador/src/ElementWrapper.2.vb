''' <summary>
''' ElementWrapper: faces, node topology, lengths and areas, Jacobians and integration.
''' </summary>
Partial Friend Class ElementWrapper

#Region "Faces"
    Public Function Face(ByVal faceId As Integer) As FaceWrapper
        Return New FaceWrapper(Me, faceId)
    End Function

    ''' <summary>The valid face ids; triangles skip 4.</summary>
    Public Function FaceIDs() As Integer()
        Return actualElement.FaceIDs()
    End Function

    Public Function FaceShape(ByVal faceId As Integer) As FaceShapeType
        Return actualElement.FaceShape(faceId)
    End Function

    ''' <summary>Local node at a face position (corner or midside); 0 pads short rows.</summary>
    Public Function FaceAnyNode(ByVal faceNode As Integer, ByVal faceId As Integer) As Integer
        Return actualElement.FaceAnyNode(faceNode, faceId)
    End Function

    Public Function NumFaceNodes(ByVal faceId As Integer) As Integer
        Return actualElement.NumFaceNodes(faceId)
    End Function

    Public Function NumFaceCornerNodes(ByVal faceId As Integer) As Integer
        Select Case FaceShape(faceId)
            Case FaceShapeType.Point : Return 1
            Case FaceShapeType.Line2, FaceShapeType.Line3 : Return 2
            Case FaceShapeType.Tri3, FaceShapeType.Tri6 : Return 3
            Case FaceShapeType.Quad4, FaceShapeType.Quad8 : Return 4
        End Select
        Return 0
    End Function

    Public Function NumFaceMidNodes(ByVal faceId As Integer) As Integer
        Select Case FaceShape(faceId)
            Case FaceShapeType.Line3 : Return 1
            Case FaceShapeType.Tri6 : Return 3
            Case FaceShapeType.Quad8 : Return 4
        End Select
        Return 0
    End Function

    Private Shared Function IsQuadraticFace(ByVal shape As FaceShapeType) As Boolean
        Return shape = FaceShapeType.Line3 Or shape = FaceShapeType.Tri6 Or shape = FaceShapeType.Quad8
    End Function

    ''' <summary>
    ''' Local node of a face corner (1 to NumFaceCornerNodes). Quadratic face rows alternate corner
    ''' and midside nodes, so corner c sits at position 2c - 1.
    ''' </summary>
    Public Function FaceCornerNode(ByVal cornerNo As Integer, ByVal faceId As Integer) As Integer
        If IsQuadraticFace(FaceShape(faceId)) Then Return FaceAnyNode(2 * cornerNo - 1, faceId)
        Return FaceAnyNode(cornerNo, faceId)
    End Function

    ''' <summary>
    ''' Local node of the face's midside node number midNo, the one after corner midNo; 0 on linear
    ''' faces.
    ''' </summary>
    Public Function FaceMidsideNode(ByVal midNo As Integer, ByVal faceId As Integer) As Integer
        If Not IsQuadraticFace(FaceShape(faceId)) Then Return 0
        Return FaceAnyNode(2 * midNo, faceId)
    End Function

    ''' <summary>
    ''' True for faces with an area defined by their nodes: surfaces of solids and shells, and the
    ''' edges of plane elements in 2D and axisymmetric models, which take the thickness or the
    ''' circumference.
    ''' </summary>
    Public Function IsAreaFace(ByVal faceId As Integer) As Boolean
        Select Case FaceShape(faceId)
            Case FaceShapeType.Tri3, FaceShapeType.Tri6, FaceShapeType.Quad4, FaceShapeType.Quad8
                Return True
            Case FaceShapeType.Line2, FaceShapeType.Line3
                Return IsFlat() AndAlso model IsNot Nothing AndAlso Not Is3DAnalysis(model.AnalysisType)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The face across the element from faceId: the other end of a line, the other side of a flat
    ''' element or the opposite edge of a quad, the other end of a wedge, the opposite side of a
    ''' brick. 0 when the face has no opposite (tets, pyramids, wedge sides, triangle edges).
    ''' </summary>
    Public Function OppositeFace(ByVal faceId As Integer) As Integer
        Select Case Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                Select Case faceId
                    Case 2 : Return 3
                    Case 3 : Return 2
                End Select
            Case ShapeType.TRI3, ShapeType.TRI6
                Select Case faceId
                    Case 5 : Return 6
                    Case 6 : Return 5
                End Select
            Case ShapeType.QUAD4, ShapeType.QUAD8
                Select Case faceId
                    Case 1 : Return 3
                    Case 2 : Return 4
                    Case 3 : Return 1
                    Case 4 : Return 2
                    Case 5 : Return 6
                    Case 6 : Return 5
                End Select
            Case ShapeType.WEDGE6, ShapeType.WEDGE15
                Select Case faceId
                    Case 1 : Return 2
                    Case 2 : Return 1
                End Select
            Case ShapeType.HEX8, ShapeType.HEX20
                Select Case faceId
                    Case 1 : Return 2
                    Case 2 : Return 1
                    Case 3 : Return 5
                    Case 4 : Return 6
                    Case 5 : Return 3
                    Case 6 : Return 4
                End Select
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Unit tangent of a line face at one of its local nodes, in the direction of increasing R
    ''' (from the face's first node towards its last), from the mesh coordinates.
    ''' </summary>
    Public Function FaceTangentAtNode(ByVal faceId As Integer, ByVal localNode As Integer) As VectorDouble
        Dim faceShapeAsElement As ShapeType = If(FaceShape(faceId) = FaceShapeType.Line3, ShapeType.LINE3, ShapeType.LINE2)
        Dim numNodes As Integer = NumFaceNodes(faceId)
        Dim faceNode As Integer = 0
        For k As Integer = 1 To numNodes
            If FaceAnyNode(k, faceId) = localNode Then faceNode = k
        Next
        If faceNode = 0 Then Throw New Exception("E561204")
        Dim NR(3) As Double
        ShapeFunctionDerivatives(Node_R(faceShapeAsElement, faceNode), 0, 0, NR, Nothing, Nothing, faceShapeAsElement)
        Dim tangent As New VectorDouble()
        For k As Integer = 1 To numNodes
            tangent = tangent.Plus(GetCoordinatesNonDeformed(FaceAnyNode(k, faceId), Nothing).Times(NR(k)))
        Next
        Return tangent.Normalized()
    End Function
#End Region

#Region "Node topology"
    ''' <summary>
    ''' Edges of each shape as {corner, midside, corner}; linear shapes have 0 for the midside.
    ''' Midside numbering follows the face tables of ElementImplementation.
    ''' </summary>
    Private Shared Function Edges(ByVal shape As ShapeType) As Integer(,)
        Select Case shape
            Case ShapeType.LINE2 : Return {{1, 0, 2}}
            Case ShapeType.LINE3 : Return {{1, 2, 3}}
            Case ShapeType.TRI3 : Return {{1, 0, 2}, {2, 0, 3}, {3, 0, 1}}
            Case ShapeType.TRI6 : Return {{1, 2, 3}, {3, 4, 5}, {5, 6, 1}}
            Case ShapeType.QUAD4 : Return {{1, 0, 2}, {2, 0, 3}, {3, 0, 4}, {4, 0, 1}}
            Case ShapeType.QUAD8 : Return {{1, 2, 3}, {3, 4, 5}, {5, 6, 7}, {7, 8, 1}}
            Case ShapeType.TET4 : Return {{1, 0, 2}, {2, 0, 3}, {1, 0, 3}, {1, 0, 4}, {2, 0, 4}, {3, 0, 4}}
            Case ShapeType.TET10 : Return {{1, 5, 2}, {2, 6, 3}, {1, 7, 3}, {1, 8, 4}, {2, 9, 4}, {3, 10, 4}}
            Case ShapeType.PYR5 : Return {{1, 0, 2}, {2, 0, 3}, {3, 0, 4}, {4, 0, 1}, {1, 0, 5}, {2, 0, 5}, {3, 0, 5}, {4, 0, 5}}
            Case ShapeType.PYR13 : Return {{1, 6, 2}, {2, 7, 3}, {3, 8, 4}, {4, 9, 1}, {1, 10, 5}, {2, 11, 5}, {3, 12, 5}, {4, 13, 5}}
            Case ShapeType.WEDGE6 : Return {{1, 0, 2}, {2, 0, 3}, {3, 0, 1}, {1, 0, 4}, {2, 0, 5}, {3, 0, 6}, {4, 0, 5}, {5, 0, 6}, {6, 0, 4}}
            Case ShapeType.WEDGE15 : Return {{1, 7, 2}, {2, 8, 3}, {3, 9, 1}, {1, 10, 4}, {2, 11, 5}, {3, 12, 6}, {4, 13, 5}, {5, 14, 6}, {6, 15, 4}}
            Case ShapeType.HEX8 : Return {{1, 0, 2}, {2, 0, 3}, {3, 0, 4}, {4, 0, 1}, {1, 0, 5}, {2, 0, 6}, {3, 0, 7}, {4, 0, 8}, {5, 0, 6}, {6, 0, 7}, {7, 0, 8}, {8, 0, 5}}
            Case ShapeType.HEX20 : Return {{1, 9, 2}, {2, 10, 3}, {3, 11, 4}, {4, 12, 1}, {1, 13, 5}, {2, 14, 6}, {3, 15, 7}, {4, 16, 8}, {5, 17, 6}, {6, 18, 7}, {7, 19, 8}, {8, 20, 5}}
        End Select
        Return New Integer(-1, 2) {}
    End Function

    ''' <summary>The shape with the same corners and no midside nodes.</summary>
    Public Shared Function LinearEquiv(ByVal shape As ShapeType) As ShapeType
        Select Case shape
            Case ShapeType.LINE3 : Return ShapeType.LINE2
            Case ShapeType.TRI6 : Return ShapeType.TRI3
            Case ShapeType.QUAD8 : Return ShapeType.QUAD4
            Case ShapeType.TET10 : Return ShapeType.TET4
            Case ShapeType.PYR13 : Return ShapeType.PYR5
            Case ShapeType.WEDGE15 : Return ShapeType.WEDGE6
            Case ShapeType.HEX20 : Return ShapeType.HEX8
        End Select
        Return shape
    End Function

    ''' <summary>
    ''' Local node of corner cornerNo (numbered as in the linear shape). Quadratic lines, triangles
    ''' and quads alternate corners and midside nodes, so their corners are the odd nodes; the other
    ''' shapes number their corners first.
    ''' </summary>
    Public Shared Function QuadraticNode(ByVal shape As ShapeType, ByVal cornerNo As Integer) As Integer
        Select Case shape
            Case ShapeType.LINE3, ShapeType.TRI6, ShapeType.QUAD8
                Return 2 * cornerNo - 1
        End Select
        Return cornerNo
    End Function

    Public Function QuadraticNode(ByVal cornerNo As Integer) As Integer
        Return QuadraticNode(Shape, cornerNo)
    End Function

    Public Shared Function IsCorner(ByVal shape As ShapeType, ByVal localNode As Integer) As Boolean
        Select Case shape
            Case ShapeType.LINE3, ShapeType.TRI6, ShapeType.QUAD8
                Return localNode Mod 2 = 1
        End Select
        Return localNode >= 1 AndAlso localNode <= ElementImplementation.EType(LinearEquiv(shape))
    End Function

    Public Function IsCorner(ByVal localNode As Integer) As Boolean
        Return IsCorner(Shape, localNode)
    End Function

    ''' <summary>
    ''' Local node of the midside node on the edge between two local corner nodes, in either order;
    ''' 0 when they share no edge or the edge has no midside node.
    ''' </summary>
    Public Shared Function MidsideNodeBetween(ByVal shape As ShapeType, ByVal localNode1 As Integer, ByVal localNode2 As Integer) As Integer
        Dim edge As Integer(,) = Edges(shape)
        For k As Integer = 0 To edge.GetUpperBound(0)
            If (edge(k, 0) = localNode1 And edge(k, 2) = localNode2) Or (edge(k, 0) = localNode2 And edge(k, 2) = localNode1) Then
                Return edge(k, 1)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' For a midside node, gives the local corner nodes at the ends of its edge and returns True;
    ''' returns False for corner nodes.
    ''' </summary>
    Public Function CornerNodesOfMidsideNode(ByVal localNode As Integer, ByRef cornerNode1 As Integer, ByRef cornerNode2 As Integer) As Boolean
        Dim edge As Integer(,) = Edges(Shape)
        For k As Integer = 0 To edge.GetUpperBound(0)
            If edge(k, 1) <> 0 AndAlso edge(k, 1) = localNode Then
                cornerNode1 = edge(k, 0)
                cornerNode2 = edge(k, 2)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Local nodes joined to localNode by an element edge: for a corner, the next node along each
    ''' of its edges (the midside node on quadratic shapes); for a midside node, its two corners.
    ''' </summary>
    Public Shared Function NeighborNodes(ByVal shape As ShapeType, ByVal localNode As Integer) As Integer()
        Dim result As New List(Of Integer)
        Dim edge As Integer(,) = Edges(shape)
        For k As Integer = 0 To edge.GetUpperBound(0)
            Dim mid As Integer = edge(k, 1)
            If mid = localNode Then
                result.Add(edge(k, 0))
                result.Add(edge(k, 2))
            ElseIf edge(k, 0) = localNode Then
                result.Add(If(mid <> 0, mid, edge(k, 2)))
            ElseIf edge(k, 2) = localNode Then
                result.Add(If(mid <> 0, mid, edge(k, 0)))
            End If
        Next
        Return result.Distinct().ToArray()
    End Function

    ''' <summary>True when two local nodes use the same global node.</summary>
    Public Function Collapsed() As Boolean
        For n1 As Integer = 1 To EType - 1
            For n2 As Integer = n1 + 1 To EType
                If Node(n1) = Node(n2) Then Return True
            Next
        Next
        Return False
    End Function
#End Region

#Region "Lengths and areas"
    ''' <summary>
    ''' Length of a line element through its nodes (LINE3 as two straight segments through the
    ''' midside node).
    ''' </summary>
    Public Function Length(ByVal coordinates As VectorDouble()) As Double
        Select Case Shape
            Case ShapeType.LINE2
                Return coordinates(2).DistanceFrom(coordinates(1))
            Case ShapeType.LINE3
                Return coordinates(2).DistanceFrom(coordinates(1)) + coordinates(3).DistanceFrom(coordinates(2))
            Case Else
                Throw New Exception("E572252")
        End Select
    End Function

    ''' <summary>Length including the pose's node offsets.</summary>
    Public Function Length(ByVal pose As ElementPose) As Double
        Return Length(GetAllCoordinatesNonDeformed(pose))
    End Function

    Public Function LengthNonOffset() As Double
        Return Length(GetAllCoordinatesNonDeformed(Nothing))
    End Function

    Public Function ZeroLength() As Boolean
        Return IsLine() AndAlso LengthNonOffset() = 0
    End Function

    ''' <summary>The largest distance between two corner nodes.</summary>
    Public Function LinearSize() As Double
        Dim coordinates As VectorDouble() = GetAllCoordinatesNonDeformed(Nothing)
        Dim result As Double = 0
        For n1 As Integer = 1 To EType
            If Not IsCorner(n1) Then Continue For
            For n2 As Integer = n1 + 1 To EType
                If IsCorner(n2) Then result = Math.Max(result, coordinates(n1).DistanceFrom(coordinates(n2)))
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Thickness of the edges (line faces) of flat elements: the material thickness, or 1 in 2D
    ''' acoustics where areas are per unit thickness. Other faces return 0.
    ''' </summary>
    Public Function ThicknessOfEdge1Dor2D(ByVal faceId As Integer) As Double
        If Not IsFlat() Then Return 0
        If FaceShape(faceId) <> FaceShapeType.Line2 And FaceShape(faceId) <> FaceShapeType.Line3 Then Return 0
        If model IsNot Nothing AndAlso model.AnalysisType = AnalysisTypeType.HelmholtzAcoustic2D Then Return 1.0
        Return MaterialNeverNone().CalcProp(MaterialProp.Thickness)
    End Function

    ''' <summary>
    ''' Area of a face. Line ends take the cross-section area and a line itself its perimeter times
    ''' its length; edges of flat elements take length times thickness (in axisymmetric models the
    ''' surface swept around the axis); surfaces are integrated. coordinates are by local node and
    ''' default to the mesh coordinates with the pose's offsets.
    ''' </summary>
    Public Function AreaOfFace(ByVal faceId As Integer, ByVal pose As ElementPose, Optional ByVal coordinates As VectorDouble() = Nothing) As Double
        If coordinates Is Nothing Then coordinates = GetAllCoordinatesNonDeformed(pose)
        Select Case FaceShape(faceId)
            Case FaceShapeType.Point
                Return MaterialNeverNone().CalcProp(MaterialProp.Area)
            Case FaceShapeType.Line2, FaceShapeType.Line3
                If IsLine() Then
                    Return Length(coordinates) * MaterialNeverNone().CalcProp(MaterialProp.Perimeter)
                End If
                If model IsNot Nothing AndAlso IsAxisymmetricAnalysis(model.AnalysisType) Then
                    Return EdgeIntegral(faceId, coordinates, True)
                End If
                Return EdgeIntegral(faceId, coordinates, False) * ThicknessOfEdge1Dor2D(faceId)
            Case FaceShapeType.Tri3, FaceShapeType.Tri6, FaceShapeType.Quad4, FaceShapeType.Quad8
                Return SurfaceArea(faceId, coordinates)
        End Select
        Return 0
    End Function

    ''' <summary>Length of a line face, or with sweep the area it sweeps around the Y axis (2πx dl).</summary>
    Private Function EdgeIntegral(ByVal faceId As Integer, ByVal coordinates As VectorDouble(), ByVal sweep As Boolean) As Double
        Dim lineShape As ShapeType = If(FaceShape(faceId) = FaceShapeType.Line3, ShapeType.LINE3, ShapeType.LINE2)
        Dim numNodes As Integer = NumFaceNodes(faceId)
        Dim points As IIntegrationPoints = IntegrationPointsLine3.GetInstance()
        Dim result As Double = 0
        Dim N(3), NR(3) As Double
        For p As Integer = 1 To points.NumPoints
            ShapeFunctions(points.R(p), 0, 0, N, lineShape)
            ShapeFunctionDerivatives(points.R(p), 0, 0, NR, Nothing, Nothing, lineShape)
            Dim tangent As New VectorDouble()
            Dim position As New VectorDouble()
            For k As Integer = 1 To numNodes
                Dim c As VectorDouble = coordinates(FaceAnyNode(k, faceId))
                tangent = tangent.Plus(c.Times(NR(k)))
                position = position.Plus(c.Times(N(k)))
            Next
            Dim factor As Double = If(sweep, 2 * Math.PI * position.X, 1.0)
            result += points.Weight(p) * tangent.Magnitude() * factor
        Next
        Return result
    End Function

    Private Function SurfaceArea(ByVal faceId As Integer, ByVal coordinates As VectorDouble()) As Double
        Dim faceElementShape As ShapeType
        Dim points As IIntegrationPoints
        Select Case FaceShape(faceId)
            Case FaceShapeType.Tri3 : faceElementShape = ShapeType.TRI3 : points = IntegrationPointsTri3.GetInstance()
            Case FaceShapeType.Tri6 : faceElementShape = ShapeType.TRI6 : points = IntegrationPointsTri7.GetInstance()
            Case FaceShapeType.Quad4 : faceElementShape = ShapeType.QUAD4 : points = IntegrationPointsQuad4.GetInstance()
            Case Else : faceElementShape = ShapeType.QUAD8 : points = IntegrationPointsQuad9.GetInstance()
        End Select
        Dim numNodes As Integer = NumFaceNodes(faceId)
        Dim NR(8), NS(8) As Double
        Dim result As Double = 0
        For p As Integer = 1 To points.NumPoints
            ShapeFunctionDerivatives(points.R(p), points.S(p), 0, NR, NS, Nothing, faceElementShape)
            Dim u As New VectorDouble()
            Dim v As New VectorDouble()
            For k As Integer = 1 To numNodes
                Dim c As VectorDouble = coordinates(FaceAnyNode(k, faceId))
                u = u.Plus(c.Times(NR(k)))
                v = v.Plus(c.Times(NS(k)))
            Next
            result += points.Weight(p) * u.Cross(v).Magnitude()
        Next
        Return result
    End Function
#End Region

#Region "Jacobians and integration"
    ''' <summary>
    ''' The integration rule for this shape. reduced and extended pick the lower or higher rule
    ''' where the shape has one, as GaussWeight and GP_R do.
    ''' </summary>
    Public Function IntegrationPoints(ByVal reduced As Boolean, ByVal extended As Boolean) As IIntegrationPoints
        Select Case Shape
            Case ShapeType.LINE2 : Return If(extended, IntegrationPointsLine3.GetInstance(), IntegrationPointsLine2.GetInstance())
            Case ShapeType.LINE3 : Return IntegrationPointsLine3.GetInstance()
            Case ShapeType.TRI3 : Return If(extended, IntegrationPointsTri4.GetInstance(), IntegrationPointsTri1.GetInstance())
            Case ShapeType.TRI6 : Return If(reduced, IntegrationPointsTri4.GetInstance(), IntegrationPointsTri7.GetInstance())
            Case ShapeType.QUAD4 : Return If(reduced, IntegrationPointsQuad1.GetInstance(), IntegrationPointsQuad4.GetInstance())
            Case ShapeType.QUAD8 : Return If(reduced, IntegrationPointsQuad4.GetInstance(), IntegrationPointsQuad9.GetInstance())
            Case ShapeType.TET4 : Return If(extended, IntegrationPointsTet5.GetInstance(), IntegrationPointsTet1.GetInstance())
            Case ShapeType.TET10 : Return If(extended, IntegrationPointsTet14.GetInstance(), IntegrationPointsTet5.GetInstance())
            Case ShapeType.PYR5 : Return IntegrationPointsPyr8.GetInstance()
            Case ShapeType.PYR13 : Return IntegrationPointsPyr27.GetInstance()
            Case ShapeType.WEDGE6 : Return IntegrationPointsWedge9.GetInstance()
            Case ShapeType.WEDGE15 : Return IntegrationPointsWedge18.GetInstance()
            Case ShapeType.HEX8 : Return IntegrationPointsHex8.GetInstance()
            Case ShapeType.HEX20 : Return IntegrationPointsHex27.GetInstance()
        End Select
        Throw New Exception("E355121")
    End Function

    ''' <summary>
    ''' Inverse of the Jacobian J(i,j) = Σ dN/dξi · x_j at one point, in 3, 2 (X and Y only) or 1
    ''' (along the line) dimensions. jacobian and determinant receive J and det J. Returns Nothing
    ''' when J is singular. coordinates default to the mesh coordinates.
    ''' </summary>
    Public Function InverseJacobian(ByVal dimensions As Integer, ByVal NR() As Double, ByVal NS() As Double, ByVal NT() As Double,
                                    ByVal coordinates As VectorDouble(), Optional ByRef jacobian As LittleMatrix = Nothing,
                                    Optional ByRef determinant As Double = 0) As LittleMatrix
        If coordinates Is Nothing Then coordinates = GetAllCoordinatesNonDeformed(Nothing)
        jacobian = New LittleMatrix(dimensions, dimensions)
        Select Case dimensions
            Case 3
                For k As Integer = 1 To EType
                    Dim c As VectorDouble = coordinates(k)
                    jacobian(1, 1) += NR(k) * c.X : jacobian(1, 2) += NR(k) * c.Y : jacobian(1, 3) += NR(k) * c.Z
                    jacobian(2, 1) += NS(k) * c.X : jacobian(2, 2) += NS(k) * c.Y : jacobian(2, 3) += NS(k) * c.Z
                    jacobian(3, 1) += NT(k) * c.X : jacobian(3, 2) += NT(k) * c.Y : jacobian(3, 3) += NT(k) * c.Z
                Next
            Case 2
                For k As Integer = 1 To EType
                    Dim c As VectorDouble = coordinates(k)
                    jacobian(1, 1) += NR(k) * c.X : jacobian(1, 2) += NR(k) * c.Y
                    jacobian(2, 1) += NS(k) * c.X : jacobian(2, 2) += NS(k) * c.Y
                Next
            Case 1
                Dim tangent As New VectorDouble()
                For k As Integer = 1 To EType
                    tangent = tangent.Plus(coordinates(k).Times(NR(k)))
                Next
                jacobian(1, 1) = tangent.Magnitude()
            Case Else
                Throw New Exception("E355122")
        End Select
        determinant = jacobian.Determinant()
        If CommonUtilities.IsNaNOrInfinity(determinant) Then Return Nothing
        Return jacobian.Inverse(False, False)
    End Function

    Private Function Dimensions() As Integer
        If IsVolume() Then Return 3
        If IsFlat() Then Return 2
        Return 1
    End Function

    ''' <summary>
    ''' Integrates integrand over the element with IntegrationPoints(reduced, extended):
    ''' Σ weight · |J| · Value, where |J| is the volume, area or length measure at the point (the
    ''' surface measure of flat elements uses all three coordinates). The integrand receives the
    ''' derivatives and the inverse Jacobian (Nothing where singular).
    ''' </summary>
    Public Function IntegrateMatrix(ByVal integrand As IIntegrandMatrix, ByVal extended As Boolean, ByVal nodeCoordinates As VectorDouble(), Optional ByVal reduced As Boolean = False) As LittleMatrix
        If nodeCoordinates Is Nothing Then nodeCoordinates = GetAllCoordinatesNonDeformed(Nothing)
        Dim points As IIntegrationPoints = IntegrationPoints(reduced, extended)
        Dim numNodes As Integer = EType
        Dim dims As Integer = Dimensions()
        Dim result As LittleMatrix = Nothing
        For p As Integer = 1 To points.NumPoints
            Dim r As Double = points.R(p), s As Double = points.S(p), t As Double = points.T(p)
            Dim NR(numNodes), NS(numNodes), NT(numNodes) As Double
            ShapeFunctionDerivatives(r, s, t, NR, NS, NT)
            Dim determinant As Double
            Dim inverse As LittleMatrix = InverseJacobian(dims, NR, NS, NT, nodeCoordinates, Nothing, determinant)
            Dim measure As Double = Math.Abs(determinant)
            If dims = 2 Then measure = SurfaceMeasure(NR, NS, nodeCoordinates)
            Dim value As LittleMatrix = integrand.Value(r, s, t, NR, NS, NT, inverse)
            If result Is Nothing Then result = New LittleMatrix(value.NumRows, value.NumColumns)
            Dim factor As Double = points.Weight(p) * measure
            For k As Integer = 0 To result.Matrix1D.Length - 1
                result.Matrix1D(k) += value.Matrix1D(k) * factor
            Next
        Next
        Return result
    End Function

    Private Function SurfaceMeasure(ByVal NR() As Double, ByVal NS() As Double, ByVal coordinates As VectorDouble()) As Double
        Dim u As New VectorDouble()
        Dim v As New VectorDouble()
        For k As Integer = 1 To EType
            u = u.Plus(coordinates(k).Times(NR(k)))
            v = v.Plus(coordinates(k).Times(NS(k)))
        Next
        Return u.Cross(v).Magnitude()
    End Function

    ''' <summary>
    ''' Whether a flat element's nodes run clockwise in the XY plane (negative in-plane Jacobian at
    ''' the first integration point). Callers then reorder node values with InvertNodeValues.
    ''' Other shapes are never inverted. coordinates default to the mesh coordinates.
    ''' </summary>
    Public Function Inverted(ByVal coordinates As VectorDouble()) As Boolean
        If Not IsFlat() Then Return False
        If coordinates Is Nothing Then coordinates = GetAllCoordinatesNonDeformed(Nothing)
        Dim points As IIntegrationPoints = IntegrationPoints(False, False)
        Dim NR(EType), NS(EType) As Double
        ShapeFunctionDerivatives(points.R(1), points.S(1), 0, NR, NS, Nothing)
        Dim determinant As Double
        InverseJacobian(2, NR, NS, Nothing, coordinates, Nothing, determinant)
        Return determinant < 0.0
    End Function

    ''' <summary>Undoes InvertNodeValues on node results (the reordering is its own inverse).</summary>
    Public Sub UnInvertNodeValues(ByVal nodeValues As Vector6())
        Dim copy As Vector6() = CType(nodeValues.Clone(), Vector6())
        Dim order(20) As Double
        For localNode As Integer = 1 To EType
            order(localNode) = localNode
        Next
        InvertNodeValues(order)
        For localNode As Integer = 1 To EType
            nodeValues(localNode) = copy(CInt(order(localNode)))
        Next
    End Sub

    ''' <summary>
    ''' False for badly shaped elements: lines of zero length, flat elements whose surface folds
    ''' over or vanishes somewhere, solids with a Jacobian that is not positive at an integration
    ''' point. The pose's offsets are included.
    ''' </summary>
    Public Function CheckTopology(ByVal pose As ElementPose) As Boolean
        Dim coordinates As VectorDouble() = GetAllCoordinatesNonDeformed(pose)
        If IsLine() Then Return Length(coordinates) > 0
        Dim points As IIntegrationPoints = IntegrationPoints(False, False)
        Dim numNodes As Integer = EType
        If IsFlat() Then
            Dim limit As Double = ElementMatrices.RepresentativeSizeOfElement(coordinates, 2, numNodes) / 10 ^ 6
            Dim centre As VectorDouble = SurfaceNormal(If(Shape = ShapeType.TRI3 Or Shape = ShapeType.TRI6, 1 / 3, 0.5),
                                                       If(Shape = ShapeType.TRI3 Or Shape = ShapeType.TRI6, 1 / 3, 0.5), coordinates)
            If Not (centre.Magnitude() > limit) Then Return False
            For p As Integer = 1 To points.NumPoints
                Dim normal As VectorDouble = SurfaceNormal(points.R(p), points.S(p), coordinates)
                If Not (normal.Magnitude() > limit) OrElse normal.Dot(centre) <= 0 Then Return False
            Next
            Return True
        ElseIf IsVolume() Then
            Dim limit As Double = ElementMatrices.RepresentativeSizeOfElement(coordinates, 3, numNodes) / 10 ^ 6
            For p As Integer = 1 To points.NumPoints
                Dim NR(numNodes), NS(numNodes), NT(numNodes) As Double
                ShapeFunctionDerivatives(points.R(p), points.S(p), points.T(p), NR, NS, NT)
                Dim determinant As Double
                InverseJacobian(3, NR, NS, NT, coordinates, Nothing, determinant)
                If Not (determinant > limit) Then Return False
            Next
            Return True
        End If
        Return False
    End Function

    Private Function SurfaceNormal(ByVal r As Double, ByVal s As Double, ByVal coordinates As VectorDouble()) As VectorDouble
        Dim NR(EType), NS(EType) As Double
        ShapeFunctionDerivatives(r, s, 0, NR, NS, Nothing)
        Dim u As New VectorDouble()
        Dim v As New VectorDouble()
        For k As Integer = 1 To EType
            u = u.Plus(coordinates(k).Times(NR(k)))
            v = v.Plus(coordinates(k).Times(NS(k)))
        Next
        Return u.Cross(v)
    End Function
#End Region

End Class
