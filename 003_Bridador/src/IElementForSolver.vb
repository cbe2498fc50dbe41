Friend Interface IElementForSolver

  ''' <summary>
  ''' Returned as an IList, so the dof types keep their order and can be indexed.
  ''' </summary>
  Function Dofs() As IList(Of PointLoad.PointLoadType)

  ''' <summary>
  ''' Number of nodes; Links holds their global ids at 1 to Etype, with slot 0 unused.
  ''' </summary>
  ReadOnly Property Etype As Integer
  ReadOnly Property Links As Integer()

End Interface
