''' <summary>
''' For each given node, detaches every beam meeting there except the first onto its own copy of the
''' node. It then ties each copy back to the original with X, Y and Z displacement equations, so the
''' beam ends follow the node's translations but are kept apart from each other. Two lists are
''' filled in step, one holding the beams and one holding the node's local position inside each
''' beam. Both later loops index into these lists together. After the split, every beam end at the
''' node, first beam included, gets a node selection and an spNodeRotation built from the beam's
''' tangent at that end.
''' </summary>
Class ReleaseBeamEnds
    Shared Sub DoIt(ByVal model As ModelData, ByVal nodeIds As IEnumerable(Of Integer))
        For Each nodeId As Integer In nodeIds
            Dim elementIds As New List(Of Integer)
            Dim nodeDirs As New List(Of Integer)
            'find beams connected to the node
            For Each elId As Integer In model.ElementsConnectedToNode(nodeId)
                If model.Element(elId).IsBeam Then
                    elementIds.Add(elId)
                    ' Etype serves as the upper bound when scanning the element's local node
                    ' positions.
                    Dim ne As Integer = model.Element(elId).Etype
                    For j As Integer = 1 To ne
                        If model.Element(elId)(j) = nodeId Then
                            nodeDirs.Add(j)
                            ' Only the first matching position is kept, so each beam adds exactly
                            ' one entry to nodeDirs and the two lists stay parallel.
                            Exit For
                        End If
                    Next
                End If
            Next
            ' The loop starts at 1, so the first beam keeps the original node. With three beams at
            ' node 7, beams 1 and 2 each get a new node and six equations are added. With one beam
            ' nothing is split, and with no beams neither loop runs.
            For i As Integer = 1 To elementIds.Count - 1
                'copy node
                Dim newId As Integer = model.AddNode(model.Mesh.Coordinates(nodeId))
                'use copy instead of original
                model.Mesh(elementIds(i), nodeDirs(i)) = newId
                'add constraint equations to tie the original to the copy
                For Each ptype As PointLoad.PointLoadType In {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
                    Dim eq As New spConstraintEquation(model.Configurations)
                    ' The equation holds 1·u(new) − 1·u(original) = 0 for this direction, so the
                    ' copy's displacement equals the original's.
                    eq.AddTerm(1, newId, ptype)
                    eq.AddTerm(-1, nodeId, ptype)
                    Dim dirname As String = Nothing
                    Select Case ptype
                        Case PointLoad.PointLoadType.DisplX
                            dirname = "X"
                        Case PointLoad.PointLoadType.DisplY
                            dirname = "Y"
                        Case PointLoad.PointLoadType.DisplZ
                            dirname = "Z"
                    End Select
                    ' Each equation is stored under the new node id plus the direction letter, for
                    ' example "12_X".
                    model.SelectionProperties.Add(eq, newId.ToString & "_" & dirname)
                Next

            Next
            'add support for rotations of "new nodes"

            Dim el2newnode As New Dictionary(Of Integer, Integer)

            ' This loop starts at 0 so the first beam is included. Because the element is read
            ' after its node was swapped, nn is the copy for the split beams and the original node
            ' for the first.
            For i As Integer = 0 To elementIds.Count - 1
                Dim dirVector As VectorDouble = model.Element(elementIds(i)).FaceTangentAtNode(1, nodeDirs(i))
                Dim nn As Integer = model.Element(elementIds(i))(nodeDirs(i))
                Dim vcSelection As NodeSelection = model.NamedSelections.AddNodeSelection("", False)
                ' A new unnamed selection is created for each beam end and registered under the
                ' shared spNodeRotation default name before the node is added to it.
                model.NamedSelections.SetDirect(spNodeRotation.DefaultNameShared, vcSelection)
                model.NamedSelections.AddNode(model, vcSelection, nn)
                Dim rot As New spNodeRotation(vcSelection, dirVector, 0, model.Configurations)
                model.SelectionProperties.Add(rot, nn.ToString)

            Next

        Next
    End Sub
End Class
