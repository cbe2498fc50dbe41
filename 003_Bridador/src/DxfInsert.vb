' Reads a block reference (INSERT) and places a copy of the named block's geometry in the model.
' AddToModel searches the block list by name. For each match, the block adds its entities, already
' shifted by its base point. Those new nodes are then scaled, rotated about Z by the insertion
' angle, moved to the insertion point and rotated by the extrusion matrix. New elements still at
' component 0 take the insert's layer component. Inserts inside blocks recurse through
' DxfBlock.AddToModel.
Imports System.Math

Friend Class DxfInsert
    Implements IDxfEntity
    Dim BlockName As String
    Dim InsertionPointX, InsertionPointY, InsertionPointZ As Double
    Dim ScaleX, ScaleY, ScaleZ As Double
    Dim Angle As Double
    Dim ExtrusionX As Double
    Dim ExtrusionY As Double
    Dim ExtrusionZ As Double
    Dim LayerName As String = "0"

    Friend Sub New(ByVal group As DxfGroupList)
        ' Scale 1 and extrusion +Z are the defaults when those groups are absent.
        ScaleX = 1
        ScaleY = 1
        ScaleZ = 1
        ExtrusionX = 0
        ExtrusionY = 0
        ExtrusionZ = 1

        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 2
                    BlockName = group.Value()
                Case 8
                    LayerName = group.Value()
                Case 10
                    InsertionPointX = group.ValueDouble()
                Case 20
                    InsertionPointY = group.ValueDouble()
                Case 30
                    InsertionPointZ = group.ValueDouble()
                Case 41
                    ScaleX = group.ValueDouble()
                Case 42
                    ScaleY = group.ValueDouble()
                Case 43
                    ScaleZ = group.ValueDouble()
                Case 50
                    Angle = group.ValueDouble()
                Case 210
                    ExtrusionX = group.ValueDouble
                Case 220
                    ExtrusionY = group.ValueDouble
                Case 230
                    ExtrusionZ = group.ValueDouble
            End Select
        Loop Until group.NextIsZero()
    End Sub

    Friend Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer)) Implements IDxfEntity.AddToModel
        ' Every block with a matching name is inserted; if no name matches, nothing is added.
        For Each block As DxfBlock In blocks
            If block.Name = BlockName Then
                Dim firstNewNode As Integer = model.NumNodes + 1
                Dim firstNewElem As Integer = model.NumElements + 1
                block.AddToModel(model, blocks, layersToComponents)
                Dim lastNewNode As Integer = model.NumNodes
                Dim lastNewElem As Integer = model.NumElements
                Dim rotationMatrix As LittleMatrix = DxfFile.RotationMatrix(New VectorDouble(ExtrusionX, ExtrusionY, ExtrusionZ))
                Dim i As Integer
                ' The order is scale, rotate, translate, extrude: block node (1,0,0) with scale 2
                ' becomes (2,0,0), at 90° becomes (0,2,0), and at insertion point (10,0,0) becomes
                ' (10,2,0).
                For i = firstNewNode To lastNewNode
                    model.Mesh.X(i) *= ScaleX
                    model.Mesh.Y(i) *= ScaleY
                    model.Mesh.Z(i) *= ScaleZ

                    ' Both results are computed before either is stored, because newY needs the
                    ' unrotated X.
                    Dim newX As Double = model.Mesh.X(i) * Cos(Angle * PI / 180) - model.Mesh.Y(i) * Sin(Angle * PI / 180)
                    Dim newY As Double = model.Mesh.X(i) * Sin(Angle * PI / 180) + model.Mesh.Y(i) * Cos(Angle * PI / 180)
                    model.Mesh.X(i) = newX
                    model.Mesh.Y(i) = newY

                    model.Mesh.X(i) += InsertionPointX
                    model.Mesh.Y(i) += InsertionPointY
                    model.Mesh.Z(i) += InsertionPointZ

                    ' The extrusion rotation comes after translation, so the insertion point is
                    ' taken in the entity's own plane.
                    rotationMatrix.Times(model.Mesh.Coordinates(i))
                Next i
                For i = firstNewElem To lastNewElem
                    ' Elements that already got a component from their own layer keep it.
                    If model.Element(i).ComponentId = 0 Then
                        model.SetElementComponent(i, layersToComponents(LayerName))
                    End If
                Next
            End If
        Next

    End Sub

    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer)) Implements IDxfEntity.DiscoverLayers
        layerLookup(LayerName) = 0
    End Sub

End Class
