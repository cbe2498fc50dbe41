Partial Friend Class ElementImplementation

    ''' <summary>
    ''' The global node at a local node (1-based): the same slot as the default Link, under the
    ''' name MeshClass and MeshTools use.
    ''' </summary>
    Public Property Node(ByVal localNode As Integer) As Integer
        Get
            Return _Links(localNode)
        End Get
        Set(value As Integer)
            _Links(localNode) = value
        End Set
    End Property

End Class
