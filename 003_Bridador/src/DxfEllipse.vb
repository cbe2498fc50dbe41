' Reads an ellipse from DXF groups and splits it into three-node line elements. Groups 11/21/31
' give the major-axis vector from the center, 40 the minor-to-major ratio, and 41/42 the start and
' end parameters in radians. AddToModel places nodes on an axis-aligned ellipse at the origin. It
' then rotates them with a matrix whose columns are the major axis, extrusion × major axis, and
' the extrusion, and finally shifts them to the center.
Imports System.Math

Friend Class DxfEllipse
    Implements IDxfEntity

    'VectorDouble is a structure, so this will actually allocate the memory for storing them; no null reference problem
    Dim CenterX, CenterY, CenterZ As Double, MajorAxis As VectorDouble, MinorMajorRatio, StartP, EndP As Double, Extrusion As New VectorDouble(0, 0, 1)
    Dim LayerName As String = "0"
    Friend Sub New(ByVal group As DxfGroupList)
        Do
            group.MoveToNext()
            Select Case group.GroupCode
                Case 8
                    LayerName = group.Value
                Case 10
                    CenterX = group.ValueDouble
                Case 20
                    CenterY = group.ValueDouble
                Case 30
                    CenterZ = group.ValueDouble
                Case 11
                    MajorAxis.X = group.ValueDouble
                Case 21
                    MajorAxis.Y = group.ValueDouble
                Case 31
                    MajorAxis.Z = group.ValueDouble

                Case 210
                    Extrusion.X = group.ValueDouble
                Case 220
                    Extrusion.Y = group.ValueDouble
                Case 230
                    Extrusion.Z = group.ValueDouble

                Case 40
                    MinorMajorRatio = group.ValueDouble
                Case 41
                    StartP = group.ValueDouble
                Case 42
                    EndP = group.ValueDouble
            End Select
        Loop Until group.NextIsZero

    End Sub

    Friend Sub AddToModel(ByVal model As ModelData, ByVal blocks As List(Of DxfBlock), ByVal layersToComponents As Dictionary(Of String, Integer)) Implements IDxfEntity.AddToModel
        Dim endP2 As Double
        ' A span crossing zero is unwrapped: start 5.5, end 0.5 becomes end ≈ 6.78, a span of
        ' about 1.28.
        If EndP < StartP Then endP2 = EndP + 2 * PI Else endP2 = EndP
        ' Uses eight elements per full turn, rounded up, so a full ellipse from 0 to 2π gives 8
        ' elements and 17 nodes.
        Dim numElem As Integer = Ceiling((endP2 - StartP) / (2 * PI) * 8)
        Dim numNodes As Integer = numElem * 2 + 1
        Dim nodes(numNodes) As Integer
        Dim majorRad As Double = MajorAxis.Magnitude
        ' A major axis of (3,4,0) has magnitude 5; with ratio 0.4 the minor radius is 2.
        Dim minorRad As Double = MinorMajorRatio * majorRad
        For i As Integer = 0 To numNodes - 1
            Dim radians As Double = (endP2 - StartP) * i / (numNodes - 1) + StartP
            ' Nodes start at z = 0, with the major axis along local x and the minor axis along
            ' local y.
            nodes(i) = model.AddNode(majorRad * Cos(radians), minorRad * Sin(radians), 0)
        Next
        Dim majorXExtr As VectorDouble = Extrusion.Cross(MajorAxis)
        ' The columns are the local x, y and z axes in model space.
        Dim rotationMatrix As New LittleMatrix(3, 3)
        rotationMatrix(1, 1) = MajorAxis.X
        rotationMatrix(2, 1) = MajorAxis.Y
        rotationMatrix(3, 1) = MajorAxis.Z
        rotationMatrix(1, 2) = majorXExtr.X
        rotationMatrix(2, 2) = majorXExtr.Y
        rotationMatrix(3, 2) = majorXExtr.Z
        rotationMatrix(1, 3) = Extrusion.X
        rotationMatrix(2, 3) = Extrusion.Y
        rotationMatrix(3, 3) = Extrusion.Z
        ' Normalizing keeps the rotation from scaling again by the axis length that majorRad
        ' already applied.
        rotationMatrix.NormalizeColumns()
        For i As Integer = 0 To numNodes - 1
            ' Rotating before adding the center makes the ellipse turn about its own center.
            rotationMatrix.Times(model.Mesh.Coordinates(nodes(i)))
            model.Mesh.X(nodes(i)) += CenterX
            model.Mesh.Y(nodes(i)) += CenterY
            model.Mesh.Z(nodes(i)) += CenterZ
        Next
        For i As Integer = 0 To numElem - 1
            ' Element i takes nodes 2i, 2i+1, 2i+2, so neighbouring elements share end nodes.
            model.AddElement(ShapeType.LINE3, nodes(i * 2), nodes(i * 2 + 1), nodes(i * 2 + 2))
            model.SetElementComponent(model.NumElements, layersToComponents(LayerName))
        Next i

    End Sub

    Public Sub DiscoverLayers(ByVal layerLookup As Dictionary(Of String, Integer)) Implements IDxfEntity.DiscoverLayers
        layerLookup(LayerName) = 0
    End Sub

End Class
