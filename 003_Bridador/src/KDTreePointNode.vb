''' <summary>
''' Holds a location in 3-space which is linked to a mesh node id.
''' </summary>
Friend Class KDTreePointNode
	Implements IKDTreePoint
	Private _Coordinates As VectorDouble
	''' <summary>
	''' The 3D coordinates of the node
	''' </summary>
	Public Property Coordinates As VectorDouble Implements IKDTreePoint.Coordinates
		Get
			Return _Coordinates
		End Get
		Set(ByVal value As VectorDouble)
			_Coordinates = value
		End Set
	End Property

	''' <summary>
	''' The id of the mesh node which has these coordinates
	''' </summary>
	Public NodeId As Integer

	''' <summary>
	''' Pairs a position with a mesh node number, so the point returned by a nearest-neighbour
	''' search leads back to its node.
	''' </summary>
	Public Sub New(ByVal nodeId As Integer, ByVal coordinates As VectorDouble)
		Me.NodeId = nodeId
		Me.Coordinates = coordinates
	End Sub
End Class
