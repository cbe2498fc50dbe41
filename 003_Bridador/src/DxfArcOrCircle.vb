' Reads a circle or arc from DXF groups, or takes explicit values, and splits it into three-node
' line elements. Angles are in degrees. Nodes are placed in the entity's own plane around the
' center and then rotated into the plane set by the extrusion direction. A CIRCLE carries no angle
' groups, so the defaults 0 and 360 give a full turn. Each element is assigned the component
' mapped from the layer, so the layer must already be a key in that map.
Imports System.Math

Friend Class DxfArcOrCircle
    Implements IDxfEntity
    Dim CenterX, CenterY, CenterZ, Radius, StartAngle, EndAngle, ExtrusionX, ExtrusionY, ExtrusionZ As Double
    Dim LayerName As String

    Friend Sub New(ByVal group As DxfGroupList)
        ' Defaults apply when groups are absent; extrusion (0,0,1) leaves points in the XY plane.
        StartAngle = 0
        EndAngle = 360
        ExtrusionX = 0
        ExtrusionY = 0
        ExtrusionZ = 1
        LayerName = "0"

        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 8
                    LayerName = group.Value()
                Case 10
                    CenterX = group.ValueDouble()
                Case 20
                    CenterY = group.ValueDouble()
                Case 30
                    CenterZ = group.ValueDouble()
                Case 40
                    Radius = group.ValueDouble()
                Case 50
                    StartAngle = group.ValueDouble()
                Case 51
                    EndAngle = group.ValueDouble()
                Case 210
                    ExtrusionX = group.ValueDouble()
                Case 220
                    ExtrusionY = group.ValueDouble()
                Case 230
                    ExtrusionZ = group.ValueDouble()
            End Select
        Loop Until group.NextIsZero()
    End Sub

    ''' <summary>
    ''' This constructor has no Z or extrusion input, so CenterZ stays 0 and the extrusion stays +Z.
    ''' </summary>
    Friend Sub New(ByVal layerName As String, ByVal centerX As Double, ByVal centerY As Double, ByVal radius As Double, ByVal startAngle As Double, ByVal endAngle As Double)
        Me.StartAngle = 0
        Me.EndAngle = 360
        ExtrusionX = 0
        ExtrusionY = 0
        ExtrusionZ = 1
        Me.LayerName = "0"
        Me.LayerName = layerName
        Me.CenterX = centerX
        Me.CenterY = centerY
        Me.Radius = radius
        Me.StartAngle = startAngle
        Me.EndAngle = endAngle
    End Sub

    Friend Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer)) Implements IDxfEntity.AddToModel
        Dim startRad As Double = StartAngle * PI / 180
        Dim endRad As Double
        ' An arc crossing 0° is unwrapped: start 350, end 10 becomes end 370, a 20° span.
        If EndAngle < StartAngle Then endRad = (EndAngle + 360) * PI / 180 Else endRad = EndAngle * PI / 180
        ' Uses eight elements per full turn, rounded up: a 20° span gives 20/360×8 ≈ 0.44, so 1
        ' element; a full circle gives 8.
        Dim numElem As Integer = Ceiling((endRad - startRad) / (2 * PI) * 8)
        ' Each LINE3 adds a midpoint, and neighbours share end nodes, so n elements need 2n+1
        ' nodes; a full circle gets 17, with the first and last at the same place but as separate
        ' nodes.
        Dim numNodes As Integer = numElem * 2 + 1
        Dim nodes(numNodes) As Integer
        For i As Integer = 0 To numNodes - 1
            Dim angle As Double = (endRad - startRad) * i / (numNodes - 1) + startRad
            nodes(i) = model.AddNode(Radius * Cos(angle) + CenterX, Radius * Sin(angle) + CenterY, CenterZ)
        Next
        ' Points are made in the entity's own plane, center included, so turning them into the
        ' extrusion's plane places the center along with them.
        Dim rotationMatrix As LittleMatrix = DxfFile.RotationMatrix(New VectorDouble(ExtrusionX, ExtrusionY, ExtrusionZ))
        For i As Integer = 0 To numNodes - 1
            rotationMatrix.Times(model.Mesh.Coordinates(nodes(i)))
        Next
        For i As Integer = 0 To numElem - 1
            ' Element i takes nodes 2i, 2i+1, 2i+2 (end, middle, end), so consecutive elements
            ' share an end node.
            model.AddElement(ShapeType.LINE3, nodes(i * 2), nodes(i * 2 + 1), nodes(i * 2 + 2))
            model.SetElementComponent(model.NumElements, layersToComponents(LayerName))
        Next i
    End Sub

    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer)) Implements IDxfEntity.DiscoverLayers
        layerLookup(LayerName) = 0
    End Sub
End Class
