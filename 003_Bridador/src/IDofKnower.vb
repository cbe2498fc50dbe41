''' <summary>
''' Maps a node id and degree of freedom to a global dof number and back, and reports node and dof
''' counts.
''' </summary>
Friend Interface IDofKnower

  Function GetGlobalDof(nodeId As Integer, dof As PointLoad.PointLoadType) As Integer

  ReadOnly Property NumberOfDofs As Integer

  ReadOnly Property NumberOfNodes As Integer

  Function GetNodeId(globaldof As Integer) As Integer

  Function GetDof(globaldof As Integer) As PointLoad.PointLoadType
End Interface
