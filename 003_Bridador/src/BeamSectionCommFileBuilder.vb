''' <summary>
''' Builds the comm file for work in the Plane Beam Section item. Generates a comm
''' file that can be used to calculate the section properties of a cross-section with
''' MACR_CARA_POUTRE.
''' </summary>
Class BeamSectionCommFileBuilder
    ''' <summary>The data about the model being analysed.</summary>
    Private ReadOnly Model As ModelData
    ''' <summary>The mesh that is used to calculate the section's properties.</summary>
    Public ReadOnly Mesh As MedFile
    ''' <summary>The stringbuilder used to put together the text of the comm file.</summary>
    Private ReadOnly Sb As New System.Text.StringBuilder()

    Private Const SectionName As String = "section"

    ''' <summary>Set to 6 as standard.</summary>
    Private Const MessageUnit As Integer = 6

    ''' <summary>
    ''' Creates an object to build the comm file.
    ''' </summary>
    ''' <param name="model">The data about the model being analysed.</param>
    ''' <param name="mesh">The mesh that is used to calculate the section's properties.</param>
    Public Sub New(model As ModelData, mesh As MedFile)
        Me.Model = model
        Me.Mesh = mesh
    End Sub

    ''' <summary>The text of the comm file.</summary>
    Public ReadOnly Property Text As String
        Get
            Return Sb.ToString()
        End Get
    End Property

    ''' <summary>Builds the text of the comm file for calculating the cross-section's properties with MACR_CARA_POUTRE.</summary>
    Public Sub Build()
        ' CheckMesh must run first. It rejects shapes that LocalEdges can't handle and meshes of
        ' several regions, whose extra boundaries would otherwise be taken as holes of the largest
        ' one.
        CheckMesh()

        Dim loops As List(Of List(Of BoundaryEdge)) = BoundaryLoops()
        Dim areas As List(Of Double) = loops.Select(Function(edges) SignedArea(edges)).ToList()

        ' The boundary loop with the largest absolute area is the outer boundary of the cross-section.
        ' The others are holes.
        Dim outerIndex As Integer = 0
        For loopIndex = 1 To loops.Count - 1
            ' The comparison is strict, so on equal areas the earlier loop stays the outer one.
            If Math.Abs(areas(loopIndex)) > Math.Abs(areas(outerIndex)) Then
                outerIndex = loopIndex
            End If
        Next
        ' Orient the outer boundary counterclockwise (positive area) and the holes clockwise,
        ' so that the faces on their left are positive.
        For loopIndex = 0 To loops.Count - 1
            Dim shouldBeCounterclockwise As Boolean = (loopIndex = outerIndex)
            ' A loop with zero area counts as clockwise here.
            If (areas(loopIndex) > 0) <> shouldBeCounterclockwise Then
                loops(loopIndex) = ReversedLoop(loops(loopIndex))
            End If
        Next

        ' Edge cells and groups are added to Mesh here, so the mesh may only be written after
        ' Build.
        Dim outerGroup As Integer = Mesh.AddGroup("outer")
        AddEdgeCells(loops(outerIndex), outerGroup)

        Dim holeGroups As New List(Of String)
        For loopIndex = 0 To loops.Count - 1
            If loopIndex <> outerIndex Then
                ' Holes are named hole_1, hole_2 and so on in the order their loops were found,
                ' skipping the outer loop.
                Dim group As Integer = Mesh.AddGroup("hole_" & (holeGroups.Count + 1))
                AddEdgeCells(loops(loopIndex), group)
                ' The names in the comm file are read back through Mesh(group), so they match the
                ' groups written to the med file.
                holeGroups.Add(Mesh(group))
            End If
        Next

        Dim fixNodeGroup As Integer = Mesh.AddNodeGroup("fix_node")
        ' The first start node of the oriented outer loop is the only node in fix_node.
        Mesh.AddNodeToGroups(loops(outerIndex)(0).StartNode, {fixNodeGroup})

        Sb.AppendLine("# " & CommonUtilities.GeneratedBy() & " for code_aster")
        Sb.AppendLine("DEBUT(LANG='EN')")
        Sb.AppendLine()
        Sb.AppendLine("mesh = LIRE_MAILLAGE(UNITE=" & CodeAsterStudyFiles.MeshUnit & ", FORMAT='MED')")
        Sb.AppendLine()
        Sb.AppendLine("# Beam section properties. The section's y and z axes are the mesh's X and Y axes.")
        Sb.AppendLine("# Properties with _P are about the origin of the mesh, which is ORIG_INER.")
        Sb.AppendLine("section = MACR_CARA_POUTRE(")
        Sb.AppendLine("    MAILLAGE=mesh,")
        Sb.AppendLine("    NOM='" & SectionName & "',")
        Sb.AppendLine("    GROUP_MA_BORD='" & Mesh(outerGroup) & "',")

        If holeGroups.Count > 0 Then
            ' The trailing comma keeps a single name a Python tuple, as in ('hole_1',).
            Sb.AppendLine("    GROUP_MA_INTE=(" & String.Join(", ", holeGroups.Select(Function(name) "'" & name & "'")) & ",),")
        End If

        Sb.AppendLine("    GROUP_NO='" & Mesh(fixNodeGroup) & "',")
        Sb.AppendLine("    ORIG_INER=(0.0, 0.0),")
        Sb.AppendLine(")")
        Sb.AppendLine()
        ' Unit 6 is the message unit declared in the export file, so the property table goes to
        ' the .mess file.
        Sb.AppendLine("IMPR_TABLE(TABLE=section, UNITE=" & MessageUnit & ")")
        Sb.AppendLine()
        Sb.AppendLine("FIN()")
    End Sub

    ''' <summary>Checks that the mesh is usable for calculating the section's properties and throws otherwise.</summary>
    Private Sub CheckMesh()
        If Model.NumElements = 0 Then
            Throw New InvalidOperationException("There are no elements. Mesh the beam cross-section with 2D elements in the XY plane.")
        End If

        For elementIndex As Integer = 1 To Model.NumElements
            Dim shape As ShapeType = Model.Element(elementIndex).Shape
            Select Case shape
                Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                Case Else
                    Throw New InvalidOperationException("Element " & elementIndex & " isn't a 2D element. " & ModelData.AnalysisTypeName(AnalysisTypeType.MaxCode) & " only supports tri3, tri6, quad4 and quad8 elements.")
            End Select
        Next

        ' The section properties are calculated in the XY plane. Check that the mesh is in that plane.
        Dim planarityTolerance As Double = Model.LongestDimension() * 0.0000000001
        For nodeIndex As Integer = 1 To Model.NumNodes
            If Math.Abs(Model.Mesh.Z(nodeIndex)) > planarityTolerance Then
                Throw New InvalidOperationException("Node " & nodeIndex & " isn't in the XY plane. The beam cross-section must be meshed in the XY plane with Z = 0.")
            End If
        Next

        If NumberOfConnectedRegions() > 1 Then
            Throw New InvalidOperationException("The mesh has more than one separate region. Beam section properties can only be calculated for a single connected cross-section.")
        End If
    End Sub

    ''' <summary>The number of regions of the mesh that are not connected by any element.</summary>
    Private Function NumberOfConnectedRegions() As Integer
        ' Use a disjoint set to form the connected regions.
        Dim parent(Model.NumNodes) As Integer
        For nodeIndex As Integer = 1 To Model.NumNodes
            parent(nodeIndex) = nodeIndex
        Next

        ' Finds a node's set representative.
        Dim findSet = Function(nodeId As Integer) As Integer
                          Dim root = nodeId
                          ' Each pass points the visited node at its grandparent, which shortens
                          ' later searches.
                          While parent(root) <> root
                              ' Path compression.
                              parent(root) = parent(parent(root))
                              root = parent(root)
                          End While
                          Return root
                      End Function

        For elementIndex As Integer = 1 To Model.NumElements
            Dim element As ElementWrapper = Model.Element(elementIndex)
            Dim root1 = findSet(element(1))
            For corner As Integer = 2 To element.Etype
                Dim rootn = findSet(element(corner))
                If rootn <> root1 Then
                    ' rootn goes under root1, so root1 stays a root and the element's later
                    ' corners join the same set.
                    parent(rootn) = root1
                End If
            Next
        Next

        Dim roots As New HashSet(Of Integer)
        ' Only nodes used by elements are counted, so a node in no element adds no region. With no
        ' elements this returns 0.
        For elementIndex As Integer = 1 To Model.NumElements
            roots.Add(findSet(Model.Element(elementIndex)(1)))
        Next
        Return roots.Count
    End Function

    ''' <summary>The local corner node ids of the boundary edges of an element of a given shape, in node order. The middle
    ''' node is 0 if the edge has no middle node.</summary>
    Private Shared Function LocalEdges(shape As ShapeType) As Integer()()
        ' Edges follow each element's node order, and the last one closes back to node 1. In tri6
        ' and quad8 the corners are at odd local positions with the mid node between them: {1, 2,
        ' 3} runs from node 1 through 2 to 3.
        Select Case shape
            Case ShapeType.TRI3
                Return {
                    New Integer() {1, 0, 2}, New Integer() {2, 0, 3}, New Integer() {3, 0, 1}}
            Case ShapeType.QUAD4
                Return {
                    New Integer() {1, 0, 2}, New Integer() {2, 0, 3}, New Integer() {3, 0, 4}, New Integer() {4, 0, 1}}
            Case ShapeType.TRI6
                Return {
                    New Integer() {1, 2, 3}, New Integer() {3, 4, 5}, New Integer() {5, 6, 1}}
            Case ShapeType.QUAD8
                Return {
                    New Integer() {1, 2, 3}, New Integer() {3, 4, 5}, New Integer() {5, 6, 7}, New Integer() {7, 8, 1}}
            Case Else
                Throw New InvalidOperationException("Unsupported element shape for a beam section.")
        End Select
    End Function

    ''' <summary>The boundary loops of the mesh. A loop is a list of boundary edges that form a line that closes on itself.
    ''' The returned loops have the faces that are on the solid side of the edges to the left of the direction that the
    ''' edges are returned in. Throws if the boundary isn't made of simple closed loops.</summary>
    Private Function BoundaryLoops() As List(Of List(Of BoundaryEdge))
        ' Count how many elements use each boundary edge. The edges used by only one element are
        ' the boundary edges of the cross-section.
        Dim edgeCount As New Dictionary(Of Long, Integer)
        Dim edgeReference As New Dictionary(Of Long, BoundaryEdge)

        For elementIndex As Integer = 1 To Model.NumElements
            Dim element As ElementWrapper = Model.Element(elementIndex)
            For Each localEdge In LocalEdges(element.Shape)
                Dim edge As New BoundaryEdge
                edge.StartNode = element(localEdge(0))
                edge.MidNode = If(localEdge(1) = 0, 0, element(localEdge(1)))
                edge.EndNode = element(localEdge(2))
                ' Elements with a repeated node give zero-length edges, which must not be counted
                ' as boundary.
                If edge.StartNode = edge.EndNode Then
                    ' Skip degenerate edges.
                    Continue For
                End If
                Dim key As Long = EdgeKey(edge.StartNode, edge.EndNode)
                Dim count As Integer = 0
                edgeCount.TryGetValue(key, count)
                edgeCount(key) = count + 1
                ' An edge seen twice is interior. Only the first occurrence is kept, so a boundary
                ' edge keeps the direction and mid node of its only element.
                If count = 0 Then
                    edgeReference(key) = edge
                End If
            Next
        Next

        Dim boundary As New List(Of BoundaryEdge)
        For Each pair In edgeCount
            If pair.Value = 1 Then
                boundary.Add(edgeReference(pair.Key))
            ElseIf pair.Value > 2 Then
                Dim edge As BoundaryEdge = edgeReference(pair.Key)
                Throw New InvalidOperationException("The edge between nodes " & edge.StartNode & " and " & edge.EndNode & " is used by more than two elements. Check for overlapping elements.")
            End If
        Next

        If boundary.Count = 0 Then
            Throw New InvalidOperationException("The cross-section mesh has no boundary.")
        End If

        ' In each loop, each node of a boundary edge is on exactly two boundary edges. Build that
        ' map, and check that the boundary doesn't pinch in a corner.
        Dim edgesOnNode As New Dictionary(Of Integer, List(Of Integer))
        For edgeIndex = 0 To boundary.Count - 1
            For Each node As Integer In {boundary(edgeIndex).StartNode, boundary(edgeIndex).EndNode}
                If Not edgesOnNode.ContainsKey(node) Then
                    edgesOnNode(node) = New List(Of Integer)
                End If
                edgesOnNode(node).Add(edgeIndex)
            Next
        Next
        For Each pair In edgesOnNode
            If pair.Value.Count <> 2 Then
                Throw New InvalidOperationException("The boundary of the cross-section touches itself at node " & pair.Key & ". Each boundary node must be on exactly two boundary edges. Check for unmerged nodes or elements that only touch at a corner.")
            End If
        Next

        ' Follow the boundary edges to form the loops. Turning left around the faces of the elements
        ' is the same as traversing the boundary in the direction that the outer boundary edges face
        ' the element faces, anticlockwise around the mesh.
        Dim used(boundary.Count - 1) As Boolean
        Dim loops As New List(Of List(Of BoundaryEdge))
        For startIndex = 0 To boundary.Count - 1
            If used(startIndex) Then
                Continue For
            End If
            Dim loop_ As New List(Of BoundaryEdge)
            ' The first edge of a loop keeps its element's direction, and later edges are flipped
            ' to follow on from it. Build reorients each whole loop by its signed area afterwards.
            Dim edgeIndex As Integer = startIndex
            Dim edge As BoundaryEdge = boundary(edgeIndex)
            Do
                used(edgeIndex) = True
                loop_.Add(edge)
                ' After the check above every boundary node has exactly two boundary edges, so
                ' this finds the other edge at the end node. The loop closes when it reaches the
                ' start edge, which is already used.
                Dim nextIndex As Integer = edgesOnNode(edge.EndNode).Find(Function(candidate) candidate <> edgeIndex)
                If used(nextIndex) Then
                    Exit Do
                End If
                Dim nextEdge As BoundaryEdge = boundary(nextIndex)
                ' Orient the next edge to continue the loop from the current edge's end node.
                If nextEdge.StartNode <> edge.EndNode Then
                    nextEdge = nextEdge.Reversed()
                End If
                edgeIndex = nextIndex
                edge = nextEdge
            Loop
            loops.Add(loop_)
        Next

        Return loops
    End Function

    ''' <summary>A key that identifies an undirected edge between two nodes.</summary>
    Private Shared Function EdgeKey(node1 As Integer, node2 As Integer) As Long
        ' Packs an undirected pair into one key, smaller id first, so both directions of an edge
        ' give the same key. Nodes 5 and 3 give 3 * 2147483648 + 5 = 6442450949. Keys stay unique
        ' while ids are non-negative and below 2147483648.
        Return Math.Min(node1, node2) * CLng(2147483648) + Math.Max(node1, node2)
    End Function

    ''' <summary>The signed area of a loop of boundary edges returned by the shoelace formula.
    ''' Positive for counterclockwise loops.</summary>
    Private Function SignedArea(edges As List(Of BoundaryEdge)) As Double
        Dim area As Double = 0
        For Each edge In edges
            ' Only corner nodes are used, so quadratic edges count as straight chords. That is
            ' enough to pick the outer loop and the orientation. A unit square traversed
            ' counterclockwise sums 0 + 1 + 1 + 0 = 2, giving an area of 1.
            area += Model.Mesh.X(edge.StartNode) * Model.Mesh.Y(edge.EndNode) - Model.Mesh.X(edge.EndNode) * Model.Mesh.Y(edge.StartNode)
        Next
        Return area / 2
    End Function

    ''' <summary>A loop of boundary edges reversed.</summary>
    Private Shared Function ReversedLoop(edges As List(Of BoundaryEdge)) As List(Of BoundaryEdge)
        Dim reversed As New List(Of BoundaryEdge)(edges.Count)
        For edgeIndex = edges.Count - 1 To 0 Step -1
            reversed.Add(edges(edgeIndex).Reversed())
        Next
        Return reversed
    End Function

    ''' <summary>Adds a group of mesh edges forming the given loop of boundary edges.</summary>
    Private Sub AddEdgeCells(edges As List(Of BoundaryEdge), groupIndex As Integer)
        For Each edge In edges
            ' For a three-node segment the mid node goes last, after both ends.
            If edge.MidNode = 0 Then
                ' MED_SEG2
                Mesh.AddCell(102, {edge.StartNode, edge.EndNode}, {groupIndex})
            Else
                ' MED_SEG3
                Mesh.AddCell(103, {edge.StartNode, edge.EndNode, edge.MidNode}, {groupIndex})
            End If
        Next
    End Sub

    ''' <summary>An edge of a mesh element that is on the boundary of the cross-section. The solid is on the left
    ''' side of the edge when traversed from StartNode to EndNode, i.e. elements are anticlockwise.</summary>
    Private Structure BoundaryEdge
        Dim StartNode As Integer
        ''' <summary>The id of the middle node, or 0 if the edge has no middle node.</summary>
        Dim MidNode As Integer
        Dim EndNode As Integer

        Function Reversed() As BoundaryEdge
            ' MidNode stays as it is because it lies between both ends in either direction.
            Return New BoundaryEdge With {.StartNode = EndNode, .MidNode = MidNode, .EndNode = StartNode}
        End Function
    End Structure

End Class
