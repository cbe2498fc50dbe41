' Remeshes a selection of planar elements, and separately re-tessellates surface elements, by
' handing the geometry to an external mesher and merging its output back into the model. Remesh2D
' shifts the selected elements to their centroid and rotates their plane flat. It then collects
' boundary segments with left and right domain numbers, from face edges via
' Mesh2dBoundaryListPlanes and from line elements via Mesh2dBoundaryListLines. These are written
' as a spline-curve file, which MeshFileWithNetgen meshes through a parameter file, a process run
' and a volume-file read, all in the shared temp folder. Remesh3D writes the elements to an STL
' file and sends it through the same MeshFileWithNetgen path.
Imports System.IO

Class AutoMesh
    Private Structure MeshDomain
        Dim NamedSelectionSubDomainId As Integer
        Dim ComponentId As Integer
    End Structure

    ''' <summary>
    ''' Per-loop data built by Mesh2dBoundaryListLines. Orientation is 0 until decided, then 1 when
    ''' the domain is on the left and -1 when it is on the right. outerLoops holds the ids of other
    ''' loops whose polygon contains a node of this loop.
    ''' </summary>
    Private Structure LoopDefinition
        Dim Orientation As Integer
        Dim DomainInside As Integer
        Dim DomainOutside As Integer
        Dim outerLoops As ArrayList
    End Structure

    ''' <summary>
    ''' One boundary edge for the spline file. Node1/Node2/NodeMid are global node ids and are
    ''' filled only for line elements. LocalNode fields index into the nodes of element elemID and
    ''' are used for both kinds. Point1..Point3 are 1-based indices into the written point list.
    ''' LoopID 0 means the segment is not yet on a loop.
    ''' </summary>
    Private Structure Mesh2dSegment
        Dim DomainLeft As Integer
        Dim DomainRight As Integer
        Dim NumberOfPoints As Integer
        Dim Node1 As Integer
        Dim Node2 As Integer
        Dim NodeMid As Integer
        Dim DomainInside As Integer
        Dim LoopID As Integer
        Dim Point1 As Integer
        Dim Point2 As Integer
        Dim Point3 As Integer
        Dim elemID As Integer
        Dim LocalNode1 As Integer
        Dim LocalNode2 As Integer
        Dim LocalNodeMid As Integer
    End Structure

    ''' <summary>
    ''' Turns LINE2/LINE3 elements into segments, chains them into closed loops by shared end nodes,
    ''' and decides for each loop which side its domain lies on and which enclosing domain lies on
    ''' the other side. HasError stays True unless every segment lands on a closed loop where
    ''' exactly two segments meet at each end node.
    ''' </summary>
    Private Shared Function Mesh2dBoundaryListLines(ByVal model As ModelData, ByVal elementsToMesh As List(Of Integer), ByRef HasError As Boolean) As List(Of Mesh2dSegment)
        Dim List2d As New List(Of Mesh2dSegment)
        Dim thisSegment As Mesh2dSegment
        Dim Loops As New List(Of LoopDefinition)
        Dim newLoop As LoopDefinition
        ' Index 0 is a placeholder, so real loop ids start at 1 and a LoopID of 0 can mark an
        ' unvisited segment.
        Loops.Add(newLoop)
        Dim BadConnectivity As Integer
        HasError = True
        For Each element As Integer In elementsToMesh
            Select Case model.Element(element).Shape
                Case ShapeType.LINE2
                    thisSegment = New Mesh2dSegment
                    thisSegment.elemID = element
                    thisSegment.Node1 = model.Element(element).Node(1)
                    thisSegment.LocalNode1 = 1
                    ' Component ids are shifted up by one so that domain 0 can mean "no domain" on
                    ' a segment side.
                    thisSegment.DomainInside = model.Element(element).ComponentId + 1
                    thisSegment.Node2 = model.Element(element).Node(2)
                    thisSegment.NumberOfPoints = 2
                    thisSegment.LocalNode2 = 2
                    List2d.Add(thisSegment)
                Case ShapeType.LINE3
                    thisSegment = New Mesh2dSegment
                    thisSegment.elemID = element
                    thisSegment.Node1 = model.Element(element).Node(1)
                    thisSegment.LocalNode1 = 1
                    thisSegment.DomainInside = model.Element(element).ComponentId + 1
                    thisSegment.Node2 = model.Element(element).Node(3)
                    thisSegment.NumberOfPoints = 3
                    thisSegment.LocalNode2 = 3
                    thisSegment.NodeMid = model.Element(element).Node(2)
                    thisSegment.LocalNodeMid = 2
                    List2d.Add(thisSegment)
            End Select
        Next
        'Order the line elements into loops
        Dim NodeAssoc(model.NumNodes) As List(Of Integer)
        ' NodeAssoc(n) lists the segment indices touching node n, midside nodes included; the walk
        ' below only looks at end nodes.
        For i As Integer = 1 To model.NumNodes
            NodeAssoc(i) = New List(Of Integer)
        Next
        For i As Integer = 0 To List2d.Count - 1
            NodeAssoc(List2d(i).Node1).Add(i)
            NodeAssoc(List2d(i).Node2).Add(i)
            If List2d(i).NumberOfPoints = 3 Then
                NodeAssoc(List2d(i).NodeMid).Add(i)
            End If
        Next
        Dim CurrentLoop As Integer = Loops.Count - 1
        Dim thisID As Integer
        Dim thisSeg As Mesh2dSegment
        Dim NextID As Integer
        ' Each unvisited segment starts a new loop. The walk always leaves a segment through Node2
        ' and stops when the next segment is the starting one or the node is an open end or a
        ' branch.
        For i As Integer = 0 To List2d.Count - 1
            If List2d(i).LoopID = 0 Then
                CurrentLoop += 1
                Dim thisLoop As New LoopDefinition
                thisLoop.DomainInside = List2d(i).DomainInside
                Loops.Add(thisLoop)
                thisID = i 'Edge id of the current edge to the node valence array
                Dim Reverse As Boolean = False
                Dim EndLoop As Boolean = False
                Do
                    thisSeg = List2d(thisID)
                    thisSeg.LoopID = CurrentLoop
                    If Reverse Then
                        'swap the node at the other end so that the next node is node 2
                        Dim tempID As Integer = thisSeg.Node1
                        ' Reversing makes the walk direction the segment direction. Local node 1
                        ' was the old Node1, so it becomes the new end.
                        thisSeg.Node1 = thisSeg.Node2
                        thisSeg.Node2 = tempID
                        thisSeg.LocalNode1 = thisSeg.LocalNode2
                        thisSeg.LocalNode2 = 1
                    End If
                    List2d(thisID) = thisSeg
                    If NodeAssoc(thisSeg.Node2).Count = 2 Then
                        'Find next segment
                        NextID = NodeAssoc(thisSeg.Node2)(0)
                        ' With exactly two segments at the node, the next one is whichever entry
                        ' is not the current segment. For example, for A (n1→n2) and B (n3→n2), at
                        ' n2 the walk picks B, sees B.Node1 ≠ n2 and stores B reversed as n2→n3.
                        If NextID = thisID Then
                            NextID = NodeAssoc(thisSeg.Node2)(1)
                        End If
                        If NextID = i Then
                            EndLoop = True
                        End If
                        If List2d(NextID).Node1 = thisSeg.Node2 Then
                            Reverse = False
                        Else
                            Reverse = True
                        End If
                        thisID = NextID
                    ElseIf NodeAssoc(thisSeg.Node2).Count = 1 Then
                        BadConnectivity = 1
                        EndLoop = True
                    Else
                        BadConnectivity = 2
                        EndLoop = True
                    End If
                Loop Until EndLoop
            End If
            ' A broken loop stops all further loop building, and the domain steps below are
            ' skipped.
            If BadConnectivity > 0 Then Exit For
        Next
        'Get the outward pointing normal for any segments that have not yet been assigned a loop oritentation
        If BadConnectivity = 0 Then
            ' Orientation is fixed once per loop, from the first of its segments met in list
            ' order.
            For i As Integer = 0 To List2d.Count - 1
                thisSeg = List2d(i)
                Dim loopID As Integer = thisSeg.LoopID
                newLoop = Loops(loopID)
                If newLoop.Orientation = 0 Then
                    'Get normal from element i
                    Dim B(20) As Double
                    ' Derivatives at parameter 0.5 give the element tangent (dx/dr, dy/dr). The
                    ' sums below build (-dy/dr, dx/dr), which is that tangent turned a quarter
                    ' turn anticlockwise.
                    model.Element(thisSeg.elemID).ShapeFunctionDerivatives(0.5, 0, 0, B, Nothing, Nothing)
                    Dim elementnormalX As Double = 0
                    Dim elementNormalY As Double = 0
                    For j As Integer = 1 To model.Element(thisSeg.elemID).Etype
                        elementNormalY += B(j) * model.Element(thisSeg.elemID).GetCoordinatesNonDeformed(j, Nothing).X
                        elementnormalX -= B(j) * model.Element(thisSeg.elemID).GetCoordinatesNonDeformed(j, Nothing).Y
                    Next
                    Dim x As Double = (model.Mesh.X(thisSeg.Node1) + model.Mesh.X(thisSeg.Node2)) / 2
                    Dim y As Double = (model.Mesh.Y(thisSeg.Node1) + model.Mesh.Y(thisSeg.Node2)) / 2
                    ' The test point is the chord midpoint nudged along the unnormalised normal by
                    ' 1/10000 of its length. If it falls inside the loop, the domain is on the
                    ' left (1); otherwise it is on the right (-1).
                    x += elementnormalX / 10000
                    y += elementNormalY / 10000
                    If PointInsideLoop(model, List2d, thisSeg.LoopID, x, y) Then
                        newLoop.Orientation = 1
                    Else
                        newLoop.Orientation = -1
                    End If
                    Loops(thisSeg.LoopID) = newLoop
                End If
            Next
            'Assign domains to each segment
            For i As Integer = 0 To List2d.Count - 1
                ' Each segment gets its loop's own domain on the decided side, and 0 on the other
                ' side until the enclosing domain is known.
                thisSeg = List2d(i)
                Dim loopID As Integer = thisSeg.LoopID
                newLoop = Loops(loopID)
                Select Case newLoop.Orientation
                    Case 1 ' Clockwise positive - so normal vectors inward - domain left
                        thisSeg.DomainLeft = newLoop.DomainInside
                        thisSeg.DomainRight = 0
                    Case -1
                        thisSeg.DomainLeft = 0
                        thisSeg.DomainRight = newLoop.DomainInside
                End Select
                List2d(i) = thisSeg
            Next
            'Get the DomainOutside for each loop
            For i As Integer = 0 To List2d.Count - 1
                ' Containment is tested with one node of the loop's first segment against every
                ' other loop. This relies on loops not crossing one another.
                thisSeg = List2d(i)
                Dim loopID As Integer = thisSeg.LoopID
                newLoop = Loops(loopID)
                If newLoop.outerLoops Is Nothing Then
                    newLoop.outerLoops = New ArrayList
                    For j As Integer = 1 To Loops.Count - 1
                        If j <> thisSeg.LoopID Then
                            If PointInsideLoop(model, List2d, j, model.Mesh.X(thisSeg.Node1), model.Mesh.Y(thisSeg.Node1)) Then
                                newLoop.outerLoops.Add(j)
                            End If
                        End If
                    Next
                    Loops(thisSeg.LoopID) = newLoop
                End If
            Next
            ' The innermost enclosing loop is the container that itself has the most containers.
            ' For loop 3 inside 2 inside 1, loop 3's outerLoops is {1,2}; loop 1 has 0 containers
            ' and loop 2 has 1, so loop 2 wins. The >= makes a tie go to the later id. With no
            ' container, the outside is domain 0.
            For j As Integer = 1 To Loops.Count - 1
                newLoop = Loops(j)
                Dim LoopToSearch As Integer
                Dim maxNumberOfOuterLoops As Integer = 0
                Dim constrainingLoop As Integer = 0
                For Each loopID As Integer In newLoop.outerLoops
                    LoopToSearch = Loops(loopID).outerLoops.Count
                    If LoopToSearch >= maxNumberOfOuterLoops Then
                        maxNumberOfOuterLoops = LoopToSearch
                        constrainingLoop = loopID
                    End If
                Next
                If constrainingLoop > 0 Then
                    newLoop.DomainOutside = Loops(constrainingLoop).DomainInside
                Else
                    newLoop.DomainOutside = 0
                End If
                Loops(j) = newLoop
            Next
            ' The side left at 0 above is filled with the enclosing loop's domain.
            For i As Integer = 0 To List2d.Count - 1
                thisSeg = List2d(i)
                Dim loopID As Integer = thisSeg.LoopID
                newLoop = Loops(loopID)
                If thisSeg.DomainLeft = 0 Then
                    thisSeg.DomainLeft = newLoop.DomainOutside
                ElseIf thisSeg.DomainRight = 0 Then
                    thisSeg.DomainRight = newLoop.DomainOutside
                End If
                List2d(i) = thisSeg
            Next
        End If

        ' Error text is shown here, but the partly built list is still returned; callers must
        ' check HasError.
        Select Case BadConnectivity
            Case 0
                HasError = False
            Case 1
                MsgBox("Error: A line element has a disconnected end")
            Case 2
                MsgBox("Error: More than two line elements share a node")
        End Select
        Return List2d
    End Function

    ''' <summary>
    ''' Even-odd ray test against a loop's end-node chords, casting to the left of the point, so
    ''' curved segments count as straight. An edge counts when one end is strictly above pY and the
    ''' other at or below, which keeps a vertex on the ray from being counted twice. Example: square
    ''' (0,0)-(2,2) and point (1,1): the left edge crosses at x=0&lt;1 (count 1), the right edge
    ''' lies wholly right, so the count is odd and the point is inside.
    ''' </summary>
    Private Shared Function PointInsideLoop(ByVal model As ModelData, ByVal segments As List(Of Mesh2dSegment), ByVal loopID As Integer, ByVal pX As Double, ByVal pY As Double) As Boolean

        Dim InsideFlag As Integer
        For Each segment As Mesh2dSegment In segments
            If segment.LoopID = loopID Then
                If (model.Mesh.Y(segment.Node1) > pY And model.Mesh.Y(segment.Node2) <= pY) Or (model.Mesh.Y(segment.Node2) > pY And model.Mesh.Y(segment.Node1) <= pY) Then
                    If (model.Mesh.X(segment.Node1) < pX And model.Mesh.X(segment.Node2) < pX) Then
                        InsideFlag += 1
                    ElseIf model.Mesh.X(segment.Node1) > pX And model.Mesh.X(segment.Node2) > pX Then
                    Else
                        ' The straddling edge's x at height pY comes from linear interpolation;
                        ' only crossings left of the point are counted.
                        Dim dx As Double = (pY - model.Mesh.Y(segment.Node1)) / (model.Mesh.Y(segment.Node2) - model.Mesh.Y(segment.Node1)) * (model.Mesh.X(segment.Node2) - model.Mesh.X(segment.Node1)) + model.Mesh.X(segment.Node1)
                        If dx < pX Then InsideFlag += 1
                    End If
                End If
            End If
        Next
        Return ((InsideFlag Mod 2) = 1)
    End Function

    ''' <summary>
    ''' Emits one segment per boundary edge of the selected flat elements, with the element's own
    ''' domain on the left. Edges between elements of the same domain are interior and are not
    ''' emitted.
    ''' </summary>
    Private Shared Function Mesh2dBoundaryListPlanes(ByVal Model As ModelData, ByVal elementstomesh As List(Of Integer)) As List(Of Mesh2dSegment)
        ' Indexed by element id: 0 means not selected or not flat, a positive value is
        ' ComponentId+1, and -1 means already processed.
        Dim ElementDomains(Model.NumElements) As Integer
        For Each element As Integer In elementstomesh
            If Model.Element(element).IsFlat Then
                ElementDomains(element) = Model.Element(element).ComponentId + 1
            End If
        Next
        Dim List2d As New List(Of Mesh2dSegment)

        Dim thisSegment As Mesh2dSegment
        For i As Integer = 1 To Model.NumElements
            If ElementDomains(i) <> 0 Then
                For j As Integer = 1 To Model.Element(i).NumFaceCornerNodes(CellType.planar)
                    Dim neighbourID As Integer = 0
                    ' If more than one other element shares the face, the last one listed is taken
                    ' as the neighbour.
                    For Each f As AFace In Model.Mesh.AdjacentFaces(New AFace(i, j), False)
                        If f.ElemID <> i Then
                            neighbourID = f.ElemID
                        End If
                    Next
                    ' No segment is made when the neighbour has the same domain (interior edge) or
                    ' was already processed. In the second case the shared edge was already
                    ' emitted from the neighbour's side with this domain on its right.
                    If neighbourID > 0 And (ElementDomains(neighbourID) = ElementDomains(i) Or ElementDomains(neighbourID) = -1) Then
                        thisSegment.DomainRight = ElementDomains(neighbourID)
                    Else
                        If neighbourID = 0 Or ElementDomains(neighbourID) = 0 Then
                            thisSegment.DomainRight = 0
                        Else
                            thisSegment.DomainRight = ElementDomains(neighbourID)
                        End If
                        thisSegment.DomainLeft = ElementDomains(i)
                        thisSegment.elemID = i
                        ' Planar segments carry only element-local node indices; global node ids
                        ' are looked up later through elemID.
                        thisSegment.LocalNode1 = Model.Element(i).FaceCornerNode(1, j)
                        thisSegment.LocalNode2 = Model.Element(i).FaceCornerNode(2, j)
                        thisSegment.NumberOfPoints = Model.Element(i).NumFaceNodes(j)
                        If thisSegment.NumberOfPoints = 3 Then
                            thisSegment.LocalNodeMid = Model.Element(i).FaceMidsideNode(1, j)
                        End If
                        List2d.Add(thisSegment)
                    End If
                Next
                ElementDomains(i) = -1 'set domain to -1 so that the face is not meshed twice.
            End If
        Next
        Return List2d
    End Function

    ''' <summary>
    ''' Arithmetic mean of the node coordinates, summed then scaled by 1/count.
    ''' </summary>
    Private Shared Function AveragePosition(ByVal model As ModelData, ByVal nodes As IEnumerable(Of Integer)) As VectorDouble
        Dim average As VectorDouble
        Dim count As Integer = 0
        For Each node As Integer In nodes
            average = average.Plus(model.Mesh.Coordinates(node))
            count += 1
        Next
        average = average.Times(1 / count)
        Return average
    End Function

    ''' <summary>
    ''' Meshes the selected planar elements again in 2D. The shift, rotation and inversions act on
    ''' oldModel. model is only edited after the mesher succeeds, when the old elements are deleted
    ''' and the new mesh is moved back and merged in.
    ''' </summary>
    Public Shared Sub Remesh2D(model As ModelData, elementsToMesh As IEnumerable(Of Integer), parameters As MesherParameters)
        Dim filename As String = CommonCode.TempFolder & "mesh2d.in2d"
        Dim elemsToDelete As New List(Of Integer)()
        ' Only line, triangle and quadrilateral shapes take part; any other selected elements are
        ' left untouched.
        For Each element In elementsToMesh
            Select Case model.Element(element).Shape
                Case ShapeType.LINE2, ShapeType.LINE3, ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                    elemsToDelete.Add(element)
            End Select
        Next
        Dim oldModel = New ModelData(model)
        Dim Segments2d As List(Of Mesh2dSegment)
        Dim Rotate As LittleMatrix
        Dim shift As VectorDouble
        Dim pointsToShift As IEnumerable(Of Integer)
        Dim hasError As Boolean
        If elemsToDelete.Count = 0 Then Return
        ' Used as a set of the nodes of the affected elements; the values are never read.
        Dim nodesToShift = New Dictionary(Of Integer, Integer)()
        For Each elem As Integer In elemsToDelete
            For j As Integer = 1 To oldModel.Element(elem).Etype
                nodesToShift(oldModel.Element(elem).Node(j)) = 0
            Next
        Next
        pointsToShift = nodesToShift.Keys
        nodesToShift = Nothing
        ' Centring on the mean position keeps the later rotation about the selection itself.
        shift = AveragePosition(oldModel, pointsToShift)
        For Each point As Integer In pointsToShift
            oldModel.Mesh.Coordinates(point) = oldModel.Mesh.Coordinates(point).Minus(shift)
        Next


        ' The selection must be planar enough for a normal to be found, otherwise nothing is
        ' remeshed.
        Dim normal As VectorDouble? = CommonUtilities.PlaneNormal(oldModel, pointsToShift, Nothing, 0).Value
        If (Not normal.HasValue) Then Return
        ' Only X and Y are written to the file later, so whatever Z remains after this rotation is
        ' dropped.
        Rotate = DxfFile.RotationMatrix(normal.Value).Transpose()
        For Each point As Integer In pointsToShift
            oldModel.Mesh.Coordinates(point) = Rotate.Times(oldModel.Mesh.Coordinates(point))
        Next
        For Each elem As Integer In elemsToDelete
            ' Mesh2dBoundaryListPlanes puts each element's domain on the left of its faces, which
            ' needs a consistent winding. Inverted flat elements are therefore flipped first.
            If oldModel.Element(elem).IsFlat Then
                If oldModel.Element(elem).Inverted(Nothing) Then
                    Call MeshTools.Invert(oldModel, elem)
                End If
            End If
        Next
        Segments2d = Mesh2dBoundaryListPlanes(oldModel, elemsToDelete)
        ' Line-element segments are added after the face segments and share the same point
        ' numbering below.
        Segments2d.AddRange(Mesh2dBoundaryListLines(oldModel, elemsToDelete, hasError))
        If hasError Then Return

        'Number the nodes used by the boundary segments
        Dim pointIndex(oldModel.NumNodes) As Integer
        ' Nodes used by any segment are marked -1 first, then numbered in ascending node id.
        ' Example: if only nodes 4 and 9 are used, node 4 becomes point 1 and node 9 becomes point
        ' 2, and points holds {4, 9}.
        For Each seg As Mesh2dSegment In Segments2d
            If seg.NumberOfPoints = 2 Then
                pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode1)) = -1
                pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode2)) = -1
            Else
                pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode1)) = -1
                pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNodeMid)) = -1
                pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode2)) = -1
            End If
        Next
        Dim points As New ArrayList
        For n As Integer = 1 To oldModel.NumNodes
            If pointIndex(n) = -1 Then
                points.Add(n)
                pointIndex(n) = points.Count
            End If
        Next
        Dim refinementFactors As New Dictionary(Of Integer, Double)
        ' A later unsuppressed node refinement on the same node overwrites an earlier one. A
        ' factor of 0 means none and is not written.
        For Each refn As IRefinement In parameters.Refinements
            If TypeOf refn Is RefinementNode AndAlso Not refn.Suppressed Then
                refinementFactors(DirectCast(refn, RefinementNode).NodeId) = DirectCast(refn, RefinementNode).Factor
            End If
        Next
        Dim pointsX As New List(Of Double)
        Dim pointsY As New List(Of Double)
        Dim pointsFactor As New List(Of Double)
        For Each point As Integer In points
            pointsX.Add(oldModel.Mesh.X(point))
            pointsY.Add(oldModel.Mesh.Y(point))
            If refinementFactors.ContainsKey(point) Then
                pointsFactor.Add(refinementFactors(point))
            Else
                pointsFactor.Add(0)
            End If
        Next
        For i As Integer = 0 To Segments2d.Count - 1
            Dim seg As Mesh2dSegment = Segments2d(i)
            If seg.NumberOfPoints = 2 Then
                seg.Point1 = pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode1))
                seg.Point2 = pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode2))
            Else
                seg.Point1 = pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode1))
                seg.Point2 = pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNodeMid))
                seg.Point3 = pointIndex(oldModel.Element(seg.elemID).Node(seg.LocalNode2))
            End If
            Segments2d(i) = seg
        Next
        'Use a temporary line element to find the control point of each curved segment
        Dim xIntersect, yIntersect As Double
        ' A placeholder LINE3 element is appended once, and its three nodes are overwritten for
        ' each curved segment. This lets FindIntersectionPoint use the element's shape functions,
        ' and the element is deleted afterwards.
        oldModel.AddElement(ShapeType.LINE3, New Integer() {1, 1, 1})
        For Each seg As Mesh2dSegment In Segments2d
            If seg.NumberOfPoints = 3 Then
                oldModel.ElementNode(oldModel.NumElements, 1) = oldModel.Element(seg.elemID).Node(seg.LocalNode1)
                oldModel.ElementNode(oldModel.NumElements, 2) = oldModel.Element(seg.elemID).Node(seg.LocalNodeMid)
                oldModel.ElementNode(oldModel.NumElements, 3) = oldModel.Element(seg.elemID).Node(seg.LocalNode2)
                FindIntersectionPoint(oldModel.Element(oldModel.NumElements), xIntersect, yIntersect)
                ' For a three-point segment the written middle point is the crossing of the end
                ' tangents, a spline control point, not the midside node's own position.
                pointsX(seg.Point2 - 1) = xIntersect
                pointsY(seg.Point2 - 1) = yIntersect
            End If
        Next
        oldModel.DeleteElement(oldModel.NumElements)

        Dim fileNum As Integer = FreeFile()
        FileOpen(fileNum, filename, OpenMode.Output)
        ' Header lines, then point lines (index, x, y, optional refinement factor), then segment
        ' lines (left domain, right domain, point count, point indices, boundary tag).
        PrintLine(fileNum, "splinecurves2dv2")
        PrintLine(fileNum, "2")
        PrintLine(fileNum, "points")
        For p As Integer = 1 To pointsX.Count
            Print(fileNum, p & vbTab & pointsX(p - 1) & vbTab & pointsY(p - 1))
            If pointsFactor(p - 1) > 0 Then
                PrintLine(fileNum, vbTab & pointsFactor(p - 1))
            Else
                PrintLine(fileNum, "")
            End If
        Next
        PrintLine(fileNum, "segments")
        For Each seg As Mesh2dSegment In Segments2d
            If seg.NumberOfPoints = 2 Then
                PrintLine(fileNum, seg.DomainLeft & vbTab & seg.DomainRight & vbTab & seg.NumberOfPoints & vbTab & seg.Point1 & vbTab & seg.Point2 & vbTab & "-bc=1")
            Else
                PrintLine(fileNum, seg.DomainLeft & vbTab & seg.DomainRight & vbTab & seg.NumberOfPoints & vbTab & seg.Point1 & vbTab & seg.Point2 & vbTab & seg.Point3 & vbTab & "-bc=1")
            End If
        Next
        FileClose(fileNum)

        ' This changes the caller's parameters object. It also lets MeshFileWithNetgen allow
        ' quad-dominated output.
        parameters.VolumeMesh = False

        Dim SubDomains(1) As Integer
        Dim model2d = New ModelData(True)
        Dim exitCode, AANumberOfElementsStraightened As Integer
        ' SubDomains is filled by the volume-file reader with a domain number per new element.
        If MeshFileWithNetgen(filename, SubDomains, Nothing, parameters, model2d, exitCode, AANumberOfElementsStraightened, Nothing) Then
            model.DeleteElements(elemsToDelete, True)
            Dim subDomainLength = model2d.NumNodes
            For a As Integer = 1 To subDomainLength
                ' The inverse of the rotation is its transpose. It is applied before adding the
                ' shift back, the reverse of the forward order.
                model2d.Mesh.Coordinates(a) = Rotate.Transpose().Times(model2d.Mesh.Coordinates(a))
            Next
            For a As Integer = 1 To model2d.NumNodes
                model2d.Mesh.Coordinates(a) = model2d.Mesh.Coordinates(a).Plus(shift)
            Next

            model.Mesh.MergeFrom(model2d.Mesh, Nothing)
            For a As Integer = 1 To model2d.NumElements
                ' This assumes the merged elements occupy the last model2d.NumElements ids.
                ' Subtracting 1 undoes the +1 made when domains were assigned.
                model.Element(model.NumElements - model2d.NumElements + a).ComponentId = SubDomains(a) - 1
            Next
            model.ClearSelection()
        Else
            MsgBox(MeshingFailedMessage())
            Return
        End If
    End Sub

    ''' <summary>
    ''' Computes where the tangents at the two end nodes of a quadratic line element cross. For a
    ''' quarter arc from (1,0) to (0,1), the tangent lines are x=1 and y=1, so the result is (1,1).
    ''' </summary>
    Private Shared Sub FindIntersectionPoint(ByVal thisElement As ElementWrapper, ByRef xIntersect As Double, ByRef yIntersect As Double) 'Called only by planes mesher
        ' Finds the intesection of two splines whose derivatives at the end point is known
        ' Fits a quadratic to second-order points, and direct assignment for points 1 and 3 in a linear element.
        Dim dNdr(20) As Double
        ' Tangents come from shape-function derivatives taken at the parametric positions of local
        ' nodes 1 and 3.
        thisElement.ShapeFunctionDerivatives(thisElement.Node_R(1), 0, 0, dNdr, Nothing, Nothing)
        Dim dx1dr As Double = 0
        Dim dy1dr As Double = 0
        For i As Integer = 1 To thisElement.Etype
            dx1dr += dNdr(i) * thisElement.GetCoordinatesNonDeformed(i, Nothing).X
            dy1dr += dNdr(i) * thisElement.GetCoordinatesNonDeformed(i, Nothing).Y
        Next
        thisElement.ShapeFunctionDerivatives(thisElement.Node_R(3), 0, 0, dNdr, Nothing, Nothing)
        Dim dx1ds As Double = 0
        Dim dy1ds As Double = 0
        For i As Integer = 1 To thisElement.Etype
            dx1ds += dNdr(i) * thisElement.GetCoordinatesNonDeformed(i, Nothing).X
            dy1ds += dNdr(i) * thisElement.GetCoordinatesNonDeformed(i, Nothing).Y
        Next
        Dim theta As Double = Math.Atan2(dy1dr, dx1dr) - Math.Atan2(dy1ds, dx1ds)
        ' Tangents at (nearly) the same angle give no usable crossing, so the midside node
        ' position is used instead.
        If Math.Abs(theta) < 0.00000001 Then
            'Two sides are colinear
            xIntersect = thisElement.GetCoordinatesNonDeformed(2, Nothing).X
            yIntersect = thisElement.GetCoordinatesNonDeformed(2, Nothing).Y
            Return
        End If
        Dim tangentLines As New LittleMatrix(2, 2)
        Dim cF(2) As Double
        ' Each row is the line through an end node with that tangent, written as -ty·x + tx·y =
        ' -ty·px + tx·py. Solving the 2×2 system gives the crossing.
        tangentLines.Value(1, 1) = -dy1dr
        tangentLines.Value(1, 2) = dx1dr
        tangentLines.Value(2, 1) = -dy1ds
        tangentLines.Value(2, 2) = dx1ds
        cF(1) = -dy1dr * thisElement.GetCoordinatesNonDeformed(1, Nothing).X + dx1dr * thisElement.GetCoordinatesNonDeformed(1, Nothing).Y
        cF(2) = -dy1ds * thisElement.GetCoordinatesNonDeformed(3, Nothing).X + dx1ds * thisElement.GetCoordinatesNonDeformed(3, Nothing).Y
        Dim invert As LittleMatrix = tangentLines.Inverse(False, False)
        xIntersect = invert.Value(1, 1) * cF(1) + invert.Value(1, 2) * cF(2)
        yIntersect = invert.Value(2, 1) * cF(1) + invert.Value(2, 2) * cF(2)
    End Sub

    ''' <summary>
    ''' Runs the external mesher on fileName. It writes meshparameters.txt, starts the executable
    ''' chosen by parameters.Mesher, and reads ngmeshed.vol from the temp folder into model. It
    ''' returns True only when that file exists and is read, with exitCode and
    ''' numElementsStraightened reported back.
    ''' </summary>
    Public Shared Function MeshFileWithNetgen(ByVal fileName As String, ByRef SubDomains() As Integer, ByVal geometry As GeometryCad, ByVal parameters As MesherParameters, ByVal model As ModelData, ByRef exitCode As Integer, ByRef numElementsStraightened As Integer, ByVal transform As LittleMatrix) As Boolean
        exitCode = 0
        numElementsStraightened = 0

        'Meshing a CAD geometry:
        Dim cadTriang As GeometryTriangulation = Nothing
        ' Refinements that need a surface triangulation get one only when CAD geometry is given.
        ' If building it fails, those refinements are skipped below rather than aborting.
        If geometry IsNot Nothing Then
            Dim needsTriangulation As Boolean = False
            For Each refn As IRefinement In parameters.Refinements
                needsTriangulation = needsTriangulation Or refn.RequiresTriangulation()
            Next
            If needsTriangulation Then
                cadTriang = GeometryTriangulation.MakeTriangulationWithNetgen(fileName, CInt(GeometryTriangulation.ExtendedTimeOut * 1.1), GeometryCad.MesherDeflection, Nothing, Nothing)
                If cadTriang Is Nothing Then
                    geometry.AddMeshingError("Error generating triangulation. Surface refinement will not be applied.")
                End If
            End If
        End If
        ' The old output file is removed so that a failed run cannot leave a previous mesh to be
        ' read.
        If My.Computer.FileSystem.FileExists(CommonCode.TempFolder & "ngmeshed.vol") Then
            Call My.Computer.FileSystem.DeleteFile(CommonCode.TempFolder & "ngmeshed.vol")
        End If

        Dim meshingControl As Integer = 1
        Dim grading As Double = 0.5
        Dim delaunay As Integer = 0
        Dim safetyFactor As Double = 2.0#
        Dim optimisationSteps As Integer = 1
        Dim surfaceOptimisationSteps As Integer = 3
        Dim volumeoptimisationSteps As Integer = 3
        Dim maxElementSize As Double
        ' CAD geometry is meshed in millimetres, so its sizes are converted; other input uses the
        ' model's native units.
        If geometry IsNot Nothing Then
            maxElementSize = parameters.MaxElementSize.ValueInMillimeter
        Else
            maxElementSize = parameters.MaxElementSize.NativeValue
        End If
        ' A zero maximum size is replaced by a very large fixed value before it is written.
        If maxElementSize = 0 Then maxElementSize = 1.23E+125

        Dim minElementSize As Double
        If geometry IsNot Nothing Then
            minElementSize = parameters.MinElementSize.ValueInMillimeter
        Else
            minElementSize = parameters.MinElementSize.NativeValue
        End If
        Dim gradingParameter As Double = parameters.Grading
        Dim elementsPerEdge As Double = parameters.ElementsPerEdge
        Dim elementsPerCurve As Double = parameters.ElementsPerCurve
        Dim secondOrderInt As Integer
        ' Second-order output is requested from the mesher only for curved edges. Straight-edged
        ' second order is produced afterwards by ChangeElementOrder.
        If parameters.SecondOrder And Not parameters.StraightEdges Then
            secondOrderInt = 1
        Else
            secondOrderInt = 0
        End If
        Dim quadDominatedInt As Integer
        If parameters.QuadDominated And Not parameters.VolumeMesh Then
            quadDominatedInt = 1
        Else
            quadDominatedInt = 0
        End If
        Dim volumeInt As Integer = parameters.volumeMeshInt
        Dim meshSettingsFileName = CommonCode.TempFolder & "meshparameters.txt"

        'Write out the parameters file
        Using stw = New StreamWriter(meshSettingsFileName)
            ' The mesher reads these values by position, one per line, so the order of these
            ' writes must not change.
            stw.WriteLine(CStr(meshingControl))
            stw.WriteLine(CStr(maxElementSize))
            stw.WriteLine(CStr(minElementSize))
            stw.WriteLine(CStr(grading))
            stw.WriteLine(CStr(gradingParameter))
            stw.WriteLine(CStr(elementsPerEdge))
            stw.WriteLine(CStr(elementsPerCurve))
            stw.WriteLine(CStr(delaunay))
            stw.WriteLine(CStr(safetyFactor))
            stw.WriteLine(CStr(secondOrderInt))
            stw.WriteLine(CStr(quadDominatedInt))
            stw.WriteLine(CStr(optimisationSteps))
            stw.WriteLine(CStr(volumeInt))
            stw.WriteLine(CStr(surfaceOptimisationSteps))
            stw.WriteLine(CStr(volumeoptimisationSteps))
            Dim refinementCurvePoints As New List(Of RefinePoint)
            For Each refn As IRefinement In parameters.Refinements
                If Not (refn.RequiresTriangulation() And cadTriang Is Nothing) Then 'Don't make attempt to write out the refinements if they require a triangulation and no triangulation is present.
                    refinementCurvePoints.AddRange(refn.PointsForMesher(cadTriang))
                End If
            Next
            ' Refinement points and sizes are scaled by 1000 to match the millimetre CAD input.
            If geometry IsNot Nothing Then
                'convert from units of m to mm
                Dim curvePoints As New List(Of RefinePoint)
                For Each rf As RefinePoint In refinementCurvePoints
                    curvePoints.Add(New RefinePoint(rf.Position.Times(1000), rf.maxSize * 1000))
                Next
                refinementCurvePoints = curvePoints
            End If
            ' The count line is followed by four lines per point: X, Y, Z and maximum size.
            stw.WriteLine(CStr(refinementCurvePoints.Count))
            For Each pt As RefinePoint In refinementCurvePoints
                stw.WriteLine(CStr(pt.Position.X))
                stw.WriteLine(CStr(pt.Position.Y))
                stw.WriteLine(CStr(pt.Position.Z))
                stw.WriteLine(CStr(pt.maxSize))
            Next
        End Using


        Dim oRunProc As Process = Nothing
        Try
            oRunProc = New Process()
            Dim startInfo = oRunProc.StartInfo
            startInfo.WindowStyle = ProcessWindowStyle.Normal
            startInfo.WorkingDirectory = CommonCode.TempFolder
            ' The executable is looked up in a subfolder next to the running assembly.
            Dim shellPath = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
            Select Case parameters.Mesher
                Case MesherParameters.MesherType.Netgen
                    shellPath = shellPath & "\ngmesh\ngmesh.exe"
                Case MesherParameters.MesherType.Netgen6
                    shellPath = shellPath & "\ngmesh6\ngmesh.exe"
                Case Else
                    ' An unknown mesher type throws here and is reported by the Catch like a
                    ' missing executable.
                    Throw New Exception("E123453")
            End Select
            Dim args As String = Chr(34) & fileName & Chr(34) & " " & Chr(34) & meshSettingsFileName & Chr(34)
            startInfo.FileName = shellPath
            startInfo.Arguments = args
            oRunProc.Start()
            ' The call blocks until the mesher process exits.
            oRunProc.WaitForExit()
            exitCode = oRunProc.ExitCode
            oRunProc.Close()
        Catch ex As Exception
            MessageBox.Show("Could not start mesher " & oRunProc.StartInfo.FileName)
            exitCode = -2 'missing netgen exe
        End Try
        If exitCode = 0 Then
            If My.Computer.FileSystem.FileExists(CommonCode.TempFolder & "ngmeshed.vol") Then
                Dim succeeded As Boolean = ModelData.ReadNetGenVolFile(CommonCode.TempFolder & "ngmeshed.vol", SubDomains, geometry IsNot Nothing, geometry IsNot Nothing, model)
                If succeeded Then
                    If geometry IsNot Nothing Then model.Mesh.ChangeUnitsFromMillimeter()
                    ' The optional transform is applied before straightening or changing element
                    ' order, so those steps see the final coordinates.
                    CommonUtilities.TransformPoints(model.NumNodes, Function(pointNo) model.Mesh.Coordinates(pointNo), Sub(pointNo As Integer, value As VectorDouble) model.Mesh.Coordinates(pointNo) = value, transform) 'needs to be performed before mesh improvements
                    If parameters.SecondOrder And Not parameters.StraightEdges And parameters.StraightenBadElements Then
                        numElementsStraightened = MeshTools.StraightenBadElements(model)
                    End If
                    If parameters.SecondOrder And parameters.StraightEdges Then
                        MeshTools.ChangeElementOrder(model, model.AllRealElementIds(), True, True, New SlowThreadBgw())
                    End If
                    Return True
                Else
                    Return False
                End If
            Else
                MsgBox("Could not find mesh file")
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Retessellates the given surface elements. They are written as an STL file and meshed, then
    ''' replaced by the result, which is assigned the component that most of the originals used.
    ''' </summary>
    Public Shared Function Remesh3D(ByVal Model As ModelData, originalElements As IEnumerable(Of Integer), parameters As MesherParameters) As Boolean
        'Create a new model from original mesh with list of faces
        Dim newModel = New ModelData(True)
        ' All nodes are copied in id order so the copied elements can keep their original node
        ' ids.
        Dim elementNodeCount As Integer
        For jj As Integer = 1 To Model.NumNodes
            newModel.AddNode(Model.Mesh.X(jj), Model.Mesh.Y(jj), Model.Mesh.Z(jj))
        Next
        Dim componentIds = New Dictionary(Of Integer, Integer)()
        For Each elem In originalElements
            Dim cId As Integer = Model.Element(elem).ComponentId
            If Not componentIds.ContainsKey(cId) Then
                componentIds(cId) = 0
            End If
            componentIds(cId) = componentIds(cId) + 1
        Next

        Dim surfaceElemComponent As Integer = 0
        Dim surfaceElemComponentCount As Integer = 0
        ' The most frequent component wins; on equal counts the first one reached keeps it because
        ' the comparison is strict.
        For Each cId In componentIds.Keys
            If componentIds(cId) > surfaceElemComponentCount Then
                surfaceElemComponentCount = componentIds(cId)
                surfaceElemComponent = cId
            End If
        Next
        Dim ListOfNodes(19) As Integer
        For Each elem In originalElements
            elementNodeCount = Model.Element(elem).Etype
            For jj As Integer = 1 To elementNodeCount
                ListOfNodes(jj - 1) = Model.Element(elem).Node(jj)
            Next
            newModel.AddElement(Model.Element(elem).Shape, ListOfNodes)
        Next
        Dim modelSoanerFileName As String = CommonCode.TempFolder & "shell.stl"
        If My.Computer.FileSystem.FileExists(modelSoanerFileName) Then My.Computer.FileSystem.DeleteFile(modelSoanerFileName)

        'Create Stl file
        StlFile.WriteSTLasciiFile(newModel, modelSoanerFileName, UnitClass.UnitOfPrefinedSystem(PredefinedSystemType.SI, QuantityType.First))

        ' These settings are overwritten on the caller's parameters object.
        parameters.ElementsPerEdge = 3
        parameters.ElementsPerCurve = 3

        Dim newModel3d = New ModelData(True)
        Dim exitCode, numElementsStraightened As Integer
        If MeshFileWithNetgen(modelSoanerFileName, Nothing, Nothing, parameters, newModel3d, exitCode, numElementsStraightened, Nothing) Then
            'Remesh on 3d surface
            Model.DeleteElements(originalElements, True)
            Dim mergeMap = New Dictionary(Of Integer, Integer)()
            ' mergeMap pairs component 0 of the new mesh with the chosen original component for
            ' MergeFrom.
            mergeMap(0) = surfaceElemComponent
            Model.Mesh.MergeFrom(newModel3d.Mesh, mergeMap)
            Model.ClearSelection()
            Return True
        Else
            MsgBox(MeshingFailedMessage())
            Return False
        End If
    End Function

    Public Shared Function MeshingFailedMessage() As String
        Return "Meshing failed."
    End Function

    ''' <summary>
    ''' Builds a multi-line message whose mesher suggestions use the option labels from
    ''' frmCADmesher.
    ''' </summary>
    Public Shared Function CadMeshingFailedMessage(count As Integer) As String
        Return "Meshing failed on " & CommonUtilities.NThings(count, "part") & "." & vbNewLine &
        "Suggestions:" & vbNewLine &
        "- Make a surface mesh to identify problem areas." & vbNewLine &
        "- Remove fine detail, intersecting surfaces, non-manifold geometry, etc." & vbNewLine &
        "- Try the " & frmCADmesher.optNetgen.Text & " or " & frmCADmesher.optGmsh.Text & " meshers."
    End Function

End Class
