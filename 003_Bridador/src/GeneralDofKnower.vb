''' <summary>
''' Maps each (node, dof type) pair to a global dof number. Global numbers run from 1 to
''' NumberOfDofs in the order the dofs were first added.
''' </summary>
Friend Class GeneralDofKnower
    Implements IDofKnower

    Dim MaxDofsPerNode As Integer = 7
    ''' <summary>
    ''' Indexed by the dof type's enum value, so values 0 to 30 fit. An entry of 0 means that type
    ''' has not been seen yet.
    ''' </summary>
    Dim DofTypeToDofNumber(PointLoad.PointLoadType.MaxTypes) As Integer
    ''' <summary>
    ''' Column 0 is never used, so at most seven distinct dof types can be stored.
    ''' </summary>
    Dim DofNumberToDofType(MaxDofsPerNode) As PointLoad.PointLoadType
    Dim TotalDofTypes As Integer
    Dim NodeAndDofToGlobalDof(,) As Integer
    Dim GlobalDofToNodeMap As List(Of Integer)
    Dim GlobalDofToNodeDofMap As List(Of PointLoad.PointLoadType)
    Dim GlobalDofCount As Integer

    'Constructor for an empty GeneralDofKnower to which you add dofs using AddDof
    Public Sub New(numberOfNodes As Integer)
        _NumberOfNodes = numberOfNodes
        GlobalDofCount = 0
        TotalDofTypes = 0
        ' Node ids 1 to numberOfNodes by dof columns 1 to MaxDofsPerNode. An entry of 0 means the
        ' node has no such dof.
        ReDim NodeAndDofToGlobalDof(numberOfNodes, MaxDofsPerNode)
        GlobalDofToNodeMap = New List(Of Integer)
        GlobalDofToNodeDofMap = New List(Of PointLoad.PointLoadType)
        ' Entry 0 is a placeholder so that list index equals global dof number.
        GlobalDofToNodeMap.Add(0)
        GlobalDofToNodeDofMap.Add(PointLoad.PointLoadType.Invalid)
    End Sub

    'Constructor for a GeneralDofKnower with just one dof on each node
    Public Sub New(numberOfNodes As Integer, singleDof As PointLoad.PointLoadType)
        _NumberOfNodes = numberOfNodes
        GlobalDofCount = 0
        TotalDofTypes = 0
        ReDim NodeAndDofToGlobalDof(numberOfNodes, MaxDofsPerNode)
        GlobalDofToNodeMap = New List(Of Integer)
        GlobalDofToNodeDofMap = New List(Of PointLoad.PointLoadType)
        GlobalDofToNodeMap.Add(0)
        GlobalDofToNodeDofMap.Add(PointLoad.PointLoadType.Invalid)
        For i As Integer = 1 To numberOfNodes
            AddDof(i, singleDof)
        Next
    End Sub

    'Method to either add dofs to an empty GeneralDofKnower or to determine which dofs are on which nodes
    Public Sub AddElementToDofOrdering(eType As Integer, dofs As IEnumerable(Of PointLoad.PointLoadType), links() As Integer)
        ' eType is used as the node count, so links must hold node ids at indices 1 to eType. Dofs
        ' shared between elements are numbered once, because AddDof skips duplicates.
        For i As Integer = 1 To eType
            For Each d In dofs
                AddDof(links(i), d)
            Next
        Next
    End Sub

    'Add a dof to the empty GeneralDofKnower
    Public Sub AddDof(nodeId As Integer, dof As PointLoad.PointLoadType)
        ' A repeated (node, dof) is ignored. For an unseen type the lookup reads column 0, which
        ' is never written, so the check passes.
        If NodeAndDofToGlobalDof(nodeId, DofTypeToDofNumber(dof)) = 0 Then
            GlobalDofCount += 1
            ' Every add resets the boundary to the newest dof, so dofs moved earlier by
            ' MoveDOFToEnd count as unmoved again.
            _LastUnmovedGlobalDof = GlobalDofCount
            If DofTypeToDofNumber(dof) = 0 Then
                TotalDofTypes += 1
                DofTypeToDofNumber(dof) = TotalDofTypes
                DofNumberToDofType(TotalDofTypes) = dof
            End If
            NodeAndDofToGlobalDof(nodeId, DofTypeToDofNumber(dof)) = GlobalDofCount
            GlobalDofToNodeMap.Add(nodeId)
            GlobalDofToNodeDofMap.Add(dof)
        End If
    End Sub

    'Store LastUnmovedDof for use with stuff like reaction force calculations
    Public ReadOnly Property LastUnmovedGlobalDof As Integer
        Get
            Return _LastUnmovedGlobalDof
        End Get
    End Property
    Dim _LastUnmovedGlobalDof As Integer

    'Says which dof types are present on a given node
    Public Function DofsOnNode(nodeId As Integer) As IEnumerable(Of PointLoad.PointLoadType)
        Dim retval As New List(Of PointLoad.PointLoadType)
        For t As Integer = 1 To TotalDofTypes
            If NodeAndDofToGlobalDof(nodeId, t) > 0 Then
                retval.Add(DofNumberToDofType(t))
            End If
        Next
        Return retval
    End Function

    'Reorders the global dof numbers so that the specified dof has the highest global dof number,
    'Used for systems that have a Lagrange multiplier
    Public Sub MoveDOFToEnd(nodeId As Integer, dof As PointLoad.PointLoadType)
        'Nothing is done if the dof isn't present
        If nodeId > _NumberOfNodes Then
            Exit Sub
        End If
        If NodeAndDofToGlobalDof(nodeId, DofTypeToDofNumber(dof)) <= 0 Then
            Exit Sub
        End If

        'The global dof to be zeroed will become the currently unmoved global dof with the largest number
        Dim OldGDof As Integer = NodeAndDofToGlobalDof(nodeId, DofTypeToDofNumber(dof))

        'The node and dof which will be moved to the last unmoved Global Dof number
        Dim TailNodeId As Integer = GlobalDofToNodeMap(_LastUnmovedGlobalDof)
        Dim TailDofType As PointLoad.PointLoadType = GlobalDofToNodeDofMap(_LastUnmovedGlobalDof)

        'If already the last reducing dof then nothing need happen
        If OldGDof > _LastUnmovedGlobalDof Then
            Exit Sub
        End If

        'Now swap the dofs around in the list
        NodeAndDofToGlobalDof(nodeId, DofTypeToDofNumber(dof)) = _LastUnmovedGlobalDof
        GlobalDofToNodeMap(_LastUnmovedGlobalDof) = nodeId
        GlobalDofToNodeDofMap(_LastUnmovedGlobalDof) = dof

        ' When the moved dof is itself at the boundary, these writes reassign the same number,
        ' which keeps the maps consistent.
        NodeAndDofToGlobalDof(TailNodeId, DofTypeToDofNumber(TailDofType)) = OldGDof
        GlobalDofToNodeMap(OldGDof) = TailNodeId
        GlobalDofToNodeDofMap(OldGDof) = TailDofType

        'Finally reduce the number of unmoved dofs by one.
        _LastUnmovedGlobalDof -= 1
    End Sub

    'Gets the dof type of a global dof
    Public Function GetDof(globaldof As Integer) As PointLoad.PointLoadType Implements IDofKnower.GetDof
        Return GlobalDofToNodeDofMap(globaldof)
    End Function

    'Gives the global dof number of a particular dof at a particular node
    Public Function GetGlobalDof(nodeId As Integer, dof As PointLoad.PointLoadType) As Integer Implements IDofKnower.GetGlobalDof
        ' Returns -1 for an absent dof, since valid global numbers start at 1.
        If nodeId > NumberOfNodes Then
            Return -1
        End If
        If NodeAndDofToGlobalDof(nodeId, DofTypeToDofNumber(dof)) > 0 Then
            Return NodeAndDofToGlobalDof(nodeId, DofTypeToDofNumber(dof))
        End If
        Return -1
    End Function

    'Gives the node number of a global dof
    Public Function GetNodeId(globaldof As Integer) As Integer Implements IDofKnower.GetNodeId
        Return GlobalDofToNodeMap(globaldof)
    End Function

    'Total number of DOFs
    Public ReadOnly Property NumberOfDofs As Integer Implements IDofKnower.NumberOfDofs
        Get
            Return GlobalDofCount
        End Get
    End Property

    'Total number of Nodes (this is more really an "IdKnower" than a "DofKnower")
    Public ReadOnly Property NumberOfNodes As Integer Implements IDofKnower.NumberOfNodes
        Get
            Return _NumberOfNodes
        End Get
    End Property
    Dim _NumberOfNodes As Integer

    'Writes out a file of the DOF renumbering in CSV format...for tracing out solver problems
    Public Sub WriteDofRenumberingToFile(DOFRenumberFileName As String, progress As SolverProgressWindow, culture As Globalization.CultureInfo, shrunk As Boolean)
        progress.AddMessage("Writing DOF numbering to file " & DOFRenumberFileName)
        ' When shrunk is set, dofs moved past LastUnmovedGlobalDof are written with global number
        ' 0.
        Dim MaxGlobalDof As Integer = If(shrunk, LastUnmovedGlobalDof, NumberOfDofs)

        ' A failure is only reported in the progress window and is not rethrown.
        Try
            ' Overwrites any existing file and writes UTF-8 without a byte order mark.
            Using sr As New IO.StreamWriter(DOFRenumberFileName, False, New Text.UTF8Encoding(False))
                For nodeid = 1 To NumberOfNodes
                    For Each dof In DofsOnNode(nodeid)
                        Dim globalDofToWrite = If(GetGlobalDof(nodeid, dof) > MaxGlobalDof, 0, GetGlobalDof(nodeid, dof))
                        sr.Write(nodeid.ToString(culture) & culture.TextInfo.ListSeparator)
                        sr.Write(PointLoad.TypeToShortTypeName(dof) & culture.TextInfo.ListSeparator)
                        sr.WriteLine(globalDofToWrite.ToString(culture))
                    Next
                Next
            End Using
        Catch e As Exception
            progress.AddMessage("Error writing to file")
        End Try
    End Sub
End Class
