''' <summary>
''' Cyclic symmetry for the solvers: the model is one segment of a ring of NumSegments equal
''' segments, and the cyclic symmetry property pairs master nodes on one cut face with slave nodes
''' on the other.
''' </summary>
Partial Friend Class ModelData

    ''' <summary>
    ''' The first unsuppressed cyclic symmetry property, or Nothing.
    ''' </summary>
    Public ReadOnly Property CyclicSymmetry As spCyclicSymmetry
        Get
            For Each item In SelectionProperties.UnsuppressedItems(Of spCyclicSymmetry)()
                Return item
            Next
            Return Nothing
        End Get
    End Property

    Public Function HasCyclicSymmetry() As Boolean
        Return CyclicSymmetry IsNot Nothing
    End Function

    ''' <summary>
    ''' Pairs the master and slave nodes, which the constraints and the counts below need.
    ''' </summary>
    Public Sub CyclicSymmetryInitialiseForSolver()
        CyclicSymmetry?.GenerateCyclicSymmetryNodePairs(Me)
    End Sub

    Public Function NumberOfCyclicMasters() As Integer
        Dim cyclic = CyclicSymmetry
        Return If(cyclic Is Nothing, 0, cyclic.NumPairs())
    End Function

    ''' <summary>
    ''' masterOrSlave 0 gives the master node and 1 the slave node of pair pairNo (1 to
    ''' NumberOfCyclicMasters). A node on the axis is its own partner.
    ''' </summary>
    Public Function CyclicMasterSlavePair(masterOrSlave As Integer, pairNo As Integer) As Integer
        Return CyclicSymmetry(masterOrSlave, pairNo)
    End Function

    Public Function NumberOfCyclicSegments() As Integer
        Dim cyclic = CyclicSymmetry
        Return If(cyclic Is Nothing, 1, cyclic.NumSegments)
    End Function

    ''' <summary>
    ''' How many segments a cyclic modal solution shows: those the property asks for, and 1 for
    ''' any other model.
    ''' </summary>
    Public Function CyclicNumOutputSegments() As Integer
        Dim cyclic = CyclicSymmetry
        If cyclic Is Nothing OrElse AnalysisType <> AnalysisTypeType.Eigen3D Then Return 1
        Return Math.Max(1, Math.Min(cyclic.ActualNumOutputSegments, cyclic.NumSegments))
    End Function

    ''' <summary>
    ''' The angle of a node about the symmetry axis, in (-π, π].
    ''' </summary>
    Private Function CyclicAngle(axis As AxisType, nodeId As Integer) As Double
        Select Case axis
            Case AxisType.X : Return Math.Atan2(Mesh.Z(nodeId), Mesh.Y(nodeId))
            Case AxisType.Y : Return Math.Atan2(Mesh.X(nodeId), Mesh.Z(nodeId))
            Case Else : Return Math.Atan2(Mesh.Y(nodeId), Mesh.X(nodeId))
        End Select
    End Function

    ''' <summary>
    ''' Whether the slave face lies clockwise of the master face about the axis, judged from the
    ''' first coupled pair that is not on the axis.
    ''' </summary>
    Public Function AreCyclicSymmetrySlavesClockwise(cyclicCoupledDofs As CoupledDofCollection) As Boolean
        Dim cyclic = CyclicSymmetry
        If cyclic Is Nothing Then Return False
        For i = 1 To cyclicCoupledDofs.Count
            Dim master = cyclicCoupledDofs.MasterNode(i)
            Dim slave = cyclicCoupledDofs.SlaveNode(i)
            If master = slave Then Continue For
            Dim difference = CyclicAngle(cyclic.Axis, slave) - CyclicAngle(cyclic.Axis, master)
            If difference > Math.PI Then difference -= 2 * Math.PI
            If difference <= -Math.PI Then difference += 2 * Math.PI
            Return difference < 0
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds copies of the segment's nodes and elements for the other output segments, each turned
    ''' one segment angle further about the axis (towards the slave side), without joining them:
    ''' the node n of segment s gets the id (s − 1) × nodes per segment + n, and the same for
    ''' elements. The solver then fills their results from the cyclic solution.
    ''' </summary>
    Public Sub BuildUnconnectedStructureFromCyclicSymmetry(numOutputSegments As Integer)
        Dim cyclic = CyclicSymmetry
        If cyclic Is Nothing OrElse numOutputSegments <= 1 OrElse AnalysisType <> AnalysisTypeType.Eigen3D Then Return
        Dim nodesPerSegment = NumNodes
        Dim elementsPerSegment = NumElements
        Dim direction As Double = 1
        For pair = 1 To NumberOfCyclicMasters()
            Dim master = CyclicMasterSlavePair(0, pair)
            Dim slave = CyclicMasterSlavePair(1, pair)
            If master = slave Then Continue For
            Dim difference = CyclicAngle(cyclic.Axis, slave) - CyclicAngle(cyclic.Axis, master)
            If difference > Math.PI Then difference -= 2 * Math.PI
            If difference <= -Math.PI Then difference += 2 * Math.PI
            direction = If(difference < 0, -1, 1)
            Exit For
        Next
        For segment = 2 To numOutputSegments
            Dim angle = direction * 2 * Math.PI * (segment - 1) / cyclic.NumSegments
            Dim c = Math.Cos(angle)
            Dim s = Math.Sin(angle)
            For nodeId = 1 To nodesPerSegment
                Dim p = Mesh.Coordinates(nodeId)
                Select Case cyclic.Axis
                    Case AxisType.X : AddNode(p.X, p.Y * c - p.Z * s, p.Y * s + p.Z * c)
                    Case AxisType.Y : AddNode(p.Z * s + p.X * c, p.Y, p.Z * c - p.X * s)
                    Case Else : AddNode(p.X * c - p.Y * s, p.X * s + p.Y * c, p.Z)
                End Select
            Next
            Dim offset = nodesPerSegment * (segment - 1)
            For elemId = 1 To elementsPerSegment
                Dim source = Mesh.Element(elemId)
                Dim links(source.EType - 1) As Integer
                For localNode = 1 To source.EType
                    links(localNode - 1) = source(localNode) + offset
                Next
                Mesh.AddElement(source.Shape, links)
                Mesh.Element(NumElements).ComponentId = source.ComponentId
            Next
        Next
    End Sub

End Class
