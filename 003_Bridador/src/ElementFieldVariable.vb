''' <summary>
''' Stores one field variable per element and local node in a flat array, as Double or Single
''' according to the precision chosen at construction. Element elemID and node n, both 1-based, map
''' to slot (elemID−1)×MaxElementNodes+n−1, so each element reserves MaxElementNodes slots. Every
''' write calls GrowArray first, which enlarges the active array and fills new slots with NoValue.
''' Writes also raise MaxElemID, which reads use as their upper bound. UpdateSummary merges the held
''' MaxAndMin into a SolutionVariableCollection.
''' </summary>
Friend Class ElementFieldVariable
    Implements IFieldVariableClass

    ''' <summary>
    ''' Slots reserved per element; it also sets the largest allowed local node.
    ''' </summary>
    ReadOnly MaxElementNodes As Integer

    ''' <summary>
    ''' Both arrays start empty, with UBound −1; only the one matching DoublePrecision is ever
    ''' grown.
    ''' </summary>
    Private Values1DDouble() As Double = {}

    Private Values1DSingle() As Single = {}
    ''' <summary>
    ''' Highest element id written so far; Count returns it.
    ''' </summary>
    Dim MaxElemID As Integer

    Dim _MaxAndMin As MaxAndMinClass = New MaxAndMinClass()

    Public ReadOnly DoublePrecision As Boolean

    Private _FieldVariableId As FieldVariableType
    Private _ThingType As SolutionVariableCollection.FieldVariableThingType = SolutionVariableCollection.FieldVariableThingType.ElementValues

    Friend ReadOnly Property FieldVariableId As FieldVariableType Implements IFieldVariableClass.FieldVariableId
        Get
            Return _FieldVariableId
        End Get
    End Property

    Friend ReadOnly Property ThingType As SolutionVariableCollection.FieldVariableThingType Implements IFieldVariableClass.ThingType
        Get
            Return _ThingType
        End Get
    End Property

    Public Sub New(ByVal fieldVariableId As FieldVariableType, ByVal doublePrecision As Boolean, ByVal maxElementNodes As Integer)
        Me.MaxElementNodes = maxElementNodes
        Me._FieldVariableId = fieldVariableId
        Me.DoublePrecision = doublePrecision
        ' Pre-sizes the array: with MaxElementNodes 8, −1 \ 8 = 0 < 40, so the array grows to
        ' (40+10)×2×8 = 800 slots.
        GrowArray(40)
    End Sub

    Friend Function GetMaxElementNodes() As Integer
        Return MaxElementNodes
    End Function

    Friend ReadOnly Property Count As Integer
        Get
            Return MaxElemID
        End Get
    End Property

    Friend ReadOnly Property MaxAndMin As MaxAndMinClass Implements IFieldVariableClass.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property

    ''' <summary>
    ''' Example: with MaxElementNodes 8, element 3 node 2 reads slot 2×8+1 = 17.
    ''' </summary>
    Default Friend Property Value(ByVal elemID As Integer, ByVal localNode As Integer) As Double 'This version either returns the value for the requested node or NaN
        Get
            If localNode > MaxElementNodes Then
                DebugLog.GetInstance().AppendLine("E549882 " & FieldVariableId.ToString & " " & elemID.ToString & " " & localNode.ToString, DebugLog.LogLevel.Fatal)
                DebugLog.GetInstance().AppendLine(System.Environment.StackTrace, DebugLog.LogLevel.Debug)
                Throw New Exception("E549882 " & FieldVariableId.ToString & " " & elemID.ToString & " " & localNode.ToString)
            End If
            ' Elements above the highest written id return NoValue without touching the array.
            If elemID <= MaxElemID Then
                If DoublePrecision Then
                    Return Values1DDouble((elemID - 1) * MaxElementNodes + localNode - 1)
                Else
                    Return Values1DSingle((elemID - 1) * MaxElementNodes + localNode - 1)
                End If
            Else
                Return NoValue
            End If
        End Get
        Set(ByVal value As Double)
            If localNode > MaxElementNodes Then
                DebugLog.GetInstance().AppendLine("E549883 " & FieldVariableId.ToString & " " & elemID.ToString & " " & localNode.ToString, DebugLog.LogLevel.Fatal)
                DebugLog.GetInstance().AppendLine(System.Environment.StackTrace, DebugLog.LogLevel.Debug)
                Throw New Exception("E549883 " & FieldVariableId.ToString & " " & elemID.ToString & " " & localNode.ToString)
            End If
            GrowArray(elemID)
            ' NaN or infinite values are not stored, so the slot keeps its old content, but
            ' MaxElemID still rises.
            If Not CommonUtilities.IsNaNOrInfinity(value) Then
                If DoublePrecision Then
                    Values1DDouble((elemID - 1) * MaxElementNodes + localNode - 1) = value
                Else
                    Values1DSingle((elemID - 1) * MaxElementNodes + localNode - 1) = CSng(value)
                End If
            End If
            MaxElemID = Math.Max(elemID, MaxElemID)
        End Set
    End Property

    'This property is identical to the item with param mesh of same name in Gauss variables.  The mesh is ignored.
    Default Friend ReadOnly Property Value(ByVal mesh As MeshClass, ByVal elemID As Integer, ByVal localNode As Integer) As Double Implements IFieldVariableClass.Value
        Get
            ' Delegates to the two-index property, so both share the same bounds checks.
            Return Value(elemID, localNode)
        End Get
    End Property

    Friend Sub SetAllLocalNodeValuesDouble(ByVal elemId As Integer, ByVal values() As Double, ByVal etype As Integer, ByVal startIndex As Integer)
        If Not DoublePrecision Then Throw New Exception("E667868")
        ' etype is the count of values copied into the element's slots.
        If etype > MaxElementNodes Then Throw New Exception("E549884 " & FieldVariableId.ToString & " " & elemId.ToString & " " & etype.ToString)
        ' BlockCopy works in bytes, 8 per Double: elemId 2, 8 nodes and etype 4 write 32 bytes
        ' starting at byte 64.
        GrowArray(elemId)
        'Can't use CopyArray here since we are copying into the middle of an array and changing the starting point .
        '... so we have to use BlockCopy.
        System.Buffer.BlockCopy(values, startIndex * 8,
                                Values1DDouble, (elemId - 1) * MaxElementNodes * 8,
                                etype * 8)
        MaxElemID = Math.Max(elemId, MaxElemID)
    End Sub

    Friend Sub SetAllLocalNodeValuesSingle(ByVal elemId As Integer, ByVal values() As Single, ByVal etype As Integer, ByVal startIndex As Integer)
        If DoublePrecision Then Throw New Exception("E667869")
        ' Same layout as the Double version, at 4 bytes per Single.
        If etype > MaxElementNodes Then Throw New Exception("E549885 " & FieldVariableId.ToString & " " & elemId.ToString & " " & etype.ToString)
        GrowArray(elemId)
        'Can't use CopyArray here since we are copying into the middle of an array and changing the starting point .
        '... so we have to use BlockCopy.
        System.Buffer.BlockCopy(values, startIndex * 4,
                                Values1DSingle, (elemId - 1) * MaxElementNodes * 4,
                                etype * 4)
        MaxElemID = Math.Max(elemId, MaxElemID)
    End Sub


    Private Sub GrowArray(ByVal fitElemId As Integer)
        If DoublePrecision Then
            ' The integer quotient gives the whole elements already covered; growth goes to
            ' (fitElemId+10)×2 elements, so element 100 with 8 nodes gives 1760 slots.
            If fitElemId > UBound(Values1DDouble) \ MaxElementNodes Then
                Dim sub1 As Integer = UBound(Values1DDouble)
                ReDim Preserve Values1DDouble((fitElemId + 10) * 2 * MaxElementNodes - 1)
                ' Only the added slots are filled with NoValue; ReDim Preserve keeps the existing
                ' values.
                Dim sub2 As Integer = sub1 + 1
                For i As Integer = sub2 To UBound(Values1DDouble)
                    Values1DDouble(i) = NoValue
                Next
            End If
        Else
            If fitElemId > UBound(Values1DSingle) \ MaxElementNodes Then
                Dim sub1 As Integer = UBound(Values1DSingle)
                ReDim Preserve Values1DSingle((fitElemId + 10) * 2 * MaxElementNodes - 1)
                Dim sub2 As Integer = sub1 + 1
                For i As Integer = sub2 To UBound(Values1DSingle)
                    Values1DSingle(i) = NoValue
                Next
            End If
        End If

    End Sub


    ''' <summary>
    ''' Writes a 0 at element 1, node 1 of this variable's summary entry, then combines this
    ''' variable's range into that entry's MaxAndMin.
    ''' </summary>
    Friend Sub UpdateSummary(ByVal fieldVariablesSummary As SolutionVariableCollection)
        fieldVariablesSummary.ElementValue(FieldVariableId, 1, 1) = 0
        fieldVariablesSummary.ElementItem(FieldVariableId).MaxAndMin.CombineFrom(MaxAndMin)
    End Sub


End Class
