''' <summary>
''' Pairs a node id and a point-load degree of freedom with a value; NodeDof drops the value to give
''' the bare node-and-dof pair.
''' </summary>
Structure NodeDofValue
    Public NodeId As Integer
    Public Dof As PointLoad.PointLoadType
    Public Value As Double

    Public Sub New(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double)
        Me.NodeId = nodeId
        Me.Dof = dof
        Me.Value = value
    End Sub

    Public Function NodeDof() As NodeAndDof
        Return New NodeAndDof(Me.NodeId, Me.Dof)
    End Function
End Structure
