''' <summary>
''' Stores one field variable's per-node values in an array indexed directly by node id, in Double
''' or Single form as chosen at construction. Writes grow the array and track the highest id
''' written. Reads beyond that id return NoValue, and the element-based accessor maps an element's
''' local node through the mesh to a node id.
''' </summary>
Class NodeFieldVariable
    Implements IFieldVariableClass

    Private ValuesDouble(-1) As Double ' was using Single, changed to Double so that effective plastic strain does not lose so much precision
    Private ValuesSingle(-1) As Single
    Private MaxNodeID As Integer
    Private _MaxAndMin As New MaxAndMinClass
    Public ReadOnly DoublePrecision As Boolean
    Private _FieldVariableId As FieldVariableType

    Private _ThingType As SolutionVariableCollection.FieldVariableThingType = SolutionVariableCollection.FieldVariableThingType.NodeValues

    Public ReadOnly Property FieldVariableId As FieldVariableType Implements IFieldVariableClass.FieldVariableId
        Get
            Return _FieldVariableId
        End Get
    End Property

    Public ReadOnly Property ThingType As SolutionVariableCollection.FieldVariableThingType Implements IFieldVariableClass.ThingType
        Get
            Return _ThingType
        End Get
    End Property

    Public Sub New(fieldVariableId As FieldVariableType, doublePrecision As Boolean)
        _FieldVariableId = fieldVariableId
        Me.DoublePrecision = doublePrecision
        ' Sizes the array in advance: GrowArray(40) gives an upper bound of (40+10)*2 = 100.
        GrowArray(40)
    End Sub

    ''' <summary>
    ''' This is the highest node id written, not the number of stored values: writing only node 500
    ''' gives 500.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return Me.MaxNodeID
        End Get
    End Property

    Public ReadOnly Property MaxAndMin As MaxAndMinClass Implements IFieldVariableClass.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property

    Default Public Property Value(nodeID As Integer) As Double
        Get
            ' An id at or below MaxNodeID that was never written returns the fill value that
            ' GrowArray left in its slot.
            If nodeID <= MaxNodeID Then
                If DoublePrecision Then
                    Return ValuesDouble(nodeID)
                Else
                    Return ValuesSingle(nodeID)
                End If
            Else
                Return NoValue
            End If
        End Get
        Set(value As Double)
            GrowArray(nodeID)
            ' NaN and infinite values are dropped, but the array still grows and MaxNodeID still
            ' rises, so that node then reads as the fill value.
            If Not CommonUtilities.IsNaNOrInfinity(value) Then
                If DoublePrecision Then
                    ValuesDouble(nodeID) = value
                Else
                    ValuesSingle(nodeID) = CSng(value)
                End If
            End If
            MaxNodeID = Math.Max(nodeID, MaxNodeID)
        End Set
    End Property

    Default Public ReadOnly Property Value(mesh As MeshClass, elemID As Integer, localNode As Integer) As Double Implements IFieldVariableClass.Value
        Get
            Return Value(mesh.Element(elemID)(localNode))
        End Get
    End Property

    Private Sub GrowArray(fitNodeId As Integer)
        If DoublePrecision Then
            ' The array grows to about twice the requested id, so writes in rising order rarely
            ' resize it: writing node 150 into an array with upper bound 100 gives an upper bound
            ' of 320. New slots get a fill value rather than staying zero.
            If fitNodeId > UBound(ValuesDouble) Then
                Dim olduBound As Integer = UBound(ValuesDouble)
                ReDim Preserve ValuesDouble((fitNodeId + 10) * 2)
                For i As Integer = olduBound + 1 To UBound(ValuesDouble)
                    ValuesDouble(i) = NoValue
                Next
            End If
        Else
            If fitNodeId > UBound(ValuesSingle) Then
                Dim olduBound As Integer = UBound(ValuesSingle)
                ReDim Preserve ValuesSingle((fitNodeId + 10) * 2)
                For i As Integer = olduBound + 1 To UBound(ValuesSingle)
                    ValuesSingle(i) = 1.0633824E+37F
                Next
            End If
        End If
    End Sub

    Public Sub UpdateSummary(fieldVariablesSummary As SolutionVariableCollection)
        ' Writes 0 at node 1 for this variable in the summary, then merges this variable's maximum
        ' and minimum into the summary item.
        fieldVariablesSummary.NodeValue(FieldVariableId, 1) = 0
        fieldVariablesSummary.NodeItem(FieldVariableId).MaxAndMin.CombineFrom(MaxAndMin)
    End Sub

End Class
