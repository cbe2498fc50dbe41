Friend Interface IElementForSolver

  ''' <summary>
  ''' Returned as an IList, so the dof types keep their order and can be indexed.
  ''' </summary>
  Function Dofs() As IList(Of PointLoad.PointLoadType)

End Interface
