''' <summary>
''' Acts as a sparse list: reading at or past the end gives Nothing, and writing past the end pads
''' with Nothing first, so setting index 5 on a 2-item list leaves 6 items.
''' </summary>
Friend Class IndexedList(Of T)
    Private values As New List(Of T)
    Public Default Property Item(ByVal index As Integer) As T
        Get
            If index >= values.Count Then
                Return Nothing
            Else
                'Do the retrieve
                Return values(index)
            End If
        End Get
        Set(ByVal value As T)
            'Resize if necessary
            If index >= values.Count Then
                For i As Integer = values.Count To index
                    values.Add(Nothing)
                Next
            End If

            'Do the store
            values(index) = value
        End Set
    End Property
End Class
