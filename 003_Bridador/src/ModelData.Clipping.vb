''' <summary>
''' ModelData: the cutting plane, which hides the part of the mesh nearest the viewer.
''' </summary>
Partial Friend Class ModelData

    ''' <summary>
    ''' Clips the mesh with a plane square to the view direction. fraction 0 puts the plane at the
    ''' node nearest the viewer (nothing hidden), 1 at the farthest node. Nodes in front of the plane
    ''' are clipped, and so are elements whose centre of nodes is in front of it.
    ''' </summary>
    Public Sub ClipPlane(display As ViewSettings, fraction As Double)
        If NumNodes = 0 Then Return
        Dim towardsViewer = New VectorDouble(display.UnProjectNormal(New SlimDX.Vector3(0, 0, 1)))
        Dim nearest = Double.MinValue, farthest = Double.MaxValue
        Dim depths(NumNodes) As Double
        For nodeId = 1 To NumNodes
            depths(nodeId) = towardsViewer.Dot(Mesh.Coordinates(nodeId))
            nearest = Math.Max(nearest, depths(nodeId))
            farthest = Math.Min(farthest, depths(nodeId))
        Next
        Dim cut = nearest - fraction * (nearest - farthest)

        For nodeId = 1 To NumNodes
            Mesh.Clipped(nodeId) = depths(nodeId) > cut
        Next
        For Each elemId In AllRealElementIds()
            Dim elem = Element(elemId)
            Dim sum As Double = 0
            For localNode = 1 To elem.EType
                sum += depths(elem.Node(localNode))
            Next
            elem.Clipped = sum / elem.EType > cut
        Next
        Mesh.ViewChanges.MeshInterior = True
    End Sub

End Class
