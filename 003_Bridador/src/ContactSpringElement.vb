''' <summary>
''' A two-node element for the solver that offers the X, Y and Z displacement DOFs and type code 2;
''' its node IDs sit at indices 1 and 2 of a three-slot array, and index 0 stays 0.
''' </summary>
Friend Class ContactSpringElement
	Implements IElementForSolver

	Private _Links() As Integer

	Public Sub New(ByVal node1 As Integer, ByVal node2 As Integer)
		ReDim _Links(2)
		_Links(1) = node1
		_Links(2) = node2
	End Sub

	Public Function Dofs() As IList(Of PointLoad.PointLoadType) Implements IElementForSolver.Dofs
		Return New PointLoad.PointLoadType() {PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ}
	End Function

	Public ReadOnly Property Etype() As Integer Implements IElementForSolver.Etype
		Get
			Return 2
		End Get
	End Property

	Public ReadOnly Property Links() As Integer() Implements IElementForSolver.Links
		Get
			Return _Links
		End Get
	End Property
End Class
