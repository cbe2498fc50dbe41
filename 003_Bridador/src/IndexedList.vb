''' <summary>
''' Wraps a List so that reading beyond the end returns the default value of T, and writing beyond
''' the end first pads the list with default values.
''' </summary>
Friend Class IndexedList(Of T)
    Private values As New List(Of T)
    Default Public Property item(index As Integer) As T
        Get
            If index >= values.Count Then
                Return Nothing
            End If
            Return values(index)
        End Get
        Set(value As T)
            If index >= values.Count Then
                ' For example, with Count 2, setting index 5 adds slots 2 to 5 and then overwrites
                ' slot 5.
                For i = values.Count To index
                    values.Add(Nothing)
                Next
            End If
            values(index) = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return values.Count
        End Get
    End Property

End Class
