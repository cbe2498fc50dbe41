Partial Class MeshTools

#Region "Local refinement by 3"

    ''' <summary>
    ''' Quads of the templates (quad, corner, u or v): grid points in thirds of the quad's parameters (u along corner 1 to
    ''' 2, v along 1 to 4). Each template is for the marked corners in the comment, starting at
    ''' corner A = (0,0) and going round B = (3,0), C = (3,3), D = (0,3). An edge gets one node at a
    ''' third from a marked end, and two nodes when both ends are marked, so neighbouring quads
    ''' always agree.
    ''' </summary>
    Private Shared ReadOnly RefineX3Templates As New Dictionary(Of String, Integer(,,)) From {
        {"A", {
            {{0, 0}, {1, 0}, {1, 1}, {0, 1}},
            {{1, 0}, {3, 0}, {3, 3}, {1, 1}},
            {{1, 1}, {3, 3}, {0, 3}, {0, 1}}}},
        {"AB", {
            {{0, 0}, {1, 0}, {1, 1}, {0, 1}},
            {{1, 0}, {2, 0}, {2, 1}, {1, 1}},
            {{2, 0}, {3, 0}, {3, 1}, {2, 1}},
            {{0, 1}, {1, 1}, {1, 2}, {0, 3}},
            {{1, 1}, {2, 1}, {2, 2}, {1, 2}},
            {{2, 1}, {3, 1}, {3, 3}, {2, 2}},
            {{1, 2}, {2, 2}, {3, 3}, {0, 3}}}},
        {"AC", {
            {{0, 0}, {1, 0}, {1, 1}, {0, 1}},
            {{2, 2}, {3, 2}, {3, 3}, {2, 3}},
            {{1, 0}, {3, 0}, {2, 1}, {1, 1}},
            {{2, 1}, {3, 0}, {3, 2}, {2, 2}},
            {{0, 1}, {1, 1}, {1, 2}, {0, 3}},
            {{1, 2}, {2, 2}, {2, 3}, {0, 3}},
            {{1, 1}, {2, 1}, {2, 2}, {1, 2}}}},
        {"ABC", {
            {{0, 0}, {1, 0}, {1, 1}, {0, 1}},
            {{1, 0}, {2, 0}, {2, 1}, {1, 1}},
            {{2, 0}, {3, 0}, {3, 1}, {2, 1}},
            {{1, 1}, {2, 1}, {2, 2}, {1, 2}},
            {{2, 1}, {3, 1}, {3, 2}, {2, 2}},
            {{2, 2}, {3, 2}, {3, 3}, {2, 3}},
            {{0, 1}, {1, 1}, {1, 2}, {0, 3}},
            {{1, 2}, {2, 2}, {2, 3}, {0, 3}}}},
        {"ABCD", {
            {{0, 0}, {1, 0}, {1, 1}, {0, 1}},
            {{1, 0}, {2, 0}, {2, 1}, {1, 1}},
            {{2, 0}, {3, 0}, {3, 1}, {2, 1}},
            {{0, 1}, {1, 1}, {1, 2}, {0, 2}},
            {{1, 1}, {2, 1}, {2, 2}, {1, 2}},
            {{2, 1}, {3, 1}, {3, 2}, {2, 2}},
            {{0, 2}, {1, 2}, {1, 3}, {0, 3}},
            {{1, 2}, {2, 2}, {2, 3}, {1, 3}},
            {{2, 2}, {3, 2}, {3, 3}, {2, 3}}}}
    }

    ''' <summary>
    ''' Refines the QUAD4 elements around the nodes by 3: the quads at each node are split so that
    ''' the mesh there is three times finer, with transition quads that keep the mesh joined. A
    ''' quad with all four corners listed becomes 3 by 3 quads. Other elements are left as they are.
    ''' </summary>
    Public Shared Sub RefineX3Local(model As ModelData, nodeIds As IEnumerable(Of Integer))
        Dim marked As New HashSet(Of Integer)(nodeIds)
        ' Edge nodes by (near corner, far corner): the node a third of the way from near to far.
        Dim edgeNodes As New Dictionary(Of Tuple(Of Integer, Integer), Integer)
        Dim refined As New List(Of Integer)

        For Each elemId In model.AllRealElementIds()
            Dim elem = model.Element(elemId)
            If elem.Shape <> ShapeType.QUAD4 Then Continue For
            Dim corners = {elem.Node(1), elem.Node(2), elem.Node(3), elem.Node(4)}
            Dim markedCount = corners.Count(Function(n) marked.Contains(n))
            If markedCount = 0 Then Continue For

            ' Turn the template round until its marked corners fall on the quad's marked corners.
            Dim template As Integer(,,) = Nothing
            Dim turn As Integer = -1
            For Each key In RefineX3Templates.Keys
                If key.Length <> markedCount Then Continue For
                For r = 0 To 3
                    Dim rr = r
                    Dim fits = Enumerable.Range(0, 4).All(Function(i) key.Contains(Chr(65 + i)) = marked.Contains(corners((i + rr) Mod 4)))
                    If fits Then
                        template = RefineX3Templates(key)
                        turn = r
                        Exit For
                    End If
                Next
                If template IsNot Nothing Then Exit For
            Next

            ' Template corner i (A, B, C, D) is the quad's corner i + turn.
            Dim corner = Function(i As Integer) corners((i + turn) Mod 4)
            Dim interiorNodes As New Dictionary(Of Integer, Integer)
            Dim nodeAt = Function(u As Integer, v As Integer) As Integer
                             ' Corners, then edges (named by their corner pair), then the inside.
                             If (u = 0 OrElse u = 3) AndAlso (v = 0 OrElse v = 3) Then
                                 Return corner(If(v = 0, If(u = 0, 0, 1), If(u = 3, 2, 3)))
                             End If
                             Dim nearCorner As Integer, farCorner As Integer
                             If v = 0 Then
                                 nearCorner = If(u = 1, 0, 1) : farCorner = If(u = 1, 1, 0)
                             ElseIf u = 3 Then
                                 nearCorner = If(v = 1, 1, 2) : farCorner = If(v = 1, 2, 1)
                             ElseIf v = 3 Then
                                 nearCorner = If(u = 1, 3, 2) : farCorner = If(u = 1, 2, 3)
                             ElseIf u = 0 Then
                                 nearCorner = If(v = 1, 0, 3) : farCorner = If(v = 1, 3, 0)
                             Else
                                 Dim key = u * 4 + v
                                 If Not interiorNodes.ContainsKey(key) Then
                                     Dim s = u / 3, t = v / 3
                                     Dim p = model.Mesh.Coordinates(corner(0)).Times((1 - s) * (1 - t)).
                                         Plus(model.Mesh.Coordinates(corner(1)).Times(s * (1 - t))).
                                         Plus(model.Mesh.Coordinates(corner(2)).Times(s * t)).
                                         Plus(model.Mesh.Coordinates(corner(3)).Times((1 - s) * t))
                                     interiorNodes(key) = model.AddNode(p)
                                 End If
                                 Return interiorNodes(key)
                             End If
                             Dim edgeKey = Tuple.Create(corner(nearCorner), corner(farCorner))
                             If Not edgeNodes.ContainsKey(edgeKey) Then
                                 Dim near = model.Mesh.Coordinates(edgeKey.Item1)
                                 Dim far = model.Mesh.Coordinates(edgeKey.Item2)
                                 edgeNodes(edgeKey) = model.AddNode(near.Plus(far.Minus(near).Times(1 / 3)))
                             End If
                             Return edgeNodes(edgeKey)
                         End Function

            For quad = 0 To template.GetUpperBound(0)
                Dim links(3) As Integer
                For k = 0 To 3
                    links(k) = nodeAt(template(quad, k, 0), template(quad, k, 1))
                Next
                Dim newElem = model.AddElement(ShapeType.QUAD4, links)
                model.Element(newElem).ComponentId = elem.ComponentId
                model.NamedSelections.IfHasAllElementsThenAddElement(newElem, {elemId})
            Next
            refined.Add(elemId)
        Next

        model.DeleteElements(refined, False)
    End Sub

#End Region

End Class
