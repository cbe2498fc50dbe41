' Cuts a cylindrical hole through a solid mesh, then repairs elements whose corner nodes have
' merged, and also provides helpers that disconnect elements, build single test elements and
' straighten midside nodes. Hole gathers the elements near an axis with FindElementsInCylinder and
' extrudes the faces around them out to the cylinder. It smooths the new elements, deletes the
' gathered ones and finishes with CorrectCollapsed over the whole model. CorrectCollapsed detects
' coincident corners with CollapsedNodes and rebuilds the element as a lower shape through
' CorrectCollapsedChangeLinks, then carries its face selections over to a duplicate and deletes
' the original. StraightenBadElements calls StraightenMidsideNodes repeatedly until the set of
' elements that report a geometry error stops changing.
Partial Class MeshTools
#Region "Hole"
    ''' <summary>
    ''' Removes every element within radius of the line through centerNodeId along axis, fills the
    ''' gap by extruding the surrounding faces onto the cylinder, smooths the result and repairs any
    ''' elements left degenerate.
    ''' </summary>
    Public Shared Sub Hole(model As ModelData, centerNodeId As Integer, axis As VectorDouble, radius As Double)
        Dim seedEid As Integer
        ' The first element touching the centre node seeds the search; if the node has no
        ' elements, seedEid keeps its default of 0.
        With model.Mesh.ElementsConnectedToNode(centerNodeId)
            If .Count > 0 Then
                seedEid = .Item(0)
            End If
        End With

        Dim center = model.Mesh.Coordinates(centerNodeId)
        ' elMask is used as a set of element ids; only its keys matter and every value is 0.
        Dim elMask = FindElementsInCylinder(model, seedEid, center, axis, radius)
        Dim collapsedNodes As New Dictionary(Of Integer, Integer)

        'For every element adjacent to the elements being deleted, 
        'if it has any nodes that would be deleted then delete them.
        'Add these nodes to CollapsedNodes
        For Each eid In elMask.Keys
            With model.Element(eid)
                For n = 1 To .Etype
                    Dim nid = .Node(n)
                    For Each otherEid In model.Mesh.ElementsConnectedToNode(nid)
                        If Not elMask.ContainsKey(otherEid) Then
                            ' Marks a node of a removed element once any element outside the mask
                            ' also uses it, so each boundary node is recorded once.
                            collapsedNodes(nid) = 0
                        End If
                    Next
                Next
            End With
        Next

        'a dictionary keep faceId. New element created on these faces
        Dim facesToFill As New Dictionary(Of AFace, Integer)

        ' The faces to fill are the faces of kept elements that lie against removed elements; the
        ' dictionary stops a face shared by several removed elements from being extruded twice.
        For Each eid In elMask.Keys
            With model.Element(eid)
                For Each faceID In .FaceIDs()
                    For Each cfg In model.Mesh.AdjacentFaces(New AFace(eid, faceID), False)
                        ' On a flat element, faces numbered 5 and above are skipped, so only the
                        ' edge faces of shell-like elements are extruded.
                        If Not elMask.ContainsKey(cfg.ElemID) AndAlso Not (model.Element(cfg.ElemID).IsFlat And cfg.FaceID >= 5) Then
                            facesToFill(cfg) = 0
                        End If
                    Next
                Next
            End With
        Next

        'Extrude faces normal to axis to fill hole 
        'This is broken if circle is too small, i.e. < ~one element
        Dim numEsBefore = model.NumElements
        ExtrudeToCylinder(model, facesToFill.Keys, center, axis, radius, 1, False)
        ' A temporary element selection holds everything that smoothing should move: the new
        ' elements plus the kept elements bordering the hole.
        Dim myNS = model.NamedSelections.AddElementSelection("", False)

        'Begin Hack!- must remove TJs created by extrusion.
        For i = numEsBefore + 1 To model.NumElements
            ' Ids from numEsBefore+1 to NumElements are exactly the elements the extrusion just
            ' added.
            myNS.ContainsElement(i) = True
        Next
        For Each cfg In facesToFill.Keys
            myNS.ContainsElement(cfg.ElemID) = True
        Next
        ' The removed elements are deleted only after the selection is built, because the boundary
        ' faces and their owners had to be gathered while the hole's elements still existed.
        model.DeleteElements(elMask.Keys, True)
        ' Smoothing runs only over the temporary selection, which is removed right after so it
        ' does not stay in the model.
        MeshSmooth.SmoothElements(model, myNS, New SlowThreadBgw())
        model.NamedSelections.Delete(myNS)
        'End Hack!

        'Delete nodes at wrong place (i.e. the center of the circle)
        CorrectCollapsed(model)
    End Sub

    ''' <summary>
    ''' Dictionary keyed by elemId of connected elements within radius of axis through center.
    ''' Not deepening definition to nodes inside the hole i.e. allowing the hole to be bigger than the theoretical cylinder
    ''' </summary>
    Private Shared Function FindElementsInCylinder(model As ModelData, startElemId As Integer, center As VectorDouble, axis As VectorDouble, radius As Double) As Dictionary(Of Integer, Integer)
        ' The axis must be a unit vector, because the cross product's magnitude equals the
        ' perpendicular distance from the axis only then.
        axis.Normalize()
        Dim neededEs As New Queue(Of Integer)
        Dim elMask As New Dictionary(Of Integer, Integer)
        ' The seed element joins the set without a distance test, so the search always starts from
        ' it even if none of its nodes lies inside the radius.
        elMask(startElemId) = 0
        neededEs.Enqueue(startElemId)
        ' Breadth-first walk over elements that share a node; an element is added and queued once,
        ' when at least one of its nodes lies within the radius, so the region grows outward only
        ' through qualifying elements.
        While neededEs.Count > 0
            Dim currEl = model.Element(neededEs.Dequeue())
            For n = 1 To currEl.Etype
                For Each eid In model.Mesh.ElementsConnectedToNode(currEl.Node(n))
                    If Not elMask.ContainsKey(eid) Then
                        Dim neighbour = model.Element(eid)
                        Dim isWithinRad = False
                        For j = 1 To neighbour.Etype
                            Dim v = model.Mesh.Coordinates(neighbour.Node(j))
                            ' Example: with center at the origin and axis (0,0,1), a node at
                            ' (3,4,0) gives (3,4,0) x (0,0,1) = (4,-3,0), magnitude 5, its
                            ' distance from the axis.
                            v = v.Minus(center)
                            v = v.Cross(axis)
                            ' The 1% margin admits nodes that lie on the cylinder, e.g. radius 5
                            ' accepts distances below 5.05.
                            If v.Magnitude() < (radius * 1.01) Then
                                isWithinRad = True
                                Exit For
                            End If
                        Next

                        If (isWithinRad) Then
                            elMask(eid) = 0
                            neededEs.Enqueue(eid)
                        End If
                    End If
                Next
            Next
        End While

        Return elMask
    End Function
#End Region

#Region "FixCollapsedElements"
    ''' <summary>
    ''' Runs the single-element repair on each listed element, or on every real element when no list
    ''' is given.
    ''' </summary>
    Public Shared Sub CorrectCollapsed(model As ModelData, Optional elemIds As IEnumerable(Of Integer) = Nothing)
        If elemIds Is Nothing Then elemIds = model.AllRealElementIds()
        For Each eid In elemIds
            CorrectCollapsed(model, eid)
        Next
    End Sub

    ''' <summary>
    ''' Attempt to detect collapsed elements and correct accordingly (thus eliminating accidentally duplicated nodes).
    ''' </summary>
    ''' <param name="model">Data on mesh</param>
    ''' <param name="elemID">Element to check</param>
    ''' <remarks></remarks>
    Private Shared Sub CorrectCollapsed(model As ModelData, elemID As Integer)
        Dim thisElement = model.Element(elemID)
        ' oldShape is kept so the end of the method can tell whether any block below changed the
        ' element.
        Dim oldShape = thisElement.Shape
        ' linkTranslate maps each local node of the new shape to the local node of the old shape
        ' whose global node it takes; entries are overwritten case by case and the same array is
        ' reused across the blocks below.
        Dim linkTranslate(0 To 20) As Integer
        Dim newShape As ShapeType
        ' A deep copy of the element before any change keeps its original faces, which are needed
        ' at the end to match the reshaped element's faces back to the old face ids.
        Dim originalNodeProperties As ElementImplementation = model.Mesh.Element(elemID).DeepCopy(New NullDisplayDataInvalidator())

        'Find Hexes with collapsed nodes
        If thisElement.Shape = ShapeType.HEX8 Or thisElement.Shape = ShapeType.HEX20 Then
            ' Each block below tests the current shape again, so an element reshaped by one block
            ' can be reduced further by a later block, e.g. a hex that becomes a wedge is then
            ' checked by the wedge blocks.
            Select Case thisElement.Shape
                Case ShapeType.HEX8 : newShape = ShapeType.WEDGE6
                Case ShapeType.HEX20 : newShape = ShapeType.WEDGE15
            End Select
            ' Example: corners 1=2 and 4=3 merged leaves a wedge with triangles (1,5,6) and
            ' (4,8,7), i.e. new node k takes old node linkTranslate(k).
            If CollapsedNodes(thisElement, 1, 2) And CollapsedNodes(thisElement, 4, 3) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 5
                linkTranslate(3) = 6
                linkTranslate(4) = 4
                linkTranslate(5) = 8
                linkTranslate(6) = 7
            ElseIf CollapsedNodes(thisElement, 1, 4) And CollapsedNodes(thisElement, 2, 3) Then
                linkTranslate(1) = 5
                linkTranslate(2) = 1
                linkTranslate(3) = 8
                linkTranslate(4) = 6
                linkTranslate(5) = 2
                linkTranslate(6) = 7
            ElseIf CollapsedNodes(thisElement, 5, 6) And CollapsedNodes(thisElement, 8, 7) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 5
                linkTranslate(3) = 2
                linkTranslate(4) = 4
                linkTranslate(5) = 8
                linkTranslate(6) = 3
            ElseIf CollapsedNodes(thisElement, 5, 8) And CollapsedNodes(thisElement, 6, 7) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 4
                linkTranslate(3) = 8
                linkTranslate(4) = 2
                linkTranslate(5) = 3
                linkTranslate(6) = 7
            ElseIf CollapsedNodes(thisElement, 1, 5) And CollapsedNodes(thisElement, 2, 6) Then
                linkTranslate(1) = 8
                linkTranslate(2) = 1
                linkTranslate(3) = 4
                linkTranslate(4) = 7
                linkTranslate(5) = 2
                linkTranslate(6) = 3
            ElseIf CollapsedNodes(thisElement, 1, 2) And CollapsedNodes(thisElement, 5, 6) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 3
                linkTranslate(3) = 4
                linkTranslate(4) = 5
                linkTranslate(5) = 7
                linkTranslate(6) = 8
            ElseIf CollapsedNodes(thisElement, 2, 6) And CollapsedNodes(thisElement, 3, 7) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 5
                linkTranslate(3) = 2
                linkTranslate(4) = 4
                linkTranslate(5) = 8
                linkTranslate(6) = 3
            ElseIf CollapsedNodes(thisElement, 2, 3) And CollapsedNodes(thisElement, 6, 7) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 4
                linkTranslate(4) = 5
                linkTranslate(5) = 6
                linkTranslate(6) = 8
            ElseIf CollapsedNodes(thisElement, 3, 7) And CollapsedNodes(thisElement, 4, 8) Then
                linkTranslate(1) = 2
                linkTranslate(2) = 6
                linkTranslate(3) = 3
                linkTranslate(4) = 1
                linkTranslate(5) = 5
                linkTranslate(6) = 4
            ElseIf CollapsedNodes(thisElement, 3, 4) And CollapsedNodes(thisElement, 7, 8) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 3
                linkTranslate(4) = 5
                linkTranslate(5) = 6
                linkTranslate(6) = 7
            ElseIf CollapsedNodes(thisElement, 4, 8) And CollapsedNodes(thisElement, 1, 5) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 6
                linkTranslate(3) = 2
                linkTranslate(4) = 4
                linkTranslate(5) = 7
                linkTranslate(6) = 3
            ElseIf CollapsedNodes(thisElement, 4, 1) And CollapsedNodes(thisElement, 8, 5) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 3
                linkTranslate(4) = 5
                linkTranslate(5) = 6
                linkTranslate(6) = 7
            Else
                ' No collapse pattern matched, so the shape is left as it is and the call below
                ' changes nothing.
                newShape = thisElement.Shape
            End If

            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)
        End If

        'Find Wedges with collapsed nodes
        If thisElement.Shape = ShapeType.WEDGE6 Or thisElement.Shape = ShapeType.WEDGE15 Then
            Select Case thisElement.Shape
                Case ShapeType.WEDGE6 : newShape = ShapeType.PYR5
                Case ShapeType.WEDGE15 : newShape = ShapeType.PYR13
            End Select
            ' A collapsed side edge of the wedge becomes the pyramid apex: for 1=4 the base is old
            ' nodes 2,5,6,3 and the apex is old node 1.
            If CollapsedNodes(thisElement, 1, 4) Then
                linkTranslate(1) = 2
                linkTranslate(2) = 5
                linkTranslate(3) = 6
                linkTranslate(4) = 3
                linkTranslate(5) = 1
            ElseIf CollapsedNodes(thisElement, 2, 5) Then
                linkTranslate(1) = 3
                linkTranslate(2) = 6
                linkTranslate(3) = 4
                linkTranslate(4) = 1
                linkTranslate(5) = 2
            ElseIf CollapsedNodes(thisElement, 3, 6) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 4
                linkTranslate(3) = 5
                linkTranslate(4) = 2
                linkTranslate(5) = 3
            Else
                newShape = thisElement.Shape
            End If
            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)
        End If
        'Find Wedges with collapsed triangular cross sections
        If thisElement.Shape = ShapeType.WEDGE6 Or thisElement.Shape = ShapeType.WEDGE15 Then
            Select Case thisElement.Shape
                Case ShapeType.WEDGE6 : newShape = ShapeType.TET4
                Case ShapeType.WEDGE15 : newShape = ShapeType.TET10
            End Select
            ' When a whole triangular end has shrunk to one point, the wedge becomes a tet made of
            ' the other triangle plus that point.
            If CollapsedNodes(thisElement, 4, 5) And CollapsedNodes(thisElement, 4, 6) And CollapsedNodes(thisElement, 5, 6) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 3
                linkTranslate(4) = 4
            ElseIf CollapsedNodes(thisElement, 1, 2) And CollapsedNodes(thisElement, 1, 3) And CollapsedNodes(thisElement, 2, 3) Then
                linkTranslate(1) = 6
                linkTranslate(2) = 5
                linkTranslate(3) = 4
                linkTranslate(4) = 1
            Else
                newShape = thisElement.Shape
            End If

            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)
        End If

        'Find Wedges with collapsed rectangular cross sections
        If thisElement.Shape = ShapeType.WEDGE6 Or thisElement.Shape = ShapeType.WEDGE15 Then
            Select Case thisElement.Shape
                Case ShapeType.WEDGE6 : newShape = ShapeType.QUAD4
                Case ShapeType.WEDGE15 : newShape = ShapeType.QUAD8
            End Select
            ' Quad corners are written through QuadraticNode, so for QUAD8 each corner lands on
            ' its quadratic local position and the midside entries are filled by
            ' CorrectCollapsedChangeLinks.
            If CollapsedNodes(thisElement, 1, 2) And CollapsedNodes(thisElement, 4, 5) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 3
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 6
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 4)) = 4
            ElseIf CollapsedNodes(thisElement, 2, 3) And CollapsedNodes(thisElement, 5, 6) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 2
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 5
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 4)) = 4
            ElseIf CollapsedNodes(thisElement, 1, 3) And CollapsedNodes(thisElement, 4, 6) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 2
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 5
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 4)) = 4
            Else
                newShape = thisElement.Shape
            End If

            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)
        End If

        'Find pyramids with collapsed rectangular cross sections
        If thisElement.Shape = ShapeType.PYR5 Or thisElement.Shape = ShapeType.PYR13 Then
            Select Case thisElement.Shape
                Case ShapeType.PYR5 : newShape = ShapeType.TET4
                Case ShapeType.PYR13 : newShape = ShapeType.TET10
            End Select
            ' Pyramid base corners 1 to 4 and apex 5: any merged pair drops one of the two, e.g.
            ' 1=2 keeps old nodes 1,3,4,5 as the tet.
            If CollapsedNodes(thisElement, 1, 2) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 3
                linkTranslate(3) = 4
                linkTranslate(4) = 5
            ElseIf CollapsedNodes(thisElement, 2, 3) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 4
                linkTranslate(4) = 5
            ElseIf CollapsedNodes(thisElement, 3, 4) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 4
                linkTranslate(4) = 5
            ElseIf CollapsedNodes(thisElement, 4, 1) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 3
                linkTranslate(4) = 5
            ElseIf CollapsedNodes(thisElement, 5, 1) Then
                linkTranslate(1) = 2
                linkTranslate(2) = 3
                linkTranslate(3) = 4
                linkTranslate(4) = 5
            ElseIf CollapsedNodes(thisElement, 5, 2) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 3
                linkTranslate(3) = 4
                linkTranslate(4) = 5
            ElseIf CollapsedNodes(thisElement, 5, 3) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 4
                linkTranslate(4) = 5
            ElseIf CollapsedNodes(thisElement, 5, 4) Then
                linkTranslate(1) = 1
                linkTranslate(2) = 2
                linkTranslate(3) = 3
                linkTranslate(4) = 5
            Else
                newShape = thisElement.Shape
            End If

            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)
        End If

        'Find tets and 3d triangles with collapsed triangular cross-sections
        If thisElement.Shape = ShapeType.TET4 Or thisElement.Shape = ShapeType.TET10 Then
            Select Case thisElement.Shape
                Case ShapeType.TET4 : newShape = ShapeType.TRI3
                Case ShapeType.TET10 : newShape = ShapeType.TRI6
            End Select
            ' For a tet, any merged corner pair leaves a triangle of the three distinct corners,
            ' e.g. 1=2 keeps 1,3,4.
            If CollapsedNodes(thisElement, 1, 2) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 3
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 4
            ElseIf CollapsedNodes(thisElement, 1, 3) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 2
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 4
            ElseIf CollapsedNodes(thisElement, 1, 4) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 2
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 3
            ElseIf CollapsedNodes(thisElement, 2, 3) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 2
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 4
            ElseIf CollapsedNodes(thisElement, 2, 4) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 3
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 4
            ElseIf CollapsedNodes(thisElement, 3, 4) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = 1
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = 2
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = 3
            Else
                newShape = thisElement.Shape
            End If

            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)
        End If

        'Find quads and 2d triangles with collapsed triangular cross-sections
        If thisElement.Shape = ShapeType.QUAD4 Or thisElement.Shape = ShapeType.QUAD8 Then
            Select Case thisElement.Shape
                Case ShapeType.QUAD4 : newShape = ShapeType.TRI3
                Case ShapeType.QUAD8 : newShape = ShapeType.TRI6
            End Select
            If CollapsedNodes(thisElement, 1, 2) Then
                ' Unlike the blocks above, the values here are the old element's own quadratic
                ' positions of corners 1 to 4 rather than plain corner numbers.
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = thisElement.QuadraticNode(1)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = thisElement.QuadraticNode(3)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = thisElement.QuadraticNode(4)
            ElseIf CollapsedNodes(thisElement, 2, 3) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = thisElement.QuadraticNode(1)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = thisElement.QuadraticNode(2)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = thisElement.QuadraticNode(4)
            ElseIf CollapsedNodes(thisElement, 3, 4) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = thisElement.QuadraticNode(1)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = thisElement.QuadraticNode(2)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = thisElement.QuadraticNode(3)
            ElseIf CollapsedNodes(thisElement, 4, 1) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = thisElement.QuadraticNode(1)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = thisElement.QuadraticNode(2)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 3)) = thisElement.QuadraticNode(3)
            Else
                newShape = thisElement.Shape
            End If

            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)

        End If

        'Find lines with collapsed triangular cross-sections
        If thisElement.Shape = ShapeType.TRI3 Or thisElement.Shape = ShapeType.TRI6 Then
            Select Case thisElement.Shape
                Case ShapeType.TRI3 : newShape = ShapeType.LINE2
                Case ShapeType.TRI6 : newShape = ShapeType.LINE3
            End Select
            ' A triangle with two merged corners becomes a line between the remaining distinct
            ' corners.
            If CollapsedNodes(thisElement, 1, 2) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = thisElement.QuadraticNode(1)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = thisElement.QuadraticNode(3)
            ElseIf CollapsedNodes(thisElement, 2, 3) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = thisElement.QuadraticNode(1)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = thisElement.QuadraticNode(2)
            ElseIf CollapsedNodes(thisElement, 3, 1) Then
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 1)) = thisElement.QuadraticNode(1)
                linkTranslate(ElementWrapper.QuadraticNode(newShape, 2)) = thisElement.QuadraticNode(2)
            Else
                newShape = thisElement.Shape
            End If

            CorrectCollapsedChangeLinks(model, thisElement, newShape, linkTranslate)
        End If

        'End if adjusted to a different shape
        If oldShape <> thisElement.Shape Then 'If the shape was changed in one of the above changes
            'A little dirty. Make and element version of the element to easily loop over the faces.
            'extra node checking stops duplicate faces being created at junctions
            Dim F2G As New FaceGlobalNodeLookup(originalNodeProperties)
            ' The reshaped element is copied to a new id; the loop then moves face selections from
            ' the original faces onto the copy's faces before the original is deleted.
            Dim duplicateEid = model.AddDuplicateElement(elemID)
            Dim dupeEl = model.Element(duplicateEid)

            For Each duplicateFid In dupeEl.FaceIDs()
                Dim flatFace As Boolean = dupeEl.IsFlat AndAlso dupeEl.Face(duplicateFid).Is2D
                ' Each face of the copy is matched to original face ids by its global nodes, with
                ' flat 2D faces on flat elements matched as such.
                For Each faceId In F2G.FaceIdsFromGlobalNodes(dupeEl.Face(duplicateFid).NodeIds0(), flatFace)
                    Dim origFace As New AFace(elemID, faceId)
                    Dim dupeFace As New AFace(duplicateEid, duplicateFid)
                    ' Membership is carried over both for selections that hold all faces and for
                    ' the current selection, so face-based selections survive the reshaping.
                    model.NamedSelections.IfHasAllFacesThenAddFace(dupeFace, origFace)
                    If model.NamedSelections.CurrentSelectionHasFace(origFace) Then
                        model.NamedSelections.CurrentSelectionHasFace(dupeFace) = True
                    End If
                Next
            Next

            ' Deleting the original leaves only the reshaped copy, which now carries the
            ' transferred face selections.
            model.DeleteElement(elemID)
        End If


    End Sub

    ''' <summary>
    ''' Class used to see which global node ID a local node ID appears in, and what its relative orientation is.
    ''' </summary>
    Private Partial Class FaceGlobalNodeLookup
        ' Maps from global (into Me.N1) to local ID
        ' Maps from local ID to list of face ids
        ' Maps from face id to orientation flag.
    End Class

    ''' <summary>
    ''' Plain data holder with only public fields and no behaviour of its own.
    ''' </summary>
    Private Class SweepPathSegment
        Public FirstNode As Integer
        Public LastNode As Integer
        Public MidsideNode As Integer
        Public FaceId As AFace
        Public EdgeDirection As Integer 'Direction around face. Used to impose consistent swept directions at adjoining edges. 
        Public FirstLocalNode As Integer
        Public LastLocalNode As Integer
        Public MidsideLocalNode As Integer
        Public MidsideCoordinates As VectorDouble
        Public LastNodeNormal As VectorDouble
        Public MidsideNodeNormal As VectorDouble
        Public LastNodeOrientation As VectorDouble
        Public MidsideNodeOrientation As VectorDouble
    End Class
    Private Class OrigNodeProps
        Public Quadratic As Boolean
        Public NumberOfNewNodes As Integer
        Public FirstNewNode As Integer
        Public ReadOnly Property LastNewNode As Integer
            Get
                ' Id of the last new node in a consecutive block, e.g. FirstNewNode 10 with 3 new
                ' nodes gives 12; with 0 new nodes it gives FirstNewNode-1.
                Return FirstNewNode + NumberOfNewNodes - 1
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Applies a shape change: L2 arrives with corner entries set by the caller, gains midside
    ''' entries here, and then the element's shape and node list are rewritten from it.
    ''' </summary>
    Private Shared Sub CorrectCollapsedChangeLinks(model As ModelData, thisElement As ElementWrapper, newShape As ShapeType, L2 As Integer())
        ' Equal shapes mean the caller found no collapse, so the element is left untouched.
        If newShape <> thisElement.Shape Then
            Dim cornerNodes As New List(Of Integer)
            Dim edgeNodes As New List(Of NodePair)
            Dim localNode As Integer, localNode2 As Integer

            'Create a list of every midside node and its two corner nodes.
            For j = 1 To thisElement.Etype
                ' For each midside local node, its global id is stored in cornerNodes and the
                ' global ids of its two corners in edgeNodes, with matching list positions.
                If thisElement.CornerNodesOfMidsideNode(j, localNode, localNode2) Then

                    Dim c1 As Integer = thisElement.Node(localNode)
                    Dim c2 As Integer = thisElement.Node(localNode2)
                    Dim mid As Integer = thisElement.Node(j)
                    edgeNodes.Add(New NodePair(c1, c2))
                    cornerNodes.Add(mid)
                End If
            Next j

            'For every pair of midside nodes connected by the same line
            For cmin = 0 To cornerNodes.Count - 1
                For cmax = cmin + 1 To cornerNodes.Count - 1
                    ' Two distinct midside nodes sitting on the same pair of corners cannot both
                    ' fit one edge of the new shape, so the element is left unchanged.
                    If cornerNodes(cmin) <> cornerNodes(cmax) And edgeNodes(cmin) = edgeNodes(cmax) Then

                        ' Give up
                        Return
                    End If
                Next
            Next

            'At this point either the shape doesn't change or we're working with something that has enough nodes
            'Find nodes that move onto eachother 

            Dim MaxDup(0 To thisElement.Etype) As List(Of Integer)
            ' MaxDup(n) lists every local position, n included, holding the same global node as
            ' position n, so the merged copies of a corner can all be searched.
            For n1 = 1 To thisElement.Etype
                MaxDup(n1) = New List(Of Integer)
                For n2 = 1 To thisElement.Etype
                    If thisElement.Node(n1) = thisElement.Node(n2) Then
                        MaxDup(n1).Add(n2)
                    End If
                Next
            Next

            ' Midside mapping is needed only when the new shape is quadratic; linear shapes have
            ' only corners, which L2 already holds.
            If newShape <> ElementWrapper.LinearEquiv(newShape) Then
                For c1 = 1 To Bridador.ElementImplementation.EType(newShape)
                    For c2 = c1 + 1 To Bridador.ElementImplementation.EType(newShape)
                        ' For each edge of the new shape, the old midside node is taken from any
                        ' old edge joining copies of the two mapped corners; when several match,
                        ' the last one found wins.
                        Dim midp As Integer = ElementWrapper.MidsideNodeBetween(newShape, c1, c2)
                        If midp <> 0 Then
                            For Each cm1 In MaxDup(L2(c1))
                                For Each cm2 In MaxDup(L2(c2))
                                    ' Example: a HEX20 that becomes WEDGE15 with new corners 1 and
                                    ' 2 from old 1 and 5 takes old 1 or 2 (merged) paired with 5,
                                    ' and the old midside on edge 1-5 becomes the new midside.
                                    Dim midpM As Integer = ElementWrapper.MidsideNodeBetween(thisElement.Shape, cm1, cm2)
                                    If midpM <> 0 Then
                                        L2(midp) = midpM
                                    End If
                                Next
                            Next
                        End If
                    Next
                Next
            End If

            'CorrectCollapsed now goes in change link by link - After the element has been changed to its correct shape
            model.ElementShape(thisElement.ElemId) = newShape
            Dim links = thisElement.Links
            For j = 1 To thisElement.Etype
                ' Each new local node j receives the old element's global node at old local
                ' position L2(j).
                model.ElementNode(thisElement.ElemId, j) = links(L2(j))
            Next
        End If
    End Sub

    ''' <summary>
    ''' True when two corners, given in linear numbering, hold the same global node and, on a
    ''' quadratic element, the midside node between them holds it too.
    ''' </summary>
    Private Shared Function CollapsedNodes(thisElement As ElementWrapper, linearLocalNode1 As Integer, linearLocalNode2 As Integer) As Boolean
        ' QuadraticNode turns a linear corner number into its local position in the current shape,
        ' so the same call works for linear and quadratic elements.
        Dim q1 As Integer = thisElement.QuadraticNode(linearLocalNode1)
        Dim q2 As Integer = thisElement.QuadraticNode(linearLocalNode2)
        If thisElement.Node(q1) = thisElement.Node(q2) Then
            Dim qmid As Integer = ElementWrapper.MidsideNodeBetween(thisElement.Shape, q1, q2)
            ' A zero from MidsideNodeBetween means there is no midside node on that edge, so
            ' matching corners alone count as collapsed.
            If qmid = 0 Then
                Return True
            Else
                ' Example: on a HEX20 with corners 1 and 2 both at global node 17, the edge counts
                ' as collapsed only if its midside node is also 17.
                Return thisElement.Node(qmid) = thisElement.Node(q1)
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Disconnect all of the nodes in the elements, with respect to the other elements.
    ''' E.g. for a multibody solve
    ''' </summary>
    ''' <param name="model"></param>
    ''' <param name="elements"></param>
    Public Shared Sub DisconnectElements(model As ModelData, elements As IEnumerable(Of Integer))
        ' disconnectNode holds, per original node, 0 if untouched, -1 if it must be duplicated, or
        ' the id of its new copy.
        Dim disconnectNode(0 To model.NumNodes) As Integer
        ' Every listed id must lie within 1..NumElements, or indexing this array fails.
        Dim isDisconnected(0 To model.NumElements) As Boolean

        For Each elid In elements
            isDisconnected(elid) = True
        Next

        'Disconnect nodes adjacent to elements only if all of their connected elements are being disconnected
        For i = 1 To model.NumElements
            If Not isDisconnected(i) Then
                With model.Element(i)
                    For j = 1 To .Etype
                        ' Any node used by an element outside the list is marked for duplication;
                        ' nodes used only by listed elements stay 0 and keep being shared among
                        ' those elements.
                        disconnectNode(model.Element(i).Node(j)) = -1
                    Next
                End With
            End If
        Next

        For i = 1 To model.NumElements
            If isDisconnected(i) Then
                With model.Element(i)
                    For j = 1 To .Etype
                        If disconnectNode(model.Element(i).Node(j)) = -1 Then
                            ' A copy is made once per marked node, with the coordinates of the
                            ' original; the entry then holds the new id, so every listed element
                            ' that uses that node shares the same copy.
                            model.AddNode(0, 0, 0)
                            model.Mesh.X(model.NumNodes) = model.Mesh.X(model.Element(i).Node(j))
                            model.Mesh.Y(model.NumNodes) = model.Mesh.Y(model.Element(i).Node(j))
                            model.Mesh.Z(model.NumNodes) = model.Mesh.Z(model.Element(i).Node(j))
                            disconnectNode(model.Element(i).Node(j)) = model.NumNodes
                        End If
                    Next
                End With
            End If
        Next i

        For i = 1 To model.NumElements
            If isDisconnected(i) Then
                With model.Element(i)
                    For j = 1 To .Etype
                        ' Only nodes that received a copy are relinked; a node left at 0 keeps its
                        ' original id.
                        If disconnectNode(model.Element(i).Node(j)) > 0 Then
                            model.ElementNode(i, j) = disconnectNode(model.Element(i).Node(j))
                        End If
                    Next
                End With
            End If
        Next i
    End Sub


    ''' <summary>
    ''' Builds one unit cube from eight new nodes and returns the result of AddElement.
    ''' </summary>
    Public Shared Function QuickHex(model As ModelData) As Integer
        ' The edge length is 1 of the default unit system's first quantity, converted into the
        ' model's native units.
        Dim NodeLength As Double = CommonCode.DefaultUnitSystem(QuantityType.First).ConvertToNative(1)
        model.AddNode(0, 0, 0)
        model.AddNode(NodeLength, 0, 0)
        model.AddNode(NodeLength, NodeLength, 0)
        model.AddNode(0, NodeLength, 0)
        model.AddNode(0, 0, NodeLength)
        model.AddNode(NodeLength, 0, NodeLength)
        model.AddNode(NodeLength, NodeLength, NodeLength)
        model.AddNode(0, NodeLength, NodeLength)

        ' The link array is zero-based here; entries 0 to 7 hold the eight new nodes, bottom face
        ' first and then top face, and the rest stay 0.
        Dim links(0 To 20) As Integer
        For j = 1 To 8
            links(j - 1) = model.NumNodes - 8 + j
        Next j
        ' Node order runs around the bottom square at z=0 and then around the matching top square
        ' at z=length.
        Return model.AddElement(ShapeType.HEX8, links)
    End Function

    ''' <summary>
    ''' Builds one unit square in the z=0 plane from four new nodes and returns the result of
    ''' AddElement.
    ''' </summary>
    Public Shared Function QuickQuad(model As ModelData) As Integer
        Dim nodeLength As Double = CommonCode.DefaultUnitSystem(QuantityType.First).ConvertToNative(1)
        model.AddNode(0, 0, 0)
        model.AddNode(nodeLength, 0, 0)
        model.AddNode(nodeLength, nodeLength, 0)
        model.AddNode(0, nodeLength, 0)

        Return model.AddElement(ShapeType.QUAD4, New Integer() {model.NumNodes - 3, model.NumNodes - 2, model.NumNodes - 1, model.NumNodes})
    End Function

    Public Shared Sub StraightenMidsideNodes(model As ModelData, elemId As Integer)
        Dim elem As ElementWrapper = model.Element(elemId)

        ' Each midside node is moved to the average of its two corners' non-deformed coordinates;
        ' linear elements have no midside nodes and are left unchanged.
        For midIndex As Integer = 1 To elem.Etype
            Dim cornerNodeId1 As Integer
            Dim cornerNodeId2 As Integer
            ' The two corner values come back as local indices into this element, which is how
            ' GetCoordinatesNonDeformed reads them.
            If elem.CornerNodesOfMidsideNode(midIndex, cornerNodeId1, cornerNodeId2) Then
                Dim midpointNodeIndex As Integer = elem.Node(midIndex)
                Dim cornerCoords1 As VectorDouble = elem.GetCoordinatesNonDeformed(cornerNodeId1, Nothing)
                Dim cornerCoords2 As VectorDouble = elem.GetCoordinatesNonDeformed(cornerNodeId2, Nothing)
                ' Example: corners at (0,0,0) and (2,0,0) put the midside node at (1,0,0); the
                ' node is global, so neighbouring elements that share it move too.
                model.Mesh.Coordinates(midpointNodeIndex) = cornerCoords1.Plus(cornerCoords2).Times(0.5)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Repeatedly straightens the midside nodes of elements that report a geometry error and
    ''' returns the number of straightenings done.
    ''' </summary>
    Public Shared Function StraightenBadElements(model As ModelData) As Integer
        ' Only 3D models are processed; any other model raises an exception carrying the code
        ' E048923.
        If Not model.Is3D() Then
            Throw New Exception("E048923")
        End If
        ' Element poses are computed once and reused for every error check in every pass.
        Dim edp = model.ElementPoses(Nothing, Nothing)
        Dim straightenedCount As Integer = 0

        Dim thisMaybeUnsolvableEs As New List(Of Integer)
        Dim lastMaybeUnsolvableEs As List(Of Integer)
        Do
            ' The previous pass's list is copied before clearing, so the loop can compare one pass
            ' with the next.
            lastMaybeUnsolvableEs = New List(Of Integer)(thisMaybeUnsolvableEs)
            thisMaybeUnsolvableEs.Clear()
            For i = 1 To model.NumElements
                ' Ids are collected in ascending order, which makes the element-by-element
                ' comparison in SequenceEqual work as a set comparison.
                If model.GeometryError(i, edp(i)) Then
                    thisMaybeUnsolvableEs.Add(i)
                End If
            Next
            For Each eid In thisMaybeUnsolvableEs
                StraightenMidsideNodes(model, eid)
                ' Every straightening counts, so an element flagged in three passes adds 3; e.g.
                ' flagged sets {3,7}, {7}, {7} give 2+1+1 = 4 before the repeated set stops the
                ' loop.
                straightenedCount += 1
            Next
        Loop While Not thisMaybeUnsolvableEs.SequenceEqual(lastMaybeUnsolvableEs)

        ' If no element reports an error on the first pass, the empty list equals the empty
        ' starting list and 0 is returned after one pass.
        Return straightenedCount
    End Function
#End Region

End Class
