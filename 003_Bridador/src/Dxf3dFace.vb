''' <summary>
''' Reads one three- or four-corner face from the DXF group stream and turns it into a single mesh
''' element. The constructor fills corner slots 1 to 4 from group codes 10–33 and stops when the
''' next group code is 0. AddToModel adds the nodes and a triangle or quadrilateral, then assigns
''' the element the component mapped from its layer. That lookup throws if the layer is not a key,
''' and DiscoverLayers is what records the layer name as a key.
''' </summary>
Friend Class Dxf3dFace
    Implements IDxfEntity
    ''' <summary>
    ''' Arrays run 0..4, but only slots 1..4 are used, matching corner group codes 10/11/12/13 (plus
    ''' 20s and 30s).
    ''' </summary>
    Dim CornerX(4) As Double
    Dim CornerY(4) As Double
    Dim CornerZ(4) As Double

    Dim LayerName As String = "0"

    Friend Sub New(ByVal group As DxfGroupList)
        ' MoveToNext comes first, so reading starts on the group after the entity's "0" group and
        ' ends on this entity's last group.
        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 8
                    LayerName = group.Value()
                Case 10
                    CornerX(1) = group.ValueDouble()
                Case 20
                    CornerY(1) = group.ValueDouble()
                Case 30
                    CornerZ(1) = group.ValueDouble()
                Case 11
                    CornerX(2) = group.ValueDouble()
                Case 21
                    CornerY(2) = group.ValueDouble()
                Case 31
                    CornerZ(2) = group.ValueDouble()
                Case 12
                    CornerX(3) = group.ValueDouble()
                Case 22
                    CornerY(3) = group.ValueDouble()
                Case 32
                    CornerZ(3) = group.ValueDouble()
                Case 13
                    CornerX(4) = group.ValueDouble()
                Case 23
                    CornerY(4) = group.ValueDouble()
                Case 33
                    CornerZ(4) = group.ValueDouble()
                Case 9 'Flags
                Case 14, 15, 16, 17, 18, 19 'Missing corners
            End Select
        Loop Until group.NextIsZero()
    End Sub

    Friend Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer)) Implements IDxfEntity.AddToModel
        Dim NumCorners As Integer
        ' Coincident third and fourth corners mark a triangle, e.g. corners
        ' (0,0,0),(1,0,0),(0,1,0),(0,1,0) give 3 nodes and a TRI3.
        If CornerX(3) = CornerX(4) And CornerY(3) = CornerY(4) And CornerZ(3) = CornerZ(4) Then NumCorners = 3 Else NumCorners = 4
        Dim nodes(4) As Integer
        For i As Integer = 1 To NumCorners
            nodes(i) = model.AddNode(CornerX(i), CornerY(i), CornerZ(i))
        Next
        If NumCorners = 3 Then
            model.AddElement(ShapeType.TRI3, nodes(1), nodes(2), nodes(3))
        Else
            model.AddElement(ShapeType.QUAD4, nodes(1), nodes(2), nodes(3), nodes(4))
        End If
        ' NumElements is read right after AddElement and taken as the id of the element just made.
        model.SetElementComponent(model.NumElements, layersToComponents(LayerName))
    End Sub

    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer)) Implements IDxfEntity.DiscoverLayers
        ' Only the key matters here; 0 is a placeholder value.
        layerLookup(LayerName) = 0
    End Sub

End Class
