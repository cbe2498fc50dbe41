''' <summary>
''' A dictionary keyed by small non-negative integers (ids, enum values) and backed by an array, so
''' lookups cost no hashing. The array grows as larger keys arrive; capacity is only a first size.
''' Reading a key that is not present gives the default of TValue (False, 0, Nothing), so counters
''' and flags can be used without adding every key first. Keys and Values run in key order.
''' </summary>
Friend Class ArrayDictionary(Of TValue)
    Implements IEnumerable(Of KeyValuePair(Of Integer, TValue))

    Private Items As TValue()
    Private Present As Boolean()
    Private _Count As Integer

    Public Sub New(ByVal capacity As Integer)
        If capacity < 0 Then capacity = 0
        Items = New TValue(capacity) {}
        Present = New Boolean(capacity) {}
    End Sub

    Private Sub EnsureCapacity(ByVal key As Integer)
        If key < 0 Then Throw New ArgumentOutOfRangeException(NameOf(key), "ArrayDictionary keys must not be negative.")
        If key < Items.Length Then Return
        Dim newLength = Math.Max(key + 1, Items.Length * 2)
        Array.Resize(Items, newLength)
        Array.Resize(Present, newLength)
    End Sub

    Default Public Property Item(ByVal key As Integer) As TValue
        Get
            If key >= 0 AndAlso key < Items.Length AndAlso Present(key) Then Return Items(key)
            Return Nothing
        End Get
        Set(ByVal value As TValue)
            EnsureCapacity(key)
            If Not Present(key) Then
                Present(key) = True
                _Count += 1
            End If
            Items(key) = value
        End Set
    End Property

    ''' <summary>
    ''' A key already present gets the new value: results are added again when they are
    ''' generated again.
    ''' </summary>
    Public Sub Add(ByVal key As Integer, ByVal value As TValue)
        Me(key) = value
    End Sub

    Public Function ContainsKey(ByVal key As Integer) As Boolean
        Return key >= 0 AndAlso key < Items.Length AndAlso Present(key)
    End Function

    Public Function TryGetValue(ByVal key As Integer, ByRef value As TValue) As Boolean
        If ContainsKey(key) Then
            value = Items(key)
            Return True
        End If
        value = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Removing a key that is not present does nothing.
    ''' </summary>
    Public Sub Delete(ByVal key As Integer)
        If ContainsKey(key) Then
            Present(key) = False
            Items(key) = Nothing
            _Count -= 1
        End If
    End Sub

    Public Sub Clear()
        Array.Clear(Items, 0, Items.Length)
        Array.Clear(Present, 0, Present.Length)
        _Count = 0
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _Count
        End Get
    End Property

    Public Function Keys() As IEnumerable(Of Integer)
        Dim result As New List(Of Integer)(_Count)
        For i = 0 To Items.Length - 1
            If Present(i) Then result.Add(i)
        Next
        Return result
    End Function

    Public Function Values() As IEnumerable(Of TValue)
        Dim result As New List(Of TValue)(_Count)
        For i = 0 To Items.Length - 1
            If Present(i) Then result.Add(Items(i))
        Next
        Return result
    End Function

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of Integer, TValue)) Implements IEnumerable(Of KeyValuePair(Of Integer, TValue)).GetEnumerator
        Dim result As New List(Of KeyValuePair(Of Integer, TValue))(_Count)
        For i = 0 To Items.Length - 1
            If Present(i) Then result.Add(New KeyValuePair(Of Integer, TValue)(i, Items(i)))
        Next
        Return result.GetEnumerator()
    End Function

    Private Function GetEnumeratorNonGeneric() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class
