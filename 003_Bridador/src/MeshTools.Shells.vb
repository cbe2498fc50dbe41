Partial Class MeshTools

    ''' <summary>
    ''' Hollows out solid elements: each face of the listed solids that no other listed solid
    ''' shares becomes a shell element of the same shape and part, with its normal outwards, and
    ''' the solids are then deleted with the nodes left unused. Other listed elements stay.
    ''' </summary>
    Public Shared Sub ConvertVolumesToShells(model As ModelData, elements As IEnumerable(Of Integer))
        Dim volumes As New HashSet(Of Integer)(elements.Where(Function(e) model.Element(e).IsVolume))
        If volumes.Count = 0 Then Return

        Dim shells As New List(Of Tuple(Of ShapeType, Integer(), Integer))
        For Each elemId In volumes
            Dim elem = model.Element(elemId)
            For Each faceId In elem.FaceIDs
                Dim isShared = model.Mesh.AdjacentFaces(New AFace(elemId, faceId)).Any(Function(f) f.ElemID <> elemId AndAlso volumes.Contains(f.ElemID))
                If isShared Then Continue For
                ' Face rows run around the face, corners and midside nodes in turn, which is the
                ' node order of the flat shapes, and they wind outwards.
                Dim links(elem.NumFaceNodes(faceId) - 1) As Integer
                For k = 1 To elem.NumFaceNodes(faceId)
                    links(k - 1) = elem.Node(elem.FaceAnyNode(k, faceId))
                Next
                shells.Add(Tuple.Create(elem.Face(faceId).FaceShapeAsElementShape, links, elem.ComponentId))
            Next
        Next

        For Each newShell In shells
            Dim newElem = model.AddElement(newShell.Item1, newShell.Item2)
            model.Element(newElem).ComponentId = newShell.Item3
        Next
        model.DeleteElements(volumes, True)
    End Sub

End Class
