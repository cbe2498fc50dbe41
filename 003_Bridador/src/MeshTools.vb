' Coarsens a selection of mesh elements by merging blocks of fine elements into single larger
' elements, and also refines elements by subdivision. UnrefineX2 works through one element shape
' at a time. It finds starting corners, first at nodes touched by a single eligible element and
' then at corners of the coarse elements it has just created, and passes each start to
' UnrefineBlockX2. UnrefineBlockX2 walks a MeshWalker around the candidate block, collecting the
' coarse element's nodes and the fine faces on each of its sides, and adds the new element only if
' every walk check passes. Consumed fine elements go into one shared dictionary and are deleted
' together at the end, so they stay in the mesh for every walk.
Option Strict Off
Option Explicit On

Partial Class MeshTools
    Public Const CoincidentNodeDistanceFactor As Double = 0.0001

#Region "Mesh Refinement"


#Region "Unrefine"

    ''' <summary>
    ''' Selected elements are only candidates: a fine element is merged only when a complete block
    ''' of the same shape, all inside the selection, can be walked from one of its corners. Elements
    ''' of unsupported shapes, or without a closed block, stay in place and are reported as not
    ''' unrefined unless silent is True.
    ''' </summary>
    Public Shared Sub UnrefineX2(model As ModelData, elements As IList(Of Integer), bgw As SlowThreadBgw, Optional silent As Boolean = False)
        ' Only the keys are used: the set of every node of the selected elements. These are the
        ' nodes searched for outer corners when no start can be found next to a newly created
        ' element.
        Dim startLocalNodes As New Dictionary(Of Integer, Integer)
        ' Fine elements already merged into a coarse element. UnrefineBlockX2 fills it through its
        ' unrefinedElemIds parameter, and it is deleted in one call after all shapes are done.
        Dim elementsToBeRemoved As New Dictionary(Of Integer, Integer)
        ' Membership set of the selected ids; values are ignored. UnrefineBlockX2 receives it as
        ' elementDictionary and rejects any block element outside it.
        Dim unrefinedElemIds As New Dictionary(Of Integer, Integer)

        ' Element ids above this value are coarse elements created by this routine. On the first
        ' pass the range above it is empty, so the first start always comes from the outer-corner
        ' search.
        Dim oldNumElements As Integer = model.NumElements

        For Each eid In elements
            ' Visits local node positions 1 to Etype of each selected element, marking every node
            ' it references.
            For j = 1 To model.Element(eid).Etype
                startLocalNodes(model.Element(eid)(j)) = 0
            Next
        Next

        For Each eid In elements
            unrefinedElemIds(eid) = 0
        Next

        ' Clears an element selection so that UnrefineBlockX2 can add each new coarse element to
        ' it. The selection then ends up holding the created elements.
        If model.NamedSelections.CurrentType = SelectionType.Elements Then model.ClearSelection()

        Dim maxNumNodes = 30

        ' Records each (element, local node) start already tried. Example: element 7, local node 3
        ' gives key 7*30+3 = 213. Keys stay distinct only while local node numbers are below 30.
        Dim unrefinedNodeElementPairs As New Dictionary(Of Integer, Integer) 'ElementId*maxNumNodes+LocalNodeId

        Dim unrefineShapes As New List(Of ShapeType) From {ShapeType.LINE2, ShapeType.LINE3, ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.TET4, ShapeType.TET10, ShapeType.HEX8, ShapeType.HEX20}

        ' Only shapes that occur in the selection get a pass. Running one pass per shape means a
        ' walk never needs to mix shapes, and UnrefineBlockX2 also rejects any block element of
        ' another shape.
        Dim existingUnrefineShapes As New Dictionary(Of ShapeType, Boolean)
        For Each eid In elements
            Dim eShape As ShapeType = model.Mesh.Element(eid).Shape
            If unrefineShapes.Contains(eShape) Then
                existingUnrefineShapes(eShape) = True
            End If
        Next

        For Each unrefineShape In existingUnrefineShapes.Keys
            Dim possibleStartElementIdList As New List(Of Integer)
            Dim possibleStartLocalNodeList As New List(Of Integer)
            Dim possibleStartNodeIdList As New List(Of Integer)


            ' Each pass gathers start candidates, marks them as tried and walks a block from each.
            ' Passes repeat until none are found; because tried pairs are never offered again, the
            ' loop ends.
            Do
                ' Reports the fraction of selected elements consumed so far, between 0 and 1.
                bgw.ReportProgress(elementsToBeRemoved.Count / elements.Count)
                possibleStartElementIdList.Clear()
                possibleStartLocalNodeList.Clear()
                possibleStartNodeIdList.Clear()

                ' Scans only the elements created in the previous pass. Example: if that pass
                ' began at 100 elements and created 3, elements 101 to 103 are scanned. This makes
                ' unrefinement grow outward from each new coarse element.
                For eid = oldNumElements + 1 To model.NumElements
                    For j = 1 To model.Element(eid).Etype
                        If model.Element(eid).IsCorner(j) Then
                            Dim nodeId = model.Element(eid)(j)
                            For Each e2 In model.Mesh.ElementsConnectedToNode(nodeId)
                                Dim e2j = model.Element(e2).LocalNodeFromGlobal(nodeId)
                                ' A neighbour qualifies only if it has not been tried from this
                                ' local node, is not yet consumed, has the current shape and
                                ' belongs to the selection.
                                If Not unrefinedNodeElementPairs.ContainsKey(e2 * maxNumNodes + e2j) AndAlso
                                    Not elementsToBeRemoved.ContainsKey(e2) AndAlso
                                    model.Element(e2).Shape = unrefineShape AndAlso
                                    unrefinedElemIds.ContainsKey(e2) Then 'was not refined
                                    ' Walks must start at a corner, so a node that is only a
                                    ' midside node of the neighbour is skipped.
                                    If model.Element(e2).IsCorner(e2j) Then
                                        possibleStartLocalNodeList.Add(e2j)
                                        possibleStartElementIdList.Add(e2)
                                        possibleStartNodeIdList.Add(nodeId)
                                    End If
                                End If
                            Next
                        End If
                    Next
                Next

                'Add at surface
                If possibleStartNodeIdList.Count = 0 Then
                    ' No start is next to a new element, so the search falls back to an outer
                    ' corner of what remains. An outer corner is a selected node that is a corner
                    ' of exactly one eligible element.
                    Dim sewStartElem As Integer, sewStartNode As Integer
                    For Each nodeId In startLocalNodes.Keys
                        Dim possibleUnsewCount = 0
                        For Each eid In model.Mesh.ElementsConnectedToNode(nodeId)
                            Dim j = model.Element(eid).LocalNodeFromGlobal(nodeId)
                            If model.Element(eid).IsCorner(j) Then
                                If Not elementsToBeRemoved.ContainsKey(eid) AndAlso
                                        model.Element(eid).Shape = unrefineShape AndAlso
                                        unrefinedElemIds.ContainsKey(eid) Then
                                    possibleUnsewCount += 1
                                    sewStartElem = eid
                                    sewStartNode = j
                                End If
                            End If
                        Next
                        ' With a count of exactly 1, sewStartElem and sewStartNode hold that
                        ' single element. Only the first such node is taken per pass (Exit For);
                        ' the next pass can then grow from the element it produces.
                        If possibleUnsewCount = 1 AndAlso
                            (Not unrefinedNodeElementPairs.ContainsKey(sewStartElem * maxNumNodes + sewStartNode)) Then
                            possibleStartLocalNodeList.Add(sewStartNode)
                            possibleStartElementIdList.Add(sewStartElem)
                            possibleStartNodeIdList.Add(nodeId)
                            Exit For
                        End If
                    Next
                End If

                ' Marks every candidate as tried before any walk runs, so a failed start is never
                ' retried and the Do loop terminates.
                For i = 0 To possibleStartLocalNodeList.Count - 1
                    unrefinedNodeElementPairs(possibleStartElementIdList(i) * maxNumNodes + possibleStartLocalNodeList(i)) = 0
                Next

                ' Moved forward here so that the next pass scans only the elements created by the
                ' calls below.
                oldNumElements = model.NumElements

                For i = 0 To possibleStartElementIdList.Count - 1
                    ' An earlier block in this same pass may already have consumed this element,
                    ' so it is skipped.
                    If Not elementsToBeRemoved.ContainsKey(possibleStartElementIdList(i)) Then
                        UnrefineBlockX2(model, unrefinedElemIds, unrefineShape, elementsToBeRemoved, possibleStartNodeIdList(i), possibleStartElementIdList(i), possibleStartLocalNodeList(i))
                    End If
                Next

            Loop While possibleStartElementIdList.Count > 0

        Next
        ' Deletes all merged fine elements at once, after every block is built. Walks therefore
        ' always have the fine neighbours they step through.
        model.DeleteElements(elementsToBeRemoved.Keys, True)
        ' Example: 40 selected and 32 consumed gives "8 of 40 element(s) could not be unrefined".
        ' The other message covers the case where nothing was consumed.
        If silent = False AndAlso elementsToBeRemoved.Count < elements.Count Then
            If elementsToBeRemoved.Count = 0 Then
                ShowMsgBox("No elements could be unrefined. There might be no external corners for the algorithm to start at.", vbOKOnly)
            Else
                ShowMsgBox(CStr(elements.Count - elementsToBeRemoved.Count) + " of " + CStr(elements.Count) + " element(s) could not be unrefined.")
            End If
        End If

        ' Runs after the deletion, so it sees the mesh with only the coarse elements left in
        ' place.
        CorrectCollapsed(model)
    End Sub

    ''' <summary>
    ''' elementDictionary is the caller's selection set; unrefinedElemIds is the caller's set of
    ''' consumed elements. On success this routine adds the block's elements to it. startNodeId is
    ''' the global id of startLocalNode, and the closed-loop checks compare against it.
    ''' </summary>
    Private Shared Sub UnrefineBlockX2(model As ModelData, elementDictionary As Dictionary(Of Integer, Integer), unrefineShape As ShapeType, unrefinedElemIds As Dictionary(Of Integer, Integer), startNodeId As Integer, startElement As Integer, startLocalNode As Integer)
        ' Fine elements visited by the walk. The same id can appear more than once, and some
        ' checks compare the walk against fixed positions in this list.
        Dim tempElemList As New List(Of Integer)
        ' Twenty slots, the node count of HEX20. Walk step k stores the coarse element's node k in
        ' slot k-1.
        Dim tempNodeList(19) As Integer
        Dim success = True

        ' Slot f (1 to 6) holds the fine-element faces that lie on coarse face f; slot 0 is not
        ' used.
        Dim modelNodesByFace(6) As List(Of AFace)

        Dim walker As New MeshWalker(model, startElement, startLocalNode)
        For f = 1 To 6
            modelNodesByFace(f) = New List(Of AFace)
        Next

        Select Case unrefineShape
            ' Two fine segments: coarse face 2 is taken at the start node, face 3 at the far end
            ' after crossing into the second segment, and face 1 from both segments.
            Case ShapeType.LINE2
                For i = 1 To 2
                    Select Case i
                        Case 1
                            modelNodesByFace(2).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.FaceIdRight)
                        Case 2
                            walker.GoForward()
                            walker.GoToNextElement()
                            walker.GoForward()
                            modelNodesByFace(3).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.FaceIdRight)
                    End Select

                    tempNodeList(i - 1) = walker.CurrentNodeId
                    tempElemList.Add(walker.CurrentElementId)
                Next
            ' Same walk as LINE2, but the node shared by the two segments (step 2) becomes midside
            ' node 2, and the far end becomes node 3.
            Case ShapeType.LINE3
                For i = 1 To 3
                    Select Case i
                        Case 1
                            modelNodesByFace(2).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.FaceIdRight)
                        Case 2
                            walker.GoForward()
                        Case 3
                            walker.GoToNextElement()
                            walker.GoForward()
                            modelNodesByFace(3).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.FaceIdRight)
                    End Select

                    tempNodeList(i - 1) = walker.CurrentNodeId
                    tempElemList.Add(walker.CurrentElementId)
                Next
            ' Six steps visit the corners (odd steps) and the midsides (even steps) in coarse node
            ' order, and the walk crosses into the next corner element between corners.
            Case ShapeType.TRI3, ShapeType.TRI6

                For i = 1 To 6
                    Select Case i
                        Case 1
                            modelNodesByFace(3).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.OtherFaceId)
                            modelNodesByFace(5).Add(walker.FaceIdLeft)
                            modelNodesByFace(6).Add(walker.FaceIdRight)
                        Case 2
                            walker.GoForward()
                        Case 3
                            walker.GoToNextElement()
                            modelNodesByFace(5).Add(walker.FaceIdLeft)
                            modelNodesByFace(6).Add(walker.FaceIdRight)
                            walker.GoForward()
                            walker.FollowEdge()
                            walker.FollowEdge()
                            walker.GoToNextElement()
                            walker.GoForward()
                            modelNodesByFace(2).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.OtherFaceId)
                            modelNodesByFace(6).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 4
                            walker.FollowEdge()
                        Case 5
                            walker.GoToNextElement()
                            walker.GoForward()
                            walker.FollowEdge()
                            walker.FollowEdge()
                            walker.GoToNextElement()
                            walker.GoForward()
                            modelNodesByFace(3).Add(walker.CurrentFaceId)
                            modelNodesByFace(2).Add(walker.OtherFaceId)
                            modelNodesByFace(6).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 6
                            walker.FollowEdge()
                    End Select

                    ' For TRI3, i \ 2 maps steps 1, 3, 5 to slots 0, 1, 2, so only corners are
                    ' kept. TRI6 keeps all six steps.
                    If unrefineShape = ShapeType.TRI3 Then
                        If i Mod 2 = 1 Then
                            tempNodeList(i \ 2) = walker.CurrentNodeId
                        End If
                    Else
                        tempNodeList(i - 1) = walker.CurrentNodeId
                    End If
                    tempElemList.Add(walker.CurrentElementId)
                Next
                ' Adds the central fine element, then walks one more edge. A closed block must
                ' bring the walker back onto the start node.
                walker.GoToNextElement()
                tempElemList.Add(walker.CurrentElementId)
                walker.GoForward()
                walker.FollowEdge()
                walker.FollowEdge()

                walker.GoToNextElement()
                walker.GoForward()
                If walker.CurrentNodeId <> startNodeId Then
                    success = False
                End If

            ' Nine steps around the block: four corners at odd steps 1, 3, 5, 7 with midsides
            ' between them, and a last edge step.
            Case ShapeType.QUAD4, ShapeType.QUAD8

                For i = 1 To 9
                    Select Case i
                        Case 1
                            modelNodesByFace(4).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.OtherFaceId)
                            modelNodesByFace(5).Add(walker.FaceIdLeft)
                            modelNodesByFace(6).Add(walker.FaceIdRight)
                        Case 2
                            walker.GoForward()
                        Case 3
                            walker.GoToNextElement()
                            walker.GoForward()
                            modelNodesByFace(2).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.OtherFaceId)
                            modelNodesByFace(6).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 4
                            walker.FollowEdge()
                        Case 5
                            walker.GoToNextElement()
                            walker.GoForward()
                            modelNodesByFace(3).Add(walker.CurrentFaceId)
                            modelNodesByFace(2).Add(walker.OtherFaceId)
                            modelNodesByFace(6).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 6
                            walker.FollowEdge()
                        Case 7
                            walker.GoToNextElement()
                            walker.GoForward()
                            modelNodesByFace(4).Add(walker.CurrentFaceId)
                            modelNodesByFace(3).Add(walker.OtherFaceId)
                            modelNodesByFace(6).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 8
                            walker.FollowEdge()
                        Case 9
                            walker.FollowEdge()
                    End Select

                    ' For QUAD4, i \ 2 maps odd steps 1, 3, 5, 7, 9 to slots 0 to 4. QUAD8 stores
                    ' every step in slot i-1.
                    If unrefineShape = ShapeType.QUAD4 Then
                        If i Mod 2 = 1 Then
                            tempNodeList(i \ 2) = walker.CurrentNodeId
                        End If
                    Else
                        tempNodeList(i - 1) = walker.CurrentNodeId
                    End If
                    tempElemList.Add(walker.CurrentElementId)
                Next

                ' Follows the remaining edges and crosses once more. If the four fine quads do not
                ' form a closed block, the walker does not land on startNodeId.
                walker.FollowEdge()
                walker.FollowEdge()
                walker.FollowEdge()

                walker.GoToNextElement()
                walker.GoForward()
                If walker.CurrentNodeId <> startNodeId Then
                    success = False
                End If

            ' Tries up to three starting orientations, turning the start face one more time for
            ' each attempt. Each attempt resets the element list, face lists and success flag, so
            ' only the last attempt's data reaches the common checks below.
            Case ShapeType.TET4, ShapeType.TET10

                For n = 1 To 3

                    walker = New MeshWalker(model, startElement, startLocalNode)
                    If n = 2 Then walker.RotateFace()
                    If n = 3 Then walker.RotateFace() : walker.RotateFace()

                    tempElemList.Clear()
                    For f = 1 To 6
                        modelNodesByFace(f).Clear()
                    Next

                    success = True

                    ' Visiting order by coarse node number: corners 1, 2, 3 with midsides 5, 6, 7
                    ' between them, then 8, 9, 10 and the apex corner 4 last.
                    Dim tetFaceList As Integer() = {1, 5, 2, 6, 3, 7, 8, 9, 10, 4}

                    For Each i In tetFaceList
                        Select Case i
                            Case 1
                                modelNodesByFace(4).Add(walker.CurrentFaceId)
                                modelNodesByFace(1).Add(walker.FaceIdRight)
                                modelNodesByFace(2).Add(walker.FaceIdLeft)
                            Case 5
                                walker.GoForward()
                            Case 2
                                walker.GoToNextElement()
                                tempElemList.Add(walker.CurrentElementId)
                                walker.RotateFace()
                                walker.GoToNextElement()
                                tempElemList.Add(walker.CurrentElementId)
                                walker.RotateFace()
                                modelNodesByFace(1).Add(walker.CurrentFaceId)
                                walker.RotateFace()
                                walker.GoToNextElement()
                                tempElemList.Add(walker.CurrentElementId)
                                walker.RotateFace()
                                walker.GoToNextElement()
                                walker.GoForward()
                                modelNodesByFace(3).Add(walker.CurrentFaceId)
                                modelNodesByFace(2).Add(walker.FaceIdRight)
                                modelNodesByFace(1).Add(walker.FaceIdLeft)
                            Case 6
                                walker.RotateFace()
                                walker.GoForward()
                            Case 3
                                walker.GoToNextElement()
                                ' Reaching an element already recorded at a fixed list position
                                ' confirms that the neighbours around this edge are the same ones
                                ' met earlier. If they differ, the elements do not form the
                                ' expected block.
                                If walker.CurrentElementId <> tempElemList(4) Then
                                    success = False
                                End If
                                modelNodesByFace(3).Add(walker.FaceIdLeft)
                                walker.RotateFace()
                                walker.GoToNextElement()
                                If walker.CurrentElementId <> tempElemList(3) Then
                                    success = False
                                End If
                                walker.RotateFace()
                                walker.RotateFace()
                                walker.GoToNextElement()
                                walker.GoForward()
                                modelNodesByFace(4).Add(walker.CurrentFaceId)
                                modelNodesByFace(3).Add(walker.FaceIdRight)
                                modelNodesByFace(1).Add(walker.FaceIdLeft)
                            Case 7
                                walker.RotateFace()
                                walker.GoForward()
                            Case 8
                                walker.GoToNextElement()
                                If walker.CurrentElementId <> tempElemList(3) Then
                                    success = False
                                End If
                                walker.RotateFace()
                                walker.RotateFace()
                                walker.GoToNextElement()
                                If walker.CurrentElementId <> tempElemList(2) Then
                                    success = False
                                End If
                                modelNodesByFace(4).Add(walker.FaceIdLeft)
                                walker.GoForward()
                            Case 9
                                walker.GoToNextElement()
                                tempElemList.Add(walker.CurrentElementId)
                                modelNodesByFace(2).Add(walker.FaceIdRight)
                                walker.GoForward()
                            Case 10
                                walker.RotateFace()
                                walker.RotateFace()
                                walker.GoForward()
                            Case 4
                                walker.RotateFace()
                                walker.GoToNextElement()
                                walker.GoForward()
                                modelNodesByFace(2).Add(walker.CurrentFaceId)
                                modelNodesByFace(3).Add(walker.FaceIdRight)
                                modelNodesByFace(4).Add(walker.FaceIdLeft)
                        End Select
                        tempNodeList(i - 1) = walker.CurrentNodeId
                        tempElemList.Add(walker.CurrentElementId)
                    Next

                    ' Final closing step: the walk must come back to the element recorded at
                    ' position 4.
                    walker.GoForward()
                    walker.GoToNextElement()
                    walker.RotateFace()
                    walker.GoToNextElement()
                    If walker.CurrentElementId <> tempElemList(4) Then
                        success = False
                    End If

                    If walker.Failed Then
                        success = False
                    End If

                    ' Every block element must be unconsumed, of the current shape and in the
                    ' selection; otherwise this orientation fails.
                    For Each eid In tempElemList
                        If unrefinedElemIds.ContainsKey(eid) OrElse model.Element(eid).Shape <> unrefineShape OrElse elementDictionary.ContainsKey(eid) = False Then
                            success = False
                        End If
                    Next

                    If success = True Then
                        'We have a good block to work with

                        If modelNodesByFace(1).Count <> 4 Then
                            Throw New Exception("E098531")
                        ElseIf modelNodesByFace(2).Count <> 4 Then
                            Throw New Exception("E098532")
                        ElseIf modelNodesByFace(3).Count <> 4 Then
                            Throw New Exception("E098533")
                        ElseIf modelNodesByFace(4).Count <> 4 Then
                            Throw New Exception("E098534")
                        End If
                        ' Stops at the first orientation that passes, keeping its node, element
                        ' and face lists.
                        Exit For
                    End If
                Next

            Case ShapeType.HEX8, ShapeType.HEX20

                ' Step order by coarse node number: bottom corners 1 to 4 with midsides 9 to 12,
                ' vertical midsides 13 to 16, then top corners 8, 7, 6, 5 with midsides 19, 18,
                ' 17, 20.
                For Each i In {1, 9, 2, 10, 3, 11, 4, 12, 13, 14, 15, 16, 8, 19, 7, 18, 6, 17, 5, 20}
                    Select Case i
                        Case 1
                            modelNodesByFace(6).Add(walker.CurrentFaceId)
                            modelNodesByFace(3).Add(walker.FaceIdLeft)
                            modelNodesByFace(1).Add(walker.FaceIdRight)
                        Case 9
                            walker.GoForward()
                        Case 2
                            walker.GoToNextElement()
                            walker.GoForward()

                            modelNodesByFace(4).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.FaceIdLeft)
                            modelNodesByFace(3).Add(walker.FaceIdRight)
                        Case 10
                            walker.TurnLeft()
                        Case 3
                            walker.GoToNextElement()
                            walker.GoForward()

                            modelNodesByFace(5).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.FaceIdLeft)
                            modelNodesByFace(4).Add(walker.FaceIdRight)
                        Case 11
                            walker.TurnLeft()
                        Case 4
                            walker.GoToNextElement()
                            walker.GoForward()

                            modelNodesByFace(6).Add(walker.CurrentFaceId)
                            modelNodesByFace(1).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 12
                            walker.TurnLeft()
                        Case 13
                            walker.GoToNextElement()
                            walker.GoForward()
                            walker.TurnRight()
                        Case 14
                            walker.TurnLeft()
                            walker.GoToNextElement()
                            walker.GoForward()
                        Case 15
                            walker.TurnRight()
                            walker.GoToNextElement()
                            walker.GoForward()
                        Case 16
                            walker.TurnRight()
                            walker.GoToNextElement()
                            walker.GoForward()
                        Case 8
                            walker.TurnLeft()
                            walker.GoForward()
                            walker.GoToNextElement()
                            walker.GoForward()

                            modelNodesByFace(2).Add(walker.CurrentFaceId)
                            modelNodesByFace(6).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 19
                            walker.TurnRight()
                        Case 7
                            walker.GoToNextElement()
                            walker.GoForward()

                            modelNodesByFace(4).Add(walker.CurrentFaceId)
                            modelNodesByFace(2).Add(walker.FaceIdLeft)
                            modelNodesByFace(5).Add(walker.FaceIdRight)
                        Case 18
                            walker.TurnLeft()
                        Case 6
                            walker.GoToNextElement()
                            walker.GoForward()

                            modelNodesByFace(3).Add(walker.CurrentFaceId)
                            modelNodesByFace(2).Add(walker.FaceIdLeft)
                            modelNodesByFace(4).Add(walker.FaceIdRight)
                        Case 17
                            walker.TurnLeft()
                        Case 5
                            walker.GoToNextElement()
                            walker.GoForward()

                            modelNodesByFace(6).Add(walker.CurrentFaceId)
                            modelNodesByFace(2).Add(walker.FaceIdLeft)
                            modelNodesByFace(3).Add(walker.FaceIdRight)
                        Case 20
                            walker.TurnLeft()
                    End Select
                    tempNodeList(i - 1) = walker.CurrentNodeId
                    tempElemList.Add(walker.CurrentElementId)
                Next

                ' Closing walk: it must meet the elements recorded at positions 0, 16 and 4. Each
                ' match confirms that the fine hexes wrap into one closed block.
                walker.TurnRight()
                walker.GoToNextElement()
                If walker.CurrentElementId <> tempElemList(0) Then
                    success = False
                End If

                walker.TurnRight()
                walker.GoToNextElement()

                walker.TurnLeft()
                walker.GoForward()
                walker.GoToNextElement()
                If walker.CurrentElementId <> tempElemList(16) Then
                    success = False
                End If

                walker.TurnRight()
                walker.GoForward()
                walker.GoToNextElement()
                walker.TurnRight()
                walker.GoForward()
                walker.GoToNextElement()
                If walker.CurrentElementId <> tempElemList(4) Then
                    success = False
                End If

            ' Not reached from UnrefineX2, which only passes shapes handled above.
            Case Else
                Throw New Exception("E983453")
        End Select

        ' Any walker move that could not be made marks the whole block as failed.
        If walker.Failed Then
            success = False
        End If
        ' Common check for every shape; for tetras it repeats the per-attempt check on the chosen
        ' orientation.
        For Each eid In tempElemList
            If unrefinedElemIds.ContainsKey(eid) OrElse model.Element(eid).Shape <> unrefineShape OrElse elementDictionary.ContainsKey(eid) = False Then
                success = False
            End If
        Next
        If success Then
            ' The coarse element takes the node ids collected in tempNodeList.
            Dim newElem = model.AddElement(unrefineShape, tempNodeList)

            ' The component id is copied only when all fine elements share one. Otherwise the new
            ' element keeps whatever AddElement gave it.
            Dim areInSameComponent As Boolean = True
            For Each eid In tempElemList
                If model.Element(eid).ComponentId <> model.Element(tempElemList(0)).ComponentId Then
                    areInSameComponent = False
                End If
            Next
            If areInSameComponent Then
                model.Element(newElem).ComponentId = model.Element(tempElemList(0)).ComponentId
            End If

            ' Same rule for the per-element shell offset: it is copied only when all fine elements
            ' agree.
            Dim areInSameShellOffset As Boolean = True
            For Each eid In tempElemList
                If model.Element(eid).PerElementShellOffset <> model.Element(tempElemList(0)).PerElementShellOffset Then
                    areInSameShellOffset = False
                End If
            Next
            If areInSameShellOffset Then
                model.Element(newElem).PerElementShellOffset = model.Element(tempElemList(0)).PerElementShellOffset
            End If

            ' The new element is marked as a truss only when every fine element is one.
            Dim areTrusses As Boolean = True
            For Each eid In tempElemList
                If model.Element(eid).Truss = False Then
                    areTrusses = False
                End If
            Next
            If areTrusses Then
                model.Element(newElem).Truss = areTrusses
            End If

            ' For each coarse face, passes the new face together with the fine faces collected for
            ' that face number to the named selections.
            For Each fid In model.Element(newElem).FaceIDs()
                model.NamedSelections.IfHasAllFacesThenAddFace(New AFace(newElem, fid), modelNodesByFace(fid).ToArray)
            Next

            ' Likewise hands the new element and all its fine elements to the named selections.
            model.NamedSelections.IfHasAllElementsThenAddElement(newElem, tempElemList.ToArray)

            ' Keeps the element selection in step, since UnrefineX2 cleared it before starting.
            If model.NamedSelections.CurrentType = SelectionType.Elements Then
                model.NamedSelections.AddElement(model, Nothing, newElem)
            End If

            ' Marks the fine elements as consumed in the caller's set. They cannot join another
            ' block, and UnrefineX2 deletes them at the end.
            For Each eid In tempElemList
                unrefinedElemIds(eid) = 0
            Next
        End If
    End Sub

#End Region 'Unrefine

    ''' <summary>
    ''' Passes NR, NS and NT unchanged to SubdivideOneElement for each element, then calls
    ''' MergeByElements once, after all elements are subdivided.
    ''' </summary>
    Public Shared Sub RefineCustom(Model As ModelData, elements As IEnumerable(Of Integer), NR As Integer, NS As Integer, NT As Integer)
        ' Taken before subdividing; elements created here get ids above this count, and
        ' MergeByElements receives it.
        Dim oldNumElements As Integer = Model.NumElements
        For Each eid In elements
            SubdivideOneElement(Model, eid, NR, NS, NT)
        Next
        MergeByElements(Model, elements, oldNumElements, New SlowThreadBgw)
    End Sub

#End Region 'Mesh Refinement

End Class
