''' <summary>
''' Builds three lookup tables once from the model: ply material to the composites that use it,
''' material to component ids, and component id to real element ids. The query methods return the
''' stored lists themselves rather than copies, so a caller that changes a returned list changes
''' this object. MaterialsHavingElements chains the second and third tables to find materials that
''' actually reach elements.
''' </summary>
Friend Class MaterialToElement
    Private ReadOnly PlyToMaterial As New ObjectDictionary(Of MaterialProperties, List(Of MaterialProperties))
    Private ReadOnly MaterialToComponentId As New ObjectDictionary(Of MaterialProperties, List(Of Integer))
    Private ReadOnly ComponentIdToElemID As New Dictionary(Of Integer, List(Of Integer))

    Sub New(ByVal model As ModelData)
        ' Every material gets an empty list first, so CompositesOfPly finds a list even for a
        ' material used in no composite.
        For Each mat In model.Materials.GetItems
            Me.PlyToMaterial.Item(mat) = New List(Of MaterialProperties)
        Next
        For Each compo In model.Materials.AllSorted
            ' set0 records the plies already seen in this composite, so a layup of plies A, B, A
            ' adds the composite to A's list once.
            Dim set0 As New ObjectDictionary(Of MaterialProperties, Integer)
            For plyIndex = 1 To compo.NumberOfPlies
                Dim ply As MaterialProperties

                ply = compo.PlyMaterial(plyIndex)
                If ply IsNot Nothing AndAlso Not set0.ContainsKey(ply) Then
                    set0(ply) = 0
                    Me.PlyToMaterial(ply).Add(compo)
                End If
            Next
        Next
        For Each mat In model.Materials.GetItems
            Me.MaterialToComponentId(mat) = New List(Of Integer)
        Next
        For Each componentId In model.Components.IdsSorted
            Dim material As MaterialProperties = model.Components.Item(componentId).Material

            If material IsNot Nothing Then
                Me.MaterialToComponentId.Item(material).Add(componentId)
            End If
        Next
        ' Element lists are created for keys 0 through Count-1, and the loop below looks up each
        ' element's ComponentId among these keys.
        For i = 0 To model.Components.Count - 1
            Me.ComponentIdToElemID(i) = New List(Of Integer)
        Next
        For Each elemId In model.Mesh.RealElementIds
            Me.ComponentIdToElemID(model.Mesh.Element(elemId).ComponentId).Add(elemId)
        Next
    End Sub
    Function CompositesOfPly(ByVal material As MaterialProperties) As List(Of MaterialProperties)
        Return Me.PlyToMaterial(material)
    End Function
    Function ComponentIdsOfMaterial(ByVal material As MaterialProperties) As List(Of Integer)
        Return Me.MaterialToComponentId(material)
    End Function
    Function ElemIdsOfComponent(ByVal componentId As Integer) As List(Of Integer)
        Return Me.ComponentIdToElemID(componentId)
    End Function
    ''' <summary>
    ''' Don't return material properties for materials with no solid elements.
    ''' </summary>
    ''' <returns></returns>
    Function MaterialsHavingElements(ByVal includePlies As Boolean) As ObjectDictionary(Of MaterialProperties, Integer)
        ' A material is included when any of its components has at least one element; the
        ' dictionary serves as a set, and the stored 0 carries no meaning.
        Dim result As New ObjectDictionary(Of MaterialProperties, Integer)

        For Each material In Me.MaterialToComponentId.Keys
            For Each componentId In Me.MaterialToComponentId(material)
                If Me.ComponentIdToElemID(componentId).Count > 0 Then
                    result(material) = 0
                    ' Without plies, the first component that has elements is enough, so the
                    ' component loop stops here.
                    If Not includePlies Then Exit For
                    ' With plies, each non-null ply of the material is also marked, then the GoTo
                    ' leaves the component loop because the material is already included.
                    For plyIndex = 1 To material.NumberOfPlies
                        Dim ply As MaterialProperties

                        ply = material.PlyMaterial(plyIndex)
                        If ply IsNot Nothing Then
                            result.Item(ply) = 0
                        End If
                    Next
                    GoTo outp
                End If
            Next
' The label sits just before Next, so jumping here continues with the next material.
outp:
        Next

        Return result
    End Function
End Class
