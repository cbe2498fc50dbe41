' Mesh editing helpers that create shared mid-edge nodes, map a refined element's faces onto its
' children, extrude element faces into stacked layers of new elements, and reorder element nodes
' through numbered templates. AddBetween and SetLinks share a dictionary keyed by node pairs, so
' AddBetween must run for a pair before SetLinks links to it. Extrusion runs as a pipeline over
' one face list: ExtrudeRemoveUnusableFaces drops faces in place, ExtrudeFindNodesFromFaces builds
' a per-node table with a quadratic flag, and ExtrudeCreateElementsFromFaces reads each entry's
' FirstNewNode, which must already point at a consecutive run of new node IDs for that node. New
' nodes and elements are appended, and several methods find them by counting from NumNodes or
' NumElements.
Imports SlimDX

Partial Friend Class MeshTools

    ''' <summary>Returns the node between local nodes L1 and L2 of an element, creating it at their midpoint if it does not exist yet</summary>
    Private Shared Function AddBetween(model As ModelData, OrigEl As Integer, L1 As Integer, L2 As Integer, ByRef MidNodes As Dictionary(Of NodePair, Integer), Optional ForceNID As Integer = 0) As Integer
        ' Holds the ID recorded for the pair when the pair is new: either a freshly appended node
        ' or ForceNID.
        Dim newNID As Integer
        Dim node1 = model.Element(OrigEl).Node(L1)
        Dim node2 = model.Element(OrigEl).Node(L2)
        ' A repeated call for the same pair skips creation and returns the stored ID, so the node
        ' is neither added again nor moved.
        If Not MidNodes.ContainsKey(New NodePair(node1, node2)) Then
            If ForceNID = 0 Then
                ' The node is created at the origin as a placeholder, and its real position is
                ' written below once its ID is known. NumNodes right after AddNode is taken as the
                ' new node's ID.
                model.AddNode(0.0, 0.0, 0.0)
                newNID = model.NumNodes
            Else
                ' With ForceNID, no node is added here. The given ID is recorded for the pair and
                ' its coordinates are overwritten below.
                newNID = ForceNID
            End If
            MidNodes(New NodePair(node1, node2)) = newNID
            Dim rst As New VectorDouble
            ' The midpoint is taken in the element's parametric r, s, t space and then mapped to
            ' model coordinates, so the node follows the element's own mapping rather than the
            ' straight average of the two XYZ positions. For example, local nodes at r = -1 and r
            ' = 1 give r = 0.
            rst.X = (model.Element(OrigEl).Node_R(L1) + model.Element(OrigEl).Node_R(L2)) / 2.0
            rst.Y = (model.Element(OrigEl).Node_S(L1) + model.Element(OrigEl).Node_S(L2)) / 2.0
            rst.Z = (model.Element(OrigEl).Node_T(L1) + model.Element(OrigEl).Node_T(L2)) / 2.0
            model.Mesh.Coordinates(newNID) = model.Element(OrigEl).TransformRSTtoXYZ(rst, Nothing)
        End If
        Return MidNodes(New NodePair(node1, node2))
    End Function

    ''' <summary>Sets a local node of a new element to a node of element EID, or to the mid node between two of its nodes if L2 is given</summary>
    Private Shared Sub SetLinks(model As ModelData, ByRef MidNodes As Dictionary(Of NodePair, Integer), NewEID As Integer, LocalNode As Integer, EID As Integer, L1 As Integer, Optional L2 As Integer = 0)
        ' L2 = 0 means a plain corner link: the new element simply shares the original element's
        ' node at local position L1.
        If L2 = 0 Then
            model.ElementNode(NewEID, LocalNode) = model.Element(EID).Node(L1)
            Return
        End If
        ' The pair must already be in MidNodes from an earlier AddBetween with the same two local
        ' nodes, otherwise the Dictionary indexer throws KeyNotFoundException. MidNodes is only
        ' read here, although it is passed ByRef.
        model.ElementNode(NewEID, LocalNode) = MidNodes(New NodePair(model.Element(EID).Node(L1), model.Element(EID).Node(L2)))
    End Sub


#Region "Extrude"
    ''' <summary>Returns the faces of the newly created elements that lie on the given face of the original element</summary>
    Private Shared Function RefineFaceList(shape As ShapeType, originalFaceID As Integer, numberOfElements As Integer) As List(Of AFace)
        ' numberOfElements is the element count after the children were appended, so each child is
        ' found by its offset back from the newest element, where offset 0 is the last child
        ' created. Each returned face keeps the original face ID. A shape or face ID without a
        ' case yields an empty list.
        Dim newfaceList As New List(Of AFace)
        Select Case shape
            ' Two children: face 1 lies on both, and faces 2 and 3 each lie on one. With
            ' numberOfElements = 50, face 2 maps to element 49 and face 3 to element 50.
            Case ShapeType.Line2, ShapeType.Line3
                Select Case originalFaceID
                    Case 1
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 2
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 3
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select
            ' Four children at offsets 3 to 0. Each edge face maps to two of them, and faces 5 and
            ' 6 map to all four. Face 4 has no case here and gives an empty list.
            Case ShapeType.Tri3, ShapeType.Tri6
                Select Case originalFaceID
                    Case 1
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 2
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 3
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 5, 6
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select
            ' Same four-child layout as the triangles, plus a fourth edge face that pairs the last
            ' child with the first (offsets 0 and 3).
            Case ShapeType.Quad4, ShapeType.Quad8
                Select Case originalFaceID
                    Case 1
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 2
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 3
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 4
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 5, 6
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select
            ' Eight children at offsets 7 to 0, four listed for each of the four faces.
            Case ShapeType.Tet4, ShapeType.Tet10
                Select Case originalFaceID
                    Case 1
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 2
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 3
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 4
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                End Select
            ' Ten children at offsets 9 to 0. Face 5 takes offsets 9 to 6, and each of faces 1 to
            ' 4 takes offset 5, two of offsets 9 to 6 and one of offsets 3 to 0.
            Case ShapeType.Pyr5, ShapeType.Pyr13
                Select Case originalFaceID
                    Case 1
                        newfaceList.Add(New AFace(numberOfElements - 9, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 8, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 2
                        newfaceList.Add(New AFace(numberOfElements - 8, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 3
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 4
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 9, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 5
                        newfaceList.Add(New AFace(numberOfElements - 9, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 8, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                End Select
            ' Eight children at offsets 7 to 0, four listed for each of the five faces.
            Case ShapeType.Wedge6, ShapeType.Wedge15
                Select Case originalFaceID
                    Case 1
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 2
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 3
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 4
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 5
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select
            ' Hex8 and MaxShape share the eight-child layout. Example: face 6 with
            ' numberOfElements = 80 returns elements 76, 73, 80 and 77, in that order.
            Case ShapeType.Hex8, ShapeType.MaxShape
                Select Case originalFaceID
                    Case 1
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                    Case 2
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 3
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 4
                        newfaceList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 5
                        newfaceList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 6
                        newfaceList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 0, originalFaceID))
                        newfaceList.Add(New AFace(numberOfElements - 3, originalFaceID))
                End Select
        End Select

        Return newfaceList
    End Function


    ''' <summary>Find whether an originating node is quadratic or not and store quadratic info in a dictionary which is also returned</summary> 
    Private Shared Function ExtrudeFindNodesFromFaces(
                                    model As ModelData,
                                    OriginatingFaces As IList(Of AFace)) _
                                    As Dictionary(Of Integer, OrigNodeProps)

        ' Keyed by global node ID, so a node shared by several listed faces gets a single entry.
        Dim origNodes As New Dictionary(Of Integer, OrigNodeProps)
        Dim NewProps As OrigNodeProps
        For Each face In OriginatingFaces
            Dim oldElemID = face.ElemID
            ' First pass covers corner nodes only. A face with any mid nodes marks all its corners
            ' quadratic.
            For i = 1 To model.Element(oldElemID).NumFaceCornerNodes(face.FaceID)
                Dim nodeNumber = model.Element(oldElemID).FaceCornerNode(i, face.FaceID)
                Dim isQuad As Boolean
                If model.Element(oldElemID).NumFaceMidNodes(face.FaceID) > 0 Then
                    isQuad = True
                Else
                    isQuad = False
                End If
                ' Once any face using a corner is quadratic the flag stays set, because a linear
                ' face never clears it. Example: a corner shared by a Quad4 face and a Quad8 face
                ' ends up quadratic whichever face is visited first.
                If Not origNodes.ContainsKey(model.Element(oldElemID).Node(nodeNumber)) Then
                    NewProps = New OrigNodeProps
                    NewProps.Quadratic = isQuad
                    origNodes.Add(model.Element(oldElemID).Node(nodeNumber), NewProps)
                Else
                    If isQuad Then origNodes(model.Element(oldElemID).Node(nodeNumber)).Quadratic = True
                End If
            Next
        Next

        ' This second pass runs after every corner is entered, so a node already present as a
        ' corner keeps its flag. Mid nodes are added as not quadratic, which gives them one new
        ' node per layer in the element builder.
        For Each faceRef In OriginatingFaces
            Dim oldElemID As Integer = faceRef.ElemID
            For i = 1 To model.Element(oldElemID).NumFaceMidNodes(faceRef.FaceID)
                ' Only the first four mid nodes are entered, matching the Math.Min(..., 4) limit
                ' the element builder uses when it reads mid nodes.
                If i < 5 Then
                    Dim nodeNumber = model.Element(oldElemID).FaceMidsideNode(i, faceRef.FaceID)
                    If Not origNodes.ContainsKey(model.Element(oldElemID).Node(nodeNumber)) Then
                        NewProps = New OrigNodeProps
                        NewProps.Quadratic = False
                        origNodes.Add(model.Element(oldElemID).Node(nodeNumber), NewProps)
                    End If
                End If
            Next
        Next

        ' FirstNewNode is never assigned here. It must be filled in before this table is passed to
        ' ExtrudeCreateElementsFromFaces.
        Return origNodes
    End Function

    ''' <summary>Create hexes or wedges, from quads or tris. If the face wrappers are line2 or line3, adds quads</summary>
    ''' <param name="normalDirection">If an entity is flat and has a normal, this says whether to create dx in its normal direction (1) or opposite direction (-1)</param>
    Private Shared Sub ExtrudeCreateElementsFromFaces(
                                    model As ModelData,
                                    OriginatingFaces As IEnumerable(Of AFace),
                                    originatingNodes As Dictionary(Of Int32, OrigNodeProps),
                                    normalDirection As Integer,
                                    NumberOfElements As Int32,
                                    Optional selectNewElements As Boolean = True,
                                    Optional preserveNamedSelections As Boolean = False
                                    )

        ' Index 0 of these arrays is unused: slots 1 to 4 hold face corner nodes and 1 to 5 hold
        ' mid nodes, in the face's own order. NewFace* hold the bottom nodes of the current layer
        ' and NewOri* hold the top nodes.
        Dim NewFaceNodes(4) As Int32
        Dim NewFaceMidNodes(5) As Int32
        Dim NewOriNodes(4) As Int32
        Dim NewOriMidNodes(5) As Int32

        ' Element count before any extrusion, used at the end to select every element this call
        ' appends.
        Dim origNumElements As Int32 = model.NumElements
        Dim softwareTypeGuess As ShapeType
        Dim farthestDisplacement As VectorDouble
        For Each faceRef In OriginatingFaces
            Dim oldElemID As Integer = faceRef.ElemID
            Dim ReverseNormal As Boolean
            ' Tri and quad faces choose their node order from geometry. Line faces fall through to
            ' the flat-element rule below.
            If model.Element(oldElemID).FaceShape(faceRef.FaceID) = FaceShapeType.Tri3 _
              Or model.Element(oldElemID).FaceShape(faceRef.FaceID) = FaceShapeType.Tri6 _
              Or model.Element(oldElemID).FaceShape(faceRef.FaceID) = FaceShapeType.Quad4 _
              Or model.Element(oldElemID).FaceShape(faceRef.FaceID) = FaceShapeType.Quad8 Then

                'set ReverseNormal to whether the element normal approx is dotted with the face intended to extrude
                Dim maxdist = 0.0, dist As Double
                Dim closestCornerNode, farthestMidNode As Int32
                ' Finds the corner whose first new node is farthest from it and keeps that
                ' displacement as the extrusion direction. For a quadratic corner FirstNewNode is
                ' the first mid-height node, which points the same way.
                For i = 1 To model.Element(oldElemID).NumFaceCornerNodes(faceRef.FaceID)
                    closestCornerNode = model.Element(oldElemID).Node(model.Element(oldElemID).FaceCornerNode(i, faceRef.FaceID))
                    farthestMidNode = originatingNodes(closestCornerNode).FirstNewNode
                    'set dist to the distance between these two nodes
                    dist = model.Mesh.Coordinates(farthestMidNode).Minus(model.Mesh.Coordinates(closestCornerNode)).Magnitude()
                    If dist > maxdist Then
                        'dist is new maximum
                        farthestDisplacement = model.Mesh.Coordinates(farthestMidNode).Minus(model.Mesh.Coordinates(closestCornerNode))
                        maxdist = dist
                    End If
                Next i
                ' A displacement at or behind the face's approximate normal (dot product not
                ' positive) reverses the order in which the face's corners are written into each
                ' new element.
                ReverseNormal = model.Element(faceRef.ElemID).Face(faceRef.FaceID).NormalApprox(Nothing).Dot(farthestDisplacement) <= 0
            Else
                ' Only faces below ID 5 of a flat element consult normalDirection. -1 reverses the
                ' order, while 1 or any other value keeps it. Every other face keeps the order.
                If model.Element(oldElemID).IsFlat And faceRef.FaceID < 5 Then
                    If normalDirection = 1 Then
                        ReverseNormal = False
                    ElseIf normalDirection = -1 Then
                        ReverseNormal = True
                    Else
                        ReverseNormal = False
                    End If
                Else
                    ReverseNormal = False
                End If
            End If

            Dim firstNewEID = model.NumElements + 1

            ' One buffer is reused for every layer and face. Each shape case below writes only its
            ' own leading slots (4, 6, 8, 15 or 20) before AddElement.
            Dim NewNodes(20) As Int32

            Dim indexinum As Integer
            indexinum = NumberOfElements
            ' One new element per layer, stacked outward from the original face, so layer j sits
            ' on top of layer j - 1.
            For j = 1 To indexinum
                ' Each face is extruded one dimension up: a line gives a quad, a triangle a wedge
                ' and a quadrilateral a hex, with quadratic faces giving the quadratic shape.
                ' MaxShape is the shape used for Quad8 faces.
                Select Case model.Element(oldElemID).FaceShape(faceRef.FaceID)
                    Case FaceShapeType.Line2
                        softwareTypeGuess = ShapeType.Quad4
                    Case FaceShapeType.Line3
                        softwareTypeGuess = ShapeType.Quad8
                    Case FaceShapeType.Tri3
                        softwareTypeGuess = ShapeType.Wedge6
                    Case FaceShapeType.Tri6
                        softwareTypeGuess = ShapeType.Wedge15
                    Case FaceShapeType.Quad4
                        softwareTypeGuess = ShapeType.Hex8
                    Case FaceShapeType.Quad8
                        softwareTypeGuess = ShapeType.MaxShape
                End Select

                'set NewFaceNodes to the nodes of the face being extruded
                If j = 1 Then
                    ' In the first layer the bottom is the original face itself.
                    For i = 1 To model.Element(oldElemID).NumFaceCornerNodes(faceRef.FaceID)
                        NewFaceNodes(i) = model.Element(oldElemID).Node(model.Element(oldElemID).FaceCornerNode(i, faceRef.FaceID))
                    Next
                    For i = 1 To model.Element(oldElemID).NumFaceMidNodes(faceRef.FaceID)
                        NewFaceMidNodes(i) = model.Element(oldElemID).Node(model.Element(oldElemID).FaceMidsideNode(i, faceRef.FaceID))
                    Next
                    'if quadratic add one node to start node
                    For i = 1 To model.Element(oldElemID).NumFaceCornerNodes(faceRef.FaceID)
                        ' The top of layer 1 is FirstNewNode for a linear node or FirstNewNode + 1
                        ' for a quadratic one. A quadratic node's run alternates mid-height and
                        ' top nodes, starting with a mid-height node.
                        If originatingNodes(NewFaceNodes(i)).Quadratic Then
                            NewOriNodes(i) = originatingNodes(NewFaceNodes(i)).FirstNewNode + 1
                        Else
                            NewOriNodes(i) = originatingNodes(NewFaceNodes(i)).FirstNewNode
                        End If
                    Next
                    For i = 1 To Math.Min(model.Element(oldElemID).NumFaceMidNodes(faceRef.FaceID), 4) '  ignore orientation node on bricks
                        If originatingNodes(NewFaceMidNodes(i)).Quadratic Then
                            NewOriMidNodes(i) = originatingNodes(NewFaceMidNodes(i)).FirstNewNode + 1
                        Else
                            NewOriMidNodes(i) = originatingNodes(NewFaceMidNodes(i)).FirstNewNode
                        End If
                    Next
                Else
                    ' In later layers the bottom is the previous layer's top: FirstNewNode + 2j -
                    ' 3 for a quadratic node and FirstNewNode + j - 2 for a linear one. Example
                    ' with FirstNewNode = 500 and j = 3: the quadratic bottom is 503 and the
                    ' linear bottom is 501.
                    For i = 1 To model.Element(oldElemID).NumFaceCornerNodes(faceRef.FaceID)
                        NewFaceNodes(i) = model.Element(oldElemID).Node(model.Element(oldElemID).FaceCornerNode(i, faceRef.FaceID))
                        If originatingNodes(NewFaceNodes(i)).Quadratic Then
                            NewFaceNodes(i) = originatingNodes(NewFaceNodes(i)).FirstNewNode + j * 2 - 3
                        Else
                            NewFaceNodes(i) = originatingNodes(NewFaceNodes(i)).FirstNewNode + j - 2
                        End If
                    Next
                    For i = 1 To Math.Min(model.Element(oldElemID).NumFaceMidNodes(faceRef.FaceID), 4)
                        NewFaceMidNodes(i) = model.Element(oldElemID).Node(model.Element(oldElemID).FaceMidsideNode(i, faceRef.FaceID))
                        If originatingNodes(NewFaceMidNodes(i)).Quadratic Then
                            NewFaceMidNodes(i) = originatingNodes(NewFaceMidNodes(i)).FirstNewNode + j * 2 - 3
                        Else
                            NewFaceMidNodes(i) = originatingNodes(NewFaceMidNodes(i)).FirstNewNode + j - 2
                        End If
                    Next

                    ' Top nodes sit one step further along the run, or two steps for quadratic
                    ' nodes. Continuing the example, the quadratic top is 505 with its mid-height
                    ' node at 504, and the linear top is 502.
                    For i = 1 To model.Element(oldElemID).NumFaceCornerNodes(faceRef.FaceID)
                        If originatingNodes(model.Element(oldElemID).Node(model.Element(oldElemID).FaceCornerNode(i, faceRef.FaceID))).Quadratic Then
                            NewOriNodes(i) = NewFaceNodes(i) + 2
                        Else
                            NewOriNodes(i) = NewFaceNodes(i) + 1
                        End If
                    Next
                    For i = 1 To Math.Min(model.Element(oldElemID).NumFaceMidNodes(faceRef.FaceID), 4)
                        If originatingNodes(model.Element(oldElemID).Node(model.Element(oldElemID).FaceMidsideNode(i, faceRef.FaceID))).Quadratic Then
                            NewOriMidNodes(i) = NewFaceMidNodes(i) + 2
                        Else
                            NewOriMidNodes(i) = NewFaceMidNodes(i) + 1
                        End If
                    Next
                End If

                ' Each case writes the corner nodes bottom first, then top, and reverses the
                ' corner order when ReverseNormal is set. A quadratic node's mid-height node is
                ' always taken as its top node minus one.
                Select Case softwareTypeGuess
                    Case ShapeType.Quad4
                        If ReverseNormal Then
                            ' For a line face the quad runs along the bottom edge and back along
                            ' the top edge, so the top corners appear in the opposite order to the
                            ' bottom ones. ReverseNormal swaps which end the quad starts from.
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(2) : NewNodes(2) = NewOriNodes(2) : NewNodes(3) = NewOriNodes(1)
                        Else
                            NewNodes(0) = NewFaceNodes(2) : NewNodes(1) = NewFaceNodes(1) : NewNodes(2) = NewOriNodes(1) : NewNodes(3) = NewOriNodes(2)
                        End If
                    Case ShapeType.Quad8
                        If ReverseNormal Then
                            ' Quad8 slots alternate corner and mid node around the perimeter: a
                            ' bottom corner, the bottom mid node, the other bottom corner, its
                            ' mid-height node, the top corner above it, the top mid node, the
                            ' remaining top corner and its mid-height node.
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceMidNodes(1) : NewNodes(2) = NewFaceNodes(2) : NewNodes(3) = NewOriNodes(2) - 1 : NewNodes(4) = NewOriNodes(2) : NewNodes(5) = NewOriMidNodes(1) : NewNodes(6) = NewOriNodes(1) : NewNodes(7) = NewOriNodes(1) - 1
                        Else
                            NewNodes(0) = NewFaceNodes(2) : NewNodes(1) = NewFaceMidNodes(1) : NewNodes(2) = NewFaceNodes(1) : NewNodes(3) = NewOriNodes(1) - 1 : NewNodes(4) = NewOriNodes(1) : NewNodes(5) = NewOriMidNodes(1) : NewNodes(6) = NewOriNodes(2) : NewNodes(7) = NewOriNodes(2) - 1
                        End If
                    Case ShapeType.Wedge6
                        If ReverseNormal Then
                            ' Slots 0 to 2 hold the bottom triangle and slots 3 to 5 the top one.
                            ' Reversing swaps the second and third corners on both.
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(3) : NewNodes(2) = NewFaceNodes(2)
                            NewNodes(3) = NewOriNodes(1) : NewNodes(4) = NewOriNodes(3) : NewNodes(5) = NewOriNodes(2)
                        Else
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(2) : NewNodes(2) = NewFaceNodes(3)
                            NewNodes(3) = NewOriNodes(1) : NewNodes(4) = NewOriNodes(2) : NewNodes(5) = NewOriNodes(3)
                        End If
                    Case ShapeType.Wedge15
                        If ReverseNormal Then
                            ' Slots 6 to 8 hold bottom mid nodes, 9 to 11 the mid-height nodes
                            ' above each corner and 12 to 14 the top mid nodes. The reversed case
                            ' lists mid nodes 3, 2, 1 to follow the reversed corner order.
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(3) : NewNodes(2) = NewFaceNodes(2)
                            NewNodes(3) = NewOriNodes(1) : NewNodes(4) = NewOriNodes(3) : NewNodes(5) = NewOriNodes(2)
                            NewNodes(6) = NewFaceMidNodes(3) : NewNodes(7) = NewFaceMidNodes(2) : NewNodes(8) = NewFaceMidNodes(1)
                            NewNodes(9) = NewOriNodes(1) - 1 : NewNodes(10) = NewOriNodes(3) - 1 : NewNodes(11) = NewOriNodes(2) - 1
                            NewNodes(12) = NewOriMidNodes(3) : NewNodes(13) = NewOriMidNodes(2) : NewNodes(14) = NewOriMidNodes(1)
                        Else
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(2) : NewNodes(2) = NewFaceNodes(3)
                            NewNodes(3) = NewOriNodes(1) : NewNodes(4) = NewOriNodes(2) : NewNodes(5) = NewOriNodes(3)
                            NewNodes(6) = NewFaceMidNodes(1) : NewNodes(7) = NewFaceMidNodes(2) : NewNodes(8) = NewFaceMidNodes(3)
                            NewNodes(9) = NewOriNodes(1) - 1 : NewNodes(10) = NewOriNodes(2) - 1 : NewNodes(11) = NewOriNodes(3) - 1
                            NewNodes(12) = NewOriMidNodes(1) : NewNodes(13) = NewOriMidNodes(2) : NewNodes(14) = NewOriMidNodes(3)
                        End If
                    Case ShapeType.Hex8
                        If ReverseNormal Then
                            ' Reversal keeps corner 1 first and walks the quad the other way,
                            ' 1-4-3-2, on both bottom and top.
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(4) : NewNodes(2) = NewFaceNodes(3) : NewNodes(3) = NewFaceNodes(2)
                            NewNodes(4) = NewOriNodes(1) : NewNodes(5) = NewOriNodes(4) : NewNodes(6) = NewOriNodes(3) : NewNodes(7) = NewOriNodes(2)
                        Else
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(2) : NewNodes(2) = NewFaceNodes(3) : NewNodes(3) = NewFaceNodes(4)
                            NewNodes(4) = NewOriNodes(1) : NewNodes(5) = NewOriNodes(2) : NewNodes(6) = NewOriNodes(3) : NewNodes(7) = NewOriNodes(4)
                        End If
                    Case ShapeType.MaxShape
                        If ReverseNormal Then
                            ' Slots 8 to 11 hold bottom mid nodes, 12 to 15 mid-height nodes and
                            ' 16 to 19 top mid nodes, with the same reversal pattern as Wedge15.
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(4) : NewNodes(2) = NewFaceNodes(3) : NewNodes(3) = NewFaceNodes(2)
                            NewNodes(4) = NewOriNodes(1) : NewNodes(5) = NewOriNodes(4) : NewNodes(6) = NewOriNodes(3) : NewNodes(7) = NewOriNodes(2)
                            NewNodes(8) = NewFaceMidNodes(4) : NewNodes(9) = NewFaceMidNodes(3) : NewNodes(10) = NewFaceMidNodes(2) : NewNodes(11) = NewFaceMidNodes(1)
                            NewNodes(12) = NewOriNodes(1) - 1 : NewNodes(13) = NewOriNodes(4) - 1 : NewNodes(14) = NewOriNodes(3) - 1 : NewNodes(15) = NewOriNodes(2) - 1
                            NewNodes(16) = NewOriMidNodes(4) : NewNodes(17) = NewOriMidNodes(3) : NewNodes(18) = NewOriMidNodes(2) : NewNodes(19) = NewOriMidNodes(1)
                        Else
                            NewNodes(0) = NewFaceNodes(1) : NewNodes(1) = NewFaceNodes(2) : NewNodes(2) = NewFaceNodes(3) : NewNodes(3) = NewFaceNodes(4)
                            NewNodes(4) = NewOriNodes(1) : NewNodes(5) = NewOriNodes(2) : NewNodes(6) = NewOriNodes(3) : NewNodes(7) = NewOriNodes(4)
                            NewNodes(8) = NewFaceMidNodes(1) : NewNodes(9) = NewFaceMidNodes(2) : NewNodes(10) = NewFaceMidNodes(3) : NewNodes(11) = NewFaceMidNodes(4)
                            NewNodes(12) = NewOriNodes(1) - 1 : NewNodes(13) = NewOriNodes(2) - 1 : NewNodes(14) = NewOriNodes(3) - 1 : NewNodes(15) = NewOriNodes(4) - 1
                            NewNodes(16) = NewOriMidNodes(1) : NewNodes(17) = NewOriMidNodes(2) : NewNodes(18) = NewOriMidNodes(3) : NewNodes(19) = NewOriMidNodes(4)

                        End If
                End Select


                ' The element is appended, so model.NumElements is its ID in the lines that
                ' follow. The component is inherited from the source element.
                model.AddElement(softwareTypeGuess, NewNodes)
                model.Element(model.NumElements).ComponentId = model.Element(oldElemID).ComponentId

                'if extruded from a flat element, give the new element the old element's orientation
                If model.Element(oldElemID).IsFlat AndAlso model.Element(model.NumElements).IsFlat Then
                    ' Orientation is carried over only when both the old and the new element are
                    ' flat, and the shell offset goes with it.
                    Dim newOr = model.Element(oldElemID).PerElementOrientation.DeepCopy
                    model.Mesh.Element(model.NumElements).SetPerElementOrientation(newOr.OrientationWay, newOr.VectorU, newOr.VectorV, newOr.AngleWithUnit)
                    model.Element(model.NumElements).PerElementShellOffset = model.Element(oldElemID).PerElementShellOffset
                End If

                ' A volume source that yields a volume element passes on its orientation too, but
                ' no shell offset is copied in this case.
                If model.Element(oldElemID).IsVolume AndAlso model.Element(model.NumElements).IsVolume Then
                    Dim newOr = model.Element(oldElemID).PerElementOrientation.DeepCopy
                    model.Mesh.Element(model.NumElements).SetPerElementOrientation(newOr.OrientationWay, newOr.VectorU, newOr.VectorV, newOr.AngleWithUnit)
                End If

                If preserveNamedSelections Then
                    'If the extruded element around which the new elements have been created is part of named selections, 
                    'the new elements will be added to these named selections. 
                    model.NamedSelections.IfHasAllElementsThenAddElement(model.NumElements, {oldElemID})
                End If

            Next j
        Next

        If selectNewElements Then
            model.ClearSelection()
            model.NamedSelections.CurrentType(model) = SelectionType.Elements
            ' Relies on new elements taking consecutive IDs after origNumElements, so every
            ' element made by this call, across all faces and layers, is selected.
            For EID = origNumElements + 1 To model.NumElements
                model.NamedSelections.AddElement(model, Nothing, EID)
            Next
        End If
    End Sub

    ''' <summary>Removes from a list of faces any that are lines, or that do not exist in the model, and reports a warning for these.</summary>
    Private Shared Sub ExtrudeRemoveUnusableFaces(model As ModelData, OriginatingFaces As IList(Of AFace), normal As Boolean)
        ' Bit flags, so each kind of warning is reported once, however many faces trigger it.
        Const linewarn = 1, endfacewarn = 2, coincidentwarn = 4
        Dim warn As Integer
        ' Walks backwards so RemoveAt does not shift faces that are still to be visited.
        For fN As Int32 = OriginatingFaces.Count - 1 To 0 Step -1
            Dim faceRef = OriginatingFaces(fN)
            Dim elemID = faceRef.ElemID
            ' Valid element IDs run from 1 to NumElements. A face outside that range is dropped
            ' without setting any warning flag.
            If elemID > model.NumElements Or elemID < 1 Then
                'face does not exist in model
                OriginatingFaces.RemoveAt(fN)
            Else
                Select Case model.Element(elemID).Shape
                    Case ShapeType.Line2, ShapeType.Line3
                        'shape is a line (the element is a line - not that the face is a (degenerate) line.
                        'these can't be extruded in normal direction, and we may as well ignore extruding to faces
                        If normal Then
                            OriginatingFaces.RemoveAt(fN)
                            warn = warn Or linewarn
                        Else
                            'also don't extrude the line ends
                            Dim thisFace = OriginatingFaces(fN)
                            ' When not extruding along the normal, only face 1 of a line element
                            ' is kept.
                            If thisFace.FaceID <> 1 Then
                                OriginatingFaces.RemoveAt(fN)
                                warn = warn Or endfacewarn
                            End If
                        End If
                    ' All other shapes are kept as they are.
                    Case ShapeType.Tri3, ShapeType.Tri6, ShapeType.Quad4, ShapeType.Quad8, ShapeType.Tet4, ShapeType.Tet10, ShapeType.Pyr5, ShapeType.Pyr13, ShapeType.Wedge6, ShapeType.Wedge15, ShapeType.Hex8, ShapeType.MaxShape
                End Select
            End If
        Next

        'remove faces that are adjacent to other faces in the list, say "coincident faces are ignored"
        Dim foundFaces As New Dictionary(Of AFace, Int32)
        ' Collects every face that AdjacentFaces reports for any listed face. The Int32 values are
        ' unused, so the dictionary serves as a set.
        For Each fr In OriginatingFaces
            For Each fr2 In model.Mesh.AdjacentFaces(fr, False)
                foundFaces(fr2) = 0
            Next
        Next

        ' A listed face found in that set is dropped. When two listed faces each appear in the
        ' other's result, both are removed, not just one.
        For i = OriginatingFaces.Count - 1 To 0 Step -1
            If foundFaces.ContainsKey(OriginatingFaces(i)) Then
                OriginatingFaces.RemoveAt(i)
                warn = warn Or coincidentwarn
            End If
        Next

        ' MsgBox blocks until the user closes it, and one box appears per kind of warning that
        ' occurred.
        If (warn And linewarn) > 0 Then MsgBox("Warning: Line elements were ignored for extrusion in the normal direction.")
        If (warn And endfacewarn) > 0 Then MsgBox("Warning: Line element end faces were ignored.")
        If (warn And coincidentwarn) > 0 Then MsgBox("Warning: Coincident faces were ignored.")

    End Sub

#End Region 'Extrude

    ''' <summary>Invert the specified element by applying the inversion template for its shape, then correct it if it has collapsed</summary>
    Public Shared Sub Invert(Model As ModelData, elemID As Int32)
        ' Each shape maps to its own numbered inversion template. A shape with no case gets no
        ' template applied.
        Select Case Model.Element(elemID).Shape
            Case ShapeType.Line2 : Templates.ApplyTemplate(Model, elemID, 30, 0, Nothing)
            Case ShapeType.Line3 : Templates.ApplyTemplate(Model, elemID, 31, 0, Nothing)
            Case ShapeType.Tri3 : Templates.ApplyTemplate(Model, elemID, 32, 0, Nothing)
            Case ShapeType.Tri6 : Templates.ApplyTemplate(Model, elemID, 33, 0, Nothing)
            Case ShapeType.Quad4 : Templates.ApplyTemplate(Model, elemID, 34, 0, Nothing)
            Case ShapeType.Quad8 : Templates.ApplyTemplate(Model, elemID, 35, 0, Nothing)
            Case ShapeType.Tet4 : Templates.ApplyTemplate(Model, elemID, 37, 0, Nothing)
            Case ShapeType.Tet10 : Templates.ApplyTemplate(Model, elemID, 38, 0, Nothing)
            Case ShapeType.Pyr5 : Templates.ApplyTemplate(Model, elemID, 39, 0, Nothing)
            Case ShapeType.Pyr13 : Templates.ApplyTemplate(Model, elemID, 40, 0, Nothing)
            Case ShapeType.Wedge6 : Templates.ApplyTemplate(Model, elemID, 41, 0, Nothing)
            Case ShapeType.Wedge15 : Templates.ApplyTemplate(Model, elemID, 42, 0, Nothing)
            Case ShapeType.Hex8 : Templates.ApplyTemplate(Model, elemID, 43, 0, Nothing)
            Case ShapeType.MaxShape : Templates.ApplyTemplate(Model, elemID, 44, 0, Nothing)
        End Select
        ' CorrectCollapsed runs for every shape, whether or not a template was applied.
        CorrectCollapsed(Model, {elemID})
    End Sub

    ''' <summary> If elemID is a bar, tri or quad, rotate the order of its nodes. WARNING: The order of the nodes can be important.</summary>
    Public Shared Sub RotateElementNodes(Model As ModelData, elemID As Int32)
        ' Only line, triangle and quadrilateral shapes have a rotation template, and other
        ' elements are left unchanged. Unlike Invert, no collapse correction follows.
        Select Case Model.Element(elemID).Shape
            Case ShapeType.Line2 : Templates.ApplyTemplate(Model, elemID, 100, 0, Nothing)
            Case ShapeType.Line3 : Templates.ApplyTemplate(Model, elemID, 101, 0, Nothing)
            Case ShapeType.Tri3 : Templates.ApplyTemplate(Model, elemID, 102, 0, Nothing)
            Case ShapeType.Tri6 : Templates.ApplyTemplate(Model, elemID, 103, 0, Nothing)
            Case ShapeType.Quad4 : Templates.ApplyTemplate(Model, elemID, 104, 0, Nothing)
            Case ShapeType.Quad8 : Templates.ApplyTemplate(Model, elemID, 105, 0, Nothing)
        End Select
    End Sub

    ''' <summary>Exchange v and w in a bare Tri3 or Tri6</summary>
    Private Shared Sub InvertBareTri3(model As ModelData, elemId As Int32)
        Dim elem = model.Element(elemId)
        ' temp keeps the original first node because the next line overwrites it, and elem.Node(2)
        ' is read before position 2 is rewritten. Only local positions 1 and 2 are swapped, so a
        ' Tri6's mid nodes keep their places.
        Dim temp = elem.Node(1)
        model.ElementNode(elemId, 1) = elem.Node(2)
        model.ElementNode(elemId, 2) = temp
    End Sub
End Class
