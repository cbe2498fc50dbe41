''' <summary>
''' This class is a square matrix with mappings from local nodes numbers to global node numbers
''' and from degree-of-freedom to local row/column numbers. Its primary use is
''' to store stiffness matrices, but it is also used for mass matrices and Ritz vectors.
''' </summary>
''' <remarks></remarks>
Friend Class ElementMatrix
	'Array (little matrix) which actually stores the matrix values.
	Private Matrix As LittleMatrix

	'Number of nodes.
	Private _NumberOfNodes As Integer
	'Number of degrees of freedom per node.
	Private _DofsPerNode As Integer

	'Links from local node numbers in the matrix to global node numbers.
	Private Links() As Integer

	'If true, it is required that matrix(a,b)=matrix(b,a)
	Private EnforceSymmetry As Boolean

	'_Dofs, which are the potentially non-consecutive dof types in the order they appear in the matrix.
	'A typical value would be {Dx; Dy; Dz}.
	Private _Dofs As New List(Of PointLoad.PointLoadType)
	'DofReverse(dofType) is the local dof number for a given _Dof.
	Private DofReverse(PointLoad.PointLoadType.MaxTypes) As Integer

	''' <summary>
	''' Creates a New element matrix, initially with all zero values
	''' </summary>
	''' <param name="eType">The element type: the number of nodes.</param>
	''' <param name="elementDofs">The types of degree-of-freedom at the nodes. For instance Dx; Dy; Dz.</param>
	''' <param name="elementLinks">Array linking nodes to global numbers, so it can be used when transferring to the global matrix
	''' The array has to be big enough, though any excess space is ignored</param>
	''' <param name="enforceSymmetry"></param>
	''' <remarks>The matrix is automatically allocated according to the element type. For instance eType=4 and dofsPerNode=3 would create a 12x12 matrix.</remarks>
	Public Sub New(ByVal eType As Integer, ByVal elementDofs As IEnumerable(Of PointLoad.PointLoadType), ByVal elementLinks() As Integer, Optional ByVal enforceSymmetry As Boolean = True)
		_NumberOfNodes = eType
		If elementDofs IsNot Nothing Then
			Dim dof As Integer = 1
			For Each thisdof In elementDofs
				_Dofs.Add(thisdof)
				' Local dof numbers start at 1; dof types not listed keep 0 here, and Value treats
				' a 0 index as absent. The table has 31 slots, so dof type values must lie in
				' 0..30.
				DofReverse(thisdof) = dof
				dof += 1
			Next
		End If
		' With no dofs given this is 0 and the matrix is 0x0.
		_DofsPerNode = _Dofs.Count
		Links = elementLinks
		Me.EnforceSymmetry = enforceSymmetry
		' The size is nodes times dofs per node, for instance 4 nodes with Dx, Dy, Dz gives 12x12.
		Matrix = New LittleMatrix(NumberOfNodes * _DofsPerNode, NumberOfNodes * _DofsPerNode)
	End Sub
	''' <summary>
	''' Creates a new element matrix using existing content
	''' </summary>
	''' <param name="elementDofs">The types of degree-of-freedom at the nodes. For instance Dx; Dy; Dz.</param>
	''' <param name="elementLinks">Array linking nodes to global numbers, so it can be used when transferring to the global matrix
	''' The array has to be big enough, though any excess space is ignored</param>
	''' <param name="content">Existing data organized as a littlematrix. Typically this will be an intermediate matrix </param>
	''' <param name="incomingDofs">A list of dof in the incoming matrix if different from that in the _Dofs.
	''' If nothing there is no difference. Otherwise, this allows the ability to condense out the
	''' center node for a Rep5 element or any other condensation possibility.</param>
	''' <remarks>The matrix is automatically allocated according to the element type. For instance eType=4 and dofsPerNode=3 would create a 12x12 matrix.</remarks>
	Public Sub New(ByVal elementDofs As IEnumerable(Of PointLoad.PointLoadType), ByVal elementLinks() As Integer, ByVal content As LittleMatrix, Optional ByVal incomingDofs As IList(Of PointLoad.PointLoadType) = Nothing)
		If incomingDofs Is Nothing Then
			incomingDofs = New List(Of PointLoad.PointLoadType)
			For Each thisdof In elementDofs
				incomingDofs.Add(thisdof)
			Next
		End If
		Dim dof As Integer = 1
		For Each thisdof In elementDofs
			_Dofs.Add(thisdof)
			DofReverse(thisdof) = dof
			dof += 1
		Next
		_DofsPerNode = _Dofs.Count
		' The node count comes from the incoming layout, for instance 15 rows with 3 incoming dofs
		' gives 5 nodes.
		_NumberOfNodes = content.NumRows \ incomingDofs.Count
		Links = elementLinks
		' Symmetry is always on here, so each copied entry is also written to its mirror; when
		' content is not symmetric, the value written later in the loop order remains.
		EnforceSymmetry = True
		Matrix = New LittleMatrix(NumberOfNodes * DofsPerNode, NumberOfNodes * DofsPerNode)
		For nr = 1 To _NumberOfNodes
			For rowdofindex = 1 To incomingDofs.Count
				For nc = 1 To _NumberOfNodes
					For coldofindex = 1 To incomingDofs.Count
						' Incoming entries are read by position, node-major, for instance node 2
						' with the second of 3 incoming dofs is row 5; they are written by dof
						' type, so the orders may differ.
						Value(nr, incomingDofs(rowdofindex - 1), nc, incomingDofs(coldofindex - 1)) = content((nr - 1) * incomingDofs.Count + rowdofindex, (nc - 1) * incomingDofs.Count + coldofindex)
					Next
				Next
			Next
		Next
	End Sub
	''' <summary>
	''' Creates an element matrix with one node. Used for literal support stiffnesses.
	''' </summary>
	''' <param name="dofPerNode"></param>
	''' <param name="nodeID">Global id for the node</param>
	''' <param name="nodeDofs">The dofs at the support</param>
	''' <remarks></remarks>
	Public Sub New(ByVal dofPerNode As Integer, ByVal nodeID As Integer, ByVal ParamArray nodeDofs() As PointLoad.PointLoadType)
		_NumberOfNodes = 1
		If nodeDofs IsNot Nothing Then
			Dim dof As Integer = 1
			For Each ThisDof In nodeDofs

				_Dofs.Add(ThisDof)
				DofReverse(ThisDof) = dof
				dof += 1
			Next
		End If
		' Dofs per node comes from the argument, not from the number of nodeDofs, and sets the
		' matrix size.
		_DofsPerNode = dofPerNode
		ReDim Links(1)
		' Links is indexed by local node starting at 1, so slot 0 is not read by GlobalNode.
		Links(1) = nodeID
		EnforceSymmetry = True
		Matrix = New LittleMatrix(NumberOfNodes * DofsPerNode, NumberOfNodes * DofsPerNode)

	End Sub
	ReadOnly Property EnforcingSymmetry As Boolean
		Get
			Return EnforceSymmetry
		End Get
	End Property
	''' <summary>
	''' Given a local dof, this shows what kind of dof it is
	''' </summary>
	''' <param name="localDofNo"></param>
	''' <value></value>
	''' <remarks>For instance the return type might be Dx</remarks>
	Default Public ReadOnly Property Dof(ByVal localDofNo As Integer) As PointLoad.PointLoadType
		Get
			' localDofNo starts at 1.
			Return _Dofs(localDofNo - 1)
		End Get
	End Property
	''' <summary>
	''' A value in the matrix when you already have a row and column.
	''' </summary>
	''' <param name="row"></param>
	''' <param name="col"></param>
	''' <value></value>
	''' <remarks>The row and column are in terms of overall rows and columns 
	''' and not specific to the nodal pattern examined.
	''' This way it can be used carefully in loops where each addition doesn't
	''' require its own particular node.</remarks>
	Public Property ValueByIndex(ByVal row As Integer, ByVal col As Integer) As Double
		Get
			Return Matrix(row, col)
		End Get
		Set(ByVal value As Double)
			Matrix(row, col) = value
			' Writing one entry also sets its mirror, so under symmetry the last write to either
			' position wins.
			If EnforceSymmetry Then
				Matrix(col, row) = value
			End If
		End Set
	End Property
	Public ReadOnly Property NumberOfNodes As Integer
		Get
			Return _NumberOfNodes
		End Get
	End Property
	Public ReadOnly Property DofsPerNode As Integer
		Get
			Return _DofsPerNode
		End Get
	End Property
	''' <summary>
	''' Given a local node, this shows which node it is globally
	''' </summary>
	''' <param name="localNode"></param>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property GlobalNode(ByVal localNode As Integer) As Integer
		Get
			' The local node is used directly as the array index, so Links needs at least
			' NumberOfNodes + 1 slots.
			Return Links(localNode)
		End Get
	End Property
	''' <summary>
	''' Negates all values of the matrix
	''' </summary>
	''' <remarks>Useful when combining stiffness matrices
	''' in which some are subtracted and others are added</remarks>
	Public Sub Negate()
		Matrix.MultiplyByScalar(-1)
	End Sub
	''' <summary>
	''' Direct access to the little matrix
	''' </summary>
	''' <value></value>
	''' <remarks>Useful for tasks like integrating into BLo</remarks>
	Public ReadOnly Property InternalMatrix As LittleMatrix
		Get
			Return Matrix
		End Get
	End Property
	''' <summary>
	''' Returns the degree of freedom types, in order they appear in the local matrix. For example (Dx, Dy, Dz)
	''' </summary>
	Public ReadOnly Property Dofs As IEnumerable(Of PointLoad.PointLoadType)
		Get
			Return _Dofs
		End Get
	End Property
	''' <summary>
	''' Allows setting of a transformation matrix directly by referencing node and dof type
	''' </summary>
	''' <param name="nodeRow">Local row node</param>
	''' <param name="dofRow">dof type at the row node.</param>
	''' <param name="nodeCol">Local column node</param>
	''' <param name="dofCol">dof type at the column node.</param> 
	''' <value></value>
	''' <remarks></remarks>
	Public Property Value(ByVal nodeRow As Integer, ByVal dofRow As PointLoad.PointLoadType, ByVal nodeCol As Integer, dofCol As PointLoad.PointLoadType) As Double
		Get
			Dim row As Integer = Index(nodeRow, dofRow)
			Dim col As Integer = Index(nodeCol, dofCol)
			' A zero index or a dof type that is not listed means the entry is absent; reading
			' gives 0 and writing does nothing.
			If row > 0 And col > 0 And DofReverse(CInt(dofRow)) > 0 And DofReverse(CInt(dofCol)) > 0 Then Return Matrix(row, col)
			Return 0
		End Get
		Set(ByVal value As Double)
			Dim row As Integer = Index(nodeRow, dofRow)
			Dim col As Integer = Index(nodeCol, dofCol)
			If row > 0 And col > 0 And DofReverse(CInt(dofRow)) > 0 And DofReverse(CInt(dofCol)) > 0 Then
				Matrix(row, col) = value
				If EnforceSymmetry Then Matrix(col, row) = value
			End If
		End Set
	End Property
	''' <summary>
	''' Converts local node number and local degree-of-freedom number
	''' to a row or column index of the littlematrix
	''' </summary>
	''' <param name="localNode">Starting at 1 up to the number of local nodes.</param>
	''' <param name="dof">The type of dof as the name suggests: Dx, Dy etc.</param>
	''' <value></value>
	Public ReadOnly Property Index(ByVal localNode As Integer, dof As PointLoad.PointLoadType) As Integer
		Get
			' For instance with 3 dofs per node, node 3 and the second listed dof give 2 * 3 + 2 =
			' 8.
			Return (localNode - 1) * DofsPerNode + DofReverse(CInt(dof))
		End Get
	End Property
	Public Sub AddMatrix(ByVal otherMatrix As ElementMatrix)
		' sameType becomes True when node count, dof count or dof order differ, and then the
		' per-entry path is used.
		Dim sameType As Boolean = False
		If otherMatrix.NumberOfNodes <> NumberOfNodes Then
			sameType = True
		End If
		If otherMatrix.DofsPerNode <> DofsPerNode Then
			sameType = True
		End If
		If sameType = False Then
			' Dofs are compared in order, so the same types in another order also take the
			' per-entry path.
			For index As Integer = 0 To DofsPerNode - 1
				If _Dofs(index) <> otherMatrix._Dofs(index) Then sameType = True
			Next
		End If
		If sameType Then
			' Entries are matched by dof type and local node rather than by position.
			For Each row In otherMatrix.Dofs
				For Each col In otherMatrix.Dofs
					For nr = 1 To NumberOfNodes
						Dim nc_low As Integer
						' With symmetry on, only column nodes from nr upward are visited, because
						' each write also sets the mirror entry.
						If EnforceSymmetry Then
							nc_low = nr
						Else
							nc_low = 1
						End If
						For nc = nc_low To NumberOfNodes
							If Not EnforceSymmetry OrElse nc > nr OrElse CInt(col) >= CInt(row) Then Value(nr, row, nc, col) += otherMatrix.Value(nr, row, nc, col)
						Next
					Next
				Next
			Next
		Else
			' Layouts match, so the whole array is added position by position.
			Me.Matrix.Add(otherMatrix.Matrix, 0)
		End If
	End Sub
End Class
