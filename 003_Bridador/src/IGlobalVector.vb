''' <summary>
''' A vector over global dofs that can be read by global index or by node and dof, once a dof
''' provider is set.
''' </summary>
Friend Interface IGlobalVector

  Sub SetDofMeaningProvider(value As IDofKnower)

  Sub AddValue(value As Double)

  Function Norm2() As Double

  ReadOnly Property ValueByGlobalDof(globalDof As Integer) As Double

  Default Property Value(nodeId As Integer, dof As PointLoad.PointLoadType) As Double

End Interface
