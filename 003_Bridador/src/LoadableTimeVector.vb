''' <summary>
''' Records point loads per node and degree of freedom over a fixed number of time points, acting as
''' an ILoadable that ignores stiffness, mass and damping matrices. Callers choose a time point with
''' SetTimePoint, and ApplyLoad then adds into that slot after remapping through RotNodes. The
''' stored series can be read back through the default property, listed with NodesAndDofs or Nodes,
''' and rotated with ApplyNodeTransform.
''' </summary>
Friend Class LoadableTimeVector
    Implements ILoadable

    Private numberOfTimePoints As Integer
    Private Values As New Dictionary(Of NodeAndDof, Double())
    Private CurrentTimePoint As Integer
    ''' <summary>
    ''' When no mapping is passed, an empty dictionary takes its place, so
    ''' MoveNodeAndDofToRotNodeIfNeeded never receives Nothing.
    ''' </summary>
    Private RotNodes As Dictionary(Of Integer, Integer)

    Public Sub New(numberOfTimePoints As Integer, Optional rotNodes As Dictionary(Of Integer, Integer) = Nothing)
        Me.numberOfTimePoints = numberOfTimePoints
        CurrentTimePoint = 0
        Me.RotNodes = If(rotNodes, New Dictionary(Of Integer, Integer))
    End Sub

    Public Sub ApplyMpcs(mpcs As IEnumerable(Of MpcLowLevel), Optional ignoreUnknown As Boolean = False)
    End Sub

    Public Sub ApplyLoad(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double) Implements ILoadable.ApplyLoad
        ' Zero loads are skipped so they create no entry, which keeps NodesAndDofs limited to DOFs
        ' that carry load.
        If value = 0 Then Exit Sub

        Dim updatedNodeDof = ModelToInpConverter.MoveNodeAndDofToRotNodeIfNeeded(nodeId, dof, RotNodes)

        ' Each DOF gets one array, sized to numberOfTimePoints, on first use. Loads at the same
        ' time point add up: 5 and then -2 at point 1 leave 3.
        If Not Values.ContainsKey(updatedNodeDof) Then Values(updatedNodeDof) = New Double(0 To numberOfTimePoints - 1) {}
        Values(updatedNodeDof)(CurrentTimePoint) += value
    End Sub

    ''' <summary>
    ''' The value is not range-checked. A time point outside 0 to numberOfTimePoints-1 fails at the
    ''' next ApplyLoad, when the array is indexed.
    ''' </summary>
    Public Sub SetTimePoint(timePoint As Integer)
        CurrentTimePoint = timePoint
    End Sub

    Public Function NodesAndDofs() As IEnumerable(Of NodeAndDof)
        Return Values.Keys
    End Function

    Public Function Nodes() As IEnumerable(Of Integer)
        ' Using dictionary keys collapses the several DOFs of one node into a single node entry.
        Dim uniqueNodes = New Dictionary(Of Integer, Integer)
        For Each nn In Values.Keys
            uniqueNodes(nn.NodeId) = 0
        Next
        Return uniqueNodes.Keys
    End Function

    Default Property Value(nodeDof As NodeAndDof, timePoint As Integer) As Double
        Get
            Dim Arr As Double()
            ' A DOF that was never loaded reads as 0 at every time point, and reading it creates
            ' no entry.
            If Values.TryGetValue(nodeDof, Arr) Then
                Return Arr(timePoint)
            Else
                Return 0
            End If
        End Get
        Set(value As Double)
            If Not Values.ContainsKey(nodeDof) Then Values(nodeDof) = New Double(0 To numberOfTimePoints - 1) {}
            Values(nodeDof)(timePoint) = value
        End Set
    End Property

    Public Sub ApplyStiffnessMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyStiffnessMatrix
    End Sub

    Public Sub ApplyMassMatrix(matrix As ElementMatrix) Implements ILoadable.ApplyMassMatrix
    End Sub

    Public Sub ApplyDampingMatrix(matrixReal As ElementMatrix, matrixImag As LittleMatrix) Implements ILoadable.ApplyDampingMatrix
    End Sub


    Public Sub ApplyNodeTransform(nodeId As Integer, matrix As LittleMatrix, displacements As Boolean) Implements ILoadable.ApplyNodeTransform
        ' Checked once before the loop, so a node with no force or no moment entries is left alone
        ' and gains no zero-filled arrays through the setter.
        Dim hasForces = Values.ContainsKey(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceX)) Or Values.ContainsKey(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceY)) Or Values.ContainsKey(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceZ))
        Dim hasMoments = Values.ContainsKey(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomX)) Or Values.ContainsKey(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomY)) Or Values.ContainsKey(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomZ))

        For timePoint = 0 To numberOfTimePoints - 1
            Dim vector As VectorDouble
            If hasForces Then
                ' Forces are rotated only when displacements is True, and moments only when it is
                ' False, so each call transforms one of the two groups.
                If displacements Then
                    vector.X = Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceX), timePoint)
                    vector.Y = Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceY), timePoint)
                    vector.Z = Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceZ), timePoint)
                    Dim uvector = matrix.Times(vector)
                    Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceX), timePoint) = uvector.X
                    Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceY), timePoint) = uvector.Y
                    Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.ForceZ), timePoint) = uvector.Z
                End If
            End If

            If hasMoments AndAlso Not displacements Then
                vector.X = Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomX), timePoint)
                vector.Y = Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomY), timePoint)
                vector.Z = Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomZ), timePoint)
                Dim uvector = matrix.Times(vector)
                Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomX), timePoint) = uvector.X
                Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomY), timePoint) = uvector.Y
                Value(New NodeAndDof(nodeId, PointLoad.PointLoadType.MomZ), timePoint) = uvector.Z

            End If
        Next
    End Sub

End Class
