''' <summary>
''' Numbers the global degrees of freedom of an unsymmetric equation system node by node, and
''' translates between a node with a dof kind and a global index. The caller first sets
''' NumberOfDofsOnNode for every node, then calls Initialize to fill the first-dof table and the
''' total. Only after that do ApplyMpcs, the lookups and SolutionCopy give meaningful results. Node
''' ids and global dofs are 1-based. The element-assembly members of ILoadable have empty bodies
''' here, so loads and matrices passed to them change nothing.
''' </summary>
Friend Class LoadableUnsymmetric
    Implements ILoadable
    Implements IDofKnower

    Private Equations As EquationsUnsymmetric
    ''' <summary>
    ''' Indexed by node id from 1 to the node count. ReDim sizes the array to count + 1, so slot 0
    ''' is never used.
    ''' </summary>
    Public FirstGlobalDofOfNode() As Integer
    Private _NumberOfDofsOnNode() As Integer
    Private TotalDofs As Integer
    Private _NumberOfNodes As Integer

    Public Sub New(ByVal equations As EquationsUnsymmetric, ByVal numberOfNodes As Integer)
        Me.Equations = equations
        _NumberOfNodes = numberOfNodes
        ReDim FirstGlobalDofOfNode(numberOfNodes)
        ReDim _NumberOfDofsOnNode(numberOfNodes)
    End Sub

    Public Sub ApplyMpcs(ByVal mpcs As IEnumerable(Of MpcLowLevel))
        For Each Item In mpcs
            ' Only a constraint with a single condensed term is accepted; it prescribes that dof
            ' as constant / coefficient, so a constant of 6 with a coefficient of 2 gives 3. A
            ' term whose dof kind the node lacks maps to -1 and is skipped. Any retained term
            ' throws.
            If Item.NumberOfRetainedTerms = 0 Then
                Dim condensedDof As Integer = GetGlobalDof(Item.CondensedTerm.NodeId, Item.CondensedTerm.Dof)
                If condensedDof >= 0 Then
                    Equations.AddConstraint(condensedDof, Item.Constant / Item.CondensedTerm.Value)
                End If
            Else
                Throw New Exception("E987124")
            End If
        Next
    End Sub

    Default Public Property NumberOfDofsOnNode(ByVal nodeId As Integer) As Integer
        Get
            Return _NumberOfDofsOnNode(nodeId)
        End Get
        Set(ByVal value As Integer)
            _NumberOfDofsOnNode(nodeId) = value
        End Set
    End Property

    ''' <summary>
    ''' A 2-dof node is laid out as VelX then VelY. A 3-dof node is laid out as VelX, Pressure,
    ''' VelY. A kind the node lacks returns -1. For example, a 3-dof node starting at 4 has VelY at
    ''' 6 and Pressure at 5.
    ''' </summary>
    Public Function GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType) As Integer Implements IDofKnower.GetGlobalDof
        Select Case dof
            Case PointLoad.PointLoadType.VelX
                Return FirstGlobalDofOfNode(nodeId)
            Case PointLoad.PointLoadType.VelY
                If _NumberOfDofsOnNode(nodeId) = 2 Then
                    Return FirstGlobalDofOfNode(nodeId) + 1
                Else
                    Return FirstGlobalDofOfNode(nodeId) + 2
                End If
            Case PointLoad.PointLoadType.Pressure
                If _NumberOfDofsOnNode(nodeId) = 3 Then
                    Return FirstGlobalDofOfNode(nodeId) + 1
                Else
                    Return -1
                End If
            Case Else
                Return -1
        End Select
    End Function

    Public Sub Initialize()
        ' Example: nodes with 3, 2 and 3 dofs get first dofs 1, 4 and 6, and TotalDofs is 6 + 3 -
        ' 1 = 8. An empty model with no nodes would index outside the arrays.
        FirstGlobalDofOfNode(1) = 1
        For NodeId As Integer = 2 To _NumberOfNodes
            FirstGlobalDofOfNode(NodeId) = FirstGlobalDofOfNode(NodeId - 1) + _NumberOfDofsOnNode(NodeId - 1)
        Next
        TotalDofs = FirstGlobalDofOfNode(_NumberOfNodes) + _NumberOfDofsOnNode(_NumberOfNodes) - 1
    End Sub

    Public ReadOnly Property NumberOfDofs() As Integer Implements IDofKnower.NumberOfDofs
        Get
            Return TotalDofs
        End Get
    End Property

    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double) Implements ILoadable.ApplyLoad
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
    End Sub

    Public Sub ApplyMassMatrix(ByVal matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
    End Sub

    Public Sub ApplyDampingMatrix(ByVal matrixReal As ElementMatrix, ByVal matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix
    End Sub

    Public Sub ApplyNodeTransform(ByVal nodeId As Integer, ByVal matrix As LittleMatrix, ByVal displacements As Boolean) Implements ILoadable.ApplyNodeTransform
    End Sub

    ''' <summary>
    ''' Scans the nodes in ascending order and inverts GetGlobalDof using the same per-node layout.
    ''' The cost grows with the node count, and a dof that no node owns throws.
    ''' </summary>
    Public Function GetDof(ByVal globaldof As Integer) As PointLoad.PointLoadType Implements IDofKnower.GetDof
        For NodeId As Integer = 1 To _NumberOfNodes
            If FirstGlobalDofOfNode(NodeId) = globaldof Then
                Return PointLoad.PointLoadType.VelX
            End If
            If FirstGlobalDofOfNode(NodeId) = globaldof - 1 And _NumberOfDofsOnNode(NodeId) = 2 Then
                Return PointLoad.PointLoadType.VelY
            End If
            If FirstGlobalDofOfNode(NodeId) = globaldof - 1 And _NumberOfDofsOnNode(NodeId) = 3 Then
                Return PointLoad.PointLoadType.Pressure
            End If
            If FirstGlobalDofOfNode(NodeId) = globaldof - 2 And _NumberOfDofsOnNode(NodeId) = 3 Then
                Return PointLoad.PointLoadType.VelY
            End If
        Next
        Throw New Exception("E897234")
    End Function

    ''' <summary>
    ''' Matches the node whose first dof equals globaldof or globaldof - 1, or globaldof - 2 when
    ''' the node has three dofs. The first match in ascending node order wins.
    ''' </summary>
    Public Function GetNodeId(ByVal globaldof As Integer) As Integer Implements IDofKnower.GetNodeId
        For NodeId As Integer = 1 To _NumberOfNodes
            If FirstGlobalDofOfNode(NodeId) = globaldof Then
                Return NodeId
            End If
            If FirstGlobalDofOfNode(NodeId) = globaldof - 1 Then
                Return NodeId
            End If
            If FirstGlobalDofOfNode(NodeId) = globaldof - 2 And _NumberOfDofsOnNode(NodeId) = 3 Then
                Return NodeId
            End If
        Next
        Throw New Exception("E897234")
    End Function

    ''' <summary>
    ''' Copies solved values 1 to TotalDofs from the equation vector, in order, into a new vector
    ''' built over this numbering.
    ''' </summary>
    Public Function SolutionCopy() As GlobalVector
        Dim result As New GlobalVector(Me)
        For IDOF As Integer = 1 To TotalDofs
            result.AddValue(Equations.Vector(IDOF))
        Next
        Return result
    End Function

    Public ReadOnly Property NumberOfNodes() As Integer Implements IDofKnower.NumberOfNodes
        Get
            Return _NumberOfNodes
        End Get
    End Property

End Class
