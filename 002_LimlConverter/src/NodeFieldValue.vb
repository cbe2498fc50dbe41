''' <summary>
''' Stores one result value per node id in an array that grows on write, with NoValue marking nodes
''' without a value. Every written value is passed to a MaxAndMinClass so its range is updated.
''' MaxNodeID limits reads and serves as Count.
''' </summary>
Friend Class NodeFieldValue
    Implements IFieldValueThing
    Private Values(100) As Double
    Private MaxNodeID As Integer
    Private _MaxAndMin As MaxAndMinClass
    Public ReadOnly Property MaxAndMin() As MaxAndMinClass Implements IFieldValueThing.MaxAndMin
        Get
            Return (_MaxAndMin)
        End Get
    End Property

    Public Sub New()
        _MaxAndMin = New MaxAndMinClass
        For ii As Integer = 1 To UBound(Values)
            Values(ii) = NoValue
        Next

    End Sub
    Default Public Property Value(ByVal nodeID As Integer) As Double
        Get
            ' Ids above the highest written one read as NoValue without touching the array.
            If nodeID <= MaxNodeID Then
                Return Values(nodeID)
            End If
            Return NoValue
        End Get
        Set(ByVal Value As Double)
            If nodeID > UBound(Values) Then
                'dynamic resize - conserves ram and is fast!
                Dim oldBound = UBound(Values)
                ' Grows past the requested id to leave room. Writing node 150 into bound 100 gives
                ' bound (150 + 10) * 2 = 320, and slots 101 to 320 are filled with NoValue.
                ReDim Preserve Values((nodeID + 10) * 2)
                For ii As Integer = oldBound + 1 To UBound(Values)
                    Values(ii) = NoValue
                Next
            End If
            Values(nodeID) = Value
            MaxNodeID = Math.Max(nodeID, MaxNodeID)
            _MaxAndMin.AddingValue(Value)
        End Set
    End Property
    Public Function DeepCopy() As NodeFieldValue
        Dim returnThing = New NodeFieldValue
        returnThing.Values = Values.Clone()
        returnThing.MaxNodeID = Me.MaxNodeID
        returnThing._MaxAndMin = Me.MaxAndMin.DeepCopy
        Return (returnThing)
    End Function
    ''' <summary>
    ''' Returns the highest node id written, not the number of values set.
    ''' </summary>
    Public Function Count() As Integer
        Return (MaxNodeID)
    End Function
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal quantityId As QuantityType)
        If convertValues Then Return
        Dim conv = newSystem(quantityId)
        For ii As Integer = 1 To Count()
            ' NoValue entries are skipped so the marker stays recognisable.
            If Values(ii) <> NoValue Then Values(ii) = conv.ConvertToNative(Values(ii))
        Next
        _MaxAndMin.ChangeUnits(newSystem, convertValues, quantityId)
    End Sub

End Class
