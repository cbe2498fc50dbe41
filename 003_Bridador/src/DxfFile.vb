''' <summary>
''' Loads a DXF drawing through a DxfGroupList of group-code/value pairs, collecting entities from
''' the ENTITIES section and block definitions from the BLOCKS section, then turns them into a
''' ModelData. The constructor walks the top-level groups and hands the same list to the section
''' readers. Those readers advance that one shared cursor, so reading is strictly sequential.
''' ToModel registers layers, adds the entities with the blocks available to them, and then merges
''' nearby nodes. RotationMatrix builds the object-coordinate frame for an extrusion direction.
''' </summary>
Friend Class DxfFile

    Public Const LayerZeroName As String = "0"
    Private Entities As List(Of IDxfEntity)
    Private Blocks As List(Of DxfBlock)

    Public Sub New(ByVal fileName As String)
        Entities = New List(Of IDxfEntity)
        Blocks = New List(Of DxfBlock)

        Dim gl As New DxfGroupList(fileName)
        ' An invalid file leaves both lists empty instead of throwing.
        If gl.Valid = False Then Return

        Do
            If gl.GroupCode = 0 Then
                If gl.Value = "SECTION" Then
                    ' When ReadSection returns, the MoveToNext below steps past the group it
                    ' stopped on. Sections other than ENTITIES and BLOCKS are skipped here one
                    ' group at a time.
                    ReadSection(gl)
                End If
                If gl.Value = "EOF" Then
                    Exit Do
                End If
            End If

            gl.MoveToNext()
        Loop
    End Sub

    Private Sub ReadSection(ByVal group As DxfGroupList)

        group.MoveToNext()

        ' Group code 2 carries the section name. For any other section, the cursor is left on that
        ' name group.
        If group.GroupCode = 2 Then
            If group.Value = "ENTITIES" Then
                ReadEntities(group)
            End If
            If group.Value = "BLOCKS" Then
                ReadBlocks(group)
            End If
        End If
    End Sub

    Private Sub ReadEntities(ByVal group As DxfGroupList)

        Do
            group.MoveToNext()

            ' Only code-0 groups start an entity, and each entity constructor receives the shared
            ' cursor. Unrecognised types are passed over one group at a time until ENDSEC.
            If group.GroupCode = 0 Then
                If group.Value = "POINT" Then
                    Entities.Add(New DxfPoint(group))
                End If
                If group.Value = "LINE" Then
                    Entities.Add(New DxfLine(group))
                End If
                If group.Value = "LWPOLYLINE" Then
                    Entities.Add(New DxfLwPolyLine(group))
                End If
                If group.Value = "CIRCLE" Then
                    ' CIRCLE and ARC are both read by the same class.
                    Entities.Add(New DxfArcOrCircle(group))
                End If
                If group.Value = "ARC" Then
                    Entities.Add(New DxfArcOrCircle(group))
                End If
                If group.Value = "ELLIPSE" Then
                    Entities.Add(New DxfEllipse(group))
                End If
                If group.Value = "3DFACE" Then
                    Entities.Add(New Dxf3dFace(group))
                End If
                If group.Value = "INSERT" Then
                    Entities.Add(New DxfInsert(group))
                End If

                If group.Value = "ENDSEC" Then
                    Exit Do
                End If
            End If
        Loop
    End Sub

    Private Sub ReadBlocks(ByVal group As DxfGroupList)

        Do
            group.MoveToNext()

            If group.GroupCode = 0 Then
                If group.Value = "BLOCK" Then
                    Blocks.Add(New DxfBlock(group))
                End If

                If group.Value = "ENDSEC" Then
                    Exit Do
                End If
            End If
        Loop
    End Sub

    Public Function ToModel(ByVal configurations As ConfigurationCollection) As ModelData

        Dim model = New ModelData(configurations)

        ' Names are gathered from both entities and block contents, so a layer used only inside a
        ' block still gets an id.
        Dim layerNames = New Dictionary(Of String, Integer)
        For Each entity In Entities
            entity.DiscoverLayers(layerNames)
        Next
        For Each block In Blocks
            block.DiscoverLayers(layerNames)
        Next

        Dim layerIds = New Dictionary(Of String, Integer)
        ' Layer "0" is pinned to id 0 and gets no component. Every other name gets the id returned
        ' by model.Components.Add, once per distinct key.
        layerIds(LayerZeroName) = 0
        For Each layerName In layerNames.Keys
            If layerName = LayerZeroName = False Then
                layerIds.Add(layerName, model.Components.Add(layerName))
            End If
        Next

        For Each entity In Entities
            ' Blocks are not added to the model directly; they are passed to each entity along
            ' with the layer map.
            entity.AddToModel(model, Blocks, layerIds)
        Next

        ' Runs MergeNearbyNodes over every node id, using the model's automatic tolerance.
        MeshTools.MergeNearbyNodes(model, model.AutoMergeTolerance(), model.AllNodeIds(), False, False, New SlowThreadBgw())

        Return model
    End Function

    Public Shared Function RotationMatrix(ByVal extrusion As VectorDouble) As LittleMatrix

        'Based on "Extrusion Direction" in DXF specification.
        'Modified slightly for numerical robustness.

        Dim normal = extrusion.Normalized()

        Dim axis As VectorDouble
        ' When the extrusion lies within 1/64 of the Z axis in both X and Y, world Y is crossed
        ' with it instead of world Z. This avoids a near-zero cross product.
        If Math.Abs(normal.X) < 1 / 64 And Math.Abs(normal.Y) < 1 / 64 Then
            axis = VectorDouble.UnitAxis(AxisType.Y).Cross(normal)
        Else
            axis = VectorDouble.UnitAxis(AxisType.Z).Cross(normal)
        End If

        ' The unnormalized extrusion is used here, so the columns may not be unit length until
        ' NormalizeColumns runs. For example, extrusion (0,0,1) gives axis (1,0,0) and ay (0,1,0),
        ' which is the identity matrix. Extrusion (0,0,-1) gives the columns (-1,0,0), (0,1,0) and
        ' (0,0,-1).
        Dim ay = extrusion.Cross(axis)
        Dim matrix = New LittleMatrix(3, 3)
        matrix(1, 1) = axis.X
        matrix(2, 1) = axis.Y
        matrix(3, 1) = axis.Z
        matrix(1, 2) = ay.X
        matrix(2, 2) = ay.Y
        matrix(3, 2) = ay.Z
        matrix(1, 3) = extrusion.X
        matrix(2, 3) = extrusion.Y
        matrix(3, 3) = extrusion.Z

        matrix.NormalizeColumns()
        Return matrix
    End Function
End Class
