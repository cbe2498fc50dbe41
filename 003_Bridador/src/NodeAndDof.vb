''' <summary>
''' Immutable pairing of a node id with a point-load degree-of-freedom type.
''' </summary>
Friend Structure NodeAndDof
   Public ReadOnly NodeId As Integer
   Public ReadOnly Dof As PointLoad.PointLoadType
   Public Sub New(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType)
      Me.NodeId = nodeId
      Me.Dof = dof
   End Sub
End Structure
