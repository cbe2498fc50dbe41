''' <summary>
''' Holds a block definition: its name, base point, default layer and the entities it contains, read
''' from the group stream up to ENDBLK. AddToModel adds each contained entity to the model and
''' shifts that entity's new nodes by minus the base point. It then gives the block's layer
''' component to any new element whose component is still 0. DxfInsert calls AddToModel for every
''' reference to the block, then places the result. DiscoverLayers gathers the block's own layer and
''' those of its entities.
''' </summary>
Friend Class DxfBlock

    Private _Name As String
    ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property
    Dim Entities As New List(Of IDxfEntity)
    Dim BaseX, BaseY, BaseZ As Double
    Dim LayerName As String = "0"

    Friend Sub New(ByVal group As DxfGroupList)
        ' There is no NextIsZero test; the loop ends only at a "0 ENDBLK" group. Each entity
        ' constructor stops on its last group, so the next MoveToNext lands on the following "0".
        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 0
                    If group.Value = "POINT" Then Entities.Add(New DxfPoint(group))
                    If group.Value = "LINE" Then Entities.Add(New DxfLine(group))
                    If group.Value = "LWPOLYLINE" Then Entities.Add(New DxfLwPolyLine(group))
                    If group.Value = "CIRCLE" Then Entities.Add(New DxfArcOrCircle(group))
                    If group.Value = "ARC" Then Entities.Add(New DxfArcOrCircle(group))
                    If group.Value = "ELLIPSE" Then Entities.Add(New DxfEllipse(group))
                    If group.Value = "3DFACE" Then Entities.Add(New Dxf3dFace(group))
                    ' A nested INSERT is resolved later, when AddToModel passes the same block
                    ' list down.
                    If group.Value = "INSERT" Then Entities.Add(New DxfInsert(group))
                    If group.Value = "ENDBLK" Then Exit Do
                Case 2
                    _Name = group.Value
                Case 8
                    LayerName = group.Value
                Case 10
                    BaseX = group.ValueDouble
                Case 20
                    BaseY = group.ValueDouble
                Case 30
                    BaseZ = group.ValueDouble
            End Select
        Loop
    End Sub

    Friend Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer))
        For Each entity As IDxfEntity In Entities
            ' Nodes and elements are numbered consecutively from NumNodes+1 and NumElements+1, so
            ' the ranges recorded around the call are exactly what this entity added.
            Dim firstNewNode As Integer = model.NumNodes + 1
            Dim firstNewElem As Integer = model.NumElements + 1
            entity.AddToModel(model, blocks, layersToComponents)
            Dim lastNewNode As Integer = model.NumNodes
            Dim lastNewElem As Integer = model.NumElements
            For i As Integer = firstNewNode To lastNewNode
                ' Subtracting the base point puts it at the origin; base (5,0,0) moves a node at
                ' (7,1,0) to (2,1,0).
                model.Mesh.X(i) -= BaseX
                model.Mesh.Y(i) -= BaseY
                model.Mesh.Z(i) -= BaseZ
            Next i
            For i As Integer = firstNewElem To lastNewElem
                ' Component 0 counts as unassigned; elements that already have a component keep
                ' it.
                If model.Element(i).ComponentId = 0 Then
                    model.SetElementComponent(i, layersToComponents(LayerName))
                End If
            Next
        Next entity

    End Sub

    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer))
        layerLookup(LayerName) = 0
        For Each ent As IDxfEntity In Entities
            ent.DiscoverLayers(layerLookup)
        Next
    End Sub

End Class
