Partial Class MeshTools

    ''' <summary>
    ''' Renumbering templates: each template lists, for every new local node, the old local node
    ''' whose global node moves there. Templates 30 to 44 invert an element (one per shape, in
    ''' shape order; 36 is unused), templates 100 to 105 rotate the node order of a bar, triangle
    ''' or quad.
    ''' </summary>
    Private Class Templates

        Private Shared ReadOnly Permutations As New Dictionary(Of Integer, Integer()) From {
            {30, {2, 1}},
            {31, {3, 2, 1}},
            {32, {1, 3, 2}},
            {33, {1, 6, 5, 4, 3, 2}},
            {34, {1, 4, 3, 2}},
            {35, {1, 8, 7, 6, 5, 4, 3, 2}},
            {37, {1, 3, 2, 4}},
            {38, {1, 3, 2, 4, 7, 6, 5, 8, 10, 9}},
            {39, {1, 4, 3, 2, 5}},
            {40, {1, 4, 3, 2, 5, 9, 8, 7, 6, 10, 13, 12, 11}},
            {41, {1, 3, 2, 4, 6, 5}},
            {42, {1, 3, 2, 4, 6, 5, 9, 8, 7, 10, 12, 11, 15, 14, 13}},
            {43, {1, 4, 3, 2, 5, 8, 7, 6}},
            {44, {1, 4, 3, 2, 5, 8, 7, 6, 12, 11, 10, 9, 13, 16, 15, 14, 20, 19, 18, 17}},
            {100, {2, 1}},
            {101, {3, 2, 1}},
            {102, {2, 3, 1}},
            {103, {3, 4, 5, 6, 1, 2}},
            {104, {2, 3, 4, 1}},
            {105, {3, 4, 5, 6, 7, 8, 1, 2}}
        }

        ''' <summary>
        ''' Renumbers the element's nodes by the template, repeated times more after the first
        ''' application. nodeMap, when given, also replaces global nodes found in it.
        ''' </summary>
        Public Shared Sub ApplyTemplate(model As ModelData, elemId As Integer, templateId As Integer, repeated As Integer, nodeMap As Dictionary(Of Integer, Integer))
            Dim permutation As Integer() = Nothing
            If Not Permutations.TryGetValue(templateId, permutation) Then Throw New Exception("E740311")
            If permutation.Length <> model.Element(elemId).EType Then Throw New Exception("E740312")

            For pass = 0 To repeated
                Dim oldNodes(permutation.Length) As Integer
                For localNode = 1 To permutation.Length
                    oldNodes(localNode) = model.Element(elemId).Node(localNode)
                Next
                For localNode = 1 To permutation.Length
                    model.ElementNode(elemId, localNode) = oldNodes(permutation(localNode - 1))
                Next
            Next

            If nodeMap IsNot Nothing Then
                For localNode = 1 To permutation.Length
                    Dim replacement As Integer
                    If nodeMap.TryGetValue(model.Element(elemId).Node(localNode), replacement) Then
                        model.ElementNode(elemId, localNode) = replacement
                    End If
                Next
            End If
        End Sub

    End Class

End Class
